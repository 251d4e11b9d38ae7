Namespace Reporting

    Partial Friend NotInheritable Class GroupTableBuilder

        ''' <summary>
        ''' Slots 1 to 8 map to the eight printed columns. Slot 0 is never written.
        ''' </summary>
        Private _rowValues As Object()

        ''' <summary>
        ''' Writes one row per group with the estimate, its lower and upper limits and its standard
        ''' error. Each goes through ConvertAngleFromDegrees with the options' DataType before
        ''' formatting. _sections and GroupRows must hold entries 1 to NumGroups, and index 0 is not
        ''' read.
        ''' </summary>
        Private Sub WriteEstimateTable()

            '-  Set mark that new page if needed starts with title
            _firstPass = 1
            _sheet.FirstSectionTitle = 1

            ' With NumGroups zero the body never runs, so no title or headings print, only the
            ' closing blank line and any notes.
            For _groupIndex = 1 To _options.NumGroups

                '-  See if it is time to start a new page.
                If (_firstPass = 1) Then

                    '-  See if End of Page
                    ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 3

                    '-  Print Title on the First line.
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ' Formatting stays on through the heading and the four column rows and is
                    ' turned off after them, so data rows print plain.
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)

                    '-  Print the Heading.
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(936012) & _options.HeadingVar, 0, _sheet)

                    '-  Set some formating variables.
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, _
                              0.5, 1.8, 2.8, 3.8, 4.8, 5.8 _
                              , 6.8, 7.0, 0, 1 _
                              , 1, 1, 1, 1, 1, 1)
                    ' Ruler 2 is shared with BuildTable, which sets other stops, so it is set
                    ' again here every time headings print.
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)

                    '-  Print Table column headings.
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(416322) & _options.CAlphaStr, 0, StringTable.GetString(416393) & _options.CAlphaStr _
                                  , 0, StringTable.GetString(128886), 0, "", 0, "", 0, _sheet)

                    ' Columns four and five carry the same words on these three rows. Only the row
                    ' above, with _options.CAlphaStr appended, tells them apart.
                    ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0 _
                                  , StringTable.GetString(906141), 0, "", 0, "", 0, _sheet)

                    ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(204463) _
                                  , 0, "", 0, "", 0, _sheet)

                    ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(936079), 0, StringTable.GetString(936079) _
                                  , 0, StringTable.GetString(183253), 0, "", 0, "", 0, _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)

                    '-  Flag that we have printed beginning of page stuff
                    _firstPass = 0
                End If

                ' A new array per row keeps slots 7 and 8 Nothing, so the last two columns stay
                ' empty and no value from the previous group carries over.
                _rowValues = New Object(8) {}
                _rowValues(1) = _sections(_groupIndex).Values(1)

                '-  Now put in grouping stuff
                _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
                _rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).Estimate.Value, _options.DataType), _numberFormat)
                _rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).Estimate.Lower, _options.DataType), _numberFormat)
                _rowValues(5) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).Estimate.Upper, _options.DataType), _numberFormat)
                _rowValues(6) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, GroupRows(_groupIndex).Estimate.SE, _options.DataType), _numberFormat)

                ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3) _
                              , _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5), _columnSpacing _
                              , _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

                '-  If we filled the page, page end and insert heading if more to come.
                If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And (_groupIndex < _options.NumGroups)) Then
                    '- Make Sure Last line Gets printed
                    ReportSettings.PageLayout.PageBreakFlag = -1

                    '-  This second flag is set so page heading won't be printed right away.
                    _firstPass = 1
                    ' Reached only while groups remain, so no break is forced after the last row.
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            Next

            '-  Print Extra Blank Line at end
            ReportPrinter.WriteBlankLine(_sheet)

            ' This block writes three lines, the count in the ShowNotes * 3 term of the output
            ' width. With 5 groups and ShowNotes at 1 the width is 6 + 5 + 3 = 14. Change both
            ' together.
            If (_options.ShowNotes <> 0) Then
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)

                ReportPrinter.WriteCells(StringTable.GetString(936096), 0, _sheet)

                ReportPrinter.WriteBlankLine(_sheet)

            End If


        End Sub

        ''' <summary>
        ''' Writes one row per group comparing the group's Kappa with _options.Kappa0, then the test
        ''' value and two probabilities. It needs the same 1 to NumGroups entries as
        ''' WriteEstimateTable.
        ''' </summary>
        Private Sub BuildTable()

            '-  Set mark that new page if needed starts with title
            _firstPass = 1
            _sheet.FirstSectionTitle = 1

            For _groupIndex = 1 To _options.NumGroups

                '-  See if it is time to start a new page.
                If (_firstPass = 1) Then

                    '-  See if End of Page
                    ReportSettings.PageLayout.OutputWidth = 6 + _options.NumGroups + _options.ShowNotes * 4

                    '-  Print Title on the First line.
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)

                    '-  Print the Heading.
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1279258) & _options.HeadingVar, 0, _sheet)

                    '-  Set some formating variables.
                    ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 2.0, 3.1, 4.2 _
                              , 5.2, 6.2, 7.2, 7.8, 0 _
                              , 1, 1, 1, 1, 1, 1, 1)
                    ' These stops differ from those WriteEstimateTable puts on the same ruler, so
                    ' they are set again on each heading.
                    ReportPrinter.ApplyTabStops(_rulers(2), _sheet)

                    '-  Print Table column headings.
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(799954), 0 _
                                  , "", 0, _sheet)

                    ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(804620), 0, StringTable.GetString(660777), 0, "", 0 _
                                  , StringTable.GetString(1279377), 0, StringTable.GetString(1279377), 0, "", 0, _sheet)

                    ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(939295), 0, StringTable.GetString(939295), 0, StringTable.GetString(362985), 0, StringTable.GetString(1279394) _
                                  , 0, StringTable.GetString(1279394), 0, "", 0, _sheet)

                    ReportPrinter.WriteRow(_options.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(937296), 0, StringTable.GetString(1279413), 0, StringTable.GetString(340963) _
                                  , 0, StringTable.GetString(1279430), 0, StringTable.GetString(1279449), 0, "", 0, _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)

                    '-  Flag that we have printed beginning of page stuff
                    _firstPass = 0
                End If

                ' Slot 8 is left Nothing, so the last column stays empty.
                _rowValues = New Object(8) {}
                _rowValues(1) = _sections(_groupIndex).Values(1)

                '-  Now put in grouping stuff
                _rowValues(2) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Count, StringTable.GetString(5586))
                _rowValues(3) = ValueFormatter.FormatValue(GroupRows(_groupIndex).Kappa, _numberFormat)
                ' The same value on every row.
                _rowValues(4) = ValueFormatter.FormatValue(_options.Kappa0, _numberFormat)
                ' The test value and both probabilities use FormatPattern, not the _numberFormat
                ' used for the kappas.
                _rowValues(5) = ValueFormatter.FormatValue(GroupRows(_groupIndex).WatsonTest.Value, FormatPattern)
                _rowValues(6) = ValueFormatter.FormatValue(GroupRows(_groupIndex).WatsonTest.Prob1, FormatPattern)
                _rowValues(7) = ValueFormatter.FormatValue(GroupRows(_groupIndex).WatsonTest.Prob2, FormatPattern)

                ReportPrinter.WriteRow(_rowValues(1), _columnSpacing, _rowValues(2), _columnSpacing, _rowValues(3) _
                              , _columnSpacing, _rowValues(4), _columnSpacing, _rowValues(5) _
                              , _columnSpacing, _rowValues(6), _columnSpacing, _rowValues(7), _columnSpacing, _rowValues(8), _columnSpacing, _sheet)

                '-  If we filled the page, page end and insert heading if more to come.
                If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And (_groupIndex < _options.NumGroups)) Then
                    '- Make Sure Last line Gets printed
                    ReportSettings.PageLayout.PageBreakFlag = -1

                    '-  This second flag is set so page heading won't be printed right away.
                    _firstPass = 1
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            Next

            '-  Print Extra Blank Line at end
            ReportPrinter.WriteBlankLine(_sheet)

            ' Four lines here match the ShowNotes * 4 term of the output width. With 5 groups and
            ' ShowNotes at 1 that is 6 + 5 + 4 = 15.
            If (_options.ShowNotes <> 0) Then
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _sheet)

                ReportPrinter.WriteCells(StringTable.GetString(1279468), 0, _sheet)

                ReportPrinter.WriteCells(StringTable.GetString(1279666), 0, _sheet)

                ReportPrinter.WriteBlankLine(_sheet)
            End If

        End Sub

    End Class

End Namespace
