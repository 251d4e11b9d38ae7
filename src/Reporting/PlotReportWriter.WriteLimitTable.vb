' Writes a grouped table of per-item limit values through ReportPrinter, with one block of rows
' per group from 1 to SessionConfig.Channels. Before the first data row it prints the title, a
' section entry and four header rows. It prints that block again after any row that leaves the
' page count at the page limit. The fields _sectionStarted and _groupLabelShown carry this state
' across loop passes, while _columnNumber, set before the call, picks the header wording and which
' limit and value column of each item is printed. A closing row built from the last item's limits,
' plus optional note lines, ends the table.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter
#Region "Global Variables"

#End Region

    '
    '   WriteLimitTable
    '
    Private Sub WriteLimitTable()
        '******************************************************************************************
        ReportSettings.PageLayout.OutputWidth = 12 + SessionConfig.Start
        _sectionStarted = 0
        _headerFormat.FirstSectionTitle = 1
        ' Every group pass scans all SessionConfig.Order items and keeps only those whose Code
        ' matches the group, so with 2 groups and 3 items the item check runs 6 times.
        For _groupIndex = 1 To SessionConfig.Channels
            ' Reset for each group so that group's label line is written at most once, before its
            ' first matching item.
            _groupLabelShown = 0
            For _rowNumber = 1 To SessionConfig.Order

                If (_sectionStarted = 0) Then
                    _sectionStarted = 1
                    _headerFormat.TitleRuler = _rulerSpecs(1)
                    ReportPrinter.WriteTitleBlock(_headerFormat)
                    ReportPrinter.ApplyTabStops(_rulerSpecs(1), _headerFormat)
                    ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                    ' A _columnNumber of 1 or 2 gets its own labels and section entry (36 or 37);
                    ' any other value, including 0, falls to the third set and entry 38.
                    Select Case _columnNumber
                        Case 1
                            _firstRowLabel = StringTable.GetString(1113344)
                            _secondRowLabel = StringTable.GetString(824648)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873290) & SessionConfig.Note, 0, _headerFormat)
                            ReportPrinter.AddSectionEntry(36, 36, _sectionListIndex, _sectionLists)
                        Case 2
                            _firstRowLabel = StringTable.GetString(884549)
                            _secondRowLabel = StringTable.GetString(824648)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873341) & SessionConfig.Note, 0, _headerFormat)
                            ReportPrinter.AddSectionEntry(37, 37, _sectionListIndex, _sectionLists)
                        Case Else
                            _firstRowLabel = StringTable.GetString(884549)
                            _secondRowLabel = StringTable.GetString(808044)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(873392) & SessionConfig.Note, 0, _headerFormat)
                            ReportPrinter.AddSectionEntry(38, 38, _sectionListIndex, _sectionLists)
                    End Select
                    ' Seven tab stops for the seven table columns, at 0.5 and then every 1.0 from
                    ' 1.75 to 6.75.
                    ReportPrinter.SetRulerSixTabStops(_rulerSpecs(2), 7,
                      0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulerSpecs(2), _headerFormat)
                    ' A positive Precision indexes Factors to get the first column's heading; zero
                    ' or less uses a fixed string instead.
                    If SessionConfig.Precision > 0 Then
                        _varName = SessionConfig.Factors(SessionConfig.Precision).VarName
                    Else
                        _varName = StringTable.GetString(553675)
                    End If
                    ' With a single group, no group heading is shown here and no per-group label
                    ' is written later.
                    If (SessionConfig.Channels <= 1) Then
                        _groupHeading = ""
                    Else
                        _groupHeading = StringTable.GetString(464630) & SessionConfig.Factors(SessionConfig.Retries).VarName & StringTable.GetString(327220)
                    End If
                    If SessionConfig.Index = 0 Then
                        _altLabel = StringTable.GetString(1126653)
                    Else
                        _altLabel = StringTable.GetString(993000)
                    End If

                    _thirdRowLabel = StringTable.GetString(819786)
                    ' The four header rows fill the seven columns from left to right, and the
                    ' first four columns stay blank in the upper two rows.
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0,
                         SessionConfig.Title, 0, SessionConfig.Title, 0, StringTable.GetString(804509), 0, _headerFormat)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0,
                         StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _altLabel, 0, _headerFormat)
                    ReportPrinter.WriteRow(_groupHeading, 0, "", 0, "", 0, _firstRowLabel, 0,
                         StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _thirdRowLabel, 0, _headerFormat)
                    ReportPrinter.WriteRow(_varName, 0, StringTable.GetString(682307), 0, StringTable.GetString(682312), 0,
                         _secondRowLabel, 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0,
                         StringTable.GetString(809229), 0, _headerFormat)
                    ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
                End If
                ' Cleared for every item so a blanked cell never shows a value from the previous
                ' row; index 0 is unused.
                ReDim _rowValues(7)
                With _sectionItems(_rowNumber)
                    ' Items that belong to other groups are passed over here and written during
                    ' their own group's pass.
                    If (_groupIndex = .Code) Then
                        If (_groupLabelShown = 0 And SessionConfig.Channels > 1) Then
                            _groupLabelShown = 1
                            ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
                            ReportPrinter.WriteCells(StringTable.GetString(464630) & SessionConfig.Names(_groupIndex) &
                               StringTable.GetString(327220), 0, _headerFormat)
                            ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
                        End If
                        _rowValues(1) = .Sequence
                        _rowValues(2) = ValueFormatter.FormatValue(.Calibration.Proportion1, SessionConfig.Format)
                        _rowValues(3) = ValueFormatter.FormatValue(.Calibration.Proportion2, SessionConfig.Format)
                        ' Column 4 holds the limit Value and column 5 the Lower bound, matching
                        ' the header order, even though Lower is formatted first.
                        _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Lower, SessionConfig.Labels(_columnNumber))
                        _rowValues(4) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Value, SessionConfig.Labels(_columnNumber))
                        _rowValues(6) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Upper, SessionConfig.Labels(_columnNumber))
                        _rowValues(7) = ValueFormatter.FormatValue(.Values(_columnNumber), SessionConfig.Path)
                        ' For Quality 1 rows only the three limit columns keep their values: the
                        ' sequence cell is replaced by a fixed string and the proportion and value
                        ' cells are emptied.
                        If (.Quality = 1) Then
                            _rowValues(2) = ""
                            _rowValues(3) = ""
                            _rowValues(7) = ""
                            _rowValues(1) = StringTable.GetString(180489)
                        End If
                        ' The first column gets 0 as its second argument, while the other six get
                        ' SessionConfig.Rows.
                        ReportPrinter.WriteRow(_rowValues(1), 0,
                                  _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows,
                                  _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows,
                                  _rowValues(6), SessionConfig.Rows, _rowValues(7), SessionConfig.Rows, _headerFormat)
                        ' Checked after each written row; once the current page reaches the limit,
                        ' the next matching item reprints the title and header block.
                        If (ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Then _sectionStarted = 0
                    End If
                End With
            Next
            ' A blank line follows every group, even a group with no matching items.
            ReportPrinter.WriteBlankLine(_headerFormat)
        Next

        ' The closing row uses only the last item's limits, formatted the same way as in the data
        ' rows, under a label line written with the same ApplyFormatting switch used for group
        ' labels.
        With _sectionItems(SessionConfig.Order)
            ReportPrinter.ApplyFormatting(_headerFormat, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _headerFormat)
            ReportPrinter.ApplyFormatting(_headerFormat, 0, 0)
            _rowValues(4) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Value, SessionConfig.Labels(_columnNumber))
            _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Lower, SessionConfig.Labels(_columnNumber))
            _rowValues(6) = ValueFormatter.FormatValue(.UpperLimits(_columnNumber).Upper, SessionConfig.Labels(_columnNumber))
            _rowValues(1) = StringTable.GetString(180489)
            ReportPrinter.WriteRow(_rowValues(1), 0,
                      _rowValues(2), SessionConfig.Rows, _rowValues(3), SessionConfig.Rows,
                      _rowValues(4), SessionConfig.Rows, _rowValues(5), SessionConfig.Rows,
                      _rowValues(6), SessionConfig.Rows, _rowValues(7), SessionConfig.Rows, _headerFormat)
        End With
        ReportPrinter.WriteBlankLine(_headerFormat)
        ' A nonzero Width adds three fixed note lines and a blank line after the table.
        If SessionConfig.Width <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1126664), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1126826), 0, _headerFormat)
            ReportPrinter.WriteCells(StringTable.GetString(1126998), 0, _headerFormat)
            ReportPrinter.WriteBlankLine(_headerFormat)
        End If
        ReportPrinter.WriteBlankLine(_headerFormat)

        '******************************************************************************************
    End Sub  '  WriteLimitTable
End Class
End Namespace
