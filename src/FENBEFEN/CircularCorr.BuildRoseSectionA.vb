' Prints a table with one row per group, holding each group's label, its count, and its angle
' estimate with lower bound, upper bound and SE, all converted out of degrees by the data type.
' The _sectionPhase flag decides when the title block and the four-line column header are written:
' on the first group, and again on the first row after any page break. Pages break only between
' groups, never after the last one. An optional notes block closes the section.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

		Private Sub BuildRoseSectionA()

			' Starting at 1 makes the first loop pass write the header before any data row.
			_sectionPhase = 1
			_headerSettings.FirstSectionTitle = 1

			For _groupIndex = 1 To _roseSettings.NumGroups

				If _sectionPhase = 1 Then
					' ***************************************************************
					' First Page and Header
					' Set the number of columns
					ReportSettings.PageLayout.OutputWidth = 6 + _roseSettings.NumGroups + _roseSettings.ShowNotes * 3
					ReportPrinter.WriteTitleBlock(_headerSettings)

					ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(936012) & _roseSettings.HeadingVar, 0, _headerSettings)

					' Set the columns and alignments
					ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8, 0.5, 1.8, 2.8, 3.8, 4.8, 5.8, 6.8, 7.0, 0, 1, 1, 1, 1, 1, 1, 1)
					ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)

					ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(416322) & _roseSettings.CAlphaStr, 0, StringTable.GetString(416393) & _roseSettings.CAlphaStr, 0, StringTable.GetString(128886), 0, "", 0, "", 0, _headerSettings)
					ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(204463), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(906141), 0, "", 0, "", 0, _headerSettings)
					ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(183253), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(204463), 0, "", 0, "", 0, _headerSettings)
					ReportPrinter.WriteRow(_roseSettings.HeadingGrp, 0, StringTable.GetString(936057), 0, StringTable.GetString(936064), 0, StringTable.GetString(936079), 0, StringTable.GetString(936079), 0, StringTable.GetString(183253), 0, "", 0, "", 0, _headerSettings)

					ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
					' Clearing the flag stops the header from repeating on every row until a page
					' break sets it again.
					_sectionPhase = 0
				End If


				' ReDim gives a fresh array on each pass, so slots 7 and 8 stay empty and no
				' values carry over from the previous group.
				ReDim _rowValues(8)
				_rowValues(1) = _sectionInfos(_groupIndex).Labels(1)
				_rowValues(2) = ValueFormatter.FormatValue(_groupStats(_groupIndex).Count, StringTable.GetString(5586))
				' The estimate, its bounds and its SE are kept in degrees and converted to the
				' output unit just before they are formatted.
				_rowValues(3) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Estimate.Value, _roseSettings.DataType), _labelFormat)
				_rowValues(4) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Estimate.Lower, _roseSettings.DataType), _labelFormat)
				_rowValues(5) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Estimate.Upper, _roseSettings.DataType), _labelFormat)
				_rowValues(6) = ValueFormatter.FormatValue(RoseStatistics.ConvertAngleFromDegrees(1, _groupStats(_groupIndex).Estimate.SE, _roseSettings.DataType), _labelFormat)
				ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _rowValues(6), _zeroPad, _rowValues(7), _zeroPad, _rowValues(8), _zeroPad, _headerSettings)

				' The second test skips the break after the last group, so no header-only page is
				' left at the end.
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _groupIndex < _roseSettings.NumGroups Then
					ReportSettings.PageLayout.PageBreakFlag = -1
					_sectionPhase = 1
					ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
				End If
			Next


			ReportPrinter.WriteBlankLine(_headerSettings)


			' Notes are written for any nonzero flag value, not only for 1.
			If _roseSettings.ShowNotes <> 0 Then

				' Note section
				ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
				ReportPrinter.WriteCells(StringTable.GetString(936096), 0, _headerSettings)
				ReportPrinter.WriteBlankLine(_headerSettings)
			End If

		End Sub

	End Class
End Namespace
