Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder26

    ''' <summary>
    ''' The sequence of a column that already holds categories (the two-category and several-category
    ''' designs): each used row's value, in row order, coded by the order in which the categories
    ''' first appear (Signs), with the categories' names and counts. An empty column stops the run
    ''' with the same message as the numeric design.
    ''' </summary>
    Private Sub ShowStoredResults(ByVal varIndex As Integer)
        Dim names As New List(Of String)
        _statistics.Count = 0
        _statistics.RowsUsed = 0
        _statistics.TotalCount = 0
        ReDim _statistics.Signs(_statistics.RowCount)
        ReDim _statistics.GroupCounts(0)
        _dataValue.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        For row As Integer = 1 To _statistics.RowCount
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            _statistics.RowsUsed += 1
            _dataValue.Row = row
            _currentCell = CellWriter.ReadValue(_dataValue)
            If _dataValue.IsMissing Then Continue For
            Dim name As String = CStr(_currentCell)
            Dim category As Integer = names.IndexOf(name) + 1
            If category = 0 Then
                names.Add(name)
                category = names.Count
                ReDim Preserve _statistics.GroupCounts(category)
            End If
            _statistics.TotalCount += 1
            _statistics.Signs(_statistics.TotalCount) = category
            _statistics.GroupCounts(category) += 1
        Next
        _statistics.Count = _statistics.TotalCount
        ReDim Preserve _statistics.Signs(_statistics.TotalCount)
        _statistics.CategoryCount = names.Count
        names.Insert(0, "")
        _statistics.GroupNames = names.ToArray()
        _statistics.DirectionCount = 0
        If _statistics.TotalCount = 0 Then
            _errorMessage = StringTable.GetString(1283862) + ValueFormatter.FormatLabel(ReportSettings.Columns(varIndex), False) + StringTable.GetString(1283901)
        End If
    End Sub

    ''' <summary>The run length table in percent of each row's total (tableKind as BuildSumTables).</summary>
    Private Sub BuildRowShares(ByVal tableKind As Integer, ByRef table(,) As Object, ByRef total As Object, ByRef rowSums() As Object, ByRef columnSums() As Object, ByVal asPercent As Boolean)
        ShareTable(1, tableKind, table, total, rowSums, columnSums, asPercent)
    End Sub

    ''' <summary>The run length table in percent of each column's total.</summary>
    Private Sub BuildColumnShares(ByVal tableKind As Integer, ByRef table(,) As Object, ByRef total As Object, ByRef rowSums() As Object, ByRef columnSums() As Object, ByVal asPercent As Boolean)
        ShareTable(2, tableKind, table, total, rowSums, columnSums, asPercent)
    End Sub

    ''' <summary>The run length table in percent of the grand total.</summary>
    Private Sub BuildTotalShares(ByVal tableKind As Integer, ByRef table(,) As Object, ByRef total As Object, ByRef rowSums() As Object, ByRef columnSums() As Object, ByVal asPercent As Boolean)
        ShareTable(3, tableKind, table, total, rowSums, columnSums, asPercent)
    End Sub

    ''' <summary>
    ''' BuildSumTables' counts as shares of their row (base 1), column (2) or grand total (3),
    ''' margins included; times 100 when asPercent. A zero base leaves its cells at 0.
    ''' </summary>
    Private Sub ShareTable(ByVal base As Integer, ByVal tableKind As Integer, ByRef table(,) As Object, ByRef total As Object, ByRef rowSums() As Object, ByRef columnSums() As Object, ByVal asPercent As Boolean)
        BuildSumTables(tableKind, table, total, rowSums, columnSums)
        Dim scale As Double = If(asPercent, 100.0, 1.0)
        Dim rows As Integer = table.GetUpperBound(0), columns As Integer = table.GetUpperBound(1)
        Dim grand As Double = CDbl(total)
        Dim rowTotals(rows) As Double, columnTotals(columns) As Double
        For r As Integer = 1 To rows : rowTotals(r) = CDbl(rowSums(r)) : Next
        For c As Integer = 1 To columns : columnTotals(c) = CDbl(columnSums(c)) : Next
        For r As Integer = 1 To rows
            For c As Integer = 1 To columns
                table(r, c) = Share(CDbl(table(r, c)), If(base = 1, rowTotals(r), If(base = 2, columnTotals(c), grand)), scale)
            Next
            rowSums(r) = Share(rowTotals(r), If(base = 1, rowTotals(r), grand), scale)
        Next
        For c As Integer = 1 To columns
            columnSums(c) = Share(columnTotals(c), If(base = 2, columnTotals(c), grand), scale)
        Next
        total = Share(grand, grand, scale)
    End Sub

    Private Shared Function Share(ByVal value As Double, ByVal base As Double, ByVal scale As Double) As Double
        Return If(base > 0, scale * value / base, 0.0)
    End Function

    ''' <summary>
    ''' The sequence plot: each value (or category code) against its place in the sequence, joined,
    ''' with the centre as a second line in the numeric design; its picture is counted in _pictureCount
    ''' and named in _sectionTitles.
    ''' </summary>
    Private Sub BuildChartData()
        Dim sp As ScatterPlots.SpInParmsType
        Dim data() As ScatterPlots.PlotArrayType
        Dim numeric As Boolean = (_statistics.Mode = ChartModels.ScaleMode.Full)
        Dim n As Integer = If(numeric, _statistics.Count, _statistics.TotalCount)
        If n < 1 Then Exit Sub
        ReDim data(n + If(numeric, 2, 0))
        For k As Integer = 1 To n
            data(k).X = k
            data(k).Y = If(numeric, _statistics.Values(k), _statistics.Signs(k))
            data(k).Group = 1
            data(k).F = 1
            data(k).W = 1
        Next
        sp.NumGroups = 1
        If numeric Then
            For k As Integer = 1 To 2
                data(n + k).X = If(k = 1, 1, n)
                data(n + k).Y = _statistics.CenterValue
                data(n + k).Group = 2
                data(n + k).F = 1
                data(n + k).W = 1
            Next
            sp.NumGroups = 2
        End If
        ReDim sp.GroupName(sp.NumGroups)
        sp.GroupName(1) = _statistics.VariableLabel
        If numeric Then sp.GroupName(2) = _statistics.CenterText
        sp.NumRows = data.GetUpperBound(0)
        sp.Labels.T = _statistics.VariableLabel
        sp.Labels.Y = _statistics.VariableLabel
        PlotWriter2.AddMetaFile(sp, _pictureCount, _sectionTitles, "RunsPlot")
        PlotWriter2.DrawScatterPlot(sp, data, True)
    End Sub

End Class
End Namespace
