Option Strict Off
Option Explicit On

Imports Reporting.DensityPlotTypes

Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2
	
	Private Sub BuildPlotData()
		
		' This procedure adds all the point data, limits, etc. to
		' the desired phaseforms.
		
		If _chartParams.obscount < 1 Then Exit Sub
		
		Dim j As Integer
		
		Dim MeanChartData() As QCPlotLineDataType
		
		Dim ChartSubtitles As ScatterPlots.LabelSubstitutesType
		
		Dim PercentForm As Integer
		
		Dim RPPForm As Integer
		
		Dim TemporaryDouble As Double
		
		Dim XCalc As Double
		
		Dim LineKind As PlotLineKind
		
		Dim SigmaValues() As Double
		
		Try
			' Allocate the array
			ReDim MeanChartData(9)
			
			'Initialize group values.
			For j = 0 To 9
				' Groups(1) must be initialized before any point is added to a slot.
				MeanChartData(j).InitializeGroups(1)
			Next j
			
			'Reassign variables to Xbar Charts.
			
			'PercentForm denotes the first column to use as the zero
			'percent line.
			PercentForm = 64
			'RPPForm denotes the last column to use as the +/- 6 sigma
			'line.
			RPPForm = 65
			
			
			For TrialCount = 1 To _chartParams.obscount
				'Send the next group of points to be graphed.
				For j = 1 To XbarTypes(TrialCount).NumRawData
					AddPlotPoint((TrialCount), XbarTypes(TrialCount).RawData(j), MeanChartData(0).Groups(1))
				Next j
				
				'If we have the ShowMean option, then plot the mean
				'points.
				If _chartParams.PrimaryFlag = 0 Then
					' -1.7E+308 marks a value as absent, the same marker used for the disabled
					' target and spec lines.
					AddXbarPoints((TrialCount), XbarTypes(TrialCount).xbar, -1.7E+308, -1.7E+308, True, MeanChartData(1).Groups(1), XbarTypes(TrialCount).Xruns, Names(TrialCount), _pointNotes(TrialCount))
				Else
					' A mean is flagged only when it lies strictly outside the primary limits. A
					' mean equal to a limit is not flagged.
					AddXbarPoints((TrialCount), XbarTypes(TrialCount).xbar, -1.7E+308, -1.7E+308, ((XbarTypes(TrialCount).xbar > XbarTypes(TrialCount).XPriLimits.Upper) Or (XbarTypes(TrialCount).xbar < XbarTypes(TrialCount).XPriLimits.Lower)), MeanChartData(1).Groups(1), XbarTypes(TrialCount).Xruns, Names(TrialCount), _pointNotes(TrialCount))
				End If
				
				'If we have the ShowLimits option, then plot point
				'specific limits.
				If _chartParams.PrimaryFlag <> 0 Then
					AddPlotPoint((TrialCount), XbarTypes(TrialCount).XPriLimits.Lower, XbarTypes(TrialCount).XPriLimits.Upper, MeanChartData(4).Groups(1))
				End If
				If _chartParams.SecondaryFlag <> 0 Then
					AddPlotPoint((TrialCount), XbarTypes(TrialCount).XSecLimits.Lower, XbarTypes(TrialCount).XSecLimits.Upper, MeanChartData(5).Groups(1))
				End If
				
				' Zone bands go into consecutive slots starting at PlotLineKind.Start, widest band
				' first, so those slots must stay within 0 to 9.
				LineKind = PlotLineKind.Start
				For j = 3 To 1 Step -1
					If _chartParams.PrimaryMult > 0 Then
						' One sigma is the distance from the center to the primary upper limit
						' divided by PrimaryMult. For example, upper 13, center 10 and PrimaryMult
						' 3 give 1. That makes bands of 7 to 13, 8 to 12 and 9 to 11. If
						' PrimaryMult is not positive, every band collapses onto the center.
						TemporaryDouble = ((XbarTypes(TrialCount).XPriLimits.Upper - _chartParams.XCenter(Math.Abs(XbarTypes(TrialCount).Segment))) / _chartParams.PrimaryMult)
					Else
						TemporaryDouble = 0
					End If
					XCalc = _chartParams.XCenter(Math.Abs(XbarTypes(TrialCount).Segment)) + TemporaryDouble * j
					AddPlotPoint((TrialCount), _chartParams.XCenter(Math.Abs(XbarTypes(TrialCount).Segment)) + TemporaryDouble * (-j), XCalc, MeanChartData(LineKind).Groups(1))
					LineKind = LineKind + 1
				Next j
				
				AddPlotPoint(TrialCount, _chartParams.XCenter(Math.Abs(XbarTypes(TrialCount).Segment)), MeanChartData(2).Groups(1))
				
			Next TrialCount
			
			'Find out the range of data to be used.
			
			Select Case _chartParams.CalcRows.Method
				Case 0
					_firstRow = 1
					_lastRow = _chartParams.obscount
				Case 1
					_firstRow = _chartParams.ChartRows.FirstRow
					_lastRow = _chartParams.ChartRows.LastRow
				Case 2
					_firstRow = 1
					_lastRow = _chartParams.obscount
				Case 3
					' This window spans N rows. For example, Last 50 and N 10 give rows 41 to 50.
					_firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
					_lastRow = _chartParams.ChartRows.Last
				Case 4
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(_chartParams.obscount).Row
				Case 5
					_firstRow = XbarTypes(1).Row
					_lastRow = XbarTypes(_chartParams.obscount).Row
			End Select
			
			ReDim SigmaValues(2)
			SigmaValues(1) = _chartParams.axbar(Math.Abs(XbarTypes(1).Segment))
			' The trend line is a + b * row at the first and last rows. For example, a 10, b 0.5
			' and rows 1 to 20 give 10.5 and 20.
			SigmaValues(1) = SigmaValues(1) + _chartParams.bxbar(Math.Abs(XbarTypes(1).Segment)) * _firstRow
			
			SigmaValues(2) = _chartParams.axbar(Math.Abs(XbarTypes(_chartParams.obscount).Segment))
			SigmaValues(2) = SigmaValues(2) + _chartParams.bxbar(Math.Abs(XbarTypes(_chartParams.obscount).Segment)) * _lastRow
			
			
			AddPlotPoint((1), SigmaValues(1), MeanChartData(3).Groups(1))
			AddPlotPoint((_chartParams.obscount), SigmaValues(2), MeanChartData(3).Groups(1))
			
			
			Dim TempLines(3) As Double
			
			
			TempLines(1) = If(_chartParams.TargetFlag <> 0, _chartParams.Target, -1.7E+308)
			TempLines(2) = If(_chartParams.LowerSpecFlag <> 0, _chartParams.LowerSpec, -1.7E+308)
			TempLines(3) = If(_chartParams.UpperSpecFlag <> 0, _chartParams.UpperSpec, -1.7E+308)
			
			AddPlotPoint((1), TempLines(1), TempLines(2), TempLines(3), False, MeanChartData(9).Groups(1))
			AddPlotPoint((_chartParams.obscount), TempLines(1), TempLines(2), TempLines(3), False, MeanChartData(9).Groups(1))
			
			' Fill the labels names.
			ChartSubtitles.Y = StringTable.GetString(1082939)
			If _chartParams.LabelVar > 0 Then
				ChartSubtitles.X = Keys(_labelVarIndex)
			Else
				ChartSubtitles.X = StringTable.GetString(842862)
			End If
			ChartSubtitles.T = ChartSubtitles.Y + StringTable.GetString(223631)
			
			ChartSubtitles.G = StringTable.GetString(24172)
			
			'Add the data to the graph.
			
			'If the data in on a date format, then add it to the
			' ChartSubtitles element.
			
			ChartSubtitles.XVarDataType = _chartParams.LabelVarDataType
			
			RenderPlot(PlotLineStyles.XbarChart, _chartParams.obscount, MeanChartData, ChartSubtitles, PercentForm, RPPForm, Ordinals(Quota), Headers, Tag, Comment, Items, _panel, 0)
			
		Catch ex As Exception
			
			' Any failure, including one inside RenderPlot, only sets this message.
			_errorMessage = StringTable.GetString(1082972)
			
		End Try
		
	End Sub
End Class
End Namespace
