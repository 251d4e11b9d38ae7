' Turns raw records into survival-analysis rows, then derives group comparison statistics and
' curve point series from them. LoadData filters and decodes each record and passes each kept one
' to AddSurvivalRecord, which appends it to the row array and assigns its group number. LoadData
' then labels the groups and hands off to ComputeGroupStats. ComputeHazardRatios and the two plot
' builders read the same km structure and row array, so LoadData must run first. It is what sets
' km.N, GroupNum, NumGroups, GroupLabels and Wg.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math

Namespace Reporting
Partial Module ReportWriter3
	
	''' <summary>
	''' Reads every record the filter allows and decodes its end time, censor flag, start time and
	''' frequency. Any failing check sets skipRow, and that row is dropped. Kept rows are appended
	''' by AddSurvivalRecord, and the group list grows in steps of ten through groupCapacity.
	''' </summary>
	Sub LoadData(ByRef km As ChartTypes.KMType, ByRef rows As ChartTypes.KMRowType(), ByRef panel As FENBEFEN.PanelFrm)
		Dim censorFlag As Integer
		Dim frequency As Double
		Dim labelInfo As Object
		Dim skipRow As Integer
		Dim startTime, endTime As Double
		' Callers read FormError after return. It is set below when too few records survive.
		km.FormError = ""
		NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(799803))
		Dim censorText As String
		Dim groupIndex, rowIndex, groupCapacity, rowCount As Integer
		Dim values() As Object
		ReDim values(km.MaxColUsed)
		rowCount = CellWriter.GetCount()
		' Sized to the full record count so every kept row fits. It is trimmed to km.N once
		' loading ends.
		ReDim rows(rowCount)
		km.LPP.NumGroups = 0
		groupCapacity = 10
		ReDim km.Group(groupCapacity)
		km.OverAllMax = 0
		km.TMaxFail = 0
		For rowIndex = 1 To rowCount
			' Every 50 records a progress note is written and DoEvents lets the window repaint
			' during long loads.
			If rowIndex Mod 50 = 0 Then
				NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(920181) & rowIndex)
				ProgressReporter.DoEvents()
			End If
			If FilterEngine.IsRowAllowed(rowIndex) Then
				CellWriter.ReadRecord(rowIndex, km.NumVars, km.Vt, values, skipRow)
				If skipRow = 0 Then
					endTime = CDbl(values(km.TimeVar))
					' End times at or below Time0Min are excluded.
					If endTime <= km.Time0Min Then skipRow = 1
					' With no censor variable, every kept row counts as a failure.
					If km.CensorVar = 0 Then
						censorFlag = 1
					Else
						censorText = Trim(CStr(values(km.CensorVar)))
                        ' Blank text drops the row. CFail is tested before CCensor, so if both
                        ' hold the same text the row is a failure. Any other text follows
                        ' UnKnownType: 0 means censored, 1 means failure, and any other value
                        ' drops the row.
                        Select Case censorText
                            Case ""
                                skipRow = 1
                            Case km.CFail
                                censorFlag = 1
                            Case km.CCensor
                                censorFlag = 0
                            Case Else
                                Select Case km.UnKnownType
                                    Case 0
                                        censorFlag = 0
                                    Case 1
                                        censorFlag = 1
                                    Case Else
                                        skipRow = 1
                                End Select
                        End Select
                    End If
					If km.Time0Var > 0 Then
						startTime = CDbl(values(km.Time0Var))
						' A negative start is clipped to zero, so start -2 with end 5 becomes the
						' interval 0 to 5. A start after the end drops the row.
						If startTime < 0 Then startTime = 0
						If startTime > endTime Then skipRow = 1
					Else
						startTime = 0
					End If
					If km.FreqVar = 0 Then
						frequency = 1
					Else
						frequency = CDbl(values(km.FreqVar))
						' Frequency becomes the row's Count weight, and zero or negative weights
						' drop the row.
						If frequency <= 0 Then skipRow = 1
					End If
				End If
				If skipRow = 0 Then
					AddSurvivalRecord(values(km.GroupVar), startTime, endTime, frequency, censorFlag, groupCapacity, km, rows)
				End If
			End If
		Next rowIndex
		' obscount is the number of kept rows, not the sum of their frequencies.
		km.LPP.obscount = km.N
		ProgressReporter.DoEvents()
		' With fewer than three kept rows, the routine stops before group labels, Wg or
		' ComputeGroupStats are set up.
		If km.N < 3 Then
			km.FormError = StringTable.GetString(843432)
			Exit Sub
		End If
		ReDim Preserve rows(km.N)
		If km.GroupPos > 0 Then
			' Groups were numbered in order of first appearance. SortGroups fills GOrder, and each
			' group gets a label computed from its value.
			ColumnWriter.SortGroups(km.LPP.NumGroups, km.Group, km.GOrder, km.Vars(km.GroupPos).Var)
			ReDim km.GroupLabels(km.LPP.NumGroups)
			For groupIndex = 1 To km.LPP.NumGroups
				km.GroupLabels(groupIndex) = CellWriter.ComputeLabel(km.Group(groupIndex), km.Vars(km.GroupPos), km.ValueLabels, 0, "", labelInfo)
			Next groupIndex
		Else
			' Without a group variable there is a single group with a fixed label, and GOrder maps
			' it to itself.
			ReDim km.GroupLabels(1)
			km.GroupLabels(1) = StringTable.GetString(28070)
			ReDim km.GOrder(1)
			km.GOrder(1) = 1
		End If
		km.NumGroups = km.LPP.NumGroups
		' Wg must exist before ComputeGroupStats. The plot builder later reads each group's
		' TMaxFail and TMaxCensor from it.
		ReDim km.Wg(km.NumGroups)
		ComputeGroupStats(km, rows, panel)
		ProgressReporter.DoEvents()
	End Sub
	
    ''' <summary>
    ''' Appends one row at index km.N + 1, relying on the caller having sized rows large enough. It
    ''' keeps OverAllMax over every start and end time, and TMaxFail over failure rows only. Groups
    ''' are matched by a linear search using the group variable's data type, so numbers follow first
    ''' appearance. capacity is ByRef so the caller's counter stays in step when km.Group grows. For
    ''' example, the 11th distinct group raises capacity from 10 to 20.
    ''' </summary>
    Sub AddSurvivalRecord(ByVal groupValue As Object, ByVal startTime As Double, ByVal endTime As Double, ByVal count As Double, ByVal censor As Integer, ByRef capacity As Integer, ByRef km As ChartTypes.KMType, ByRef rows As ChartTypes.KMRowType())
        Dim found As Boolean
        Dim matchIndex, groupIndex As Integer

        km.N = km.N + 1
        With rows(km.N)
            .Censor = censor
            .Count = count
            .Time = endTime
            .Time0 = startTime
            If .Censor = 1 Then
                If km.TMaxFail < endTime Then km.TMaxFail = endTime
                If km.TMaxFail < startTime Then km.TMaxFail = startTime
            End If
            If km.OverAllMax < endTime Then km.OverAllMax = endTime
            If km.OverAllMax < startTime Then km.OverAllMax = startTime
            If km.GroupPos > 0 Then
                .Group = groupValue
                found = False
                For groupIndex = 1 To km.LPP.NumGroups
                    If DataTypeComparer.ValuesEqual(km.Vars(km.GroupPos).Var.DataType, groupValue, km.Group(groupIndex)) Then
                        found = True
                        matchIndex = groupIndex
                        Exit For
                    End If
                Next groupIndex
                If Not found Then
                    km.LPP.NumGroups = km.LPP.NumGroups + 1
                    If km.LPP.NumGroups > capacity Then
                        capacity = capacity + 10
                        ReDim Preserve km.Group(capacity)
                    End If
                    km.Group(km.LPP.NumGroups) = .Group
                    .GroupNum = km.LPP.NumGroups
                Else
                    .GroupNum = matchIndex
                End If
            Else
                ' Without a group variable, every row is forced into group 1.
                .Group = 1
                .GroupNum = 1
                km.LPP.NumGroups = 1
                km.Group(1) = 1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns -ln(value) for positive input, so 0.5 gives about 0.693. Zero or negative input
    ''' returns -1.7E+308 instead of raising an error.
    ''' </summary>
    Function NegativeLog(ByRef value As Double) As Double
		If value > 0 Then
			NegativeLog = -Log(value)
		Else
			NegativeLog = -1.7E+308
		End If
	End Function
	
	Sub SetPictureSize(ByRef plotType As Integer, ByRef plotInput As ReportTypes.ScatPlotInType, ByRef km As ChartTypes.KMType)
		' Plot types 2, 3 and 4 all map PlotSize 0 to flag 1 and anything else to 10. Other plot
		' types leave the flag unchanged.
		Select Case plotType
			Case 2 'survivor function
				If km.PlotSize = 0 Then
					plotInput.PictureSizeFlag = 1
				Else
					plotInput.PictureSizeFlag = 10
				End If
			Case 3 'Hazard Rate function
				If km.PlotSize = 0 Then
					plotInput.PictureSizeFlag = 1
				Else
					plotInput.PictureSizeFlag = 10
				End If
			Case 4
				If km.PlotSize = 0 Then
					plotInput.PictureSizeFlag = 1
				Else
					plotInput.PictureSizeFlag = 10
				End If
		End Select
	End Sub
	
	''' <summary>
	''' Scans rows for distinct failure times. At each one it counts the at-risk weight and the
	''' deaths per group, keeping totals in index 0, and stores them as Ri, Di, Z and ZS on the
	''' first row that had that time. It also accumulates pairwise observed-versus-expected sums in
	''' km.H, then combines the per-time scores under ten weightings into km.Z, km.ZS and km.Cs.
	''' Each distinct time rescans all rows. With one group or none, it exits and leaves those
	''' arrays untouched.
	''' </summary>
	Sub ComputeHazardRatios(ByRef km As ChartTypes.KMType, ByRef rows As ChartTypes.KMRowType(), ByRef panel As FENBEFEN.PanelFrm)
		Dim survival As Double
		Dim found As Integer
		Dim indicator As Double
		Dim deaths() As Double
		Dim expectedA, expectedB, varianceFactor, term, weight, covariance As Double
		Dim groupA, groupB, test As Integer
        Dim sortOrder() As Integer
		Dim index, other As Integer
		Dim atRiskA, atRiskB As Double
		Dim rowCount, groupCount As Integer

		rowCount = km.N
		groupCount = km.NumGroups
		' The per-time scores sum to zero across groups, so only the first groupCount - 1 enter
		' the quadratic form.
		Dim lastGroup As Integer = groupCount - 1
		If groupCount <= 1 Then
			Exit Sub
		End If
		km.NumTests = 10
		ReDim km.Z(km.NumTests, groupCount)
		ReDim km.ZS(km.NumTests, groupCount, groupCount)
		ReDim km.H(groupCount, groupCount)
		Dim atRisk() As Double
		Dim events, survivors As Double
		Dim failTimes() As Double
		Dim total, failTime, varianceTerm As Double
		Dim weights(km.NumTests) As Double
		Dim adjustedSurvival As Double
		Dim timeRows() As Integer
		ReDim failTimes(rowCount)
		ReDim timeRows(rowCount)
		Dim timeCount As Integer = 0
		For index = 1 To rowCount
			If index Mod 100 = 0 Then
				NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1086113) & index.ToString)
			End If
			With rows(index)
				If .Censor = 1 Then
					failTime = .Time
					found = 0
					For other = 1 To timeCount
						If failTime = failTimes(other) Then
							found = 1
							Exit For
						End If
					Next other
					If found = 0 Then
						timeCount = timeCount + 1
						failTimes(timeCount) = failTime
						timeRows(timeCount) = index
						ReDim deaths(groupCount)
						ReDim atRisk(groupCount)
						For other = 1 To rowCount
							With rows(other)
								' A row is at risk at time t when Time0 < t <= Time. Deaths count
								' only failures exactly at t, so a row spanning 0 to 5 is at risk
								' and can die at t = 5 but not at t = 0.
								If failTime <= .Time AndAlso failTime > .Time0 Then
									groupA = .GroupNum
									atRisk(groupA) = atRisk(groupA) + .Count
									If .Censor = 1 And failTime = .Time Then
										deaths(groupA) = deaths(groupA) + .Count
									End If
								End If
							End With
						Next other
						For groupA = 1 To groupCount
							atRisk(0) = atRisk(0) + atRisk(groupA)
							deaths(0) = deaths(0) + deaths(groupA)
						Next groupA
						.Ri = atRisk(0)
						.Di = deaths(0)
						If atRisk(0) > 0 Then
							' Hypergeometric factor D(N-D)/(N-1). For example, N = 10 and D = 2
							' give 8/9*2, about 1.78. With N = 1 it falls back to D.
							If atRisk(0) > 1 Then
								varianceFactor = ((atRisk(0) - deaths(0)) / (atRisk(0) - 1)) * deaths(0)
							Else
								varianceFactor = deaths(0)
							End If
							ReDim .Z(groupCount)
							ReDim .ZS(groupCount, groupCount)
							' Each ordered pair of groups is compared using only those two groups'
							' counts. For example, at risk 6 and 4 with one death each gives Ea =
							' 1.2 and Eb = 0.8, and V grows by 6*4/100*2*8/9, about 0.427.
							For groupA = 1 To groupCount
								For groupB = 1 To groupCount
									If groupA <> groupB Then
										events = deaths(groupA) + deaths(groupB)
										survivors = atRisk(groupA) - deaths(groupA) + atRisk(groupB) - deaths(groupB)
										atRiskA = atRisk(groupA)
										atRiskB = atRisk(groupB)
										total = events + survivors
										If total > 0 Then
											expectedA = events * atRiskA / total
											expectedB = events * atRiskB / total
											km.H(groupA, groupB).Oa = km.H(groupA, groupB).Oa + deaths(groupA)
											km.H(groupA, groupB).Ob = km.H(groupA, groupB).Ob + deaths(groupB)
											km.H(groupA, groupB).Ea = km.H(groupA, groupB).Ea + expectedA
											km.H(groupA, groupB).EB = km.H(groupA, groupB).EB + expectedB
                                            If total > 1 Then
                                                varianceTerm = atRiskA * atRiskB / total / total * events * survivors / (total - 1)
                                                km.H(groupA, groupB).V = km.H(groupA, groupB).V + varianceTerm
                                            End If
                                        End If
									End If
								Next groupB
							Next groupA
							For groupA = 1 To groupCount
								If atRisk(groupA) > 0 Then
                                    ' Z is observed minus expected deaths for the group: d_g -
                                    ' n_g*D/N. ZS is its covariance,
                                    ' varianceFactor*(n_a/N)*(indicator - n_b/N). Groups with
                                    ' nobody at risk keep the zeros left by the ReDim.
                                    term = atRisk(groupA) * ((deaths(groupA) / atRisk(groupA)) - (deaths(0) / atRisk(0)))
                                    .Z(groupA) = term
                                    term = atRisk(groupA) / atRisk(0)
                                    For groupB = 1 To groupCount
                                        If groupA = groupB Then
                                            indicator = 1
                                        Else
                                            indicator = 0
                                        End If
                                        If atRisk(groupB) > 0 Then
                                            weight = indicator - (atRisk(groupB) / atRisk(0))
                                            covariance = varianceFactor * term * weight
                                            .ZS(groupA, groupB) = covariance
                                        End If
                                    Next groupB
                                End If
							Next groupA
						End If
					End If
				End If
			End With
		Next index
		If timeCount > 0 Then
			For groupA = 1 To groupCount
				NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1086138) & groupA.ToString)
				For groupB = 1 To groupCount
					If groupA <> groupB Then
						With km.H(groupA, groupB)
							' Pair summaries are formed only when both expected counts are
							' positive, so the divisions below stay finite.
							If .Ea > 0 And .EB > 0 Then
								' LRatioCM.SE first holds 1/Ea + 1/Eb, which scales the test
								' statistic. It becomes a standard error only at the square root
								' further down, so that order must be kept.
								.LRatioCM.SE = (1 / .Ea) + (1 / .EB)
								' LR Test for Common Hazard Ratio
								.CS_CM.Ts = .LRatioCM.SE * (.Oa - .Ea) ^ 2
                                .CS_CM.Prob = 1.0 - NormalDistribution.ChiSquareCdf(.CS_CM.Ts, 1)
								' Mantel-Haenszel Test for Common Hazard Ratio
								If .V > 0 Then
									.CS_MH.Ts = (CDbl(.Oa - .Ea) ^ 2) / .V
                                    .CS_MH.Prob = 1.0 - NormalDistribution.ChiSquareCdf(.CS_MH.Ts, 1)
								End If
								.LRatioCM.SE = Math.Sqrt(System.Math.Abs(.LRatioCM.SE))
								' Each group's observed/expected ratio is taken, and their
								' quotient is the hazard ratio. For example, Oa = 3, Ea = 2, Ob =
								' 1, Eb = 2 gives 1.5/0.5 = 3. The interval is built on the log
								' scale with ZAlpha and exponentiated back.
								.Hra = CDbl(.Oa / .Ea)
								.Hrb = CDbl(.Ob / .EB)
								If .Hrb > 0 Then
									.RatioCM.Value = (.Hra / .Hrb)
									If .RatioCM.Value > 0 Then
										.LRatioCM.Value = Log(CDbl(.RatioCM.Value))
										.LRatioCM.Lower = .LRatioCM.Value - (km.ZAlpha * .LRatioCM.SE)
										.LRatioCM.Upper = .LRatioCM.Value + (km.ZAlpha * .LRatioCM.SE)
                                        .RatioCM.Lower = Math.Exp(.LRatioCM.Lower)
                                        .RatioCM.Upper = Math.Exp(.LRatioCM.Upper)
									End If
								End If
                                ' The Mantel-Haenszel log ratio is (Oa - Ea)/V, with standard
                                ' error 1/sqrt(V). Both need V > 0.
                                If .V > 0 Then .LRatioMH.SE = 1 / Math.Sqrt(.V)

                                If .V > 0 Then
									.LRatioMH.Value = CDbl(.Oa - .Ea) / .V
									.LRatioMH.Lower = .LRatioMH.Value - (km.ZAlpha * .LRatioMH.SE)
									.LRatioMH.Upper = .LRatioMH.Value + (km.ZAlpha * .LRatioMH.SE)
									.RatioMH.Value = Math.Exp(.LRatioMH.Value)
                                    .RatioMH.Lower = Math.Exp(.LRatioMH.Lower)
                                    .RatioMH.Upper = Math.Exp(.LRatioMH.Upper)
                                End If
                            End If
                        End With
                    End If
				Next groupB
            Next groupA
            ' The loop below visits failure times through sortOrder. The running survival products
            ' feed the weights, so the visiting order changes the weights each time receives.
            ArraySorter.RankIndices(timeCount, failTimes, sortOrder)
			adjustedSurvival = 1
			survival = 1
			For index = 1 To timeCount
				If index Mod 100 = 0 Then
					NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(1086167) & index.ToString)
				End If
				other = timeRows(sortOrder(index))
				With rows(other)
					' adjustedSurvival is updated with Ri + 1 before the weights are taken.
					' survival is updated only afterwards, so weights 6 to 10 use its value just
					' before this time. For example, Ri = 10 and Di = 1 multiply adjustedSurvival
					' by 10/11 now, and survival by 0.9 after the weights.
					adjustedSurvival = adjustedSurvival * (1 - (.Di / (.Ri + 1)))
				End With
                ' Test 1 is unweighted. Tests 2 and 3 weight by the at-risk count and its square
                ' root. Tests 4 and 5 use adjustedSurvival. Tests 6 to 10 use powers of survival
                ' and of 1 - survival.
                weights(1) = 1

                With rows(other)
                    weights(2) = .Ri
                    weights(3) = Math.Sqrt(Math.Abs(.Ri))
                    weights(4) = adjustedSurvival
                    weights(5) = adjustedSurvival * .Ri / (.Ri + 1)
                    weights(9) = 1 - survival
                    weights(6) = survival
                    weights(8) = survival * (1 - survival)
                    weights(7) = Math.Sqrt(survival) * Math.Sqrt(1 - survival)
                    weights(10) = Math.Sqrt(survival) * (1 - survival) * (1 - survival)
                    If .Ri > 0 Then
						survival = survival * (1 - (.Di / .Ri))
					End If
					For groupA = 1 To groupCount
                        For test = 1 To km.NumTests
                            ' Scores add with weight w and covariances with w squared, which gives
                            ' the variance of the weighted sum.
                            km.Z(test, groupA) = km.Z(test, groupA) + (.Z(groupA) * weights(test))
                        Next test
                        For groupB = 1 To groupCount
                            For test = 1 To km.NumTests
                                km.ZS(test, groupA, groupB) = km.ZS(test, groupA, groupB) + (.ZS(groupA, groupB) * weights(test) * weights(test))
                            Next test
                        Next groupB
                    Next groupA
                End With
            Next index
        End If
		' Each test's chi-square-style value comes from its own slice of Z and ZS. If no failure
		' times were found, those slices are all zero.
		ReDim km.Cs(km.NumTests)
        For test = 1 To km.NumTests
            MatrixInversion.QuadraticFormSlice(lastGroup, test, km.Z, km.ZS, km.Cs(test))
        Next test
    End Sub
	
	''' <summary>
	''' Builds a step curve for one group, starting at time 0 with 1 for survival or 0 for hazard.
	''' Each failure row adds two points at its time, the old level and then the new one, which
	''' draws the vertical drop. Censored rows add a point with flag 1 and zero limits at the
	''' current level. A censored row sharing the latest failure time uses lastValue, the level
	''' before that failure's drop.
	''' </summary>
	Sub BuildSurvivalPlotData(ByVal plotKind As PlotWriter.ChartState, ByVal groupIndex As Integer, ByRef km As ChartTypes.KMType, ByRef rows As ChartTypes.KMRowType(), ByRef plotData As ScatterPlots.LinePlotDataType)
        Dim lower, upper, startTime, value As Double
        Dim lastTime, lastValue As Double
        Dim rowIndex As Integer

        If km.N < 1 Then
            Exit Sub
		End If
		plotData.Label = km.GroupLabels(groupIndex)
		plotData.XMinMax.Min = km.TMin
		plotData.XMinMax.Max = km.TMax
        ReDim Preserve plotData.XYData(0)
        Select Case plotKind
            Case PlotWriter.ChartState.Survival
                value = 1
                upper = 1
                lower = 1
            Case PlotWriter.ChartState.Hazard
                value = 0
                upper = 0
                lower = 0
                plotData.YMinMax.Min = km.HazardMin
                plotData.YMinMax.Max = km.HazardMax
                plotData.CLMinMax.Min = km.HazardCLMin
                plotData.CLMinMax.Max = km.HazardCLMax
        End Select

        startTime = 0

        PlotWriter.AddPoint(startTime, value, lower, upper, 0, plotData)
        lastTime = startTime
        lastValue = value

        For rowIndex = 1 To km.N
            With rows(rowIndex)
                If .GroupNum = groupIndex Then
                    ' Censor is tested as a Boolean, so any nonzero value counts as a failure.
                    If .Censor Then
                        If lastTime <> .Time Then
                            lastTime = .Time
                            lastValue = value
                        End If
                        PlotWriter.AddPoint(.Time, value, lower, upper, 0, plotData)
                        Select Case plotKind
                            Case PlotWriter.ChartState.Survival
                                value = CDbl(.ST.Value)
                                upper = CDbl(.ST.Upper)
                                lower = CDbl(.ST.Lower)
                            Case PlotWriter.ChartState.Hazard
                                value = CDbl(.HT.Value)
                                upper = CDbl(.HT.Upper)
                                lower = CDbl(.HT.Lower)
                        End Select
                        PlotWriter.AddPoint(.Time, value, lower, upper, 0, plotData)
                    ElseIf .Time = lastTime Then
                        PlotWriter.AddPoint(.Time, lastValue, 0, 0, 1, plotData)
                    Else
                        PlotWriter.AddPoint(.Time, value, 0, 0, 1, plotData)
                    End If
                End If
            End With
		Next 
		' If the group's last censoring is later than its last failure, the curve is carried flat
		' out to that time.
		If km.Wg(groupIndex).TMaxFail < km.Wg(groupIndex).TMaxCensor AndAlso plotData.NumDataPoints > 1 Then
            PlotWriter.AddPoint(km.Wg(groupIndex).TMaxCensor, value, lower, upper, 0, plotData)
        End If
		' Trims the point array to the number of points actually added.
		ReDim Preserve plotData.XYData(plotData.NumDataPoints)
	End Sub
	
	''' <summary>
	''' Emits one point per survivor index for the group. X comes from row 0 of HazNP, and Y and its
	''' limits come from the group's row. Axis ranges come from the failure-time span and the stored
	''' hazard extremes.
	''' </summary>
	Sub BuildHazardPlotData(ByVal groupIndex As Integer, ByRef km As ChartTypes.KMType, ByRef rows As ChartTypes.KMRowType(), ByRef plotData As ScatterPlots.LinePlotDataType)
		If km.N < 1 Then
			Exit Sub
		End If
		plotData.Label = km.GroupLabels(groupIndex)
		plotData.XMinMax.Min = km.TMinFail
		plotData.XMinMax.Max = km.TMaxFail
		plotData.YMinMax.Min = km.MinHazardRate
		plotData.YMinMax.Max = km.MaxHazardRate
		plotData.CLMinMax.Min = km.MinHazardRateCL
		plotData.CLMinMax.Max = km.MaxHazardRateCL
		ReDim Preserve plotData.XYData(0)
		Dim Hz, HzL, HzU As Double
		Dim survivorIndex As Integer
		For survivorIndex = 1 To km.LPP.NumSurvivors
			Hz = km.HazNP(groupIndex, survivorIndex)
			HzL = km.HazNPCLL(groupIndex, survivorIndex)
			HzU = km.HazNPCLU(groupIndex, survivorIndex)
			PlotWriter.AddPoint(km.HazNP(0, survivorIndex), Hz, HzL, HzU, 0, plotData)
		Next 
		' Trims the point array to the number of points actually added.
		ReDim Preserve plotData.XYData(plotData.NumDataPoints)
	End Sub
End Module
End Namespace
