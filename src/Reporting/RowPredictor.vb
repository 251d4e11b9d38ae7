' Regression routines on a shared model record that is passed by reference, where -1.7E+308 marks
' a missing value. AccumulateCrossProducts makes one pass over the used rows and keeps running
' means and centred cross-products of rows that are lag-adjusted by CO.Rho (each value minus Rho
' times the previous row's value). BuildCorrelationMatrix then turns those sums into correlations
' and raw cross-products, and PrepareInverseMatrix reorders and inverts the raw cross-products.
' FitCochraneOrcutt and FitRobustRegression repeat solver calls until the change falls below a
' limit, and RunBootstrap refits on reordered rows to get percentile limits. ComputePrediction and
' ComputeResidual score single rows, while the remaining routines write report headings and preset
' option cells.
#Region "Imports statements"

Imports FENBEFEN
#End Region

Namespace Reporting
Module RowPredictor
   ''' <summary>
   ''' Yhat is Beta(0) plus the current row's raw predictor values times their coefficients.
   ''' Leverage is the quadratic form d'Cd, where each d is the current value minus Rho times the
   ''' previous row's value minus the column mean. A negative rowNum is accepted because only
   ''' Math.Abs(rowNum) is used for row arithmetic.
   ''' </summary>
   Public Sub ComputePrediction(ByRef rowNum As Integer, ByRef rec As PoissonModels.ObservationRecord, ByRef model As BootSettings.MRType)

      Dim i, j As Integer

      ' The previous row is |rowNum| - 1, raised to 1 when that is 0 or less, so rows 1 and -1
      ' both pair with row 1. For example, rowNum = -3 gives a previous row of 2.
      Dim prevRowNum As Integer = Math.Abs(rowNum) - 1
      If prevRowNum <= 0 Then prevRowNum = 1
      Dim prevObs As PoissonModels.MLObsType

      RegressionEngine2.BuildObservation(prevRowNum, model, prevObs)
      RegressionEngine2.BuildObservation(rowNum, model, rec.Obs)
      ' The weight is fixed at 1 here, so the scaling by weight further down leaves Leverage as
      ' computed.
      rec.Obs.Weight = 1.0#
      rec.ActualY = rec.Obs.Xd(model.MCY)
      rec.Pred.Yhat = model.Mat.Beta(0)
      rec.Pred.Leverage = 0.0#
      Dim devI, term As Double
      Dim missingFlag As Integer = 0
      ' The prediction is voided when any predictor in the previous row holds the missing marker,
      ' because every lag-adjusted term needs that row. The current row's predictors are not
      ' checked here.
      For j = 1 To model.NAX
         If prevObs.Xd(model.i(j)) = -1.7E+308 Then
            missingFlag = 1
         End If
      Next j
      If missingFlag = 0 Then
         For j = 1 To model.NAX
            i = model.i(j)
            rec.Pred.Yhat = rec.Pred.Yhat + rec.Obs.Xd(i) * model.Mat.Beta(i)
            ' Row 1 has no earlier row to adjust against, so its leverage stays 0 and all of its
            ' limits are set to missing below.
            If System.Math.Abs(rowNum) > 1 Then
               devI = rec.Obs.Xd(i) - model.CO.Rho * prevObs.Xd(i) - model.Mat.Mean(i)
               For k2 As Integer = 1 To model.NAX
                  ' Only the upper-triangle cell of C is stored, so every (i, k) pair is mapped
                  ' through IR and IC. Leverage sums devI * d_k * C over all pairs of columns.
                  Dim k As Integer = model.i(k2) : term = (rec.Obs.Xd(k) - model.CO.Rho * prevObs.Xd(k) - model.Mat.Mean(k)) * model.Mat.C(model.IR(i, k), model.IC(i, k))
                  rec.Pred.Leverage = rec.Pred.Leverage + devI * term
               Next k2
            End If
         Next j

         ' Rows past CO.LastRow carry forward the last residual, damped once per step. For
         ' example, with Rho = 0.5, LastRow = 10 and row 12, 0.25 * LastResid is added.
         If System.Math.Abs(rowNum) > model.CO.LastRow Then
               rec.Pred.Yhat = rec.Pred.Yhat + System.Math.Pow(model.CO.Rho, (System.Math.Abs(rowNum) - model.CO.LastRow)) * model.CO.LastResid
         End If
         ' Both interval records share Yhat as their centre value before any widths are set.
         rec.Pred.MeanLimits.Value = rec.Pred.Yhat
         rec.Pred.PredLimits.Value = rec.Pred.Yhat
         If System.Math.Abs(rowNum) > 1 Then
            If (model.Mdl.NoInt = 0) Then
               ' With an intercept, 1 / SumWeights is added for the uncertainty in the mean. For
               ' example, SumWeights = 20 adds 0.05 to the leverage.
               rec.Pred.Leverage = rec.Pred.Leverage + (1.0# / model.SumWeights)
            End If
            If rec.Obs.Weight > 0.0# Then rec.Pred.Leverage = rec.Pred.Leverage * rec.Obs.Weight
            ' The mean SE is sqrt(MSE * h), and the prediction SE adds 1 inside the root for the
            ' new observation's own error. For example, MSE = 4 and h = 0.25 give SEs of 1 and
            ' about 2.236, and each limit is Yhat plus or minus TTValue times its SE.
            rec.Pred.MeanLimits.SE = System.Math.Sqrt(model.MSE * rec.Pred.Leverage)
            rec.Pred.PredLimits.SE = System.Math.Sqrt(model.MSE * (rec.Pred.Leverage + 1.0#))
            rec.Pred.PredLimits.Upper = rec.Pred.Yhat + model.TTValue * rec.Pred.PredLimits.SE
            rec.Pred.PredLimits.Lower = rec.Pred.Yhat - model.TTValue * rec.Pred.PredLimits.SE
            rec.Pred.MeanLimits.Upper = rec.Pred.Yhat + model.TTValue * rec.Pred.MeanLimits.SE
            rec.Pred.MeanLimits.Lower = rec.Pred.Yhat - model.TTValue * rec.Pred.MeanLimits.SE
            ' A residual exists only when the row's observed response is present.
            If rec.ActualY <> -1.7E+308 Then
               rec.Pred.Residual = rec.ActualY - rec.Pred.Yhat
            Else
               rec.Pred.Residual = -1.7E+308
            End If
         Else
            ' Set all to missing
            rec.Pred.PredLimits.Upper = -1.7E+308
            rec.Pred.PredLimits.Lower = -1.7E+308
            rec.Pred.MeanLimits.Upper = -1.7E+308
            rec.Pred.MeanLimits.Lower = -1.7E+308
            rec.Pred.MeanLimits.SE = -1.7E+308
            rec.Pred.PredLimits.SE = -1.7E+308
         End If

      Else
         ' Invalid Cochrane-Orcutt data -  leave at missing
         rec.Pred.Yhat = -1.7E+308
         ' Every output field takes the missing marker so that later steps can tell this row was
         ' not scored.
         rec.Pred.Residual = -1.7E+308
         rec.Pred.MeanLimits.Value = -1.7E+308
         rec.Pred.PredLimits.Value = -1.7E+308
         rec.Pred.PredLimits.Upper = -1.7E+308
         rec.Pred.PredLimits.Lower = -1.7E+308
         rec.Pred.MeanLimits.Upper = -1.7E+308
         rec.Pred.MeanLimits.Lower = -1.7E+308
         rec.Pred.MeanLimits.SE = -1.7E+308
         rec.Pred.PredLimits.SE = -1.7E+308
      End If

   End Sub
   ''' <summary>
   ''' There are two passes over the upper triangle. The first pass fills Corr from the centred sums
   ''' in AX, copies SST from the (MC, MC) cell, and rebuilds raw sums in Axx by adding back
   ''' SumWeights * Mean(i) * Mean(n). After that sweep Axx is copied into XX, and the second pass
   ''' rescales Axx in place into correlations of the raw sums. AccumulateCrossProducts must have
   ''' filled AX, Mean and SumWeights before this runs.
   ''' </summary>
   Public Sub BuildCorrelationMatrix(ByRef model As BootSettings.MRType, ByRef panel As PanelFrm)

      ' Matrix must be built
      ReDim model.Mat.Corr(model.MaxRIndex, model.MaxCIndex)
      ReDim model.Mat.Axx(model.MaxRIndex, model.MaxCIndex)

      Dim cross As Double
      Dim i, n, cellRow, cellCol, diagRow, diagCol, otherRow, otherCol, lastRow, lastCol As Integer
      Dim denom, varI, varN As Double

      ' The progress note is written only when FrmFlag is 0.
      If model.FrmFlag = 0 Then
         NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(850986))
      End If

      For i = 1 To model.MC
         diagRow = model.IR(i, i)
         diagCol = model.IC(i, i)

         ' ProgressReporter.DoEvents is called on every 50th column during long matrices.
         If i Mod 50 = 0 Then
            ProgressReporter.DoEvents()
         End If

         ' A diagonal sum below Epsilon counts as zero variance and raises ZWarn. ZWarn is only
         ' ever set here, never cleared.
         varI = model.Mat.AX(diagRow, diagCol)
         If varI < ReportSettings.Epsilon Then
            varI = 0.0#
            model.ZWarn = 1
         End If

         ' Column MC gets the sums that a column of ones would produce: SumWeights * Mean(i) in
         ' row i, and SumWeights on its own diagonal. With unit weights these equal the raw totals
         ' of each column.
         lastRow = model.IR(i, model.MC)
         lastCol = model.IC(i, model.MC)
         If i < model.MC Then
            model.Mat.Axx(lastRow, lastCol) = model.SumWeights * model.Mat.Mean(i)
         Else
            model.Mat.Axx(lastRow, lastCol) = model.SumWeights
         End If

         For n = i To model.MC
            cellRow = model.IR(i, n)
            cellCol = model.IC(i, n)

            otherRow = model.IR(n, n)
            otherCol = model.IC(n, n)

            ' Set SST.
            If i = model.MC And n = model.MC Then
               model.SST = model.Mat.AX(cellRow, cellCol)
            End If

            varN = model.Mat.AX(otherRow, otherCol)
            If varN < ReportSettings.Epsilon Then
               varN = 0.0#
               model.ZWarn = 1
            End If

            ' When either variance is effectively zero, the denominator becomes 0 and the Corr
            ' cell keeps the zero it received from ReDim.
            denom = varI * varN
            If denom < ReportSettings.Epsilon Then
               denom = 0.0#
               model.ZWarn = 1
            Else
               denom = System.Math.Sqrt(denom)
            End If

            cross = model.Mat.AX(cellRow, cellCol)

            ' Adding SumWeights * Mean(i) * Mean(n) turns a centred cross-product back into a raw
            ' one. For example, a centred value of 2 with SumWeights = 2 and means 3 and 3 gives 2
            ' + 18 = 20.
            If i < model.MC And n < model.MC Then
               model.Mat.Axx(cellRow, cellCol) = cross + (model.SumWeights * model.Mat.Mean(i) * model.Mat.Mean(n))
            End If

            ' Handle possible round-off problems
            If cross > 0.0# Then
               ' Only positive values below Epsilon are cleared here. Tiny negative values pass
               ' through unchanged.
               If System.Math.Abs(cross) < ReportSettings.Epsilon Then
                  cross = 0.0#
                  model.ZWarn = 1
               End If
            End If

            ' Correlation is undefined when the denominator is zero.  Leave at 0.0.
            If denom > 0.0# Then
               model.Mat.Corr(cellRow, cellCol) = cross / denom
            End If

         Next n
      Next i
      ProgressReporter.DoEvents()

      ' Copy XX from Axx
      For i = 1 To model.MC
         For n = i To model.MC
            cellRow = model.IR(i, n)
            cellCol = model.IC(i, n)
            model.Mat.XX(cellRow, cellCol) = model.Mat.Axx(cellRow, cellCol)
         Next n
      Next i

      For i = 1 To model.MC
         If i Mod 50 = 0 Then
            ProgressReporter.DoEvents()
         End If

         diagRow = model.IR(i, i)
         diagCol = model.IC(i, i)

         ' Diagonal cell i of Axx is still a raw sum at this point, because it is set to 1 only
         ' after row i's off-diagonal cells are done. Later diagonals read as varN have not been
         ' touched yet either.
         varI = model.Mat.Axx(diagRow, diagCol)
         If varI < ReportSettings.Epsilon Then
            varI = 0.0#
            model.ZWarn = 1
         End If

         For n = (i + 1) To model.MC

            cellRow = model.IR(i, n)
            cellCol = model.IC(i, n)

            otherRow = model.IR(n, n)
            otherCol = model.IC(n, n)

            varN = model.Mat.Axx(otherRow, otherCol)
            If varN < ReportSettings.Epsilon Then
               varN = 0.0#
               model.ZWarn = 1
            End If

            denom = varI * varN
            If denom < ReportSettings.Epsilon Then
               denom = 0.0#
               model.ZWarn = 1
            Else
               denom = System.Math.Sqrt(denom)
            End If

            cross = model.Mat.Axx(cellRow, cellCol)

            ' Handle possible round-off problems
            If cross > 0.0# Then
               If System.Math.Abs(cross) < ReportSettings.Epsilon Then
                  cross = 0.0#
                  model.ZWarn = 1
               End If
            End If

            ' A zero denominator stores 0 explicitly, because this cell currently holds a raw sum,
            ' not a zero from ReDim.
            If denom > 0.0# Then
               model.Mat.Axx(cellRow, cellCol) = cross / denom
            Else
               model.Mat.Axx(cellRow, cellCol) = 0.0#    ' Correlation is undefined.
            End If
         Next n
         ' The diagonal is written last in each row, since varI was read from this same cell
         ' above.
         model.Mat.Axx(diagRow, diagCol) = 1.0#
      Next i
      ProgressReporter.DoEvents()

   End Sub
   ''' <summary>
   ''' Running means and centred cross-products are updated one row at a time, using weighted update
   ''' formulas with weight fixed at 1. Each value is transformed as current minus Rho times
   ''' previous, and only the upper-triangle cells are written.
   ''' </summary>
   Public Sub AccumulateCrossProducts(ByRef model As BootSettings.MRType, ByRef panel As PanelFrm)

      Dim cellCol, cellRow As Integer
      Dim k, k2, colIdx, otherIdx, startRow, rowNum As Integer
      Dim curRow, prevRow As Integer
      Dim curObs, prevObs As PoissonModels.MLObsType
      Dim oldSum, weight, xVal, otherVal, delta As Double

      ' BuiltFlag is cleared first and is set again only if at least one row with positive total
      ' weight was accumulated.
      model.BuiltFlag = 0
      model.Warning = ""

      ' All matrices and per-column arrays are reallocated, which zeroes every mean and sum before
      ' accumulation begins.
      ReDim model.Mat.AX(model.MaxRIndex, model.MaxCIndex)
      ReDim model.Mat.A(model.MaxRIndex, model.MaxCIndex)
      ReDim model.Mat.C(model.MaxRIndex, model.MaxCIndex)
      ReDim model.Mat.XX(model.MaxRIndex, model.MaxCIndex)

      ReDim model.Mat.Mean(model.MC)
      ReDim model.Mat.Beta(model.MC)
      ReDim model.Mat.Iss(model.MC)
      ReDim model.Mat.MinHold(model.MC)
      ReDim model.Mat.MaxHold(model.MC)
      ReDim model.Mat.SeBeta(model.MC)
      ReDim model.Mat.StdBeta(model.MC)
      ReDim model.Mat.TvBeta(model.MC)
      ReDim model.Mat.TpBeta(model.MC)
      ReDim model.Mat.Sqr2(model.MC)
      ReDim model.Mat.Smpr2(model.MC)
      ReDim model.Mat.InvDiag(model.MC)
      ReDim model.Mat.SimpleCorr(model.MC)
      ReDim model.Mat.PartialCorr(model.MC)
      ReDim model.Mat.IncSeqSS(model.MC)
      ReDim model.Mat.LastSS(model.MC)
      ReDim model.Mat.vif(model.MC)

      model.N = 0
      model.SumWeights = 0.0#

      ' The minimum and maximum start at the opposite extremes, so the first value seen replaces
      ' both.
      For colIdx = 1 To model.MC
         model.Mat.MinHold(colIdx) = 1.7E+308
         model.Mat.MaxHold(colIdx) = -1.7E+308
      Next colIdx

      ' Once CO.iter is past 0, row 1 is skipped because it has no previous row to subtract.
      If model.CO.iter = 0 Then
         startRow = 1
      Else
         startRow = 2
      End If

      For rowNum = startRow To model.NumRows.Used
         curRow = model.A.Row(rowNum)

         ' When rowNum = 1, this looks up A.Row(0) as the previous row.
         prevRow = model.A.Row(rowNum - 1)

         If rowNum Mod 500 = 0 Then
            ProgressReporter.DoEvents()
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(570922) & curRow)
         End If

         RegressionEngine2.BuildObservation(prevRow, model, prevObs)
         RegressionEngine2.BuildObservation(curRow, model, curObs)

         weight = 1.0#

         model.N = model.N + 1

         oldSum = model.SumWeights
         model.SumWeights = model.SumWeights + weight
         ' The loop covers NAX1 columns, unlike the NAX columns used elsewhere in this module.
         For k = 1 To model.NAX1
            colIdx = model.i(k)
            xVal = curObs.Xd(colIdx) - model.CO.Rho * prevObs.Xd(colIdx)

            If xVal < model.Mat.MinHold(colIdx) Then model.Mat.MinHold(colIdx) = xVal
            If xVal > model.Mat.MaxHold(colIdx) Then model.Mat.MaxHold(colIdx) = xVal

            delta = 0.0#
            ' This applies the standard weighted one-pass update, AX += (oldSum * w / SumWeights)
            ' * (x - oldMean) * (y - oldMean'). For example, with values 2 and then 4: the first
            ' row sets the mean to 2; the second gives delta = 1 and Si = 1, adds 1 * (4 - 2) = 2
            ' to the sum of squares, and moves the mean to 3.
            If model.N > 1 Then
               If model.SumWeights > 0.0# Then
                  delta = weight * (xVal - model.Mat.Mean(colIdx)) / model.SumWeights
               End If
               model.Si = oldSum * delta
               ' k2 starts at k, so every column mean read here has not yet been updated for this
               ' row. Column k's own mean changes only after this inner loop finishes, which the
               ' formula requires.
               For k2 = k To model.NAX1
                  otherIdx = model.i(k2)
                  cellRow = model.IR(otherIdx, colIdx)
                  cellCol = model.IC(otherIdx, colIdx)
                  otherVal = curObs.Xd(otherIdx) - model.CO.Rho * prevObs.Xd(otherIdx)
                  model.Mat.AX(cellRow, cellCol) = model.Mat.AX(cellRow, cellCol) + model.Si * (otherVal - model.Mat.Mean(otherIdx))
               Next k2
            Else
               ' On the first row, the mean simply becomes the value itself, since delta = (x - 0)
               ' / 1.
               If model.SumWeights > 0.0# Then
                  delta = weight * (xVal - model.Mat.Mean(colIdx)) / model.SumWeights
               End If
            End If
            model.Mat.Mean(colIdx) = model.Mat.Mean(colIdx) + delta
         Next k
      Next rowNum
      ' The error degrees of freedom are N + NoInt - MC. For example, N = 30, NoInt = 0 and MC = 4
      ' give 26.
      If model.N > 0 And model.SumWeights > 0.0# Then
         model.BuiltFlag = 1
      End If

      ' Calc these values here after knowing the proper value of N
      model.DFe = model.N + model.Mdl.NoInt - model.MC

   End Sub
   ''' <summary>
   ''' Each bootstrap replicate reorders the rows with ProgressReporter.ShuffleIndices, refits
   ''' through FitRobustRegression, and stores the coefficients at column BT.j. Percentile limits
   ''' come from RegressionMethods.ComputeControlLimits. For rows whose response is missing, the
   ''' replicate predictions add a randomly drawn, leverage-scaled residual to form prediction
   ''' limits.
   ''' </summary>
   Public Sub RunBootstrap(ByRef model As BootSettings.MRType, ByRef panel As PanelFrm)
      Dim coef As Double
      Dim saveDfBetas As Integer
      Dim s, t As Double
      Dim n, k As Integer
      Dim order() As Integer
      Dim sampleIdx, j, ord As Integer
      Dim BSD(1) As BootSettings.MRType
      Dim Range, TNR As Integer
      Dim X As PoissonModels.MLObsType
      Dim YTemp() As Double
      Dim H1 As Double
      Dim q, redo As Integer
      Dim REmean, Value, yObs, yFit As Double
      Dim w0 As Double
      Dim i, cc2 As Integer
      Dim TimePeriod As Single = 0
      RandomSource.Seed(TimePeriod)
      TNR = model.BT.Nb
      Range = model.NumRows.Used
      ' Allocate and save
      ReDim model.BT.Beta(model.NX)
      ReDim model.BT.MRB.B(model.NX)

      ' The loop starts at 0, so the slot named by model.i(0) is also allocated and saved
      ' alongside the predictors.
      For i = 0 To model.NAX
         j = model.i(i)
         ReDim model.BT.MRB.B(j).X(TNR)
         model.BT.Beta(j) = model.Mat.Beta(j)
      Next i
      ReDim model.BT.MRB.R2.X(TNR)
      model.BT.NXVals = model.NumRows.YMissing
      ' Residuals are needed only to build limits for rows with a missing response, so all of this
      ' is skipped when there are none.
      If model.BT.NXVals > 0 Then
         ReDim YTemp(Range)
         ' DfBetasFlag is switched off around the ComputeInfluence calls and restored afterwards.
         saveDfBetas = model.DfBetasFlag
         model.DfBetasFlag = 0
         REmean = 0.0#
         For cc2 = 1 To Range
            q = model.A.RowNM(cc2)
            RegressionEngine2.BuildObservation(q, model, X)
            yObs = X.Xd(model.MCY)
            RegressionEngine2.ComputeInfluence(q, model, X)
            yFit = model.Row.Yhat
            ' Each residual is divided by sqrt(|1 - h| / weight). For example, a residual of 2
            ' with h = 0.75 and weight 1 becomes 2 / 0.5 = 4. When that root is 0, the raw
            ' residual is kept.
            w0 = System.Math.Sqrt(System.Math.Abs(1.0# - model.Row.Hat) / X.Weight)
            If w0 > 0.0# Then
               YTemp(cc2) = (yObs - yFit) / w0
            Else
               YTemp(cc2) = yObs - yFit
            End If
            REmean = REmean + YTemp(cc2)
         Next cc2
         ' The residuals are centred so that the pool drawn from later has mean zero.
         REmean = REmean / Range
         For cc2 = 1 To Range
            YTemp(cc2) = YTemp(cc2) - REmean
         Next cc2
         ReDim model.BT.MRB.YCL(model.BT.NXVals)
         ReDim model.BT.MRB.YPL(model.BT.NXVals)
         For ord = 1 To model.BT.NXVals
            ReDim model.BT.MRB.YCL(ord).X(TNR)
            ReDim model.BT.MRB.YPL(ord).X(TNR)
            q = model.A.RowNY(ord)
            RegressionEngine2.BuildObservation(q, model, X)
            RegressionEngine2.ComputeInfluence(q, model, X)
            ' The point value for both limit records is the full-data prediction for the row.
            model.BT.MRB.YCL(ord).Value = model.Row.Yhat
            model.BT.MRB.YPL(ord).Value = model.Row.Yhat
         Next ord
         model.DfBetasFlag = saveDfBetas
      End If

      model.BT.N = Range      ' Use the original data range
      ' Replicates run on a clone, so reordering A.Row does not disturb model. The results come
      ' back only through the BT copy further down.
      BSD(1) = model.Clone()
      ' BT.j serves both as this loop's counter and as the column that FitRobustRegression writes
      ' each replicate's coefficients into.
      For BSD(1).BT.j = 1 To TNR
         If BSD(1).BT.j Mod 20 = 0 Then
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(935494) & BSD(1).BT.j)
         End If
         If BSD(1).BT.j Mod 100 = 0 Then
            ProgressReporter.DoEvents()
         End If

         ' Shuffle the row numbers and store the resampled rows in the BSD array.
         ProgressReporter.ShuffleIndices(BSD(1).BT.N, order)
         ' Row i of the replicate takes the used row at position order(i).
         For i = 1 To Range
            BSD(1).A.Row(i) = BSD(1).A.RowUsed(order(i))
         Next i

         ' A failed fit is retried up to Redos times. If trouble remains, the routine returns
         ' before model.BT is replaced, so no bootstrap results are kept.
         For redo = 1 To BSD(1).BT.Redos
            FitRobustRegression(BSD(1), panel)
            If BSD(1).BT.Trouble = 0 Then Exit For
         Next redo
         If BSD(1).BT.Trouble > 0 Then Exit Sub

         If (BSD(1).BT.j Mod 100) = 0 Then
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(935494) & BSD(1).BT.j)
            ProgressReporter.DoEvents()
         End If
      Next
      model.BT = BSD(1).BT.Clone

      ' Get BS Percentile Confidence Limits
      For ord = 1 To model.NumRows.YMissing
         ' The bounds are set to the widest values before ComputeControlLimits runs, with the
         ' response's allowed range given as plus or minus 1.7E+308.
         model.BT.MRB.YCL(ord).Min = -1.7E+308
         model.BT.MRB.YCL(ord).Max = System.Math.Abs(-1.7E+308)
         model.BT.MRB.YPL(ord).Min = -1.7E+308
         model.BT.MRB.YPL(ord).Max = System.Math.Abs(-1.7E+308)
         q = model.A.RowNY(ord)
         RegressionEngine2.BuildObservation(q, model, X)
         For j = 1 To TNR
            If model.Mdl.NoInt = 0 Then
               s = model.BT.MRB.B(0).X(j)
            Else
               s = 0.0#
            End If

            ' For each replicate, s is the replicate's fitted mean. t starts as x'(b* - b), the
            ' shift from the full-data coefficients.
            t = 0.0#

            For k = 1 To model.NAX
               n = model.i(k)
               coef = model.BT.MRB.B(n).X(j)
               Value = X.Xd(n)
               s = s + (coef * Value)
               t = t + (Value * (coef - model.Mat.Beta(n)))
            Next k
            H1 = RandomSource.NextRandom()
            ' If NextRandom returns values in [0, 1), this picks a residual index from 1 to Range.
            ' For example, Range = 50 and H1 = 0.37 give Int(19.5) = 19.
            sampleIdx = Int((Range * H1) + 1)
            t = t - YTemp(sampleIdx)
            model.BT.MRB.YCL(ord).X(j) = s
            ' YCL holds the replicate mean s. YPL holds s - t, which equals the full-data fit plus
            ' the drawn residual.
            model.BT.MRB.YPL(ord).X(j) = s - t
         Next j
         RegressionMethods.ComputeControlLimits(TNR, model.BT.NAlphas, model.BT.Percentiles, model.BT.CL_Type, model.BT.Alpha, model.BT.MRB.YCL(ord))
         RegressionMethods.ComputeControlLimits(TNR, model.BT.NAlphas, model.BT.Percentiles, model.BT.CL_Type, model.BT.Alpha, model.BT.MRB.YPL(ord))
      Next ord

      ' The intercept's limits are built only when the model has an intercept.
      If model.Mdl.NoInt = 0 Then
         model.BT.MRB.B(0).Value = model.Mat.Beta(0)
         model.BT.MRB.B(0).Min = -1.7E+308
         model.BT.MRB.B(0).Max = System.Math.Abs(-1.7E+308)
         RegressionMethods.ComputeControlLimits(TNR, model.BT.NAlphas, model.BT.Percentiles, model.BT.CL_Type, model.BT.Alpha, model.BT.MRB.B(0))
      End If
      For i = 1 To model.NAX
         j = model.i(i)
         model.BT.MRB.B(j).Value = model.Mat.Beta(j)
         model.BT.MRB.B(j).Min = -1.7E+308
         model.BT.MRB.B(j).Max = System.Math.Abs(-1.7E+308)
         RegressionMethods.ComputeControlLimits(TNR, model.BT.NAlphas, model.BT.Percentiles, model.BT.CL_Type, model.BT.Alpha, model.BT.MRB.B(j))
         ' R2 limits are bounded to the range 0 to 1 and are recomputed on each pass over the
         ' predictors.
         model.BT.MRB.R2.Value = model.R2
         model.BT.MRB.R2.Min = 0.0#
         model.BT.MRB.R2.Max = 1.0#
         ' Get BS Percentile Confidence Limits for R2
         RegressionMethods.ComputeControlLimits(TNR, model.BT.NAlphas, model.BT.Percentiles, model.BT.CL_Type, model.BT.Alpha, model.BT.MRB.R2)
      Next i
   End Sub
   ''' <summary>
   ''' The coefficients from one fit are stored into column BT.j of the bootstrap arrays. A
   ''' non-robust run makes a single FitRobustModel call into row 0 of Rob.Beta. A robust run
   ''' repeats fitting and reweighting until the largest coefficient change drops below MinBetaChng.
   ''' </summary>
   Public Sub FitRobustRegression(ByRef model As BootSettings.MRType, ByRef panel As PanelFrm)

      Dim j, k As Integer

      If model.Rob.Active = 0 Then ' not a robust run
         ReDim model.Rob.Beta(0, model.NX)
         ReDim model.Rob.LastBeta(model.NX)
         ReDim model.Rob.MaxChange(0)
         model.Rob.iter = 0
         RegressionSolver.FitRobustModel(model, panel)

         For j = 0 To model.NAX
            k = model.i(j)
            model.BT.MRB.B(k).X(model.BT.j) = model.Rob.Beta(0, k)
         Next j

      Else  ' A robust run
         ReDim model.Rob.MAD(model.Rob.MaxIters)
         ReDim model.Rob.R25(model.Rob.MaxIters)
         ReDim model.Rob.R50(model.Rob.MaxIters)
         ReDim model.Rob.R75(model.Rob.MaxIters)
         ReDim model.Rob.R100(model.Rob.MaxIters)
         ReDim model.Rob.RobustLimit(model.Rob.MaxIters)
         ReDim model.Rob.MaxChange(model.Rob.MaxIters)
         ReDim model.Rob.Beta(model.Rob.MaxIters, model.NX)
         ReDim model.Rob.LastBeta(model.NX)
         For model.Rob.iter = 0 To model.Rob.MaxIters
            RegressionSolver.FitRobustModel(model, panel)     ' Get Robust Estimates
            RegressionSolver.ComputeRobustStatistics(model, panel)     ' Calculate reweighting factor
            ' Convergence is checked only after the first pass. Raising iter before Exit For makes
            ' iter - 1 the last completed pass on both exit paths, because a loop that runs to the
            ' end leaves iter at MaxIters + 1. For example, with MaxIters = 5, convergence at pass
            ' 2 reads Beta(2), and no convergence reads Beta(5).
            If model.Rob.MaxChange(model.Rob.iter) < model.Rob.MinBetaChng And model.Rob.iter > 0 Then
               model.Rob.iter = model.Rob.iter + 1
               Exit For
            End If
         Next
         For j = 0 To model.NAX
            k = model.i(j)
            model.BT.MRB.B(k).X(model.BT.j) = model.Rob.Beta(model.Rob.iter - 1, k)
         Next j

      End If
   End Sub
   ''' <summary>
   ''' Weighted fits are repeated until Rho changes by less than CO.MinBetaChange between
   ''' FitWeightedModel calls, with Rho starting at 0.
   ''' </summary>
   Public Sub FitCochraneOrcutt(ByRef model As BootSettings.MRType, ByRef panel As PanelFrm)
      Dim j As Integer
      Dim prevRho As Double
      Dim Y(,) As Double

      ReDim Y(model.NAX1, model.NumRows.Used)

      ' At least NAX1 + 3 used rows are required. For example, NAX1 = 3 needs 6 rows, and with
      ' fewer rows nothing is reallocated and Rho is left unchanged.
      If model.NumRows.Used <= model.NAX1 + 2 Then
         Exit Sub
      End If
      ReDim model.CO.Mean(model.NAX1)
      ReDim model.CO.SD(model.NAX1)
      ReDim model.CO.Min(model.NAX1)
      ReDim model.CO.Max(model.NAX1)
      For j = 1 To model.NAX1
         model.CO.Max(j) = -1.7E+308
         model.CO.Min(j) = 1.7E+308
      Next j

      ReDim model.CO.MaxChange(model.CO.MaxIters)
      ReDim model.CO.Beta(model.CO.MaxIters, model.NAX1)
      ReDim model.CO.LastBeta(model.NAX1)
      model.CO.Rho = 0.0#
      For model.CO.iter = 0 To model.CO.MaxIters
         prevRho = model.CO.Rho
         RegressionSolver.FitWeightedModel(model, panel)
         ' As in FitRobustRegression, iter is raised before Exit For so that it counts the passes
         ' actually run.
         If System.Math.Abs(prevRho - model.CO.Rho) < model.CO.MinBetaChange And model.CO.iter > 0 Then
            model.CO.iter = model.CO.iter + 1
            Exit For
         End If
      Next

      ' Rho is set back to the value it had when the final FitWeightedModel call began.
      model.CO.Rho = prevRho

   End Sub
   ''' <summary>
   ''' Heading blocks are written for the table selected by tableId. Each case clones a title ruler,
   ''' writes the title block, switches formatting on, writes a section title and the column heading
   ''' rows, and then resets formatting with (0, 0). Any tableId not listed writes nothing.
   ''' </summary>
   Public Sub LayoutReportPage(ByRef tableId As Integer, ByRef style As Integer, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType, ByRef labels() As String, ByRef model As BootSettings.MRType)
      ProgressReporter.DoEvents()
      Select Case tableId
         Case 1
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ' Only styles 1 to 3 get a section title. Styles 4 and 5 receive tab stops but no
            ' title and no heading rows.
            Select Case style
               Case 1
                  ReportPrinter.WriteSectionTitle(labels(95), 0, he)
               Case 2
                  ReportPrinter.WriteSectionTitle(labels(96), 0, he)
               Case 3
                  ReportPrinter.WriteSectionTitle(labels(103), 0, he)
            End Select
            Select Case style
               Case 1, 2, 3, 5
                  ReportPrinter.ApplyTabStops(rulers(9), he)
               Case 4
                  ReportPrinter.ApplyTabStops(rulers(2), he)
            End Select
            ReportPrinter.ApplyFormatting(he, 1, 0)

            Select Case style
               Case 1        'heading
                  ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, (model.ConfLevelStr & StringTable.GetString(912599)), 0, (model.ConfLevelStr & StringTable.GetString(912614)), 0, he)
                  ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, he)
                  ReportPrinter.WriteRow(StringTable.GetString(553675), 0, model.Mdl.VLab(model.YPos), 0, model.Mdl.VLab(model.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, he)
               Case 2        'heading
                  ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, (model.ConfLevelStr & StringTable.GetString(912599)), 0, (model.ConfLevelStr & StringTable.GetString(912614)), 0, he)
                  ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, he)
                  ReportPrinter.WriteRow(StringTable.GetString(553675), 0, model.Mdl.VLab(model.YPos), 0, model.Mdl.VLab(model.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(863793), 0, StringTable.GetString(863793), 0, he)
               Case 3
                  ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, "", 0, he)
                  ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, "", 0, he)
                  ReportPrinter.WriteRow(StringTable.GetString(553675), 0, model.Mdl.VLab(model.YPos), 0, model.Mdl.VLab(model.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, "", 0, he)

            End Select
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 5
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(labels(13), 0, he)
            ReportPrinter.ApplyTabStops(rulers(15), he)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(800643), 0, "", 0, StringTable.GetString(800326), 0, "", 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(1169240), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, "", 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(1169257), 0, StringTable.GetString(799963), 0, (model.AlphaTestsStr & StringTable.GetString(898819)), 0, "", 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 6
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(labels(3), 0, he)
            ReportPrinter.ApplyTabStops(rulers(7), he)
            ReportPrinter.ApplyFormatting(he, 1, 0)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, labels(44), 0, labels(45), 0, labels(47), 0, he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, model.ConfLevelStr & StringTable.GetString(909678) & labels(46), 0, model.ConfLevelStr & StringTable.GetString(909678) & labels(46), 0, StringTable.GetString(821983), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 10
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(labels(6), 0, he)
            ReportPrinter.ApplyTabStops(rulers(23), he)
            ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, labels(9), 0, labels(18), 0, labels(20), 0, labels(168), 0, labels(169), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 11
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(847101), 0, he)
            ReportPrinter.ApplyTabStops(rulers(19), he)
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, "", 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(836215), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, "", 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         ' Cases 12 and 13 apply formatting without first setting rulers(1) tab stops, unlike the
         ' other cases.
         Case 12
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1169276), 0, he)
            ReportPrinter.ApplyTabStops(rulers(10), he)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 13
            he.TitleRuler = rulers(6).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1169381), 0, he)
            ReportPrinter.ApplyTabStops(rulers(10), he)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, he)
            ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 14
            he.TitleRuler = rulers(13).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, he)
            ReportPrinter.ApplyTabStops(rulers(11), he)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
         Case 16
            he.TitleRuler = rulers(1).Clone
            ReportPrinter.WriteTitleBlock(he)
            ReportPrinter.ApplyTabStops(rulers(1), he)
            ReportPrinter.ApplyFormatting(he, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, he)
            ReportPrinter.ApplyTabStops(rulers(5), he)
            ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, he)
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, he)
            ReportPrinter.ApplyFormatting(he, 0, 0)
      End Select
   End Sub
   ''' <summary>
   ''' In mode 0 the residual is taken on the original scale, with the intercept divided by (1 -
   ''' Rho). For example, Beta0 = 3 and Rho = 0.4 give 5. In any other mode, both the response and
   ''' the predictors are adjusted by Rho times the previous row. The observations built here are
   ''' returned to the caller through obs and prevObs.
   ''' </summary>
   Public Function ComputeResidual(ByRef mode As Integer, ByRef rowIndex As Integer, ByRef iterIdx As Integer, ByRef model As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType, ByRef prevObs As PoissonModels.MLObsType) As Double

      Dim s As Double
      Dim nx, k As Integer
      Dim curRow, prevRow As Integer
      Dim TR As Double
      If mode = 0 Then
         ' Mode 0 needs rowIndex of at least 1; the adjusted mode needs at least 2, because it
         ' reads the previous row.
         If rowIndex > 0 Then
            curRow = model.A.Row(rowIndex)
            RegressionEngine2.BuildObservation(curRow, model, obs)
            TR = obs.Xd(model.MCY)
            If Not (TR = -1.7E+308) Then    ' If missing, use Missing value
               s = model.CO.Beta(iterIdx, 0) / (1.0# - model.CO.Rho)
               For k = 1 To model.NAX
                  nx = model.i(k)
                  s = s + (obs.Xd(nx) * model.CO.Beta(iterIdx, nx))
               Next k
               ComputeResidual = TR - s
            Else
               ComputeResidual = -1.7E+308
            End If
         Else
            ComputeResidual = -1.7E+308
         End If
      Else
         If rowIndex > 1 Then

            prevRow = model.A.Row(rowIndex - 1)
            curRow = model.A.Row(rowIndex)
            RegressionEngine2.BuildObservation(prevRow, model, prevObs)
            RegressionEngine2.BuildObservation(curRow, model, obs)
            TR = obs.Xd(model.MCY) - (model.CO.Rho * prevObs.Xd(model.MCY))

            If Not (TR = -1.7E+308) Then    ' If missing, use Missing value
               s = model.CO.Beta(iterIdx, 0)

               For k = 1 To model.NAX
                  nx = model.i(k)
                  Dim xx As Double = obs.Xd(nx) - (model.CO.Rho * prevObs.Xd(nx)) ' xx Transformed
                  s = s + (xx * model.CO.Beta(iterIdx, nx))
               Next k
               ComputeResidual = (TR - s)
            Else
               ComputeResidual = -1.7E+308
            End If
         Else
            ComputeResidual = -1.7E+308
         End If
      End If

   End Function
   ''' <summary>
   ''' The option codes are read as 4-character numeric fields from three concatenated resource
   ''' strings. For example, a string 12 characters long gives NOh = 3, taken from characters 1–4,
   ''' 5–8 and 9–12. Each code's sign in Oh records whether its cell held 0 before any preset is
   ''' applied. The value of cells(240) then selects a preset, and unlisted values leave the cells
   ''' unchanged.
   ''' </summary>
   Public Sub LoadRowFlags(ByRef model As BootSettings.MRType, ByRef cells() As ReportTypes.CellRecord)
      Dim k, code As Integer
      Dim codes As String
      model.AllRows = Math.Abs(cells(106).Values(0))
      codes = StringTable.GetString(1163005)
      codes = codes & StringTable.GetString(1163110)
      codes = codes & StringTable.GetString(1163207)
      model.NOh = Len(codes) / 4
      ReDim model.Oh(model.NOh)
      For k = 1 To model.NOh
         code = Val(Mid(codes, (k - 1) * 4 + 1, 4))
         If cells(code).Values(0) = 0 Then
            model.Oh(k) = -code
         Else
            model.Oh(k) = code
         End If
      Next k
      ' Preset 1 turns every listed code on. Presets 2 to 6 turn them all off and then switch on a
      ' fixed set; preset 2 also clears AllRows.
      Select Case cells(240).Values(0)
         Case 1
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 1
            Next
         Case 2
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            model.AllRows = 0
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(216).Values(0) = 1
            cells(198).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(235).Values(0) = 1
            cells(221).Values(0) = 1
            cells(222).Values(0) = 1
         Case 3
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(212).Values(0) = 1
            cells(214).Values(0) = 1
            cells(215).Values(0) = 1
            cells(242).Values(0) = 1
            cells(216).Values(0) = 1
            cells(288).Values(0) = 1
            cells(255).Values(0) = 1
            cells(221).Values(0) = 1
            cells(223).Values(0) = 1
            cells(224).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(113).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(235).Values(0) = 1
            cells(234).Values(0) = 1
         Case 4
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(215).Values(0) = 1
            cells(216).Values(0) = 1
            cells(255).Values(0) = 1
            cells(256).Values(0) = 1
            cells(221).Values(0) = 1
            cells(223).Values(0) = 1
            cells(224).Values(0) = 1
            cells(198).Values(0) = 1
            cells(113).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(235).Values(0) = 1
            cells(234).Values(0) = 1
            cells(236).Values(0) = 1
            cells(230).Values(0) = 1
         Case 5
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(213).Values(0) = 1
            cells(215).Values(0) = 1
            cells(216).Values(0) = 1
            cells(288).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(116).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(234).Values(0) = 1
         Case 6
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(217).Values(0) = 1
            cells(218).Values(0) = 1
            cells(225).Values(0) = 1
            cells(226).Values(0) = 1
            cells(227).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(234).Values(0) = 1
      End Select

   End Sub
   ''' <summary>
   ''' This matches LoadRowFlags in every step except the first resource string, 1169490 here, which
   ''' supplies a different set of leading codes.
   ''' </summary>
   Public Sub ApplyRowFlags(ByRef model As BootSettings.MRType, ByRef cells() As ReportTypes.CellRecord)
      Dim k, code As Integer
      Dim codes As String
      model.AllRows = Math.Abs(cells(106).Values(0))
      codes = StringTable.GetString(1169490)
      codes = codes & StringTable.GetString(1163110)
      codes = codes & StringTable.GetString(1163207)

      model.NOh = Len(codes) / 4
      ReDim model.Oh(model.NOh)
      For k = 1 To model.NOh
         code = Val(Mid(codes, (k - 1) * 4 + 1, 4))
         If cells(code).Values(0) = 0 Then
            model.Oh(k) = -code
         Else
            model.Oh(k) = code
         End If
      Next k

      Select Case cells(240).Values(0)
         Case 1
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 1
            Next
         Case 2
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            model.AllRows = 0
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(216).Values(0) = 1
            cells(198).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(235).Values(0) = 1
            cells(221).Values(0) = 1
            cells(222).Values(0) = 1
         Case 3
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(212).Values(0) = 1
            cells(214).Values(0) = 1
            cells(215).Values(0) = 1
            cells(242).Values(0) = 1
            cells(216).Values(0) = 1
            cells(288).Values(0) = 1
            cells(255).Values(0) = 1
            cells(221).Values(0) = 1
            cells(223).Values(0) = 1
            cells(224).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(113).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(235).Values(0) = 1
            cells(234).Values(0) = 1
         Case 4
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(215).Values(0) = 1
            cells(216).Values(0) = 1
            cells(255).Values(0) = 1
            cells(256).Values(0) = 1
            cells(221).Values(0) = 1
            cells(223).Values(0) = 1
            cells(224).Values(0) = 1
            cells(198).Values(0) = 1
            cells(113).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(235).Values(0) = 1
            cells(234).Values(0) = 1
            cells(236).Values(0) = 1
            cells(230).Values(0) = 1
         Case 5
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(213).Values(0) = 1
            cells(215).Values(0) = 1
            cells(216).Values(0) = 1
            cells(288).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(116).Values(0) = 1
            cells(231).Values(0) = 1
            cells(232).Values(0) = 1
            cells(234).Values(0) = 1
         Case 6
            For k = 1 To model.NOh
               cells(Math.Abs(model.Oh(k))).Values(0) = 0
            Next
            cells(257).Values(0) = 1
            cells(214).Values(0) = 1
            cells(198).Values(0) = 1
            cells(199).Values(0) = 1
            cells(217).Values(0) = 1
            cells(218).Values(0) = 1
            cells(225).Values(0) = 1
            cells(226).Values(0) = 1
            cells(227).Values(0) = 1
            cells(116).Values(0) = 1
            cells(119).Values(0) = 1
            cells(234).Values(0) = 1
      End Select

   End Sub
   ''' <summary>
   ''' XX is copied into XXI, which is then inverted in place with Epsilon as the tolerance. With an
   ''' intercept, the entry model.i(NAX + 1) moves to position 1 and each other entry k moves to k +
   ''' 1. For example, NAX = 2 maps i(1), i(2) and i(3) to positions 2, 3 and 1. The determinant
   ''' that the inversion returns is not kept.
   ''' </summary>
   Public Sub PrepareInverseMatrix(ByRef model As BootSettings.MRType)
      Dim tolerance, det As Double
      Dim rowVar, k2, k3, colVar, targetCol As Integer
      Dim cellRow, cellCol, targetRow, size As Integer
      If model.Mdl.NoInt = 0 Then
         size = model.NAX + 1
         ReDim model.Mat.XXI(size, size)
         For k2 = 1 To size
            rowVar = model.i(k2)
            If k2 <= model.NAX Then
               targetRow = k2 + 1
            Else
               targetRow = 1
            End If
            For k3 = 1 To size
               colVar = model.i(k3)
               If k3 <= model.NAX Then
                  targetCol = k3 + 1
               Else
                  targetCol = 1
               End If
               cellRow = model.IR(rowVar, colVar)
               cellCol = model.IC(rowVar, colVar)
               model.Mat.XXI(targetRow, targetCol) = model.Mat.XX(cellRow, cellCol)
            Next k3
         Next k2
      Else
         size = model.NAX
         ReDim model.Mat.XXI(size, size)
         For k2 = 1 To size
            rowVar = model.i(k2)
            For k3 = 1 To size
               colVar = model.i(k3)
               cellRow = model.IR(rowVar, colVar)
               cellCol = model.IC(rowVar, colVar)
               model.Mat.XXI(k2, k3) = model.Mat.XX(cellRow, cellCol)
            Next k3
         Next k2
      End If

      tolerance = ReportSettings.Epsilon
      MatrixPrinter.InvertMatrixInPlace(model.Mat.XXI, size, det, tolerance)

   End Sub
End Module
End Namespace
