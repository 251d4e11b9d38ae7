Namespace Reporting

''' <summary>
''' Cumulative incidence with competing risks (procedure 147). Each row has a time (cell 1) and
''' an event code (cell 2): the event of interest (cell 4), censoring (cell 6) or any other code, a
''' competing event; with a group (cell 7) and a frequency (cell 3) variable, times at or below
''' cell 9 left out. Within each group, at each event time t(j) with n(j) at risk, d1(j) events of
''' interest and d(j) events in all, the cumulative incidence F1 rises by S(t(j-1)) d1(j) / n(j),
''' S being the Kaplan-Meier survival from all events (Aalen-Johansen); its variance is the delta
''' method's sum over t(j) &lt;= t of [F1(t) - F1(t(j))]^2 d(j) / (n(j)(n(j) - d(j))) + S(t(j-1))^2
''' d1(j)(n(j) - d1(j)) / n(j)^3 - 2 [F1(t) - F1(t(j))] S(t(j-1)) d1(j) / n(j)^2, with plain limits
''' at the confidence level of cell 10 (percent). The report holds the counts (cell 18), the
''' table of each group (19) and the incidences at the report times (20, the list in cell 8); the
''' incidence of the event of interest and of the competing events are plotted (plot cells 64
''' and 68, drawn with check boxes 25 and 27, all groups in one plot with 26 and 28, each alone
''' with 42 and 43).
''' </summary>
Friend NotInheritable Class ReportBuilder

    ''' <summary>One event time of a group: its counts and the incidences just after it.</summary>
    Private Structure EventTime
        Dim Time, AtRisk, Interest, Competing, Censored, Survival, Incidence, OtherIncidence As Double
        Dim Limits As ConfidenceLimits.ConLimType
    End Structure

    Private _he As ReportTypes.HeType
    Private _rulers(5) As ReportTypes.RulerType
    Private _timeFormat, _format As String

    Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim titles() As String = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Dim vars(4) As Factors.FactorType
        Dim count, missing, numVars, g As Integer
        Dim time, frequency, smallest, z As Double
        Dim code, interestCode, censorCode As String
        Dim groupNames(0) As String
        ValueTools.LoadLabels(procedureId, titles)
        ' Time and event code are required; group and frequency follow when given.
        Dim groupSlot, frequencySlot As Integer
        For Each cell As Integer In {1, 2, 7, 3}
            CellWriter.ReadVariables(CStr(cells(cell).Values(0)), 0, 0, count, factors)
            If count = 0 Then
                If cell > 2 Then Continue For
                MsgBox(titles(22), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            numVars += 1
            vars(numVars) = factors(1)
            If cell = 2 Or cell = 7 Then vars(numVars).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            If cell = 7 Then groupSlot = numVars
            If cell = 3 Then frequencySlot = numVars
        Next
        Dim hasGroups As Boolean = groupSlot > 0
        interestCode = Trim(CStr(cells(4).Values(0)))
        censorCode = Trim(CStr(cells(6).Values(0)))
        smallest = MathHelper.ReadDouble(cells(9).Values(0))
        Dim level As Double = MathHelper.ReadDouble(cells(10).Values(0))
        If level <= 0 Or level >= 100 Then level = 95
        z = NormalDistribution.ComputeNormalQuantile(1 - (1 - level / 100) / 2)
        _timeFormat = ValueFormatter.GetFormat(cells(13).Values(0), 0)
        _format = ValueFormatter.GetFormat(cells(14).Values(0), 0)
        ' The rows: (group, time, kind 1 interest, 2 competing, 0 censored, frequency).
        Dim rows As New List(Of Tuple(Of Integer, Double, Integer, Double))
        Dim values(vars.Max(Function(f) f.Var.VarNo)) As Object
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRow(row, numVars, vars, values, missing)
            If missing > 0 Then Continue For
            time = CDbl(values(vars(1).Var.VarNo))
            code = Trim(CStr(values(vars(2).Var.VarNo)))
            frequency = If(frequencySlot > 0, CDbl(values(vars(frequencySlot).Var.VarNo)), 1)
            If time <= smallest Or code = "" Or frequency <= 0 Then Continue For
            g = 1
            If hasGroups Then
                Dim name As String = CStr(values(vars(groupSlot).Var.VarNo))
                g = Array.IndexOf(groupNames, name, 1)
                If g < 1 Then
                    ReDim Preserve groupNames(groupNames.Length)
                    groupNames(groupNames.Length - 1) = name
                    g = groupNames.Length - 1
                End If
            End If
            rows.Add(Tuple.Create(g, time, If(code = interestCode, 1, If(code = censorCode, 0, 2)), frequency))
        Next
        If rows.Count < 2 Then
            MsgBox(titles(23), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Dim numGroups As Integer = Math.Max(1, groupNames.Length - 1)
        ReportPrinter.InitializeRuler(_he.TitleRuler)
        ReportPrinter.ResetDocument(_he)
        ReportPrinter.SetStandardRulers(_rulers, 5)
        Dim tables(numGroups) As List(Of EventTime)
        For g = 1 To numGroups
            tables(g) = Incidences(rows.Where(Function(r) r.Item1 = g), z)
        Next
        Dim label As Func(Of Integer, String) = Function(k) If(hasGroups, groupNames(k), "")
        If CInt(cells(18).Values(0)) <> 0 Then
            CrossProducts.StartTable("Cumulative incidence: counts", {"Group", "Count", "Events of interest", "Competing events", "Censored"}, _he, _rulers)
            For g = 1 To numGroups
                Dim k As Integer = g
                CrossProducts.WriteCells(_he, label(g), CStr(rows.Where(Function(r) r.Item1 = k).Sum(Function(r) r.Item4)), CStr(tables(g).Sum(Function(e) e.Interest)), CStr(tables(g).Sum(Function(e) e.Competing)), CStr(tables(g).Sum(Function(e) e.Censored)))
            Next
            ReportPrinter.WriteBlankLine(_he)
        End If
        If CInt(cells(19).Values(0)) <> 0 Then
            For g = 1 To numGroups
                CrossProducts.StartTable("Cumulative incidence" & If(hasGroups, ": " & vars(groupSlot).VarName & " = " & groupNames(g), ""), {"Time", "At risk", "Events", "Competing", "Censored", "Incidence", "SE", level & "% lower", level & "% upper", "Competing incidence"}, _he, _rulers)
                For Each e As EventTime In tables(g)
                    CrossProducts.WriteCells(_he, Number(e.Time, _timeFormat), CStr(e.AtRisk), CStr(e.Interest), CStr(e.Competing), CStr(e.Censored), Number(e.Incidence, _format), Number(e.Limits.SE, _format), Number(e.Limits.Lower, _format), Number(e.Limits.Upper, _format), Number(e.OtherIncidence, _format))
                Next
                ReportPrinter.WriteBlankLine(_he)
            Next
        End If
        Dim times() As Double = Nothing
        count = StringSplitter.ParseNumberList(0, CStr(cells(8).Values(0)), times, -1.7E+308, 1.7E+308)
        If CInt(cells(20).Values(0)) <> 0 And count > 0 Then
            CrossProducts.StartTable("Cumulative incidence at the report times", {"Group", "Time", "Incidence", "SE", level & "% lower", level & "% upper", "Competing incidence"}, _he, _rulers)
            For g = 1 To numGroups
                For k As Integer = 1 To count
                    Dim t As Double = times(k)
                    Dim e As EventTime = tables(g).LastOrDefault(Function(x) x.Time <= t)
                    CrossProducts.WriteCells(_he, label(g), Number(t, _timeFormat), Number(e.Incidence, _format), Number(e.Limits.SE, _format), Number(e.Limits.Lower, _format), Number(e.Limits.Upper, _format), Number(e.OtherIncidence, _format))
                Next
            Next
            ReportPrinter.WriteBlankLine(_he)
        End If
        Dim plotCount, sectionCount As Integer
        Dim plotNames() As String = Nothing
        Dim sections(1) As ReportTypes.SectionListType
        Dim switches() As Integer = {25, 27}, together() As Integer = {26, 28}, alone() As Integer = {42, 43}, plotCells() As Integer = {64, 68}
        For p As Integer = 0 To 1
            If CInt(cells(switches(p)).Values(0)) = 0 Then Continue For
            Dim all(1) As ScatterPlots.LinePlotLineDataType, apart(numGroups) As ScatterPlots.LinePlotLineDataType
            all(1).NumGroups = numGroups
            ReDim all(1).Groups(numGroups)
            For g = 1 To numGroups
                Dim value As Double = 0
                PlotWriter.AddPoint(0, 0, all(1).Groups(g))
                For Each e As EventTime In tables(g)
                    PlotWriter.AddPoint(e.Time, value, all(1).Groups(g))
                    value = If(p = 0, e.Incidence, e.OtherIncidence)
                    PlotWriter.AddPoint(e.Time, value, all(1).Groups(g))
                Next
                all(1).Groups(g).Label = label(g)
                apart(g).NumGroups = 1
                apart(g).Groups = {all(1).Groups(0), all(1).Groups(g)}
            Next
            Dim subst As ScatterPlots.LabelSubstitutesType
            subst.T = If(p = 0, "Cumulative incidence", "Competing cumulative incidence")
            subst.Y = subst.T
            subst.X = vars(1).VarName
            subst.G = If(hasGroups, vars(groupSlot).VarName, "")
            Dim plotCell As Integer = plotCells(p)
            If CInt(cells(together(p)).Values(0)) <> 0 Then PlotWriter.DrawLinePlot(PlotWriter.ChartState.CumulativeIncidence, rows.Count, all, subst, plotCell, plotCell + 1, plotCount, plotNames, cells, panel)
            If CInt(cells(alone(p)).Values(0)) <> 0 And numGroups > 1 Then PlotWriter.DrawLinePlot(PlotWriter.ChartState.CumulativeIncidence, rows.Count, apart, subst, plotCell, plotCell + 1, plotCount, plotNames, cells, panel)
        Next
        ReportPrinter.WritePictureSection(plotCount, "Cumulative incidence", 1, 1, 3, plotNames, sectionCount, plotNames, _rulers, sections, _he)
        panel.WriteProcSettingsReport(1, _he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>The event times of one group's rows with their counts, incidences and limits.</summary>
    Private Shared Function Incidences(ByVal rows As IEnumerable(Of Tuple(Of Integer, Double, Integer, Double)), ByVal z As Double) As List(Of EventTime)
        Dim table As New List(Of EventTime)
        Dim atRisk As Double = rows.Sum(Function(r) r.Item4)
        Dim survival As Double = 1, incidence As Double = 0, other As Double = 0
        For Each group In rows.GroupBy(Function(r) r.Item2).OrderBy(Function(t) t.Key)
            Dim e As EventTime
            e.Time = group.Key
            e.AtRisk = atRisk
            e.Interest = group.Where(Function(r) r.Item3 = 1).Sum(Function(r) r.Item4)
            e.Competing = group.Where(Function(r) r.Item3 = 2).Sum(Function(r) r.Item4)
            e.Censored = group.Where(Function(r) r.Item3 = 0).Sum(Function(r) r.Item4)
            ' Survival here is S(t(j-1)), from all events before this time.
            e.Survival = survival
            incidence += survival * e.Interest / atRisk
            other += survival * e.Competing / atRisk
            e.Incidence = incidence
            e.OtherIncidence = other
            survival *= 1 - (e.Interest + e.Competing) / atRisk
            atRisk -= e.Interest + e.Competing + e.Censored
            table.Add(e)
        Next
        For k As Integer = 0 To table.Count - 1
            Dim variance As Double = 0
            For j As Integer = 0 To k
                With table(j)
                    Dim d As Double = .Interest + .Competing
                    Dim gap As Double = table(k).Incidence - .Incidence
                    If .AtRisk > d Then variance += gap * gap * d / (.AtRisk * (.AtRisk - d))
                    variance += .Survival ^ 2 * .Interest * (.AtRisk - .Interest) / .AtRisk ^ 3 - 2 * gap * .Survival * .Interest / .AtRisk ^ 2
                End With
            Next
            Dim e As EventTime = table(k)
            e.Limits.Value = e.Incidence
            e.Limits.SE = Math.Sqrt(Math.Abs(variance))
            ReportWriter3.ComputeSurvivalLimits(1, z, e.Limits)
            table(k) = e
        Next
        Return table
    End Function

    Private Shared Function Number(ByVal value As Double, ByVal format As String) As String
        Return ValueFormatter.FormatValue(value, format)
    End Function

End Class

End Namespace
