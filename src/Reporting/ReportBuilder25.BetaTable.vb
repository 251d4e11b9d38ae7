' Writes four report sections through ReportPrinter, all sharing the _cell state and the
' ReportSettings.PageLayout page counter. The two tables loop over rows and, whenever _sectionOpen
' is 0, first write a title block, section heading, subtitle and bold column headers. They clear
' that flag once CurrentPage reaches PageLimit, so the next row gets fresh headers. The two
' summaries write a fixed heading and one stored text, clear stored text fields, and advance
' CurrentPage by a fixed count. Each section ends with two blank lines.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

    Private Sub WriteBetaTable()
        _cell.FirstSectionTitle = 1
        _sectionOpen = 0
        ' The loop counter is the shared _rowIndex field, and Betas is read 1-based from 1 through
        ' BetaCount inclusive.
        For _rowIndex = 1 To _settings.BetaCount
            If _sectionOpen = 0 Then
                ' Output width grows with the row count; for example, 5 betas give a width of 17.
                ReportSettings.PageLayout.OutputWidth = 12 + _settings.BetaCount
                _cell.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_cell)
                ReportPrinter.ApplyTabStops(_rulers(1), _cell)
                ReportPrinter.ApplyFormatting(_cell, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1079242), 0, _cell)
                ReportPrinter.ApplyFormatting(_cell, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(1080865) & ReportSettings.Columns(_selectedSection) & StringTable.GetString(567839) & _settings.ResponseName, 0, _cell)
                ReportPrinter.WriteBlankLine(_cell)
                ReportPrinter.ApplyTabStops(_rulers(7), _cell)
                ReportPrinter.ApplyFormatting(_cell, 1, 1)
                ' These two header rows form a two-line heading, and each must keep seven column
                ' slots to match the data rows written below.
                ReportPrinter.WriteRow(StringTable.GetString(1080914), 0, "", 0, "", 0, StringTable.GetString(1080925), 0, StringTable.GetString(796405), 0, StringTable.GetString(1079336), 0, StringTable.GetString(796405), 0, _cell)
                ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(853024), 0, StringTable.GetString(487539), 0, StringTable.GetString(799489), 0, StringTable.GetString(811864), 0, StringTable.GetString(340963), 0, StringTable.GetString(1079353), 0, _cell)
                ReportPrinter.ApplyFormatting(_cell, 0, 0)
                _sectionOpen = 1
            End If
            With _settings.Betas(_rowIndex)
                ' The exact value -1000000000.0 marks a lower bound that is printed as a text
                ' label instead of a number; any other value, however large, is printed as is.
                If .LowerBound = -1000000000.0 Then
                    _lowerLabel = StringTable.GetString(935489)
                Else
                    _lowerLabel = .LowerBound
                End If
                ' The exact value 1000000000.0 likewise marks an upper bound that is printed as a
                ' label.
                If .UpperBound = 1000000000.0 Then
                    _upperLabel = StringTable.GetString(2606)
                Else
                    _upperLabel = .UpperBound
                End If
                ' _upperLabel is reused to hold the combined range text (lower label, separator,
                ' upper label), so this line must come after both labels are set.
                _upperLabel = _lowerLabel & StringTable.GetString(920361) & _upperLabel
                ' The three numeric columns pass _showTotals as their second argument, while the
                ' four name columns pass 0.
                ReportPrinter.WriteRow(.BetaName, 0, .NameComp, 0, .NameType, 0, .XVar.VarName, 0, .Beta, _showTotals, .StartValue, _showTotals, _upperLabel, _showTotals, _cell)
            End With
            ' When the page counter reaches the limit, it is reset to 1 and the flag is cleared,
            ' so headers are rewritten before the next row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 1
                _sectionOpen = 0
            End If
        Next
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.WriteBlankLine(_cell)
        ProgressReporter.DoEvents()
    End Sub

    Private Sub WriteRuleTable()
        _sectionOpen = 0
        ' Groups run from 0 through MaxGroup inclusive, and only those whose _columnOrder entry is
        ' 1 are printed. If none qualify, no heading is written, only the trailing blank lines.
        For _fillIndex = 0 To _settings.MaxGroup
            If _columnOrder(_fillIndex) = 1 Then
                If _sectionOpen = 0 Then
                    ' The width is 3 plus MaxGroup; for example, MaxGroup 4 gives 7.
                    ReportSettings.PageLayout.OutputWidth = 3 + _settings.MaxGroup
                    _cell.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_cell)
                    ReportPrinter.ApplyTabStops(_rulers(1), _cell)
                    ReportPrinter.ApplyFormatting(_cell, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1080944), 0, _cell)
                    ReportPrinter.ApplyFormatting(_cell, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(1080865) & ReportSettings.Columns(_selectedSection) & StringTable.GetString(567839) & _settings.ResponseName, 0, _cell)
                    ReportPrinter.WriteBlankLine(_cell)
                    ReportPrinter.ApplyTabStops(_rulers(5), _cell)
                    ReportPrinter.ApplyFormatting(_cell, 1, 1)
                    ReportPrinter.WriteCells(StringTable.GetString(853024), 0, StringTable.GetString(1079366), 0, _cell)
                    ReportPrinter.ApplyFormatting(_cell, 0, 0)
                    _sectionOpen = 1
                End If
                ' Each row pairs a group name with its entry in _headers at the same index.
                ReportPrinter.WriteCells(_settings.GroupNames(_fillIndex), 0, _headers(_fillIndex), 0, _cell)
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    ReportSettings.PageLayout.CurrentPage = 1
                    _sectionOpen = 0
                End If
            End If
        Next
        ' The page counter is moved on by 3 after the table, whether or not any rows were printed.
        ReportSettings.PageLayout.CurrentPage += 3
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.WriteBlankLine(_cell)
    End Sub

    Private Sub WriteSummaryA()
        ReportSettings.PageLayout.OutputWidth = 10
        _cell.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_cell)
        ReportPrinter.ApplyFormatting(_cell, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1081005), 0, _cell)
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.WriteCells(StringTable.GetString(1081080), 0, _cell)
        ReportPrinter.ApplyFormatting(_cell, 0, 0)
        ReportPrinter.WriteCells(_dateText, 0, _cell)
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.WriteBlankLine(_cell)
        ' Both text fields are cleared after printing, so calling this again writes an empty line
        ' unless _dateText is set again.
        _dateText = ""
        _versionText = ""
        ReportSettings.PageLayout.CurrentPage += 5
    End Sub

    Private Sub WriteSummaryB()
        ReportSettings.PageLayout.OutputWidth = 10
        _cell.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_cell)
        ReportPrinter.ApplyFormatting(_cell, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1081163), 0, _cell)
        ReportPrinter.ApplyFormatting(_cell, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1081252), 0, _cell)
        ReportPrinter.WriteCells(StringTable.GetString(1081462), 0, _cell)
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.ApplyFormatting(_cell, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(1081080), 0, _cell)
        ReportPrinter.ApplyFormatting(_cell, 0, 0)
        ReportPrinter.WriteCells(_unitText, 0, _cell)
        ReportPrinter.WriteBlankLine(_cell)
        ReportPrinter.WriteBlankLine(_cell)
        ' These fields are cleared after printing, so a later call prints blank text unless
        ' _unitText is set again.
        _unitText = ""
        _authorName = ""
        ' The page counter is moved on by a fixed 8 for this section.
        ReportSettings.PageLayout.CurrentPage += 8
    End Sub

End Class
End Namespace
