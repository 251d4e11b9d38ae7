Namespace Reporting
''' <summary>
''' The report steps the logistic regressions (AnalysisReport, ReportBuilder12) share: the mean
''' predicted probabilities by observed group, the plots of a design column against the fit, and
''' the plots over the cutoffs of the classification table.
''' </summary>
Partial Module LogLinearModelHelpers

    ''' <summary>
    ''' The mean predicted probability of each group, by observed group, over the rows
    ''' data.ModelType selects (1 every row, 2 the misclassified rows, 3 the rows without a
    ''' response), under that section's title; the response's name heads the group column.
    ''' </summary>
    Public Sub WriteGroupPredictions(ByRef data As Cox.InputData, ByRef obs() As PoissonModels.MLObsType, ByVal responseName As String, ByVal valueFormat As String, ByVal digits As Integer, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Dim groups As Integer = data.GroupCount
        Dim sums(groups, groups) As Double
        Dim weights(groups) As Double
        For i As Integer = 1 To data.NumObs
            With obs(i)
                If .PredGroup < 1 OrElse .Pred Is Nothing Then Continue For
                Select Case data.ModelType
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
        header.TitleRuler = rulers(6)
        ReportPrinter.WriteTitleBlock(header)
        ReportPrinter.ApplyTabStops(rulers(1), header)
        ReportPrinter.ApplyFormatting(header, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(Choose(data.ModelType, 866611, 609880, 866662)), 0, header)
        ReportPrinter.ApplyTabStops(rulers(9), header)
        Dim cells(7) As Object
        cells(1) = responseName
        For g As Integer = 1 To Math.Min(groups, 6)
            cells(g + 1) = data.ReportData.Cat(0).C(g)
        Next
        ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), 0, cells(4), 0, cells(5), 0, cells(6), 0, cells(7), 0, header)
        ReportPrinter.ApplyFormatting(header, 0, 0)
        For observed As Integer = 0 To groups
            If weights(observed) <= 0 Then Continue For
            ReDim cells(7)
            cells(1) = If(observed > 0, CStr(data.ReportData.Cat(0).C(observed)), "")
            For g As Integer = 1 To Math.Min(groups, 6)
                cells(g + 1) = ValueFormatter.FormatValue(sums(observed, g) / weights(observed), valueFormat)
            Next
            ReportPrinter.WriteRow(cells(1), 0, cells(2), digits, cells(3), digits, cells(4), digits, cells(5), digits, cells(6), digits, cells(7), digits, header)
        Next
        ReportPrinter.WriteSectionBreaks(header)
    End Sub

    ''' <summary>
    ''' A plot of each row's value of design column against, for each group but the reference:
    ''' kind 0 its predicted probability, 1 its residual (indicator less probability), 2 the
    ''' Pearson residual, 3 the log odds against the reference group; written through the scatter
    ''' plot writer with the plot settings settings, counted in plotCount.
    ''' </summary>
    Public Sub WritePredictionPlot(ByRef data As Cox.InputData, ByRef obs() As PoissonModels.MLObsType, ByVal column As Integer, ByVal kind As Integer, ByVal yLabel As String, ByVal responseName As String, ByVal editInteractive As Integer, ByRef settings As String, ByRef plotCount As Integer, ByRef plotNames() As String, ByRef panel As FENBEFEN.PanelFrm)
        Dim sp As ScatterPlots.SpInParmsType
        Dim points(0) As ScatterPlots.PlotArrayType
        Dim groups As Integer = data.GroupCount
        Dim reference As Integer = data.ReportData.Cat(0).RefIndex
        Dim n As Integer = 0
        For i As Integer = 1 To data.NumObs
            With obs(i)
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
                    ReDim Preserve points(n)
                    points(n).X = .Xd(column)
                    points(n).Y = y
                    points(n).Group = g
                    points(n).F = 1
                    points(n).W = .Weight
                Next
            End With
        Next
        If n = 0 Then Exit Sub
        sp.NumRows = n
        sp.NumGroups = groups
        ReDim sp.GroupName(groups)
        For g As Integer = 1 To groups
            sp.GroupName(g) = CStr(data.ReportData.Cat(0).C(g))
        Next
        sp.Labels.X = data.ReportData.df(column).Label
        sp.Labels.Y = yLabel
        sp.Labels.G = responseName
        sp.Labels.T = yLabel
        sp.EditInteractive = editInteractive
        PlotWriter2.WritePlot(sp, points, plotCount, plotNames, settings, panel)
    End Sub

    ''' <summary>
    ''' A plot over the cutoffs of the classification table (CutoffCounts): for each group, the
    ''' points (x, y) of its rates at each cutoff, one line per group and value.
    ''' </summary>
    Public Sub WriteCutoffPlot(ByRef data As Cox.InputData, ByVal x As Func(Of Double, Double, Double, Double), ByVal values As Func(Of Double, Double, Double()), ByVal responseName As String, ByRef plotCount As Integer, ByRef plotNames() As String)
        Dim sp As ScatterPlots.SpInParmsType
        Dim points(0) As ScatterPlots.PlotArrayType
        Dim n As Integer = 0, lines As Integer = 0
        Dim names As New List(Of String) From {""}
        For g As Integer = 1 To data.GroupCount
            Dim first As Integer = lines
            For k As Integer = 1 To data.CutoffCount
                Dim cell As SectionVariable.ResultSet = Nothing
                cell.TruePositive = data.CutoffCounts(1, g, k)
                cell.FalsePositive = data.CutoffCounts(0, g, k)
                cell.FalseNegative = data.Weights(g) - cell.TruePositive
                cell.TrueNegative = data.Weights(0) - cell.TruePositive - cell.FalsePositive - cell.FalseNegative
                CrossProducts.ComputeRates(cell)
                If cell.Sensitivity = -1.7E+308 OrElse cell.Specificity = -1.7E+308 Then Continue For
                Dim ys() As Double = values(cell.Sensitivity, cell.Specificity)
                For v As Integer = 0 To ys.Length - 1
                    n += 1
                    ReDim Preserve points(n)
                    points(n).X = x(cell.Sensitivity, cell.Specificity, data.Cutoffs(k))
                    points(n).Y = ys(v)
                    points(n).Group = first + v + 1
                    points(n).F = 1
                    points(n).W = 1
                    lines = Math.Max(lines, first + v + 1)
                Next
            Next
            Do While names.Count <= lines
                names.Add(CStr(data.ReportData.Cat(0).C(g)))
            Loop
        Next
        If n = 0 Then Exit Sub
        sp.NumRows = n
        sp.NumGroups = lines
        sp.GroupName = names.ToArray()
        sp.Labels.G = responseName
        PlotWriter2.AddMetaFile(sp, plotCount, plotNames, "ROC")
        PlotWriter2.DrawScatterPlot(sp, points, True)
    End Sub

End Module
End Namespace
