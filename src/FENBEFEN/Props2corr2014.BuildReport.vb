' Writes one statistics table into the shared report document and picks one of three layouts from
' _cellRow.Mode: 0, 1, or any other value. In each layout, the title block, column setup, section
' title and three header rows are written only when at least one of that layout's own pair flags
' is nonzero. After that comes one data row per nonzero flag, an optional closing note and two
' blank lines. Every row repeats the first, second and third stat values and then adds a test
' statistic, a probability and a decision text, each drawn from a different source per flag. The
' fields _rowValues, _ratio and _title serve as scratch for every row, so after the call they hold
' whatever the last row written put there.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Reads only instance state (_cellRow, _rulers, _titleCode, _document) and writes through
    ''' ReportPrinter call by call, so statement order is output order. In each branch the header
    ''' writes come before the data rows, and moving them would place header text after the data.
    ''' </summary>
    Private Sub BuildReport()
        ' Mode 0 handles pairs one to four, Mode 1 handles pairs five and six, and any other mode
        ' handles pairs seven and eight; a branch ignores the flags of the other groups.
        Select Case _cellRow.Mode
            Case 0
                ' The flags are combined with Or and compared with zero, so one nonzero flag is
                ' enough, because an Or of integers keeps every set bit (0 Or 0 Or 1 Or 0 gives
                ' 1). When all four are zero, this branch writes nothing at all, not even its
                ' closing blank lines.
                If (_cellRow.HasPairOne Or _cellRow.HasPairTwo Or _cellRow.HasPairThree Or _cellRow.HasPairFour) <> 0 Then

                    ' The width is set on the shared ReportSettings before the title block is
                    ' written, and this method does not restore it; Mode 0 uses 11, the other two
                    ' modes use 9.
                    ReportSettings.PageLayout.OutputWidth = 11

                    ' The title block is laid out with ruler 2, while the table below uses ruler
                    ' 6, so the title and the table each get their own ruler.
                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)

                    Dim BoxHist() As Double =
                    {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}
                    ' Ruler 6 is configured from preset 3 and the numeric array before it is
                    ' passed to ApplyTabStops, so the rows below are written with that ruler's
                    ' stops in the document.
                    ReportPrinter.ApplyRulerPreset(3, BoxHist, _rulers(6))
                    ReportPrinter.ApplyTabStops(_rulers(6), _document)
                    ' Formatting switches to (1, 1) for the section title and back to (0, 0) for
                    ' the note line under it; the same pair of calls brackets the three header
                    ' rows below.
                    ReportPrinter.ApplyFormatting(_document, 1, 1)

                    ' FirstSectionTitle is set to 1 just before the section title is written.
                    _document.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1194416), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ' The note line places the SixthStat label twice among three table strings,
                    ' whereas the other two modes use the SeventhStat label here.
                    ReportPrinter.WriteCells(StringTable.GetString(1194525) & _cellRow.SixthStat.Label & StringTable.GetString(1194554) & _cellRow.SixthStat.Label, 0, _document)

                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ' Three header rows of seven cells, each cell followed by a 0 argument as in
                    ' every WriteRow call here; the last cell of the third row puts
                    ' ProbLabelPrefix in front of a table string, so that column heading carries
                    ' the row's own prefix.
                    ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(808044), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1194660), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)

                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                ' Pair one takes all three result cells directly from FourthStat, including its
                ' ready-made Decision text, so no threshold test is made here, unlike pairs two to
                ' four.
                If _cellRow.HasPairOne <> 0 Then
                    ' ReDim without Preserve creates a fresh array with indices 0 to 7 for each
                    ' row, so no cell from an earlier row carries into this one; index 0 is never
                    ' filled or written.
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1194675)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.FourthStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.FourthStat.ProbLevel, _cellRow.ProbFormat)
                    _rowValues(7) = _cellRow.FourthStat.Decision
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' Pair two derives its decision from FirstSeries.Prob against ProbThreshold. A
                ' value below the threshold picks string 199614 and any other value picks 199621.
                ' With a threshold of 0.05, 0.01 gives 199614, and 0.05 itself gives 199621
                ' because the test is strict.
                If _cellRow.HasPairTwo <> 0 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1194696)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.FirstSeries.Ts, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.FirstSeries.Prob, _cellRow.ProbFormat)
                    ' When Prob equals exactly -1.7E+308, no decision is assigned, so cell 7 keeps
                    ' the default the ReDim above gave it, while cell 6 still shows that value
                    ' through FormatValue.
                    If _cellRow.FirstSeries.Prob <> -1.7E+308 Then
                        If _cellRow.FirstSeries.Prob < _cellRow.ProbThreshold Then
                            _rowValues(7) = StringTable.GetString(199614)
                        Else
                            _rowValues(7) = StringTable.GetString(199621)
                        End If
                    End If
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' Pair three repeats pair two's logic with SecondSeries in place of FirstSeries
                ' and has its own row label.
                If _cellRow.HasPairThree <> 0 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1194711)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.SecondSeries.Ts, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.SecondSeries.Prob, _cellRow.ProbFormat)
                    If _cellRow.SecondSeries.Prob <> -1.7E+308 Then
                        If _cellRow.SecondSeries.Prob < _cellRow.ProbThreshold Then
                            _rowValues(7) = StringTable.GetString(199614)
                        Else
                            _rowValues(7) = StringTable.GetString(199621)
                        End If
                    End If
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' Pair four uses FifthStat.Statistic and FifthStat.ProbLevel and derives the
                ' decision with the same strict threshold test instead of reading
                ' FifthStat.Decision.
                If _cellRow.HasPairFour <> 0 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(730975)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.FifthStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.FifthStat.ProbLevel, _cellRow.ProbFormat)
                    If _cellRow.FifthStat.ProbLevel <> -1.7E+308 Then
                        If _cellRow.FifthStat.ProbLevel < _cellRow.ProbThreshold Then
                            _rowValues(7) = StringTable.GetString(199614)
                        Else
                            _rowValues(7) = StringTable.GetString(199621)
                        End If
                    End If
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' The closing note is written, after one blank line, only when pair one was
                ' written, whatever pairs two to four did.
                If _cellRow.HasPairOne <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
                End If

                ' Two blank lines end the table, using the same any-flag test as the header, so
                ' every table written with a header also gets them.
                If (_cellRow.HasPairOne Or _cellRow.HasPairTwo Or _cellRow.HasPairThree Or _cellRow.HasPairFour) <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteBlankLine(_document)
                End If

            ' Mode 1 follows the same layout with pairs five and six, but here the section title
            ' text depends on _titleCode.
            Case 1
                If (_cellRow.HasPairFive Or _cellRow.HasPairSix) <> 0 Then

                    ' Width 9 here, against 11 in Mode 0.
                    ReportSettings.PageLayout.OutputWidth = 9

                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)

                    Dim BoxHist() As Double =
                    {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}
                    ReportPrinter.ApplyRulerPreset(3, BoxHist, _rulers(6))
                    ReportPrinter.ApplyTabStops(_rulers(6), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)

                    _document.FirstSectionTitle = 1
                    ' Only codes 339, 351, 349 and 350 write a section title, and 339 and 350
                    ' share one string; any other code leaves the table without a title even
                    ' though FirstSectionTitle was still set.
                    Select Case _titleCode
                        Case 339
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1194880), 0, _document)
                        Case 351
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195001), 0, _document)
                        Case 349
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195112), 0, _document)
                        Case 350
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1194880), 0, _document)
                    End Select
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ' This note line uses the SeventhStat label twice and table strings that
                    ' differ from Mode 0's.
                    ReportPrinter.WriteCells(StringTable.GetString(1195215) & _cellRow.SeventhStat.Label & StringTable.GetString(1195244) & _cellRow.SeventhStat.Label, 0, _document)
                    ReportPrinter.WriteBlankLine(_document)

                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(808044), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1194660), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                ' Pair five reads statistic, probability and Decision directly from SeventhStat;
                ' it shares pair one's row label and closing-note rule but not pair one's data
                ' source.
                If _cellRow.HasPairFive <> 0 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1194675)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.SeventhStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.SeventhStat.ProbLevel, _cellRow.ProbFormat)
                    _rowValues(7) = _cellRow.SeventhStat.Decision
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' Pair six takes SixthStat and uses its stored Decision, under the same row label
                ' as pair four.
                If _cellRow.HasPairSix <> 0 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(730975)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.SixthStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cellRow.SixthStat.ProbLevel, _cellRow.ProbFormat)
                    _rowValues(7) = _cellRow.SixthStat.Decision
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' As in Mode 0, the note follows only the first pair of the group, here pair five.
                If _cellRow.HasPairFive <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
                End If

                If (_cellRow.HasPairFive Or _cellRow.HasPairSix) <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteBlankLine(_document)
                End If

            ' Every mode other than 0 and 1 lands here, negative values included; this branch
            ' turns each probability into 1 minus the stored level before testing it.
            Case Else
                If (_cellRow.HasPairSeven Or _cellRow.HasPairEight) <> 0 Then

                    ReportSettings.PageLayout.OutputWidth = 9

                    _document.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_document)

                    Dim BoxHist() As Double =
                    {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}
                    ReportPrinter.ApplyRulerPreset(3, BoxHist, _rulers(6))
                    ReportPrinter.ApplyTabStops(_rulers(6), _document)
                    ReportPrinter.ApplyFormatting(_document, 1, 1)

                    _document.FirstSectionTitle = 1
                    ' Same title codes as Mode 1 but a separate set of strings; again 339 and 350
                    ' share one title, and any other code writes none.
                    Select Case _titleCode
                        Case 339
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195283), 0, _document)
                        Case 351
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195404), 0, _document)
                        Case 349
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195515), 0, _document)
                        Case 350
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1195283), 0, _document)
                    End Select
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(1195618) & _cellRow.SeventhStat.Label & StringTable.GetString(1195647) & _cellRow.SeventhStat.Label, 0, _document)
                    ReportPrinter.WriteBlankLine(_document)

                    ReportPrinter.ApplyFormatting(_document, 1, 1)
                    ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(808044), 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, _document)
                    ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, StringTable.GetString(1194660), 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, _cellRow.ProbLabelPrefix & StringTable.GetString(233983), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                ' Pair seven writes 1 - SeventhStat.ProbLevel as its probability and tests that
                ' against ProbThreshold. With a threshold of 0.05, a level of 0.98 gives 0.02,
                ' which is below it and picks 199614, while a level of 0.9 gives 0.1 and picks
                ' 199621.
                If _cellRow.HasPairSeven <> 0 Then
                    ' A level of exactly -1.7E+308 skips the subtraction, is passed to FormatValue
                    ' unchanged and comes with an empty decision text.
                    If _cellRow.SeventhStat.ProbLevel = -1.7E+308 Then
                        ' _ratio and _title are fields, so after this row they hold pair seven's
                        ' results until pair eight overwrites them.
                        _ratio = -1.7E+308
                        _title = ""
                    Else
                        _ratio =
                        1 - _cellRow.SeventhStat.ProbLevel
                        If _ratio < _cellRow.ProbThreshold Then
                            _title = StringTable.GetString(199614)
                        Else
                            _title = StringTable.GetString(199621)
                        End If
                    End If
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1194675)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.SeventhStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_ratio, _cellRow.ProbFormat)
                    _rowValues(7) = _title
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' Pair eight applies the same 1 - level rule to SixthStat and sets _ratio and
                ' _title on both paths, so nothing from pair seven carries into its row.
                If _cellRow.HasPairEight <> 0 Then
                    If _cellRow.SixthStat.ProbLevel = -1.7E+308 Then
                        _ratio = -1.7E+308
                        _title = ""
                    Else
                        _ratio =
                        1 - _cellRow.SixthStat.ProbLevel
                        If _ratio < _cellRow.ProbThreshold Then
                            _title = StringTable.GetString(199614)
                        Else
                            _title = StringTable.GetString(199621)
                        End If
                    End If
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(730975)
                    _rowValues(2) = ValueFormatter.FormatValue(_cellRow.FirstStat.Value, _cellRow.ValueFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cellRow.SecondStat.Value, _cellRow.ValueFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cellRow.ThirdStat.Value, _cellRow.ValueFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cellRow.SixthStat.Statistic, _cellRow.TsFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_ratio, _cellRow.ProbFormat)
                    _rowValues(7) = _title
                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _document)
                End If

                ' The closing note follows pair seven only, after one blank line.
                If _cellRow.HasPairSeven <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteCells(StringTable.GetString(1194736), 0, _document)
                End If

                ' Two blank lines close the table whenever either flag of this group is set.
                If (_cellRow.HasPairSeven Or _cellRow.HasPairEight) <> 0 Then
                    ReportPrinter.WriteBlankLine(_document)
                    ReportPrinter.WriteBlankLine(_document)
                End If
        End Select
    End Sub

End Class
End Namespace
