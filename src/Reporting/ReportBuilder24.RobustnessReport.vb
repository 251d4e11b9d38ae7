' Builds two tabular report sections from fitted model results: one row per coefficient with
' t-test power and a significance label, and one row per robustness iteration. Both methods follow
' the same pattern: register the section, set up a ruler of column tab stops, then loop over rows.
' Each loop reprints the title block and column headings whenever the shared _linesOnPage counter
' is zero. It also resets that counter when the current page reaches the page limit, so headings
' repeat on the next page. Row text is staged in the shared _rowValues field before it is handed
' to ReportPrinter.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

    Private Sub BuildReport()

        Dim RulerList() As Integer
        Dim RList() As Double
        Dim RRule As ReportTypes.RulerType
        '-----------------------------------------------------------------------------------------------------------  

        Dim TitleText As String = StringTable.GetString(1165030)
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, TitleText)

        ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset

        _linesOnPage = 0

        ' Later calls read _modelResults.df, so the power calculation below uses DFe as its
        ' degrees of freedom.
        _modelResults.df = _modelResults.DFe

        ' Registers this section in _sectionLists before any output is written for it.
        ReportPrinter.AddSectionEntry(145, 13, _sectionIndex, _sectionLists)

        _betaNote = ""
        _header.FirstSectionTitle = 1

        ' Each width comes from the same FmtV index as the Fmt index used for that column at
        ' 89–95. Column 2 uses FmtV(1) and Fmt(1), column 3 uses FmtV(10) and Fmt(10), and so on.
        ' Change both together.
        ReDim RulerList(8) 'to calculate lengths of underlining.   
        RulerList(0) = 0 'Start with a notional 0 tab
        RulerList(1) = _modelResults.FmtV(0)
        RulerList(2) = _modelResults.FmtV(1)
        RulerList(3) = _modelResults.FmtV(10)
        RulerList(4) = _modelResults.FmtV(2)
        RulerList(5) = _modelResults.FmtV(12)
        RulerList(6) = _modelResults.FmtV(8)
        RulerList(7) = _modelResults.FmtV(0)
        RulerList(8) = _modelResults.FmtV(8)

        ' These are relative spacing factors for the eight columns; slot 0 pairs with the notional
        ' 0 tab.
        ReDim RList(8)
        RList(0) = 0 'for the 0 tab
        RList(1) = 0.5
        RList(2) = 1.8
        RList(3) = 0.9
        RList(4) = 0.9
        RList(5) = 0.8
        RList(6) = 0.7
        RList(7) = 0.6
        RList(8) = 0.7

        ' RRule is the ruler applied at 61 to the three heading rows and to every data row.
        ReportPrinter.BuildRulerFromSpacing(RRule, DecimalPlaces, RList, RulerList)

        ' LoopIndex runs from Mdl.NoInt to NAX and is mapped through i() to the coefficient row.
        ' For example, NoInt = 1 and NAX = 3 print rows i(1), i(2), i(3). If NoInt exceeds NAX,
        ' nothing is written.
        For LoopIndex = _modelResults.Mdl.NoInt To _modelResults.NAX
            _rowIndex = _modelResults.i(LoopIndex)
            ' A zero line count means this is either the first row or the first row after the page
            ' reset at 101, so the title and three heading rows are written again.
            If _linesOnPage = 0 Then
                _header.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteSectionTitle(TitleText, 0, _header)

                ReportPrinter.WriteBlankLine(_header)

                ReportPrinter.ApplyTabStops(RRule, _header)

                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(1165093), 0, StringTable.GetString(899368), 0, "", 0, StringTable.GetString(800326), 0, StringTable.GetString(797452), 0, _header)

                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(1165112), 0, StringTable.GetString(899391), 0, StringTable.GetString(799954), 0, StringTable.GetString(1164498), 0, StringTable.GetString(1165121), 0, _header)

                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(821983), 0, StringTable.GetString(899426), 0, StringTable.GetString(799963), 0, _modelResults.AlphaTestsStr & StringTable.GetString(898819), 0, StringTable.GetString(898812) & _modelResults.AlphaTestsStr & StringTable.GetString(29085), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If

            _linesOnPage = _linesOnPage + 1
            _alphaLabel = ""

            ' When TvBeta holds -1.7E+308, power is not computed. _power is given that same value
            ' and the significance label stays empty.
            If _modelResults.Mat.TvBeta(_rowIndex) <> -1.7E+308 Then
                _power = NormalDistribution.TTestPower(0, _modelResults.Mat.TvBeta(_rowIndex), _modelResults.df, _modelResults.AlphaTests)

                ' The comparison is inclusive. With AlphaTests = 0.05, both p = 0.03 and p = 0.05
                ' get the first label.
                If _modelResults.Mat.TpBeta(_rowIndex) <= _modelResults.AlphaTests Then
                    _alphaLabel = StringTable.GetString(199614)
                Else
                    _alphaLabel = StringTable.GetString(199621)
                End If
            Else
                _power = -1.7E+308
            End If

            ' ReDim clears the previous row's values. Slot 0 stays unused and slots 1–8 are the
            ' eight cells written at 97.
            ReDim _rowValues(8)

            _rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.Beta(_rowIndex), _modelResults.Fmt(1))
            _rowValues(3) = ValueFormatter.FormatValue(_modelResults.Mat.SeBeta(_rowIndex), _modelResults.Fmt(10))
            _rowValues(4) = ValueFormatter.FormatValue(_modelResults.Mat.StdBeta(_rowIndex), _modelResults.Fmt(2))
            _rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.TvBeta(_rowIndex), _modelResults.Fmt(12))
            _rowValues(6) = ValueFormatter.FormatValue(_modelResults.Mat.TpBeta(_rowIndex), _modelResults.Fmt(8))
            _rowValues(7) = _alphaLabel
            _rowValues(8) = ValueFormatter.FormatValue(_power, _modelResults.Fmt(8))

            ReportPrinter.WriteCellRow(8, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

            ' The last row also triggers section breaks, so the section closes even when the page
            ' limit is never reached.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or LoopIndex = _modelResults.NAX Then
                ReportPrinter.WriteSectionBreaks(_header)
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If

        Next LoopIndex

    End Sub

    Private Sub BuildRobustnessReport()

        Dim RulerList() As Integer
        Dim RList() As Double
        Dim RRule As ReportTypes.RulerType
        '--------------------------------------------------------------------------------

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1165136))
        ' The output width grows with the iteration count rather than with a fixed column offset.
        ReportSettings.PageLayout.OutputWidth = 7 + _modelResults.Rob.iter
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(8, 3, _sectionIndex, _sectionLists)
        _header.FirstSectionTitle = 1
        ReDim RulerList(8) 'to calculate lengths of underlining.   
        RulerList(0) = 0 'Start with a notional 0 tab
        RulerList(1) = _modelResults.FmtV(0)
        RulerList(2) = _modelResults.FmtV(12)
        RulerList(3) = _modelResults.FmtV(14)
        RulerList(4) = _modelResults.FmtV(14)
        RulerList(5) = _modelResults.FmtV(14)
        RulerList(6) = _modelResults.FmtV(14)
        RulerList(7) = _modelResults.FmtV(0)
        RulerList(8) = _modelResults.FmtV(0)

        ReDim RList(8)
        RList(0) = 0
        RList(1) = 0.5
        RList(2) = 2
        RList(3) = 1
        RList(4) = 1
        RList(5) = 1.1
        RList(6) = 1
        RList(7) = 0.5
        RList(8) = 0.5

        ' The tab positions are literal values, so changing the Fmt widths used below does not
        ' move these columns.
        ReportPrinter.SetRulerSixTabStops(RRule, 7, 0.5, 2, 2.25, 3.5, 4.75, 6, 7.25, 0, 1, 0, 0, 0, 0, 0)

        ' Rows are iterations 0 to iter − 1. When iter is 0, no heading or rows are printed and
        ' _linesOnPage stays zero.
        For _rowIndex = 0 To _modelResults.Rob.iter - 1
            If _linesOnPage = 0 Then
                _header.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1165183), 0, _header)
                ReportPrinter.ApplyTabStops(RRule, _header)
                ReportPrinter.WriteCells(StringTable.GetString(841897), 0, StringTable.GetString(841908), 0, StringTable.GetString(1165246), 0, _header)

                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(1165410), 0, StringTable.GetString(1165433), 0, StringTable.GetString(1165442), 0, StringTable.GetString(1165451), 0, StringTable.GetString(1165460), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If

            _linesOnPage = _linesOnPage + 1
            ReDim _rowValues(6)
            ' The zero-based iteration number is printed as the first cell.
            _rowValues(1) = _rowIndex
            _rowValues(2) = ValueFormatter.FormatValue(_modelResults.Rob.MaxChange(_rowIndex), _modelResults.Fmt(12))
            _rowValues(3) = ValueFormatter.FormatValue(_modelResults.Rob.R25(_rowIndex), _modelResults.Fmt(14))
            _rowValues(4) = ValueFormatter.FormatValue(_modelResults.Rob.R50(_rowIndex), _modelResults.Fmt(14))
            _rowValues(5) = ValueFormatter.FormatValue(_modelResults.Rob.R75(_rowIndex), _modelResults.Fmt(14))
            _rowValues(6) = ValueFormatter.FormatValue(_modelResults.Rob.R100(_rowIndex), _modelResults.Fmt(14))
            ' Every cell is passed the same DecimalPlaces value.
            ReportPrinter.WriteRow(_rowValues(1), DecimalPlaces, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _rowValues(5), DecimalPlaces, _rowValues(6), DecimalPlaces, _header)
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _modelResults.Rob.iter Then
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next _rowIndex
        ' A closing blank line is written only when rows were printed after the last page reset.
        If _linesOnPage <> 0 Then ReportPrinter.WriteBlankLine(_header)
    End Sub

    Private Sub Unused()
    End Sub


End Class
End Namespace
