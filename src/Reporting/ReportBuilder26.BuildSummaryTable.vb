' Builds a two-column summary grid of labels and values from _statistics and prints it into
' _reportDocument under a heading made from a string-table prefix and _reportName. The value of
' _statistics.Kind sets both the grid's height and which of two layouts fills it. The Full layout
' writes fixed rows for two groups with counts and percentages. The Body and Appendix layouts
' write one row per category. Tab stops from _rulers are applied to the document before
' MatrixPrinter.PrintMatrix receives the filled grid.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder26

        Private Sub BuildSummaryTable()
            Dim labelColumn As Integer, valueColumn As Integer, firstText As String = "", kindText As String = "", groupList As String, cells(,) As Object, row As Integer
            Dim secondText As String = ""
            Dim groupIndex As Integer, rowCount As Integer
            ' rowCount must equal the last row written below: Full always ends on row 17, and the
            ' other modes end on row 7 plus one row per category.
            Select Case _statistics.Kind
                Case ChartModels.ScaleMode.Full
                    rowCount = 17
                    kindText = StringTable.GetString(1284527)
                Case ChartModels.ScaleMode.Body
                    rowCount = 7 + _statistics.CategoryCount
                    kindText = StringTable.GetString(1077045)
                Case ChartModels.ScaleMode.Appendix
                    rowCount = 7 + _statistics.CategoryCount
                    kindText = StringTable.GetString(1284542)
            End Select
            ' The bounds run from 0 to rowCount and from 0 to 2, but writing starts at row 1 and
            ' uses only columns 1 and 2, so row 0 and column 0 stay Nothing.
            ReDim cells(rowCount, 2)
            labelColumn = 1 : valueColumn = 2 : row = 1
            cells(row, labelColumn) = StringTable.GetString(1284565) : cells(row, valueColumn) = kindText : row += 1
            cells(row, labelColumn) = StringTable.GetString(898254) : cells(row, valueColumn) = _statistics.TotalRows : row += 1
            ' This is the count of rows kept, for example 100 total rows with 4 excluded gives 96.
            cells(row, labelColumn) = StringTable.GetString(999625) : cells(row, valueColumn) = _statistics.TotalRows - _statistics.ExcludedRows : row += 1
            Select Case _statistics.Kind
                Case ChartModels.ScaleMode.Full
                    ' Stepping by 2 leaves row 5 as Nothing, which gives a blank line in the
                    ' printed table; later steps of 2 do the same for rows 10 and 15.
                    cells(row, labelColumn) = StringTable.GetString(1284596) : cells(row, valueColumn) = _statistics.ExcludedRows : row += 2
                    ' Full uses the ruler at index 6 and the other modes use index 7, set on the
                    ' document before the matrix is printed.
                    Call ReportPrinter.ApplyTabStops(_rulers(6), _reportDocument)
                    cells(row, labelColumn) = StringTable.GetString(1284653) : cells(row, valueColumn) = _statistics.GroupVariable : row += 1
                    cells(row, labelColumn) = _statistics.GroupVariable : cells(row, valueColumn) = _statistics.ResponseVariable : row += 1
                    ' If FirstGroupType matches no case, firstText keeps its initial empty value
                    ' and only the common suffix is appended.
                    Select Case _statistics.FirstGroupType
                        Case ChartModels.AlignmentKind.Male
                            firstText = StringTable.GetString(1284682)
                        Case ChartModels.AlignmentKind.Female
                            firstText = StringTable.GetString(1284719)
                        Case ChartModels.AlignmentKind.Neutral
                            firstText = StringTable.GetString(1284756)
                        Case ChartModels.AlignmentKind.Other
                            firstText = StringTable.GetString(1284821)
                    End Select
                    firstText = firstText & StringTable.GetString(1284836)
                    ' For Male and Female the second group uses string IDs that differ from the
                    ' first group's, while Neutral and Other reuse the same IDs.
                    Select Case _statistics.SecondGroupType
                        Case ChartModels.AlignmentKind.Male
                            secondText = StringTable.GetString(1284877)
                        Case ChartModels.AlignmentKind.Female
                            secondText = StringTable.GetString(1284916)
                        Case ChartModels.AlignmentKind.Neutral
                            secondText = StringTable.GetString(1284756)
                        Case ChartModels.AlignmentKind.Other
                            secondText = StringTable.GetString(1284821)
                    End Select
                    secondText = secondText & StringTable.GetString(1284836)
                    ' The descriptive text is appended after the count only when the count is
                    ' above zero, so a count of 0 prints as "0" alone.
                    cells(row, labelColumn) = StringTable.GetString(1284959) & _statistics.Suffix : cells(row, valueColumn) = CStr(_statistics.FirstCount) & If(_statistics.FirstCount > 0, StringTable.GetString(963440) & firstText & StringTable.GetString(36888), "") : row += 1
                    cells(row, labelColumn) = StringTable.GetString(1285000) : cells(row, valueColumn) = CStr(_statistics.SecondCount) & If(_statistics.SecondCount > 0, StringTable.GetString(963440) & secondText & StringTable.GetString(36888), "") : row += 2
                    cells(row, labelColumn) = StringTable.GetString(1285059) : cells(row, valueColumn) = _statistics.TotalCount : row += 1
                    cells(row, labelColumn) = StringTable.GetString(1285132) & _statistics.Suffix & StringTable.GetString(36888) : cells(row, valueColumn) = "" : row += 1
                    ' The share is GroupCounts(i) / TotalCount * 100 before formatting, for
                    ' example 30 of 120 gives 25, which is passed to FormatValue with
                    ' _percentageFormat.
                    cells(row, labelColumn) = StringTable.GetString(1285183) : cells(row, valueColumn) = StringTable.GetString(198178) & CStr(_statistics.GroupCounts(1)) & StringTable.GetString(963440) & ValueFormatter.FormatValue(_statistics.GroupCounts(1) / _statistics.TotalCount * 100.0#, _percentageFormat) & StringTable.GetString(920129) : row += 1
                    cells(row, labelColumn) = StringTable.GetString(1285226) : cells(row, valueColumn) = StringTable.GetString(198178) & CStr(_statistics.GroupCounts(2)) & StringTable.GetString(963440) & ValueFormatter.FormatValue(_statistics.GroupCounts(2) / _statistics.TotalCount * 100.0#, _percentageFormat) & StringTable.GetString(920129) : row += 2
                    cells(row, labelColumn) = StringTable.GetString(1285269) : cells(row, valueColumn) = _statistics.Statistic : row += 1
                    ' This row is 17, the last one sized for Full, and its value cell is left
                    ' empty.
                    cells(row, labelColumn) = StringTable.GetString(1285346) : cells(row, valueColumn) = "" : row += 1
                Case ChartModels.ScaleMode.Body, ChartModels.ScaleMode.Appendix
                    Call ReportPrinter.ApplyTabStops(_rulers(7), _reportDocument)
                    groupList = ""
                    ' The names are joined with separator string 37148 placed only between names,
                    ' so with three categories it appears twice, and with zero categories the list
                    ' stays empty.
                    For groupIndex = 1 To _statistics.CategoryCount
                        groupList = groupList & _statistics.GroupNames(groupIndex) & If(groupIndex < _statistics.CategoryCount, StringTable.GetString(37148), "")
                    Next
                    ' The joined name list is wrapped at width 65 before it is placed inside the
                    ' value cell.
                    cells(row, labelColumn) = StringTable.GetString(1285387) : cells(row, valueColumn) = CStr(_statistics.CategoryCount) & StringTable.GetString(963440) & ProgressReporter.WrapText(groupList, 65) & StringTable.GetString(36888) : row += 1
                    cells(row, labelColumn) = StringTable.GetString(1284596) : cells(row, valueColumn) = _statistics.ExcludedRows : row += 2
                    cells(row, labelColumn) = StringTable.GetString(1285422) : cells(row, valueColumn) = _statistics.TotalCount : row += 1
                    ' The category rows start at row 8; with CategoryCount = 3 they fill rows 8 to
                    ' 10, which matches rowCount = 7 + 3.
                    For groupIndex = 1 To _statistics.CategoryCount
                        cells(row, labelColumn) = StringTable.GetString(1285497) & CStr(groupIndex) & StringTable.GetString(1285508) & _statistics.GroupNames(groupIndex) & StringTable.GetString(1285533) : cells(row, valueColumn) = StringTable.GetString(198178) & CStr(_statistics.GroupCounts(groupIndex)) & StringTable.GetString(963440) & ValueFormatter.FormatValue(_statistics.GroupCounts(groupIndex) / _statistics.TotalCount * 100.0#, _percentageFormat) & StringTable.GetString(920129) : row += 1
                    Next
            End Select
            ' Both Nothing arguments and the empty strings leave those PrintMatrix inputs unset,
            ' and the grid is printed left-justified with automatic column widths.
            Call MatrixPrinter.PrintMatrix(StringTable.GetString(641349) & _reportName, Nothing, Nothing, cells, _reportDocument, "", False, MatrixPrinter.Justification.Left, MatrixPrinter.ColumnWidthMode.Auto, "", False)

        End Sub
    End Class
End Namespace
