' Fills a fit description from the form's numbered settings sections, each read through its first
' value, before a fit runs. It sets the plot labels and transform numbers, the inner term codes
' for model class 0, the damping and iteration settings, the display and store flags, the tail
' fraction, the two-variable list and the observation count. LoadDisplayFormats runs first. The
' routine returns early with CF.FormError set when a damping setting is out of range or fewer than
' two observations exist, and this call fills no field after that point.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter
#Region "Vars"
#End Region
#Region "CheckInput"
	''' <summary>
	''' CF is passed ByRef, so each assignment below lands in the caller's variable.
	''' </summary>
	Private Sub ConfigureFit(ByRef CF As FitModels.CFitType)
		Dim J, K As Integer
		Dim N, Ch As Integer
        LoadDisplayFormats(CF)
#Region "Plot set up"
		CF.FPT.YVar = CF.YVar
		CF.FPT.LabY = CellWriter.GetVariableName(CF.VariableNames, 0, 0, CF.YVar)
		' The zero-based choice in section 2 becomes a one-based transform number, so a selection
		' of 5 gives 6, the value that later switches off the transformed plots.
		CF.FPT.YTransNo = Sections(2).Values(0) + 1
		' The transformed Y label is built from the function symbol at that transform number, a
		' string-table text and the raw Y label.
		CF.FPT.LabTranY = ValueFormatter.ResolveLabel(0, CF.FuncSym(CF.FPT.YTransNo), StringTable.GetString(3922), CF.FPT.LabY)
		CF.FPT.XVar = CF.XVar
		CF.FPT.LabX = CellWriter.GetVariableName(CF.VariableNames, 0, 0, CF.XVar)
        ' X always gets transform number 6, and its transformed label is just its raw label.
        CF.FPT.XTransNo = 6
		CF.FPT.LabTranX = CF.FPT.LabX
		Select Case CF.FPT.ModelClass
            Case 0
                ' Model class 0 has two inner slots, used at indexes 1 and 2, and the arrays are
                ' sized InnLimit, which leaves index 0 unused.
                CF.FPT.InnLimit = 2
				CF.FPT.InnNumerLimit = 2
				ReDim CF.FPT.Add(CF.FPT.InnLimit)
				ReDim CF.FPT.Inn(CF.FPT.InnLimit)
				ReDim CF.FPT.Mult(CF.FPT.InnLimit)
				N = 1			'First Variable
                ' iP1 values 1 to 5 map in reverse to codes 6 to 2, 6 maps to 7, 7 to 1 and 8 to
                ' 8, and any other value leaves slot 1 at zero.
                Select Case CF.iP1
                    Case 1
                        CF.FPT.Inn(N) = 6
                    Case 2
                        CF.FPT.Inn(N) = 5
                    Case 3
                        CF.FPT.Inn(N) = 4
                    Case 4
                        CF.FPT.Inn(N) = 3
                    Case 5
                        CF.FPT.Inn(N) = 2
                    Case 6
                        CF.FPT.Inn(N) = 7
                    Case 7
                        CF.FPT.Inn(N) = 1
                    Case 8
                        CF.FPT.Inn(N) = 8
                End Select
                ' A second term is set only when iP2 is positive, and when it equals iP1 the code
                ' comes from the 19 to 26 range instead, so iP1 = 3 and iP2 = 3 give Inn(1) = 4
                ' and Inn(2) = 22.
                If CF.iP2 > 0 Then
                    If CF.iP2 = CF.iP1 Then 'quadratic term
                        N = 2
                        Select Case CF.iP2
                            Case 1
                                CF.FPT.Inn(N) = 24
                            Case 2
                                CF.FPT.Inn(N) = 23
                            Case 3
                                CF.FPT.Inn(N) = 22
                            Case 4
                                CF.FPT.Inn(N) = 21
                            Case 5
                                CF.FPT.Inn(N) = 20
                            Case 6
                                CF.FPT.Inn(N) = 25
                            Case 7
                                CF.FPT.Inn(N) = 19
                            Case 8
                                CF.FPT.Inn(N) = 26
                        End Select
                    Else
                        N = 2
                        Select Case CF.iP2
                            Case 1
                                CF.FPT.Inn(N) = 6
                            Case 2
                                CF.FPT.Inn(N) = 5
                            Case 3
                                CF.FPT.Inn(N) = 4
                            Case 4
                                CF.FPT.Inn(N) = 3
                            Case 5
                                CF.FPT.Inn(N) = 2
                            Case 6
                                CF.FPT.Inn(N) = 7
                            Case 7
                                CF.FPT.Inn(N) = 1
                            Case 8
                                CF.FPT.Inn(N) = 8
                        End Select
                    End If
                End If
			Case 1
			Case 2
		End Select
		' Each inner slot starts with zero offset and a multiplier of 1.
		For N = 1 To CF.FPT.InnLimit
			CF.FPT.Add(N) = 0
			CF.FPT.Mult(N) = 1
		Next
#End Region
#Region "Cutoff Ontology Function"
		CF.FPT.Azero = MathHelper.ReadDouble(Sections(51).Values(0))
#End Region
#Region "Iterations"
		' A non-numeric entry in section 71 falls back to a fixed default scale.
		If IsNumeric(Sections(71).Values(0)) Then
			CF.ScaleFactor = MathHelper.ReadDouble(Sections(71).Values(0))
		Else
			CF.ScaleFactor = Math.Sqrt(1.570796326794895)
		End If
		CF.Lambda = MathHelper.ReadDouble(Sections(46).Values(0))
		CF.LambdaIncrease = MathHelper.ReadDouble(Sections(47).Values(0))
		CF.LambdaDecrease = MathHelper.ReadDouble(Sections(48).Values(0))
		CF.NashPhi = MathHelper.ReadDouble(Sections(49).Values(0))
		' Each damping value must lie between 1e-9 and 1000 and NashPhi between 0 and 100, and
		' only the first failing check reports its message. The plot fields above are already set
		' when one returns.
		If CF.Lambda < 0.000000001 Or CF.Lambda > 1000 Then
            CF.FormError = ReportSettings.MessageTexts(578)
			Exit Sub
		End If
		If CF.LambdaDecrease < 0.000000001 Or CF.LambdaDecrease > 1000 Then
            CF.FormError = ReportSettings.MessageTexts(579)
			Exit Sub
		End If
		If CF.LambdaIncrease < 0.000000001 Or CF.LambdaIncrease > 1000 Then
            CF.FormError = ReportSettings.MessageTexts(580)
			Exit Sub
		End If
		If CF.NashPhi < 0 Or CF.NashPhi > 100 Then
            CF.FormError = ReportSettings.MessageTexts(581)
			Exit Sub
		End If
		CF.MaxIters = CInt(MathHelper.ReadDouble(Sections(50).Values(0)))
		CF.ShowPercentiles = Sections(65).Values(0)
		CF.ShowNormalityTest = Sections(64).Values(0)
		CF.ShowIters = Sections(56).Values(0)
		CF.ShowRS = Sections(55).Values(0)
		CF.ShowSearch = Sections(167).Values(0)
		CF.ShowEstimation = Sections(53).Values(0)
		CF.ShowHighPrecision = Sections(62).Values(0)
		CF.ShowAOV = Sections(61).Values(0)
		CF.ShowCorrs = Sections(57).Values(0)
		CF.ShowResid = Sections(58).Values(0)
		CF.FPT.Alpha = MathHelper.ReadDouble(Sections(54).Values(0))
		' The entry is a percentage confidence turned into a tail fraction, so 95 gives (100 - 95)
		' / 100 = 0.05.
		CF.FPT.Alpha = (100 - CF.FPT.Alpha) / 100
		CF.StoreYhat = SpecParser.ReadFirstValue(0, Sections(83).Values(0))
		CF.StoreResid = SpecParser.ReadFirstValue(0, Sections(84).Values(0))
		CF.StoreLCL = SpecParser.ReadFirstValue(0, Sections(85).Values(0))
		CF.StoreUCL = SpecParser.ReadFirstValue(0, Sections(86).Values(0))
		' StoreFlag sums the four store settings, so settings of 1, 0, 1 and 0 give 2.
		CF.StoreFlag = CF.StoreYhat + CF.StoreResid + CF.StoreLCL + CF.StoreUCL
		CF.ShowProbPlotRaw = Sections(89).Values(0)
		CF.ShowProbPlotTrans = Sections(90).Values(0)
		CF.ShowFuncPlotRaw = Sections(59).Values(0)
		CF.ShowFuncPlotTrans = Sections(60).Values(0)
		CF.ShowResidPlotRaw = Sections(87).Values(0)
		CF.ShowResidPlotTrans = Sections(88).Values(0)
		CF.FPT.NumFpts = CInt(MathHelper.ReadDouble(Sections(55).Values(0)))
		' With Y transform number 6, all three transformed-scale plots are turned off.
		If CF.FPT.YTransNo = 6 Then
			CF.ShowProbPlotTrans = 0
			CF.ShowResidPlotTrans = 0
			CF.ShowFuncPlotTrans = 0
		End If
#End Region
#Region "Regression and Correlation"
		'********************Regression and Correlation*******************
		CF.FPT.NumParms = 0
		' The coefficient, fitted and bound arrays are all sized by MaxBetas.
		ReDim CF.FPT.Beta(CF.MaxBetas), CF.FBeta(CF.MaxBetas), CF.FPT.FixedBound(CF.MaxBetas)
        CF.NumVars = 2
		ReDim CF.Vt(CF.NumVars)
		CF.Vt(1).VarNo = CF.XVar
        CF.Vt(2).VarNo = CF.YVar
        ' J ends as the largest observation count among Y and both listed variables, each counted
        ' with the same Ch.
        Ch = CellWriter.GetCount()
        J = CellWriter.CountObservations(CF.YVar, Ch)
        For K = 1 To CF.NumVars
            N = CellWriter.CountObservations(CF.Vt(K).VarNo, Ch)
			If N > J Then J = N
		Next
		'*****************************************************************
		CF.FPT.LabX = ReportSettings.Columns(CF.XVar)
        CF.FPT.NumObs = J
		' Fewer than two observations stop the setup here.
		If CF.FPT.NumObs < 2 Then
            CF.FormError = StringTable.GetString(924684)
			Exit Sub
		End If
#End Region
#Region "Set Iterations counters"
		' The iteration log is reset to hold up to 50 lines, with both counters at zero.
		CF.MaxIterLines = 50
		ReDim CF.Iter(CF.MaxIterLines)
		CF.NumIterLines = 0
		CF.Iteration = 0
#End Region
	End Sub
#End Region
End Class
End Namespace
