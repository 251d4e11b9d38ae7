' Writes the report section for the selected tests, and writes nothing when none of the four
' selection values Shift, Pad, Fill and Mark is set. The section starts with a title block and an
' optional bookmarked heading. It then prints either a single message or a description, a two-row
' table header and rows for each selected test, followed by footnotes. Every row is built in the
' shared _rowValues array and sent through ReportPrinter.WriteRow. Each block applies formatting
' before it writes and resets it with ApplyFormatting(Header, 0, 0) afterwards, so each block
' starts from the same state.
Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder
    Private Sub WriteSelectedTests()
        '---------------------------------------------------------------------------
        ' Check for Errors and Invalid Data
        '---------------------------------------------------------------------------

        'Check that at least one of the reports is selected
        If Shift + Pad + Fill + Mark = 0 Then _
           Exit Sub

        ' dataOK is True only when both size checks hold. For example, with Repeat = 2 and
        ' LineCount = 4 it needs LastColumn = 5 and RowTotal = 7. It decides whether the Pad and
        ' Mark rows show values or only a short label. `And` evaluates both sides here.
        Dim dataOK As Boolean = (LastColumn = 3 + Repeat) And (RowTotal = 3 + LineCount)

        ' The output width is set before any text is written, so every write below uses it.
        ReportSettings.PageLayout.OutputWidth = 15


        '---------------------------------------------------------------------------
        ' Title section
        '---------------------------------------------------------------------------
        'Modifies the program title, heading level, user's title flag and bookmark name
        Header.TitleRuler = _rulers(1)

        'Initialize titles (Inserts a new line if the section is empty)
        ReportPrinter.WriteTitleBlock(Header)

        'Change the text and the title level of the first section title
        ReportPrinter.ApplyFormatting(Header, 1, 1)

        'Change the bookmark name of the Table of Contents
        ReportPrinter.ApplyTabStops(_rulers(1), Header)

        'Sets the first title on or off (1 = On, 0 = Off)
        Header.FirstSectionTitle = 1

        ' Section 0 is given the title text followed by SectionTreeTitle, after the
        ' first-section-title flag has been turned on just above.
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1340242), SectionTreeTitle, 0, Header)

        'Sets the font type, size, and color
        Header.Color = Color.FromArgb(ReportSettings.TextColor)
        ' The colour is taken from ReportSettings.TextColor through Color.FromArgb, so it holds a
        ' packed ARGB value.
        Header.Color = Color.FromArgb(ReportSettings.TextColor)

        ' Any nonzero ShowSectionTitles turns on the bookmarked heading. When it is zero, only the
        ' title block above is written.
        If ReportSettings.ShowSectionTitles <> 0 Then
            'Writes text and sets Bookmark
            ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, _
                                        Header)

        End If

        'Changes the font and revert back to user's font
        Header.Color = Nothing
        ' Clearing the colour to Nothing lets later text return to the user's own font colour.
        Header.Color = Nothing

        ' This resets the formatting turned on at the title, so the message or data text below is
        ' written plain.
        ReportPrinter.ApplyFormatting(Header, 0, 0)

        ' `Or` here evaluates both sides. For example, Rank = 4 and Repeat = 3 give 1 <= 1, so
        ' only the message below is written and no table is produced, even when the Order side
        ' would allow one.
        If Rank - Repeat <= 1 Or Order - LineCount <= 1 Then
            ReportPrinter.WriteBlankLine(Header)
            ' In this branch the section has a blank line and one message, and then falls through
            ' to the section breaks at the end.
            ReportPrinter.WriteCells(StringTable.GetString(1340309), 0, _
                                        Header)
        Else
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''' Write Data Section
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ReportPrinter.WriteCells(StringTable.GetString(1195825) & _
                                           ValueFormatter.FormatCount(Comment, False) & _
                                           StringTable.GetString(489786) & _
                                           ValueFormatter.FormatCount(Unit, False) & _
                                           StringTable.GetString(1340390), 0, Header)

            ' This second description line uses the same Comment and Unit counts as the first one,
            ' and only the closing text differs.
            ReportPrinter.WriteCells(StringTable.GetString(1275182) & _
                                           ValueFormatter.FormatCount(Comment, False) & _
                                           StringTable.GetString(489786) & _
                                           ValueFormatter.FormatCount(Unit, False) & _
                                           StringTable.GetString(1340425), 0, _
                                           Header)

            ReportPrinter.WriteBlankLine(Header)

            'Change the bookmark name of the Table of Contents
            ReportPrinter.ApplyTabStops(_rulers(11), Header)

            ' Formatting is turned on for the two header rows and turned off again after them.
            ReportPrinter.ApplyFormatting(Header, 1, 0)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''' Write Tables Section
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            'Open the output table
            ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(893770), 0, StringTable.GetString(362985) _
                                         , 0, StringTable.GetString(119935), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, _
                                         Header)


            ' The last header cell embeds Bandwidth. Bandwidth is the same value that every result
            ' row below compares against to choose its caption.
            ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(487539) _
                                          , 0, StringTable.GetString(947637), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963) _
                                          , 0, StringTable.GetString(913744) & Bandwidth & StringTable.GetString(233983), 0, _
                                          Header)

            ' Formatting is reset here so that the data rows are not written in the header style.
            ReportPrinter.ApplyFormatting(Header, 0, 0)


            ' Shift, Pad, Fill and Mark are tested as truth values, so any nonzero value writes
            ' that test's rows.
            If Shift Then

                ' ReDim without Preserve creates indices 0 to 6 and clears them. Only 1 to 6 are
                ' used, and any cell that is not assigned goes to WriteRow as Nothing.
                ReDim _rowValues(6)
                ' When FileName is not empty, an extra marker is appended to the label. It pairs
                ' with the note that prints FileName after the table.
                _rowValues(1) = StringTable.GetString(1340494) & If(FileName <> "", StringTable.GetString(884259), "")
                _rowValues(2) = StringTable.GetString(946714)
                ' Column 3 is the only data column that is passed DoubleFlag instead of 0 in
                ' WriteRow.
                _rowValues(3) = ValueFormatter.FormatValue(RightMargin, Source)
                _rowValues(4) = ValueFormatter.FormatValue(Variance, 0)
                _rowValues(5) = ValueFormatter.FormatValue(GutterWidth, Category)

                ' When GutterWidth equals -1.7E+308, column 6 keeps its cleared value and the row
                ' is written without a caption.
                If GutterWidth <> -1.7E+308 Then
                    ' Caption is a class member, not a local. The choice works like this: with
                    ' GutterWidth = 0.03 and Bandwidth = 0.05, 0.03 < 0.05 selects string 199614,
                    ' and a value of 0.05 or more selects 199621.
                    Caption = If(GutterWidth < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                    _rowValues(6) = Caption
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _
                                                _rowValues(2), 0, _
                                                _rowValues(3), DoubleFlag, _
                                                _rowValues(4), 0, _
                                                _rowValues(5), 0, _
                                                _rowValues(6), 0, _
                                                Header)
            End If

            If Pad Then
                ReDim _rowValues(6)
                _rowValues(1) = StringTable.GetString(1340535)
                ' Without dataOK the Pad row shows only its label plus a suffix, and the other
                ' five cells stay cleared from the ReDim.
                If dataOK Then
                    _rowValues(2) = StringTable.GetString(946714)
                    _rowValues(3) = ValueFormatter.FormatValue(TopMargin, Source)
                    _rowValues(4) = ValueFormatter.FormatValue(Variance, 0)
                    _rowValues(5) = ValueFormatter.FormatValue(HeaderHeight, Category)


                    ' This is the same caption rule as the Shift row, applied to HeaderHeight.
                    If HeaderHeight <> -1.7E+308 Then
                        Caption = If(HeaderHeight < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                        _rowValues(6) = Caption
                    End If

                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                              _rowValues(2), 0, _
                              _rowValues(3), DoubleFlag, _
                              _rowValues(4), 0, _
                              _rowValues(5), 0, _
                              _rowValues(6), 0, _
                              Header)

                Else
                    ' The suffix is appended to the label in column 1 and is not placed in a
                    ' column of its own.
                    _rowValues(1) &= StringTable.GetString(193246)

                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                             _rowValues(2), 0, _
                             _rowValues(3), 0, _
                             _rowValues(4), 0, _
                             _rowValues(5), 0, _
                             _rowValues(6), 0, _
                             Header)

                End If
            End If



            ' The Fill row does not depend on dataOK, so it is always written with values whenever
            ' Fill is set.
            If Fill Then
                ReDim _rowValues(6)

                _rowValues(1) = StringTable.GetString(731626)
                _rowValues(2) = StringTable.GetString(946714)
                _rowValues(3) = ValueFormatter.FormatValue(BottomMargin, Source)
                _rowValues(4) = ValueFormatter.FormatValue(Variance, 0)
                _rowValues(5) = ValueFormatter.FormatValue(FooterHeight, Category)

                ' This is the same caption rule, applied to FooterHeight.
                If FooterHeight <> -1.7E+308 Then
                    Caption = If(FooterHeight < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                    _rowValues(6) = Caption
                End If


                ReportPrinter.WriteRow(_rowValues(1), 0, _
                            _rowValues(2), 0, _
                            _rowValues(3), DoubleFlag, _
                            _rowValues(4), 0, _
                            _rowValues(5), 0, _
                            _rowValues(6), 0, _
                            Header)
            End If

            ' With dataOK, Mark writes three rows, one for each ColorSetting probability. Without
            ' it, Mark writes a single label row.
            If Mark Then
                ' A single ReDim serves all three rows. Columns 5 and 6 are only set when Status
                ' <> 1, so if Status is 1 those cells remain empty for all three rows.
                ReDim _rowValues(6)

                If dataOK Then
                    _rowValues(1) = StringTable.GetString(731659)
                    _rowValues(2) = StringTable.GetString(946714)
                    ' Columns 3 and 4 are blank in these rows, which is why column 3 is passed 0
                    ' instead of DoubleFlag.
                    _rowValues(3) = ""
                    _rowValues(4) = ""

                    If ColorSetting.Status <> 1 Then
                        ' The rule is the same as in the other rows: the probability is compared
                        ' with Bandwidth, and a value below Bandwidth selects string 199614.
                        Caption = If(ColorSetting.FirstProbability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                        _rowValues(5) = ValueFormatter.FormatValue(ColorSetting.FirstProbability, Category)
                        _rowValues(6) = Caption
                    End If

                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                                _rowValues(2), 0, _
                                _rowValues(3), 0, _
                                _rowValues(4), 0, _
                                _rowValues(5), 0, _
                                _rowValues(6), 0, _
                                Header)

                    ' Rows 2 and 3 use a different column 2 text from row 1, and they overwrite
                    ' every cell that row 1 set.
                    _rowValues(1) = StringTable.GetString(1340582)
                    _rowValues(2) = StringTable.GetString(1249980)
                    _rowValues(3) = ""
                    _rowValues(4) = ""

                    If ColorSetting.Status <> 1 Then
                        Caption = If(ColorSetting.SecondProbability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                        _rowValues(5) = ValueFormatter.FormatValue(ColorSetting.SecondProbability, Category)
                        _rowValues(6) = Caption
                    End If

                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                                _rowValues(2), 0, _
                                _rowValues(3), 0, _
                                _rowValues(4), 0, _
                                _rowValues(5), 0, _
                                _rowValues(6), 0, _
                                Header)

                    _rowValues(1) = StringTable.GetString(1340627)
                    _rowValues(2) = StringTable.GetString(1249980)
                    _rowValues(3) = ""
                    _rowValues(4) = ""

                    If ColorSetting.Status <> 1 Then
                        Caption = If(ColorSetting.ThirdProbability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                        _rowValues(5) = ValueFormatter.FormatValue(ColorSetting.ThirdProbability, Category)
                        _rowValues(6) = Caption
                    End If

                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                                _rowValues(2), 0, _
                                _rowValues(3), 0, _
                                _rowValues(4), 0, _
                                _rowValues(5), 0, _
                                _rowValues(6), 0, _
                                Header)

                Else
                    ' Columns 2 to 6 still hold the values cleared by the ReDim above, so only the
                    ' label appears in this row.
                    _rowValues(1) = StringTable.GetString(1340672)
                    ReportPrinter.WriteRow(_rowValues(1), 0, _
                             _rowValues(2), 0, _
                             _rowValues(3), 0, _
                             _rowValues(4), 0, _
                             _rowValues(5), 0, _
                             _rowValues(6), 0, _
                             Header)

                End If
            End If
            ' `And` binds tighter than `Or`, so the test reads (FileName set And Shift) Or ((Mark
            ' Or Pad) And Not dataOK). The blank line is therefore written exactly when at least
            ' one of the two notes below will follow.
            If FileName <> "" And Shift <> 0 Or (Mark <> 0 Or Pad <> 0) And Not dataOK Then
                ReportPrinter.WriteBlankLine(Header)
            End If
            If FileName <> "" And Shift <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1340703) & FileName, 0, Header)
            End If
            ' AndAlso skips the dataOK test when neither Mark nor Pad is set. This note covers the
            ' short label rows written for Pad and Mark when dataOK is False.
            If (Mark <> 0 Or Pad <> 0) AndAlso Not dataOK Then
                ReportPrinter.WriteCells(StringTable.GetString(1338754), 0, Header)
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''' End Writing Tables
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        'close the html table
        ReportPrinter.WriteSectionBreaks(Header)


    End Sub
End Class
End Namespace
