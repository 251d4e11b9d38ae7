' Writes a table comparing two group means into the shared report through ReportPrinter.
' ComputeTwoMeans makes one row per look, from 1 to LookType. Before the first row, and again
' after a row that reaches the page limit, it writes a title block, a ruler, a section title and a
' label row. Each data row is formatted into the shared _rowValues buffer from _looks and the
' class's count, mean and deviation formats. WriteRowCells separately writes up to five statistic
' rows, picking cells from parallel arrays through a list of indices.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>
    ''' ColNames holds indices into the value arrays, not text; cell i of each row is
    ''' Array(ColNames(i)), and every cell is paired with a 0 argument.
    ''' </summary>
    Private Sub WriteRowCells(ByVal LookType As Integer, ByVal ColNames() As Integer, ByVal N() As Object, ByVal M1() As Object, ByVal M2() As Object, ByVal Diff() As Object, ByVal Sig1() As Object, ByRef Result As ReportTypes.HeType)

        ' Only index lists of five to eight entries are handled; any other count falls through the
        ' Select and writes nothing.
        Select Case ColNames.Count

            Case 5

                ' LookType sets how many rows appear, and the order runs from Sig1 down to N. With
                ' LookType 5 all five rows are written; with LookType 3 only the M2, M1 and N rows
                ' are; with LookType 1 only the N row is.
                If LookType >= 5 Then ReportPrinter.WriteRow(Sig1(ColNames(0)), 0, Sig1(ColNames(1)), 0, Sig1(ColNames(2)), 0, Sig1(ColNames(3)), 0, Sig1(ColNames(4)), 0, Result)

                If LookType >= 4 Then ReportPrinter.WriteRow(Diff(ColNames(0)), 0, Diff(ColNames(1)), 0, Diff(ColNames(2)), 0, Diff(ColNames(3)), 0, Diff(ColNames(4)), 0, Result)

                If LookType >= 3 Then ReportPrinter.WriteRow(M2(ColNames(0)), 0, M2(ColNames(1)), 0, M2(ColNames(2)), 0, M2(ColNames(3)), 0, M2(ColNames(4)), 0, Result)

                If LookType >= 2 Then ReportPrinter.WriteRow(M1(ColNames(0)), 0, M1(ColNames(1)), 0, M1(ColNames(2)), 0, M1(ColNames(3)), 0, M1(ColNames(4)), 0, Result)

                If LookType >= 1 Then ReportPrinter.WriteRow(N(ColNames(0)), 0, N(ColNames(1)), 0, N(ColNames(2)), 0, N(ColNames(3)), 0, N(ColNames(4)), 0, Result)

            ' The six-, seven- and eight-column cases repeat the five-column rules, adding one
            ' more indexed cell per row.
            Case 6

                If LookType >= 5 Then ReportPrinter.WriteRow(Sig1(ColNames(0)), 0, Sig1(ColNames(1)), 0, Sig1(ColNames(2)), 0, Sig1(ColNames(3)), 0, Sig1(ColNames(4)), 0, Sig1(ColNames(5)), 0, Result)

                If LookType >= 4 Then ReportPrinter.WriteRow(Diff(ColNames(0)), 0, Diff(ColNames(1)), 0, Diff(ColNames(2)), 0, Diff(ColNames(3)), 0, Diff(ColNames(4)), 0, Diff(ColNames(5)), 0, Result)

                If LookType >= 3 Then ReportPrinter.WriteRow(M2(ColNames(0)), 0, M2(ColNames(1)), 0, M2(ColNames(2)), 0, M2(ColNames(3)), 0, M2(ColNames(4)), 0, M2(ColNames(5)), 0, Result)

                If LookType >= 2 Then ReportPrinter.WriteRow(M1(ColNames(0)), 0, M1(ColNames(1)), 0, M1(ColNames(2)), 0, M1(ColNames(3)), 0, M1(ColNames(4)), 0, M1(ColNames(5)), 0, Result)

                If LookType >= 1 Then ReportPrinter.WriteRow(N(ColNames(0)), 0, N(ColNames(1)), 0, N(ColNames(2)), 0, N(ColNames(3)), 0, N(ColNames(4)), 0, N(ColNames(5)), 0, Result)

            Case 7

                If LookType >= 5 Then ReportPrinter.WriteRow(Sig1(ColNames(0)), 0, Sig1(ColNames(1)), 0, Sig1(ColNames(2)), 0, Sig1(ColNames(3)), 0, Sig1(ColNames(4)), 0, Sig1(ColNames(5)), 0, Sig1(ColNames(6)), 0, Result)

                If LookType >= 4 Then ReportPrinter.WriteRow(Diff(ColNames(0)), 0, Diff(ColNames(1)), 0, Diff(ColNames(2)), 0, Diff(ColNames(3)), 0, Diff(ColNames(4)), 0, Diff(ColNames(5)), 0, Diff(ColNames(6)), 0, Result)

                If LookType >= 3 Then ReportPrinter.WriteRow(M2(ColNames(0)), 0, M2(ColNames(1)), 0, M2(ColNames(2)), 0, M2(ColNames(3)), 0, M2(ColNames(4)), 0, M2(ColNames(5)), 0, M2(ColNames(6)), 0, Result)

                If LookType >= 2 Then ReportPrinter.WriteRow(M1(ColNames(0)), 0, M1(ColNames(1)), 0, M1(ColNames(2)), 0, M1(ColNames(3)), 0, M1(ColNames(4)), 0, M1(ColNames(5)), 0, M1(ColNames(6)), 0, Result)

                If LookType >= 1 Then ReportPrinter.WriteRow(N(ColNames(0)), 0, N(ColNames(1)), 0, N(ColNames(2)), 0, N(ColNames(3)), 0, N(ColNames(4)), 0, N(ColNames(5)), 0, N(ColNames(6)), 0, Result)

            Case 8

                If LookType >= 5 Then ReportPrinter.WriteRow(Sig1(ColNames(0)), 0, Sig1(ColNames(1)), 0, Sig1(ColNames(2)), 0, Sig1(ColNames(3)), 0, Sig1(ColNames(4)), 0, Sig1(ColNames(5)), 0, Sig1(ColNames(6)), 0, Sig1(ColNames(7)), 0, Result)

                If LookType >= 4 Then ReportPrinter.WriteRow(Diff(ColNames(0)), 0, Diff(ColNames(1)), 0, Diff(ColNames(2)), 0, Diff(ColNames(3)), 0, Diff(ColNames(4)), 0, Diff(ColNames(5)), 0, Diff(ColNames(6)), 0, Diff(ColNames(7)), 0, Result)

                If LookType >= 3 Then ReportPrinter.WriteRow(M2(ColNames(0)), 0, M2(ColNames(1)), 0, M2(ColNames(2)), 0, M2(ColNames(3)), 0, M2(ColNames(4)), 0, M2(ColNames(5)), 0, M2(ColNames(6)), 0, M2(ColNames(7)), 0, Result)

                If LookType >= 2 Then ReportPrinter.WriteRow(M1(ColNames(0)), 0, M1(ColNames(1)), 0, M1(ColNames(2)), 0, M1(ColNames(3)), 0, M1(ColNames(4)), 0, M1(ColNames(5)), 0, M1(ColNames(6)), 0, M1(ColNames(7)), 0, Result)

                If LookType >= 1 Then ReportPrinter.WriteRow(N(ColNames(0)), 0, N(ColNames(1)), 0, N(ColNames(2)), 0, N(ColNames(3)), 0, N(ColNames(4)), 0, N(ColNames(5)), 0, N(ColNames(6)), 0, N(ColNames(7)), 0, Result)

        End Select

    End Sub


    ''' <summary>
    ''' NumResults is set by reference. Because it returns to zero at each page limit, it ends as
    ''' the number of rows written since the last reset, not the total.
    ''' </summary>
    Private Sub ComputeTwoMeans(ByVal LookType As Integer, ByRef NumResults As Integer)

        ' HeaderDone is zero only before the first look, which forces the header on the first pass
        ' even though NumResults is also zero then.
        Dim HeaderDone As Integer = 0
        Dim LookPtr, ColPtr As Integer
        Dim Ruler As ReportTypes.RulerType
        Dim Widths() As Double
        Dim Labels() As String
        Dim FirstWidth, ColWidth As Double

        NumResults = 0
        ' Both report flags are set before any output, so the first title block and the first page
        ' break begin from a known state.
        _report.FirstSectionTitle = 1
        '*** Flags whether we are in a new page
        ReportSettings.PageLayout.PageBreakFlag = -1

        For LookPtr = 1 To LookType        ' Outer loop: one row per look
            ' Or evaluates both sides. The header is rewritten whenever NumResults has been reset
            ' to zero after a row reached the page limit, so each page gets its own header.
            If NumResults = 0 Or HeaderDone = 0 Then
                HeaderDone = 1

                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)

                '*** Column widths of the ruler
                FirstWidth = 0.8
                ColWidth = 0.85
                ' There are thirteen widths, three leading ones, one first data column and eight
                ' equal columns, then a small trailing stop. This gives nine data columns in the
                ' ruler.
                Widths = New Double() {0.0, 0.5, 1.2, FirstWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, 0.01}
                ReportPrinter.ApplyRulerPreset(0, Widths, Ruler)
                ReportPrinter.ApplyTabStops(Ruler, _report)

                '*** Make 2 - line header
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' The look count is appended to the title text, so with LookType 3 the title ends
                ' in "3".
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1330962) & LookType.ToString, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' Thirteen labels are built, but the row below writes only the first nine. These
                ' line up with the nine data cells of each look.
                Labels = New String() {StringTable.GetString(191256), StringTable.GetString(1236333), StringTable.GetString(1236338), StringTable.GetString(1331029), StringTable.GetString(1331040), StringTable.GetString(804633), StringTable.GetString(1324505), StringTable.GetString(1324510), StringTable.GetString(1324515), "", StringTable.GetString(50054), StringTable.GetString(50054), StringTable.GetString(50054)}
                ReportPrinter.WriteBlankLine(_report)
                Call ReportPrinter.WriteRow(Labels(0), 0, Labels(1), 0, Labels(2), 0, Labels(3), 0, Labels(4), 0, Labels(5), 0, Labels(6), 0, Labels(7), 0, Labels(8), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' ReDim clears the buffer for each look. It gives indices 0 to 10, and only 1 to 9 are
            ' filled, as ColPtr runs from 1 to 9.
            ReDim _rowValues(10)
            ColPtr = 0
            ' Group sizes and the two sigma strings come from _looks(LookType), indexed by
            ' LookPtr. Means, the difference and its deviation are read from _looks(LookPtr)
            ' itself.
            With _looks(LookType)
                '*** Store numbering
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = LookPtr.ToString
                '*** Store Group 1 n
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(.N1(LookPtr), _countFormat)
                '** Store Group 2 n
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(.N2(LookPtr), _countFormat)
                '*** Store Group 1 Mean
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(_looks(LookPtr).M1.Mean, MeanFormat)
                '*** Store Group 2 Mean
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(_looks(LookPtr).M2.Mean, MeanFormat)
                '*** Store Difference
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(_looks(LookPtr).Diff, MeanFormat)
                '*** Store Group 1 Sigma
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(.Sig1Stg(LookPtr), StdDevFormat)
                '*** Store Group 2 Sigma
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(.Sig2Stg(LookPtr), StdDevFormat)
                '*** Store Standard Deviation of the difference
                ColPtr = ColPtr + 1 : _rowValues(ColPtr) = ValueFormatter.FormatValue(_looks(LookPtr).Dif.StdDev, StdDevFormat)
            End With

            '*** Count number of results printed
            NumResults = NumResults + 1
            ' NumResults is counted before the row is written. After writing, if the current page
            ' has reached PageLimit, the counter drops to zero. This makes the next pass through
            ' the loop repeat the header.
            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)
            '*** Start new page?
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then NumResults = 0
        Next LookPtr
        ' Section breaks are written once, after all looks, closing the table whether it fit on
        ' one page or several.
        Call ReportPrinter.WriteSectionBreaks(_report)
    End Sub

End Class
End Namespace
