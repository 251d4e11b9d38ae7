' Builds the parameter-estimate and confidence-limit table: a title block and four header rows,
' then one row per plot group inside each group, then a summary row and optional footnotes. The
' `_titleWritten` flag decides when the title and headers are written. It is cleared at the start,
' and again whenever a data row lands on the page limit, so headers repeat on the next page. The
' loop counters `_groupIndex` and `_currentRow` are class fields rather than locals, so their
' final values stay on the instance after the method returns.
Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder

#Region " Private Methods "

    ' **************************************************************
    ' /// Write the Parameter Estimate and Confidence Limit Tables
    ' **************************************************************
    Private Sub WriteLimitRows()
        ' Set before anything is written, so the title block and every row use a width of 12 plus
        ' Start; for example, a Start of 3 gives 15.
        ReportSettings.PageLayout.OutputWidth = 12 + _analysisInput.Start

        ' Write the top of the report
        _titleWritten = 0
        _plotHeader.FirstSectionTitle = 1

        ' Each group pass scans all Order rows and prints only those whose Code equals the group
        ' number, so a row whose Code lies outside 1 to Channels is never printed; with Channels
        ' at 0 no data rows are written.
        For _groupIndex = 1 To _analysisInput.Channels
            ' Cleared per group so the group label appears at most once, just before that group's
            ' first matching row.
            _groupHeaderWritten = 0
            For _currentRow = 1 To _analysisInput.Order
                ' Write this only once per page
                If _titleWritten = 0 Then
                    _titleWritten = 1
                    _plotHeader.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_plotHeader)
                    ReportPrinter.ApplyTabStops(_rulers(1), _plotHeader)
                    ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                    _xHeading = StringTable.GetString(204463)
                    _yHeading = StringTable.GetString(808044)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(873639) & _analysisInput.Note, 0, _plotHeader)
                    ReportPrinter.WriteBlankLine(_plotHeader)
                    ReportPrinter.AddSectionEntry(36, 36, _sectionCount, _sectionLists)
                    ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                    ReportPrinter.ApplyTabStops(_rulers(2), _plotHeader)

                    ' A positive Precision picks that factor's VarName as the first-column
                    ' heading; zero or a negative value falls back to a fixed string.
                    If _analysisInput.Precision > 0 Then
                        _variableHeading = _analysisInput.Factors(_analysisInput.Precision).VarName
                    Else
                        _variableHeading = StringTable.GetString(553675)
                    End If

                    ' With one group or none, the group heading is empty, so the first cell of the
                    ' third header row stays blank.
                    If _analysisInput.Channels <= 1 Then
                        _groupHeading = ""
                    Else
                        _groupHeading = StringTable.GetString(464630) & _analysisInput.Factors(_analysisInput.Retries).VarName & StringTable.GetString(327220)
                    End If

                    If _analysisInput.Index = 0 Then
                        _statHeading = StringTable.GetString(1126653)
                    Else
                        _statHeading = StringTable.GetString(993000)
                    End If
                    _footerText = StringTable.GetString(819786)

                    ' Each header row fills the same six cells as a data row; the empty leading
                    ' cells keep the upper header lines clear over the first columns.
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, _analysisInput.Title, 0, _analysisInput.Title, 0, StringTable.GetString(804509), 0, _plotHeader)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _statHeading, 0, _plotHeader)
                    ReportPrinter.WriteRow(_groupHeading, 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _footerText, 0, _plotHeader)
                    ReportPrinter.WriteRow(_variableHeading, 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(809229), 0, _plotHeader)
                    ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                End If

                ' ReDim gives a fresh eight-slot array for every row, so no text from the previous
                ' row carries into this one.
                ReDim _rowValues(7)
                With _plotGroups(_currentRow)
                    ' Rows of other groups fall through here and print nothing, but still advance
                    ' `_currentRow`.
                    If _groupIndex = .Code Then
                        ' The label is written only when there are several groups, matching the
                        ' empty `_groupHeading` case above.
                        If (_groupHeaderWritten = 0) And (_analysisInput.Channels > 1) Then
                            _groupHeaderWritten = 1
                            ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
                            ReportPrinter.WriteCells(StringTable.GetString(464630) & _analysisInput.Names(_groupIndex) & StringTable.GetString(327220), 0, _plotHeader)
                            ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
                        End If
                        _rowValues(1) = .Sequence
                        _rowValues(2) = ValueFormatter.FormatValue(.UpperLimits(1).Value, _analysisInput.Format)
                        _rowValues(3) = ValueFormatter.FormatValue(.UpperLimits(1).SE, _analysisInput.Format)
                        _rowValues(4) = ValueFormatter.FormatValue(.UpperLimits(1).Lower, _analysisInput.Labels(_columnCursor))
                        _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(1).Upper, _analysisInput.Labels(_columnCursor))
                        _rowValues(6) = ValueFormatter.FormatValue(.Values(1), _analysisInput.Path)
                        ' A Quality of 1 replaces the Sequence value in the first cell with a
                        ' fixed label.
                        If .Quality = 1 Then
                            _rowValues(1) = StringTable.GetString(180489)
                        End If
                        ' The label cell passes 0 as its second argument, while every numeric cell
                        ' passes Rows.
                        ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _rowValues(6), _analysisInput.Rows, _plotHeader)
                        ' Clearing the flag here makes the next matching row rewrite the title
                        ' block and header rows before it prints.
                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            _titleWritten = 0
                        End If
                    End If
                End With
            Next
            ' Written after every group pass, even one where no row matched.
            ReportPrinter.WriteBlankLine(_plotHeader)
        Next

        ReDim _rowValues(7)
        ' The summary uses the last entry, index Order, and reads element `_columnCursor` of
        ' UpperLimits, formatted with Labels, rather than element 1 as the data rows do.
        With _plotGroups(_analysisInput.Order)
            ReportPrinter.ApplyFormatting(_plotHeader, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(1125099), 0, _plotHeader)
            ReportPrinter.ApplyFormatting(_plotHeader, 0, 0)
            _rowValues(2) = ValueFormatter.FormatValue(.UpperLimits(_columnCursor).Value, _analysisInput.Labels(_columnCursor))
            _rowValues(3) = ValueFormatter.FormatValue(.UpperLimits(_columnCursor).SE, _analysisInput.Labels(_columnCursor))
            _rowValues(4) = ValueFormatter.FormatValue(.UpperLimits(_columnCursor).Lower, _analysisInput.Labels(_columnCursor))
            _rowValues(5) = ValueFormatter.FormatValue(.UpperLimits(_columnCursor).Upper, _analysisInput.Labels(_columnCursor))
            ' Uses the same fixed label that marks Quality 1 rows.
            _rowValues(1) = StringTable.GetString(180489)
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _analysisInput.Rows, _rowValues(3), _analysisInput.Rows, _rowValues(4), _analysisInput.Rows, _rowValues(5), _analysisInput.Rows, _rowValues(6), _analysisInput.Rows, _plotHeader)
        End With
        ReportPrinter.WriteBlankLine(_plotHeader)

        ' Print footnotes
        If _analysisInput.Width <> 0 Then
            ' These three footnote lines and their blank line appear only when Width is nonzero;
            ' the closing blank line below is written either way.
            ReportPrinter.WriteCells(StringTable.GetString(1128210), 0, _plotHeader)
            ReportPrinter.WriteCells(StringTable.GetString(1126826), 0, _plotHeader)
            ReportPrinter.WriteCells(StringTable.GetString(1126998), 0, _plotHeader)
            ReportPrinter.WriteBlankLine(_plotHeader)
        End If
        ReportPrinter.WriteBlankLine(_plotHeader)
    End Sub
#End Region
End Class
End Namespace
