' Writes a paginated table with one row for each unordered pair of groups, taking names from
' _sectionInfos and statistics from _pairStats. The _sectionPhase flag links the loop and the page
' check: while it is 1, the title, tab stops and two heading rows are written before the next row,
' and then it is cleared. A full page sets it back to 1. Note lines follow the table when
' ShowNotes is nonzero.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

	' Subroutine BuildPairwiseRoseSections
	'
	' Purpose: This routine writes one table row for each pair of groups
	'
	' Arguments:
	'
	'   none
	'

	Private Sub BuildPairwiseRoseSections()

		_sectionPhase = 1
		_pairCount = 0
		_headerSettings.FirstSectionTitle = 1

		' The inner index always starts above the outer one, so each pair appears once: three
		' groups give (1,2), (1,3) and (2,3), and fewer than two groups give no rows.
		For _outerIndex = 1 To _roseSettings.NumGroups - 1
			For _innerIndex = _outerIndex + 1 To _roseSettings.NumGroups
				_pairCount += 1
				If (_sectionPhase = 1) Then
					' N(N-1) is always even, so the division is exact; for example, 4 groups with
					' ShowNotes 0 give 6 + 6 = 12.
					ReportSettings.PageLayout.OutputWidth = CInt(6 + _roseSettings.NumGroups * (_roseSettings.NumGroups - 1) / 2 + _roseSettings.ShowNotes * 7)

					Call ReportPrinter.WriteTitleBlock(_headerSettings)
					Call ReportPrinter.ApplyFormatting(_headerSettings, 1, 1)
					Call ReportPrinter.WriteSectionTitle(StringTable.GetString(938807), 0, _headerSettings)
					Call ReportPrinter.WriteBlankLine(_headerSettings)

					' The ruler must be filled before ApplyTabStops uses it.
					Call ReportPrinter.SetRulerSevenTabStops(_rulers(2), 8L, 0.5, 1.7, 3.4, 4.3, 5, 5.2, 6.1, 6.8, 0, 0, 1, 1, 1, 1, 1, 1)
					Call ReportPrinter.ApplyTabStops(_rulers(2), _headerSettings)

					Call ReportPrinter.WriteRow(StringTable.GetString(519933), 0, StringTable.GetString(808031), 0, StringTable.GetString(201047), 0, "", 0, StringTable.GetString(799954), 0, _headerSettings)

					Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(188752), 0, StringTable.GetString(799963), 0, _headerSettings)
					Call ReportPrinter.ApplyFormatting(_headerSettings, 0, 0)
					' Clearing the phase means the title and column headings print only before the
					' first row of a page.
					_sectionPhase = 0
				End If
				' Reallocating clears the previous pair's values; only elements 1 to 5 are filled
				' and printed.
				ReDim _rowValues(8)
				_rowValues(1) = _sectionInfos(_outerIndex).VarName(1)
				_rowValues(2) = _sectionInfos(_innerIndex).VarName(1)
				_rowValues(3) = ValueFormatter.FormatValue(_pairStats(_outerIndex, _innerIndex).ObservationRow3, _labelFormatAlt)
				_rowValues(4) = ValueFormatter.FormatValue(_pairStats(_outerIndex, _innerIndex).YValue, _labelFormatAlt)
				_rowValues(5) = ValueFormatter.FormatValue(_pairStats(_outerIndex, _innerIndex).RValue, _labelFormatAlt)
				Call ReportPrinter.WriteRow(_rowValues(1), _zeroPad, _rowValues(2), _zeroPad, _rowValues(3), _zeroPad, _rowValues(4), _zeroPad, _rowValues(5), _zeroPad, _headerSettings)

				' Start a new page when this one is full
				If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) And (_pairCount < _roseSettings.NumGroups * (_roseSettings.NumGroups - 1) \ 2) Then

					' The pair-count test skips the last pair, so a full final page does not
					' trigger a break followed by headings with no rows.
					ReportSettings.PageLayout.PageBreakFlag = -1
					_sectionPhase = 1

					Call ReportPrinter.InsertPageBreakIfNeeded(_headerSettings)
				End If
			Next _innerIndex
		Next _outerIndex

		Call ReportPrinter.WriteBlankLine(_headerSettings)

		' Notes print only when ShowNotes is nonzero, matching the extra width added above.
		If (_roseSettings.ShowNotes <> 0) Then

			Call ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _headerSettings)
			Call ReportPrinter.WriteCells(StringTable.GetString(938864), 0, _headerSettings)
			Call ReportPrinter.WriteCells(StringTable.GetString(939002), 0, _headerSettings)
			Call ReportPrinter.WriteCells(StringTable.GetString(939103), 0, _headerSettings)

			Call ReportPrinter.WriteBlankLine(_headerSettings)

		End If

	End Sub

End Class
End Namespace
