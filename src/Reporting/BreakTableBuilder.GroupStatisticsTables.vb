' Builds grouped-statistics report tables and passes them to MatrixPrinter.PrintMatrix, and can
' also write a picture section header. Both table methods read shared class state, such as
' InputGrid, RowTotal, LastColumn, SectionFlags and SectionIndex. Each copies InputGrid's two
' header rows and its label column into a newly sized OutputGrid. The FillStatistic methods fill
' the data cells from the loop positions held in CurrentRowIndex, CurrentColumn and PreviousRow.
' WriteGroupStatisticsTable stacks one output line for each enabled statistic under every input
' row, while BuildSummaryTable prints one statistic chosen by SectionIndex; both overwrite the
' shared PrintSettings and PrintExtras before printing.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder
    ''' <summary>
    ''' Writes a picture section only when MinBin is positive. The second title wraps
    ''' SectionTreeTitle between two table strings, the same pair BuildSummaryTable uses around
    ''' Header.Ptt.Line2b.
    ''' </summary>
    Private Sub ApplyPageHeader()
        Dim b1 As String
        Dim b2 As String
        If MinBin > 0 Then
            Header.PictureSizeFlag = 0
            Header.FirstSectionTitle = 1
            b1 = StringTable.GetString(796367)
            b2 = StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888)
            ReportPrinter.WritePictureSection(MinBin, b1, b2, SectionTreeTitle, 98, 99, 11, Names, Mode, ColumnLabels, _rulers, Sections, Header)
        End If
    End Sub
    ''' <summary>
    ''' Prints one table in which each input row expands into a block of output lines, one for each
    ''' set entry of SectionFlags(1 to 8), plus a spacer line when HasTotal is set.
    ''' </summary>
    Private Sub WriteGroupStatisticsTable()
        Dim flagIndex As Integer
        Dim styleIndex As Integer
        MatrixPrinter.ResetPrintType(PrintSettings)
        PrintSettings.ColumnHeading = ColumnHeadingText
        ' RowsPerCell counts the enabled statistics, starting from the value ResetPrintType left;
        ' if it is still zero, the method prints nothing.
        For flagIndex = 1 To 8
            If SectionFlags(flagIndex) <> 0 Then
                PrintSettings.RowsPerCell = PrintSettings.RowsPerCell + 1
            End If
        Next
        If PrintSettings.RowsPerCell = 0 Then Exit Sub
        Phase = 0
        ' HasTotal is added to the line count, is used as the double-space setting, and in the row
        ' loop decides whether an extra line follows each block.
        PrintSettings.RowsPerCell = PrintSettings.RowsPerCell + HasTotal
        PrintSettings.DoubleSpace = HasTotal
        ' RowTotal data rows plus one more each get RowsPerCell lines, so RowTotal 10 with
        ' RowsPerCell 3 gives RowCapacity 33 and OutputGrid rows 0 to 34.
        RowCapacity = (1 + RowTotal) * PrintSettings.RowsPerCell
        ReDim OutputGrid(RowCapacity + 1, LastColumn)
        ReDim RowWidths(RowTotal)
        ' CurrentRowIndex -1 and 0 copy InputGrid rows 0 and 1 unchanged into OutputGrid rows 0
        ' and 1; the "+ 1 - 1" column offset leaves the column index as it is.
        For CurrentRowIndex = -1 To 0
            PreviousRow = CurrentRowIndex
            For CurrentColumn = 0 To LastColumn
                OutputGrid(PreviousRow + 1, CurrentColumn + 1 - 1) = InputGrid(CurrentRowIndex + 1, CurrentColumn + 1 - 1)
            Next
        Next
        ' PreviousRow counts the data lines written so far and is offset by one from the grid row,
        ' so the first data line goes to OutputGrid row 2.
        PreviousRow = 0
        Call ProgressReporter.DoEvents()
        For CurrentRowIndex = 1 To RowTotal
            RowLabelFlag = 0
            ' Each enabled section advances PreviousRow by one line. With RowTotal 2, flags 1 and
            ' 3 set and no total, input row 1 fills output rows 2 and 3, and input row 2 fills
            ' rows 4 and 5.
            For SectionIndex = 1 To 8
                If SectionFlags(SectionIndex) <> 0 Then
                    PreviousRow = PreviousRow + 1
                    For CurrentColumn = 0 To LastColumn
                        If CurrentColumn = 0 Then
                            ' RowLabelFlag writes the row label into column 0 only on the first
                            ' line of each block, so the other statistic lines for the same input
                            ' row leave column 0 unset.
                            If RowLabelFlag = 0 Then
                                RowLabelFlag = 1
                                OutputGrid(PreviousRow + 1, CurrentColumn + 1 - 1) = InputGrid(CurrentRowIndex + 1, CurrentColumn + 1 - 1)
                            End If
                        Else
                            ' The Fill methods take no cell arguments and run while
                            ' CurrentRowIndex, CurrentColumn, SectionIndex and PreviousRow hold
                            ' the current cell; here only section 8 reaches Case Else.
                            Select Case SectionIndex
                                Case 1
                                    FillStatistic1()
                                Case 2
                                    FillStatistic2(True)
                                Case 3
                                    FillStatistic3(True)
                                Case 4
                                    FillStatistic4(True)
                                Case 5
                                    FillStatistic5()
                                Case 6
                                    FillStatistic6()
                                Case 7
                                    FillStatistic7()
                                Case Else
                                    FillStatistic8()
                            End Select
                        End If
                    Next
                End If
            Next
            If HasTotal Then PreviousRow = PreviousRow + 1
        Next
        Call ProgressReporter.DoEvents()
        ' FinishStatistic6 runs once, after the whole grid is filled, and only when statistic 6
        ' was included.
        If SectionFlags(6) <> 0 Then
            FinishStatistic6()
        End If
        ' Row labels are filled from index 1 in section order, one for each enabled statistic, and
        ' then trimmed so the upper bound equals NumRowLabels; index 0 stays unused.
        ReDim PrintExtras.RowLabels(8)
        PrintExtras.NumRowLabels = 0
        For SectionIndex = 1 To 8
            If SectionFlags(SectionIndex) <> 0 Then
                PrintExtras.NumRowLabels = PrintExtras.NumRowLabels + 1
                Select Case SectionIndex
                    Case 1
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(623777)
                    Case 2
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(945732)
                    Case 3
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(1068536)
                    Case 4
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(1068561)
                    Case 5
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(1070612)
                    Case 6
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(362985)
                    Case 7
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(811639)
                    Case 8
                        PrintExtras.RowLabels(PrintExtras.NumRowLabels) = StringTable.GetString(1337759)
                    Case Else
                End Select
            End If
        Next
        ReDim Preserve PrintExtras.RowLabels(PrintExtras.NumRowLabels)
        PrintSettings.SectionTreeTitleAdd = SectionTreeTitle
        PrintSettings.Page = Header.Ptt
        PrintSettings.SectionTitle = StringTable.GetString(674454)
        Call ProgressReporter.DoEvents()
        PrintSettings.Dbl = DoubleFlag
        ' Only one header line is used when TitleMode is 0 and the first break's ValueLabels is 0
        ' or 1; every other case uses two.
        If TitleMode = 0 Then
            Select Case BreakParams(1).ValueLabels
                Case 0, 1
                    PrintSettings.NumHeaders = 1
                Case Else
                    PrintSettings.NumHeaders = 2
            End Select
        Else
            PrintSettings.NumHeaders = 2
        End If
        PrintSettings.BoldHeaders = -1
        PrintSettings.UnderlineHeaders = -1
        PrintSettings.MatFormat = 1
        ' NumRows and NumColumns are set one below RowTotal and LastColumn, not from the expanded
        ' line count RowCapacity.
        PrintSettings.NumRows = RowTotal - 1
        PrintSettings.NumColumns = LastColumn - 1
        ' The footer is set only when FooterValue is positive, and the number is appended to the
        ' table string.
        If FooterValue > 0 Then
            PrintSettings.Footer1 = StringTable.GetString(868124) & FooterValue
        End If
        PrintSettings.UnderlineNextToLast = 1
        With PrintSettings.LabelRuler
            ' The ruler size is the column count, plus one for the row-label column when labels
            ' exist, plus one unless SkipTotal is set, capped at 13. For example, LastColumn 6
            ' with labels and SkipTotal 0 gives 5 + 1 + 1 = 7.
            .NumItems = MathHelper.MinOf(13, PrintSettings.NumColumns + If(PrintExtras.NumRowLabels > 0, 1, 0) + If(PrintSettings.SkipTotal <> 0, 0, 1))
        End With
        ReDim PrintSettings.LabelRuler.TB(PrintSettings.LabelRuler.NumItems)
        ReDim PrintSettings.LabelRuler.Style(PrintSettings.LabelRuler.NumItems)
        ' Style(0) belongs to the label column, which gets style 1 when row labels are printed and
        ' otherwise takes the column justification like the rest.
        If PrintExtras.NumRowLabels = 0 Then
            PrintSettings.LabelRuler.Style(0) = PrintExtras.ColumnJustifyType
        Else
            PrintSettings.LabelRuler.Style(0) = 1
        End If
        For styleIndex = 1 To PrintSettings.LabelRuler.NumItems
            PrintSettings.LabelRuler.Style(styleIndex) = PrintExtras.ColumnJustifyType
        Next
        MatrixPrinter.PrintMatrix(PrintSettings, PrintExtras, OutputGrid, Header)
    End Sub
    ''' <summary>
    ''' Prints a single-statistic table in which OutputGrid mirrors InputGrid row for row, and every
    ''' data cell comes from the statistic chosen by SectionIndex.
    ''' </summary>
    Private Sub BuildSummaryTable()
        Dim styleIndex As Integer
        ReDim OutputGrid(RowTotal + 1, LastColumn)
        ReDim RowWidths(RowTotal)
        Phase = 0
        ' PreviousRow equals CurrentRowIndex, so input row r lands in output row r + 1. Rows -1
        ' and 0 and column 0 are copied from InputGrid, and all other cells are filled.
        For CurrentRowIndex = -1 To RowTotal
            PreviousRow = CurrentRowIndex
            For CurrentColumn = 0 To LastColumn
                If CurrentRowIndex >= 1 And CurrentColumn >= 1 Then
                    ' SectionIndex is not set in this method, so its value on entry selects the
                    ' statistic, and any value other than 1 to 7 takes FillStatistic8.
                    Select Case SectionIndex
                        Case 1
                            FillStatistic1()
                        Case 2
                            FillStatistic2(True)
                        Case 3
                            FillStatistic3(True)
                        Case 4
                            FillStatistic4(True)
                        Case 5
                            FillStatistic5()
                        Case 6
                            FillStatistic6()
                        Case 7
                            FillStatistic7()
                        Case Else
                            FillStatistic8()
                    End Select
                Else
                    OutputGrid(PreviousRow + 1, CurrentColumn + 1 - 1) = InputGrid(CurrentRowIndex + 1, CurrentColumn + 1 - 1)
                End If
            Next
        Next
        If SectionIndex = 6 Then
            FinishStatistic6()
        End If
        ' Output width grows with the row count, so RowTotal 10 gives 18.
        ReportSettings.PageLayout.OutputWidth = 8 + RowTotal
        ' Here ResetPrintType runs after the grid is built, and RowsPerCell is then fixed at 1
        ' instead of being counted from SectionFlags.
        MatrixPrinter.ResetPrintType(PrintSettings)
        PrintSettings.ColumnHeading = ColumnHeadingText
        PrintSettings.Page = Header.Ptt
        ' The section title follows the same SectionIndex choice as the fill step, with Case Else
        ' again covering 8 and any other value.
        Select Case SectionIndex
            Case 1
                PrintSettings.SectionTitle = StringTable.GetString(674290)
            Case 2
                PrintSettings.SectionTitle = StringTable.GetString(674407)
            Case 3
                PrintSettings.SectionTitle = StringTable.GetString(674315)
            Case 4
                PrintSettings.SectionTitle = StringTable.GetString(674358)
            Case 5
                PrintSettings.SectionTitle = StringTable.GetString(867907)
            Case 6
                PrintSettings.SectionTitle = StringTable.GetString(867994)
            Case 7
                PrintSettings.SectionTitle = StringTable.GetString(868055)
            Case Else
                PrintSettings.SectionTitle = StringTable.GetString(868233)
        End Select
        ' Corner text is set only when Line2b is non-empty.
        If Header.Ptt.Line2b <> "" Then
            PrintSettings.CornerText1 = StringTable.GetString(37189) & Header.Ptt.Line2b & StringTable.GetString(36888)
        End If
        PrintSettings.SectionTreeTitleAdd = SectionTreeTitle
        PrintSettings.RowsPerCell = 1
        PrintSettings.Dbl = DoubleFlag
        Call ProgressReporter.DoEvents()
        If TitleMode = 0 Then
            Select Case BreakParams(1).ValueLabels
                Case 0, 1
                    PrintSettings.NumHeaders = 1
                Case Else
                    PrintSettings.NumHeaders = 2
            End Select
        Else
            PrintSettings.NumHeaders = 2
        End If
        PrintSettings.BoldHeaders = -1
        PrintSettings.UnderlineHeaders = -1
        PrintSettings.MatFormat = 1
        PrintSettings.NumRows = RowTotal - 1
        PrintSettings.NumColumns = LastColumn - 1
        If FooterValue > 0 Then
            PrintSettings.Footer1 = StringTable.GetString(868124) & FooterValue
        End If
        PrintSettings.UnderlineNextToLast = 1
        With PrintSettings.LabelRuler
            ' Unlike WriteGroupStatisticsTable, no row-label column is counted, and the loop below
            ' styles index 0 the same as the other items.
            .NumItems = MathHelper.MinOf(13, PrintSettings.NumColumns + If(PrintSettings.SkipTotal <> 0, 0, 1))
        End With
        ReDim PrintSettings.LabelRuler.TB(PrintSettings.LabelRuler.NumItems)
        ReDim PrintSettings.LabelRuler.Style(PrintSettings.LabelRuler.NumItems)
        For styleIndex = 0 To PrintSettings.LabelRuler.NumItems
            PrintSettings.LabelRuler.Style(styleIndex) = PrintExtras.ColumnJustifyType
        Next
        ' Clears any row labels left in the shared PrintExtras by WriteGroupStatisticsTable, so this table
        ' prints without them.
        PrintExtras.NumRowLabels = 0
        ReDim PrintExtras.RowLabels(0)
        MatrixPrinter.PrintMatrix(PrintSettings, PrintExtras, OutputGrid, Header)
    End Sub
End Class
End Namespace
