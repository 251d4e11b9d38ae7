Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder

    ''' <summary>The rulers the report's tables use (slots 1 to 15).</summary>
    Private Sub InitRulers()
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

#Region "Tables of each break group"

    ''' <summary>
    ''' After a tabulation (SourceGrid, Weights), the table of the row variable (slot Width) by the
    ''' column variable (slot Choice) of each group of the break variables (slots 1 To RowSpan), and
    ''' the sections chosen for it.
    ''' </summary>
    Private Sub FinishTabulation()
        Dim groups As New List(Of String)
        For g As Integer = 1 To BreakParams(1).NumBreaks
            If Not groups.Contains(BreakKey(g)) Then groups.Add(BreakKey(g))
        Next g
        ColumnHeadingText = Comment
        For Each key As String In groups
            If Not BuildInputGrid(key) Then Continue For
            ComputeStatistics()
            ComputeBounds()
            FooterValue = 0
            WriteGroupStatisticsTable()
            For SectionIndex = 1 To 8
                FooterValue = 0
                If RowBreaks(SectionIndex) <> 0 Then BuildSummaryTable()
            Next SectionIndex
            WriteSelectedTests()
            If Spacing <> 0 Then BuildReport()
            If Inner <> 0 Then WriteTitleAndSummaryStatistics()
            If Tick <> 0 Then
                If Column <> 0 Then BuildRulerPanel(1)
                If Line <> 0 Then BuildRulerPanel(2)
                If Outer <> 0 Then BuildRulerPanel(3)
            End If
            If Slot <> 0 Then
                ExportGrid()
                BuildRulerLayout()
                WriteReport()
            End If
            For SectionIndex = 1 To 8
                If ColumnBreaks(SectionIndex) <> 0 Then PrepareStatistics()
            Next SectionIndex
            ApplyPageHeader()
            MinBin = 0
        Next key
    End Sub

    ''' <summary>The break variables' levels of tabulated combination g, joined.</summary>
    Private Function BreakKey(ByVal g As Integer) As String
        Dim key As String = ""
        For k As Integer = 1 To RowSpan
            key &= If(k > 1, ", ", "") & Factors(k).VarName & " = " & CStr(SourceGrid(k, g))
        Next k
        Return key
    End Function

    ''' <summary>
    ''' InputGrid of the break group key: rows 0 and 1 the headings (row 1 the column levels and the
    ''' total), column 0 the row levels and the total, the counts from row 2 and column 1, the
    ''' row totals in column LastColumn and the column totals in row RowTotal + 1. False when the
    ''' group has no rows.
    ''' </summary>
    Private Function BuildInputGrid(ByVal key As String) As Boolean
        Dim rowLevels As New List(Of Object()), columnLevels As New List(Of Object())
        Dim g As Integer, i As Integer, j As Integer
        For g = 1 To BreakParams(1).NumBreaks
            If BreakKey(g) <> key Then Continue For
            AddLevel(rowLevels, SourceGrid(Width, g), CellGrid(Width, g))
            AddLevel(columnLevels, SourceGrid(Choice, g), CellGrid(Choice, g))
        Next g
        If rowLevels.Count = 0 OrElse columnLevels.Count = 0 Then Return False
        rowLevels.Sort(Function(a, b) CompareLevels(a(1), b(1)))
        columnLevels.Sort(Function(a, b) CompareLevels(a(1), b(1)))
        RowTotal = rowLevels.Count + 1
        LastColumn = columnLevels.Count + 1
        InputGrid = New Object(RowTotal + 1, LastColumn) {}
        For j = 0 To LastColumn
            InputGrid(0, j) = ""
            InputGrid(1, j) = If(j = 0, Unit, If(j = LastColumn, StringTable.GetString(553682), CStr(columnLevels(j - 1)(0))))
        Next j
        For i = 1 To RowTotal
            InputGrid(i + 1, 0) = If(i = RowTotal, StringTable.GetString(553682), CStr(rowLevels(i - 1)(0)))
            For j = 1 To LastColumn
                InputGrid(i + 1, j) = 0.0#
            Next j
        Next i
        For g = 1 To BreakParams(1).NumBreaks
            If BreakKey(g) <> key Then Continue For
            i = rowLevels.FindIndex(Function(level) CStr(level(0)) = CStr(SourceGrid(Width, g))) + 1
            j = columnLevels.FindIndex(Function(level) CStr(level(0)) = CStr(SourceGrid(Choice, g))) + 1
            InputGrid(i + 1, j) = CDbl(InputGrid(i + 1, j)) + Weights(g)
            InputGrid(i + 1, LastColumn) = CDbl(InputGrid(i + 1, LastColumn)) + Weights(g)
            InputGrid(RowTotal + 1, j) = CDbl(InputGrid(RowTotal + 1, j)) + Weights(g)
            InputGrid(RowTotal + 1, LastColumn) = CDbl(InputGrid(RowTotal + 1, LastColumn)) + Weights(g)
        Next g
        Header.Ptt.Line2b = key
        SectionTreeTitle = If(key <> "", key, Heading)
        Return True
    End Function

    Private Sub AddLevel(ByVal levels As List(Of Object()), ByVal label As Object, ByVal order As Object)
        If Not levels.Exists(Function(level) CStr(level(0)) = CStr(label)) Then levels.Add(New Object() {label, order})
    End Sub

    ''' <summary>Numbers in numeric order before text, text in alphabetical order.</summary>
    Private Shared Function CompareLevels(ByVal a As Object, ByVal b As Object) As Integer
        If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a).CompareTo(CDbl(b))
        If IsNumeric(a) <> IsNumeric(b) Then Return If(IsNumeric(a), -1, 1)
        Return String.Compare(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The table typed into the data sheet for the checked output option: the selected block, its
    ''' first column the row labels (a text variable, Factors(1)), each further column a column level
    ''' named by its variable and holding the counts. It is tabulated as TabulateCounts leaves a
    ''' tabulation, with no break variables.
    ''' </summary>
    Private Sub BuildBreakTable()
        Dim block As FarPoint.Win.Spread.Model.CellRange = ColumnWidthCalculator.GetSelectionRange(AppContext.ActiveDocument.Grid.DataSheet, 0)
        If block.RowCount < 2 OrElse block.ColumnCount < 2 Then
            Footer = StringTable.GetString(1337575)
            Exit Sub
        End If
        Bottom = block.Row + 1
        Pass = block.Row + block.RowCount
        Left = block.Column + 1
        Right = block.Column + block.ColumnCount
        Factors(1).Var.VarNo = Left
        Factors(1).VarName = CellWriter.GetVariableName(0, 0, 0, Left)
        Factors(2).VarName = ""
        BreakParams(1).NumBreaks = 0
        ReDim SourceGrid(2, block.RowCount * (block.ColumnCount - 1))
        ReDim CellGrid(2, block.RowCount * (block.ColumnCount - 1))
        ReDim Weights(block.RowCount * (block.ColumnCount - 1))
        Dim cell As DataTypes.ValueType
        For Row = Bottom To Pass
            cell.Row = Row
            cell.VarNo = Left
            Dim label As Object = CellWriter.GetVal(cell)
            If cell.IsMissing Then Continue For
            For Column = Left + 1 To Right
                cell.VarNo = Column
                Dim count As Object = CellWriter.GetVal(cell)
                If cell.IsMissing OrElse Not IsNumeric(count) Then Continue For
                BreakParams(1).NumBreaks += 1
                SourceGrid(1, BreakParams(1).NumBreaks) = CStr(label)
                CellGrid(1, BreakParams(1).NumBreaks) = Row
                SourceGrid(2, BreakParams(1).NumBreaks) = CellWriter.GetVariableName(0, 0, 0, Column)
                CellGrid(2, BreakParams(1).NumBreaks) = Column
                Weights(BreakParams(1).NumBreaks) = CDbl(count)
            Next Column
        Next Row
        If BreakParams(1).NumBreaks = 0 Then Footer = StringTable.GetString(1337575)
    End Sub

#End Region

#Region "Cell statistics"

    ''' <summary>
    ''' Statistic kind of the cell at (CurrentRowIndex, CurrentColumn), the totals included, into
    ''' OutputGrid row PreviousRow + 1: 1 the count, 2 its share of the table, 3 of its row, 4 of its
    ''' column (percents when percent is True), 5 the count expected from the margins, 6 the cell's
    ''' chi-square term (for a total, the sum of its row's or column's), 7 the count less the
    ''' expected, 8 that over the square root of the expected. Formatted with GroupNames(kind)
    ''' while Phase is 0, a number for the plots when it is 1.
    ''' </summary>
    Private Sub FillCellStatistic(ByVal kind As Integer, Optional ByVal percent As Boolean = True)
        Dim r As Integer = CurrentRowIndex + 1, c As Integer = CurrentColumn
        Dim n As Double = CDbl(InputGrid(r, c)), rowN As Double = CDbl(InputGrid(r, LastColumn))
        Dim columnN As Double = CDbl(InputGrid(RowTotal + 1, c)), total As Double = CDbl(InputGrid(RowTotal + 1, LastColumn))
        Dim isTotal As Boolean = CurrentRowIndex = RowTotal OrElse CurrentColumn = LastColumn
        Dim expected As Double = If(total > 0, rowN * columnN / total, 0)
        Dim scale As Double = If(percent, 100, 1)
        Dim value As Double = -1.7E+308
        Select Case kind
            Case 1 : value = n
            Case 2 : If total > 0 Then value = scale * n / total
            Case 3 : If rowN > 0 Then value = scale * n / rowN
            Case 4 : If columnN > 0 Then value = scale * n / columnN
            Case 5 : value = expected
            Case 6
                value = 0
                For i As Integer = 1 To RowTotal - 1
                    For j As Integer = 1 To LastColumn - 1
                        If (i = CurrentRowIndex OrElse CurrentRowIndex = RowTotal) AndAlso (j = CurrentColumn OrElse CurrentColumn = LastColumn) Then value += ChiSquareTerm(i, j)
                    Next j
                Next i
            Case 7 : If Not isTotal Then value = n - expected
            Case 8 : If Not isTotal AndAlso expected > 0 Then value = (n - expected) / Math.Sqrt(expected)
        End Select
        If Phase = 0 Then
            OutputGrid(PreviousRow + 1, CurrentColumn) = ValueFormatter.FormatValue(value, GroupNames(kind))
        Else
            OutputGrid(PreviousRow + 1, CurrentColumn) = value
        End If
    End Sub

    ''' <summary>(O - E)² / E of data cell (i, j); 0 when its expected count is 0.</summary>
    Private Function ChiSquareTerm(ByVal i As Integer, ByVal j As Integer) As Double
        Dim total As Double = CDbl(InputGrid(RowTotal + 1, LastColumn))
        If total <= 0 Then Return 0
        Dim expected As Double = CDbl(InputGrid(i + 1, LastColumn)) * CDbl(InputGrid(RowTotal + 1, j)) / total
        If expected <= 0 Then Return 0
        Return (CDbl(InputGrid(i + 1, j)) - expected) ^ 2 / expected
    End Function

    ''' <summary>The table's chi-square, the sum of the cells' terms, printed under the table of statistic 6.</summary>
    Private Sub FinishStatistic6()
        FooterValue = 0
        For i As Integer = 1 To RowTotal - 1
            For j As Integer = 1 To LastColumn - 1
                FooterValue += ChiSquareTerm(i, j)
            Next j
        Next i
    End Sub

    Private Sub FillStatistic1()
        FillCellStatistic(1)
    End Sub
    Private Sub FillStatistic2(ByVal percent As Boolean)
        FillCellStatistic(2, percent)
    End Sub
    Private Sub FillStatistic3(ByVal percent As Boolean)
        FillCellStatistic(3, percent)
    End Sub
    Private Sub FillStatistic4(ByVal percent As Boolean)
        FillCellStatistic(4, percent)
    End Sub
    Private Sub FillStatistic5()
        FillCellStatistic(5)
    End Sub
    Private Sub FillStatistic6()
        FillCellStatistic(6)
    End Sub
    Private Sub FillStatistic7()
        FillCellStatistic(7)
    End Sub
    Private Sub FillStatistic8()
        FillCellStatistic(8)
    End Sub

#End Region

End Class
End Namespace
