' Reads one fit specification from a cell-record array E into the fit structure D, taking the
' first paragraph value of records at fixed positions. Labels, number formats, damping settings
' and parameter bounds are filled in first. The damping values and the two bound sets are then
' checked in order, and the first failure sets D.FormError and returns early. If every check
' passes, display and store options, the variable table and, when enabled, the bootstrap settings
' are read as well.
Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class MichaelisMenten

#Region " Methods and Functions "
 

	''' <summary>
	''' D is filled in place, and E must reach index 92. Callers need to check D.FormError, because
	''' an early return leaves every field after the failing check unread.
	''' </summary>
	Private Sub ReadFitParameters(ByRef D As FitModels.CFitType, ByRef E() As ReportTypes.CellRecord)

		D.FuncName = New String(7) {}
		D.FuncName(1) = StringTable.GetString(924253)
        D.FuncName(2) = StringTable.GetString(924268)
		D.FuncName(3) = StringTable.GetString(924275)
		D.FuncName(4) = StringTable.GetString(924294)
		D.FuncName(5) = StringTable.GetString(924305)
        D.FuncName(6) = StringTable.GetString(3922)
        D.FuncName(7) = StringTable.GetString(924320)

		D.VariableNames = E(18).ParagraphValues(0)
		D.ValueLabels = E(81).ParagraphValues(0)

        ' The record-61 text goes through a late-bound Strings member before it is split into
        ' D.XVals, with each value held within ±1.7E+308; the returned count drives the copy
        ' below.
        D.NXVals = StringSplitter.GetValueList(0, NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {E(61).ParagraphValues(0)}, Nothing, Nothing, Nothing), D.XVals, -1.7E+308, 1.7E+308)

		' ReDim to NXVals gives slots 0..NXVals, and the loop fills 1..NXVals, matching the
		' 1-based XVals.
		If D.NXVals > 0 Then

			D.BT.NXVals = D.NXVals
			ReDim D.BT.XVals(D.NXVals)

			For J = 1 To D.NXVals
				D.BT.XVals(J) = D.XVals(J)
			Next J

		End If

		D.Dbl = E(19).ParagraphValues(0)

		' A stored 1 becomes 0 and any other value becomes 2; that result is then passed to all
		' five GetFormat calls.
		If D.Dbl = 1 Then
			D.Dbl = 0
		Else
			D.Dbl = 2
		End If

        D.FmtB = ValueFormatter.GetFormat(E(68).ParagraphValues(0), D.Dbl)
		D.FmtPr = ValueFormatter.GetFormat(E(67).ParagraphValues(0), D.Dbl)
		D.FmtX = ValueFormatter.GetFormat(E(66).ParagraphValues(0), D.Dbl)
		D.FmtY = ValueFormatter.GetFormat(E(65).ParagraphValues(0), D.Dbl)
		D.FmtSS = ValueFormatter.GetFormat(E(64).ParagraphValues(0), D.Dbl)

        RandomSource.SeedFrom(E(63).ParagraphValues(0), D.Seed)
		' Taking Abs means a negative entry still counts as active.
		D.MCActive = Math.Abs(MathHelper.fCEditVal(E(45).ParagraphValues(0)))

		D.MCIters = MathHelper.fCEditVal(E(17).ParagraphValues(0))
		D.YVar = SpecParser.ReadFirstValue(1, E(1).ParagraphValues(0))

		D.FPT.LabY = CellWriter.GetVariableName(D.VariableNames, 0.0R, 0, D.YVar)

		D.FPT.YTransNo = E(2).ParagraphValues(0) + 1
		D.FPT.LabTranY = ValueFormatter.ResolveLabel(0, D.FuncName(D.FPT.YTransNo), StringTable.GetString(3922), D.FPT.LabY)

		D.XVar = SpecParser.ReadFirstValue(1, E(3).ParagraphValues(0))

		D.FPT.LabX = CellWriter.GetVariableName(D.VariableNames, 0.0R, 0, D.XVar)
		D.FVar = SpecParser.ReadFirstValue(0, E(91).ParagraphValues(0))

		' A selection of zero or less leaves no F variable, so FVarName is not set.
		If D.FVar > 0 Then

			D.FVarName = CellWriter.GetVariableName(D.VariableNames, 0.0R, 0, D.FVar)

		End If

		D.GVar = SpecParser.ReadFirstValue(0, E(92).ParagraphValues(0))

		If D.GVar > 0 Then

			D.GVarName = CellWriter.GetVariableName(D.VariableNames, 0.0R, 0, D.GVar)

		End If

		D.FPT.XTransNo = E(4).ParagraphValues(0) + 1
		D.FPT.LabTranX = ValueFormatter.ResolveLabel(0, D.FuncName(D.FPT.XTransNo), StringTable.GetString(3922), D.FPT.LabX)

		D.Bias = E(6).ParagraphValues(0)
		D.FPT.Azero = MathHelper.fCEditVal(E(16).ParagraphValues(0))
		D.FPT.ModelType = 8
		D.SkipLineAfter = E(80).ParagraphValues(0)

		D.Lambda = MathHelper.fCEditVal(E(11).ParagraphValues(0))
		D.LambdaIncrease = MathHelper.fCEditVal(E(12).ParagraphValues(0))
		D.LambdaDecrease = MathHelper.fCEditVal(E(13).ParagraphValues(0))
		D.NashPhi = MathHelper.fCEditVal(E(14).ParagraphValues(0))

		' Lambda and both factors must lie in [1E-9, 1000] and NashPhi in [0, 100]; for example,
		' Lambda 2000 fails with message 578.
		If D.Lambda < 0.000000001R Or D.Lambda > 1000.0R Then

			D.FormError = ReportSettings.MessageTexts(578)

			Exit Sub

		End If

		If D.LambdaIncrease < 0.000000001R Or D.LambdaIncrease > 1000.0R Then

			D.FormError = ReportSettings.MessageTexts(579)

			Exit Sub

		End If

		If D.LambdaDecrease < 0.000000001R Or D.LambdaDecrease > 1000.0R Then

			D.FormError = ReportSettings.MessageTexts(580)

			Exit Sub

		End If

		If D.NashPhi < 0.0R Or D.NashPhi > 100.0R Then

			D.FormError = ReportSettings.MessageTexts(581)

			Exit Sub

		End If

		' Bound gets slots 0..10, which SetParameterBounds fills for both parameters.
		ReDim D.Bound(11 - 1)
        ' SetParameterBounds reports problems through D.FPT.FormError, which is copied up before
        ' returning.
        SetParameterBounds(1, D, 112, 151, 152, 153, 154, E)

		If Len(D.FPT.FormError) > 0 Then

			D.FormError = D.FPT.FormError

			Exit Sub

		End If

        SetParameterBounds(2, D, 114, 155, 156, 157, 158, E)

		If Len(D.FPT.FormError) > 0 Then

			D.FormError = D.FPT.FormError

			Exit Sub

		End If

		D.MaxIters = MathHelper.fCEditVal(E(15).ParagraphValues(0))
		D.ShowFTest = E(78).ParagraphValues(0)
		D.ShowPV = E(77).ParagraphValues(0)
		D.ShowIterSum = E(8).ParagraphValues(0)
		D.ShowRS = E(7).ParagraphValues(0)
		D.ShowME = E(9).ParagraphValues(0)
		D.ShowMLE = E(5).ParagraphValues(0)
		D.ShowAOV = E(10).ParagraphValues(0)
		D.ShowIters = E(22).ParagraphValues(0)
		D.ShowCorrs = E(23).ParagraphValues(0)
		D.ShowResid = E(24).ParagraphValues(0)
		D.FPT.ShowPL = E(53).ParagraphValues(0)

		D.Alpha = MathHelper.fCEditVal(E(20).ParagraphValues(0))
		' For example, Alpha 0.05 gives 100 × 0.95 = 95, formatted and then suffixed.
		D.CLAlpha = Format(100.0R * (1.0R - D.Alpha), StringTable.GetString(896481)) & StringTable.GetString(29085)

		D.StoreYhat = SpecParser.ReadFirstValue(0, E(83).ParagraphValues(0))
		D.StoreResid = SpecParser.ReadFirstValue(0, E(84).ParagraphValues(0))
		D.StoreLCL = SpecParser.ReadFirstValue(0, E(85).ParagraphValues(0))
		D.StoreUCL = SpecParser.ReadFirstValue(0, E(86).ParagraphValues(0))
		' StoreFlag is the sum of the four store selections.
		D.StoreFlag = D.StoreYhat + D.StoreResid + D.StoreLCL + D.StoreUCL

		D.ShowProbPlotRaw = E(29).ParagraphValues(0)
		D.ShowProbPlotTrans = E(30).ParagraphValues(0)
		D.ShowFuncPlotRaw = E(25).ParagraphValues(0)
		D.ShowFuncPlotTrans = E(26).ParagraphValues(0)

		D.ShowCumFuncPlotRaw = E(79).ParagraphValues(0)
		D.ShowCumFuncPlotTrans = E(62).ParagraphValues(0)

		D.ShowResidPlotRaw = E(27).ParagraphValues(0)
		D.ShowResidPlotTrans = E(28).ParagraphValues(0)
		D.FPT.NumFpts = MathHelper.fCEditVal(E(21).ParagraphValues(0))
		D.NumVars = 2
        ' Upper index 4 leaves room for X and Y at slots 1 and 2 plus optional F and G; with no F,
        ' G lands at slot 3, and GVarP records that.
        ReDim D.Vt(D.NumVars + 2)
		D.Vt(1).VarNo = D.XVar
		D.Vt(2).VarNo = D.YVar

		If D.FVar > 0 Then

			D.NumVars = D.NumVars + 1
			D.Vt(D.NumVars).VarNo = D.FVar
			D.FVarP = D.NumVars

		End If

		If D.GVar > 0 Then

			D.NumVars = D.NumVars + 1
			D.Vt(D.NumVars).VarNo = D.GVar
			D.Vt(D.NumVars).InternalType = Enums._InternalType.TextOrNumeric
			D.GVarP = D.NumVars

		End If

		D.MCNXVals = Math.Abs(MathHelper.fCEditVal(E(73).ParagraphValues(0)))
		D.BT.Active = Math.Abs(MathHelper.fCEditVal(E(69).ParagraphValues(0)))

		' Abs is applied first, so an entry of -1 also turns bootstrapping on.
		If D.BT.Active = 1.0R Then

			' BT.Azero ends as the smaller of Epsilon and 1E-20.
			D.BT.Azero = ReportSettings.Epsilon

			If D.BT.Azero > 1.0E-20 Then

				D.BT.Azero = 1.0E-20

			End If

			D.BT.Nb = MathHelper.fCEditVal(E(76).ParagraphValues(0))
			D.BT.Redos = MathHelper.fCEditVal(E(74).ParagraphValues(0))
			D.BT.Percentiles = E(71).ParagraphValues(0) + 1
			D.BT.CL_Type = E(72).ParagraphValues(0)
			' Alpha values are held within 0.5 to 0.99999999.
			D.BT.NAlphas = StringSplitter.GetValueList(0, NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {E(70).ParagraphValues(0)}, Nothing, Nothing, Nothing), D.BT.Alpha, 0.5R, 0.99999999R)

		End If

	End Sub

#End Region

End Class
End Namespace
