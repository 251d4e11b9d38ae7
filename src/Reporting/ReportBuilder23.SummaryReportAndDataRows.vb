' Writes two tabular report sections from per-record analysis results, and does nothing for either
' when the record count exceeds ReportSettings.MaxRows. Each routine registers a section entry,
' sets the output width and resets the page line counter. It then loops over the records and
' reprints the title block and column headings whenever that counter is zero. Values are formatted
' through ValueFormatter with entries from _labels, and each section ends with section breaks. The
' routines share class fields such as _rowIndex2, _linesOnPage, _rowValues and _header, so each
' one resets the state it depends on before its loop.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    Private Sub WriteSummaryReport()
 Dim A As Integer
 Dim J As Integer
 If (_analysis.RecordCount <= ReportSettings.MaxRows) Then
  ' Width grows with the record count; for example, 40 records give 46.
  ReportSettings.PageLayout.OutputWidth = 6 + _analysis.RecordCount
  _linesOnPage = 0
  A = 8
  J = 8
  Call ReportPrinter.AddSectionEntry(A, J, _sectionCount, _sections)

  _header.FirstSectionTitle = 1
  For _rowIndex = 1 To _analysis.RecordCount
   ' Yields to the UI every tenth row so long reports stay responsive.
   If (_rowIndex Mod 10 = 0) Then Call ProgressReporter.DoEvents()
   '---------------------------------------------------
   ' Set Ordered data (ROI)
   '---------------------------------------------------
   If (_analysis.InputType = 1) Then _rowIndex2 = _rowIndex Else _rowIndex2 = _records(_rowIndex).Order
   ' A zero line count marks the start of a page, so the headings are written again before the
   ' row.
   If (_linesOnPage = 0) Then
    _header.TitleRuler = _rulers(9)
    Call ProgressReporter.DoEvents()
    Call ReportPrinter.WriteTitleBlock(_header)
    Call ReportPrinter.ApplyTabStops(_rulers(9), _header)
    Call ReportPrinter.ApplyFormatting(_header, 1, 1)
    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(654135), 0, _header)
    Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(166081), 0, StringTable.GetString(100926), 0, StringTable.GetString(958939), 0, StringTable.GetString(802546), 0, _header)
    Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(632602), 0, StringTable.GetString(958960), 0, StringTable.GetString(884549), 0, StringTable.GetString(912726), 0, StringTable.GetString(215447), 0, _header)
    Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _analysis.CensorName, 0, StringTable.GetString(912726), 0, StringTable.GetString(660732), 0, StringTable.GetString(660737), 0, StringTable.GetString(958979), 0, StringTable.GetString(958992), 0, _header)
    Call ReportPrinter.ApplyFormatting(_header, 0, 0)
   End If
   _linesOnPage = _linesOnPage + 1 'Increment the row counter for this page
   ' ReDim clears the previous row's values; slots 1 to 7 are filled and slot 0 is unused.
   ReDim _rowValues(8)
   _rowValues(1) = _records(_rowIndex2).Row
   _rowValues(2) = ValueFormatter.FormatValue(_records(_rowIndex2).Time, _labels(8))
   ' Records with Censor equal to 0 get a marker appended to their row label.
   If (_records(_rowIndex2).Censor = 0) Then _rowValues(1) = _rowValues(1) & StringTable.GetString(433444)
   _rowValues(3) = ValueFormatter.FormatValue(_records(_rowIndex2).H0, _labels(7))
   _rowValues(4) = ValueFormatter.FormatValue(_records(_rowIndex2).Xb, _labels(7))
   _rowValues(5) = ValueFormatter.FormatValue(_records(_rowIndex2).ExpXB, _labels(7))
   ' Column 6 is H0 times ExpXB and column 7 is Exp of its negative; for example, 0.5 and 2 give
   ' 1.0 and about 0.3679.
   _scaleFactor = _records(_rowIndex2).H0 * _records(_rowIndex2).ExpXB
   _rowValues(6) = ValueFormatter.FormatValue(_scaleFactor, _labels(7))
   _scaleFactor = Math.Exp(-_scaleFactor)
   _rowValues(7) = ValueFormatter.FormatValue(_scaleFactor, _labels(7))
   Call ReportPrinter.WriteRow(_rowValues(1), _numberFormat, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _header)
   ' Resetting the counter at the page limit makes the next row start a new page with fresh
   ' headings.
   If ((_linesOnPage = ReportSettings.PageLayout.PageLimit) Or (_rowIndex = _analysis.RecordCount)) Then _linesOnPage = 0
  Next _rowIndex
  Call ReportPrinter.WriteSectionBreaks(_header)
 End If
End Sub

''' <summary>
''' Prints one row per distinct Row1 value among records with positive DT, showing Time, S0, H0,
''' Alpha and one minus Alpha.
''' </summary>
Private Sub WriteDataRows()
 If (_analysis.RecordCount <= ReportSettings.MaxRows) Then
  Call ReportPrinter.AddSectionEntry(14, 14, _sectionCount, _sections)
  ReportSettings.PageLayout.OutputWidth = _randomSeed + 9
  _linesOnPage = 0
  ' _lengthLimit holds the Row1 of the last printed record, so resetting it to 0 lets the first
  ' qualifying record print.
  _lengthLimit = 0
  _header.FirstSectionTitle = 1
  For _rowIndex2 = 1 To _analysis.RecordCount
   ' Yields to the UI every fiftieth row.
   If (_rowIndex2 Mod 50 = 0) Then Call ProgressReporter.DoEvents()
   ReDim _rowValues(5)
   ' Skips records that repeat the previously printed Row1 or have DT of zero or less.
   If (_lengthLimit <> _records(_rowIndex2).Row1 And _records(_rowIndex2).DT > 0) Then
    If (_linesOnPage = 0) Then
     _header.TitleRuler = _rulers(6)
     Call ReportPrinter.WriteTitleBlock(_header)
     Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
     Call ReportPrinter.ApplyFormatting(_header, 1, 1)
     Call NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(867555))
     Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867555), 0, _header)
     Call ReportPrinter.WriteBlankLine(_header)
     Call ReportPrinter.ApplyTabStops(_rulers(15), _header)
     ' An extra heading row is written only when AddCovariate is 1.
     If (_analysis.AddCovariate = 1) Then
      Call ReportPrinter.ApplyFormatting(_header, 1, 0)
      Call ReportPrinter.WriteRow("", 0, StringTable.GetString(959005), 0, StringTable.GetString(959005), 0, "", 0, StringTable.GetString(959005), 0, _header)
      Call ReportPrinter.ApplyFormatting(_header, 1, 1)
     End If
     Call ReportPrinter.WriteRow("", 0, StringTable.GetString(632602), 0, StringTable.GetString(632602), 0, "", 0, StringTable.GetString(632602), 0, _header)
     Call ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(802546), 0, "", 0, StringTable.GetString(912726), 0, _header)
     Call ReportPrinter.WriteRow(StringTable.GetString(423290), 0, StringTable.GetString(215447), 0, StringTable.GetString(912726), 0, StringTable.GetString(576102), 0, StringTable.GetString(942393), 0, _header)
     Call ReportPrinter.ApplyFormatting(_header, 0, 0)
    End If
    _linesOnPage = _linesOnPage + 1 'Increment the row counter for this page
    _rowValues(1) = ValueFormatter.FormatValue(_records(_rowIndex2).Time, _labels(8))
    ' Negative values leave their column empty, because the ReDim above reset the slots.
    If (_records(_rowIndex2).S0 >= 0) Then _rowValues(2) = ValueFormatter.FormatValue(_records(_rowIndex2).S0, _labels(5))
    If (_records(_rowIndex2).H0 >= 0) Then _rowValues(3) = ValueFormatter.FormatValue(_records(_rowIndex2).H0, _labels(5))
    If (_records(_rowIndex2).Alpha >= 0) Then
     _rowValues(4) = ValueFormatter.FormatValue(_records(_rowIndex2).Alpha, _labels(5))
     ' The last column is the complement of Alpha; for example, 0.2 gives 0.8.
     _rowValues(5) = ValueFormatter.FormatValue(1 - _records(_rowIndex2).Alpha, _labels(5))
    End If
    Call ReportPrinter.WriteRow(_rowValues(1), _numberFormat, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _header)
    If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _analysis.RecordCount) Then _linesOnPage = 0
    ' Recording Row1 here means that only printed records affect the duplicate check.
    _lengthLimit = _records(_rowIndex2).Row1
   End If
  Next _rowIndex2
  Call ReportPrinter.WriteSectionBreaks(_header)
 End If
End Sub

End Class
End Namespace
