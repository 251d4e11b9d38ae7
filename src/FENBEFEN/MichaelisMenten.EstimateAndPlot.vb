' Produces the Michaelis–Menten part of a curve-fit report: a header for each group's parameter
' table, estimates of KM and Vmax with their variances for one group, and a plot of all groups'
' points. EstimateMichaelisMenten reads a group's transformed observations and writes its results
' back into that group's record. ShowCurvePlot flattens every group into one plot array and passes
' it, with copies of the fit settings, to GroupUpdater. Throughout, -1.7E+308 marks a missing
' value, both in input data and in estimates that could not be computed.
Imports Reporting
Imports Reporting.FitModels
Imports Reporting.ScatterPlots

Namespace FENBEFEN

Partial Public NotInheritable Class MichaelisMenten

	''' <summary>
	''' Only level 13 writes anything. It writes a title, which is a fixed text for a single group
	''' or otherwise names the grouping variable and the label of group IOrdr. It then switches to a
	''' second ruler and writes two rows of column headers.
	''' </summary>
	Private Sub RenderGroupHeader( _
		ByVal ILevel As Integer, _
		ByVal IOrdr As Integer, _
		ByVal FPT As FitModels.CFitType, _
		ByVal CG As FitModels.CFGroupType(), _
		ByVal CsetRuler As ReportTypes.RulerType(), _
		ByVal Ttype As ReportTypes.HeType _
	)

		Dim S As String
		Dim ICol, Jcol As Integer

		Select Case ILevel
			Case 13
				Ttype.TitleRuler = CsetRuler(1)
				ReportPrinter.WriteTitleBlock(Ttype)
				ReportPrinter.ApplyTabStops(CsetRuler(1), Ttype)

				' Formatting is set to (1,1) for the title and reset to (0,0) after the column
				' headers.
				ICol = 1 : Jcol = 1
				ReportPrinter.ApplyFormatting(Ttype, ICol, Jcol)
				If FPT.NGrps = 1 Then
					S = StringTable.GetString(858569)
				Else
					S = StringTable.GetString(929069) & FPT.GVarName & StringTable.GetString(567839) & CG(IOrdr).GroupLabel
				End If
				ReportPrinter.WriteSectionTitle(CObj(S), 0, Ttype)
				ReportPrinter.WriteBlankLine(Ttype)

				ReportPrinter.SetRulerSixTabStops(CsetRuler(2), 7, 0.5#, 3.1#, 3.2#, 5.35#, 6.7#, 6.75#, 7.0#, 0, 1, 0, 1, 1, 1, 1)
				ReportPrinter.ApplyTabStops(CsetRuler(2), Ttype)

				ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, Ttype)
				ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Ttype)

				ICol = 0 : Jcol = 0
				ReportPrinter.ApplyFormatting(Ttype, ICol, Jcol)

		End Select

	End Sub

	''' <summary>
	''' Fits the line Y = Vmax - KM*(Y/X) through the weighted mean point, using each observation's
	''' count as its weight. Results start as the missing marker and stay that way unless every
	''' guard below passes.
	''' </summary>
	Private Sub EstimateMichaelisMenten( _
		ByRef FPT As FitModels.CFitType, _
		ByRef CG As FitModels.CFGroupType, _
		ByRef Panel As PanelFrm _
	)
		'Computes the sums for the grouping variable.
		'MMCnt used to store the total count of the pairs of observations.
		'KM, Vmax, VarKM, VarVmax used to store parameter estimates

		Dim Y, X, Cntt, SS As Double
		Dim KM, Vmax, MSE, VarKM, VarVmax As Double
		Dim U1, U2, U3, U4, EY, EY2, V1, V2, Beta0, SEB0, S2 As Double
		Dim SXX, SYY, SXY As Double
		Dim SumCnt, SumFit, FitMean, SSFit As Double
		Dim NKeep As Integer

		KM = -1.7E+308 : Vmax = -1.7E+308 : MSE = -1.7E+308 : VarKM = -1.7E+308 : VarVmax = -1.7E+308

		SS = 0.0#
		V1 = 0.0# : V2 = 0.0#
		SXX = 0.0# : SYY = 0.0# : SXY = 0.0#
		NKeep = 0

		For I As Integer = 1 To CG.NumObs
			Y = CG.D(I).YTran
			X = CG.D(I).XTran
			Cntt = CG.D(I).Cnt

			' Skips missing values, X of zero (Y/X would divide by zero) and non-positive counts.
			' For example, X=2, Y=4, Cnt=3 adds 6 to V1, 12 to V2 and 3 to SS.
			If (Y <> -1.7E+308 And X <> -1.7E+308 And X <> 0.0# And Cntt > 0.0#) Then
				EY = Y / X
				EY2 = Y
				NKeep += 1
				SS += Cntt
				V1 += EY * Cntt
				V2 += EY2 * Cntt
			End If
		Next I

		' SS is the total weight, not the number of points, and it stays zero when no observation
		' qualifies.
		If SS > 0.0# Then
			U1 = V1 / SS
			U2 = V2 / SS

			' The second pass builds weighted centred sums about U1, the mean of Y/X, and U2, the
			' mean of Y.
			For I As Integer = 1 To CG.NumObs
				Y = CG.D(I).YTran
				X = CG.D(I).XTran
				Cntt = CG.D(I).Cnt

				If (Y <> -1.7E+308 And X <> -1.7E+308 And X <> 0.0# And Cntt > 0.0#) Then
					EY = Y / X
					EY2 = Y
					U3 = EY - U1
					U4 = EY2 - U2
					NKeep += 1
					SXX += U3 * U3 * Cntt
					SYY += U4 * U4 * Cntt
					SXY += U3 * U4 * Cntt
				End If
			Next I

			Beta0 = (U1 * SYY - U2 * SXY)
			SEB0 = (U2 * SXX - U1 * SXY)
			' A zero denominator leaves KM and every later estimate missing.
			If SEB0 <> 0.0# Then
				KM = Beta0 / SEB0
				' This places the line through (U1, U2), so that U2 = Vmax - KM*U1.
				Vmax = U2 + KM * U1
				If SS > 2 Then
					' The numerator is the expanded weighted sum of squared residuals Y - (Vmax -
					' KM*Y/X) = U4 + KM*U3. It is divided by the total weight minus two.
					MSE = (SYY + 2.0# * KM * SXY + KM * KM * SXX) / (SS - 2.0#)

					SumFit = 0.0#
					SumCnt = 0.0#
					For I As Integer = 1 To CG.NumObs
						Y = CG.D(I).YTran
						X = CG.D(I).XTran
						Cntt = CG.D(I).Cnt

						If (Y <> -1.7E+308 And X <> -1.7E+308 And X <> 0.0# And Cntt > 0.0#) Then
							' Fitted values are Vmax/(X+KM). Points with a zero denominator are
							' left out of both the mean and the spread.
							If X + KM <> 0.0# Then
								U3 = Vmax / (X + KM)
								SumCnt += Cntt
								SumFit += U3 * Cntt
							End If
						End If
					Next I

					If SumCnt > 0.0# Then
						FitMean = SumFit / SumCnt
						SSFit = 0.0#
						For I As Integer = 1 To CG.NumObs
							Y = CG.D(I).YTran
							X = CG.D(I).XTran
							Cntt = CG.D(I).Cnt

							If (Y <> -1.7E+308 And X <> -1.7E+308 And X <> 0.0# And Cntt > 0.0#) Then
								If X + KM <> 0.0# Then
									U3 = Vmax / (X + KM)
									U4 = U3 - FitMean
									SSFit += U4 * U4 * Cntt
								End If
							End If
						Next I
						If Vmax * Vmax <> 0.0# Then
							S2 = (1.0# + 2.0# * MSE / (Vmax * Vmax)) * SSFit
							' A non-positive S2 leaves both variances missing.
							If S2 > 0.0# Then
								VarKM = MSE / S2
								VarVmax = MSE / SS + FitMean * FitMean * VarKM
							End If
						End If
					End If
				End If
			End If
		End If

		'assign stuff into the group structure
		CG.Km = KM
		' These are always written, so a failed fit stores the marker here, while MMCnt still gets
		' the total weight.
		CG.Vmax = Vmax
		CG.VarKm = VarKM
		CG.VarVmax = VarVmax
		CG.MMCnt = SS

	End Sub

	Friend Sub ShowCurvePlot( _
		ByRef FPT As CFitType, _
		ByRef CG As CFGroupType(), _
		ByRef WMFName As String, _
		ByRef Pnl As Object _
	)
		'Load the data of all groups into a plot array and show the plot.

		Dim C1, C2, C3 As Double
		Dim IRow As Integer
		Dim DataIn As SpInParmsType
		Dim PA As PlotArrayType()
		Dim PCount, I As Integer
		Dim JGroup As Integer

		FPT.FPT.GName = FPT.GVarName

		DataIn.CurveFitFlag = 1 'initialize to curve fitting

		'redimension plot array to hold the points of all groups
		DataIn.NumRows = 0
		' The array is sized for every observation of groups 1..NGrps. PA is filled from index 1,
		' so index 0 is unused.
		For JGroup = 1 To FPT.NGrps
			DataIn.NumRows += CG(JGroup).NumObs
		Next
		ReDim PA(DataIn.NumRows)

		'load plot array
		PCount = 0
		For JGroup = 1 To FPT.NGrps
			For I = 1 To CG(JGroup).NumObs
				With CG(JGroup).D(I)
					C1 = 1.0#
					IRow = .Row

					' FuncType 1 plots raw values, and every other type plots transformed values.
					If FPT.FPT.FuncType = 1 Then
						C2 = .yraw
						C3 = .xraw
					Else
						C2 = .YTran
						C3 = .XTran
					End If

					' Points with a missing coordinate are dropped, so PCount can be smaller than
					' the size reserved above.
					If (C3 <> -1.7E+308 AndAlso C2 <> -1.7E+308 AndAlso C1 > 0.0#) Then
						PCount += 1
						With PA(PCount)
							.X = C3
							.Y = C2
							.Group = JGroup
							.F = C1
							.W = 1.0#
							.Row = IRow
							.Text = IRow.ToString()
						End With
					End If
				End With
			Next
		Next

		DataIn.NumRows = PCount
		ReDim Preserve PA(PCount)

		DataIn.CF = CType(FPT.Clone(), CFitType)
		DataIn.CG = CType(CG.Clone(), CFGroupType())
		' The points travel in PA, so each copied group's data array, entry 0 included, is cut to
		' one element.
		For JGroup = 0 To FPT.NGrps
			ReDim DataIn.CG(JGroup).D(0)
		Next

		DataIn.Formtype = Enums._FormType.CFPlotFrm
		DataIn.PlotSubType = FPT.FPT.PlotSubType
		DataIn.EditInteractive = FPT.FPT.EditInteractive
		DataIn.VariableLabels = FPT.VariableNames
		DataIn.Alpha = FPT.Alpha
		DataIn.NoInt = 0
		DataIn.Overlay = 0
		DataIn.ShowRadiusPct = 0
		DataIn.NumGroups = FPT.NGrps
		DataIn.GraphicsInitType = 2

		DataIn.IndPlots = FPT.GroupType
		' Names are indexed from 1 to match the Group field of each point.
		ReDim DataIn.GroupName(0 To DataIn.NumGroups)
		For JGroup = 1 To FPT.NGrps
			DataIn.GroupName(JGroup) = FPT.GrpLabel(JGroup)
		Next
		DataIn.Labels = CType(FPT.FPT.Labels.Clone, LabelSubstitutesType)

		GroupUpdater.UpdatePlot(DataIn, PA, FPT.FPT.NumPlots, FPT.WmfName, WMFName, Pnl)

	End Sub


End Class

End Namespace
