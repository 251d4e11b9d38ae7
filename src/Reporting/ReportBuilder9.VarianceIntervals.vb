' Writes a report section of interval values. It has a title block, two header rows, seven data
' rows, three summary value lines and a closing message. Each data row takes the square roots of
' variance figures and scales them by Real35, and the closing message is chosen from the relative
' value of one row. All inputs are read from fields of the partial class, so they must be filled
' before this runs. As side effects the method sets Real01, Number23, Payloads01 and the page
' output width. Rows are staged in the 1-based Payloads01 array and passed to
' ReportPrinter.WriteRow, and every printer call shares the CurrentHeight state.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9


	Private Sub WriteVarianceIntervals()
		' Real32 is the divisor of every percentage column, so a zero or negative value skips the
		' whole section rather than dividing by it.
		If Real32 <= 0 Then
			Return
		End If
		ReportSettings.PageLayout.OutputWidth = 11
		Number23 = 0
		CurrentHeight.TitleRuler = Rulers(1)
		ReportPrinter.WriteTitleBlock(CurrentHeight)
		ReportPrinter.ApplyTabStops(Rulers(8), CurrentHeight)
		ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
		CurrentHeight.FirstSectionTitle = 1
		ReportPrinter.WriteSectionTitle(Labels06(6), 0, CurrentHeight)
		ReportPrinter.AddSectionEntry(6, 6, Number74, SectionLists)
		ReportPrinter.ApplyFormatting(CurrentHeight, 1, 0)
		' The header text embeds 100*(1-Real30); for Real30 = 0.05 it shows 95.
		ReportPrinter.WriteRow("", 0, StringTable.GetString(416322) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, Real35, Number95, StringTable.GetString(416393) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, StringTable.GetString(804509), 0, "", 0, CurrentHeight)
		ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
		ReportPrinter.WriteRow(Labels06(30), 0, Labels06(10), 0, StringTable.GetString(670495), 0, Labels06(10), 0, StringTable.GetString(851871), 0, "", 0, CurrentHeight)
		ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)

		' Element 0 of each payload array is never set, so columns use indexes 1 to 6. Index 6 is
		' never assigned and stays Nothing, which passes an empty last column.
		Payloads01 = New Object(6) {}
		Payloads01(1) = Text15
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(1)) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(1)) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(1)) * Real35, Labels01(1))
		' Column five gives the middle column as a percentage of Real32. For example, Real35 = 2,
		' Samples02(1) = 4 and Real32 = 40 give 2*100*2/40 = 10.
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Samples02(1)) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

		Payloads01 = New Object(6) {}
		Payloads01(1) = StringTable.GetString(1070504)
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(2)) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(2)) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(2)) * Real35, Labels01(1))
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Samples02(2)) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

		Payloads01 = New Object(6) {}
		Payloads01(1) = StringTable.GetString(1070316)
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(3)) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(3)) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(3)) * Real35, Labels01(1))
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Samples02(3)) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

		' This row reads scalar fields instead of sample elements and passes an extra seventh
		' column, which is also left Nothing.
		Payloads01 = New Object(7) {}
		Payloads01(1) = StringTable.GetString(1070375)
		Payloads01(2) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real23), Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real24), Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real22), Labels01(1))
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Real24) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, Payloads01(7), Number95, CurrentHeight)

		Payloads01 = New Object(6) {}
		Payloads01(1) = StringTable.GetString(1070406)
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(4)) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(4)) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(4)) * Real35, Labels01(1))
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Samples02(4)) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

		Payloads01 = New Object(6) {}
		Payloads01(1) = StringTable.GetString(1070433)
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Real20) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Real21) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Real19) * Real35, Labels01(1))
		' Only this row's percentage is kept, in the Real01 field, because it selects the closing
		' message below. For example, Real35 = 2, Real21 = 9 and Real32 = 50 give 2*100*3/50 = 12.
		Real01 = Real35 * 100 * Math.Sqrt(Real21) / Real32
		Payloads01(5) = ValueFormatter.FormatValue(Real01, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

		Payloads01 = New Object(6) {}
		Payloads01(1) = StringTable.GetString(1070448)
		Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Real14) * Real35, Labels01(1))
		Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Real15) * Real35, Labels01(1))
		Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Real13) * Real35, Labels01(1))
		Payloads01(5) = ValueFormatter.FormatValue(Real35 * 100 * Math.Sqrt(Real15) / Real32, Labels01(2))
		ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)
		ReportPrinter.WriteBlankLine(CurrentHeight)

		' The array from the last data row is reused, and only slots 1 to 3 are overwritten. They
		' get the raw summary values, which are written without going through ValueFormatter.
		Payloads01(1) = Real33
		Payloads01(2) = Real34
		Payloads01(3) = Real32
		ReportPrinter.WriteCells(StringTable.GetString(1070521), 0, Payloads01(1), Number95, CurrentHeight)
		ReportPrinter.WriteCells(StringTable.GetString(1070554), 0, Payloads01(2), Number95, CurrentHeight)
		ReportPrinter.WriteCells(StringTable.GetString(851871), 0, Payloads01(3), Number95, CurrentHeight)
		ReportPrinter.WriteBlankLine(CurrentHeight)

		' The bands are below 10, 10 to under 20, 20 to under 30, and everything else; with Real01
		' = 12 the second message is written. A NaN Real01, as a negative Real21 would give, fails
		' every comparison and lands in the last branch.
		If Real01 < 10 Then
			ReportPrinter.WriteCells(Labels06(50), 0, CurrentHeight)
		ElseIf Real01 < 20 Then
			ReportPrinter.WriteCells(Labels06(51), 0, CurrentHeight)
		ElseIf Real01 < 30 Then
			ReportPrinter.WriteCells(Labels06(52), 0, CurrentHeight)
		Else
			' The highest band writes two message lines instead of one.
			ReportPrinter.WriteCells(Labels06(53), 0, CurrentHeight)
			ReportPrinter.WriteCells(Labels06(54), 0, CurrentHeight)
		End If
		ReportPrinter.WriteBlankLine(CurrentHeight)
	End Sub
End Class
End Namespace
