' Writes two report sections from the regression model held in shared fields: a results section of
' labelled detail rows per term and per missing-response row, and a summary page with one row per
' term built from the model's `Mat.vif` values. Each method appends a note to the notes box,
' registers a section entry, sets the output width, then writes rows through the shared `_header`.
' A fresh page header is issued when the page fills. Fields such as `_freqLabel`, `_alphaIndex`,
' `_termIndex` and `_outlierCount` are scratch state reused by both methods.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6

#Region "ReportParts"

	Private Sub BuildResultsSection()

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165778))

		' `_alphaCount` is never below 6. For example, `NAlphas` = 3 gives 6 and `NAlphas` = 9
		' gives 9.
		If _regressionModel.BT.NAlphas < 6 Then
			_alphaCount = 6
		Else
			_alphaCount = _regressionModel.BT.NAlphas
		End If
		' For example, `_alphaCount` = 6, `Mdl.NoInt` = 0 and `YMissing` = 2 give 4 + 6 * (3 + 1 +
		' 2) = 40.
		ReportSettings.PageLayout.OutputWidth = 4 + _alphaCount * (3 + (1 - _regressionModel.Mdl.NoInt) + _regressionModel.NumRows.YMissing)
		ReportPrinter.AddSectionEntry(213, 213, _sectionIndex, _sectionList)

		_header.FirstSectionTitle = 1
		RegressionEngine2.BuildReportHeader(22, 0, _header, _rulers, _labels2, _regressionModel)

		' A nonzero `Trouble` writes two message lines and returns. All detail rows and the
		' picture section are skipped.
		If _regressionModel.BT.Trouble <> 0 Then
			ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _header)
			ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _header)
			ReportPrinter.WriteBlankLine(_header)
			Exit Sub
		End If

		' The intercept row, taken from `B(0)`, is written only when `BT.NoInt` is 0.
		If _regressionModel.BT.NoInt = 0 Then
			RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(387269), _regressionModel.FmtBeta, _regressionModel.FmtPr, _regressionModel.BT.MRB.B(0), _regressionModel.BT.NAlphas, _regressionModel.BT.Alpha, _defaultIndex, _header)
			' The header is re-issued whenever the current page plus `_alphaCount` would pass
			' `PageLimit`. The same check follows every detail row below.
			If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
				RegressionEngine2.BuildReportHeader(22, 0, _header, _rulers, _labels2, _regressionModel)
			End If
		End If

		For _alphaIndex = 1 To _regressionModel.NAX
			' `i` maps the loop position to the model's term index, which `XLab` and `B` both use.
			_termIndex = _regressionModel.i(_alphaIndex)
			_freqLabel = StringTable.GetString(1165811) & _regressionModel.Mdl.XLab(_termIndex) & StringTable.GetString(36888)
			RegressionMethods.WriteDetailRowsCompact(_freqLabel, _regressionModel.FmtBeta, _regressionModel.FmtPr, _regressionModel.BT.MRB.B(_termIndex), _regressionModel.BT.NAlphas, _regressionModel.BT.Alpha, _defaultIndex, _header)
			If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
				RegressionEngine2.BuildReportHeader(22, 0, _header, _rulers, _labels2, _regressionModel)
			End If
		Next

		' One row per missing-response row, from `YCL`, labelled with the response label and the
		' row number from `RowNY`. The next loop repeats this with `YPL`.
		For _outlierCount = 1 To _regressionModel.NumRows.YMissing
			_freqLabel = StringTable.GetString(928655) & _regressionModel.Mdl.VLab(_regressionModel.YPos) & StringTable.GetString(1165891) & CStr(_regressionModel.A.RowNY(_outlierCount))
			RegressionMethods.WriteDetailRowsCompact(_freqLabel, _regressionModel.FmtY, _regressionModel.FmtPr, _regressionModel.BT.MRB.YCL(_outlierCount), _regressionModel.BT.NAlphas, _regressionModel.BT.Alpha, _defaultIndex, _header)
			If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
				RegressionEngine2.BuildReportHeader(22, 0, _header, _rulers, _labels2, _regressionModel)
			End If
		Next

		For _outlierCount = 1 To _regressionModel.NumRows.YMissing
			_freqLabel = StringTable.GetString(955900) & _regressionModel.Mdl.VLab(_regressionModel.YPos) & StringTable.GetString(1165891) & CStr(_regressionModel.A.RowNY(_outlierCount))
			RegressionMethods.WriteDetailRowsCompact(_freqLabel, _regressionModel.FmtY, _regressionModel.FmtPr, _regressionModel.BT.MRB.YPL(_outlierCount), _regressionModel.BT.NAlphas, _regressionModel.BT.Alpha, _defaultIndex, _header)
			If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
				RegressionEngine2.BuildReportHeader(22, 0, _header, _rulers, _labels2, _regressionModel)
			End If
		Next

		ReportPrinter.WriteBlankLine(_header)

		If _regressionModel.BT.Method = 0 Then
			_freqLabel = StringTable.GetString(842862)
		Else
			_freqLabel = StringTable.GetString(57007)
		End If
		If _regressionModel.BT.CL_Type = 0 Then
			_clTypeLabel = StringTable.GetString(147311)
		Else
			_clTypeLabel = StringTable.GetString(928832)
		End If
		' The closing line is built from the `Method` choice, the `CL_Type` choice and `Nb`. Both
		' scratch labels are then cleared.
		_freqLabel = StringTable.GetString(928853) & _freqLabel & StringTable.GetString(928890) & _clTypeLabel & StringTable.GetString(928943) & CStr(_regressionModel.BT.Nb) & StringTable.GetString(198807)
		ReportPrinter.WriteCells(_freqLabel, 0, _header)
		_freqLabel = ""
		_clTypeLabel = ""
		ReportPrinter.WriteBlankLine(_header)

		' `ReDim` without `Preserve` discards the old contents, so `WriteInterceptBlock` and the
		' picture section start from a fresh five-slot array.
		ReDim _categories(4)
		WriteInterceptBlock()

		' The settings page is written only when _bootstrapPictureCount is positive.
		If _bootstrapPictureCount > 0 Then
			_header.PictureSizeFlag = _regressionModel.PictureSizeFlag
			_header.FirstSectionTitle = 1
			ReportPrinter.WritePictureSection(_bootstrapPictureCount, StringTable.GetString(858604), 212, 212, 21, _categories, _sectionIndex, _labels2, _rulers, _sectionList, _header)
		End If
	End Sub

	Private Sub WriteSummaryPage()

		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(865318))
		ReportPrinter.AddSectionEntry(148, 52, _sectionIndex, _sectionList)

		' `CInt` rounds half to even. For example, `MC` = 5 gives 11.5, which becomes 12.
		ReportSettings.PageLayout.OutputWidth = CInt(4 + _regressionModel.MC * 1.5)
		_linesOnPage = 0
		_header.FirstSectionTitle = 1

		For _alphaIndex = 1 To _regressionModel.NAX
			_termIndex = _regressionModel.i(_alphaIndex)
			' `_linesOnPage` is 0 on the first term and after each reset below. Each time it is 0,
			' a new header opens the page.
			If _linesOnPage = 0 Then
				RegressionEngine2.BuildReportHeader(8, 0, _header, _rulers, _labels2, _regressionModel)
			End If
			_linesOnPage += 1

			' Re-dimensioning every pass leaves slots 3 and 4 as `Nothing` when `vif` is not
			' positive. This also avoids a division by zero.
			ReDim _rowValues(6)
			_rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
			_rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.vif(_termIndex), _regressionModel.FmtCorr)
			If _regressionModel.Mat.vif(_termIndex) > 0 Then
				' With `vif` = 4, slot 3 is 1 - 1/4 = 0.75. Slot 4 simplifies to 1/4 = 0.25.
				_rowValues(3) = ValueFormatter.FormatValue(1 - 1 / _regressionModel.Mat.vif(_termIndex), _regressionModel.FmtCorr)
				_rowValues(4) = ValueFormatter.FormatValue(1 - (1 - 1 / _regressionModel.Mat.vif(_termIndex)), _regressionModel.FmtCorr)
			End If
			_rowValues(5) = _regressionModel.Mat.InvDiag(_termIndex)
			ReportPrinter.WriteCellRow(5, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

			' `Or` evaluates both sides. The counter resets, and a page break may be inserted,
			' when the page reaches `PageLimit` or after the last term.
			If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _alphaIndex = _regressionModel.NAX Then
				_linesOnPage = 0
				ReportPrinter.InsertPageBreakIfNeeded(_header)
			End If
		Next

		ReportPrinter.WriteBlankLine(_header)
	End Sub

#End Region

End Class
End Namespace
