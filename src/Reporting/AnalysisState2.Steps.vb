Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    ''' <summary>The standard rulers 1 to 18 (18 tab stops of the value tables).</summary>
    Private Sub SetRulers()
        ReportPrinter.SetStandardRulers(_rulers, 18)
    End Sub

    ''' <summary>
    ''' The cell of a table's pass: the level of the group variable LoadFactors and
    ''' TableBuilder.AdvanceCounter step through, or after the last level the cell of all sales
    ''' (index 0); its name goes into the row's first column.
    ''' </summary>
    Private Sub ComputePeriodStats()
        _itemIndex = If(IterationCount > _sampleCount, 0, _pageStarts(1))
        _rowValues(1) = GroupLabels(_itemIndex)
    End Sub

    ''' <summary>Red for a probability below alpha, black otherwise (and when it is missing).</summary>
    Private Function ColorFor(ByVal probability As Double, ByVal alpha As Double) As Color
        If probability <> MissingValue AndAlso probability < alpha Then Return Color.Red
        Return Color.Black
    End Function

    ''' <summary>The report's title from the procedure's labels, and the ratio's name for its first line.</summary>
    Private Sub BuildTitle()
        _sheet.Ptt.Title = RulerNames(1)
        _sheet.Ptt.Line1a = RulerNames(2)
        _sheet.Ptt.Line2a = "" : _sheet.Ptt.Line2b = ""
        _sheet.Ptt.Line3a = "" : _sheet.Ptt.Line3b = ""
        ExtraCount = 1
    End Sub

    ''' <summary>
    ''' The name of the ratio: the ratio variable, or the appraisal variables and then the sale
    ''' variables.
    ''' </summary>
    Private Function RatioName() As String
        Dim names As New List(Of String)
        Select Case _ratioType
            Case FENBEFEN.Enums._RatioType.SumAppSumSale
                For j As Integer = 1 To ProcedureMode.FirstVarCount
                    names.Add(ColumnWriter.FormatFactor(ProcedureMode.FirstVarList(j), Cell, 0))
                Next
                For j As Integer = 1 To ProcedureMode.SecondVarCount
                    names.Add(ColumnWriter.FormatFactor(ProcedureMode.SecondVarList(j), Cell, 0))
                Next
            Case Else
                For j As Integer = 1 To UBound(TertiaryFactors)
                    names.Add(ColumnWriter.FormatFactor(TertiaryFactors(j), Cell, 0))
                Next
        End Select
        Return String.Join(StringTable.GetString(37148), names)
    End Function

    ''' <summary>The ratios of the sales by level, in the display scale, for the plots.</summary>
    Private Sub LoadData()
        FirstIndex = 0
        Dim values(Options.NumRowsFilled) As Double
        For i As Integer = 1 To Options.NumRowsFilled
            values(i) = _scaleFactor * Observations(i)
        Next
        ReportWriter4.BoxPlotSingleFactor(Options.NumRowsFilled, SampleIndices(1), values, LevelCodes, GroupLabels, If(_showDetails, ColumnWriter.FormatFactor(Factors2(1), Cell, 0), ""), ErrorText, ErrorText, BoxPlotSettings)
    End Sub

    ''' <summary>
    ''' Draws each of the seven plots of the ratios that is switched on (Ordinals), with its settings
    ''' string and editing switch, into FirstSectionLabels(1 To FirstIndex).
    ''' </summary>
    Private Sub PrepareRanks()
        For k As Integer = 1 To 7
            If Ordinals(k) = 0 Then Continue For
            Dim settings As String = CStr(If(ExtraSettings(ExtraOrder(k)).Values(0), ""))
            ReportWriter4.ShowPlotForm(FormTypes(k), 0, Options.NumRowsFilled, BoxPlotSettings, FirstIndex, FirstSectionLabels, settings, ExtraIndices(k), Panel, True)
            ExtraSettings(ExtraOrder(k)).Values(0) = settings
        Next
    End Sub

    ''' <summary>
    ''' The headings of the ratio statistics table (WriteRatioReport): the level, n, mean, median,
    ''' weighted mean, concentration (within WithinPercentText of the median), COD, PRD, standard
    ''' deviation, COV and trimmed mean (TrimPercentText). Only the headings the program's other tables
    ''' give these statistics are written; the others are hidden strings this build cannot name.
    ''' </summary>
    Private Sub BuildSecondPage()
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.SetRulerTenTabStops(_rulers(7), 11, 0.5, 1.8, 2.4, 3, 3.6, 4.2, 4.8, 5.4, 6, 6.6, 7.2, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(824648), StringTable.GetString(824648), 0, _sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, "", 0, "", 0, StringTable.GetString(1301078), 0, WithinPercentText, 0, "", 0, "", 0, "", 0, "", 0, TrimPercentText, 0, _sheet)
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(11433), 0, StringTable.GetString(204463), 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(204463), 0, _sheet)
        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub

    ''' <summary>
    ''' The list of the study's sales, after the excluded ones: data row, level, appraised value,
    ''' sale price (both blank for ratios read as such) and ratio, the headings repeated on each page.
    ''' </summary>
    Private Sub WriteSalesList()
        _sheet.FirstSectionTitle = 1
        _sectionState = 0
        Dim prices As Boolean = _ratioType <> FENBEFEN.Enums._RatioType.Ratios
        For Rounding = 1 To Options.NumRowsFilled
            If _sectionState = 0 Then
                ReportSettings.PageLayout.OutputWidth = 9
                _sheet.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.SetRulerSixTabStops(_rulers(8), 5, 0.5, 1.2, 2.6, 3.8, 5, 0, 0, 0, 0, 1, 1, 1, 0, 0)
                ReportPrinter.ApplyTabStops(_rulers(8), _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSection(StringTable.GetString(824648), StringTable.GetString(824648), 0, _sheet)
                ReportPrinter.WriteRow(StringTable.GetString(1299068), 0, If(_showDetails, ColumnWriter.FormatFactor(Factors2(1), Cell, 0), ""), 0, StringTable.GetString(200995), 0, StringTable.GetString(750500), 0, StringTable.GetString(824648), 0, _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                _sectionState = 1
            End If
            ReportPrinter.WriteRow(ValueFormatter.FormatValue(SelectedRows(Rounding), ReportSettings.NumberFormats(0)), 2,
                                 If(_showDetails, GroupLabels(LevelCodes(Rounding)), ""), 2,
                                 If(prices, ValueFormatter.FormatValue(XValues(Rounding), AppraisalFormat.Price_App), ""), _decimalPlaces,
                                 If(prices, ValueFormatter.FormatValue(ZValues(Rounding), AppraisalFormat.Price_App), ""), _decimalPlaces,
                                 ValueFormatter.FormatValue(_scaleFactor * Observations(Rounding), AppraisalFormat.RatioStats), _decimalPlaces, _sheet)
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then _sectionState = 0
        Next
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
    End Sub

End Class
End Namespace
