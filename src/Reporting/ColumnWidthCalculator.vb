Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace Reporting
''' <summary>Sizes, selections and typed values of the program's grids.</summary>
Partial Module ColumnWidthCalculator

    ''' <summary>A value as the given kind of data keeps it: a number as Double, a date as Date, else trimmed text.</summary>
    Function ConvertValue(ByVal value As Object, ByVal kind As Integer) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Select Case CType(kind, DataTypes.DataKind)
            Case DataTypes.DataKind.Number, DataTypes.DataKind.Boolean
                If IsNumeric(value) Then Return CDbl(value)
            Case DataTypes.DataKind.Date2
                If IsDate(value) Then Return CDate(value)
        End Select
        Return If(TypeOf value Is String, Trim(CStr(value)), value)
    End Function

    ''' <summary>
    ''' Text from an import preview as the column's kind keeps it: for numbers, thousands
    ''' separators and blanks are dropped and the number returned; other text is kept as it is.
    ''' </summary>
    Function ConvertString(ByVal text As Object, ByVal kind As FENBEFEN.Enums._DataType) As Object
        Dim s As String = Trim(CStr(If(text, "")))
        If kind = FENBEFEN.Enums._DataType.Unknown Then
            Dim bare As String = s.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, "").Replace(" ", "")
            If bare <> "" AndAlso IsNumeric(bare) Then Return CDbl(bare)
        End If
        Return s
    End Function

    ''' <summary>The index-th selected block of a sheet cut to its size, or its active cell when there is none.</summary>
    Function GetSelectionRange(ByVal sheet As SheetView, ByVal index As Integer) As CellRange
        If index >= sheet.Models.Selection.Count Then Return New CellRange(sheet.ActiveRowIndex, sheet.ActiveColumnIndex, 1, 1)
        Dim block As CellRange = sheet.Models.Selection(index)
        Return Clip(sheet, block)
    End Function

    Private Function Clip(ByVal sheet As SheetView, ByVal block As CellRange) As CellRange
        Dim row As Integer = Math.Max(block.Row, 0)
        Dim column As Integer = Math.Max(block.Column, 0)
        Dim rows As Integer = If(block.Row < 0, sheet.RowCount, Math.Min(block.RowCount, sheet.RowCount - row))
        Dim columns As Integer = If(block.Column < 0, sheet.ColumnCount, Math.Min(block.ColumnCount, sheet.ColumnCount - column))
        Return New CellRange(row, column, Math.Max(0, rows), Math.Max(0, columns))
    End Function

    ''' <summary>
    ''' Keeps the usable blocks of ranges(0 To lastIndex), packed from 0; lastIndex becomes the
    ''' last one kept, -1 when none is left.
    ''' </summary>
    Sub ValidateSelection(ByRef lastIndex As Integer, ByRef ranges() As CellRange, ByVal isDataSheet As Boolean)
        Dim kept As Integer = -1
        For i As Integer = 0 To Math.Min(lastIndex, If(ranges Is Nothing, -1, UBound(ranges)))
            If ranges(i) IsNot Nothing AndAlso ranges(i).RowCount > 0 AndAlso ranges(i).ColumnCount > 0 Then
                kept += 1
                ranges(kept) = ranges(i)
            End If
        Next
        lastIndex = kept
    End Sub

    ''' <summary>Turns whole rows or columns (-1) of a block into the sheet's extent: on the data sheet only its filled part.</summary>
    Sub ExpandRange(ByVal sheet As SheetView, ByRef range As CellRange, ByVal isDataSheet As Boolean)
        If range Is Nothing Then Exit Sub
        Dim block As CellRange = Clip(sheet, range)
        If isDataSheet AndAlso range.Row < 0 Then block = New CellRange(block.Row, block.Column, Math.Max(1, sheet.NonEmptyRowCount), block.ColumnCount)
        If isDataSheet AndAlso range.Column < 0 Then block = New CellRange(block.Row, block.Column, block.RowCount, Math.Max(1, sheet.NonEmptyColumnCount))
        range = block
    End Sub

    ''' <summary>Width of a row header column that shows the sheet's highest row number.</summary>
    Function RowHeaderColWidth(ByVal sheet As SheetView, ByVal spread As FpSpread) As Single
        Return TextRenderer.MeasureText(CStr(Math.Max(1, sheet.RowCount)), spread.Font).Width + 10
    End Function

    ''' <summary>Widens every column of a panel grid's sheet to show its header.</summary>
    Sub ColumnsSCHW(ByVal spread As FpSpread)
        Dim sheet As SheetView = spread.Sheets(0)
        For column As Integer = 1 To sheet.ColumnCount
            sheet.Columns(column - 1).Width = Math.Max(sheet.Columns(column - 1).Width, CellWriter.ColSize(sheet, column, True, False, 0) + 8)
        Next
    End Sub

    ''' <summary>Keeps the value a panel grid's cell held when editing began (0 once it ends).</summary>
    Sub SetSheetRangeState(ByVal spread As FpSpread, ByVal value As Object)
        spread.Tag = value
    End Sub

End Module
End Namespace
