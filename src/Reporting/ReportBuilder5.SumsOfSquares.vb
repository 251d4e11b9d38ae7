' Each of the two methods writes one table section into the report. It posts a note to the panel's
' notes box, registers a section entry and builds a column ruler from per-column width weights and
' format codes. It then writes one row per model item, in the order held by the model's i array.
' Both methods share class fields (_linesOnPage, _header, _rulers, _rowValues, _rowIndex,
' _rowIndex2) and rewrite the heading block whenever _linesOnPage is zero, which happens before
' the first row and after each section break.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

	Private Sub BuildSecondaryReport()
		Dim FieldsV As ReportTypes.RulerType

		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(865285))

		ReportSettings.PageLayout.OutputWidth = 8 + _baseOffset
		' Starting at zero makes the first loop pass write the title block and column headings
		' before any data row.
		_linesOnPage = 0

		ReportPrinter.AddSectionEntry(30, 5, _sectionCount, _sectionLists)
		_header.FirstSectionTitle = 1 ' Always show section title here.
		' Index 0 of this array and of _CWs is filler that the ruler builder receives but that no
		' column uses. Entries 1–8 pair a format code from FmtV with a width weight. Columns 2–6
		' use FmtV(2), and columns 1, 7 and 8 use FmtV(0).
		Dim _FmtOrig(8) As Integer
		_FmtOrig(0) = 0 'JIC

		_FmtOrig(1) = _model.FmtV(0)
		_FmtOrig(2) = _model.FmtV(2)
		_FmtOrig(3) = _model.FmtV(2)
		_FmtOrig(4) = _model.FmtV(2)
		_FmtOrig(5) = _model.FmtV(2)
		_FmtOrig(6) = _model.FmtV(2)
		_FmtOrig(7) = _model.FmtV(0)
		_FmtOrig(8) = _model.FmtV(0)
		' These are relative weights. Column 2 is the widest at 2.0, column 1 is the narrowest at
		' 0.5, and columns 7–8 are 0.7.
		Dim _CWs(8) As Double
		_CWs(0) = 0
		_CWs(1) = 0.5
		_CWs(2) = 2.0
		_CWs(3) = 1.0
		_CWs(4) = 1.0
		_CWs(5) = 1.0
		_CWs(6) = 1.0
		_CWs(7) = 0.7
		_CWs(8) = 0.7
		ReportPrinter.BuildRulerFromSpacing(FieldsV, _sectionNumber, _CWs, _FmtOrig)

      ' _rowIndex2 is only a position from 1 to Nax, and _model.i maps it to the item shown. If
      ' Nax is below 1, the loop never runs and no headings are written.
      For _rowIndex2 = 1 To _model.Nax
         _rowIndex = _model.i(_rowIndex2)

         ' The heading block sets the title ruler, writes the title, switches to the section's own
         ' ruler for the five heading rows, and then turns formatting off for the data rows.
         If _linesOnPage = 0 Then
          _header.TitleRuler = _rulers(2)
          ReportPrinter.WriteTitleBlock(_header)
          ReportPrinter.ApplyTabStops(_rulers(1), _header)
          ReportPrinter.ApplyFormatting(_header, 1, 1)
          ReportPrinter.WriteSectionTitle(StringTable.GetString(1163431), 0, _header)
          ReportPrinter.ApplyTabStops(FieldsV, _header)
          ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(340985), 0, _
           StringTable.GetString(1163477), 0, StringTable.GetString(50054), 0, "", 0, "", 0, _header)
          ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163500), 0, _
           StringTable.GetString(1163523), 0, StringTable.GetString(1163550), 0, StringTable.GetString(650404), 0, StringTable.GetString(1163573), 0, _header)
          ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163594), 0, _
           StringTable.GetString(863256), 0, StringTable.GetString(1163617), 0, StringTable.GetString(1163638), 0, StringTable.GetString(1163659), 0, _header)
          ReportPrinter.WriteRow(StringTable.GetString(1163682), 0, StringTable.GetString(1163709), 0, _
           StringTable.GetString(1163730), 0, StringTable.GetString(1163749), 0, StringTable.GetString(1163762), 0, StringTable.GetString(1163777), 0, _header)
          ReportPrinter.WriteRow(StringTable.GetString(1163792), 0, StringTable.GetString(1163819), 0, _
           StringTable.GetString(1163842), 0, StringTable.GetString(830514), 0, StringTable.GetString(831695), 0, StringTable.GetString(1163853), 0, _header)
          ReportPrinter.ApplyFormatting(_header, 0, 0)
        End If

         _linesOnPage = _linesOnPage + 1
         ' ReDim without Preserve creates a fresh array each row. When SSTotal is not positive,
         ' cells 3 and 4 therefore stay empty instead of showing the previous row's text. Slot 0
         ' is never filled.
         ReDim _rowValues(6)
         _rowValues(1) = _model.Mdl.XLab(_rowIndex)
         _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex), _model.Fmt(2))
         ' The guard prevents division by a zero or negative total. For example, IncSeqSS of 12
         ' with SSTotal of 48 prints 0.25.
         If _model.SSTotal > 0.0 Then
           _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.IncSeqSS(_rowIndex) / _model.SSTotal, _model.Fmt(2))
           _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.LastSS(_rowIndex) / _model.SSTotal, _model.Fmt(2))
        End If
        _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.Smpr2(_rowIndex), _model.Fmt(2))
        ' PartialCorr is squared before printing, so 0.5 prints as 0.25 and -0.5 also prints as
        ' 0.25.
        _rowValues(6) = ValueFormatter.FormatValue(Math.Pow(_model.Mat.PartialCorr(_rowIndex), 2), _model.Fmt(2))
        ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, _sectionNumber, _header)

         ' A break is written when the current page reaches the page limit or after the last item.
         ' Resetting _linesOnPage then makes the next row, if any, repeat the headings.
         If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.Nax Then
          _linesOnPage = 0
          ReportPrinter.WriteSectionBreaks(_header)
          ReportPrinter.InsertPageBreakIfNeeded(_header)
        End If
     Next
	End Sub

	Private Sub BuildReportPage()
		Dim FieldsV As ReportTypes.RulerType

      NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1163874))

		ReportSettings.PageLayout.OutputWidth = 8 + _baseOffset
		_linesOnPage = 0

			' This section has its own entry arguments and uses FmtV(6) for columns 2–4. Only
			' columns 5–6 keep FmtV(2).
			ReportPrinter.AddSectionEntry(34, 63, _sectionCount, _sectionLists)
			_header.FirstSectionTitle = 1 ' Always show section title here.
			Dim _FmtOrig(8) As Integer
			_FmtOrig(0) = 0 'JIC

         _FmtOrig(1) = _model.FmtV(0)
			_FmtOrig(2) = _model.FmtV(6)
			_FmtOrig(3) = _model.FmtV(6)
			_FmtOrig(4) = _model.FmtV(6)
			_FmtOrig(5) = _model.FmtV(2)
			_FmtOrig(6) = _model.FmtV(2)
			_FmtOrig(7) = _model.FmtV(0)
			_FmtOrig(8) = _model.FmtV(0)
			Dim _CWs(8) As Double
			_CWs(0) = 0
			_CWs(1) = 0.5
			_CWs(2) = 2.0
			_CWs(3) = 1.0
			' Columns 4–6 are narrower here than in BuildSecondaryReport.
			_CWs(4) = 0.9
			_CWs(5) = 0.85
			_CWs(6) = 0.85
			_CWs(7) = 0.7
			_CWs(8) = 0.7
			ReportPrinter.BuildRulerFromSpacing(FieldsV, _sectionNumber, _CWs, _FmtOrig)

         For _rowIndex2 = 1 To _model.Nax
            _rowIndex = _model.i(_rowIndex2)

            If _linesOnPage = 0 Then
             _header.TitleRuler = _rulers(2)
             ReportPrinter.WriteTitleBlock(_header)
             ReportPrinter.ApplyTabStops(_rulers(1), _header)
             ReportPrinter.ApplyFormatting(_header, 1, 1)
             ReportPrinter.WriteSectionTitle(StringTable.GetString(865367), 0, _header)
            ' This section puts a blank line after its title and uses three heading rows instead
            ' of five.
            ReportPrinter.WriteBlankLine(_header)
            ReportPrinter.ApplyTabStops(FieldsV, _header)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(821234), 0, StringTable.GetString(821283), 0, _
                StringTable.GetString(329283), 0, "", 0, "", 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, _
                StringTable.GetString(799926), 0, StringTable.GetString(733815), 0, StringTable.GetString(803284), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, _
                StringTable.GetString(799939), 0, StringTable.GetString(201047), 0, StringTable.GetString(201047), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)
           End If

            _linesOnPage = _linesOnPage + 1
            ReDim _rowValues(6)
            _rowValues(1) = _model.Mdl.XLab(_rowIndex)
            ' BuildSecondaryReport prints Sqr2 unscaled, but here it is multiplied by SSTotal with
            ' no sign check. For example, 0.25 × 48 prints 12, and a zero total prints 0.
            _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex) * _model.SSTotal, _model.Fmt(6))
            ' IncSeqSS and LastSS are printed raw here, whereas BuildSecondaryReport divides them
            ' by SSTotal.
            _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.IncSeqSS(_rowIndex), _model.Fmt(6))
            _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.LastSS(_rowIndex), _model.Fmt(6))
           ' SimpleCorr and PartialCorr are printed as they are, not squared, using the FmtV(2)
           ' display format.
           _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.SimpleCorr(_rowIndex), _model.Fmt(2))
           _rowValues(6) = ValueFormatter.FormatValue(_model.Mat.PartialCorr(_rowIndex), _model.Fmt(2))
           ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, _sectionNumber, _header)

           ' The break rule is the same as in BuildSecondaryReport. Reaching the page limit or the
           ' last item closes the section, and the headings repeat on the next row.
           If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.Nax Then
             _linesOnPage = 0
             ReportPrinter.WriteSectionBreaks(_header)
             ReportPrinter.InsertPageBreakIfNeeded(_header)
           End If
        Next
	End Sub

End Class
End Namespace
