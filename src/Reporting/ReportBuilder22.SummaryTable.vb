' Writes a paginated summary table into the report document, with one row per entry of Results.i,
' and then can add histograms to the panel form. For each row it computes two F ratios and their
' upper-tail probabilities from Results.Mat.Sqr2 and Results.RSquare, formats them and writes them
' as a cell row. Header lines are written whenever LinesOnPage is zero. LinesOnPage is reset after
' the closing lines, so the next row starts a new header block.
Namespace Reporting

	Partial Friend NotInheritable Class ReportBuilder22

		Private Sub BuildSummaryTable()
			Dim TitleRuler As ReportTypes.RulerType

			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1163328))

			ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset
			LinesOnPage = 0
			ReportPrinter.AddSectionEntry(29, 89, _sectionCount, _sections)

			_document.FirstSectionTitle = 1

			' Fmts and ColWdtH both have nine entries, paired by position when the ruler is built,
			' and the first entry of each is zero.
			Dim Fmts As Integer() = {0, Results.FmtV(0), Results.FmtV(2), Results.FmtV(12), Results.FmtV(8), Results.FmtV(2), Results.FmtV(12), Results.FmtV(8), Results.FmtV(0)}
			Dim ColWdtH As Double() = {0.0, 0.5, 2.0, 0.9, 0.9, 0.9, 0.8, 0.8, 0.7}
			ReportPrinter.BuildRulerFromSpacing(TitleRuler, BlankSpan, ColWdtH, Fmts)
			For RowIndex = 1 To Results.NAX
				' Results.i maps the display position RowIndex to the index used in Results.Mat
				' and Results.Mdl.
				_rowIndex = Results.i(RowIndex)
				' The array holds indices 0 to 7, but only 1 to 7 are filled below, which matches
				' the count of 7 passed to WriteCellRow.
				_rowValues = New Object(7) {}

				' Column headings come in two rows, and the three probability columns reuse the
				' same heading strings in both halves.
				If LinesOnPage = 0 Then
					_document.TitleRuler = TitleRuler
					ReportPrinter.WriteTitleBlock(_document)
					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					ReportPrinter.ApplyFormatting(_document, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(865479), 0, _document)
					ReportPrinter.WriteBlankLine(_document)
					ReportPrinter.ApplyTabStops(TitleRuler, _document)
					ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, _document)
					ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, _document)
					ReportPrinter.ApplyFormatting(_document, 0, 0)
				End If
				LinesOnPage = LinesOnPage + 1
				_rowValues(1) = Results.Mdl.XLab(_rowIndex)
				_sectionDfA = RowIndex
				' Worked example: with N = 20, Mdl.NoInt = 0 and RowIndex = 2, the residual
				' degrees of freedom are 20 + 0 - 2 - 1 = 17.
				_residualDfA = Results.N + Results.Mdl.NoInt - RowIndex - 1
				_sectionDfB = Results.NAX - RowIndex
				_residualDfB = Results.DFe
				' These values remain in place whenever a guard below fails, for example when a
				' degrees-of-freedom value is not positive.
				_effectA = -1.7E+308 : _effectB = -1.7E+308 : _effectC = -1.7E+308 : _effectD = -1.7E+308
				If _sectionDfA > 0.0 AndAlso _residualDfA > 0.0 AndAlso 1.0 - Results.Mat.Sqr2(_rowIndex) > 0.0 Then
					' Worked example: with Sqr2 = 0.5, dfA = 2 and 17 residual df, the ratio is
					' (0.5 / 2) / (0.5 / 17) = 8.5.
					_effectA = Results.Mat.Sqr2(_rowIndex) / _sectionDfA / ((1.0 - Results.Mat.Sqr2(_rowIndex)) / _residualDfA)
					_effectB = 1.0 - NormalDistribution.FCdf(_effectA, _sectionDfA, _residualDfA)
				End If
				If _sectionDfB > 0.0 AndAlso _residualDfB > 0.0 AndAlso 1.0 - Results.RSquare > 0.0 Then
					' This ratio uses the part of RSquare that is not in this row's Sqr2. On the
					' last row, NAX - RowIndex is 0, so the guard leaves the value unset.
					_effectC = (Results.RSquare - Results.Mat.Sqr2(_rowIndex)) / _sectionDfB / ((1.0 - Results.RSquare) / _residualDfB)
					_effectD = 1.0 - NormalDistribution.FCdf(_effectC, _sectionDfB, _residualDfB)
				End If
				_rowValues(2) = ValueFormatter.FormatValue(Results.Mat.Sqr2(_rowIndex), Results.Fmt(2))
				_rowValues(3) = ValueFormatter.FormatValue(_effectA, Results.Fmt(12))
				_rowValues(4) = ValueFormatter.FormatValue(_effectB, Results.Fmt(8))
				_rowValues(5) = ValueFormatter.FormatValue(Results.RSquare - Results.Mat.Sqr2(_rowIndex), Results.Fmt(2))
				_rowValues(6) = ValueFormatter.FormatValue(_effectC, Results.Fmt(12))
				_rowValues(7) = ValueFormatter.FormatValue(_effectD, Results.Fmt(8))
				ReportPrinter.WriteCellRow(7, Results.SkipChars, _rowValues, BlankSpan, _document)
				' Or evaluates both sides. The closing lines run on the last row, so the table
				' always ends with them.
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 3 Or RowIndex = Results.NAX Then

					LinesOnPage = 0
					ReportPrinter.WriteCells(StringTable.GetString(37796), 0, _document)
					ReportPrinter.WriteCells(StringTable.GetString(863273), 0, _document)
					ReportPrinter.WriteCells(StringTable.GetString(863439), 0, _document)
					ReportPrinter.WriteSectionBreaks(_document)
				End If
			Next RowIndex

		End Sub

		Private Sub AppendNotes()
			PictureCount = 0
			' Histograms are drawn only when control item 3 is nonzero and Results.BT.Active is
			' nonzero.
			If _controlItems(3).Values(0) <> 0 Then
				If Results.BT.Active <> 0.0 Then
					' The extra histogram from entry 0 of Results.BT.MRB.B is drawn only when
					' Mdl.NoInt is zero. The loop below then draws one histogram for each row, in
					' table order.
					If Results.Mdl.NoInt = 0 Then PlotRenderer.CreateHistogram("", _controlItems(270).Values(0), _controlItems(271).Values(0), _controlItems(270).Cw, PictureCount, Headers, Results.BT.Nb, Results.BT.MRB.B(0).X, StringTable.GetString(39112), StringTable.GetString(1163377), _panelForm)
					For RowIndex = 1 To Results.NAX
						_rowIndex = Results.i(RowIndex)
						PlotRenderer.CreateHistogram("", _controlItems(270).Values(0), _controlItems(271).Values(0), _controlItems(270).Cw, PictureCount, Headers, Results.BT.Nb, Results.BT.MRB.B(_rowIndex).X, StringTable.GetString(39112), StringTable.GetString(1163406) & Results.Mdl.XLab(_rowIndex) & StringTable.GetString(36888), _panelForm)
					Next RowIndex
				End If
			End If
		End Sub

	End Class
End Namespace
