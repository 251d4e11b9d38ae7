Namespace Reporting

''' <summary>
''' Area under the curve (procedure 106): for each response variable (cell 1) against the time
''' variable (cell 2), separately within each level of the subject variable (cell 3), the
''' trapezoidal area of the response above the baseline (cell 4) over the points in time order.
''' The report gives each curve's points, time range, largest response and area (cell 9) and,
''' with cell 10, the piece areas of the intervals; the curves are plotted (cells 11, 18).
''' </summary>
Friend NotInheritable Class LowerLimitReport

    ''' <summary>
    ''' The rows allowed by the filter are gathered once, sorted once by time, and then walked once
    ''' per response and subject. The summary table, the partial-area table and the plot all draw on
    ''' this pass and its points list.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim titles() As String = Nothing
        Dim responses() As Factors.FactorType = Nothing, others() As Factors.FactorType = Nothing
        Dim numResponses, count, missing, numGroups, maxVar, k As Integer
        Dim vars() As Factors.FactorType
        Dim values() As Object
        Dim baseline, area, piece As Double
        Dim groupNames(0) As String
        ValueTools.LoadLabels(procedureId, titles)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, numResponses, responses)
        CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, count, others)
        ' The report needs at least one response and a time variable; without them it shows the
        ' message in titles(22) and writes nothing.
        If numResponses = 0 Or count = 0 Then
            MsgBox(titles(22), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ' The time variable, then the optional subject variable, follow the responses.
        ReDim vars(numResponses + 2)
        For k = 1 To numResponses
            vars(k) = responses(k)
        Next
        vars(numResponses + 1) = others(1)
        ' count and others are reused here for the optional subject variable; hasGroups records
        ' whether one was given.
        CellWriter.ReadVariables(CStr(cells(3).Values(0)), 0, 0, count, others)
        Dim hasGroups As Boolean = count > 0
        If hasGroups Then
            vars(numResponses + 2) = others(1)
            vars(numResponses + 2).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        End If
        ' values is indexed by variable number, so it is sized to the largest number among the
        ' variables read.
        For k = 1 To numResponses + 2
            maxVar = Math.Max(maxVar, vars(k).Var.VarNo)
        Next
        baseline = MathHelper.ReadDouble(cells(4).Values(0))
        ' The rows: time, responses and subject.
        Dim times As New List(Of Double), groupOf As New List(Of Integer), data As New List(Of Object())
        ReDim values(maxVar)
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRow(row, numResponses + If(hasGroups, 2, 1), vars, values, missing)
            ' A row without a time is dropped entirely. A missing response is kept as Nothing, so
            ' it drops out of that response's curve only.
            If vars(numResponses + 1).Var.IsMissing Then Continue For
            Dim g As Integer = 1
            If hasGroups Then
                Dim name As String = CStr(values(vars(numResponses + 2).Var.VarNo))
                ' Subjects are numbered in order of first appearance; the search starts at 1
                ' because slot 0 is unused, and -1 means a new subject. For example, subjects "A",
                ' "B", "A" get 1, 2, 1.
                g = Array.IndexOf(groupNames, name, 1)
                If g < 1 Then
                    numGroups += 1
                    ReDim Preserve groupNames(numGroups)
                    groupNames(numGroups) = name
                    g = numGroups
                End If
            End If
            times.Add(CDbl(values(vars(numResponses + 1).Var.VarNo)))
            groupOf.Add(g)
            Dim y(numResponses) As Object
            For k = 1 To numResponses
                y(k) = If(vars(k).Var.IsMissing, Nothing, values(vars(k).Var.VarNo))
            Next
            data.Add(y)
        Next
        ' Without a subject variable every row stays in group 1.
        If Not hasGroups Then numGroups = 1
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        ' Every curve shares one time order. OrderBy is stable, so rows with equal times keep
        ' their row order.
        Dim order() As Integer = Enumerable.Range(0, times.Count).OrderBy(Function(i) times(i)).ToArray()
        Dim points As New List(Of ScatterPlots.PlotArrayType)
        If CInt(cells(9).Values(0)) <> 0 Then CrossProducts.StartTable("Area under the curve", {"Variable", "Subject", "Points", "First time", "Last time", "Largest", "Area"}, he, rulers)
        For k = 1 To numResponses
            For g As Integer = 1 To numGroups
                Dim n As Integer = 0, first, last, lastY, largest As Double
                area = 0
                For Each i As Integer In order
                    ' Each curve joins only its own subject's points with a response, skipping the
                    ' others.
                    If groupOf(i) <> g OrElse data(i)(k) Is Nothing Then Continue For
                    ' Responses are measured from the baseline, so stretches below it add negative
                    ' area.
                    Dim y As Double = CDbl(data(i)(k)) - baseline
                    n += 1
                    If n = 1 Then
                        first = times(i) : largest = y
                    Else
                        ' A trapezoid between consecutive points. For times 0 and 2 with shifted
                        ' responses 1 and 3, it adds (2 - 0) * (1 + 3) / 2 = 4.
                        piece = (times(i) - last) * (y + lastY) / 2
                        area += piece
                    End If
                    If y > largest Then largest = y
                    last = times(i) : lastY = y
                    ' Each curve gets the plot group (k - 1) * numGroups + g; with 2 subjects,
                    ' response 2 and subject 1 give group 3. Y is stored unshifted.
                    points.Add(New ScatterPlots.PlotArrayType With {.X = times(i), .Y = y + baseline, .Group = (k - 1) * numGroups + g, .F = 1, .W = 1})
                Next
                If CInt(cells(9).Values(0)) <> 0 Then
                    ' The largest value is written back on the original scale by adding the
                    ' baseline. A curve with no points still gets a row, with count 0.
                    CrossProducts.WriteCells(he, vars(k).VarName, If(hasGroups, groupNames(g), ""), CStr(n), CStr(first), CStr(last), CStr(largest + baseline), CStr(area))
                End If
            Next
        Next
        If CInt(cells(9).Values(0)) <> 0 Then ReportPrinter.WriteBlankLine(he)
        If CInt(cells(10).Values(0)) <> 0 Then
            CrossProducts.StartTable("Partial areas", {"Variable", "Subject", "Time", "Response", "Partial area", "Cumulative area"}, he, rulers)
            Dim previous As ScatterPlots.PlotArrayType = Nothing
            For Each point As ScatterPlots.PlotArrayType In points
                ' Points are listed curve by curve, so a change of group starts a new curve at
                ' area 0. Subtracting 2 * baseline from the stored responses gives the same
                ' trapezoids as the first pass.
                If point.Group <> previous.Group Then area = 0 : piece = 0 Else piece = (point.X - previous.X) * (point.Y + previous.Y - 2 * baseline) / 2 : area += piece
                ' Recovers the response and subject from the group number. For group 3 with
                ' numGroups 2, k = 2 \ 2 + 1 = 2 and the subject is 3 - 2 = 1.
                k = (point.Group - 1) \ numGroups + 1
                CrossProducts.WriteCells(he, vars(k).VarName, If(hasGroups, groupNames(point.Group - (k - 1) * numGroups), ""), CStr(point.X), CStr(point.Y), CStr(piece), CStr(area))
                previous = point
            Next
            ReportPrinter.WriteBlankLine(he)
        End If
        If CInt(cells(11).Values(0)) <> 0 And points.Count > 0 Then
            Dim sp As ScatterPlots.SpInParmsType
            Dim plotCount, sectionCount As Integer
            Dim plotNames() As String = Nothing
            Dim sections(1) As ReportTypes.SectionListType
            sp.PlotSubType = cells(18).PlotSubType
            sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            sp.EditInteractive = CInt(cells(19).Values(0))
            ' Plot group names follow the same (k - 1) * numGroups + g numbering as the points.
            sp.NumGroups = numResponses * numGroups
            ReDim sp.GroupName(sp.NumGroups)
            For k = 1 To numResponses
                For g As Integer = 1 To numGroups
                    sp.GroupName((k - 1) * numGroups + g) = vars(k).VarName & If(hasGroups, " " & groupNames(g), "")
                Next
            Next
            sp.Labels.T = "Area under the curve"
            sp.Labels.X = vars(numResponses + 1).VarName
            sp.Labels.Y = If(numResponses = 1, vars(1).VarName, "Response")
            sp.NumRows = points.Count
            ' The plot writer reads rows from index 1, so an empty point fills index 0.
            Dim plotData() As ScatterPlots.PlotArrayType = (New ScatterPlots.PlotArrayType() {Nothing}).Concat(points).ToArray()
            PlotWriter2.WritePlot(sp, plotData, plotCount, plotNames, cells(18).Values(0), panel)
            ReportPrinter.WritePictureSection(plotCount, "Area under the curve", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
        End If
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
