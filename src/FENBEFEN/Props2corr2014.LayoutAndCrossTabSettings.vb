' Writes a summary report section comparing two groups, then loads cross-tab options from stored
' settings. WriteSummarySection sets the title and layout and always builds the primary table.
' Only when ReportEnabled is nonzero does it write label/value rows for the means, pooled
' proportions, their difference and derived ratios, reusing the shared _rowValues buffer. Graph
' sections and a secondary table follow when their _calcState flags are set.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    Private Sub WriteSummarySection()

        _lookupOffset = 0

        ' The title embeds 100 times one minus ConfLevel, so a ConfLevel of 0.05 is written as 95
        ' in the looked-up format.
        _calcState.Title = StringTable.GetString(50054) & Format(100 * (1 - _calcState.Settings.ConfLevel), StringTable.GetString(896495)) & StringTable.GetString(29085)
        ReportSettings.PageLayout.OutputWidth = 14

        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)

        _document.TitleRuler = _rulers(2)
        ReportSettings.PageLayout.PageBreakFlag = 0
        _document.FirstSectionTitle = 1
        ' This runs before the ReportEnabled check, so the primary table is built even when the
        ' text rows are skipped.
        BuildPrimaryTable()
        If _calcState.ReportEnabled <> 0 Then
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(730718), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.SetRulerSixTabStops(_rulers(3), 7, 0.5, 3, 3.5, 4.5, 5.5, 6.5, 7.5, 0, 0, 0, 0, 0, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(3), _document)
            ReportPrinter.WriteCells(StringTable.GetString(340278), 0, StringTable.GetString(340963), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' Each ReDim gives a fresh buffer of eight empty strings, so nothing from the previous
            ' row carries over; only indexes 1 and 2 are filled.
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1193897)
            _rowValues(2) = ValueFormatter.FormatValue(_calcState.Mean1, _calcState.ValueFormat)
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1193950)
            _rowValues(2) = ValueFormatter.FormatValue(_calcState.Mean2, _calcState.ValueFormat)
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)
            ReportPrinter.WriteBlankLine(_document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1194003)
            ' Both proportions stay at -1.7E+308 when ProportionCount is zero or negative, which
            ' avoids dividing by zero. Counts of 30 and 20 out of 100 give p1 = 0.5 and p2 = 0.5.
            Dim p1 As Double = -1.7E+308
            Dim p2 As Double = -1.7E+308
            If _calcState.ProportionCount > 0 Then
                p1 = (_calcState.ProportionCount1 + _calcState.ProportionCount2) / _calcState.ProportionCount
                p2 = 1 - p1

            End If
            _rowValues(2) = ValueFormatter.FormatValue(p1, _calcState.ValueFormat)
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)
            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1194042)
            _rowValues(2) = ValueFormatter.FormatValue(p2, _calcState.ValueFormat)
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)
            ReportPrinter.WriteBlankLine(_document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1187289)
            _rowValues(2) = ValueFormatter.FormatValue(Math.Abs(_calcState.Mean1 - _calcState.Mean2), _calcState.ValueFormat)
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1187358)
            ' Equal means get the fallback string instead of a reciprocal. For means 0.30 and
            ' 0.25, the difference of 0.05 gives 20.
            If Math.Abs(_calcState.Mean1 - _calcState.Mean2) > 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(1.0# / Math.Abs(_calcState.Mean1 - _calcState.Mean2), _calcState.RatioFormat)
            Else
                _rowValues(2) = StringTable.GetString(339768)
            End If

            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1187427)
            ' The guard is Mean2 > 0, so a negative Mean2 also gets the fallback. With means 0.30
            ' and 0.25 this row shows 0.2.
            If _calcState.Mean2 > 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(Math.Abs(_calcState.Mean1 - _calcState.Mean2) / _calcState.Mean2, _calcState.RatioFormat)
            Else
                _rowValues(2) = StringTable.GetString(339768)
            End If
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1187500)
            ' This uses the same guard as the row above; means of 0.30 and 0.25 give 1.2.
            If _calcState.Mean2 > 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(_calcState.Mean1 / _calcState.Mean2, _calcState.RatioFormat)
            Else
                _rowValues(2) = StringTable.GetString(339768)
            End If
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)

            ReDim _rowValues(7)
            _rowValues(1) = StringTable.GetString(1187539)
            ' And evaluates both tests. The division is MeanSD2 over MeanSD1, which is the reverse
            ' of the order used for the mean ratio.
            If (_calcState.MeanSD1 <> 0) And (_calcState.MeanSD2 <> 0) Then
                _rowValues(2) = ValueFormatter.FormatValue(_calcState.MeanSD2 / _calcState.MeanSD1, _calcState.RatioFormat)
            Else
                _rowValues(2) = StringTable.GetString(339768)
            End If
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _document)

            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End If
        ' Sections 0 to 3 are added in that fixed order, each only when its own flag and Graph are
        ' both nonzero.
        If _calcState.Graph <> 0 Then
            If _calcState.GraphBox <> 0 Then BuildTableSection(0)
            If _calcState.GraphMeans <> 0 Then BuildTableSection(1)
            If _calcState.GraphIMR <> 0 Then BuildTableSection(2)
            If _calcState.GraphNP <> 0 Then BuildTableSection(3)
        End If
        If _calcState.Iterations <> 0 Then BuildSecondaryTable()
    End Sub

    ''' <summary>
    ''' An empty array returns 0. Under VB's default overflow checking, an Integer total that
    ''' overflows raises an exception.
    ''' </summary>
    Private Function SumValues(ByVal d() As Integer) As Integer
        Dim N As Integer : SumValues = 0
        N = d.Count
        For J As Integer = 0 To N - 1
            SumValues = SumValues + d(J)
        Next J
    End Function

    Private Sub ApplyCrossTabSettings()
        ' Reset comes first so options from an earlier use of _crossTab don't survive. The values
        ' that follow come from the first paragraph value of _dataRows entries 457, 453, 454 and
        ' 459.
        _crossTab.Reset()
        _crossTab.RowJustification = 0
        _crossTab.DFmt(1) = ValueFormatter.FormatCode(_dataRows(457).ParagraphValues(0), 0)
        _crossTab.ShowTables = 1
        _crossTab.TablesDisplayed = 1
        _crossTab.ColumnJustifyType = _dataRows(453).ParagraphValues(0)
        _crossTab.ColumnWidthType = _dataRows(454).ParagraphValues(0)
        _crossTab.CustomColumnWidthString = _dataRows(459).ParagraphValues(0)
        _crossTab.SplitColumnHeadings = 0
    End Sub
End Class
End Namespace
