' Writes the term-set test table of the box-plot report. It first sizes the page output width from
' the set and cell counts, then walks each section, set and cell in order, writing one formatted
' row per cell with its label, level, mean, standard error, t value, probability and significance
' marker. The shared counter _linesOnPage decides when the title block and column headings are
' written again. The per-row fields _rowValues and _probMarker are rebuilt for every cell. Mode
' lines and section breaks follow the last row.
Namespace Reporting

    Partial Friend NotInheritable Class BoxPlotDataBuilder

        Private Sub WriteTermSetTests()
            Dim ResponseIndex As Integer
            Dim EffectIndex As Integer
            Dim TermNumber As Integer
            Dim PartialDF As Boolean
            Dim TotalWidth As Integer
            Dim SectionIndex As Integer
            Dim SetIndex As Integer
            Dim Ruler As ReportTypes.RulerType

            ' Nothing is written when the first section has no sets, and the width sum below reads
            ' only that section's sets.
            If _sections2(0).SetCount = 0 Then Exit Sub

            ' For every section pass, the width adds 2 plus the cell count of each set in section
            ' 0. With two sections whose sets hold 3 and 4 cells, each pass adds (2+3)+(2+4)=11,
            ' giving 22 in total.
            For SectionIndex = 0 To _lastSectionIndex
                For SetIndex = 1 To _sections2(0).SetCount
                    TotalWidth = TotalWidth + (2 + _sections2(0).Sets(SetIndex).CellCount)
                Next SetIndex
            Next SectionIndex
            If _lastSectionIndex > 0 Then
                TotalWidth = TotalWidth + (3 * (_lastSectionIndex + 1) - 1)
            End If
            ReportSettings.PageLayout.OutputWidth = 7 + TotalWidth
            If _options.NumNXVars > 0 Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
            End If
            If _sections2(0).HasExtraColumns Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 5
            End If

            _linesOnPage = 0
            _document.FirstSectionTitle = 1
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(899760))

            For ResponseIndex = 0 To _lastSectionIndex
                PartialDF = _lastSectionIndex > 0
                For EffectIndex = 1 To _sections2(ResponseIndex).SetCount
                    With _sections2(ResponseIndex).Sets(EffectIndex)
                        For TermNumber = 1 To .CellCount
                            ' Near the page limit the counter is reset, which makes the block
                            ' below write the title and headings again before this row.
                            If ReportSettings.PageLayout.CurrentPage + 3 >= ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
                            ' The counter starts at 0, so the first row always gets the title
                            ' block, the denominator DF taken from the current cell, the group
                            ' header and the column headings.
                            If _linesOnPage = 0 Then
                                _document.TitleRuler = _rulers(2)
                                ReportPrinter.WriteTitleBlock(_document)
                                ReportPrinter.ApplyTabStops(_rulers(1), _document)

                                ReportPrinter.ApplyFormatting(_document, 1, 1)
                                ReportPrinter.WriteSectionHeader(StringTable.GetString(655726), "", 0, _document)
                                ReportPrinter.ApplyFormatting(_document, 0, 0)
                                ReportPrinter.WriteCells(StringTable.GetString(899843), 0, .Cells(TermNumber).Result.DenDF, 0, _document)
                                WriteGroupHeader()

                                ReportPrinter.WriteCells(StringTable.GetString(899904), 0, StringTable.GetString(899941), 0, _document)

                                ReportPrinter.WriteBlankLine(_document)

                                ' The ruler gives the positions of the seven data columns used by
                                ' the heading rows and the cell rows.
                                ReportPrinter.SetRulerSevenTabStops(Ruler, 8, 0.5, 2.2, 3.3, 4.4, 5.5, 6.3, 7.1, 7.4, 0, 1, 1, 1, 1, 1, 1, 1)
                                ReportPrinter.ApplyTabStops(Ruler, _document)
                                ReportPrinter.ApplyFormatting(_document, 1, 0)

                                ' Next, we insert a row with heading names
                                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(900000), 0, "", 0, StringTable.GetString(899368), 0, "", 0, "", 0, _document)
                                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(799939), 0, StringTable.GetString(128886), 0, StringTable.GetString(899391), 0, "", 0, StringTable.GetString(796544), 0, _document)
                                ' The last heading row places the alpha level text from the
                                ' options inside the significance column's caption.
                                ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(340974), 0, StringTable.GetString(900011), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(898819), 0, _document)
                                ReportPrinter.ApplyFormatting(_document, 0, 0)
                                ' Restoring the flag after new headings makes the section label
                                ' print again on the new page when there are several sections.
                                PartialDF = _lastSectionIndex > 0
                            End If

                            ' The set name appears before a set's first cell and after each
                            ' heading block. It is skipped only when the report kind is 428 and
                            ' the set is Blank.
                            If (TermNumber = 1 Or _linesOnPage = 0) AndAlso (Not (_reportKind = 428) Or Not (.Kind = CategoryModels.CellKind.Blank)) Then
                                ReportPrinter.WriteBlankLine(_document)
                                ReportPrinter.ApplyFormatting(_document, 1, 0)
                                ' The section label is printed only when there is more than one
                                ' section, and at most once until headings are rewritten.
                                If PartialDF Then
                                    ReportPrinter.WriteCells(FormatRowText(ResponseIndex, 0), 0, _document)
                                    ReportPrinter.WriteBlankLine(_document)
                                    PartialDF = False
                                End If
                                ReportPrinter.WriteCells(.Name, 0, _document)
                                ReportPrinter.ApplyFormatting(_document, 0, 0)
                            End If

                            _linesOnPage = _linesOnPage + 1
                            _probMarker = ""
                            ' A probability of -1.7E+308 leaves the marker empty. Otherwise, a
                            ' probability at or below the alpha threshold gets one marker string
                            ' and a larger one gets the other.
                            If .Cells(TermNumber).Result.ProbLevel <> -1.7E+308 Then
                                If .Cells(TermNumber).Result.ProbLevel <= _options.AlphaTests Then
                                    _probMarker = StringTable.GetString(199614)
                                Else
                                    _probMarker = StringTable.GetString(199621)
                                End If
                            End If

                            ' Redimensioning clears the previous row each time. Slot 0 is unused,
                            ' and slots 1 to 7 map to the seven columns written below.
                            ReDim _rowValues(7)
                            _rowValues(1) = .Cells(TermNumber).Result.Label
                            _rowValues(2) = .Cells(TermNumber).Level
                            _rowValues(3) = ValueFormatter.FormatValue(.Cells(TermNumber).Result.Mean, _options.Fmt(5))
                            _rowValues(4) = ValueFormatter.FormatValue(.Cells(TermNumber).Result.SE, _options.Fmt(11))
                            _rowValues(5) = ValueFormatter.FormatValue(.Cells(TermNumber).Result.T, _options.Fmt(12))
                            _rowValues(6) = ValueFormatter.FormatValue(.Cells(TermNumber).Result.ProbLevel, _options.Fmt(8))
                            _rowValues(7) = _probMarker
                            ReportPrinter.WriteCellRow(7, _options.SkipChars, _rowValues, _rowCounter, _document)
                        Next TermNumber
                    End With
                Next EffectIndex
                ' A blank line separates consecutive sections but is not written after the last
                ' one.
                If _lastSectionIndex > 0 And ResponseIndex < _lastSectionIndex Then
                    ReportPrinter.WriteBlankLine(_document)
                End If
            Next ResponseIndex

            ' Mode lines come after every section has been written and before the section breaks
            ' close the output.
            WriteModeLines()
            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

    End Class

End Namespace
