Namespace Reporting
''' <summary>
''' The histogram procedure (78): a histogram of each variable's values (of each group's, with a
''' group variable), drawn by PlotRenderer.CreateHistogram; the report is the table of its bins
''' (HistogramDefinitions.BinCounts) and the histogram.
''' </summary>
Friend NotInheritable Class TrendTestReport

    ' Panel cells: the variables, the group variable, the histogram's settings and its check box
    ' (edit the histogram before it is drawn).
    Private Const VariablesCell As Integer = 1
    Private Const GroupCell As Integer = 2
    ''' <summary>
    ''' The check box that follows the settings is read as cell PlotCell + 1.
    ''' </summary>
    Private Const PlotCell As Integer = 3

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel
        ' Copies the ByRef parameters into locals, since a Visual Basic lambda cannot capture a
        ' ByRef parameter.
        PlotTableReport.Run(Sub() Histograms(settings, owner))
    End Sub

    Private Sub Histograms(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(cells(VariablesCell).Values(0), 997236)
        ' Nothing means no usable variables were given, and the report ends without output.
        ' Entries run from index 1.
        If variables Is Nothing Then Exit Sub
        Dim groups As New PlotGroups(cells(GroupCell).Values(0))
        Dim settings As String = CStr(cells(PlotCell).Values(0))
        Dim report As New PlotTableReport()
        For v As Integer = 1 To variables.Length - 1
            Dim name As String = ColumnWriter.FormatFactor(variables(v), 0, 0)
            ' With a group variable, each group 1 to Count is a pass. Without one, a single pass 0
            ' takes every row and GroupOf is never asked.
            For group As Integer = If(groups.Given, 1, 0) To groups.Count
                Dim values As New List(Of Double)
                For row As Integer = 1 To CellWriter.GetCount()
                    If Not FilterEngine.IsRowAllowed(row) OrElse (groups.Given AndAlso groups.GroupOf(row) <> group) Then Continue For
                    Dim value As Double? = PlotGroups.ValueAt(variables(v), row)
                    ' Rows whose value is Nothing are left out of the counts and the percentages.
                    If value IsNot Nothing Then values.Add(value.Value)
                Next
                ' A group with no values gets neither a table nor a histogram.
                If values.Count = 0 Then Continue For
                Dim edges() As Double = Nothing
                ' Bin k runs from edges(k - 1) to edges(k), and counts(0) is unused. Five of 20
                ' values in a bin gives 25 percent.
                Dim counts() As Integer = HistogramDefinitions.BinCounts(values, edges)
                Dim table As New List(Of Object())
                For bin As Integer = 1 To counts.Length - 1
                    table.Add({edges(bin - 1), edges(bin), counts(bin), 100 * counts(bin) / values.Count})
                Next
                Dim subtitle As String = If(groups.Given, groups.Title & " = " & groups.Name(group), "")
                report.WriteTable(name, subtitle, {"From", "To", "Count", "Percent"}, table)
                Dim plotCount As Integer = 0
                Dim fileNames() As String = Nothing
                ' A leading 0 puts the values at indexes 1 to values.Count, the count passed
                ' alongside.
                Dim column() As Double = {0.0}.Concat(values).ToArray()
                PlotRenderer.CreateHistogram("", settings, CInt(cells(PlotCell + 1).Values(0)), 0, plotCount, fileNames, values.Count, column, Trim(name & " " & subtitle), name, panel)
                report.WritePictures(name, plotCount, fileNames)
            Next
        Next
        ' Writes the settings string back to its cell after every histogram is drawn. Any change
        ' made to it while drawing stays in the panel.
        cells(PlotCell).Values(0) = settings
        ' Finish runs once, after every variable and group has been written.
        report.Finish(panel)
    End Sub

End Class
End Namespace
