' Writes two paged tables of the summary report from the shared case records: an observations
' table that sets the record at _factorIndex beside record 0, and a factor-score table for the
' _factorIndex record alone. Both walk rows 0 to LastRow, and use the shared Rank counter to print
' the title block and column headings whenever a page starts and to close the page once PageLimit
' rows are written. Each row is rebuilt in the shared _rowValues array and handed to ReportPrinter
' with _tableFormat, so the tab stops and formatting set while printing the headings also apply to
' the data rows that follow. Each table sets the output width and adds a section entry before its
' loop.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class SummaryReport

        ''' <summary>
        ''' Every page of this table ends with a footer of totals and limits for both records, so
        ''' the footer repeats on each page rather than once at the end. Rank counts the rows
        ''' written on the current page, and setting it to 0 makes the next row start with a fresh
        ''' heading block.
        ''' </summary>
        Private Sub WriteObservationsTable()
            ReportSettings.PageLayout.OutputWidth = 9 + Marker
            Rank = 0
            Call ReportPrinter.AddSectionEntry(145, 13, Bucket, Sections)
            _tableFormat.FirstSectionTitle = 1

            ' With PageLimit 20 and LastRow 45, the 46 rows break after Delay 19, 39 and 45,
            ' giving three pages, each with its own headings and footer.
            For Delay = 0 To LastRow
                If Rank = 0 Then
                    '*************************************************************************
                    'set up the ruler and font for the titles of each set of plots
                    _tableFormat.TitleRuler = _rulers(7)
                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.WriteTitleBlock(_tableFormat)
                    ' The section title uses the tab stops of ruler 1, then ruler 7 is applied so
                    ' the three heading rows line up with the data columns written later under the
                    ' same _tableFormat.
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(_messageTexts(13) & Keyword, 0, _tableFormat)
                    Call ReportPrinter.ApplyTabStops(_rulers(7), _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
                    Call ReportPrinter.WriteRow("", 0, _messageTexts(35), 0, _messageTexts(35), 0, _messageTexts(36), 0, _
                        _messageTexts(36), 0, _messageTexts(41), 0, StringTable.GetString(1182236), 0, _tableFormat)
                    Call ReportPrinter.WriteRow(_messageTexts(11), 0, _messageTexts(41), 0, StringTable.GetString(1182236), 0, _
                        _messageTexts(41), 0, StringTable.GetString(1182236), 0, _messageTexts(45), 0, _messageTexts(45), 0, _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    Call ReportPrinter.WriteRow(_messageTexts(7), 0, _messageTexts(44), 0, _messageTexts(44), 0, _messageTexts(44), 0, _
                        _messageTexts(44), 0, _messageTexts(46), 0, _messageTexts(46), 0, _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
                End If
                Rank += 1

                ' ReDim discards the previous row's entries, so on row 0 only the two value
                ' columns are filled and the deviation and count cells stay empty; slot 0 is never
                ' used.
                ReDim _rowValues(6)
                _rowValues(1) = _caseRecords(_factorIndex).Values(Delay)
                _rowValues(2) = _caseRecords(0).Values(Delay)
                If Delay > 0 Then
                    ' Deviations for both records use column format 1, while counts are passed
                    ' unformatted.
                    _rowValues(3) = ValueFormatter.FormatValue(_caseRecords(_factorIndex).Deviations(Delay), _columnFormats(1))
                    _rowValues(4) = ValueFormatter.FormatValue(_caseRecords(0).Deviations(Delay), _columnFormats(1))
                    _rowValues(5) = _caseRecords(_factorIndex).Counts(Delay)
                    _rowValues(6) = _caseRecords(0).Counts(Delay)
                End If

                ' Capacity goes with every value cell and 0 with the row label, as 0 does with
                ' every heading cell.
                Call ReportPrinter.WriteRow(_rowLabels(Delay), 0, _rowValues(1), Capacity, _rowValues(2), Capacity, _
                    _rowValues(3), Capacity, _rowValues(4), Capacity, _rowValues(5), Capacity, _rowValues(6), Capacity, _tableFormat)

                ' A page closes either when it is full or at the final row, so a last page shorter
                ' than PageLimit still gets its totals, limits and notes.
                If Rank = ReportSettings.PageLayout.PageLimit Or Delay = LastRow Then
                    Call ReportPrinter.WriteBlankLine(_tableFormat)
                    Call ReportPrinter.WriteCells(_messageTexts(30), 0, _
                        ValueFormatter.FormatValue(_caseRecords(_factorIndex).Total, _columnFormats(3)), Capacity, _
                        ValueFormatter.FormatValue(_caseRecords(0).Total, _columnFormats(3)), Capacity, _tableFormat)
                    Call ReportPrinter.WriteCells(StringTable.GetString(843224), 0, _
                        ValueFormatter.FormatValue(_caseRecords(_factorIndex).Limit, _columnFormats(4)), Capacity, _
                        ValueFormatter.FormatValue(_caseRecords(0).Limit, _columnFormats(4)), Capacity, _tableFormat)
                    Call ReportPrinter.WriteBlankLine(_tableFormat)
                    ' Rank is cleared here, so the next row, if any, writes the headings again.
                    Rank = 0
                    Call PrintNotes()
                End If
            Next Delay
        End Sub

        ''' <summary>
        ''' Output width is two wider when Misses is non-zero, and in that case the loop also builds
        ''' the Unit line printed after the table; pages here have no totals footer.
        ''' </summary>
        Private Sub WriteFactorScores()
            ReportSettings.PageLayout.OutputWidth = 7 + Marker
            If Misses <> 0 Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2
            End If
            Rank = 0
            Call ReportPrinter.AddSectionEntry(146, 3, Bucket, Sections)
            ' Unit builds up over all rows, so it must start empty.
            Unit = ""
            _tableFormat.FirstSectionTitle = 1

            For Delay = 0 To LastRow
                If Rank = 0 Then
                    '*************************************************************************
                    'set up the ruler and font for the titles of each set of plots
                    _tableFormat.TitleRuler = _rulers(7)
                    Call ReportPrinter.WriteTitleBlock(_tableFormat)
                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(_messageTexts(3) & Keyword, 0, _tableFormat)
                    Call ReportPrinter.ApplyTabStops(_rulers(7), _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 0)
                    Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, _messageTexts(36), 0, _tableFormat)
                    Call ReportPrinter.WriteCells(_messageTexts(11), 0, _messageTexts(42), 0, _messageTexts(45), 0, _messageTexts(42), 0, _
                        _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                    Call ReportPrinter.WriteRow(_messageTexts(7), 0, _messageTexts(43), 0, _messageTexts(46), 0, _messageTexts(43), 0, _
                        StringTable.GetString(1182245), 0, _tableFormat)
                    Call ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
                End If
                Rank += 1

                ReDim _rowValues(6)
                _rowValues(1) = _caseRecords(_factorIndex).Values(Delay)
                ' Row 0 shows only its value, while counts, deviations (format 1) and residuals
                ' (format 5) start from row 1.
                If Delay > 0 Then
                    _rowValues(2) = _caseRecords(_factorIndex).Counts(Delay)
                    _rowValues(3) = ValueFormatter.FormatValue(_caseRecords(_factorIndex).Deviations(Delay), _columnFormats(1))
                    _rowValues(4) = ValueFormatter.FormatValue(_caseRecords(_factorIndex).Residuals(Delay), _columnFormats(5))
                End If

                ' Unit joins the values of all rows into one line: the first value stands alone,
                ' and each later value is followed by a StringTable separator and its row label.
                ' When Capacity is 2, the value passes through CSng first, so it is printed at
                ' single precision.
                If Misses <> 0 Then
                    If Delay = 0 Then
                        If Capacity = 2 Then
                            Unit = CStr(CSng(_caseRecords(_factorIndex).Values(Delay)))
                        Else
                            Unit = CStr(_caseRecords(_factorIndex).Values(Delay))
                        End If
                    ElseIf Len(Unit) = 0 Then
                        If Capacity = 2 Then
                            Unit = CStr(CSng(_caseRecords(_factorIndex).Values(Delay))) & StringTable.GetString(193246) & _rowLabels(Delay)
                        Else
                            Unit = CStr(_caseRecords(_factorIndex).Values(Delay)) & StringTable.GetString(193246) & _rowLabels(Delay)
                        End If
                    Else
                        ' The joining string goes in only before values of zero or more, because
                        ' CStr already puts a minus sign in front of negative values. With values
                        ' 1.5, -2 and 3 and labels A and B, Unit grows from "1.5" to "1.5-2<sep>A"
                        ' and then to "1.5-2<sep>A<join>3<sep>B".
                        If _caseRecords(_factorIndex).Values(Delay) >= 0 Then
                            Unit &= StringTable.GetString(433444)
                        End If
                        If Capacity = 2 Then
                            Unit = Unit & CStr(CSng(_caseRecords(_factorIndex).Values(Delay))) & StringTable.GetString(193246) & _rowLabels(Delay)
                        Else
                            Unit = Unit & CStr(_caseRecords(_factorIndex).Values(Delay)) & StringTable.GetString(193246) & _rowLabels(Delay)
                        End If
                    End If
                End If

                Call ReportPrinter.WriteRow(_rowLabels(Delay), 0, _rowValues(1), Capacity, _rowValues(2), Capacity, _
                    _rowValues(3), Capacity, _rowValues(4), Capacity, _tableFormat)

                ' Rank is reset before the blank line and notes, so the next row opens a new page
                ' with headings.
                If Rank = ReportSettings.PageLayout.PageLimit Or Delay = LastRow Then
                    Rank = 0
                    Call ReportPrinter.WriteBlankLine(_tableFormat)
                    Call PrintNotes()
                End If
            Next Delay

            ' The Unit line is written once, after all pages, under a StringTable heading, then
            ' cleared so that a later call starts empty.
            If Misses <> 0 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(584088), 0, _tableFormat)
                Call ReportPrinter.WriteCells(Unit, 0, _tableFormat)
                Call ReportPrinter.WriteBlankLine(_tableFormat)
                Unit = ""
            End If
        End Sub
    End Class
End Namespace
