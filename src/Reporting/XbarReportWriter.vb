Imports PlotDrawing = Reporting.DensityPlotTypes

Namespace Reporting

''' <summary>
''' Levey-Jennings chart (procedure 187): control measurements (cell 1, labelled by cell 2) in
''' run order against the target mean and standard deviation (cells 3, 4; the data's own when
''' left empty). Each run is checked by the control-chart run rules (ControlChartRules: one point
''' beyond 3 SD, two of three beyond 2 SD, four of five beyond 1 SD, eight on one side, fifteen
''' within 1 SD, eight beyond 1 SD, six in a row rising or falling). The report holds the summary
''' (cell 10) and the runs with their z-values and broken rules (cell 11); the chart (cell 12)
''' shows the runs with the mean and the 1, 2 and 3 SD lines.
''' </summary>
Friend NotInheritable Class XbarReportWriter

    ''' <summary>
    ''' Runs are collected first, then the mean and SD are fixed, then every run is checked against
    ''' the rules. Only after that are the tables and chart written, so broken, ruleCounts and Xruns
    ''' are complete before any output reads them.
    ''' </summary>
    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim titles() As String = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Dim vars() As DataTypes.ValueType
        Dim count, numVars, missing, n As Integer
        Dim values() As Object
        Dim parms As ChartTypes.QCXbarParmsType
        Dim points() As ChartTypes.Xbartype
        Dim labels() As String
        Dim mean, sd, sum, sumSquares As Double
        ValueTools.LoadLabels(procedureId, titles)
        ' The control variable, then the optional label variable.
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, factors)
        ' A count of zero means no control variable was given, so the procedure stops with a
        ' message and writes nothing.
        If count = 0 Then
            MsgBox(titles(22), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ReDim vars(2)
        vars(1) = factors(1).Var
        numVars = 1
        ' This second read reuses count and factors, so vars(1) must be taken from factors before
        ' it.
        CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, count, factors)
        If count > 0 Then
            numVars = 2
            vars(2) = factors(1).Var
            vars(2).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        End If
        ' The array is sized by the larger VarNo of the two entries, so both values(vars(k).VarNo)
        ' reads below fit.
        ReDim values(Math.Max(vars(1).VarNo, vars(2).VarNo))
        ' Both arrays are sized for every row, but only entries 1 to n get filled.
        ReDim points(CellWriter.GetCount()), labels(CellWriter.GetCount())
        For row As Integer = 1 To CellWriter.GetCount()
            If FilterEngine.IsRowAllowed(row) Then
                CellWriter.ReadRecord(row, numVars, vars, values, missing)
                ' A run with a missing control value is dropped, so run numbers 1 to n stay
                ' consecutive even when rows are skipped.
                If Not vars(1).IsMissing Then
                    n += 1
                    points(n).Count = 1
                    points(n).Segment = 1
                    points(n).Row = row
                    points(n).xbar = CDbl(values(vars(1).VarNo))
                    ' Without a label variable, the run is labelled by its row number.
                    labels(n) = If(numVars = 2, CStr(values(vars(2).VarNo)), CStr(row))
                    ' These two sums give the mean and SD in one pass. For example, values 9, 10
                    ' and 11 give sum 30 and sumSquares 302.
                    sum += points(n).xbar
                    sumSquares += points(n).xbar * points(n).xbar
                End If
            End If
        Next
        ' At least two runs are required because the SD formula below divides by n − 1.
        If n < 2 Then
            MsgBox(titles(23), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ' A non-numeric or empty target cell falls back to the data. Continuing the example, mean
        ' = 30 / 3 = 10 and sd = sqrt((302 − 300) / 2) = 1.
        mean = If(IsNumeric(cells(3).Values(0)), CDbl(cells(3).Values(0)), sum / n)
        sd = If(IsNumeric(cells(4).Values(0)), CDbl(cells(4).Values(0)), Math.Sqrt((sumSquares - sum * sum / n) / (n - 1)))
        ' A single segment is used, so centers and sigmas each hold one entry at (1, 1). After
        ' each call, flags is read at indexes 1 to 7.
        Dim centers(1, 1) As Double, sigmas(1, 1) As Double, flags() As Integer = Nothing
        Dim broken(n) As String, ruleCounts(7) As Integer
        centers(1, 1) = mean
        sigmas(1, 1) = sd
        parms.ChartType = 1
        For row As Integer = 1 To n
            ControlChartRules.ApplyChartRules(1, row, 1, parms, centers, sigmas, Nothing, Nothing, points, flags, panel)
            For rule As Integer = 1 To 7
                If flags(rule) <> 0 Then
                    ' Broken rule numbers are joined with spaces; a run breaking rules 1 and 3
                    ' gets "1 3".
                    broken(row) &= If(broken(row) = "", "", " ") & rule
                    ruleCounts(rule) += 1
                    ' Rules are checked in ascending order and Xruns is set only while it is still
                    ' 0, so it keeps the lowest-numbered rule broken.
                    If points(row).Xruns = 0 Then points(row).Xruns = rule
                End If
            Next
        Next
        ' The title ruler is initialized and the document reset before the five standard rulers
        ' are set.
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        If CInt(cells(10).Values(0)) <> 0 Then
            CrossProducts.StartTable("Levey-Jennings summary", {"", "Value"}, he, rulers)
            CrossProducts.WriteCells(he, "Runs", CStr(n))
            CrossProducts.WriteCells(he, "Mean", Format(mean, "0.000000"))
            CrossProducts.WriteCells(he, "Standard deviation", Format(sd, "0.000000"))
            For rule As Integer = 1 To 7
                CrossProducts.WriteCells(he, "Runs breaking rule " & rule, CStr(ruleCounts(rule)))
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(11).Values(0)) <> 0 Then
            CrossProducts.StartTable("Levey-Jennings runs", {"Run", "Value", "z", "Rules broken"}, he, rulers)
            For row As Integer = 1 To n
                ' z is the distance from the mean in SD units; with mean 10 and sd 1, a value of
                ' 12 gives 2.000000.
                CrossProducts.WriteCells(he, labels(row), CStr(points(row).xbar), Format((points(row).xbar - mean) / sd, "0.000000"), broken(row))
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(12).Values(0)) <> 0 Then
            Dim lines(9) As PlotDrawing.QCPlotLineDataType
            Dim plotCount, sectionCount As Integer
            Dim plotNames() As String = Nothing
            Dim sections(1) As ReportTypes.SectionListType
            For k As Integer = 0 To 9
                lines(k).Initialize(1)
            Next
            For row As Integer = 1 To n
                ' A point is marked when it broke any rule.
                PlotDrawing.AddXbarPoints(row, points(row).xbar, broken(row) <> "", lines(1).Groups(1), points(row).Xruns, labels(row), "", "")
            Next
            ' Each horizontal line is drawn through two points, at run 1 and run n.
            For Each x As Integer In {1, n}
                PlotDrawing.AddPlotPoint(x, mean, lines(2).Groups(1))
                ' Group 4 holds the 3 SD band, group 5 the 2 SD band and group Start the 1 SD
                ' band. With mean 10 and sd 1 these span 7–13, 8–12 and 9–11.
                PlotDrawing.AddPlotPoint(x, mean - 3 * sd, mean + 3 * sd, lines(4).Groups(1))
                PlotDrawing.AddPlotPoint(x, mean - 2 * sd, mean + 2 * sd, lines(5).Groups(1))
                PlotDrawing.AddPlotPoint(x, mean - sd, mean + sd, lines(PlotDrawing.PlotLineKind.Start).Groups(1))
            Next
            Dim subst As ScatterPlots.LabelSubstitutesType
            subst.T = "Levey-Jennings chart"
            subst.X = "Run"
            subst.Y = ColumnWriter.FormatFactor(New Factors.FactorType With {.Var = vars(1)}, 0, 0)
            ' The plotCount and plotNames passed here are then handed to WritePictureSection to
            ' place the chart.
            PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Individuals, n, lines, subst, 13, 14, plotCount, plotNames, 0, "", cells, panel, 0)
            ReportPrinter.WritePictureSection(plotCount, "Levey-Jennings chart", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
        End If
        ' The procedure settings follow the other sections, and the page display is refreshed
        ' last.
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
