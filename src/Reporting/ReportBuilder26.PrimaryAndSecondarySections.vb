' Two routines each build a MatrixPrinter.MatrixSource with one table per enabled entry in
' _sectionFlags(1..4) and print it into _reportDocument. They differ only in their data:
' BuildPrimarySections uses the main statistics rows, with column labels that depend on
' _statistics.Mode, while BuildSecondarySections uses the secondary rows with two fixed columns.
' Flag positions 1 to 4 select BuildSumTables, BuildRowShares, BuildColumnShares or
' BuildTotalShares, which fill each table's cells and totals. Tables are packed in flag order, and
' the same order is reused for their labels. When no flag is set, nothing is allocated or printed.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder26

        Private Sub BuildPrimarySections()
            Dim matrix As MatrixPrinter.MatrixSource
            Dim sectionCount As Integer
            Dim tableIndex As Integer
            Dim sectionNames() As String
            Dim section As Integer
            Dim row As Integer
            Dim col As Integer

            Call matrix.ConfigureEmphasis(True, True)

            ' Full mode puts the statistics suffix into the title, and Body and Appendix share one
            ' title; any other mode leaves SectionTitle2 unset.
            Select Case _statistics.Mode
                Case ChartModels.ScaleMode.Full
                    matrix.SectionTitle2 = StringTable.GetString(1286353) & _statistics.Suffix & _reportName
                Case ChartModels.ScaleMode.Body, ChartModels.ScaleMode.Appendix
                    matrix.SectionTitle2 = StringTable.GetString(1286440) & _reportName
            End Select

            matrix.HeaderStyle = _headerStyle
            matrix.ColumnJustify = _columnJustify
            matrix.ColumnWidthMode = _columnWidthMode
            matrix.CustomColumnWidthText = _customColumnWidthText
            matrix.HeaderFlag = _headerFlag
            matrix.DoubleSpaced = True
            matrix.CornerLabel = StringTable.GetString(1286479)
            matrix.ColumnHeading2 = StringTable.GetString(346219)

            ' The enabled sections are counted first because Allocate needs the number of tables
            ' up front; a flag counts when it is nonzero.
            For section = 1 To 4
                If _sectionFlags(section) <> 0 Then
                    sectionCount = sectionCount + 1
                End If
            Next section

            ' With every flag zero the routine returns before printing, so this part of the report
            ' is simply absent.
            If sectionCount = 0 Then
                Exit Sub
            End If

            Call matrix.Allocate(sectionCount, _statistics.RowCount, _statistics.ColumnCount)

            For row = 1 To _statistics.RowCount
                matrix.RowHeadings(row) = _statistics.RowNames(row)
            Next row

            ' Full mode sets only labels 1 and 2, whatever ColumnCount is, while Body and Appendix
            ' copy every column name.
            Select Case _statistics.Mode
                Case ChartModels.ScaleMode.Full
                    matrix.ColumnLabels(1) = StringTable.GetString(1286500) & _statistics.Suffix
                    matrix.ColumnLabels(2) = StringTable.GetString(1286531) & _statistics.Suffix
                Case ChartModels.ScaleMode.Body
                    For col = 1 To _statistics.ColumnCount
                        matrix.ColumnLabels(col) = _statistics.ColumnNames(col)
                    Next col
                Case ChartModels.ScaleMode.Appendix
                    For col = 1 To _statistics.ColumnCount
                        matrix.ColumnLabels(col) = _statistics.ColumnNames(col)
                    Next col
            End Select

            ' tableIndex advances only for enabled sections, so tables stay contiguous: with flags
            ' 1 and 3 set, sums go to table 1 and column shares to table 2.
            tableIndex = 0
            For section = 1 To 4
                If _sectionFlags(section) <> 0 Then
                    tableIndex = tableIndex + 1
                    Select Case section
                        Case 1
                            ' The leading 0 is the value this routine passes where
                            ' BuildSecondarySections passes 1; only the sum builder takes no
                            ' trailing True argument.
                            Call BuildSumTables(0, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals)
                        Case 2
                            Call BuildRowShares(0, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                        Case 3
                            Call BuildColumnShares(0, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                        Case 4
                            Call BuildTotalShares(0, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                    End Select
                End If
            Next section

            ' Names are indexed by flag position and element 0 is unused. Names 2 and 3 append
            ' CornerLabel and ColumnHeading2, so they depend on those being assigned earlier.
            ReDim sectionNames(4)
            sectionNames(1) = StringTable.GetString(1286562)
            sectionNames(2) = StringTable.GetString(1187975) & matrix.CornerLabel
            sectionNames(3) = StringTable.GetString(1187975) & matrix.ColumnHeading2
            sectionNames(4) = StringTable.GetString(945732)

            ' Several tables are told apart by a RowLabels2 entry each, and this loop must skip
            ' exactly the same flags as the fill loop for the labels to line up. A single table
            ' has no row label, so its name goes into corner text 1 and double spacing is turned
            ' off.
            If sectionCount > 1 Then
                tableIndex = 0
                ReDim matrix.RowLabels2(matrix.TableCount)
                For section = 1 To 4
                    If _sectionFlags(section) <> 0 Then
                        tableIndex = tableIndex + 1
                        matrix.RowLabels2(tableIndex) = sectionNames(section)
                    End If
                Next section
                matrix.DoubleSpaced = True
            Else
                matrix.CornerTextCount = 1
                ReDim matrix.CornerTexts(1)
                ' sectionCount is exactly 1 in this branch, so CornerTexts(1) is written once.
                For section = 1 To 4
                    If _sectionFlags(section) <> 0 Then
                        matrix.CornerTexts(1) = StringTable.GetString(1286591) & sectionNames(section)
                    End If
                Next section
                matrix.DoubleSpaced = False
            End If

            ' Three footer lines are appended after the current CornerTextCount, and ReDim
            ' Preserve keeps any section-name text already at index 1. In the single-table case
            ' the count goes from 1 to 4, with the footers at 2, 3 and 4. Only the third footer
            ' uses _numberFormat; the first two are formatted with 0.
            matrix.CornerTextCount = matrix.CornerTextCount + 3
            ReDim Preserve matrix.CornerTexts(matrix.CornerTextCount)
            matrix.CornerTexts(matrix.CornerTextCount - 2) = StringTable.GetString(1286612) & ValueFormatter.FormatValue(_statistics.PrimaryFooter1, 0)
            matrix.CornerTexts(matrix.CornerTextCount - 1) = StringTable.GetString(1286673) & ValueFormatter.FormatValue(_statistics.PrimaryFooter2, 0)
            matrix.CornerTexts(matrix.CornerTextCount) = StringTable.GetString(1286734) & ValueFormatter.FormatValue(_statistics.PrimaryFooter3, _numberFormat)

            ' The matrix is printed only after all tables, labels and corner texts are filled in.
            Call MatrixPrinter.PrintMatrixData(matrix, _reportDocument)
        End Sub

        ''' <summary>
        ''' Mirrors BuildPrimarySections, with three differences: the title does not depend on the
        ''' scale mode, the rows come from the secondary statistics, and every builder receives 1
        ''' instead of 0.
        ''' </summary>
        Private Sub BuildSecondarySections()
            Dim matrix As MatrixPrinter.MatrixSource
            Dim sectionCount As Integer
            Dim tableIndex As Integer
            Dim sectionNames() As String
            Dim section As Integer
            Dim row As Integer

            Call matrix.ConfigureEmphasis(True, True)

            matrix.SectionTitle2 = StringTable.GetString(1286799) & _reportName
            matrix.HeaderStyle = _headerStyle
            matrix.ColumnJustify = _columnJustify
            matrix.ColumnWidthMode = _columnWidthMode
            matrix.CustomColumnWidthText = _customColumnWidthText
            matrix.HeaderFlag = _headerFlag
            matrix.DoubleSpaced = True
            matrix.CornerLabel = StringTable.GetString(1286479)
            matrix.ColumnHeading2 = StringTable.GetString(346219)

            For section = 1 To 4
                If _sectionFlags(section) <> 0 Then
                    sectionCount = sectionCount + 1
                End If
            Next section

            If sectionCount = 0 Then
                Exit Sub
            End If

            ' The column count is fixed at 2 to match the two fixed labels set below.
            Call matrix.Allocate(sectionCount, _statistics.SecondaryRowCount, 2)

            For row = 1 To _statistics.SecondaryRowCount
                matrix.RowHeadings(row) = _statistics.SecondaryRowNames(row)
            Next row

            matrix.ColumnLabels(1) = StringTable.GetString(1286868)
            matrix.ColumnLabels(2) = StringTable.GetString(1286883)

            ' Tables are packed in flag order exactly as in the primary routine, so table k holds
            ' the k-th enabled section.
            tableIndex = 0
            For section = 1 To 4
                If _sectionFlags(section) <> 0 Then
                    tableIndex = tableIndex + 1
                    Select Case section
                        Case 1
                            Call BuildSumTables(1, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals)
                        Case 2
                            Call BuildRowShares(1, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                        Case 3
                            Call BuildColumnShares(1, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                        Case 4
                            Call BuildTotalShares(1, matrix.Tables(tableIndex).Cells, matrix.Tables(tableIndex).GrandTotal, matrix.Tables(tableIndex).RowTotals, matrix.Tables(tableIndex).ColumnTotals, True)
                    End Select
                End If
            Next section

            ' The same four names are rebuilt here from the same labels assigned above.
            ReDim sectionNames(4)
            sectionNames(1) = StringTable.GetString(1286562)
            sectionNames(2) = StringTable.GetString(1187975) & matrix.CornerLabel
            sectionNames(3) = StringTable.GetString(1187975) & matrix.ColumnHeading2
            sectionNames(4) = StringTable.GetString(945732)

            ' As in the primary routine, labels go to RowLabels2 when there are several tables,
            ' and to the first corner text with single spacing when there is one.
            If sectionCount > 1 Then
                tableIndex = 0
                ReDim matrix.RowLabels2(matrix.TableCount)
                For section = 1 To 4
                    If _sectionFlags(section) <> 0 Then
                        tableIndex = tableIndex + 1
                        matrix.RowLabels2(tableIndex) = sectionNames(section)
                    End If
                Next section
                matrix.DoubleSpaced = True
            Else
                matrix.CornerTextCount = 1
                ReDim matrix.CornerTexts(1)
                For section = 1 To 4
                    If _sectionFlags(section) <> 0 Then
                        matrix.CornerTexts(1) = StringTable.GetString(1286591) & sectionNames(section)
                    End If
                Next section
                matrix.DoubleSpaced = False
            End If

            ' The footers follow the same layout as the primary ones but read the secondary footer
            ' values, and again only the third uses _numberFormat.
            matrix.CornerTextCount = matrix.CornerTextCount + 3
            ReDim Preserve matrix.CornerTexts(matrix.CornerTextCount)
            matrix.CornerTexts(matrix.CornerTextCount - 2) = StringTable.GetString(1286612) & ValueFormatter.FormatValue(_statistics.SecondaryFooter1, 0)
            matrix.CornerTexts(matrix.CornerTextCount - 1) = StringTable.GetString(1286673) & ValueFormatter.FormatValue(_statistics.SecondaryFooter2, 0)
            matrix.CornerTexts(matrix.CornerTextCount) = StringTable.GetString(1286734) & ValueFormatter.FormatValue(_statistics.SecondaryFooter3, _numberFormat)

            Call MatrixPrinter.PrintMatrixData(matrix, _reportDocument)
        End Sub

    End Class
End Namespace
