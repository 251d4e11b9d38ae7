' Writes a series of optional report tables, each made of numbered rows that flags on Profile
' switch on or off. For each group the code stores the group's flags in the class field
' _sectionIndices and sets Profile.ColumnCount from them. It then calls
' OddsRatioCalculator.FillReportRow once per enabled row, passing the row number, Profile and the
' two models. Profile.TableOpen is reset to 0 before each group and tested after it, and
' ReportPrinter.WriteSectionBreaks runs only when it reads 1 at that point. The groups run in a
' fixed order that is not numeric: 61-69, 80-81, 85-86, 90-91, 153-158, 169-174, 121-126, 137-142,
' 105-110, then 95-100.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

	''' <summary>
	''' Takes no arguments and reads only Profile, _bootModel and _heModel. Its results are the rows
	''' written through FillReportRow, the breaks from WriteSectionBreaks, and the values it leaves
	''' in Profile.ColumnCount, Profile.TableOpen and _sectionIndices.
	''' </summary>
	Private Sub WriteOptionalTables()
		' Fixed base for every group's column count: each ColumnCount assignment below is 8 plus
		' what SumElements returns for that group's flags.
		Dim xCol As Integer = 8
		' Cleared so the first group's break check reflects only what happens during rows 61-69,
		' not a table state left by earlier code.
		Profile.TableOpen = 0
	
		' An upper bound of 8 gives nine slots, one per row from 61 through 69, in the same order
		' as the If blocks that follow.
		Dim cols(8) As Integer
		cols(0) = Profile.Report61
		cols(1) = Profile.Report62
		cols(2) = Profile.Report63
		cols(3) = Profile.Report64
		cols(4) = Profile.Report65
		cols(5) = Profile.Report66
		cols(6) = Profile.Report67
		cols(7) = Profile.Report68
		cols(8) = Profile.Report69
	
		' Replaced for every group, so it only ever holds the current group's flags; after the
		' method returns it holds the flags for rows 95-100.
		_sectionIndices = cols
		' Set before any row of the group is filled, so each FillReportRow call of this group
		' receives a Profile whose ColumnCount already matches the group; for example, if
		' SumElements returns 3 here, ColumnCount is 11.
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		' Carries the row number handed to FillReportRow; it is reassigned immediately before
		' every call, so a value left from an earlier call never leaks into the next one.
		Dim tVar As Integer
		' A row is written only when its flag tests True, that is, nonzero; with every flag of a
		' group at zero no FillReportRow call runs, TableOpen stays 0 and the group produces no
		' output at all.
		If (Profile.Report61) Then
			tVar = 61
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report62) Then
			tVar = 62
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report63) Then
			tVar = 63
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report64) Then
			tVar = 64
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report65) Then
			tVar = 65
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report66) Then
			tVar = 66
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report67) Then
			tVar = 67
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report68) Then
			tVar = 68
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report69) Then
			tVar = 69
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		' Nothing in this method sets TableOpen to 1, so a break is written only if one of this
		' group's FillReportRow calls changed it through the Profile it was given.
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset so the next group's break decision ignores whatever state rows 61-69 left behind.
		Profile.TableOpen = 0
	
		' Two slots for rows 80 and 81; the same sequence of flags, ColumnCount, rows and
		' conditional break repeats for every group below.
		Dim cols2(1) As Integer
		cols2(0) = Profile.Report80
		cols2(1) = Profile.Report81
		_sectionIndices = cols2
		' Worked example: if both flags are 1 and SumElements adds them, ColumnCount becomes 8 + 2
		' = 10; with both flags at 0 it stays at the base of 8.
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report80) Then
			tVar = 80
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.Report81) Then
			tVar = 81
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Same reset as between earlier groups, so rows 85-86 decide their own section break.
		Profile.TableOpen = 0
	
		Dim cols3(1) As Integer
		cols3(0) = Profile.Report85
		cols3(1) = Profile.Report86
		_sectionIndices = cols3
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report85) Then
			tVar = 85
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.Report86) Then
			tVar = 86
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before rows 90-91 for the same reason as the earlier groups.
		Profile.TableOpen = 0
	
		Dim cols4(1) As Integer
		cols4(0) = Profile.Report90
		cols4(1) = Profile.Report91
		_sectionIndices = cols4
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report90) Then
			tVar = 90
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.Report91) Then
			tVar = 91
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before the first six-row group.
		Profile.TableOpen = 0
	
		' Upper bound 5 gives six slots; this and each remaining group cover six consecutive row
		' numbers.
		Dim cols5(5) As Integer
		cols5(0) = Profile.Report153
		cols5(1) = Profile.Report154
		cols5(2) = Profile.Report155
		cols5(3) = Profile.Report156
		cols5(4) = Profile.Report157
		cols5(5) = Profile.Report158
		_sectionIndices = cols5
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report153) Then
			tVar = 153
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report154) Then
			tVar = 154
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report155) Then
			tVar = 155
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report156) Then
			tVar = 156
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report157) Then
			tVar = 157
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report158) Then
			tVar = 158
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before rows 169-174.
		Profile.TableOpen = 0
	
		' The position of these blocks fixes the order of FillReportRow calls, so rows 169-174 are
		' always filled after 153-158 and before 121-126.
		Dim cols6(5) As Integer
		cols6(0) = Profile.Report169
		cols6(1) = Profile.Report170
		cols6(2) = Profile.Report171
		cols6(3) = Profile.Report172
		cols6(4) = Profile.Report173
		cols6(5) = Profile.Report174
		_sectionIndices = cols6
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report169) Then
			tVar = 169
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report170) Then
			tVar = 170
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report171) Then
			tVar = 171
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report172) Then
			tVar = 172
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report173) Then
			tVar = 173
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report174) Then
			tVar = 174
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before rows 121-126, which are written after higher-numbered groups.
		Profile.TableOpen = 0
	
		' Six slots for rows 121 through 126.
		Dim cols7(5) As Integer
		cols7(0) = Profile.Report121
		cols7(1) = Profile.Report122
		cols7(2) = Profile.Report123
		cols7(3) = Profile.Report124
		cols7(4) = Profile.Report125
		cols7(5) = Profile.Report126
		_sectionIndices = cols7
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report121) Then
			tVar = 121
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report122) Then
			tVar = 122
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report123) Then
			tVar = 123
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report124) Then
			tVar = 124
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report125) Then
			tVar = 125
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report126) Then
			tVar = 126
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before rows 137-142.
		Profile.TableOpen = 0
	
		' Six slots for rows 137 through 142.
		Dim cols8(5) As Integer
		cols8(0) = Profile.Report137
		cols8(1) = Profile.Report138
		cols8(2) = Profile.Report139
		cols8(3) = Profile.Report140
		cols8(4) = Profile.Report141
		cols8(5) = Profile.Report142
		_sectionIndices = cols8
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report137) Then
			tVar = 137
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report138) Then
			tVar = 138
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report139) Then
			tVar = 139
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report140) Then
			tVar = 140
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report141) Then
			tVar = 141
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report142) Then
			tVar = 142
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before rows 105-110.
		Profile.TableOpen = 0
	
		' Six slots for rows 105 through 110.
		Dim cols9(5) As Integer
		cols9(0) = Profile.Report105
		cols9(1) = Profile.Report106
		cols9(2) = Profile.Report107
		cols9(3) = Profile.Report108
		cols9(4) = Profile.Report109
		cols9(5) = Profile.Report110
		_sectionIndices = cols9
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report105) Then
			tVar = 105
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report106) Then
			tVar = 106
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report107) Then
			tVar = 107
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report108) Then
			tVar = 108
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report109) Then
			tVar = 109
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report110) Then
			tVar = 110
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
		' Reset before the final group, rows 95-100.
		Profile.TableOpen = 0
	
		' Six slots for rows 95 through 100, the last group written even though its numbers are
		' lower than most earlier groups.
		Dim cols10(5) As Integer
		cols10(0) = Profile.Report95
		cols10(1) = Profile.Report96
		cols10(2) = Profile.Report97
		cols10(3) = Profile.Report98
		cols10(4) = Profile.Report99
		cols10(5) = Profile.Report100
		_sectionIndices = cols10
		Profile.ColumnCount = xCol + SumElements(_sectionIndices)
	
		If (Profile.Report95) Then
			tVar = 95
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report96) Then
			tVar = 96
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report97) Then
			tVar = 97
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report98) Then
			tVar = 98
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report99) Then
			tVar = 99
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
		If (Profile.Report100) Then
			tVar = 100
			OddsRatioCalculator.FillReportRow(tVar, Profile, _bootModel, _heModel)
		End If
	
		' No reset follows this last check, so when the method returns TableOpen keeps whatever
		' value the rows 95-100 calls left.
		If (Profile.TableOpen = 1) Then
			ReportPrinter.WriteSectionBreaks(_heModel)
		End If
	
	End Sub

End Class
End Namespace
