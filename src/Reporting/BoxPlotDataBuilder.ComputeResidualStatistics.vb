' Computes predictions, residual summaries and normality tests for the model whose state lives in
' _options. Each row 1..Nobs is passed to RegressionEngine2.ComputePrediction, and the loop
' accumulates absolute and percentage errors, packs non-missing residuals into A.Resid and writes
' chosen prediction values to columns. After the loop the residuals are trimmed, given rank
' moments, sorted, and then tested with Shapiro-Wilk and Anderson-Darling.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

Private Sub ComputeResidualStatistics()

  NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(852735))

    With _options
      ' Worked example: NAX=3 and NoInt=0 give P=4, so with N=20 the result is NP=16 and NP1=15.
      .P = .NAX + 1 - .Mdl.NoInt
      .NP = .N - .P
      .NP1 = .N - .P - 1
      ErrorSum = 0
      AverageError = 0
      If .N > 0 Then
        ' With P=4 and N=20, the ratios are 0.4, 0.6 and 2*Sqrt(0.2), about 0.894.
        TwoPOverN = 2 * .P / .N
        LimitConstant = 2.5
        ThreePOverN = 3 * .P / .N
        TwoSqrtPOverN = 2 * Math.Sqrt(.P / .N)
      Else
        ' When N is zero, every ratio is set to 100 so that nothing divides by N.
        TwoPOverN = 100
        LimitConstant = 100
        ThreePOverN = 100
        TwoSqrtPOverN = 100
      End If
      .Press = 0
      .PressAbs = 0
      .SumAbsResid = 0
      ' The value -1.7E+308 also marks missing actuals and residuals in the loop below.
      MaxResidual = -1.7E+308
      If .Nobs > 0 Then
        ' The array holds Nobs+1 slots, and filling starts at index 1.
        .A.Resid = New Double(.Nobs) {}
      Else
        ' The statistics reset above remain in place, but nothing after this point runs.
        .FormError = StringTable.GetString(897757) 'no rows
        Return
      End If
      .NumNoMissResid = 0
      .AAPError = 0
      .AAPErrorN = 0
      For RowIndex = 1 To .Nobs
        RowUsedFlag = .A.RowUsed(RowIndex)
        RegressionEngine2.ComputePrediction(RowUsedFlag, CurrentObservation, _options)
        ' Every 200 rows, the loop yields to the UI and logs the absolute row flag.
        If RowIndex Mod 200 = 0 Then
          ProgressReporter.DoEvents()
          NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Math.Abs(RowUsedFlag)))
        End If
        If CurrentObservation.Actual <> -1.7E+308 Then
          .SumAbsResid = .SumAbsResid + Math.Abs(CurrentObservation.Pred.Residual)
          ' The divisor falls back from the actual value to the prediction, then to none. For
          ' example, actual 0, predicted 5 and residual -1 add 0.2.
          If Math.Abs(CurrentObservation.Actual) > ReportSettings.Epsilon Then
            .AAPError = .AAPError + Math.Abs(CurrentObservation.Pred.Residual / CurrentObservation.Actual)
            .AAPErrorN = .AAPErrorN + 1
          ElseIf Math.Abs(CurrentObservation.Pred.Predicted) > ReportSettings.Epsilon Then
            .AAPError = .AAPError + Math.Abs(CurrentObservation.Pred.Residual / CurrentObservation.Pred.Predicted)
            .AAPErrorN = .AAPErrorN + 1
          Else
            .AAPError = .AAPError + Math.Abs(CurrentObservation.Pred.Residual)
            .AAPErrorN = .AAPErrorN + 1
          End If
          ' Residuals are packed densely from index 1, so gaps from missing values never appear.
          If CurrentObservation.Pred.Residual <> -1.7E+308 Then
            .NumNoMissResid = .NumNoMissResid + 1
            .A.Resid(.NumNoMissResid) = CurrentObservation.Pred.Residual
          End If
        End If
        If .S.NumSVC > 0 Then
          For CurrentCase = 1 To .S.NumSV
            If .S.SV(CurrentCase).Active = 1 Then
              ' SV slots 1 to 8 map to predicted, residual, then SE, lower and upper for mean
              ' limits and then prediction limits. Higher slots match no case.
              Select Case CurrentCase
                Case 1
                  CellWriter.WriteNumber(CurrentObservation.Pred.Predicted, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 2
                  CellWriter.WriteNumber(CurrentObservation.Pred.Residual, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 3
                  CellWriter.WriteNumber(CurrentObservation.Pred.MeanLimits.SE, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 4
                  CellWriter.WriteNumber(CurrentObservation.Pred.MeanLimits.Lower, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 5
                  CellWriter.WriteNumber(CurrentObservation.Pred.MeanLimits.Upper, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 6
                  CellWriter.WriteNumber(CurrentObservation.Pred.PredLimits.SE, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 7
                  CellWriter.WriteNumber(CurrentObservation.Pred.PredLimits.Lower, RowUsedFlag, .S.SV(CurrentCase).FCol)
                Case 8
                  CellWriter.WriteNumber(CurrentObservation.Pred.PredLimits.Upper, RowUsedFlag, .S.SV(CurrentCase).FCol)
              End Select
            End If
          Next
        End If
      Next
      If .AAPErrorN > 0 Then
        ' For example, a sum of 1.5 over 10 rows yields 15 percent.
        .AAPError = .AAPError / .AAPErrorN * 100
      End If

      NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(597571))
      NonparametricTests.Initialize(.Ntd)
      If .NumNoMissResid > 0 Then
        ' This trims the array to the packed length before the moments and tests use it.
        ReDim Preserve .A.Resid(.NumNoMissResid)
        HypothesisTests.ComputeRankMoments(CDbl(.NumNoMissResid), .A.Resid, 0, .Ntd.MaxMoments, .Mat.SsResid, .Mat.MuResid, _panel)
        NonparametricTests.Release(CDbl(.NumNoMissResid), .Mat.SsResid, .Mat.MuResid, .Ntd)
        ' Both normality tests receive the residuals in sorted order.
        ArraySorter.Sort(.NumNoMissResid, .A.Resid)

        'Compute the Shapiro-Wilk Test
        Sampler.ComputeWilkProb((.NumNoMissResid), .A.Resid, .SWilk, .SWilkProb, TestStatus)
        Sampler.AndersonDarling((.NumNoMissResid), .A.Resid, 2, .AD, .ADProb, TestStatus)
        ProgressReporter.DoEvents()
      End If

    End With
End Sub
End Class
End Namespace
