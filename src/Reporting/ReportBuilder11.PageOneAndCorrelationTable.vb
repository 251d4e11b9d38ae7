' Writes three report sections from a regression result held in class fields: a per-variable
' summary table, a per-observation matrix and a correlation matrix. Each method appends a note,
' registers a section entry and sets the output width before writing anything. BuildPageOne builds
' its own ruler and writes row by row through ReportPrinter. The other two methods reset and fill
' the shared _matrixPrint and pass a whole matrix to MatrixPrinter.PrintMatrix. The loop counters
' _rowIndex and _rowIndex2 are class fields, so each method overwrites whatever value they held
' before.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

  Private Sub BuildPageOne()
    Dim numberFormats() As Integer
    Dim colWidths() As Double
    Dim ruler As ReportTypes.RulerType
    Dim skipCount As Integer

    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(201097))

    ' The output width is 7 plus the count that RegressionSolver.GetCount returns for the MC
    ' variable labels, so it grows with that count.
    skipCount = RegressionSolver.GetCount(_regressionResult.MC, 1, _regressionResult.Mdl.XLab, _regressionResult.SkipChars)
    ReportSettings.PageLayout.OutputWidth = 7 + skipCount
    ReportPrinter.AddSectionEntry(144, 6, _sectionIndex, _sections)
    _lineCount = 0
    _header.FirstSectionTitle = 1
    ' numberFormats and colWidths are parallel arrays. Slot 0 is a zero-width placeholder, and
    ' slots 1 to 8 define eight columns. Slots 3 and 4 use FmtV(5) and FmtV(9), which pair with
    ' the Fmt(5) and Fmt(9) used for the mean and the column 4 value below.
    ReDim numberFormats(8)
    numberFormats(0) = 0
    numberFormats(1) = _regressionResult.FmtV(0)
    numberFormats(2) = _regressionResult.FmtV(0)
    numberFormats(3) = _regressionResult.FmtV(5)
    numberFormats(4) = _regressionResult.FmtV(9)
    numberFormats(5) = _regressionResult.FmtV(0)
    numberFormats(6) = _regressionResult.FmtV(0)
    numberFormats(7) = _regressionResult.FmtV(0)
    numberFormats(8) = _regressionResult.FmtV(0)
    ReDim colWidths(8)
    colWidths(0) = 0.0#
    colWidths(1) = 0.5#
    colWidths(2) = 2.0#
    colWidths(3) = 1.1#
    colWidths(4) = 1.1#
    colWidths(5) = 1.1#
    colWidths(6) = 1.1#
    colWidths(7) = 0.9#
    colWidths(8) = 0.7#
    ReportPrinter.BuildRulerFromSpacing(ruler, _zeroIndex, colWidths, numberFormats)
    For _rowIndex = 1 To _regressionResult.MC
      ' The array is reallocated for every variable so that no value from the previous row carries
      ' over. Only slots 1 to 6 are filled.
      ReDim _rowValues(6)
      ' _lineCount is 0 on the first row and again after a page break resets it, so the title
      ' block and the column headings repeat at the top of each page.
      If _lineCount = 0 Then
        _header.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_header)
        ReportPrinter.ApplyTabStops(_rulers(1), _header)
        ReportPrinter.ApplyFormatting(_header, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _header)
        ReportPrinter.ApplyTabStops(ruler, _header)

        ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _header)
        ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _header)
        ReportPrinter.ApplyFormatting(_header, 0, 0)
      End If

      _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
      _rowValues(2) = _regressionResult.N
      _rowValues(3) = ValueFormatter.FormatValue(_regressionResult.Mat.Mean(_rowIndex), _regressionResult.Fmt(5))
      ' IR and IC give this variable's position in Mat.AX. The value read there is the diagonal
      ' entry used for the column 4 figure.
      _auxRow = _regressionResult.IR(_rowIndex, _rowIndex)
      _auxColumn = _regressionResult.IC(_rowIndex, _rowIndex)
      ' Only a positive entry with N above 1 yields sqrt(AX/(N-1)). For example, AX = 18 and N =
      ' 10 give sqrt(2), about 1.414. Any other case stores the fixed value -1.7E+308, which
      ' WriteCellRow then receives in place of a number.
      If _regressionResult.Mat.AX(_auxRow, _auxColumn) > 0.0# And _regressionResult.N > 1 Then
        _rowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_regressionResult.Mat.AX(_auxRow, _auxColumn) / (_regressionResult.N - 1))), _regressionResult.Fmt(9))
      Else
        _rowValues(4) = -1.7E+308
      End If
      _rowValues(5) = _regressionResult.Mat.MinHold(_rowIndex)
      _rowValues(6) = _regressionResult.Mat.MaxHold(_rowIndex)
      ReportPrinter.WriteCellRow(6, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
      _lineCount = _lineCount + 1
      ' A break is inserted only when the page limit has been reached and rows remain, so no break
      ' follows the last variable. Resetting _lineCount makes the next row rewrite the headings.
      If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _rowIndex < _regressionResult.MC Then
        _lineCount = 0
        ReportPrinter.InsertPageBreakIfNeeded(_header)
      End If
    Next
    ReportPrinter.WriteSectionBreaks(_header)
  End Sub

  Private Sub PrintRowReport()
    Dim ruler As ReportTypes.RulerType
    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164833))
    ' The note is appended before this check, so it still appears when the section is skipped
    ' because Nobs exceeds MaxRows.
    If _regressionResult.Nobs > ReportSettings.MaxRows Then
      Exit Sub
    End If
    ReportPrinter.AddSectionEntry(155, 115, _sectionIndex, _sections)
    ReportSettings.PageLayout.OutputWidth = 4 + _regressionResult.Nobs
    MatrixPrinter.ResetPrintType(_matrixPrint)
    _matrixPrint.Page = _header.Ptt
    _matrixPrint.SectionTitle = StringTable.GetString(1164864)

    _matrixPrint.Dbl = _zeroIndex
    ' ColFormat slots 1 to 6 all receive Fmt(1), although MaxColumns is set to 5 further down.
    For _rowIndex = 1 To 6
      _matrixPrint.ColFormat(_rowIndex) = _regressionResult.Fmt(1)
    Next
    _matrixPrint.NumHeaders = 2
    _matrixPrint.BoldHeaders = -1
    _matrixPrint.UnderlineHeaders = -1
    _matrixPrint.MatFormat = 1
    _matrixPrint.NumRows = _regressionResult.Nobs
    ' The column count is NAX1 minus NoInt, so it drops by NoInt.
    _matrixPrint.NumColumns = _regressionResult.NAX1 - _regressionResult.Mdl.NoInt
    _matrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
    ProgressReporter.DoEvents()
    _matrixPrint.MaxColumns = 5
    ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 3.0#, 4.25, 5.5, 6.75, 7.0#, 0, 1, 1, 1, 1, 1, 1)
    _matrixPrint.LabelRuler = ruler
    _matrixPrint.DataRuler = ruler

    _matrixPrint.CornerText2 = StringTable.GetString(553675)
    ' Row labels are the absolute values of RowUsed, so a negative entry prints without its sign;
    ' for example, -12 becomes "12".
    ReDim _labels(_regressionResult.Nobs)
    For _rowIndex = 1 To _regressionResult.Nobs
      _labels(_rowIndex) = Format$(Math.Abs(_regressionResult.A.RowUsed(_rowIndex)))
    Next
    ReDim _columnLabels(_regressionResult.NAX1)
    ReDim _indexLabels(_regressionResult.NAX1)
    ' Entries 1 to NAX are mapped through i() to pick their labels. The arrays are sized to NAX1,
    ' so the slot at NAX1 exists and receives a fixed string label after the loop.
    For _rowIndex2 = 1 To _regressionResult.NAX
      _rowIndex = _regressionResult.i(_rowIndex2)
      _columnLabels(_rowIndex2) = _regressionResult.Mdl.XLab1(_rowIndex)
      _indexLabels(_rowIndex2) = _regressionResult.Mdl.XLab2(_rowIndex)
    Next
    _columnLabels(_regressionResult.NAX1) = StringTable.GetString(387269)

    MatrixPrinter.PrintMatrix(0, _matrixPrint, _dataMatrix, _labels, _indexLabels, _columnLabels, _header)
    ReportPrinter.WriteBlankLine(_header)
  End Sub

  Private Sub PrintCorrelationTable()
    Dim ruler As ReportTypes.RulerType
    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(625506))
    ReportPrinter.AddSectionEntry(156, 12, _sectionIndex, _sections)
    ReportSettings.PageLayout.OutputWidth = 4 + _regressionResult.MC
    MatrixPrinter.ResetPrintType(_matrixPrint)
    _matrixPrint.Page = _header.Ptt
    _matrixPrint.SectionTitle = StringTable.GetString(607769)
    _matrixPrint.SkipBlankLineAfterTitle = 1

    _matrixPrint.Dbl = _zeroIndex
    _matrixPrint.MaxColumns = 4
    ' Only the first four column formats are set here, matching MaxColumns, and each gets Fmt(2).
    For _rowIndex = 1 To _matrixPrint.MaxColumns
      _matrixPrint.ColFormat(_rowIndex) = _regressionResult.Fmt(2)
    Next
    _matrixPrint.NumHeaders = 2
    _matrixPrint.BoldHeaders = -1
    _matrixPrint.UnderlineHeaders = -1
    _matrixPrint.MatFormat = 0
    _matrixPrint.NumRows = _regressionResult.MC
    _matrixPrint.NumColumns = _regressionResult.MC
    _matrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
    ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.0#, 4.25, 5.5, 6.75, 7.0#, 7.5, 0, 1, 1, 1, 1, 1, 1)
    _matrixPrint.LabelRuler = ruler
    _matrixPrint.DataRuler = ruler

    ' Mat.Corr is printed as an MC by MC grid. XLab supplies the row labels, and XLab2 and XLab1
    ' fill the same argument positions that the index and column labels take in PrintRowReport.
    MatrixPrinter.PrintMatrix(0, _matrixPrint, _regressionResult.Mat.Corr, _regressionResult.Mdl.XLab, _regressionResult.Mdl.XLab2, _regressionResult.Mdl.XLab1, _header)
    ReportPrinter.WriteSectionBreaks(_header)
  End Sub

End Class
End Namespace
