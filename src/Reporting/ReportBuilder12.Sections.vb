Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

    ''' <summary>
    ''' The layout the observation reader and the fit read, from the slots LoadModel fills: the X
    ''' variables (NvX) before the categorical ones (NumCatVar), the response (YCol), the frequency
    ''' variable (WCol, WeightVar) and the validation variable (ValidationCol), TableColumns per row;
    ''' the search (slot 26), its term limit (slot 125), the reference group (slot 7), and the cutoff
    ''' counts wanted when the row table or its plots are asked for.
    ''' </summary>
    Private Sub InitializeModel()
        _dataSet.NvX = _dataSet.FactorMissingCount
        _dataSet.NumCatVar = _dataSet.CovariateCount
        _dataSet.YCol = _dataSet.ResponseIndex
        _dataSet.WeightVar = _dataSet.BlockCount
        _dataSet.WCol = If(_dataSet.BlockCount > 0, _dataSet.BlockIndex, 0)
        _dataSet.ValidationCol = _dataSet.RandomIndex
        _dataSet.TableColumns = _dataSet.TotalFactors
        _dataSet.SearchMethod = _dataSet.ModelOption
        _dataSet.MaxTerms = _dataSet.ManualOverride
        _dataSet.ReferenceGroup = _dataSet.NullsOption
        _dataSet.ReferenceIndex = _dataSet.NullsOption
        _dataSet.StoreResults = _dataSet.PlotFlag
    End Sub

    ''' <summary>
    ''' The full fit's statistics: the classification tables of the fitted rows and of the rows held
    ''' out for validation (observed by predicted group, margins in row and column 0), the deviance
    ''' and its degrees of freedom, the likelihood ratio test against the intercept-only model, and
    ''' the log-likelihoods the term tables compare.
    ''' </summary>
    Private Sub CalculateStatistics()
        Dim groups As Integer = _dataSet.GroupCount
        ReDim _dataSet.ClassificationTable1(groups, groups)
        ReDim _dataSet.ClassificationTable2(groups, groups)
        For obs As Integer = 1 To _dataSet.Nobs
            With _observations(obs)
                If .CI(0) < 1 OrElse .PredGroup < 1 Then Continue For
                For k As Integer = 1 To .Nrows
                    If .Vld(k) <> 0 Then
                        AddClassified(_dataSet.ClassificationTable1, .CI(0), .PredGroup, .Weights(k))
                    Else
                        AddClassified(_dataSet.ClassificationTable2, .CI(0), .PredGroup, .Weights(k))
                    End If
                Next
            End With
        Next
        _dataSet.LogLikeFull = _dataSet.LogLike
        _dataSet.LKDev = _dataSet.LogLike
        _dataSet.LKDevI = _dataSet.LogLikeNull
        _dataSet.LowLike = _dataSet.LogLikeNull
        _dataSet.SatLike = _dataSet.LogLikeSat
        _dataSet.Deviance = 2 * (_dataSet.LogLikeSat - _dataSet.LogLike)
        _dataSet.DegreesOfFreedom = _dataSet.Nobs * (groups - 1) - _subModel.NumBs
        _dataSet.ChiSquare = 2 * (_dataSet.LogLike - _dataSet.LogLikeNull)
        _dataSet.ChiSquareDf = _subModel.NumBs - _dataSet.ReportData.Intercept * (groups - 1)
        _dataSet.FitStatistic = _dataSet.RSquared
        _dataSet.ScaleStatistic = If(_dataSet.DegreesOfFreedom > 0, _dataSet.Deviance / _dataSet.DegreesOfFreedom, -1.7E+308)
        _dataSet.LogLikeResidual = _dataSet.LogLikeSat - _dataSet.LogLike
        _dataSet.ResidualFraction = _dataSet.RSquared
    End Sub

    Private Shared Sub AddClassified(ByRef table(,) As Double, ByVal observed As Integer, ByVal predicted As Integer, ByVal weight As Double)
        table(observed, predicted) += weight
        table(observed, 0) += weight
        table(0, predicted) += weight
        table(0, 0) += weight
    End Sub

    ''' <summary>
    ''' The mean predicted probability of each group, by observed group, over the rows ModelType
    ''' selects as WriteInfluenceDiagnostics does (1 every row, 2 the misclassified rows, 3 the rows
    ''' without a response), under that section's title.
    ''' </summary>
    Private Sub StorePredictions()
        Dim groups As Integer = _dataSet.GroupCount
        Dim sums(groups, groups) As Double
        Dim weights(groups) As Double
        For obs As Integer = 1 To _dataSet.Nobs
            With _observations(obs)
                If .PredGroup < 1 OrElse .Pred Is Nothing Then Continue For
                Select Case _dataSet.ModelType
                    Case 2
                        If .CI(0) < 1 OrElse .CI(0) = .PredGroup Then Continue For
                    Case 3
                        If .YMissing <> 1 Then Continue For
                End Select
                Dim observed As Integer = Math.Max(.CI(0), 0)
                weights(observed) += .Weight
                For g As Integer = 1 To groups
                    sums(observed, g) += .Weight * .Pred(g).Value
                Next
            End With
        Next
        _report.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyTabStops(_rulers(1), _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.WriteTitle2(StringTable.GetString(Choose(_dataSet.ModelType, 866611, 609880, 866662)), 0, _report)
        ReportPrinter.ApplyTabStops(_rulers(9), _report)
        Dim cells(7) As Object
        cells(1) = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
        For g As Integer = 1 To Math.Min(groups, 6)
            cells(g + 1) = _dataSet.ReportData.Cat(0).C(g)
        Next
        ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), 0, cells(4), 0, cells(5), 0, cells(6), 0, cells(7), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        For observed As Integer = 0 To groups
            If weights(observed) <= 0 Then Continue For
            ReDim cells(7)
            cells(1) = If(observed > 0, CStr(_dataSet.ReportData.Cat(0).C(observed)), "")
            For g As Integer = 1 To Math.Min(groups, 6)
                cells(g + 1) = ValueFormatter.FormatValue(sums(observed, g) / weights(observed), YFormat)
            Next
            ReportPrinter.WriteRow(cells(1), 0, cells(2), DoubleFlag, cells(3), DoubleFlag, cells(4), DoubleFlag, cells(5), DoubleFlag, cells(6), DoubleFlag, cells(7), DoubleFlag, _report)
        Next
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

    ''' <summary>
    ''' A plot of each row's value of design column against, for each group but the reference:
    ''' kind 0 its predicted probability, 1 its residual (indicator less probability), 2 the
    ''' Pearson residual, 3 the log odds against the reference group. The plot settings are slot
    ''' settingsSlot, the editing switch slot editSlot; the picture is counted in _bootstrapCount.
    ''' </summary>
    Private Sub FillPlotData(ByVal column As Integer, ByVal kind As Integer, ByVal settingsSlot As Integer, ByVal editSlot As Integer, ByVal titleSlot As Integer)
        Dim sp As ScatterPlots.SpInParmsType
        Dim data(0) As ScatterPlots.PlotArrayType
        Dim groups As Integer = _dataSet.GroupCount
        Dim reference As Integer = _dataSet.ReportData.Cat(0).RefIndex
        Dim n As Integer = 0
        For obs As Integer = 1 To _dataSet.Nobs
            With _observations(obs)
                If .Pred Is Nothing OrElse .Xd Is Nothing OrElse column > .Xd.GetUpperBound(0) Then Continue For
                For g As Integer = 1 To groups
                    If g = reference Then Continue For
                    Dim p As Double = .Pred(g).Value
                    Dim indicator As Double = If(.CI(0) = g, 1.0, 0.0)
                    Dim y As Double
                    Select Case kind
                        Case 0 : y = p
                        Case 1 : y = indicator - p
                        Case 2 : y = If(p > 0 AndAlso p < 1, (indicator - p) / Math.Sqrt(p * (1 - p)), -1.7E+308)
                        Case Else : y = If(p > 0 AndAlso reference > 0 AndAlso .Pred(reference).Value > 0, Math.Log(p / .Pred(reference).Value), -1.7E+308)
                    End Select
                    n += 1
                    ReDim Preserve data(n)
                    data(n).X = .Xd(column)
                    data(n).Y = y
                    data(n).Group = g
                    data(n).F = 1
                    data(n).W = .Weight
                Next
            End With
        Next
        If n = 0 Then Exit Sub
        sp.NumRows = n
        sp.NumGroups = groups
        ReDim sp.GroupName(groups)
        For g As Integer = 1 To groups
            sp.GroupName(g) = CStr(_dataSet.ReportData.Cat(0).C(g))
        Next
        sp.Labels.X = _dataSet.ReportData.df(column).Label
        sp.Labels.Y = _noteLines(titleSlot)
        sp.Labels.G = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
        sp.Labels.T = sp.Labels.Y
        sp.EditInteractive = CInt(_bandItems(editSlot).ParagraphValues(0))
        PlotWriter2.WritePlot(sp, data, _bootstrapCount, _plotLabels, _bandItems(settingsSlot).ParagraphValues(0), _panelForm)
    End Sub

    ''' <summary>The ROC curve of each group: sensitivity against 1 - specificity over the cutoffs.</summary>
    Private Sub WriteResidualPlots()
        CutoffPlot(Function(sensitivity, specificity, cutoff) 1 - specificity, Function(sensitivity, specificity) {sensitivity})
    End Sub

    ''' <summary>Sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteSurvivalPlots()
        CutoffPlot(Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity, specificity})
    End Sub

    ''' <summary>The sum of sensitivity and specificity of each group against the cutoff.</summary>
    Private Sub WriteHazardPlots()
        CutoffPlot(Function(sensitivity, specificity, cutoff) cutoff, Function(sensitivity, specificity) {sensitivity + specificity})
    End Sub

    ''' <summary>
    ''' A plot over the cutoffs of the row table (BuildCurveReport): for each group, the points
    ''' (x, y) of its counts at each cutoff, one line per group and value.
    ''' </summary>
    Private Sub CutoffPlot(ByVal x As Func(Of Double, Double, Double, Double), ByVal values As Func(Of Double, Double, Double()))
        Dim sp As ScatterPlots.SpInParmsType
        Dim data(0) As ScatterPlots.PlotArrayType
        Dim n As Integer = 0, lines As Integer = 0
        Dim names As New List(Of String) From {""}
        For g As Integer = 1 To _dataSet.GroupCount
            Dim first As Integer = lines
            For k As Integer = 1 To _dataSet.CutoffCount
                Dim cell As SectionVariable.ResultSet = Nothing
                cell.TruePositive = _dataSet.CutoffCounts(1, g, k)
                cell.FalsePositive = _dataSet.CutoffCounts(0, g, k)
                cell.FalseNegative = _dataSet.Weights(g) - cell.TruePositive
                cell.TrueNegative = _dataSet.Weights(0) - cell.TruePositive - cell.FalsePositive - cell.FalseNegative
                CrossProducts.ComputeRates(cell)
                If cell.Sensitivity = -1.7E+308 OrElse cell.Specificity = -1.7E+308 Then Continue For
                Dim ys() As Double = values(cell.Sensitivity, cell.Specificity)
                For v As Integer = 0 To ys.Length - 1
                    n += 1
                    ReDim Preserve data(n)
                    data(n).X = x(cell.Sensitivity, cell.Specificity, _dataSet.Cutoffs(k))
                    data(n).Y = ys(v)
                    data(n).Group = first + v + 1
                    data(n).F = 1
                    data(n).W = 1
                    lines = Math.Max(lines, first + v + 1)
                Next
            Next
            Do While names.Count <= lines
                names.Add(CStr(_dataSet.ReportData.Cat(0).C(g)))
            Loop
        Next
        If n = 0 Then Exit Sub
        sp.NumRows = n
        sp.NumGroups = lines
        sp.GroupName = names.ToArray()
        sp.Labels.G = _dataSet.ReportData.VLab(_dataSet.ResponseIndex)
        PlotWriter2.AddMetaFile(sp, _bootstrapCount, _plotLabels, "ROC")
        PlotWriter2.DrawScatterPlot(sp, data, True)
    End Sub

End Class
End Namespace
