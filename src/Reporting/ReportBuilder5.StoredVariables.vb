' Writes a report section listing each entry of _model.S.SV whose Active flag is 1, one row per
' entry with its name, its first column label and, when different, its last column label. Before
' any rows, it appends a notes line, sets the output width and adds a section entry. The shared
' counters _linesOnPage and _markerSize decide when the title block and the two heading rows are
' printed again.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder5

        Private Sub WriteSectionNotes()

            Dim PR As ReportTypes.RulerType

            ' When NumSVC is zero, nothing is produced, not even the notes text or the section
            ' entry.
            If _model.S.NumSVC = 0 Then Return

            With _panelForm

                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(806412))
                ReportSettings.PageLayout.OutputWidth = 5 + _model.S.NumSVC

                ReportPrinter.AddSectionEntry(171, 171, _sectionCount, _sectionLists)

                ' Starting _linesOnPage at zero makes the first active row print the headings, and
                ' _markerSize counts the rows written in this section.
                _linesOnPage = 0 : _markerSize = 0

                _header.FirstSectionTitle = 1

                ReportPrinter.SetRulerSixTabStops(PR, 4, 0.5R, 2.25R, 3.5R, 4.0R, 0.0R, 0.0R, 0.0R, 0, 0, 0, 0, 0, 0, 0)

                For _rowIndex = 1 To _model.S.NumSV

                    With _model.S.SV(_rowIndex)

                        If .Active = 1 Then

                            If _linesOnPage = 0 Then

                                _header.TitleRuler = _rulers(1)

                                ReportPrinter.WriteTitleBlock(_header)

                                ReportPrinter.ApplyTabStops(_rulers(1), _header)

                                ReportPrinter.ApplyFormatting(_header, 1, 1)

                                ReportPrinter.WriteSectionTitle(StringTable.GetString(582578), 0, _header)
                                ReportPrinter.ApplyTabStops(PR, _header)

                                ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _header)
                                ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _header)

                                ReportPrinter.ApplyFormatting(_header, 0, 0)

                            End If

                            ' ReDim without Preserve clears every cell, so when LCol is not
                            ' greater than FCol the third cell stays empty instead of repeating
                            ' the previous row's label.
                            ReDim _rowValues(3)

                            _rowValues(1) = .Name
                            _rowValues(2) = ReportSettings.Columns(.FCol)
                            If .LCol > .FCol Then _rowValues(3) = ReportSettings.Columns(.LCol)

                            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _header)

                            _linesOnPage = _linesOnPage + 1
                            _markerSize = _markerSize + 1

                            ' Once the page limit is reached, this resets _linesOnPage so the
                            ' headings repeat, but only while fewer than NumSVC rows have been
                            ' written.
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _markerSize < _model.S.NumSVC Then _linesOnPage = 0

                        End If

                    End With

                Next _rowIndex

                ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _header)

                ReportPrinter.WriteBlankLine(_header)

            End With

        End Sub

    End Class
End Namespace
