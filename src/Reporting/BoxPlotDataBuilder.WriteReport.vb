' Writes the means report into _document. It first sizes the output width from the number of
' sections, sets and rows, then walks every section, set and row and prints one formatted
' statistics row for each. A page header with column headings is written before the first row, and
' again whenever the page-limit check resets the shared _linesOnPage counter. Every other row
' jumps straight to the WriteMeans label. When there is more than one section, a section label
' comes before each section's first set, and each set gets its own title line; the adjustment
' method of the first section decides whether rows carry an extra adjusted-probability column and
' whether a closing footnote is printed.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

    Private Sub WriteReport()
        'MS ANOVA AND MEANS REPORT

        Dim i As Integer 'treatment loop parameter
        Dim j As Integer 'level of repeated loop parameter
        Dim NTimes As Integer 'Loop parameter
        Dim k As Integer 'Loop parameter
        ' True only while the current section's label is still owed; it is set again for each
        ' section and after each page header, and cleared once the label is printed.
        Dim RepeatedStarted As Boolean
        ' Holds the set's row count captured in the header for report kinds 428 and 429; otherwise
        ' it stays 0, and that value is what the closing footnote prints.
        Dim FirstMean As Integer
        Dim ruler As ReportTypes.RulerType

        ' With no sets or no values in the first section, nothing is written at all, not even the
        ' notes text or section breaks.
        If _sections2(0).SetCount = 0 Then Exit Sub

        If _sections2(0).ValueCount = 0 Then Exit Sub
        'Figure out how many columns will print on the page.
        Dim LoopMax As Integer 'Minimum loops needed to print all treatments.
        LoopMax = 0
        For i = 0 To _lastSectionIndex
            For j = 1 To _sections2(i).SetCount
                ' The sum is a Double stored into an Integer, so halves round to even. Example:
                ' one section with sets of 2 and 3 rows gives 0+2+3=5, then 5+2+4.5=11.5, stored
                ' as 12.
                LoopMax = LoopMax + 2 + _sections2(i).Sets(j).RowCount * 1.5
            Next j
        Next i

        ' Add room for between factor effects rule
        If _lastSectionIndex > 0 Then
            ' Note that as the levels increase, the number of space increases
            ' at an increasing rate.
            LoopMax = LoopMax + 3 * (_lastSectionIndex + 1) - 1
        End If

        ' Continuing the example, a single section gives a width of 9+12=21 before the optional
        ' additions below. With three sections (_lastSectionIndex 2), the line above would first
        ' have added 3*3-1=8.
        ReportSettings.PageLayout.OutputWidth = 9 + LoopMax


        If _sections2(0).Adjustment <> CategoryModels.AdjustmentMethod.Standard Then
            'Add room between factors rule
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 3
        End If

        ' Add room for equal sample sizes rule and TITLE1 line.
        If _options.NumNXVars > 0 Then
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        End If
        ' The width additions are cumulative, so an adjusted report with notes and NX variables
        ' adds 3+1+5=9.
        If _sections2(0).ShowNotes = True Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 5


        ' Zero forces the header block for the first row; after that, only the page-limit check
        ' below sets it back to zero.
        _linesOnPage = 0


        'Printing the report

        _document.FirstSectionTitle = 1


        With _panel
            ' The notes text is appended once, before any table output.
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(900102))
        End With

        For j = 0 To _lastSectionIndex
            RepeatedStarted = _lastSectionIndex > 0


            'Traverse tree structure to print effect means label and number of obse
            For NTimes = 1 To _sections2(j).SetCount
                With _sections2(j).Sets(NTimes)
                    For k = 1 To .RowCount
                        ' Are we past the end of our page line spacewise?
                        If ReportSettings.PageLayout.CurrentPage + 3 >= ReportSettings.PageLayout.PageLimit Then
                            ' Clearing the counter makes this row take the header path, which
                            ' reprints the title block and column headings.
                            _linesOnPage = 0
                        End If
                        'Find the first cell to print.
                        If _linesOnPage <> 0 Then GoTo WriteMeans
                        ' The title block takes ruler 2, while the following lines use ruler 1's
                        ' tab stops.
                        _document.TitleRuler = _rulers(2)
                        ReportPrinter.WriteTitleBlock(_document)  ' Create a header for this page.

                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        ReportPrinter.WriteSectionHeader(StringTable.GetString(900205), "", 0, _document)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                        ' The degrees-of-freedom value comes from whichever row triggered the
                        ' header, so a header reprinted mid-set shows that row's value.
                        ReportPrinter.WriteCells(StringTable.GetString(899843), 0, .Rows(k).Stats.DenDF, 0, _document)

                        WriteGroupHeader()

                        ' Report kind 430 omits the factor-name line.
                        If _reportKind <> 430 Then
                            ReportPrinter.WriteCells(StringTable.GetString(900294), 0, _sections2(j).FactorName, 0, _document)
                        End If
                        ReportPrinter.WriteCells(StringTable.GetString(899904), 0, StringTable.GetString(900345), 0, _document)
                        If _reportKind = 428 Or _reportKind = 429 Then
                            FirstMean = .RowCount
                            ReportPrinter.WriteCells(StringTable.GetString(900404), 0, FirstMean, 0, _document)
                        End If
                        ReportPrinter.WriteBlankLine(_document)
                        ' The table ruler has seven tab stops; the arguments after 7.5 look like
                        ' per-stop settings that pair with the positions listed before them.
                        ReportPrinter.SetRulerSevenTabStops(ruler, 7, 0.5, 2.8, 3.8, 4.8, 5.8, 6.6, 7.4, 7.5, 0, 1, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(ruler, _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 0)
                        ' The adjusted layout adds one heading column, and its last heading uses a
                        ' different closing string after the alpha text.
                        If _sections2(j).Adjustment <> CategoryModels.AdjustmentMethod.Standard Then
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(899368), 0, "", 0, "", 0, "", 0, _document)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(899391), 0, StringTable.GetString(900476), 0, StringTable.GetString(810189), 0, StringTable.GetString(796544), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(900497), 0, StringTable.GetString(817308), 0, StringTable.GetString(900518), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(900535), 0, _document)
                        Else
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(899368), 0, "", 0, "", 0, _document)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(899391), 0, "", 0, StringTable.GetString(796544), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(900497), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(898819), 0, _document)
                        End If

                        'Move the points to the first print position
                        ' (start a new line after printing required table parameter values)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                        ' A freshly printed header re-arms the section label so it appears under
                        ' the new headings.
                        RepeatedStarted = _lastSectionIndex > 0


' The title block runs for the first row of every set and for any row that just printed a header,
' because _linesOnPage is still 0 at that point.
WriteMeans:             If k = 1 Or _linesOnPage = 0 Then
                            ReportPrinter.WriteBlankLine(_document)
                            ReportPrinter.ApplyFormatting(_document, 1, 0)
                            If RepeatedStarted Then
                                ReportPrinter.WriteCells(FormatRowText(j, 0), 0, _document)
                                ReportPrinter.WriteBlankLine(_document)
                                RepeatedStarted = False
                            End If
                            If _reportKind = 427 Then
                                ' Kind 427 appends the row count to the set title and picks
                                ' between two strings depending on whether there is more than one
                                ' row.
                                ReportPrinter.WriteCells(.Title & StringTable.GetString(900542) & CStr(.RowCount) & StringTable.GetString(900551) & If(.RowCount > 1, StringTable.GetString(900574), StringTable.GetString(327220)), 0, _document)
                            Else
                                ReportPrinter.WriteCells(.Title, 0, _document)
                            End If
                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If

                        ' Incremented after the title block, so the test above sees 0 only on the
                        ' row that printed the header.
                        _linesOnPage = _linesOnPage + 1
                        'Prints the Means Values
                        _probMarker = ""

                        ' When the adjusted probability equals -1.7E+308, the marker stays empty.
                        If .Rows(k).AdjustedStats.ProbLevel <> -1.7E+308 Then
                            ' A value equal to the alpha level counts as meeting it and gets the
                            ' first marker.
                            If .Rows(k).AdjustedStats.ProbLevel <= _options.AlphaTests Then
                                _probMarker = StringTable.GetString(199614)
                            Else
                                _probMarker = StringTable.GetString(199621)
                            End If
                        End If
                        ' Index 0 is never filled. WriteCellRow receives the cell count and reads
                        ' cells from index 1.
                        ReDim _rowValues(7)
                        _rowValues(1) = .Rows(k).Stats.Label
                        _rowValues(2) = ValueFormatter.FormatValue(.Rows(k).Stats.Mean, _options.Fmt(5))
                        _rowValues(3) = ValueFormatter.FormatValue(.Rows(k).Stats.SE, _options.Fmt(11))
                        _rowValues(4) = ValueFormatter.FormatValue(.Rows(k).Stats.T, _options.Fmt(12))

                        _rowValues(5) = ValueFormatter.FormatValue(.Rows(k).Stats.ProbLevel, _options.Fmt(8))
                        ' The column count follows the first section's adjustment method, while
                        ' the headings above follow the current section's.
                        If _sections2(0).Adjustment <> CategoryModels.AdjustmentMethod.Standard Then
                            _rowValues(6) = ValueFormatter.FormatValue(.Rows(k).AdjustedStats.ProbLevel, _options.Fmt(8))
                            _rowValues(7) = _probMarker
                            ReportPrinter.WriteCellRow(7, _options.SkipChars, _rowValues, _rowCounter, _document)
                        Else
                            _rowValues(6) = _probMarker
                            ReportPrinter.WriteCellRow(6, _options.SkipChars, _rowValues, _rowCounter, _document)
                        End If


                    Next k
                End With
            Next NTimes
            'Skips a blank line between tables if repeated has different levels
            ' of stuff in it.
            If _lastSectionIndex > 0 And j < _lastSectionIndex Then ReportPrinter.WriteBlankLine(_document)
        Next j
        ' The footnote depends only on the first section's adjustment method.
        If _sections2(0).Adjustment <> CategoryModels.AdjustmentMethod.Standard Then
            ReportPrinter.WriteBlankLine(_document)
            If _reportKind = 427 Then
                ReportPrinter.WriteCells(StringTable.GetString(900579) & _sections2(0).FactorName & StringTable.GetString(557114), 0, _document)
            Else
                ' For kinds other than 427, the footnote embeds FirstMean, which is 0 unless a 428
                ' or 429 header set it.
                ReportPrinter.WriteCells(StringTable.GetString(900761) & CStr(FirstMean) & StringTable.GetString(900895) & _sections2(0).FactorName & StringTable.GetString(557114), 0, _document)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(900950), 0, _document)
        End If

        ' Mode lines and section breaks close the report after all tables and the footnote.
        WriteModeLines()
        ReportPrinter.WriteSectionBreaks(_document)


    End Sub
End Class
End Namespace
