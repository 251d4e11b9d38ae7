' Prints a table section of the report. For each group from 1 to Channels it scans every section
' item and writes a row for each item whose Code matches the group, then writes a closing row
' built from the last item. The header block is the title, a section entry and two heading rows.
' It is written the first time through and again after a page reaches its limit, and the
' _sectionStarted flag controls when. Row cells are built in the shared _rowValues buffer, which
' the closing row reuses.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

    ''' <summary>
    ''' Row buffer where slots 1 to 7 hold the seven columns and slot 0 is unused. It is kept
    ''' between rows, so the closing row picks up whatever slots 2 to 4 still hold.
    ''' </summary>
    Private _rowValues As Object()

#Region " Methods "

    Private Sub WriteConfidenceTable()

        ReportSettings.PageLayout.OutputWidth = 12 + SessionConfig.Start
        ' A value of 0 means the header block has not been written yet, so the first item visited
        ' writes it.
        _sectionStarted = 0

        'Coloca el primer título
        _headerFormat.FirstSectionTitle = 1

        For _groupIndex = 1 To SessionConfig.Channels

            'Limpiar las variables
            _groupLabelShown = 0

            ' Every item is visited once per group, so Channels × Order visits in all, and rows
            ' inside a group keep item index order.
            For _rowNumber = 1 To SessionConfig.Order

                ' The header check runs before the group test, so after a page break the header is
                ' rewritten even when the next visited item does not belong to the current group.
                If _sectionStarted = 0 Then

                    _sectionStarted = 1
                    _headerFormat.TitleRuler = _rulerSpecs(1)
                    ReportPrinter.WriteTitleBlock(_headerFormat)
                    ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
                    ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(873092) & SessionConfig.Note, 0, _headerFormat) 'Coloca el título
                    ReportPrinter.AddSectionEntry(32, 32, _sectionListIndex, _sectionLists)
                    ReportPrinter.WriteBlankLine(_headerFormat)
                    ReportPrinter.SetRulerSixTabStops(_rulerSpecs(2), 7, 0.5, 1.4, 3.5, 4.3, 5.1, 5.9, 6.8, 0, 0, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulerSpecs(2), _headerFormat)

                    ' A positive Precision selects which factor's name heads the first column, and
                    ' otherwise a fixed string is used.
                    If SessionConfig.Precision > 0 Then
                        _varName = SessionConfig.Factors(SessionConfig.Precision).VarName
                    Else
                        _varName = StringTable.GetString(553675)
                    End If

                    ' With a single channel the first heading row leaves the group cell empty.
                    If SessionConfig.Channels <= 1 Then
                        _groupHeading = ""
                    Else
                        _groupHeading = StringTable.GetString(464630) & SessionConfig.Factors(SessionConfig.Retries).VarName & StringTable.GetString(327220)
                    End If

                    ReportPrinter.WriteRow(_groupHeading, 0, "", 0, "", 0, "", 0, StringTable.GetString(1113344), 0, StringTable.GetString(884549), 0, StringTable.GetString(884549), 0, _headerFormat)
                    ReportPrinter.WriteRow(_varName, 0, StringTable.GetString(199037), 0, StringTable.GetString(682307), 0, StringTable.GetString(682312), 0, StringTable.GetString(824648), 0, StringTable.GetString(824648), 0, StringTable.GetString(808044), 0, _headerFormat)
                    ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
                End If

                ' ReDim clears all eight slots for each item. The closing row therefore keeps
                ' slots 2 to 4 only if the final item matched the final group; otherwise they are
                ' empty.
                ReDim _rowValues(7)

                With _sectionItems(_rowNumber)

                    If _groupIndex = .Code Then

                        ' The group label is printed once per group, just before its first
                        ' matching row, and only when there is more than one channel.
                        If _groupLabelShown = 0 And SessionConfig.Channels > 1 Then

                            _groupLabelShown = 1
                            ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                            ReportPrinter.WriteCells(StringTable.GetString(464630) & SessionConfig.Names(_groupIndex) & StringTable.GetString(327220), 0, _headerFormat)
                            ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
                        End If

                        _rowValues(1) = .Sequence
                        ' The range cell joins the two low/high calibration pairs using separator
                        ' strings.
                        _rowValues(2) = .Calibration.FirstLow & StringTable.GetString(233980) & .Calibration.FirstHigh & StringTable.GetString(119935) & .Calibration.SecondLow & StringTable.GetString(233980) & .Calibration.SecondHigh
                        _rowValues(3) = ValueFormatter.FormatValue(.Calibration.Proportion1, SessionConfig.Format)
                        _rowValues(4) = ValueFormatter.FormatValue(.Calibration.Proportion2, SessionConfig.Format)
                        _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, SessionConfig.Labels(1))
                        _rowValues(6) = ValueFormatter.FormatValue(.UpperLimits(2).Value, SessionConfig.Labels(2))
                        _rowValues(7) = ValueFormatter.FormatValue(.UpperLimits(3).Value, SessionConfig.Labels(3))

                        ' Items with Quality 1 keep their three limits but lose range and the
                        ' two proportions, and show a fixed label instead of their sequence.
                        If .Quality = 1 Then
                            _rowValues(2) = ""
                            _rowValues(3) = ""
                            _rowValues(4) = ""
                            _rowValues(1) = StringTable.GetString(180489)
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows, _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows, _rowValues(6), SessionConfig.Rows, _rowValues(7), SessionConfig.Rows, _headerFormat)

                        ' When the current page equals the page limit, the flag is cleared so that
                        ' the next visited item writes the header again.
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            _sectionStarted = 0
                        End If
                    End If
                End With
            Next

            ' A blank line closes every group, even a group with no matching items.
            ReportPrinter.WriteBlankLine(_headerFormat)
        Next

        ' The closing row takes its three limits from the last item (index Order) and uses the
        ' same fixed label as Quality 1 rows.
        With _sectionItems(SessionConfig.Order)
            ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _headerFormat)
            ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
            _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, SessionConfig.Labels(1))
            _rowValues(6) = ValueFormatter.FormatValue(.UpperLimits(2).Value, SessionConfig.Labels(2))
            _rowValues(7) = ValueFormatter.FormatValue(.UpperLimits(3).Value, SessionConfig.Labels(3))
            _rowValues(1) = StringTable.GetString(180489)
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows, _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows, _rowValues(6), SessionConfig.Rows, _rowValues(7), SessionConfig.Rows, _headerFormat)
        End With
        ReportPrinter.WriteBlankLine(_headerFormat)

        ' The two extra note lines appear only when Width is nonzero.
        If SessionConfig.Width <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1125120), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1125338), 0, _headerFormat)
            ReportPrinter.WriteBlankLine(_headerFormat)
        End If

        ReportPrinter.WriteBlankLine(_headerFormat)

    End Sub

#End Region

End Class
End Namespace
