' Builds a paged text table of group means, standard errors and confidence limits, with one row
' per entry of each MultX group in every section of _sections2. WriteGroupMeansTable first
' estimates a row count and stores an output width derived from it, adds a note to the notes box,
' and then walks sections, groups and rows. A fresh title block and column headings are written
' whenever _linesOnPage is zero, and WriteGroupHeader adds one header line to each heading. The
' _reportKind value selects header strings and extra lines, and the _document passed to every
' ReportPrinter call carries all formatting state.
Namespace Reporting

    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Writes nothing, not even the note, when the first section has no base X entries or a
        ''' zero RegioMult.
        ''' </summary>
        Private Sub WriteGroupMeansTable()

            If _sections2(0).NumBaseX = 0 Then Exit Sub
            If _sections2(0).RegioMult = 0 Then Exit Sub

            Dim NumRows As Integer
            Dim NumComparisons As Integer
            Dim NB As String
            Dim UseNB As Boolean
            Dim ValueRuler As ReportTypes.RulerType

            ' Determine how many rows are needed in the table.
            For K = 0 To _lastSectionIndex

                ' Each group adds 2 plus 1.5 per entry, rounded by CInt to the nearest even on a
                ' tie: from zero, MultN = 3 gives 6.5, which becomes 6, and MultN = 1 gives 3.5,
                ' which becomes 4.
                For I = 1 To _sections2(K).NumBaseX

                    NumRows = CInt(NumRows + (2 + _sections2(K).MultX(I).MultN * 1.5))

                Next I

            Next K

            ' Determine the space for the statistics table.
            If _lastSectionIndex > 0 Then
                ' With several sections, each section adds 3 and one is taken away. For example,
                ' _lastSectionIndex = 2 adds 3 * 3 - 1 = 8.
                NumRows = NumRows + 3 * (_lastSectionIndex + 1) - 1
            End If

            ' The stored output width grows with the row estimate, so more groups and entries give
            ' a larger value.
            ReportSettings.PageLayout.OutputWidth = 9 + NumRows

            NB = ""

            ' NB stays empty unless the first section's Kind is not None, and only then is it
            ' appended to the last heading cells.
            If _sections2(0).Kind <> CategoryModels.BlockKind.None Then
                NB = StringTable.GetString(193246)
                ReportSettings.PageLayout.OutputWidth += 2
            End If

            If _options.NumNXVars > 0 Then ReportSettings.PageLayout.OutputWidth += 1
            If _sections2(0).NoIntcpt Then ReportSettings.PageLayout.OutputWidth += 5

            ' A zero count forces the heading block to be written before the first row.
            _linesOnPage = 0

            _document.FirstSectionTitle = 1

            If _reportKind = 430 Then
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(902215))
            Else
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(902353) & OutputFileName & StringTable.GetString(901867))
            End If

            For K = 0 To _lastSectionIndex

                ' UseNB is true only when there are several sections, so the section label line is
                ' printed once per section.
                UseNB = (_lastSectionIndex > 0)

                For I = 1 To _sections2(K).NumBaseX

                    With _sections2(K).MultX(I)

                        For J = 1 To .MultN

                            ' Near the page limit the counter is reset, so the headings are
                            ' repeated for the next row.
                            If ReportSettings.PageLayout.CurrentPage + 3 >= ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0

                            If _linesOnPage = 0 Then

                                _document.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_document)

                                ReportPrinter.ApplyTabStops(_rulers(1), _document)

                                ReportPrinter.ApplyFormatting(_document, 1, 1)

                                If _reportKind = 430 Then
                                    ReportPrinter.WriteSectionHeader(StringTable.GetString(902468), "", 0, _document)
                                Else
                                    ReportPrinter.WriteSectionHeader(StringTable.GetString(902353) & OutputFileName & StringTable.GetString(902144), "", 0, _document)
                                End If

                                ReportPrinter.ApplyFormatting(_document, 0, 0)

                                ' The DenDF printed in the heading is taken from the row that
                                ' opens the page, not from a section-wide value.
                                ReportPrinter.WriteCells(StringTable.GetString(899843), 0, .Rows(J).Stats.DenDF, 0, _document)

                                WriteGroupHeader()

                                If _reportKind <> 430 Then
                                    ReportPrinter.WriteCells(StringTable.GetString(900294), 0, _sections2(K).BaseX, 0, _document)
                                End If

                                ' NumComparisons is assigned only for kinds 428 and 429. The
                                ' footnote after the loop reads this value.
                                If _reportKind = 428 Or _reportKind = 429 Then
                                    NumComparisons = .MultN
                                    ReportPrinter.WriteCells(StringTable.GetString(900404), 0, NumComparisons, 0, _document)
                                End If

                                ReportPrinter.WriteBlankLine(_document)

                                ' The ruler gets seven tab stops that line up the five value
                                ' columns written by WriteCellRow below.
                                ReportPrinter.SetRulerSevenTabStops(ValueRuler, 7, 0.5, 2.8, 3.8, 5, 6.2, 6.6, 7.3, 7.5, 0, 1, 1, 1, 1, 1, 1, 0)
                                ReportPrinter.ApplyTabStops(ValueRuler, _document)

                                ReportPrinter.ApplyFormatting(_document, 1, 0)

                                ' Both branches write three heading rows over the same five
                                ' columns, and they differ only in the texts of the two limit
                                ' columns.
                                If _reportKind = 430 Then
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(416322) & _options.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _options.ConfLevelStr & StringTable.GetString(29085), 0, _document)
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _document)
                                    ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(902591), 0, StringTable.GetString(902591), 0, _document)
                                Else
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(416322) & _options.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _options.ConfLevelStr & StringTable.GetString(29085), 0, _document)
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(901403), 0, StringTable.GetString(901403), 0, _document)
                                    ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078) & NB, 0, StringTable.GetString(847078) & NB, 0, _document)
                                End If

                                ReportPrinter.ApplyFormatting(_document, 0, 0)

                                UseNB = (_lastSectionIndex > 0)

                            End If

                            ' The group title appears above the group's first entry and again when
                            ' a new page's headings were just written, so a continued group stays
                            ' labelled.
                            If J = 1 Or _linesOnPage = 0 Then

                                ReportPrinter.WriteBlankLine(_document)

                                ReportPrinter.ApplyFormatting(_document, 1, 0)

                                ' Once the section label is written, UseNB is cleared so later
                                ' groups in the same section skip it.
                                If UseNB Then
                                    ReportPrinter.WriteCells(FormatRowText(K, 0), 0, _document)
                                    ReportPrinter.WriteBlankLine(_document)
                                    UseNB = False
                                End If

                                If _reportKind = 427 Then
                                    ' For kind 427 the title line also shows the entry count, and
                                    ' the wording changes between one entry and more than one.
                                    ReportPrinter.WriteCells(.Title & StringTable.GetString(900542) & .MultN & StringTable.GetString(900551) & If(.MultN > 1, StringTable.GetString(900574), StringTable.GetString(327220)), 0, _document)
                                Else
                                    ReportPrinter.WriteCells(.Title, 0, _document)
                                End If

                                ReportPrinter.ApplyFormatting(_document, 0, 0)

                            End If

                            _linesOnPage += 1

                            ' A new six-slot array is made for every row, and slot 0 stays empty.
                            ' The first argument of WriteCellRow, 5, matches the filled slots 1 to
                            ' 5.
                            _rowValues = New Object(5) {}
                            _rowValues(1) = .Rows(J).Stats.Label
                            _rowValues(2) = ValueFormatter.FormatValue(.Rows(J).Stats.Mean, _options.Fmt(5))
                            _rowValues(3) = ValueFormatter.FormatValue(.Rows(J).Stats.SE, _options.Fmt(11))
                            ' A limit equal to -1.7E+308 prints a fixed string in place of a
                            ' formatted number. The lower and upper limits use different strings.
                            _rowValues(4) = If(.Rows(J).CI.LCL = -1.7E+308, StringTable.GetString(562312), ValueFormatter.FormatValue(.Rows(J).CI.LCL, _options.Fmt(5)))
                            _rowValues(5) = If(.Rows(J).CI.UCL = -1.7E+308, StringTable.GetString(902620), ValueFormatter.FormatValue(.Rows(J).CI.UCL, _options.Fmt(5)))

                            ReportPrinter.WriteCellRow(5, _options.SkipChars, _rowValues, _rowCounter, _document)

                        Next   'J

                    End With

                Next   'I

                ' Print CR at end of section
                If _lastSectionIndex > 0 And K < _lastSectionIndex Then
                    ReportPrinter.WriteBlankLine(_document)
                End If

            Next   'K

            ' The footnote is written only when the first section's Kind is not None, which
            ' matches the NB suffix in the headings. For kinds other than 427 it includes
            ' NumComparisons.
            If _sections2(0).Kind <> CategoryModels.BlockKind.None Then
                ReportPrinter.WriteBlankLine(_document)
                If _reportKind = 427 Then
                    ReportPrinter.WriteCells(StringTable.GetString(901428) & _sections2(0).BaseX & StringTable.GetString(557114), 0, _document)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(901616) & NumComparisons & StringTable.GetString(900895) & _sections2(0).BaseX & StringTable.GetString(557114), 0, _document)
                End If
            End If

            ' Mode lines and section breaks always close the table, after every section has been
            ' written.
            WriteModeLines()

            ReportPrinter.WriteSectionBreaks(_document)

        End Sub

        ''' <summary>
        ''' Writes one line above the column headings, and only when the first section has NXCount
        ''' above zero. Its second cell is chosen by _lastSectionIndex: with a single section it
        ''' shows that section's row text, and with more it shows the section count,
        ''' _lastSectionIndex + 1, inside one of two wordings, one for exactly two sections and one
        ''' for three or more.
        ''' </summary>
        Private Sub WriteGroupHeader()

            Dim RowText As String

            ReportPrinter.ApplyFormatting(_document, 0, 0)

            With _sections2(0)

                If .NXCount > 0 Then

                    RowText = FormatRowText(0, -1)

                    Select Case _lastSectionIndex
                        Case 0
                            ReportPrinter.WriteCells(StringTable.GetString(902637), 0, RowText, 0, _document)
                        Case 1
                            ReportPrinter.WriteCells(StringTable.GetString(902637), 0, StringTable.GetString(902678) & CStr(_lastSectionIndex + 1) & StringTable.GetString(902725), 0, _document)
                        Case Is >= 2
                            ReportPrinter.WriteCells(StringTable.GetString(902637), 0, StringTable.GetString(902750) & CStr(_lastSectionIndex + 1) & StringTable.GetString(902725), 0, _document)
                    End Select

                End If

            End With

        End Sub

    End Class

End Namespace
