' Builds two report sections from the term data. WriteSummaryHeader lists each numbered column
' with its code and the reduced level-name variants of that code. WriteAnovaSection prints a row
' for the mean, then one row per column in the order of the ranked absolute Highs values. Both
' sections share the Writer, the layout settings and the class-level arrays, and each sets its own
' output width and tab stops before it writes.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

    Private Sub WriteSummaryHeader()
        ' Output width grows with the column count, so each term gets a line.
        ReportSettings.PageLayout.OutputWidth = 5 + TotalColumns
        ReportPrinter.WriteTitleBlock(Writer)
        ReportPrinter.ApplyFormatting(Writer, 1, 1)
        Writer.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Titles(3), 0, Writer)
        ReportPrinter.AddSectionEntry(1, 3, [Option], Sections)
        ReportPrinter.WriteBlankLine(Writer)
        ReportPrinter.ApplyTabStops(Rulers(5), Writer)

        ReportPrinter.WriteCells(StringTable.GetString(799489), 0, StringTable.GetString(951249), 0, Writer)

        ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(1021064), 0, Writer)
        ReportPrinter.ApplyFormatting(Writer, 0, 0)

        ' A MaxWidth of exactly 100 is replaced by Offset before any name is measured against it.
        If MaxWidth = 100 Then MaxWidth = Offset
        ReDim Text(TotalColumns)
        ReDim Pieces(MaxParts + 1)

        ColumnWidth = 6

        For TermIndex = 1 To TotalColumns
            ' PartCount starts at 1 because the bare code always occupies slot 1; only reduced
            ' variants that differ from it are appended.
            PartCount = 1
            Pieces(1) = Codes(TermIndex)
            For PartIndex = 1 To MaxParts
                Word = LevelNames(PartIndex) + Codes(TermIndex)
                StringUtil.ReduceWord(Word)
                If (Len(Word) <= MaxWidth) And (Word <> Codes(TermIndex)) Then
                    PartCount = PartCount + 1
                    Pieces(PartCount) = Word
                End If
            Next
            If PartCount = 0 Then
                Text(TermIndex) = ""
            ElseIf PartCount = 1 Then
                Text(TermIndex) = Pieces(PartCount)
            Else
                MatchCount = 0
                ' Candidates are joined shortest first, with equal lengths kept in their original
                ' order. For example, lengths 3, 2, 3 give the second piece, then the first, then
                ' the third. A piece longer than MaxWidth, including the bare code, is left out at
                ' this step.
                For NameIndex = 1 To MaxWidth
                    For ItemIndex = 1 To PartCount
                        If Len(Pieces(ItemIndex)) = NameIndex Then
                            MatchCount = MatchCount + 1
                            If MatchCount = 1 Then
                                Text(TermIndex) = Pieces(ItemIndex)
                            Else
                                Text(TermIndex) = Text(TermIndex) + StringTable.GetString(433444) + Pieces(ItemIndex)
                            End If
                        End If
                    Next
                Next
            End If
            ' When there is a third factor, flagged columns get a marker, either as their whole
            ' text or appended to it.
            If (ThirdFactorCount > 0) AndAlso (Flagged(TermIndex) = 1) Then
                If Text(TermIndex) = "" Then
                    Text(TermIndex) = StringTable.GetString(800675)
                Else
                    Text(TermIndex) = Text(TermIndex) + StringTable.GetString(1021085)
                End If
            End If
            ' Str puts a leading space before positive numbers, so Str(7) is " 7"; this keeps only
            ' "7".
            ReportPrinter.WriteCells(Right(Str(TermIndex), Len(Str(TermIndex)) - 1), 0, Text(TermIndex), 0, Writer)
        Next
        ReportPrinter.WriteBlankLine(Writer)

    End Sub
    Private Sub WriteAnovaSection()
        ReportSettings.PageLayout.OutputWidth = 4 + TotalColumns

        ReportPrinter.WriteTitleBlock(Writer)

        ReportPrinter.ApplyFormatting(Writer, 1, 1)
        Writer.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Titles(4) & StringTable.GetString(50054) & Factors(1).VarName, 0, Writer)
        ReportPrinter.AddSectionEntry(1, 4, [Option], Sections)
        ReportPrinter.WriteBlankLine(Writer)

        Call ReportPrinter.ApplyTabStops(Rulers(2), Writer)

        ReportPrinter.ApplyFormatting(Writer, 0, 0)
        ReportPrinter.ApplyFormatting(Writer, 1, 1)

        ReportPrinter.ApplyTabStops(Rulers(4), Writer)

        ReportPrinter.WriteRow(StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(844446), 0, StringTable.GetString(128886), 0, Writer)
        ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(64943), 0, StringTable.GetString(1021100), 0, StringTable.GetString(1021113), 0, StringTable.GetString(799531), 0, StringTable.GetString(340974), 0, Writer)

        ReportPrinter.ApplyFormatting(Writer, 0, 0)


        ' The standard error of the mean is Sqrt(StdDevMean / RowCountN). It is forced to 0 when
        ' there are no rows, so the division never happens on zero.
        If RowCountN > 0 Then
            StdError = Math.Sqrt(StdDevMean / RowCountN)
        Else
            StdError = 0
        End If

        ReportPrinter.WriteRow(StringTable.GetString(5586), 0, StringTable.GetString(1021126), 0, "", 0, "", 0, ValueFormatter.FormatValue(Mean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(StdError, NumberFormat), ZeroPad, Writer)

        If StdDevMean > 0 Then
            ' Effect rows use four times the variance term, which gives twice the mean's error.
            ' For example, StdDevMean=2 and RowCountN=8 give 0.5 for the mean and 1 for each
            ' effect.
            StdError = Math.Sqrt(4 * StdDevMean / RowCountN)
        Else
            StdError = 0
        End If

        ReDim Ranks(TotalColumns)
        ReDim Magnitudes(TotalColumns)

        For RowIndex = 1 To TotalColumns
            Magnitudes(RowIndex) = Math.Abs(Highs(RowIndex))
        Next
        ' Ranking uses absolute values, so large negative Highs sort with large positive ones.
        ArraySorter.RankIndices(TotalColumns, Magnitudes, Ranks)

        For RowIndex = 1 To TotalColumns
            ' The ranked index list is read from its end back to its start.
            TermIndex = Ranks(TotalColumns - RowIndex + 1)
            ' Summary is written right after ParseLine runs for the current TermIndex, so this
            ' call must stay between choosing TermIndex and writing the row.
            ParseLine()
            ReportPrinter.WriteRow(CStr(TermIndex), 0, Summary, 0, ValueFormatter.FormatValue(Averages(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(Spread(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(Highs(TermIndex), NumberFormat), ZeroPad, ValueFormatter.FormatValue(StdError, NumberFormat), ZeroPad, Writer)
        Next
        Array.Clear(Magnitudes, 0, Magnitudes.Length)
        Ranks = Nothing

        ReportPrinter.WriteBlankLine(Writer)

    End Sub

End Class
End Namespace
