' Copies configuration values from numbered entries in Records into fields of Profile, taking the
' first paragraph value of each entry. ApplyCoreSettings assigns a fixed set of fields
' unconditionally. ApplyModeSettings reads three selector entries and routes the same source
' entries into one of three groups of Profile fields for each selector. Option Strict Off is what
' lets the Object selectors be compared with integer literals at run time.
Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

	Private Sub ApplyCoreSettings()
		' One value from entry 218 is parsed with ReadDouble and written to all three stages
		' shown, so they always share the same MaxN.
		Profile.PrimaryStage.MaxN = Reporting.MathHelper.ReadDouble(Records(218).ParagraphValues(0))
		Profile.TertiaryStage.MaxN = Reporting.MathHelper.ReadDouble(Records(218).ParagraphValues(0))
		Profile.QuaternaryStage.MaxN = Reporting.MathHelper.ReadDouble(Records(218).ParagraphValues(0))
		' CInt rounds fractional input to the nearest even integer (2.5 becomes 2, 3.5 becomes 4)
		' and throws if the value cannot be converted, which stops the rest of the assignments.
		Profile.ShowItem1 = CInt(Records(153).ParagraphValues(0))
		Profile.ShowItem2 = CInt(Records(154).ParagraphValues(0))
		Profile.ShowItem3 = CInt(Records(155).ParagraphValues(0))
		Profile.ShowItem4 = CInt(Records(156).ParagraphValues(0))
		Profile.ShowItem5 = CInt(Records(157).ParagraphValues(0))
		Profile.ShowItem6 = CInt(Records(158).ParagraphValues(0))
		Profile.ShowItem7 = CInt(Records(159).ParagraphValues(0))
		' CUInt throws an OverflowException on a negative value where the neighbouring CInt
		' conversions would accept it.
		Profile.ShowItem8 = CUInt(Records(22).ParagraphValues(0))
		Profile.ShowItem9 = CInt(Records(160).ParagraphValues(0))
		Profile.ShowItem10 = CInt(Records(21).ParagraphValues(0))
		Profile.Report61 = CInt(Records(230).ParagraphValues(0))
		Profile.Report62 = CInt(Records(231).ParagraphValues(0))
		Profile.Report63 = CInt(Records(232).ParagraphValues(0))
		Profile.Report64 = CInt(Records(233).ParagraphValues(0))
		Profile.Report65 = CInt(Records(234).ParagraphValues(0))
		Profile.Report66 = CInt(Records(235).ParagraphValues(0))
		Profile.Report67 = CInt(Records(236).ParagraphValues(0))
		Profile.Report68 = CInt(Records(237).ParagraphValues(0))
		Profile.Report69 = CInt(Records(238).ParagraphValues(0))
		Profile.Section70 = CInt(Records(243).ParagraphValues(0))
		Profile.Section71 = CInt(Records(244).ParagraphValues(0))
		Profile.Section72 = CInt(Records(245).ParagraphValues(0))
		' Section73 reads entry 420, outside the 243–251 run used by the surrounding Section
		' fields.
		Profile.Section73 = CInt(Records(420).ParagraphValues(0))
		Profile.Section74 = CInt(Records(246).ParagraphValues(0))
		Profile.Section75 = CInt(Records(247).ParagraphValues(0))
		Profile.Section76 = CInt(Records(248).ParagraphValues(0))
		Profile.Section77 = CInt(Records(249).ParagraphValues(0))
		Profile.Section78 = CInt(Records(250).ParagraphValues(0))
		Profile.Section79 = CInt(Records(251).ParagraphValues(0))
	End Sub
	
	Private Sub ApplyModeSettings()
		' Late-bound comparison decides the branch: 0 and 1 pick the first two groups, and any
		' other value, such as 2 or 7, falls to the Else group.
		Dim mode As Object = Records(413).ParagraphValues(0)
		If mode = 0 Then
			' Mode 0 fills eleven fields from entries 167–178, skipping 173.
			Profile.ShowItem11 = CInt(Records(167).ParagraphValues(0))
			Profile.ShowItem12 = CInt(Records(168).ParagraphValues(0))
			Profile.ShowItem13 = CInt(Records(169).ParagraphValues(0))
			Profile.ShowItem14 = CInt(Records(170).ParagraphValues(0))
			Profile.ShowItem15 = CInt(Records(171).ParagraphValues(0))
			Profile.ShowItem16 = CInt(Records(172).ParagraphValues(0))
			Profile.ShowItem18 = CInt(Records(174).ParagraphValues(0))
			Profile.ShowItem19 = CInt(Records(175).ParagraphValues(0))
			Profile.ShowItem20 = CInt(Records(176).ParagraphValues(0))
			Profile.ShowItem21 = CInt(Records(177).ParagraphValues(0))
			Profile.ShowItem22 = CInt(Records(178).ParagraphValues(0))
		ElseIf mode = 1 Then 
			' Modes 1 and 2 each fill six fields from the same entries, 167, 168, 171, 174, 184
			' and 178, into different targets. Fields of the groups that are not chosen keep
			' whatever values they already held.
			Profile.ShowItem23 = CInt(Records(167).ParagraphValues(0))
			Profile.ShowItem24 = CInt(Records(168).ParagraphValues(0))
			Profile.ShowItem25 = CInt(Records(171).ParagraphValues(0))
			Profile.ShowItem27 = CInt(Records(174).ParagraphValues(0))
			Profile.ShowItem28 = CInt(Records(184).ParagraphValues(0))
			Profile.ShowItem29 = CInt(Records(178).ParagraphValues(0))
		Else
			Profile.ShowItem30 = CInt(Records(167).ParagraphValues(0))
			Profile.ShowItem31 = CInt(Records(168).ParagraphValues(0))
			Profile.ShowItem32 = CInt(Records(171).ParagraphValues(0))
			Profile.ShowItem34 = CInt(Records(174).ParagraphValues(0))
			Profile.ShowItem35 = CInt(Records(184).ParagraphValues(0))
			Profile.ShowItem36 = CInt(Records(178).ParagraphValues(0))
		End If
		' Entry 98 chooses which Report pair receives entries 256 and 257.
		Dim secondMode As Object = Records(98).ParagraphValues(0)
		If secondMode = 0 Then
			Profile.Report80 = CInt(Records(256).ParagraphValues(0))
			Profile.Report81 = CInt(Records(257).ParagraphValues(0))
		ElseIf secondMode = 1 Then 
			Profile.Report85 = CInt(Records(256).ParagraphValues(0))
			Profile.Report86 = CInt(Records(257).ParagraphValues(0))
		Else
			Profile.Report90 = CInt(Records(256).ParagraphValues(0))
			Profile.Report91 = CInt(Records(257).ParagraphValues(0))
		End If
		' Entry 103 chooses which group of three Section fields receives entries 261 to 263.
		Dim thirdMode As Object = Records(103).ParagraphValues(0)
		If thirdMode = 0 Then
			Profile.Section82 = CInt(Records(261).ParagraphValues(0))
			Profile.Section83 = CInt(Records(262).ParagraphValues(0))
			Profile.Section84 = CInt(Records(263).ParagraphValues(0))
		ElseIf thirdMode = 1 Then 
			Profile.Section87 = CInt(Records(261).ParagraphValues(0))
			Profile.Section88 = CInt(Records(262).ParagraphValues(0))
			Profile.Section89 = CInt(Records(263).ParagraphValues(0))
		Else
			Profile.Section92 = CInt(Records(261).ParagraphValues(0))
			Profile.Section93 = CInt(Records(262).ParagraphValues(0))
			Profile.Section94 = CInt(Records(263).ParagraphValues(0))
		End If
	End Sub
End Class
End Namespace
