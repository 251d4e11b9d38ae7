' Reads settings and four cell counts from the input records and checks them before any stage
' runs. LoadInputs converts sixteen record values to integers on Profile. ComputeEstimates copies
' the four counts, adjusts them by sm1 according to equalv, and passes them to Design and to three
' stages. It reads two fractions from Records(5) and Records(6) and checks that each lies strictly
' between 0 and 1. It then turns stages off according to flags and MaxN; any failed check sets
' _crossTab's error fields and returns early.
Option Strict Off
Option Explicit On
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014
	
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'                     Types
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''
	
	
	
	
	
	Private Sub LoadInputs()
		' CInt rounds fractions to the nearest integer, with halves going to even, and throws if a
		' value cannot be converted.
		Profile.ShowItem55 = CInt(Records(210).ParagraphValues(0))
		Profile.ShowItem56 = CInt(Records(211).ParagraphValues(0))
		Profile.ShowItem57 = CInt(Records(212).ParagraphValues(0))
		Profile.ShowItem58 = CInt(Records(214).ParagraphValues(0))
		Profile.ShowItem59 = CInt(Records(215).ParagraphValues(0))
		Profile.ShowItem60 = CInt(Records(216).ParagraphValues(0))
		Profile.Report95 = CInt(Records(398).ParagraphValues(0))
		Profile.Report96 = CInt(Records(399).ParagraphValues(0))
		Profile.Report97 = CInt(Records(400).ParagraphValues(0))
		Profile.Report98 = CInt(Records(401).ParagraphValues(0))
		Profile.Report99 = CInt(Records(402).ParagraphValues(0))
		Profile.Report100 = CInt(Records(403).ParagraphValues(0))
		Profile.Section101 = CInt(Records(404).ParagraphValues(0))
		Profile.Section102 = CInt(Records(405).ParagraphValues(0))
		Profile.Section103 = CInt(Records(406).ParagraphValues(0))
		Profile.Section104 = CInt(Records(407).ParagraphValues(0))
	End Sub
	
	Private Sub ComputeEstimates()
		Dim i As Double
		
		Profile.p1hatno = Profile.InputRecord.Cell11
		Profile.p1hatex = Profile.InputRecord.Cell21
		Profile.p1hatnc = Profile.InputRecord.Cell12
		Profile.p1hatcc = Profile.InputRecord.Cell22
		' With equalv 1 only zero counts become sm1; with 2 every count gets sm1 added; any other
		' value leaves the counts raw. With sm1 0.5, counts 0 and 5 give 0.5 and 5 under case 1,
		' and 0.5 and 5.5 under case 2.
		Select Case Profile.equalv
			Case 1
				If Profile.p1hatno = 0 Then Profile.p1hatno = Profile.sm1
				If Profile.p1hatnc = 0 Then Profile.p1hatnc = Profile.sm1
				If Profile.p1hatex = 0 Then Profile.p1hatex = Profile.sm1
				If Profile.p1hatcc = 0 Then Profile.p1hatcc = Profile.sm1
			Case 2
				Profile.p1hatno = Profile.p1hatno + Profile.sm1
				Profile.p1hatnc = Profile.p1hatnc + Profile.sm1
				Profile.p1hatex = Profile.p1hatex + Profile.sm1
				Profile.p1hatcc = Profile.p1hatcc + Profile.sm1
		End Select
		' Design and the stage T values are set before validation, so they still hold these values
		' when a check below exits.
		Profile.Design.p1hatno = Profile.p1hatno
		Profile.Design.p1hatnc = Profile.p1hatnc
		Profile.Design.p1hatex = Profile.p1hatex
		Profile.Design.p1hatcc = Profile.p1hatcc
		Profile.SecondaryStage.T = Profile.InputRecord
		Profile.PrimaryStage.T = Profile.InputRecord
		Profile.TertiaryStage.T = Profile.InputRecord
		
		' Runs after the sm1 adjustment, so a negative sm1 can also trip it.
		If Profile.p1hatno < 0 Or Profile.p1hatex < 0 Or Profile.p1hatnc < 0 Or Profile.p1hatcc < 0 Then
			_crossTab.FormError = Reporting.StringTable.GetString(844589)
			_crossTab.ErrorFlag = 1
			Exit Sub
		End If
		' Each pair must total at least 1: no plus nc, and ex plus cc.
		If (Profile.p1hatno + Profile.p1hatnc < 1 Or Profile.p1hatex + Profile.p1hatcc < 1) Then
			_crossTab.FormError = Reporting.StringTable.GetString(1186751)
			_crossTab.ErrorFlag = 1
			Exit Sub
		End If
		
		' The record is taken as a percentage. For example, 95 gives Design.Alpha 0.05 and
		' _bootModel.Alpha(1) 0.95.
		Profile.Design.Alpha = 1 - Reporting.MathHelper.ToNumber(Records(5).ParagraphValues(0)) / 100
		_bootModel.Alpha(1) = 1 - Profile.Design.Alpha
		Profile.TertiaryStage.Alpha = Profile.Design.Alpha
		Profile.PrimaryStage.Alpha = Profile.Design.Alpha
		Profile.SecondaryStage.Alpha = Profile.Design.Alpha
		' Active is saved before QuaternaryStage is replaced by TertiaryStage and is restored
		' afterwards, so it keeps its own flag.
		i = Profile.QuaternaryStage.Active
		Profile.QuaternaryStage = Profile.TertiaryStage
		Profile.QuaternaryStage.NumSteps = 7
		Profile.QuaternaryStage.Active = CInt(i)
		Profile.njub = Reporting.MathHelper.ToNumber(Records(6).ParagraphValues(0))
		Profile.Alpha = Profile.njub
		' Design.Alpha is checked only after it has already been copied to the stages and
		' _bootModel.
		If (Profile.Design.Alpha <= 0 Or Profile.Design.Alpha >= 1 Or Profile.njub <= 0 Or Profile.njub >= 1) Then
			_crossTab.FormError = Reporting.StringTable.GetString(1005754)
			_crossTab.ErrorFlag = 1
			Exit Sub
		End If
		' With njub 0.05 the number part is 100 × 0.05 = 5, formatted with an empty format string.
		Profile.bndns = Format(100.0 * Profile.njub, "") & Reporting.StringTable.GetString(29085)
		Profile.njubtext = Reporting.ValueFormatter.FormatValue(Profile.njub, Reporting.StringTable.GetString(180486))
		If (Profile.njump = 0) Then
			Profile.SecondaryStage.Active = 0
			Profile.QuaternaryStage.Active = 0
		End If
		If (Profile.sw_tab = 0) Then
			Profile.PrimaryStage.Active = 0
			Profile.TertiaryStage.Active = 0
		End If
		' The four adjusted counts are summed and compared with each stage's MaxN. A stage over
		' its limit is deactivated, and its CI fields are set to -1.7E+308, which is close to the
		' most negative Double.
		If (Profile.p1hatno + Profile.p1hatnc + Profile.p1hatex + Profile.p1hatcc > Profile.PrimaryStage.MaxN) Then
			Profile.PrimaryStage.Active = 0
			Profile.PrimaryStage.CI.Lower = -1.7E+308
			Profile.PrimaryStage.CI.Upper = -1.7E+308
			Profile.PrimaryStage.CI.SE = -1.7E+308
			Profile.PrimaryStage.CI.Value = -1.7E+308
		End If
		If (Profile.p1hatno + Profile.p1hatnc + Profile.p1hatex + Profile.p1hatcc > Profile.TertiaryStage.MaxN) Then
			Profile.TertiaryStage.Active = 0
			Profile.TertiaryStage.CI.Lower = -1.7E+308
			Profile.TertiaryStage.CI.Upper = -1.7E+308
			Profile.TertiaryStage.CI.SE = -1.7E+308
			Profile.TertiaryStage.CI.Value = -1.7E+308
		End If
		If (Profile.p1hatno + Profile.p1hatnc + Profile.p1hatex + Profile.p1hatcc > Profile.SecondaryStage.MaxN) Then
			Profile.SecondaryStage.Active = 0
			Profile.SecondaryStage.CI.Lower = -1.7E+308
			Profile.SecondaryStage.CI.Upper = -1.7E+308
			Profile.SecondaryStage.CI.SE = -1.7E+308
			Profile.SecondaryStage.CI.Value = -1.7E+308
		End If
		If (Profile.p1hatno + Profile.p1hatnc + Profile.p1hatex + Profile.p1hatcc > Profile.QuaternaryStage.MaxN) Then
			Profile.QuaternaryStage.Active = 0
			Profile.QuaternaryStage.CI.Lower = -1.7E+308
			Profile.QuaternaryStage.CI.Upper = -1.7E+308
			Profile.QuaternaryStage.CI.SE = -1.7E+308
			Profile.QuaternaryStage.CI.Value = -1.7E+308
		End If
		
	End Sub
End Class
End Namespace
