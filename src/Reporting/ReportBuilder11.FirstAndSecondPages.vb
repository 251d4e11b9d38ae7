' Writes two report pages from the regression figures in _regressionResult: first a variance table
' with model, error and total rows, then a table setting the Press figures beside the matching
' residual figures. Each page runs in the same order: it appends a note, registers a section
' entry, sets the output width and builds a nine-column ruler from width and FmtV arrays. It then
' writes the title block with _rulers(2) and the section title with _rulers(1), and switches to
' the page's own ruler for its header and data rows. Both pages share _header, _sections,
' _sectionIndex, _rulers and _zeroIndex, and each tab-stop call governs the rows written after it.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

  Private Sub BuildFirstPage()

    Dim Ruler As ReportTypes.RulerType

    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164092))
    ReportSettings.PageLayout.OutputWidth = 12
    ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sections)
    _header.FirstSectionTitle = 1

    ' Entry i of Wds and Hts gives the width factor and the FmtV value for column i; index 0 stays
    ' zero on both pages.
    Dim Hts(8) As Integer
    Dim Wds(8) As Double

    Hts(0) = 0 : Wds(0) = 0
    Hts(1) = _regressionResult.FmtV(0) : Wds(1) = 0.5
    Hts(2) = _regressionResult.FmtV(0) : Wds(2) = 1.4
    Hts(3) = _regressionResult.FmtV(2) : Wds(3) = 0.8
    Hts(4) = _regressionResult.FmtV(6) : Wds(4) = 1
    Hts(5) = _regressionResult.FmtV(6) : Wds(5) = 1
    Hts(6) = _regressionResult.FmtV(12) : Wds(6) = 0.8
    Hts(7) = _regressionResult.FmtV(8) : Wds(7) = 0.7
    Hts(8) = _regressionResult.FmtV(8) : Wds(8) = 0.7

    ReportPrinter.BuildRulerFromSpacing(Ruler, _zeroIndex, Wds, Hts)
    ' The title ruler must be set before WriteTitleBlock reads _header.
    _header.TitleRuler = _rulers(2)
    ReportPrinter.WriteTitleBlock(_header)

    ReportPrinter.ApplyTabStops(_rulers(1), _header)
    ReportPrinter.ApplyFormatting(_header, 1, 1)
    ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _header)

    ' From here the page's own ruler sets the tab stops, so the two header rows and the data rows
    ' line up on its columns.
    ReportPrinter.ApplyTabStops(Ruler, _header)
    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _header)
    ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(650404), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(37189) & _regressionResult.AlphaTestsStr & StringTable.GetString(920129), 0, _header)
    ReportPrinter.ApplyFormatting(_header, 0, 0)

    ' ReDim clears any earlier contents; only index 3 is used below, as scratch for the R-square
    ' column.
    ReDim _rowValues(8)
    ' The intercept row is written only when NoInt is 0, so its df of 1 - NoInt is then always 1.
    If _regressionResult.Mdl.NoInt = 0 Then
      ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _regressionResult.Mdl.NoInt, _zeroIndex, "", 0, ValueFormatter.FormatValue(_regressionResult.SSMean, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSMean, _regressionResult.Fmt(6)), _zeroIndex, _header)
    End If
    ' BetaValue starts at the same -1.7E+308 sentinel that FRatio is tested against, and the
    ' sentinel is what gets formatted when FRatio is missing or DFe is not positive.
    BetaValue = -1.7E+308
    If _regressionResult.FRatio <> -1.7E+308 Then
      _maximumX = _regressionResult.NAX : _dfeValue = _regressionResult.DFe
      ' The continuations make this one statement, so both assignments run only when DFe > 0. The
      ' critical value is taken at 1 - AlphaTests on NAX and DFe degrees of freedom. BetaValue is
      ' then 1 minus NoncentralFDist at that point, with noncentrality NAX * FRatio; NAX = 3 and
      ' FRatio = 4 give 12.
      If _dfeValue > 0 Then _
      _criticalValue = NormalDistribution.FRat(1 - _regressionResult.AlphaTests, _maximumX, _dfeValue) : _
      BetaValue = 1 - NormalDistribution.NoncentralFDist(_criticalValue, _maximumX, _dfeValue, _maximumX * _regressionResult.FRatio)
    End If
    ' A negative RSquare leaves the column blank.
    If _regressionResult.RSquare >= 0 Then
      _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.RSquare, _regressionResult.Fmt(2))
    Else
      _rowValues(3) = ""
    End If
    ReportPrinter.WriteRow(_labels2(19), 0, _regressionResult.NAX, _zeroIndex, _rowValues(3), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSModel, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSModel, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.FRatio, _regressionResult.Fmt(12)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.FFProb, _regressionResult.Fmt(8)), _zeroIndex, ValueFormatter.FormatValue(BetaValue, _regressionResult.Fmt(8)), _zeroIndex, _header)
    ' The error row shows 1 - RSquare, so RSquare 0.82 prints 0.18.
    If _regressionResult.RSquare >= 0 Then
      _rowValues(3) = ValueFormatter.FormatValue(1 - _regressionResult.RSquare, _regressionResult.Fmt(2))
    Else
      _rowValues(3) = ""
    End If
    ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _regressionResult.DFe, _zeroIndex, _rowValues(3), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSError, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSError, _regressionResult.Fmt(6)), _zeroIndex, _header)
    If _regressionResult.Mdl.NoInt = 0 Then
      _rowValues(3) = StringTable.GetString(851282)
    Else
      _rowValues(3) = StringTable.GetString(553682)
    End If
    ' Total df is N + NoInt - 1: N = 20 gives 19 with an intercept (NoInt 0) and 20 without it.
    ' The label was chosen just above, and the proportion column is fixed at 1.
    ReportPrinter.WriteRow(_rowValues(3), 0, _regressionResult.N + _regressionResult.Mdl.NoInt - 1, _zeroIndex, ValueFormatter.FormatValue(1, _regressionResult.Fmt(2)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSTotal, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.MSTotal, _regressionResult.Fmt(6)), _zeroIndex, _header)
    ReportPrinter.WriteSectionBreaks(_header)

  End Sub

  Private Sub BuildSecondPage()

    Dim Width As Integer
    Dim Ruler As ReportTypes.RulerType

    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164133))
    ReportPrinter.AddSectionEntry(32, 32, _sectionIndex, _sections)
    ReportSettings.PageLayout.OutputWidth = 9
    _header.FirstSectionTitle = 1

    ' If either FmtV(2) or FmtV(6) is 0, columns 2 and 3 get 0; otherwise they get the larger of
    ' the two, so 4 and 6 give 6.
    If _regressionResult.FmtV(6) = 0 Or _regressionResult.FmtV(2) = 0 Then
      Width = 0
    Else
      Width = MathHelper.Max(_regressionResult.FmtV(2), _regressionResult.FmtV(6))
    End If

    Dim Hts(8) As Integer
    Dim Wds(8) As Double

    Hts(0) = 0 : Wds(0) = 0
    Hts(1) = _regressionResult.FmtV(0) : Wds(1) = 0.5
    Hts(2) = Width : Wds(2) = 2.8
    Hts(3) = Width : Wds(3) = 1.1
    Hts(4) = _regressionResult.FmtV(0) : Wds(4) = 0.7
    Hts(5) = _regressionResult.FmtV(0) : Wds(5) = 0.7
    Hts(6) = _regressionResult.FmtV(0) : Wds(6) = 0.7
    Hts(7) = _regressionResult.FmtV(0) : Wds(7) = 0.7
    Hts(8) = _regressionResult.FmtV(0) : Wds(8) = 1

    ReportPrinter.BuildRulerFromSpacing(Ruler, _zeroIndex, Wds, Hts)
    _header.TitleRuler = _rulers(2)
    ReportPrinter.WriteTitleBlock(_header)

    ReportPrinter.ApplyTabStops(_rulers(1), _header)
    ReportPrinter.ApplyFormatting(_header, 1, 1)
    ReportPrinter.WriteSectionTitle(StringTable.GetString(1164158), 0, _header)

    ReportPrinter.ApplyTabStops(Ruler, _header)
    ' Three header lines are written before ApplyFormatting(_header, 0, 0) restores normal text
    ' for the data rows.
    ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _header)
    ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _header)
    ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _header)
    ReportPrinter.ApplyFormatting(_header, 0, 0)

    ' Each row sets a Press figure beside its fit counterpart: Press with SSError, PressAbs with
    ' SumAbsResid, and PressR2 with RSquare.
    ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_regressionResult.Press, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SSError, _regressionResult.Fmt(6)), _zeroIndex, _header)
    ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_regressionResult.PressAbs, _regressionResult.Fmt(6)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.SumAbsResid, _regressionResult.Fmt(6)), _zeroIndex, _header)
    ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(_regressionResult.PressR2, _regressionResult.Fmt(2)), _zeroIndex, ValueFormatter.FormatValue(_regressionResult.RSquare, _regressionResult.Fmt(2)), _zeroIndex, _header)
    ' This page ends with a blank line, while the first ends with WriteSectionBreaks.
    ReportPrinter.WriteBlankLine(_header)

  End Sub

End Class
End Namespace
