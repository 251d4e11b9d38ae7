' Prints one report section as a table of boundary values, one row for each look from 1 to
' _sectionCount2, for the look entry picked by lookIndex. A header block (titles, ruler, tab stops
' and five rows of column headings) is printed before the first row and again whenever a page
' fills. The GSDesign and AlternativeHypo values of _looks(0) pick the column layout through
' cdesign. cdesign lists the slot indices that WriteRowCells reads from the heading arrays and
' from _rowValues. Rows are built in the shared _rowValues field and written at once, so each row
' must be fully filled before WriteRowCells is called.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
	''' <summary>
	''' rowCount is passed ByRef, so the caller sees how many rows were written since the last
	''' header, or zero if the last row filled the page.
	''' </summary>
	Private Sub ComputeBoundaries(ByVal lookIndex As Integer, ByRef rowCount As Integer)
		rowCount = 0
		Dim headerDone As Integer = 0
		Dim columnCount As Integer
		Dim ruler As ReportTypes.RulerType
		' Sets the first cumulative spent entry of the chosen look to zero before any rows are
		' produced.
		_looks(lookIndex).BE.LoSpentCum(0) = 0
		_report.FirstSectionTitle = 1
		' Starts with a single slot so cdesign is never Nothing before a design case fills it.
		Dim cdesign(0) As Integer
		Dim lb(), k(), hb(), hl(), hu() As String
		Dim lo(), lu(), hblo(), hbhi(), hlo(), hhi() As Double
		For look As Integer = 1 To _sectionCount2
			' True on the first pass and on any pass after the page limit reset rowCount to zero,
			' so headings repeat at the top of each new page.
			If rowCount = 0 Or headerDone = 0 Then
				headerDone = 1
				_report.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_report)
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1330867) + lookIndex.ToString, 0, _report)
				ReportPrinter.ApplyFormatting(_report, 0, 0)
				Dim v As String = StringTable.GetString(1321596)
				Dim s As String = ValueFormatter.FormatValue(_looks(lookIndex).InfoValMax, _valueFormat)
				ReportPrinter.WriteCells(v + s, 0, _report)
				ReportPrinter.WriteCells(StringTable.GetString(1321639) + _looks(0).AltHypoStr, 0, _report)
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				' hb, hl, hu, k and lb hold 14 entries each and are indexed by cdesign.
				' WriteRowCells receives them as five heading rows in the order lb, k, hu, hl, hb.
				' Index 13 is the last used slot.
				hb = {StringTable.GetString(553478), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(915714), StringTable.GetString(915714), _
				StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(556896), StringTable.GetString(340985), StringTable.GetString(913449)}
				hl = {StringTable.GetString(553478), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(1324110), StringTable.GetString(1324131), StringTable.GetString(1320664), _
				StringTable.GetString(1320681), StringTable.GetString(913449), StringTable.GetString(913449), StringTable.GetString(556896), StringTable.GetString(340985), StringTable.GetString(913449)}
				hu = {StringTable.GetString(553478), StringTable.GetString(1320664), StringTable.GetString(1320681), StringTable.GetString(1320664), StringTable.GetString(1320681), StringTable.GetString(1324152), StringTable.GetString(1324152), StringTable.GetString(183110), StringTable.GetString(183110), StringTable.GetString(1320664), _
				StringTable.GetString(1320681), StringTable.GetString(556896), StringTable.GetString(340985), StringTable.GetString(913449)}
				k = {StringTable.GetString(553478), StringTable.GetString(183066), StringTable.GetString(183066), StringTable.GetString(1324173), StringTable.GetString(1324173), StringTable.GetString(1324190), StringTable.GetString(1324190), _
				StringTable.GetString(1324211), StringTable.GetString(1324211), StringTable.GetString(183110), StringTable.GetString(183110), StringTable.GetString(585775), StringTable.GetString(191267), StringTable.GetString(913449)}
				lb = {StringTable.GetString(191256), StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(1324228), StringTable.GetString(1324228), _
				StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(879567), StringTable.GetString(363750), StringTable.GetString(1324249), StringTable.GetString(805212)}
				ReportPrinter.WriteBlankLine(_report)
				' Each design sets the column count, a ruler preset with its width list, and
				' cdesign. For example, with GSDesign 3 and AlternativeHypo 1 the table shows
				' slots 0, 11, 1, 4, 12 and 13.
				Select Case _looks(0).GSDesign
					Case 1
						columnCount = 3
						hblo = New Double() {0, 0.5, 1.3, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1}
						' The width list has 10 entries for presets 13 and 14 and 12 entries for
						' preset 16, matching the wider layouts of designs 5 and 6.
						ReportPrinter.ApplyRulerPreset(13, hblo, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 2, 12, 13}
							Case 1
								cdesign = {0, 11, 1, 12, 13}
						End Select
					Case 2
						columnCount = 3
						hbhi = New Double() {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(14, hbhi, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						cdesign = {0, 11, 1, 2, 12, 13}
					Case 3
						columnCount = 3
						hlo = New Double() {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(14, hlo, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 3, 2, 12, 13}
							Case 1
								cdesign = {0, 11, 1, 4, 12, 13}
						End Select
					Case 4
						columnCount = 4
						hhi = New Double() {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(14, hhi, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 5, 2, 12, 13}
							Case 1
								cdesign = {0, 11, 1, 6, 12, 13}
						End Select
					Case 5
						columnCount = 4
						lo = New Double() {0, 0.5, 1.3, 0.9, 0.9, 0.9, 0.9, 1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(16, lo, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						cdesign = {0, 11, 1, 2, 5, 6, 12, 13}
					Case 6
						columnCount = 4
						lu = New Double() {0, 0.5, 1.3, 0.9, 0.9, 0.9, 0.9, 1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(16, lu, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 3, 2, 5, 8, 12, 13}
							Case 1
								cdesign = {0, 11, 1, 4, 7, 6, 12, 13}
						End Select
					Case 7
						columnCount = 4
						hblo = New Double() {0, 0.5, 1.3, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(13, hblo, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 9, 12, 13}
							Case 1
								cdesign = {0, 11, 10, 12, 13}
						End Select
					Case 8
						columnCount = 4
						hbhi = New Double() {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(14, hbhi, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						cdesign = {0, 11, 9, 10, 12, 13}
					Case 9
						columnCount = 4
						hlo = New Double() {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1, 0.1}
						ReportPrinter.ApplyRulerPreset(14, hlo, ruler)
						ReportPrinter.ApplyTabStops(ruler, _report)
						Select Case _looks(0).AlternativeHypo
							Case 2
								cdesign = {0, 11, 5, 8, 12, 13}
							Case 1
								cdesign = {0, 11, 7, 6, 12, 13}
						End Select
				End Select
				' Heading rows use the design's columnCount, while data rows below pass 1.
				WriteRowCells(columnCount, cdesign, lb, k, hu, hl, hb, _report)
				ReportPrinter.ApplyFormatting(_report, 0, 0)
			End If
			' A fresh 21-slot array is made for every row. Slots this row does not set stay
			' Nothing, so values never carry over from an earlier look.
			_rowValues = New Object(20) {}
			With _looks(lookIndex)
				_rowValues(0) = look.ToString
				' Only bounds and the information fraction are shown when lookIndex is 0, or when
				' the row's look lies past lookIndex or past _lookLimit. Otherwise the observed
				' statistic and a status text are added as well.
				If lookIndex = 0 Or look > lookIndex Or look > _lookLimit Then
					_rowValues(1) = ValueFormatter.FormatValue(.BE.LoBndZ(look), _boundFormat)
					_rowValues(2) = ValueFormatter.FormatValue(.BE.HiBndZ(look), _boundFormat)
					_rowValues(3) = ValueFormatter.FormatValue(.BH.LoBndZ(look), _boundFormat)
					_rowValues(4) = ValueFormatter.FormatValue(.BH.HiBndZ(look), _boundFormat)
					_rowValues(5) = ValueFormatter.FormatValue(.BFE.LoBndZ(look), _boundFormat)
					_rowValues(6) = ValueFormatter.FormatValue(.BFE.HiBndZ(look), _boundFormat)
					_rowValues(7) = ValueFormatter.FormatValue(.BFH.LoBndZ(look), _boundFormat)
					_rowValues(8) = ValueFormatter.FormatValue(.BFH.HiBndZ(look), _boundFormat)
					_rowValues(12) = ValueFormatter.FormatValue(.InfoPropsAct(look), _infoFractionFormat)
				Else
					' The test reads Z of the With target _looks(lookIndex), but the printed value
					' is Z of _looks(look). The cell is left empty when the target's Z equals
					' -1.7E+308.
					If .Z <> -1.7E+308 Then _rowValues(11) = ValueFormatter.FormatValue(_looks(look).Z, _zFormat)
					_rowValues(1) = ValueFormatter.FormatValue(.BE.LoBndZ(look), _boundFormat)
					_rowValues(2) = ValueFormatter.FormatValue(.BE.HiBndZ(look), _boundFormat)
					_rowValues(3) = ValueFormatter.FormatValue(.BH.LoBndZ(look), _boundFormat)
					_rowValues(4) = ValueFormatter.FormatValue(.BH.HiBndZ(look), _boundFormat)
					_rowValues(5) = ValueFormatter.FormatValue(.BFE.LoBndZ(look), _boundFormat)
					_rowValues(6) = ValueFormatter.FormatValue(.BFE.HiBndZ(look), _boundFormat)
					_rowValues(7) = ValueFormatter.FormatValue(.BFH.LoBndZ(look), _boundFormat)
					_rowValues(8) = ValueFormatter.FormatValue(.BFH.HiBndZ(look), _boundFormat)
					_rowValues(12) = ValueFormatter.FormatValue(.InfoPropsAct(look), _infoFractionFormat)
					' This is the default status. When both lookIndex and look have reached
					' _sectionCount2, a second default replaces it.
					Dim Text As String = StringTable.GetString(1321688)
					If lookIndex >= _sectionCount2 And look >= _sectionCount2 Then Text = StringTable.GetString(796525)
					' A crossing overrides the default. With AlternativeHypo 0 both bounds are
					' checked, and the upper test runs last, so it wins if both hold. With
					' AlternativeHypo 1 only the lower bound is checked. For example, Z = -2.5
					' against EffBndLow(look) = -2.0 picks the lower-crossing text.
					Select Case _looks(0).AlternativeHypo
						Case 0
							' Bounds come from the Del entry selected by iDelRptId, indexed by the
							' same look as the row.
							If _looks(look).Z < .Del(.iDelRptId).EffBndLow(look) Then Text = StringTable.GetString(1321705)
							If _looks(look).Z > .Del(.iDelRptId).EffBndUp(look) Then Text = StringTable.GetString(1321732)
						Case 1
							If _looks(look).Z < .Del(.iDelRptId).EffBndLow(look) Then Text = StringTable.GetString(1321705)
						Case 2
							If _looks(look).Z > .Del(.iDelRptId).EffBndUp(look) Then Text = StringTable.GetString(1321732)
					End Select
					' Slot 13 is filled only in this branch, so rows from the first branch print
					' no status text.
					_rowValues(13) = Text
				End If
			End With
			rowCount += 1
			' The same _rowValues array is passed for all five row arguments, so each data row is
			' written from one set of values.
			WriteRowCells(1, cdesign, _rowValues, _rowValues, _rowValues, _rowValues, _rowValues, _report)
			' Once the page limit is reached, rowCount becomes zero, and the next pass prints the
			' header again. The caller also receives zero if this was the last row.
			If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then rowCount = 0
		Next
		' Section breaks are written once, after every look's row.
		ReportPrinter.WriteSectionBreaks(_report)
	End Sub
End Class
End Namespace
