Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

	''' <summary>
	''' A non-numeric value throws InvalidCastException and a value outside Int32 throws
	''' OverflowException, leaving the profile partly filled.
	''' </summary>
	Private Sub ApplyCoreSettings()
		' The primary, tertiary and quaternary stages all take their limit from record 218.
		Profile.PrimaryStage.MaxN = Reporting.MathHelper.GetMaxN(Records(218).ParagraphValues(0))
		Profile.TertiaryStage.MaxN = Reporting.MathHelper.GetMaxN(Records(218).ParagraphValues(0))
		Profile.QuaternaryStage.MaxN = Reporting.MathHelper.GetMaxN(Records(218).ParagraphValues(0))
		' CInt rounds halves to even, so a stored 2.5 becomes 2 and 3.5 becomes 4.
		Profile.Setting153 = CInt(Records(153).ParagraphValues(0))
		Profile.Setting154 = CInt(Records(154).ParagraphValues(0))
		Profile.Setting155 = CInt(Records(155).ParagraphValues(0))
		Profile.Setting156 = CInt(Records(156).ParagraphValues(0))
		Profile.Setting157 = CInt(Records(157).ParagraphValues(0))
		Profile.Setting158 = CInt(Records(158).ParagraphValues(0))
		Profile.Setting159 = CInt(Records(159).ParagraphValues(0))
		' CUInt throws OverflowException on a negative value.
		Profile.Setting22 = CUInt(Records(22).ParagraphValues(0))
		Profile.Setting160 = CInt(Records(160).ParagraphValues(0))
		Profile.Setting21 = CInt(Records(21).ParagraphValues(0))
		Profile.Setting230 = CInt(Records(230).ParagraphValues(0))
		Profile.Setting231 = CInt(Records(231).ParagraphValues(0))
		Profile.Setting232 = CInt(Records(232).ParagraphValues(0))
		Profile.Setting233 = CInt(Records(233).ParagraphValues(0))
		Profile.Setting234 = CInt(Records(234).ParagraphValues(0))
		Profile.Setting235 = CInt(Records(235).ParagraphValues(0))
		Profile.Setting236 = CInt(Records(236).ParagraphValues(0))
		Profile.Setting237 = CInt(Records(237).ParagraphValues(0))
		Profile.Setting238 = CInt(Records(238).ParagraphValues(0))
		Profile.Setting243 = CInt(Records(243).ParagraphValues(0))
		Profile.Setting244 = CInt(Records(244).ParagraphValues(0))
		Profile.Setting245 = CInt(Records(245).ParagraphValues(0))
		Profile.Setting420 = CInt(Records(420).ParagraphValues(0))
		Profile.Setting246 = CInt(Records(246).ParagraphValues(0))
		Profile.Setting247 = CInt(Records(247).ParagraphValues(0))
		Profile.Setting248 = CInt(Records(248).ParagraphValues(0))
		Profile.Setting249 = CInt(Records(249).ParagraphValues(0))
		Profile.Setting250 = CInt(Records(250).ParagraphValues(0))
		Profile.Setting251 = CInt(Records(251).ParagraphValues(0))
	End Sub
	
	''' <summary>
	''' Each selector writes only one of its three field sets. The other two keep whatever values
	''' they held before.
	''' </summary>
	Private Sub ApplyModeSettings()
		' With Option Strict Off this comparison is late-bound, so a numeric string such as "1"
		' matches 1. Any value other than 0 or 1, such as 2 or -1, falls through to the Mode2
		' fields.
		Dim mode As Object = Records(413).ParagraphValues(0)
		If mode = 0 Then
			Profile.Mode0Setting167 = CInt(Records(167).ParagraphValues(0))
			Profile.Mode0Setting168 = CInt(Records(168).ParagraphValues(0))
			Profile.Mode0Setting169 = CInt(Records(169).ParagraphValues(0))
			Profile.Mode0Setting170 = CInt(Records(170).ParagraphValues(0))
			Profile.Mode0Setting171 = CInt(Records(171).ParagraphValues(0))
			Profile.Mode0Setting172 = CInt(Records(172).ParagraphValues(0))
			Profile.Mode0Setting174 = CInt(Records(174).ParagraphValues(0))
			Profile.Mode0Setting175 = CInt(Records(175).ParagraphValues(0))
			Profile.Mode0Setting176 = CInt(Records(176).ParagraphValues(0))
			Profile.Mode0Setting177 = CInt(Records(177).ParagraphValues(0))
			Profile.Mode0Setting178 = CInt(Records(178).ParagraphValues(0))
		ElseIf mode = 1 Then 
			' Modes 1 and 2 read record 184 and skip records 169, 170, 172 and 175 to 177.
			Profile.Mode1Setting167 = CInt(Records(167).ParagraphValues(0))
			Profile.Mode1Setting168 = CInt(Records(168).ParagraphValues(0))
			Profile.Mode1Setting171 = CInt(Records(171).ParagraphValues(0))
			Profile.Mode1Setting174 = CInt(Records(174).ParagraphValues(0))
			Profile.Mode1Setting184 = CInt(Records(184).ParagraphValues(0))
			Profile.Mode1Setting178 = CInt(Records(178).ParagraphValues(0))
		Else
			Profile.Mode2Setting167 = CInt(Records(167).ParagraphValues(0))
			Profile.Mode2Setting168 = CInt(Records(168).ParagraphValues(0))
			Profile.Mode2Setting171 = CInt(Records(171).ParagraphValues(0))
			Profile.Mode2Setting174 = CInt(Records(174).ParagraphValues(0))
			Profile.Mode2Setting184 = CInt(Records(184).ParagraphValues(0))
			Profile.Mode2Setting178 = CInt(Records(178).ParagraphValues(0))
		End If
		Dim secondMode As Object = Records(98).ParagraphValues(0)
		If secondMode = 0 Then
			Profile.SecondMode0Setting256 = CInt(Records(256).ParagraphValues(0))
			Profile.SecondMode0Setting257 = CInt(Records(257).ParagraphValues(0))
		ElseIf secondMode = 1 Then 
			Profile.SecondMode1Setting256 = CInt(Records(256).ParagraphValues(0))
			Profile.SecondMode1Setting257 = CInt(Records(257).ParagraphValues(0))
		Else
			Profile.SecondMode2Setting256 = CInt(Records(256).ParagraphValues(0))
			Profile.SecondMode2Setting257 = CInt(Records(257).ParagraphValues(0))
		End If
		Dim thirdMode As Object = Records(103).ParagraphValues(0)
		If thirdMode = 0 Then
			Profile.ThirdMode0Setting261 = CInt(Records(261).ParagraphValues(0))
			Profile.ThirdMode0Setting262 = CInt(Records(262).ParagraphValues(0))
			Profile.ThirdMode0Setting263 = CInt(Records(263).ParagraphValues(0))
		ElseIf thirdMode = 1 Then 
			Profile.ThirdMode1Setting261 = CInt(Records(261).ParagraphValues(0))
			Profile.ThirdMode1Setting262 = CInt(Records(262).ParagraphValues(0))
			Profile.ThirdMode1Setting263 = CInt(Records(263).ParagraphValues(0))
		Else
			Profile.ThirdMode2Setting261 = CInt(Records(261).ParagraphValues(0))
			Profile.ThirdMode2Setting262 = CInt(Records(262).ParagraphValues(0))
			Profile.ThirdMode2Setting263 = CInt(Records(263).ParagraphValues(0))
		End If
	End Sub
End Class
End Namespace
