' Builds residual diagnostic plots and stored outputs for a fitted ratio model held in a
' FitModels.CFitType record. ComputeResiduals and ComputeFittedValue work one row at a time
' through fit.Row, filling the transformed and raw residual arrays that the plot methods later
' read. CopyAndScaleData builds a second fit whose response is the scaled absolute transformed
' residual. Each plotting method copies display options from Sections, gathers qualifying rows
' into a 1-based array and hands it to PlotWriter2 or PlotRenderer; the studentized variants
' recompute predictions through ComputeCoefficients. Throughout, a value equal to -1.7E+308 is
' never used in arithmetic: it is either skipped or passed on.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter
#Region "Fields"
#End Region
#Region "Methods"

    'Plot residual errors vs. x values
    Private Sub PlotResiduals(ByVal plotType As Integer, ByVal optionsIndex As Integer, ByVal editIndex As Integer, ByRef fit As FitModels.CFitType, ByVal residLabel As String)
        Dim row As Integer, count As Integer
        Dim parms As ScatterPlots.SpInParmsType
        ' Nothing happens unless the fit's raw-residual flag is nonzero.
        If (fit.ShowResidPlotRaw <> 0) Then
            parms.EditInteractive = Sections(editIndex).Values(0)
            parms.VariableLabels = fit.VariableNames
            parms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            parms.Overlay = 0
            parms.PlotSubType = Sections(optionsIndex).PlotSubType
            parms.ShowRadiusPct = Sections(optionsIndex).ShowRadiusPct
            parms.ShowNoInt = Sections(optionsIndex).ShowNoInt
            parms.ShowAlpha = Sections(optionsIndex).ShowAlpha
            parms.NumGroups = 1
            ' GroupName is sized 0 to NumGroups so that index 1, the single group, exists. Index 0
            ' is left unset.
            ReDim parms.GroupName(0 To parms.NumGroups)
            ' NumRows starts at the full observation count only to size the point array below. It
            ' is overwritten with the kept count after the loop.
            parms.NumRows = fit.FPT.NumObs
            parms.DontChangeModel = 1
            parms.Labels.X = fit.FPT.LabX
            ' plotType selects only the labels: case 0 names the observed transformed response and
            ' case 1 uses the caller's residLabel. The plotted points are the same in both cases,
            ' and any other value leaves Y, T, M, T1 and T2 unset.
            Select Case plotType
                Case 0
                    parms.Labels.Y = "| " & fit.FPT.LabY
                    parms.Labels.T = parms.Labels.Y & " vs. " & parms.Labels.X
                    parms.Labels.M = "Original Variable X versus " & _modelLabel & " " & fit.FPT.Mdl0
                    parms.Labels.T1 = ""
                    parms.Labels.T2 = ""
                Case 1
                    parms.Labels.Y = "| " & residLabel
                    parms.Labels.T = parms.Labels.Y & " vs. " & parms.Labels.X
                    parms.Labels.M = "Original Variable X versus " & fit.FPT.Mdl0
                    parms.Labels.T1 = ""
                    parms.Labels.T2 = "Residual Errors (in [-1, +1]) from the Original Data"
            End Select
            parms.Labels.XVar = parms.Labels.X
            parms.Labels.YVar = parms.Labels.Y
            parms.Labels.G = ""
            parms.Labels.GV = ""
            parms.GroupName(1) = ""
            parms.Labels.XVarDataType = CellWriter.GetDataType(fit.XVar)
            parms.Labels.YVarDataType = DataTypes.DataKind.Number
            Dim points() As ScatterPlots.PlotArrayType
            ' Points are filled from index 1, so slot 0 stays unused and the array can be longer
            ' than the number of kept rows.
            ReDim points(0 To parms.NumRows)
            count = 0
            For row = 1 To fit.FPT.NumObs
                ' A row is kept only when both its raw X and its raw residual differ from
                ' -1.7E+308. AndAlso skips the residual lookup once X fails.
                If (fit.XRaw(row) <> -1.7E+308 AndAlso fit.ResidRaw(row) <> -1.7E+308) Then
                    count = count + 1
                    With points(count)
                        .X = fit.XRaw(row)
                        ' ComputeResiduals stores the raw residual as predicted minus observed, so
                        ' negating it plots observed minus predicted. For example, a prediction of
                        ' 10 and an observation of 12 give ResidRaw -2 and a plotted Y of 2.
                        .Y = -fit.ResidRaw(row)
                        .Group = 1
                        .F = 1.0
                        .W = 1.0
                        .Row = row
                        .Text = row.ToString
                    End With
                End If
            Next row
            ' Tells the writer how many leading points (1 to count) are real.
            parms.NumRows = count
            parms.OutMsg = "-|Residual Errors| vs. X Raw"
            ' Yields to pending UI events before and after the plot write.
            ProgressReporter.DoEvents()
            Call PlotWriter2.WritePlot(parms, points, fit.FPT.NumPlots, fit.WmfName, Sections(optionsIndex).Values(0), _panelForm)
            ProgressReporter.DoEvents()
        End If
    End Sub

    'Studentized residual errors vs. x values
    Private Sub PlotTransformedResiduals(ByVal optionsIndex As Integer, ByVal editIndex As Integer, ByRef fit As FitModels.CFitType)
        Dim count As Integer, row As Integer
        Dim resid As Double, studentized As Double
        Dim parms As ScatterPlots.SpInParmsType, points As ScatterPlots.PlotArrayType(), stdErr As Double, predTran As Double, predRaw As Double
        ' Enabled by the value of section 90 rather than by a flag on the fit.
        If (Sections(90).Values(0) <> 0) Then
            parms.EditInteractive = Sections(editIndex).Values(0)
            parms.VariableLabels = fit.VariableNames
            parms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            parms.Overlay = 0
            parms.PlotSubType = Sections(optionsIndex).PlotSubType
            parms.ShowRadiusPct = Sections(optionsIndex).ShowRadiusPct
            parms.ShowNoInt = Sections(optionsIndex).ShowNoInt
            parms.ShowAlpha = Sections(optionsIndex).ShowAlpha
            parms.NumGroups = 1
            ReDim parms.GroupName(0 To parms.NumGroups)
            parms.NumRows = fit.FPT.NumObs
            parms.DontChangeModel = 1
            parms.Labels.X = fit.FPT.LabX
            parms.Labels.Y = "Studentized (by s*sqrt(v)) Residual Errors (in [-1, 1]) " & fit.FPT.LabTranY
            parms.Labels.T = parms.Labels.Y & " vs. " & parms.Labels.X
            parms.Labels.M = "Original Variable X versus " & _modelLabel & " " & fit.FPT.Mdl0
            parms.Labels.T1 = ""
            parms.Labels.T2 = ""
            parms.Labels.XVar = parms.Labels.X
            parms.Labels.YVar = parms.Labels.Y
            parms.Labels.G = ""
            parms.Labels.GV = ""
            parms.GroupName(1) = ""
            parms.Labels.XVarDataType = CellWriter.GetDataType(fit.XVar)
            parms.Labels.YVarDataType = DataTypes.DataKind.Number
            ReDim points(0 To parms.NumRows)
            count = 0
            For row = 1 To fit.FPT.NumObs
                If (fit.XRaw(row) <> -1.7E+308 AndAlso fit.ResidRaw(row) <> -1.7E+308) Then
                    ' Recomputes the prediction at this raw X. predTran and stdErr are used below;
                    ' predRaw is not used here.
                    Call ComputeCoefficients(fit.XRaw(row), 50.0R, fit, predRaw, predTran, stdErr)
                    resid = -1.7E+308
                    studentized = -1.7E+308
                    ' The residual is formed on the transformed scale as observed minus predicted,
                    ' and only when neither value is -1.7E+308.
                    If (fit.YTran(row) <> -1.7E+308 And predTran <> -1.7E+308) Then
                        resid = fit.YTran(row) - predTran
                    End If
                    ' Divides by the standard error only when it is positive. For example, resid
                    ' 0.6 with stdErr 0.3 gives 2.0, while stdErr 0 leaves studentized at
                    ' -1.7E+308.
                    If (resid <> -1.7E+308 And stdErr > 0.0R) Then
                        studentized = resid / stdErr
                    End If
                    ' Unlike the probability plot, a point is added even when studentizing failed,
                    ' so its Y can be -1.7E+308.
                    count = count + 1
                    With points(count)
                        .X = fit.XRaw(row)
                        .Y = studentized
                        .Group = 1
                        .F = 1.0
                        .W = 1.0
                        .Row = row
                        .Text = row.ToString
                    End With
                End If
            Next row
            parms.NumRows = count
            parms.OutMsg = "Studentized (by s*sqrt(v)) Residual Errors (in [-1, 1]) vs. X Raw"
            ProgressReporter.DoEvents()
            Call PlotWriter2.WritePlot(parms, points, fit.FPT.NumPlots, fit.WmfName, Sections(optionsIndex).Values(0), _panelForm)
            ProgressReporter.DoEvents()
        End If
    End Sub

    'Transformed Residual Errors against values of Transformed X
    Private Sub ShowResidualPlot(ByVal optionsIndex As Integer, ByVal editIndex As Integer, ByRef fit As FitModels.CFitType)
        Dim row As Integer, count As Integer
        Dim parms As ScatterPlots.SpInParmsType, points() As ScatterPlots.PlotArrayType
        ' Gated by the fit's transformed-residual flag.
        If (fit.ShowResidPlotTrans <> 0) Then
            parms.EditInteractive = Sections(editIndex).Values(0)
            parms.VariableLabels = fit.VariableNames
            parms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            parms.Overlay = 0
            parms.PlotSubType = Sections(optionsIndex).PlotSubType
            parms.ShowRadiusPct = Sections(optionsIndex).ShowRadiusPct
            parms.ShowNoInt = Sections(optionsIndex).ShowNoInt
            parms.ShowAlpha = Sections(optionsIndex).ShowAlpha
            parms.NumGroups = 1
            ReDim parms.GroupName(0 To parms.NumGroups)
            parms.NumRows = fit.FPT.NumObs
            parms.DontChangeModel = 1
            parms.Labels.X = fit.FPT.LabTranX
            parms.Labels.Y = "| " & fit.FPT.LabTranY
            parms.Labels.XVar = parms.Labels.X
            parms.Labels.YVar = parms.Labels.Y
            parms.Labels.M = "Original Variable X versus " & _modelLabel & " " & fit.FPT.Mdl0
            parms.Labels.T1 = ""
            parms.Labels.T2 = ""
            parms.Labels.G = ""
            parms.Labels.GV = ""
            parms.GroupName(1) = ""
            parms.Labels.T = parms.Labels.Y & " vs. " & parms.Labels.X
            ' The X axis takes the source column's data type only when XTransNo is 6; otherwise
            ' the type is Unknown.
            parms.Labels.XVarDataType = If(fit.FPT.XTransNo = 6, CellWriter.GetDataType(fit.XVar), DataTypes.DataKind.Unknown)
            parms.Labels.YVarDataType = DataTypes.DataKind.Number
            ReDim points(0 To parms.NumRows)
            count = 0
            For row = 1 To fit.FPT.NumObs
                ' Rows are selected by the same raw X and raw residual test as the other plots,
                ' although the coordinates plotted below are the transformed X and the transformed
                ' residual.
                If (fit.XRaw(row) <> -1.7E+308 AndAlso fit.ResidRaw(row) <> -1.7E+308) Then
                    count = count + 1
                    With points(count)
                        .X = fit.XTran(row)
                        .Y = fit.ResidTran(row)
                        .Group = 1
                        .F = 1.0
                        .W = 1.0
                        .Row = row
                        .Text = row.ToString
                    End With
                End If
            Next row
            parms.NumRows = count
            parms.OutMsg = "|Residual Errors| vs. Transformed X"
            ProgressReporter.DoEvents()
            Call PlotWriter2.WritePlot(parms, points, fit.FPT.NumPlots, fit.WmfName, Sections(optionsIndex).Values(0), _panelForm)
            ProgressReporter.DoEvents()
        End If
    End Sub

    'Probability plot of studentized residual errors
    Private Sub AddResidualStatistics(ByVal optionsIndex As Integer, ByVal editIndex As Integer, ByRef fit As FitModels.CFitType)
        Dim count As Integer, savedYVar As Integer, values() As Double, row As Integer, resid As Double, stdErr As Double, predTran As Double, predRaw As Double
        ' Enabled by the value of section 91.
        If (Sections(91).Values(0) <> 0) Then
            ' DataType and InSp.Offset are changed on the fit and are not restored when the method
            ' ends.
            fit.FPT.DataType = 1
            fit.FPT.InSp.Offset = 60
            ' values is 1-based like the point arrays. Only rows with a usable studentized
            ' residual are stored, so count can be smaller than NumObs.
            ReDim values(0 To fit.FPT.NumObs)
            count = 0
            For row = 1 To fit.FPT.NumObs
                If (fit.XRaw(row) <> -1.7E+308 AndAlso fit.ResidRaw(row) <> -1.7E+308) Then
                    Call ComputeCoefficients(fit.XRaw(row), 50.0R, fit, predRaw, predTran, stdErr)
                    resid = -1.7E+308
                    Dim studentized As Double = -1.7E+308
                    If (fit.YTran(row) <> -1.7E+308 And predTran <> -1.7E+308) Then
                        resid = fit.YTran(row) - predTran
                    End If
                    If (resid <> -1.7E+308 And stdErr > 0.0R) Then
                        studentized = resid / stdErr
                        count = count + 1
                        values(count) = studentized
                    End If
                End If
            Next row
            ' The fit's own YVar is swapped into FPT for the probability plot, and the previous
            ' FPT value is put back afterwards. FPT.YVar is therefore unchanged once the method
            ' returns.
            savedYVar = fit.FPT.YVar
            fit.FPT.YVar = fit.YVar
            ' Sorts the collected studentized values into the order the probability plot reads.
            Call ArraySorter.Sort(count, values)
            ProgressReporter.DoEvents()
            ' With no usable residuals the sort still runs, but no plot is created.
            If (count > 0) Then
                Call PlotRenderer.CreateProbPlot(Sections(optionsIndex), Sections(editIndex), fit.VariableNames, fit.FPT.NumPlots, fit.WmfName, count, values, "Studentized (by s*sqrt(v)) Residual Errors (in [-1, 1]) " & fit.FPT.LabTranY, _panelForm, 1, 0.0R)
            End If
            ProgressReporter.DoEvents()
            fit.FPT.YVar = savedYVar
        End If
    End Sub

    'Initialize Plot Title structure for regression plotting
    Private Sub SetReportTitles(ByRef fit As FitModels.CFitType)
        ' Clears the report before the titles are set, so earlier title state is discarded.
        Call ReportPrinter.ResetDocument(_report)
        ReportSettings.PageLayout.PageBreakFlag = -1
        With _report.Ptt
            .Title = "Residual Diagnostic Plots"
            .Line1a = "Response: "
            ' Column names are looked up in ReportSettings.Columns by the fit's response and
            ' predictor indices.
            .Line1b = ReportSettings.Columns(fit.YVar)
            .Line2a = "Predictor: "
            .Line2b = ReportSettings.Columns(fit.XVar)
        End With
        _report.FirstSectionTitle = 1
    End Sub

    ''' <summary>
    ''' Builds target as a second fit whose response is the absolute transformed residual of source
    ''' times source.ScaleFactor. Only rows that FilterEngine allows are kept, and errorCode reports
    ''' whether the result is usable.
    ''' </summary>
    Private Sub CopyAndScaleData(ByRef source As FitModels.CFitType, ByRef target As FitModels.CFitType, ByRef errorCode As Integer)
        Dim power As Integer, row As Integer, product As Double
        Dim validCount As Integer
        errorCode = 0
        ' target.FPT.NumObs is read here before it is copied from source below, so on entry it
        ' must already be at least source.FPT.NumObs for the row loop to stay inside these arrays.
        ' ReDim without Preserve discards earlier contents. When MaxPower is 1 or less, only a
        ' minimal power table is allocated, since no powers are filled.
        If (target.FPT.MaxPower > 1) Then
            ReDim target.XPwr(0 To target.FPT.MaxPower, 0 To target.FPT.NumObs)
        Else
            ReDim target.XPwr(0 To 1, 0 To 0)
        End If
        ReDim target.ResidTran(0 To target.FPT.NumObs)
        ReDim target.PredVal(0 To target.FPT.NumObs)
        ReDim target.ResidRaw(0 To target.FPT.NumObs)
        ReDim target.XTran(0 To target.FPT.NumObs)
        ReDim target.YTran(0 To target.FPT.NumObs)
        ReDim target.XRaw(0 To target.FPT.NumObs)
        ReDim target.YRaw(0 To target.FPT.NumObs)
        ' Extremes start at opposite ends of the Double range so that the first valid row replaces
        ' both min and max.
        target.FPT.YRawMin = 1.7E+308
        target.FPT.YRawMax = -1.7E+308
        target.FPT.XRawMin = 1.7E+308
        target.FPT.XRawMax = -1.7E+308
        target.FPT.YTranMin = 1.7E+308
        target.FPT.YTranMax = -1.7E+308
        target.FPT.XTranMin = 1.7E+308
        target.FPT.XTranMax = -1.7E+308
        validCount = 0
        target.FPT.NumObs = source.FPT.NumObs
        For row = 1 To target.FPT.NumObs
            If (FilterEngine.IsRowAllowed(row) = True) Then
                target.XRaw(row) = source.XRaw(row)
                target.XTran(row) = source.XTran(row)
                ' Powers are built by repeated multiplication from the first power. For example,
                ' XTran 3 with MaxPower 3 stores XPwr(2)=9 and XPwr(3)=27. Slots 0 and 1 are not
                ' filled here.
                If (target.XTran(row) <> -1.7E+308 AndAlso target.FPT.MaxPower > 1) Then
                    product = target.XTran(row)
                    For power = 2 To target.FPT.MaxPower
                        product = product * target.XTran(row)
                        target.XPwr(power, row) = product
                    Next power
                End If
                If (source.ResidTran(row) = -1.7E+308) Then
                    target.YRaw(row) = -1.7E+308
                    target.YTran(row) = -1.7E+308
                Else
                    ' The raw and transformed responses get the same value: the size of the
                    ' transformed residual scaled by ScaleFactor. For example, a residual of -0.4
                    ' with a factor of 2.5 gives 1.0 for both.
                    target.YRaw(row) = System.Math.Abs(source.ResidTran(row)) * source.ScaleFactor
                    target.YTran(row) = System.Math.Abs(source.ResidTran(row)) * source.ScaleFactor
                End If
                ' Only rows with both a response and a transformed X count toward validCount and
                ' the ranges. Raw X is not tested here.
                If (target.YTran(row) <> -1.7E+308) Then
                    If (target.XTran(row) <> -1.7E+308) Then
                        validCount = validCount + 1
                        If (target.YRaw(row) < target.FPT.YRawMin) Then
                            target.FPT.YRawMin = target.YRaw(row)
                        End If
                        If (target.YRaw(row) > target.FPT.YRawMax) Then
                            target.FPT.YRawMax = target.YRaw(row)
                        End If
                        If (target.XRaw(row) < target.FPT.XRawMin) Then
                            target.FPT.XRawMin = target.XRaw(row)
                        End If
                        If (target.XRaw(row) > target.FPT.XRawMax) Then
                            target.FPT.XRawMax = target.XRaw(row)
                        End If
                        If (target.YTran(row) < target.FPT.YTranMin) Then
                            target.FPT.YTranMin = target.YTran(row)
                        End If
                        If (target.YTran(row) > target.FPT.YTranMax) Then
                            target.FPT.YTranMax = target.YTran(row)
                        End If
                        If (target.XTran(row) < target.FPT.XTranMin) Then
                            target.FPT.XTranMin = target.XTran(row)
                        End If
                        If (target.XTran(row) > target.FPT.XTranMax) Then
                            target.FPT.XTranMax = target.XTran(row)
                        End If
                    End If
                End If
            Else
                ' Rows the filter rejects are set to -1.7E+308 in all four arrays, so later steps
                ' skip them.
                target.YRaw(row) = -1.7E+308
                target.YTran(row) = -1.7E+308
                target.XRaw(row) = -1.7E+308
                target.XTran(row) = -1.7E+308
            End If
        Next row
        ProgressReporter.DoEvents()
        ' The checks run in order and only the first failure is reported: 49 when transformed X
        ' has no spread, 50 when the response has none, 51 when no row qualified. With exactly one
        ' valid row, min equals max and the result is 49. With none, the extremes keep their
        ' starting values, which differ, so the code falls through to 51.
        If (target.FPT.XTranMax = target.FPT.XTranMin) Then
            errorCode = 49
        Else
            If (target.FPT.YTranMax = target.FPT.YTranMin) Then
                errorCode = 50
            Else
                If (validCount = 0) Then
                    errorCode = 51
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets fit.YYHat for the row in fit.Row: -1.7E+308 when that row's transformed X is -1.7E+308,
    ''' the model value otherwise.
    ''' </summary>
    Private Sub UpdatePredictedValue(ByRef fit As FitModels.CFitType)
        If (fit.XTran(fit.Row) = -1.7E+308) Then
            fit.YYHat = -1.7E+308
            Exit Sub
        End If
        Call ComputeFittedValue(fit)
    End Sub

    Private Sub ComputeResiduals(ByRef fit As FitModels.CFitType)
        Dim missingX As Integer, rawValue As Double
        missingX = 0
        If (fit.XTran(fit.Row) = -1.7E+308) Then
            missingX = 1
        End If
        ' A transformed X of -1.7E+308 sets the fitted value, both residuals and the raw response
        ' for this row to -1.7E+308. PredVal is left untouched on this path.
        If (missingX = 1) Then
            fit.YYHat = -1.7E+308
            fit.ResidVal = -1.7E+308
            fit.ResidTran(fit.Row) = -1.7E+308
            fit.ResidRaw(fit.Row) = -1.7E+308
            fit.YRaw(fit.Row) = -1.7E+308
        Else
            Call ComputeFittedValue(fit)
            ' Or evaluates both sides, and either -1.7E+308 makes both residuals unusable.
            ' rawValue is set to -1.7E+308 too, so any stored prediction matches.
            If (fit.YTran(fit.Row) = -1.7E+308 Or fit.YYHat = -1.7E+308) Then
                fit.ResidVal = -1.7E+308
                fit.ResidRaw(fit.Row) = -1.7E+308
                fit.ResidTran(fit.Row) = -1.7E+308
                rawValue = -1.7E+308
            Else
                ' The transformed residual is observed minus fitted.
                fit.ResidVal = fit.YTran(fit.Row) - fit.YYHat
                fit.ResidTran(fit.Row) = fit.ResidVal
                ' The raw residual is the back-transformed fitted value minus the back-transformed
                ' observation, the opposite sign to the transformed residual. If either
                ' back-transform returns -1.7E+308, the raw residual stays -1.7E+308.
                rawValue = CurveFitRoutines.InverseTransform(fit.FPT.YTransNo, fit.YYHat)
                fit.ResidRaw(fit.Row) = -1.7E+308
                If (rawValue <> -1.7E+308) Then
                    fit.ResidRaw(fit.Row) = rawValue
                    Dim obsValue As Double = CurveFitRoutines.InverseTransform(fit.FPT.YTransNo, fit.YTran(fit.Row))
                    If (obsValue <> -1.7E+308) Then
                        fit.ResidRaw(fit.Row) = fit.ResidRaw(fit.Row) - obsValue
                    Else
                        fit.ResidRaw(fit.Row) = -1.7E+308
                    End If
                End If
            End If
            ' When StorePred is 1, the back-transformed fitted value is kept for the row even if
            ' the raw residual could not be formed.
            If (fit.StorePred = 1) Then
                fit.PredVal(fit.Row) = rawValue
            End If
        End If
    End Sub

    'Fitted value of the ratio model at the current row
    Private Sub ComputeFittedValue(ByRef fit As FitModels.CFitType)
        Dim numer As Double, denom As Double, failed As Integer, parm As Integer, termIndex As Integer
        ' The numerator starts at Beta(1) and the denominator at 1, so the leading coefficient
        ' sits only in the numerator.
        numer = fit.FPT.Beta(1)
        denom = 1.0R
        failed = 0
        ' Parameter parm maps to term Model1(parm - 1). A term numbered at most InnNumerLimit adds
        ' to the numerator, any other to the denominator. For example, Beta(1)=1, a numerator term
        ' worth 2 with Beta(2)=0.5 and a denominator term worth 4 with Beta(3)=0.25 give numer 2,
        ' denom 2 and YYHat 1.
        For parm = 2 To fit.FPT.NumParms
            termIndex = parm - 1
            Dim term As Integer = fit.FPT.Model1(termIndex)
            Dim termValue As Double = GroupUpdater.EvaluateTerm(fit.FPT.Inn(term), fit.XTran(fit.Row), fit.FPT.Add(term), fit.FPT.Mult(term))
            ' A failed term sets failed, but the loop still evaluates the remaining parameters.
            If (termValue = -1.7E+308) Then
                failed = 1
            ElseIf (term <= fit.FPT.InnNumerLimit) Then
                numer = numer + termValue * fit.FPT.Beta(parm)
            Else
                denom = denom + termValue * fit.FPT.Beta(parm)
            End If
        Next parm
        ' The result is -1.7E+308 when any term failed or when the denominator is exactly zero.
        If (failed = 1) Then
            fit.YYHat = -1.7E+308
        ElseIf (System.Math.Abs(denom) > 0.0R) Then
            fit.YYHat = numer / denom
        Else
            fit.YYHat = -1.7E+308
        End If
    End Sub

    Private Sub StoreResidualOutputs(ByRef fit As FitModels.CFitType)
        ' StoreCheck records whether any output column was requested.
        fit.StoreCheck = 0
        If (fit.StoreResid > 0 Or fit.StoreYhat > 0 Or fit.StoreUCL > 0 Or fit.StoreLCL > 0) Then
            fit.StoreCheck = 1
            ' The loop counter is the fit's own Row1 field, so after the loop it is left at NumObs
            ' + 1 for any other code that reads Row1.
            For fit.Row1 = 1 To fit.FPT.NumObs
                Dim stdErr As Double, tranResid As Double, predRaw As Double, rawResid As Double, predTran As Double, studentized As Double
                Call ComputeCoefficients(fit.XRaw(fit.Row1), 50.0R, fit, predRaw, predTran, stdErr)
                rawResid = -1.7E+308
                tranResid = -1.7E+308
                ' Here the raw residual is observed minus predicted, computed from the fresh
                ' prediction rather than read from ResidRaw. Its sign is opposite to the stored
                ' raw residual.
                If (fit.YRaw(fit.Row1) <> -1.7E+308 And predRaw <> -1.7E+308) Then
                    rawResid = fit.YRaw(fit.Row1) - predRaw
                End If
                If (fit.YTran(fit.Row1) <> -1.7E+308 And predTran <> -1.7E+308) Then
                    tranResid = fit.YTran(fit.Row1) - predTran
                End If
                studentized = -1.7E+308
                If (tranResid <> -1.7E+308 And stdErr > 0.0R) Then
                    studentized = tranResid / stdErr
                End If
                ' Each requested output goes to the column number held in its Store field, at row
                ' Row1. A value of -1.7E+308 is passed to WriteNumber unchanged, and the
                ' studentized residual is written to the StoreLCL column.
                If (fit.StoreResid > 0) Then
                    Call CellWriter.WriteNumber(rawResid, fit.Row1, fit.StoreResid)
                End If
                If (fit.StoreYhat > 0) Then
                    Call CellWriter.WriteNumber(predRaw, fit.Row1, fit.StoreYhat)
                End If
                If (fit.StoreLCL > 0) Then
                    Call CellWriter.WriteNumber(studentized, fit.Row1, fit.StoreLCL)
                End If
            Next fit.Row1
        End If
    End Sub
#End Region
End Class
End Namespace
