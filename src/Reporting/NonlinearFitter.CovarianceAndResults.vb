' Turns the fitted normal equations into parameter standard errors, a correlation matrix and a
' t-based confidence half-width, then writes the per-observation results table and the iteration
' table. ComputeCovarianceMatrix must run before PrintResults, because each printed row uses
' ConfidenceHalfWidth. SpareCounter02 is shared between WriteHeader and PrintResults: PrintResults
' sets it to 0 to ask for a header, and WriteHeader sets it back to 1. WriteFooter writes the
' headings of the iteration table that WriteSummary fills one row at a time.
Namespace Reporting
  Partial Friend NotInheritable Class NonlinearFitter
#Region " Global Variables "
#End Region

#Region " Methods "
    ''' <summary>
    ''' The packed matrix is read column by column as an upper triangle, and each value is mirrored
    ''' into a full symmetric matrix. With three parameters, packed entries 1 to 6 land at (1,1),
    ''' (1,2), (2,2), (1,3), (2,3), (3,3).
    ''' </summary>
    Private Sub ComputeCovarianceMatrix()
      ReDim NormalMatrix(ParameterCount, ParameterCount)
      FlatIndex = 0
      For ColumnIndex = 1 To ParameterCount
        For InnerIndex = 1 To ColumnIndex
          FlatIndex = FlatIndex + 1
          NormalMatrix(InnerIndex, ColumnIndex) = PackedNormalMatrix(FlatIndex)
          NormalMatrix(ColumnIndex, InnerIndex) = PackedNormalMatrix(FlatIndex)
        Next
      Next
      MatrixPrinter.InvertMatrixInPlace(NormalMatrix, ParameterCount, ScaleBuffer, (ScaleInit))
      ' NormalEquations receives an untouched packed copy, so Decompose and Solve work on the
      ' original values rather than on the inverted full matrix.
      For ColumnIndex = 1 To PackedSize
        NormalEquations(ColumnIndex) = PackedNormalMatrix(ColumnIndex)
      Next

      ' When there are no more rows than free parameters, no error variance can be estimated.
      ' StepScale -1 and the -9999 standard errors act as markers for that case.
      If DataRowCount <= (ParameterCount - ConstraintCount) Then
        StepScale = -1
        For ColumnIndex = 1 To ParameterCount
          JacobianColumn(ColumnIndex) = -9999
        Next
      Else
        If (ObservationTotal - ParameterCount + ConstraintCount) > 0 Then
          ' This is the residual variance: the error total divided by the degrees of freedom. For
          ' example, an error of 10 with 4 degrees of freedom gives 2.5.
          StepScale = InitialError / (ObservationTotal - ParameterCount + ConstraintCount)
        Else
          StepScale = 0
        End If
        SolverStatus = 0
        CurveFitRoutines.Decompose(ParameterCount, SolverStatus, SolverTolerance, ParameterActiveFlags, NormalEquations)
        ReDim CovarianceMatrix(ParameterCount, ParameterCount)
        ' A nonzero SolverStatus means the decomposition failed, so every standard error is set to
        ' zero and CovarianceMatrix is left at zeros.
        If SolverStatus <> 0 Then
          For ColumnIndex = 1 To ParameterCount
            JacobianColumn(ColumnIndex) = 0
          Next
        Else
          For RowIndex = 1 To ParameterCount
            For ColumnIndex = 1 To ParameterCount
              StepDirection(ColumnIndex) = 0
            Next
            ' Solving against unit vector RowIndex returns column RowIndex of the inverse. Its
            ' diagonal entry times the variance gives the squared standard error: a diagonal of 4
            ' with a variance of 2.5 gives sqrt(10), about 3.162.
            StepDirection(RowIndex) = 1
            CurveFitRoutines.Solve(ParameterCount, PackedSize, SolverTolerance, ParameterActiveFlags, NormalEquations, StepDirection)
            JacobianColumn(RowIndex) = Math.Sqrt(StepDirection(RowIndex) * Math.Abs(StepScale))
            For ColumnIndex = 1 To RowIndex
              NormalizingDivisor = JacobianColumn(RowIndex) * JacobianColumn(ColumnIndex)
              If NormalizingDivisor = 0.0 Then NormalizingDivisor = 1
              ' Dividing by the two standard errors turns the entries into correlations, so the
              ' diagonal comes out as 1. A zero product is replaced by 1 to avoid dividing by
              ' zero.
              CovarianceMatrix(RowIndex, ColumnIndex) = Math.Abs(StepScale) * StepDirection(ColumnIndex) / NormalizingDivisor
              CovarianceMatrix(ColumnIndex, RowIndex) = CovarianceMatrix(RowIndex, ColumnIndex)
            Next
          Next
        End If
      End If
      ' In the too-few-rows case StepScale is -1, so this gives 1.
      SqrtAbsScale = Math.Sqrt(Math.Abs(StepScale))

      ' These degrees of freedom leave out ConstraintCount, unlike the ones used for StepScale.
      ' With no spare observations the half-width is 0, so the printed limits equal the value.
      ExtraObservationCount = ObservationTotal - ParameterCount
      If ExtraObservationCount > 0 Then
        ConfidenceHalfWidth = Math.Abs(NormalDistribution.TQuantile(ConfidenceLevel / 2, ExtraObservationCount))
      Else
        ConfidenceHalfWidth = 0
      End If
    End Sub

    Private Sub WriteHeader()
      ' Setting this to 1 tells PrintResults that a header is now on the current page.
      SpareCounter02 = 1
      ReportSettings.PageLayout.OutputWidth = 12 + DataRowCount

      '# Header
      ReportSection.TitleRuler = RulerList(1)
      ReportPrinter.WriteTitleBlock(ReportSection)
      ReportPrinter.ApplyTabStops(RulerList(1), ReportSection)

      ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
      ReportPrinter.WriteBlankLine(ReportSection)
      ReportPrinter.WriteSectionTitle(ReportPhrases(15), 0, ReportSection)
      ReportPrinter.WriteBlankLine(ReportSection)
      ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
      ReportPrinter.ApplyTabStops(RulerList(2), ReportSection)
      ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
      ReportPrinter.WriteRow(ReportPhrases(27), 0, ReportPhrases(53), 0, ReportPhrases(19), 0, ReportPhrases(29), 0, ReportPhrases(35), 0, ReportSection)
      ReportPrinter.WriteRow(ReportPhrases(28), 0, ReportSettings.Columns(TargetVarNo), 0, ReportSettings.Columns(TargetVarNo), 0, SpareText08, 0, SpareText08, 0, ReportPhrases(33), 0, ReportSection)
      ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
    End Sub

    Private Sub PrintResults()
      ' Nothing is printed unless SpareCounter24 is nonzero. Clearing SpareCounter02 forces a
      ' header before the first row.
      If SpareCounter24 = 0 Then Return

      SpareCounter02 = 0
      ReportPrinter.AddSectionEntry(144, 15, ReportRowCount, SectionList)
      SpareCounter01 = 0
      ReportSection.FirstSectionTitle = 1

      For ObservationIndex = 1 To DataRowCount
        ' Every 1000 rows, pending UI events are processed and a progress note is added.
        If ObservationIndex Mod 1000 = 0 Then
          ProgressReporter.DoEvents()
          NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ObservationIndex))
        End If

        If SpareCounter02 = 0 Then
          WriteHeader()
        End If
        ComputeSolution()
        ' The value -1.7E+308 marks a value that has no result, and both limits carry the same
        ' marker instead of an interval.
        If SpareValue04 <> -1.7E+308 Then
          UpperLimit = SpareValue04 + ConfidenceHalfWidth * ScaleFactor
          LowerLimit = SpareValue04 - ConfidenceHalfWidth * ScaleFactor
        Else
          UpperLimit = -1.7E+308
          LowerLimit = -1.7E+308
        End If

        ReportPrinter.WriteRow(ObservationIndex, 0, ResultValues(ObservationIndex), FormatFlag, SpareValue04, FormatFlag, LowerLimit, FormatFlag, UpperLimit, FormatFlag, YValues(ObservationIndex), FormatFlag, ReportSection)

        ' Once the page limit is reached, the flag is cleared so the next row starts with a fresh
        ' header.
        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
          SpareCounter02 = 0
        End If
      Next

      ReportPrinter.WriteBlankLine(ReportSection)
    End Sub

    Private Sub WriteFooter()
      If ShowReportFlag = 1 Then
        ReportSettings.PageLayout.OutputWidth = 20
        ReportSection.TitleRuler = RulerList(1)
        ReportPrinter.WriteTitleBlock(ReportSection)
        ReportPrinter.ApplyTabStops(RulerList(1), ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportPrinter.WriteSectionTitle(ReportPhrases(13), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Only four parameter columns fit the table. Slots beyond ParameterCount keep their
        ' default value.
        ReDim ParameterValues(4)
        For InnerIndex = 1 To 4
          If InnerIndex <= ParameterCount Then
            ParameterValues(InnerIndex) = VariableNameList(InnerIndex)
          End If
        Next

        ReportPrinter.ApplyTabStops(RulerList(4), ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(908445), 0, ReportPhrases(30), 0, "", 0, ReportSection)
        ReportPrinter.WriteRow(ReportPhrases(28), 0, ReportPhrases(32), 0, ReportPhrases(32), 0, ParameterValues(1), 0, ParameterValues(2), 0, ParameterValues(3), 0, ParameterValues(4), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
        ReportPrinter.AddSectionEntry(144, 13, ReportRowCount, SectionList)
      End If
    End Sub

    Private Sub WriteSummary()
      If ShowReportFlag = 1 Then
        ReDim ParameterEstimates(4)
        For ColumnIndex = 1 To ParameterCount
          If ColumnIndex <= 4 Then
            ParameterEstimates(ColumnIndex) = CurrentEstimates(ColumnIndex)
          End If
        Next

        ' A full page gets the iteration-table headings again before the row is written.
        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
          WriteFooter()
        End If
        ReportPrinter.WriteRow(IterationCount, FormatFlag, InitialError, FormatFlag, LambdaDamping, FormatFlag, ParameterEstimates(1), FormatFlag, ParameterEstimates(2), FormatFlag, ParameterEstimates(3), FormatFlag, ParameterEstimates(4), FormatFlag, ReportSection)
      End If
    End Sub
#End Region

  End Class
End Namespace
