' Writes the text report for one column of an X-bar control chart. It first picks the dispersion
' chart's label and limits, then writes a series of titled sections through ReportPrinter. Each
' section is set up with tab stops from _rulers and a formatting call before its cells are
' written. Layout state such as the title ruler, the first-section flag and underlining travels in
' _heType between calls, so the order of these calls shapes the output. Per-column values are read
' at ColumnIndex, and ProgressReporter.DoEvents runs between groups of sections.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

    Private Sub PopulateReport()

        ' A RangeChart of 0 selects the range-chart label and rbar limits, and any other value
        ' selects the sigma-chart sbar limits. The lower limit goes into _headerHeight and the
        ' upper limit into _footerHeight.
        If _chartParams.RangeChart = 0 Then
            'Range
            _chartLabel = StringTable.GetString(373436)
            _headerHeight = _chartParams.rbarLow(ColumnIndex)
            _footerHeight = _chartParams.rbarUp(ColumnIndex)
        Else
            'Sigma
            _chartLabel = StringTable.GetString(352839)
            _headerHeight = _chartParams.sbarLow(ColumnIndex)
            _footerHeight = _chartParams.sbarUp(ColumnIndex)
        End If
        ' Only the lower limit is clamped: -0.4 becomes 0.0, while the upper limit is kept as
        ' read.
        If _headerHeight < 0.0# Then _headerHeight = 0.0#

        ReportSettings.PageLayout.OutputWidth = 25
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _noteTexts(20))

        ' The title ruler must be set on _heType before WriteTitleBlock reads it.
        _heType.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_heType)
        ReportPrinter.ApplyTabStops(_rulers(1), _heType)
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyFormatting(_heType, 1, 1)
        ' FirstSectionTitle is set to 1 before each of the three WriteSection calls in this
        ' method.
        _heType.FirstSectionTitle = 1
        ' The same text, a prefix plus _inputPath, is passed twice. AddSectionEntry then records
        ' the new section in _sectionList.
        ReportPrinter.WriteSection(StringTable.GetString(1083066) & _inputPath, StringTable.GetString(1083066) & _inputPath, 0, _heType)
        ReportPrinter.AddSectionEntry(124, 20, _rulerCount2, _sectionList)

        ReportPrinter.ApplyTabStops(_rulers(2), _heType)
        ReportPrinter.ApplyFormatting(_heType, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(987847), 0, _columnIndices(ColumnIndex), _decimalPlaces, _heType)
        ReportPrinter.WriteBlankLine(_heType)

        ReportPrinter.ApplyTabStops(_rulers(10), _heType)
        ReportPrinter.ApplyFormatting(_heType, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, _heType)
        ReportPrinter.ApplyFormatting(_heType, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1337213), 0, _meanTable(ColumnIndex, 1), _decimalPlaces, _heType)

        ' When FixedMeanInt is 1, a second row from column 0 of _meanTable follows the row from
        ' column 1.
        If _chartParams.FixedMeanInt = 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(920975), 0, _meanTable(ColumnIndex, 0), _decimalPlaces, _heType)
        End If
        ReportPrinter.WriteBlankLine(_heType)

        ReportPrinter.ApplyFormatting(_heType, 1, 1)
        _heType.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(1083357) & _inputPath, StringTable.GetString(1083357) & _inputPath, 0, _heType)
        ReportPrinter.AddSectionEntry(124, 20, _rulerCount2, _sectionList)

        ReportPrinter.ApplyTabStops(_rulers(9), _heType)
        ReportPrinter.ApplyFormatting(_heType, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1241140) & _indexValues(ColumnIndex) & StringTable.GetString(198807), 0, _heType)
        ReportPrinter.ApplyFormatting(_heType, 1, 1)
        ReportPrinter.WriteBlankLine(_heType)

        ' -1 is the Visual Basic value of True, so the two heading rows that follow are written
        ' underlined.
        _heType.Underline = -1
        ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, _heType)
        ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _heType)
        ReportPrinter.ApplyFormatting(_heType, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(372550), 0, _chartParams.xbarLow(ColumnIndex), _decimalPlaces, _chartParams.xbarUp(ColumnIndex), _decimalPlaces, _heType)
        ReportPrinter.WriteBlankLine(_heType)
        ProgressReporter.DoEvents()

        ReportPrinter.ApplyTabStops(_rulers(11), _heType)
        ReportPrinter.ApplyFormatting(_heType, 1, 1)
        _heType.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(921032) & _inputPath, StringTable.GetString(921032) & _inputPath, 0, _heType)
        ReportPrinter.AddSectionEntry(125, 25, _rulerCount2, _sectionList)
        ReportPrinter.WriteBlankLine(_heType)

        _heType.Underline = -1
        ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, _heType)
        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, _heType)
        ReportPrinter.ApplyFormatting(_heType, 0, 0)

        ' SubIndex decides which of the three rows gets the suffix. For example, SubIndex 3 marks
        ' only the second row, and a value outside 1 to 3 marks none. The rows read columns 2, 3
        ' and 1 in that order.
        If SubIndex = 2 Then
            _labelSuffix = StringTable.GetString(193246)
        Else
            _labelSuffix = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921081) & _labelSuffix, 0, CenterTable(ColumnIndex, 2), _decimalPlaces, SigmaMultiplierTable(ColumnIndex, 2), _decimalPlaces, _heType)

        If SubIndex = 3 Then
            _labelSuffix = StringTable.GetString(193246)
        Else
            _labelSuffix = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921110) & _labelSuffix, 0, F1CenterTable(ColumnIndex, 3), _decimalPlaces, SigmaMultiplierTable(ColumnIndex, 3), _decimalPlaces, _heType)

        If SubIndex = 1 Then
            _labelSuffix = StringTable.GetString(193246)
        Else
            _labelSuffix = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921165) & _labelSuffix, 0, F1CenterTable(ColumnIndex, 1), _decimalPlaces, SigmaMultiplierTable(ColumnIndex, 1), _decimalPlaces, _heType)
        ReportPrinter.WriteBlankLine(_heType)

        ' At this point _labelSuffix still holds the value chosen for SubIndex = 1, so these two
        ' headings carry the suffix only when SubIndex is 1. This block runs only for an
        ' _axisCount of 2 or 3.
        If _axisCount = 2 Or _axisCount = 3 Then
            ReportPrinter.ApplyFormatting(_heType, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, _heType)
            ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & _labelSuffix, 0, StringTable.GetString(988185) & _labelSuffix, 0, _heType)
            ReportPrinter.ApplyFormatting(_heType, 0, 0)
            ' This row reads column 0 of the three tables, in the order multiplier, center, F1
            ' center, which differs from the order of the rows above.
            ReportPrinter.WriteCells(SigmaMultiplierTable(ColumnIndex, 0), _decimalPlaces, CenterTable(ColumnIndex, 0), _decimalPlaces, F1CenterTable(ColumnIndex, 0), _decimalPlaces, _heType)
            ReportPrinter.WriteBlankLine(_heType)
        End If

        ' A closing line and two blank lines end the report body.
        ReportPrinter.WriteCells(StringTable.GetString(921247), 0, _heType)
        ReportPrinter.WriteBlankLine(_heType)
        ReportPrinter.WriteBlankLine(_heType)

    End Sub

End Class

End Namespace
