' Writes a run-summary page into the shared _document and registers its section with
' _activeSections and _sections. The page is a grid in which most rows hold two label and value
' pairs, with labels taken from StringTable and values taken from _analysisData and _model. Page
' width, title ruler and tab stops are set first, then the section title, then the grid rows, then
' section breaks. Where a cell depends on a setting, a Select or If chooses its text and stores it
' in the shared _footerText field just before the row that prints it.
Namespace Reporting
Partial Friend Class ReportBuilder19

#Region "Run Summary Report"

#Region "Constants and Variables"
#End Region

#Region "BuildSummaryPage"
    ''' <summary>
    ''' The order of calls matters, because each ReportPrinter call appends to _document in sequence
    ''' and later rows use whichever tab stops were applied last.
    ''' </summary>
    Private Sub BuildSummaryPage()
        ReportSettings.PageLayout.OutputWidth = 17
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, _document)
        ' Adds this page's section entry to the section collections so it is registered with them
        ' as well as printed.
        ReportPrinter.AddSectionEntry(16, 16, _activeSections, _sections)
        ReportPrinter.WriteBlankLine(_document)

        ' Switches to the tab stops of ruler 11, which every grid row below uses.
        ReportPrinter.ApplyTabStops(_rulers(11), _document)

        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _document)

        ReportPrinter.ApplyFormatting(_document, 0, 0)

        ' The total row count is the sum of used, filtered and missing rows, so 80 used, 15
        ' filtered and 5 missing shows 100.
        ReportPrinter.WriteCells(StringTable.GetString(927803), 0, _analysisData.RowsUsed + _analysisData.RowsFiltered + _analysisData.RowsMissing, 0, StringTable.GetString(626458), 0, _analysisData.DatabaseName, 0, _document)

        ' _footerText is overwritten before each row that prints it. A Strata of zero or below
        ' falls through to the shared default text.
        Select Case _analysisData.Strata
            Case Is > 0
                _footerText = _analysisData.VariableStrata

            Case Else
                _footerText = StringTable.GetString(165885)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(898296), 0, _analysisData.RowsFiltered, 0, StringTable.GetString(626571), 0, _footerText, 0, _document)
        Select Case _analysisData.StrataAdj
            Case Is > 0
                _footerText = _analysisData.StrataSAdj

            Case Else
                _footerText = StringTable.GetString(165885)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(949932), 0, _analysisData.RowsMissing, 0, StringTable.GetString(950182), 0, _footerText, 0, _document)
        ' Only options 1 and 2 have their own text, and any other value shows the same default
        ' text as the strata rows.
        Select Case _analysisData.TimeDepExpOption
            Case 1
                _footerText = StringTable.GetString(234415)
            Case 2
                _footerText = StringTable.GetString(949811)
            Case Else
                _footerText = StringTable.GetString(165885)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(898254), 0, _analysisData.RowsUsed, 0, StringTable.GetString(950266), 0, _footerText, 0, _document)

        ReportPrinter.WriteCells(StringTable.GetString(959022), 0, _analysisData.NumFreq, 0, StringTable.GetString(959063), 0, _analysisData.NumVariables + _analysisData.NumAdjustVariables, 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959104), 0, _analysisData.UseFlag, 0, StringTable.GetString(959127), 0, _model.NumActiveXs, 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959166), 0, _analysisData.RunList, 0, StringTable.GetString(809744), 0, _model.Iterations, 0, _document)
        ' From this row on, some values are passed _columnGap instead of 0 as their trailing
        ' argument.
        ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _analysisData.RowListValue, 0, StringTable.GetString(959193), 0, _analysisData.IterationsUsed, _columnGap, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959230), 0, _analysisData.XRowListValue, 0, StringTable.GetString(950324), 0, _analysisData.LogLikelihood, _columnGap, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959267), 0, _analysisData.RelativeChange, 0, StringTable.GetString(950420), 0, _model.Convergence, _columnGap, _document)

        ' The limit itself counts as the first case, so 25 iterations used against a limit of 25
        ' picks the first message and 26 picks the second.
        If _analysisData.IterationsUsed <= _model.Iterations Then
            _footerText = StringTable.GetString(950461)
        Else
            _footerText = StringTable.GetString(950532)
        End If

        ' Tolerance is the only cell formatted beforehand, using the seventh entry of
        ' _formatStrings.
        ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(_analysisData.Tolerance, _formatStrings(6)), _columnGap, StringTable.GetString(898532), 0, _footerText, 0, _document)

        ' Types 0 to 4 print a fixed starting value (0, 0.3, 1, -0.3 or -1). Type 5 joins a label
        ' with IniBetas into a single cell, and any other type prints no row.
        Select Case _analysisData.IniBetasType
            Case 0
                ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 0, 0, _document)
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 0.3, 0, _document)
            Case 2
                ReportPrinter.WriteCells(StringTable.GetString(950584), 0, 1, 0, _document)
            Case 3
                ReportPrinter.WriteCells(StringTable.GetString(950584), 0, -0.3, 0, _document)
            Case 4
                ReportPrinter.WriteCells(StringTable.GetString(950584), 0, -1, 0, _document)
            Case 5
                ReportPrinter.WriteCells(StringTable.GetString(950609) + _analysisData.IniBetas, 0, _document)
        End Select
        ' Section breaks close the page no matter which branch ran above.
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

#End Region

#End Region

End Class
End Namespace
