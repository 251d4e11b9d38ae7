' Writes a covariate table to the report. Rows from _sectionRows are grouped by section, and each
' row prints its sequence, four counts, two formatted proportions and three formatted limits. A
' closing row then repeats the limits of the last row. A title block with two heading rows is
' written before the first data row, and again after any row that leaves the page at its page
' limit. State is shared through class fields: the loop indices, the title and header flags, and
' _outputFields, which the closing row reuses from the last loop pass.
Namespace Reporting

    Partial Friend NotInheritable Class PlotReportBuilder

        ''' <summary>
        ''' Cells of one table row, indexed 1 to 7; index 0 is never filled.
        ''' </summary>
        Private _outputFields As Object()

        Private Sub WriteCovariateRows()
            ' The width follows _dataSet.Start, so a Start of 3 gives 15.
            ReportSettings.PageLayout.OutputWidth = 12 + _dataSet.Start
            ' Cleared so that the first row pass writes the title block.
            _titleWritten = 0
            _pageHeader.FirstSectionTitle = 1
            ' Each section is a full pass over all rows, and a row prints only in the pass whose
            ' index equals its Code. Rows whose Code lies outside 1 to Channels therefore never
            ' print.
            For _sectionIndex = 1 To _dataSet.Channels
                ' This per-section flag keeps the section heading to at most one, written only
                ' when the section has a matching row.
                _headerWritten = 0
                For _groupRow = 1 To _dataSet.Order
                    ' The flag is cleared again after a page reaches its limit, so the title and
                    ' column headings are repeated on the next row pass.
                    If _titleWritten = 0 Then
                        _titleWritten = 1
                        _pageHeader.TitleRuler = _rulers(1)
                        ReportPrinter.WriteTitleBlock(_pageHeader)
                        ReportPrinter.ApplyTabStops(_rulers(1), _pageHeader)
                        ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(873092) & _dataSet.Note, 0, _pageHeader)
                        ReportPrinter.AddSectionEntry(32, 32, _rulerIndex, _sectionLists)
                        ReportPrinter.WriteBlankLine(_pageHeader)
                        ' Sets seven tab stops, one for each of the seven row cells, at the listed
                        ' positions.
                        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7L, 0.5, 1.4, 3.5, 4.3, 5.1, 5.9, 6.8, 0, 0, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(_rulers(2), _pageHeader)
                        ' The variable caption comes from the factor selected by Precision; a
                        ' Precision of zero or less uses a fixed string instead.
                        If _dataSet.Precision > 0 Then
                            _varCaption = _dataSet.Factors(_dataSet.Precision).VarName
                        Else
                            _varCaption = StringTable.GetString(553675)
                        End If
                        ' With a single section no group caption is printed, just as the
                        ' per-section headings are skipped in that case.
                        If _dataSet.Channels <= 1 Then
                            _groupCaption = ""
                        Else
                            _groupCaption = StringTable.GetString(464630) & _dataSet.Factors(_dataSet.Retries).VarName & StringTable.GetString(327220)
                        End If
                        ReportPrinter.WriteRow(_groupCaption, 0, "", 0, "", 0, "", 0, StringTable.GetString(1113344), 0, StringTable.GetString(884549), 0, StringTable.GetString(884549), 0, _pageHeader)
                        ReportPrinter.WriteRow(_varCaption, 0, StringTable.GetString(199037), 0, StringTable.GetString(682307), 0, StringTable.GetString(682312), 0, StringTable.GetString(824648), 0, StringTable.GetString(824648), 0, StringTable.GetString(808044), 0, _pageHeader)
                        ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                    End If
                    ' A fresh array is made on each pass, so no cell carries over from one row to
                    ' the next.
                    _outputFields = New Object(7) {}
                    With _sectionRows(_groupRow)
                        If _sectionIndex = .Code Then
                            If _headerWritten = 0 And _dataSet.Channels > 1 Then
                                _headerWritten = 1
                                ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
                                ReportPrinter.WriteCells(StringTable.GetString(464630) & _dataSet.Names(_sectionIndex) & StringTable.GetString(327220), 0, _pageHeader)
                                ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                            End If
                            _outputFields(1) = .Sequence
                            ' The four counts are joined as two pairs, with one separator inside
                            ' each pair and a different one between the pairs.
                            _outputFields(2) = .Calibration.Count1 & StringTable.GetString(233980) & .Calibration.Count2 & StringTable.GetString(119935) & .Calibration.Count3 & StringTable.GetString(233980) & .Calibration.Count4
                            _outputFields(3) = ValueFormatter.FormatValue(.Calibration.Proportion1, _dataSet.Format)
                            _outputFields(4) = ValueFormatter.FormatValue(.Calibration.Proportion2, _dataSet.Format)
                            _outputFields(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, _dataSet.Labels(1))
                            _outputFields(6) = ValueFormatter.FormatValue(.UpperLimits(2).Value, _dataSet.Labels(2))
                            _outputFields(7) = ValueFormatter.FormatValue(.UpperLimits(3).Value, _dataSet.Labels(3))
                            ' A Quality of 1 blanks the counts and both proportions and relabels the
                            ' sequence cell. The three limits are still printed.
                            If .Quality = 1 Then
                                _outputFields(2) = ""
                                _outputFields(3) = ""
                                _outputFields(4) = ""
                                _outputFields(1) = StringTable.GetString(180489)
                            End If
                            ' The sequence cell passes 0 as its second argument, while every other
                            ' cell passes _dataSet.Rows.
                            ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _outputFields(6), _dataSet.Rows, _outputFields(7), _dataSet.Rows, _pageHeader)
                            ' Reaching the page limit clears the title flag, so the headings are
                            ' rewritten before the next row.
                            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                                _titleWritten = 0
                            End If
                        End If
                    End With
                Next
                ' A blank line follows every section, including one with no matching rows.
                ReportPrinter.WriteBlankLine(_pageHeader)
            Next
            ' The closing row takes its limits from the row at index Order, whatever its section
            ' or Quality.
            With _sectionRows(_dataSet.Order)
                ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _pageHeader)
                ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                _outputFields(5) = ValueFormatter.FormatValue(.UpperLimits(1).Value, _dataSet.Labels(1))
                _outputFields(6) = ValueFormatter.FormatValue(.UpperLimits(2).Value, _dataSet.Labels(2))
                _outputFields(7) = ValueFormatter.FormatValue(.UpperLimits(3).Value, _dataSet.Labels(3))
            End With
            ' Fields 2 to 4 keep what the final inner pass left. They hold that row's counts and
            ' proportions only if its Code equals Channels and its Quality is not 1; otherwise
            ' they are empty or Nothing.
            _outputFields(1) = StringTable.GetString(180489)
            ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _outputFields(6), _dataSet.Rows, _outputFields(7), _dataSet.Rows, _pageHeader)
            ReportPrinter.WriteBlankLine(_pageHeader)
            ' The two extra text lines and their blank line appear only when Width is nonzero.
            If _dataSet.Width <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1125120), 0, _pageHeader)
                ReportPrinter.WriteCells(StringTable.GetString(1125338), 0, _pageHeader)
                ReportPrinter.WriteBlankLine(_pageHeader)
            End If
            ReportPrinter.WriteBlankLine(_pageHeader)
        End Sub

    End Class

End Namespace
