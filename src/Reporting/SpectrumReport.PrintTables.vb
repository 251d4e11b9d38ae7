' Prints two tables of the SpectrumReport into the shared _document. PrintHeader writes a titled
' heading, then spreads indices 1 to _maxLength and their formatted Correlations over four
' index/value column pairs, and ends with a Scale line. PrintSectionTable writes one row per index
' with PartialSums, chi-square degrees of freedom, an upper-tail p-value and a label chosen by a
' 0.05 threshold, and rewrites its heading after each forced page break. Both set
' ReportSettings.PageLayout.OutputWidth first and reuse _rulers, _labels, _extraObjects and
' class-level counters such as CurrentPage.
Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

    Private Sub PrintHeader()

        ReportSettings.PageLayout.OutputWidth = CInt(_maxLength / 4)

        ' A zero FactorTotal makes this Double division yield Infinity rather than raise an error.
        Scale = 2 / System.Math.Sqrt(FactorTotal)
        'Calculate rows per column
        RowsPerColumn = CInt(_maxLength / 4)
        ' Raises the rounded quarter to a ceiling. CInt rounds halves to even, so _maxLength 10
        ' gives 2.5 to 2, and the loop lifts it to 3 because 8 < 10.
        While RowsPerColumn * 4 < _maxLength
            RowsPerColumn = RowsPerColumn + 1
        End While

        'Box with Title
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)

        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(908030) & ReportTitle, 0, _document)

        ReportPrinter.AddSectionEntry(124, 57, ResultCode, _sections)

        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(2), _document)
        ReportPrinter.ApplyTabStops(_rulers(13), _document)

        'Table Generation - Main section
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ' The two captions repeat once for each of the four index/value pairs in the data rows.
        ReportPrinter.WriteRow(
                                                StringTable.GetString(823072), 0,
                                                StringTable.GetString(201047), 0,
                                                StringTable.GetString(823072), 0,
                                                StringTable.GetString(201047), 0,
                                                StringTable.GetString(823072), 0,
                                                StringTable.GetString(201047), 0,
                                                StringTable.GetString(823072), 0,
                                                StringTable.GetString(201047), 0,
                                                _document)

        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(14), _document)

        'Table Generation - Calculate and Draw section
        'table Data
        For CurrentPage = 1 To RowsPerColumn

            ' ReDim without Preserve clears every slot, so cells past _maxLength in the last rows
            ' print empty instead of keeping the previous row's values.
            ReDim _extraObjects(8)
            For ColumnIndex = 1 To 4
                ' Cells fill column by column. With RowsPerColumn 3 and _maxLength 10, row 1 holds
                ' cells 1, 4, 7, 10, and row 3 holds 3, 6, 9, with 12 skipped.
                CellIndex = CurrentPage + (ColumnIndex - 1) * RowsPerColumn

                If CellIndex <= _maxLength Then

                    ColumnOffset = 2 * (ColumnIndex - 1)
                    _extraObjects(1 + ColumnOffset) = CellIndex
                    _extraObjects(2 + ColumnOffset) = ValueFormatter.FormatValue(Correlations(CellIndex), StringTable.GetString(892374))
                End If
            Next
            ' A CellSeparator follows each value cell, and each index cell gets 0.
            ReportPrinter.WriteRow(_extraObjects(1), 0, _extraObjects(2), CellSeparator, _extraObjects(3), 0, _extraObjects(4), CellSeparator, _extraObjects(5), 0, _extraObjects(6), CellSeparator, _extraObjects(7), 0, _extraObjects(8), CellSeparator, _document)

        Next

        ' The Scale line follows the table, and an empty cell line after it adds spacing.
        ReportPrinter.WriteCells(_labels(58) & StringTable.GetString(50054) & ValueFormatter.FormatValue(Scale, StringTable.GetString(892374)), 0, _document)
        ReportPrinter.WriteCells("", 0, _document)

    End Sub

    Private Sub PrintSectionTable()

        ReportSettings.PageLayout.OutputWidth = _maxLength + 4
        ' TitleWritten 0 means the heading block is due before the next row. The check comes
        ' before the degrees-of-freedom test, so the heading prints on the first pass even when no
        ' row follows it.
        TitleWritten = 0


        _document.FirstSectionTitle = 1
        'Table Generation - Calculate and Draw section
        For CurrentPage = 1 To _maxLength

            If TitleWritten = 0 Then
                _document.TitleRuler = _rulers(6)

                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(908097) & ReportTitle, 0, _document)

                ReportPrinter.AddSectionEntry(124, 59, ResultCode, _sections)

                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReportPrinter.ApplyTabStops(_rulers(2), _document)

                TitleWritten = 1
                ReportPrinter.ApplyTabStops(_rulers(3), _document)


                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteRow(
                                        "", 0,
                                        "", 0,
                                        StringTable.GetString(823273), 0,
                                        StringTable.GetString(799954), 0,
                                        "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(823072), 0,
                                                StringTable.GetString(797856), 0,
                                                StringTable.GetString(823252), 0,
                                                StringTable.GetString(799963), 0,
                                                StringTable.GetString(823296), 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReportPrinter.ApplyTabStops(_rulers(3), _document)

            End If

            ' Clears the five cells used by this row.
            ReDim _extraObjects(5)
            ' Rows with CurrentPage at or below ParamCount give ChiSquareDf <= 0 and are not
            ' printed at all.
            ChiSquareDf = CurrentPage - ParamCount

            If ChiSquareDf > 0 Then
                _extraObjects(1) = CurrentPage
                _extraObjects(2) = ChiSquareDf
                _extraObjects(3) = ValueFormatter.FormatValue(PartialSums(CurrentPage), StringTable.GetString(894086))

                ' PValue is the upper-tail chi-square probability of the partial sum. For example,
                ' ParamCount 2 at row 5 gives 3 degrees of freedom.
                PValue = 1 - NormalDistribution.ChiSquareCdf(PartialSums(CurrentPage), ChiSquareDf)
                _extraObjects(4) = ValueFormatter.FormatValue(PValue, StringTable.GetString(892374))

                ' Values under 0.05 take label 64, and all others take label 65.
                If PValue < 0.05 Then
                    _extraObjects(5) = _labels(64)
                Else
                    _extraObjects(5) = _labels(65)
                End If

                ReportPrinter.WriteRow(_extraObjects(1), 0, _extraObjects(2), CellSeparator, _extraObjects(3), CellSeparator, _extraObjects(4), CellSeparator, _extraObjects(5), 0, _document)

                ' Once the page count reaches PageLimit and rows remain, this flags a break and
                ' resets TitleWritten, so the next row reprints the heading. Degrees of freedom
                ' grow with CurrentPage, so every later row is printed too.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit And CurrentPage < _maxLength Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    TitleWritten = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If

            End If
        Next

        ' A blank line closes the table.
        ReportPrinter.WriteBlankLine(_document)

    End Sub


End Class
End Namespace
