' Writes two report sections from `_model`. The first is a table with one row for each `_model.PD`
' entry, from 1 to `iPD`. The second is a single line of text built from the `Beta` coefficients
' and term labels. Both methods append a note to the notes box and register a section entry before
' printing. Both also share builder fields such as `_header`, `_rulers`, `_linesOnPage`,
' `_rowIndex` and `_accumulatedText`. The table reprints its title block and two header rows
' whenever `_linesOnPage` returns to zero.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

   Private Sub BuildDetailSection()
      NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164936))

      ' The output width grows with the row count, so `iPD` = 5 gives 12.
      ReportSettings.PageLayout.OutputWidth = 7 + _model.iPD
      _linesOnPage = 0
      ReportPrinter.AddSectionEntry(210, 210, _sectionCount, _sectionLists)
      _header.FirstSectionTitle = 1

      ' `_rowIndex` is a shared field, not a local, and `BuildFormattedNotes` also overwrites it.
      For _rowIndex = 1 To _model.iPD
         ' `_linesOnPage` is zero on the first row and after each page reset below, so every page
         ' starts with the title and both header rows.
         If _linesOnPage = 0 Then
            _header.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_header)
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, _header)
            ' Sets seven tab positions on ruler 13 to match the seven column pairs in the two
            ' header rows.
            ReportPrinter.SetRulerSixTabStops(_rulers(13), 7, 1 / 2, 3 / 2, 2.1, 2.6, 3.5, 3.6, 6, 0, 1, 1, 1, 1, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(13), _header)
            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
         End If
         _linesOnPage = _linesOnPage + 1

         ' `ReDim` without `Preserve` clears every slot each row, so columns left unset (5 or 7)
         ' print empty instead of carrying the previous row's value. Slot 0 is unused.
         ReDim _rowValues(7)
         ' With `Intercept` = 1, row 1 shows 0 and row 3 shows 2.
         _rowValues(1) = _rowIndex - _model.Mdl.Intercept
         If _model.PD(_rowIndex).Varin > 0 Then
            _rowValues(6) = _model.Mdl.Terms(_model.PD(_rowIndex).Varin).NameCase
            ' When the displayed index is 0, columns 3 and 4 are forced to "0" rather than read
            ' from `PD`.
            If _rowIndex - _model.Mdl.Intercept = 0 Then
               _rowValues(3) = "0" : _rowValues(4) = "0"
            Else
               _rowValues(3) = _model.PD(_rowIndex).NumTerms : _rowValues(4) = _model.PD(_rowIndex).MX
            End If
         Else
            _rowValues(6) = StringTable.GetString(387269) : _rowValues(3) = 1 : _rowValues(4) = 0
         End If

         ' Only non-1 actions fill column 7, using the term named by `VarOut`.
         If _model.PD(_rowIndex).Action = 1 Then
            _rowValues(2) = StringTable.GetString(521946)
         Else : _rowValues(2) = StringTable.GetString(951267) : _rowValues(7) = _model.Mdl.Terms(_model.PD(_rowIndex).VarOut).NameCase : End If
         ' When `SSTotal` is not positive, the R2 column stays blank.
         If _model.SSTotal > 0 Then
            _rowValues(5) = ValueFormatter.FormatValue(_model.PD(_rowIndex).R2, _model.Fmt(2))
         End If

         ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _sectionNumber, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _rowValues(5), 0, _rowValues(6), _sectionNumber, _rowValues(7), _sectionNumber, _header)

         ' Resets after `PageLimit` rows or at the last row. With `PageLimit` 20 and `iPD` 45,
         ' headers print before rows 1, 21 and 41.
         If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _model.iPD Then
            _linesOnPage = 0
            ReportPrinter.WriteBlankLine(_header)
         End If
      Next _rowIndex
   End Sub

   Private Sub BuildFormattedNotes()
      Dim S1 As String
      Dim RulerR As ReportTypes.RulerType
      Dim vfmt As Integer()
      Dim vwid As Double()

      _accumulatedText = ""
      ' Maps each position through `.i` to a term index. Index 0 writes `Beta` alone; the first
      ' nonzero index starts the text with value and label. Later terms are joined by one of two
      ' separators chosen by the sign of `Beta`, and negatives print as their absolute value. For
      ' example, 2.5 then −1.2 yields "2.5…x", then separator 1743 and "1.2…z".
      For _rowIndex2 = _model.Mdl.NoInt To _model.NAX
         With _model
            _rowIndex = .i(_rowIndex2)
            ' This assigns rather than appends, so a zero index reached after other terms restarts
            ' the text.
            If _rowIndex = 0 Then
               _accumulatedText = ValueFormatter.FormatValue(.Mat.Beta(_rowIndex), _numberFormat)
            ElseIf Len(_accumulatedText) = 0 Then
               _accumulatedText = ValueFormatter.FormatValue(.Mat.Beta(_rowIndex), _numberFormat) & StringTable.GetString(1082591) & .Mdl.XLab(_rowIndex)
            Else
               If .Mat.Beta(_rowIndex) >= 0 Then
                  _accumulatedText = _accumulatedText & StringTable.GetString(339469) & ValueFormatter.FormatValue(.Mat.Beta(_rowIndex), _numberFormat) & StringTable.GetString(1082591) & .Mdl.XLab(_rowIndex)
               Else
                  _accumulatedText = _accumulatedText & StringTable.GetString(1743) & ValueFormatter.FormatValue(Math.Abs(.Mat.Beta(_rowIndex)), _numberFormat) & StringTable.GetString(1082591) & .Mdl.XLab(_rowIndex)
               End If
            End If

         End With
      Next _rowIndex2

      S1 = StringTable.GetString(755540)
      NoteWriter.AppendText(_panelForm.RichTextBox_Notes, S1)
      ReportSettings.PageLayout.OutputWidth = 8
      ReportPrinter.AddSectionEntry(153, 173, _sectionCount, _sectionLists)
      _header.FirstSectionTitle = 1
      _header.TitleRuler = _rulers(2)

      _linesOnPage = 0
      ' Slot 0 of both arrays is zero. Slots 1–8 give the format and width for each column of the
      ' ruler built next.
      ReDim vfmt(8), vwid(8)
      vfmt(0) = 0
      vfmt(1) = _model.FmtV(0)
      vfmt(2) = _model.FmtV(1)
      vfmt(3) = _model.FmtV(10)
      vfmt(4) = _model.FmtV(2)
      vfmt(5) = _model.FmtV(12)
      vfmt(6) = _model.FmtV(8)
      vfmt(7) = _model.FmtV(0)
      vfmt(8) = _model.FmtV(8)

      vwid(0) = 0
      vwid(1) = 1 / 2
      vwid(2) = 9 / 5
      vwid(3) = 0.9
      vwid(4) = 9 / 10
      vwid(5) = 8 / 10
      vwid(6) = 7 / 10
      vwid(7) = 6 / 10
      vwid(8) = 7 / 10

      ReportPrinter.BuildRulerFromSpacing(RulerR, _sectionNumber, vwid, vfmt)
      ReportPrinter.WriteTitleBlock(_header)
      ReportPrinter.ApplyTabStops(_rulers(1), _header)
      ReportPrinter.ApplyFormatting(_header, 1, 1)
      ReportPrinter.WriteSectionTitle(S1, 0, _header)
      ReportPrinter.WriteBlankLine(_header)
      ' Prints a line containing the label at `YPos`, then the unformatted equation text from the
      ' loop above.
      ReportPrinter.WriteCells(StringTable.GetString(1166565) & _model.Mdl.VLab(_model.YPos) & StringTable.GetString(1166648), 0, _header)
      ReportPrinter.ApplyFormatting(_header, 0, 0)
      ReportPrinter.WriteCells(_accumulatedText, 0, _header)
      ReportPrinter.WriteSectionBreaks(_header)
      _accumulatedText = ""

   End Sub


End Class
End Namespace
