' Writes the limits table of a plot report. For each channel section it prints a title block when
' needed, then the rows of _sectionRows whose Code matches that section. It ends with a summary
' row taken from the last row and, optionally, closing notes. Printing state lives in class
' fields: _titleWritten decides when the header rows are reprinted, and _columnIndex picks the
' limit column and label set. _pageHeader goes to every ReportPrinter call, and the second ruler
' is applied after the title block and before any data row.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder

    Private Sub WriteLimitRows()

        ' The output width grows with _dataSet.Start; for example, a Start of 3 gives 15.
        ReportSettings.PageLayout.OutputWidth = 12 + _dataSet.Start
        ' Clearing the flag makes the first row reached in the loops print the title block.
        _titleWritten = 0

        'Start next section
        _pageHeader.FirstSectionTitle = 1
        ' Every section scans all Order rows and keeps only those whose Code equals the section
        ' number. With Channels=2 and row Codes 1,2,1, section 1 prints rows 1 and 3, and section
        ' 2 prints row 2.
        For _sectionIndex = 1 To _dataSet.Channels

            ' Reset per section so each section gets its own subheading.
            _headerWritten = 0
            For _groupRow = 1 To _dataSet.Order
                If _titleWritten = 0 Then
                    _titleWritten = 1
                    ' The title uses _rulers(1); data rows later switch to _rulers(2).
                    _pageHeader.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(_pageHeader)
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _pageHeader)
                    Call ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)

                    ' A value of 1 or 2 selects its own labels, title and section entry; any other
                    ' value falls to the last branch.
                    Select Case _columnIndex
                        Case 1
                            _outcomeLabel = StringTable.GetString(1113344)
                            _timeLabel = StringTable.GetString(824648)
                            ReportPrinter.WriteSectionTitle((StringTable.GetString(873290) + _dataSet.Note), 0, _pageHeader)
                            Call ReportPrinter.AddSectionEntry(36, 36, _rulerIndex, _sectionLists)
                        Case 2
                            _outcomeLabel = StringTable.GetString(884549)
                            _timeLabel = StringTable.GetString(824648)
                            ReportPrinter.WriteSectionTitle((StringTable.GetString(873341) + _dataSet.Note), 0, _pageHeader)
                            Call ReportPrinter.AddSectionEntry(37, 37, _rulerIndex, _sectionLists)
                        Case Else
                            _outcomeLabel = StringTable.GetString(884549)
                            _timeLabel = StringTable.GetString(808044)
                            ReportPrinter.WriteSectionTitle((StringTable.GetString(873392) + _dataSet.Note), 0, _pageHeader)
                            Call ReportPrinter.AddSectionEntry(38, 38, _rulerIndex, _sectionLists)
                    End Select
                    ' Seven tab stops, matching the seven columns that WriteRow receives below.
                    Call ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(_rulers(2), _pageHeader)


                    ' A positive Precision is used as an index into Factors; zero or below uses a
                    ' fixed caption instead.
                    If _dataSet.Precision > 0 Then
                        _varCaption = _dataSet.Factors(_dataSet.Precision).VarName
                    Else
                        _varCaption = StringTable.GetString(553675)
                    End If
                    If (_dataSet.Channels <= 1) Then
                        _groupCaption = ""
                    Else
                        _groupCaption = StringTable.GetString(464630) & _dataSet.Factors(_dataSet.Retries).VarName & StringTable.GetString(327220)
                    End If
                    ' Index equal to zero picks one range label, and any other value picks the
                    ' other.
                    If (_dataSet.Index = 0) Then
                        _rangeLabel = StringTable.GetString(1126653)
                    Else
                        _rangeLabel = StringTable.GetString(993000)
                    End If
                    _footerLabel = StringTable.GetString(819786)
                    'enter title lines
                    Call ReportPrinter.WriteRow("", 0, _
                        "", 0, _
                        "", 0, _
                        "", 0, _
                        _dataSet.Title, 0, _
                        _dataSet.Title, 0, _
                        StringTable.GetString(804509), 0, _
                        _pageHeader)
                    ' The four header rows fill the same seven columns, some left blank, so each
                    ' heading lines up with its data column.
                    Call ReportPrinter.WriteRow("", 0, _
                        "", 0, _
                        "", 0, _
                        "", 0, _
                        StringTable.GetString(84070), 0, _
                        StringTable.GetString(84133), 0, _
                        _rangeLabel, 0, _
                        _pageHeader)
                    Call ReportPrinter.WriteRow(_groupCaption, 0, _
                        "", 0, _
                        "", 0, _
                        _outcomeLabel, 0, _
                        StringTable.GetString(840363), 0, _
                        StringTable.GetString(840363), 0, _
                        _footerLabel, 0, _
                        _pageHeader)

                    Call ReportPrinter.WriteRow(_varCaption, 0, _
                        StringTable.GetString(682307), 0, _
                        StringTable.GetString(682312), 0, _
                        _timeLabel, 0, _
                        StringTable.GetString(823061), 0, _
                        StringTable.GetString(823061), 0, _
                        StringTable.GetString(809229), 0, _
                        _pageHeader)
                    Call ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                End If
                ' ReDim without Preserve clears the array for every row, so no text carries over
                ' from the previous row. Index 0 is never used.
                ReDim _outputFields(7)
                With _sectionRows(_groupRow)
                    ' Rows whose Code belongs to another section are skipped here and printed in
                    ' their own pass.
                    If _sectionIndex = .Code Then
                        ' The subheading appears only before the first matching row of a section
                        ' and only when there are several channels.
                        If _headerWritten = 0 And _dataSet.Channels > 1 Then
                            _headerWritten = 1
                            Call ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
                            Call ReportPrinter.WriteCells((StringTable.GetString(464630) & _dataSet.Names(_sectionIndex) & StringTable.GetString(327220)), 0, _pageHeader)
                            Call ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                        End If
                        _outputFields(1) = .Sequence
                        _outputFields(2) = ValueFormatter.FormatValue(.Calibration.Proportion1, _dataSet.Format)
                        _outputFields(3) = ValueFormatter.FormatValue(.Calibration.Proportion2, _dataSet.Format)
                        ' Field 4 holds the limit value and fields 5 and 6 its lower and upper
                        ' bounds. Their order follows the header columns, not the order of
                        ' assignment.
                        _outputFields(5) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Lower, _dataSet.Labels(_columnIndex))
                        _outputFields(4) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Value, _dataSet.Labels(_columnIndex))
                        _outputFields(6) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Upper, _dataSet.Labels(_columnIndex))
                        _outputFields(7) = ValueFormatter.FormatValue(.Values(_columnIndex), _dataSet.Path)
                        ' For a Quality 1 row the two proportions and last column are
                        ' blanked and the sequence is replaced by a fixed label, but the limits
                        ' are still printed.
                        If .Quality = 1 Then
                            _outputFields(2) = ""
                            _outputFields(3) = ""
                            _outputFields(7) = ""
                            _outputFields(1) = StringTable.GetString(180489)
                        End If
                        ' Only the first column gets 0 as its second argument; every other column
                        ' gets _dataSet.Rows.
                        Call ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _outputFields(6), _dataSet.Rows, _outputFields(7), _dataSet.Rows, _pageHeader)
                        ' Reaching the page limit clears the flag, so the next printed row first
                        ' reprints the title block.
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then _titleWritten = 0
                    End If
                End With
            Next _groupRow
            ' A blank line follows each section even when no row matched it.
            Call ReportPrinter.WriteBlankLine(_pageHeader)
        Next _sectionIndex

        ' The summary row reuses the limits of the last row, index Order, under a formatted
        ' heading. The earlier rows of the table do not feed into it.
        With _sectionRows(_dataSet.Order)
            Call ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
            Call ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _pageHeader)
            Call ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
            _outputFields(4) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Value, _dataSet.Labels(_columnIndex))
            _outputFields(5) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Lower, _dataSet.Labels(_columnIndex))
            _outputFields(6) = ValueFormatter.FormatValue(.UpperLimits(_columnIndex).Upper, _dataSet.Labels(_columnIndex))
            ' The same fixed label as a Quality 1 row replaces the sequence, and the proportions
            ' are blank.
            _outputFields(1) = StringTable.GetString(180489)
            _outputFields(2) = ""
            _outputFields(3) = ""
            ' Only six columns are passed here, so the last data column stays empty on the summary
            ' row.
            Call ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _outputFields(6), _dataSet.Rows, _pageHeader)
        End With
        Call ReportPrinter.WriteBlankLine(_pageHeader)

        ' A nonzero Width adds three note lines followed by a blank line.
        If _dataSet.Width <> 0 Then

            Call ReportPrinter.WriteCells(StringTable.GetString(1126664), 0, _pageHeader)
            Call ReportPrinter.WriteCells(StringTable.GetString(1126826), 0, _pageHeader)
            Call ReportPrinter.WriteCells(StringTable.GetString(1126998), 0, _pageHeader)
            Call ReportPrinter.WriteBlankLine(_pageHeader)

        End If
        ' The table always ends with a blank line, whether or not the notes were written.
        Call ReportPrinter.WriteBlankLine(_pageHeader)

    End Sub

End Class
End Namespace
