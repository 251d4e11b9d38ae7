Namespace Reporting

''' <summary>
''' Operating characteristic curve of a single sampling plan (procedure 376): for sample size n
''' (cell 1), acceptance number c (cell 2) and lot size N (cell 3, 0 for an unlimited lot), the
''' probability of accepting a lot at each defective proportion (the list in cell 4, else 20 steps
''' up to the proportion accepted 1% of the time), the average outgoing quality p Pa (N - n) / N and,
''' with a lot size, the average total inspection n + (1 - Pa)(N - n); the curve is plotted (cell 6).
''' </summary>
Friend NotInheritable Class InflatedPoissonReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim n, c, count, plotCount As Integer
        Dim lot, pa, aoq, aoql, high As Double
        Dim proportions() As Double = Nothing
        Dim plotNames() As String = Nothing
        n = CInt(MathHelper.ReadDouble(cells(1).Values(0)))
        c = CInt(MathHelper.ReadDouble(cells(2).Values(0)))
        lot = Int(MathHelper.ReadDouble(cells(3).Values(0)))
        If n < 1 Or c < 0 Or c >= n Or (lot > 0 And lot < n) Then
            MsgBox("The plan needs 0 <= c < n, and n no larger than the lot.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        count = StringSplitter.ParseNumberList(0, CStr(cells(4).Values(0)), proportions, 0, 1)
        If count = 0 Then
            ' The proportion accepted 1% of the time, by bisection.
            Dim low As Double = 0
            high = 1
            For k As Integer = 1 To 60
                If PowerCalculator.AcceptProbability(n, c, (low + high) / 2, lot) > 0.01 Then low = (low + high) / 2 Else high = (low + high) / 2
            Next
            count = 21
            ReDim proportions(count)
            For k As Integer = 1 To count
                proportions(k) = high * (k - 1) / (count - 1)
            Next
        End If
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        CrossProducts.StartTable("Operating characteristic of n = " & n & ", c = " & c, If(lot > 0, {"Proportion defective", "Acceptance", "Outgoing quality", "Total inspection"}, {"Proportion defective", "Acceptance", "Outgoing quality"}), he, rulers)
        Dim curve(1) As ScatterPlots.LinePlotLineDataType
        curve(1).NumGroups = 1
        ReDim curve(1).Groups(1)
        curve(1).Groups(1).Label = "OC"
        For k As Integer = 1 To count
            pa = PowerCalculator.AcceptProbability(n, c, proportions(k), lot)
            aoq = proportions(k) * pa * If(lot > 0, (lot - n) / lot, 1)
            If aoq > aoql Then aoql = aoq
            If lot > 0 Then
                CrossProducts.WriteCells(he, Format(proportions(k), "0.0000"), Format(pa, "0.000000"), Format(aoq, "0.000000"), Format(n + (1 - pa) * (lot - n), "0.00"))
            Else
                CrossProducts.WriteCells(he, Format(proportions(k), "0.0000"), Format(pa, "0.000000"), Format(aoq, "0.000000"))
            End If
            PlotWriter.AddPoint(proportions(k), pa, curve(1).Groups(1))
        Next
        CrossProducts.WriteCells(he, "Largest outgoing quality", "", Format(aoql, "0.000000"))
        ReportPrinter.WriteBlankLine(he)
        If CInt(cells(6).Values(0)) <> 0 Then
            Dim subst As ScatterPlots.LabelSubstitutesType
            subst.T = "Operating characteristic"
            subst.X = "Proportion defective"
            subst.Y = "Acceptance"
            PlotWriter.DrawLinePlot(PlotWriter.ChartState.Single, count, curve, subst, 7, 8, plotCount, plotNames, cells, panel)
            Dim sections(1) As ReportTypes.SectionListType
            Dim sectionCount As Integer
            ReportPrinter.WritePictureSection(plotCount, "Operating characteristic", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
        End If
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
