' Fills a regression's selection list from fixed-width codes and switches groups of cell flags by
' a mode value, then prints the active support vectors as a paged table. ApplySelection writes
' into the LinRegType and cell array passed to it. WriteSupportVectors reads the class's
' regression, rulers and document, and uses Step to decide when to repeat the table header.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

	Private _sessionState As Object

	Public Sub ApplySelection(ByRef linReg As Regression.LinRegType, ByRef cells() As ReportTypes.CellRecord)
		Dim pos, varIndex As Integer
		Dim codes As String

		codes = StringTable.GetString(952668)
		codes = codes & StringTable.GetString(952749)
		codes = codes & StringTable.GetString(952838)

		' Each entry takes four characters, so a 12-character code string yields 3 entries.
		linReg.NOh = Len(codes) / 4

		' The array is sized NOh + 1 and slot 0 is left unused, because the loops run from 1 to
		' NOh.
		ReDim linReg.Oh(linReg.NOh)

		linReg.AllRows = CInt(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {cells(15).Values(0)}, Nothing, Nothing, Nothing))

		For pos = 1 To linReg.NOh
			' For example, pos 2 reads characters 5 to 8 and converts them with Val.
			varIndex = Val(Mid(codes, ((pos - 1) * 4) + 1, 4))

			' A negative entry records that the cell was 0; later loops use Math.Abs to get the
			' cell index back.
			If cells(varIndex).Values(0) = 0 Then
				linReg.Oh(pos) = -varIndex
			Else
				linReg.Oh(pos) = varIndex
			End If
		Next pos

		' Modes 2 to 4 first clear every listed cell, then set a fixed group of flags. Any value
		' other than 1 to 4 leaves the cells unchanged.
		Select Case cells(27).Values(0)

			Case 1

				For pos = 1 To linReg.NOh
					cells(Math.Abs(linReg.Oh(pos))).Values(0) = 1
				Next pos

			Case 2

				For pos = 1 To linReg.NOh
					cells(Math.Abs(linReg.Oh(pos))).Values(0) = 0
				Next pos

				cells(16).Values(0) = 1
				cells(41).Values(0) = 1
				cells(21).Values(0) = 1
				cells(42).Values(0) = 1
				cells(30).Values(0) = 1
				cells(31).Values(0) = 1
				linReg.AllRows = 0
				linReg.NRandTest = 0

			Case 3

				For pos = 1 To linReg.NOh
					cells(Math.Abs(linReg.Oh(pos))).Values(0) = 0
				Next pos

				cells(16).Values(0) = 1
				cells(41).Values(0) = 1
				cells(17).Values(0) = 1
				cells(18).Values(0) = 1
				cells(21).Values(0) = 1
				cells(22).Values(0) = 1
				cells(23).Values(0) = 1
				cells(35).Values(0) = 1
				cells(42).Values(0) = 1

			Case 4

				For pos = 1 To linReg.NOh
					cells(Math.Abs(linReg.Oh(pos))).Values(0) = 0
				Next pos

				cells(16).Values(0) = 1
				cells(41).Values(0) = 1
				cells(21).Values(0) = 1
				cells(23).Values(0) = 1
				cells(35).Values(0) = 1
				cells(36).Values(0) = 1
				cells(37).Values(0) = 1
				cells(40).Values(0) = 1
				cells(42).Values(0) = 1
				cells(43).Values(0) = 1
				cells(47).Values(0) = 1
				cells(48).Values(0) = 1

		End Select
	End Sub


	Private Sub WriteSupportVectors()

		' When NumSVC is 0, nothing is written, not even the closing line.
		If _regression.S.NumSVC = 0 Then Exit Sub

		' Step counts the lines on the current page, and 0 means the header must be written before
		' the next row.
		[Step] = 0
		_crossIndex = 0

		For _rowIndex2 = 1 To _regression.S.NumSV
			With _regression.S.SV(_rowIndex2)
				If .Active = 1 Then
					If [Step] = 0 Then
						ReportSettings.PageLayout.OutputWidth = 5 + _regression.S.NumSVC
						_document.TitleRuler = _rulers(1)
						ReportPrinter.WriteTitleBlock(_document)
						ReportPrinter.ApplyTabStops(_rulers(1), _document)
						ReportPrinter.ApplyFormatting(_document, 1, 1)

						ReportPrinter.WriteCells(StringTable.GetString(858426), 0, _document)

						ReportPrinter.AddSectionEntry(53, 53, _sectionCount, _sectionLists)

						ReportPrinter.ApplyTabStops(_rulers(7), _document)
						ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _document)
						ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _document)
						' The header counts as 5 lines toward PageLimit.
						[Step] = 5
						ReportPrinter.ApplyFormatting(_document, 0, 0)

					End If

					' ReDim clears the old values, so column 3 stays empty when LCol is not
					' greater than FCol.
					ReDim _rowValues2(3)
					_rowValues2(1) = .Name
					_rowValues2(2) = ReportSettings.Columns(.FCol)

					If .LCol > .FCol Then
						_rowValues2(3) = ReportSettings.Columns(.LCol)
					End If

					ReportPrinter.WriteCells(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _document)

					[Step] = [Step] + 1
					_crossIndex = _crossIndex + 1

					' With PageLimit 10, five rows after the header bring Step to 10. The header
					' is then repeated only if more active items remain.
					If [Step] >= ReportSettings.PageLayout.PageLimit And _crossIndex < _regression.S.NumSVC Then
						[Step] = 0
					End If

				End If
			End With
		Next _rowIndex2

		ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _document)
		ReportPrinter.WriteBlankLine(_document)

	End Sub


End Class
End Namespace
