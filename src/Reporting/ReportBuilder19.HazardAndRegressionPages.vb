' Writes two table sections into the shared _document from the _regData row array. The first has
' one row per record with formatted hazard-related values. The second has one row per distinct
' consecutive Row1 value, showing the S0, H0 and Alpha columns. Both builders exit when NrowsH0
' exceeds ReportSettings.MaxRows, loop over the rows, write title and heading rows whenever
' _linesOnPage is zero, and close with section breaks. They rely on class state set elsewhere
' (_rulers, _formatStrings, _columnGap, _analysisData) and share the _rowValues buffer.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder19

        ''' <summary>
        ''' Per-row cell buffer, rebuilt by ReDim for every row. Index 0 is never filled, so cells
        ''' start at index 1.
        ''' </summary>
        Private _rowValues As Object()

        Private Sub BuildHazardPages()
            ' No partial output is written when the row count is over the limit; the whole section
            ' is skipped.
            If _analysisData.NrowsH0 > ReportSettings.MaxRows Then Exit Sub

            'Make sure there is enough room
            ReportSettings.PageLayout.OutputWidth = 6 + _analysisData.NrowsH0
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(8, 8, _activeSections, _sections)
            _document.FirstSectionTitle = 1

            ' _rowIndex counts the output position, while _currentRow picks which record is
            ' printed at that position.
            For _rowIndex = 1 To _analysisData.NrowsH0
                If _rowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()


                ' When IncludeSurvivalCurve is 1, records print in stored order; otherwise each
                ' position is mapped through that record's .Order value.
                If _analysisData.IncludeSurvivalCurve = 1 Then
                    _currentRow = _rowIndex
                Else
                    _currentRow = _regData(_rowIndex).Order
                End If

                ' _linesOnPage is zero on the first row and after each reset below, so the title
                ' block and the three heading rows repeat at every group start.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(9)
                    ProgressReporter.DoEvents()
                    ReportPrinter.WriteTitleBlock(_document)
                    ReportPrinter.ApplyTabStops(_rulers(9), _document)
                    ' Heading rows are written between ApplyFormatting(...,1,1) and
                    ' ApplyFormatting(...,0,0), so data rows use the second setting.
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(654135), 0, _document)

                    '***** write out the title line     """
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(166081), 0, StringTable.GetString(100926), 0, StringTable.GetString(958939), 0, StringTable.GetString(802546), 0, _document)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(632602), 0, StringTable.GetString(958960), 0, StringTable.GetString(884549), 0, StringTable.GetString(912726), 0, StringTable.GetString(215447), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _analysisData.IDVariable, 0, StringTable.GetString(912726), 0, StringTable.GetString(660732), 0, StringTable.GetString(660737), 0, StringTable.GetString(958979), 0, StringTable.GetString(958992), 0, _document)

                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If


                _linesOnPage = _linesOnPage + 1

                ' ReDim clears the previous row's values before the new ones are filled in.
                ReDim _rowValues(8)
                With _regData(_currentRow)
                    _rowValues(1) = .Row

                    _rowValues(2) = ValueFormatter.FormatValue(.Time, _formatStrings(8))
                    If .Censor = 0 Then _rowValues(1) = _rowValues(1) & StringTable.GetString(433444)

                    _rowValues(3) = ValueFormatter.FormatValue(.H0, _formatStrings(7))
                    _rowValues(4) = ValueFormatter.FormatValue(.Xb, _formatStrings(7))
                    _rowValues(5) = ValueFormatter.FormatValue(.ExpXB, _formatStrings(7))
                    ' Column 6 is H0 times ExpXB, and column 7 is Exp of its negative. For
                    ' example, H0 = 0.5 and ExpXB = 2 give 1.0 and about 0.3679.
                    _hazardValue = .H0 * .ExpXB
                    _rowValues(6) = ValueFormatter.FormatValue(_hazardValue, _formatStrings(7))
                    _hazardValue = Math.Exp(-_hazardValue)
                    _rowValues(7) = ValueFormatter.FormatValue(_hazardValue, _formatStrings(7))

                    ReportPrinter.WriteRow(_rowValues(1), _columnGap, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _document)
                End With

                'Are we at the end of a group
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _analysisData.NrowsH0 Then
                    _linesOnPage = 0
                End If

            Next _rowIndex

            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

        Private Sub BuildRegressionPages()
            Dim PF As FENBEFEN.PanelFrm

            If _analysisData.NrowsH0 > ReportSettings.MaxRows Then Exit Sub

            'Make sure there is enough room
            ReportPrinter.AddSectionEntry(14, 14, _activeSections, _sections)
            ReportSettings.PageLayout.OutputWidth = _baseOffset + 9
            _linesOnPage = 0
            ' Starting at 0 means the first record is skipped only if its Row1 is 0.
            _exposureCount = 0
            _document.FirstSectionTitle = 1

            For _currentRow = 1 To _analysisData.NrowsH0
                If _currentRow Mod 50 = 0 Then ProgressReporter.DoEvents()

                ' Cells 2 to 5 are filled only when their source value is non-negative, so this
                ' ReDim leaves negative values as empty cells instead of stale ones.
                ReDim _rowValues(5)
                With _regData(_currentRow)
                    ' A record prints only when its Row1 differs from the last printed Row1 and
                    ' its DT is positive. A run of consecutive records with the same Row1
                    ' therefore prints once, but the same Row1 can print again after a different
                    ' one.
                    If _exposureCount <> .Row1 And .DT > 0 Then
                        If _linesOnPage = 0 Then
                            _document.TitleRuler = _rulers(6)
                            ReportPrinter.WriteTitleBlock(_document)
                            ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                            ' Each heading block also appends its section title text to the notes
                            ' panel, so a multi-group section adds that text once per group.
                            PF = _notesPanel
                            NoteWriter.AppendText(PF.RichTextBox_Notes, StringTable.GetString(867555))
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(867555), 0, _document) 'Title
                            ReportPrinter.WriteBlankLine(_document)
                            ' Column headings use ruler 15, while the title block uses rulers 6
                            ' and 1.
                            ReportPrinter.ApplyTabStops(_rulers(15), _document)
                            ' An extra heading row is added above the others only when NF is 1.
                            If _analysisData.NF = 1 Then
                                ReportPrinter.ApplyFormatting(_document, 1, 0)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(959005), 0, StringTable.GetString(959005), 0, "", 0, StringTable.GetString(959005), 0, _document)
                                ReportPrinter.ApplyFormatting(_document, 1, 1)
                            End If

                            ReportPrinter.WriteRow("", 0, StringTable.GetString(632602), 0, StringTable.GetString(632602), 0, "", 0, StringTable.GetString(632602), 0, _document)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(802546), 0, "", 0, StringTable.GetString(912726), 0, _document)

                            ReportPrinter.WriteRow(StringTable.GetString(423290), 0, StringTable.GetString(215447), 0, StringTable.GetString(912726), 0, StringTable.GetString(576102), 0, StringTable.GetString(942393), 0, _document)
                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If


                        _linesOnPage = _linesOnPage + 1

                        _rowValues(1) = ValueFormatter.FormatValue(.Time, _formatStrings(8))
                        If .S0 >= 0 Then _rowValues(2) = ValueFormatter.FormatValue(.S0, _formatStrings(5))
                        If .H0 >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(.H0, _formatStrings(5))
                        If .Alpha >= 0 Then
                            _rowValues(4) = ValueFormatter.FormatValue(.Alpha, _formatStrings(5))
                            ' Column 5 is the complement of Alpha; for example, Alpha 0.25 gives
                            ' 0.75.
                            _rowValues(5) = ValueFormatter.FormatValue(1 - .Alpha, _formatStrings(5))
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), _columnGap, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _document)

                        'Are we at the end of a group
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Or _currentRow = _analysisData.NrowsH0 Then
                            _linesOnPage = 0
                        End If

                        ' Updated only for printed records, so skipped records never change the
                        ' comparison value.
                        _exposureCount = .Row1
                    End If

                End With
            Next _currentRow

            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

    End Class
End Namespace
