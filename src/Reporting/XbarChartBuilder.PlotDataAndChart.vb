' Builds and renders two linked control charts from the per-observation records in ChartTypes and
' the settings in _chartParams: one for the subgroup means and one for the subgroup ranges or
' standard deviations. Each method fills ten one-point line buffers, adds the points, limits,
' sigma bands, center line and fitted trend for each observation, then passes the buffers to
' RenderPlot. Both methods write the shared fields _barCount, _firstRow and _factorCount, and
' report any failure only through _errorMessage. They expect ChartTypes to be filled for indexes 1
' through obscount.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports PlotDrawing = Reporting.DensityPlotTypes
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

#Region "Xbar-R Chart Subroutines"
	
	''' <summary>
	''' Adds the raw values, the mean, the limits and the bands for every observation, then draws
	''' the mean chart. The sections after the loop reuse ChartTypes(1) and ChartTypes(obscount) for
	''' the endpoints.
	''' </summary>
	Private Sub BuildPlotData()
		
		' With no observations there is nothing to plot, and the later ChartTypes(1) lookups would
		' have no record to read.
		If _chartParams.obscount < 1 Then
			Exit Sub
		End If
		
		Dim k As Double
		
        Dim lowbound, hibound As Double
        Dim C As System.Exception
        Dim LSI As ScatterPlots.LabelSubstitutesType
        Dim nullchar(9) As PlotDrawing.QCPlotLineDataType
		Dim LF As Integer
		Dim LL As Integer
		
		Dim jx As Integer
		Dim m As Integer
		Dim lineKind As PlotDrawing.PlotLineKind
		
		Try 
			'° Set all points to be a single datapoint plot.
			
			For jx = 0 To 9
				' Buffers 0 to 9 each hold one line: raw data 0, points 1, center 2, trend 3,
				' primary limits 4, secondary limits 5 and specifications 9. The sigma bands go in
				' the buffers selected through lineKind.
				nullchar(jx).Initialize(1)
			Next jx
			
			' These two values go to RenderPlot unchanged. The range chart passes its own pair.
			LF = 64
			LL = 65

            For _barCount = 1 To _chartParams.obscount
                ' Every raw reading of the subgroup is plotted at the same x position as its mean.
                For m = 1 To ChartTypes(_barCount).NumRawData
                    PlotDrawing.AddPlotPoint(_barCount, ChartTypes(_barCount).RawData(m), nullchar(0).Groups(1))
                Next m
				
				'° Plot all of the Xbars.
                If _chartParams.PrimaryFlag = 0 Then
                    ' With primary limits turned off, the point flag is always True.
                    PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).xbar, -1.7e+308, -1.7e+308, True, nullchar(1).Groups(1), ChartTypes(_barCount).Xruns, _caseNames(_barCount), _caseLabels(_barCount))
                Else
                    ' Here the flag is True only when the mean lies strictly outside the primary
                    ' limits. A mean equal to a limit gives False.
                    PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).xbar, -1.7e+308, -1.7e+308, (ChartTypes(_barCount).xbar > ChartTypes(_barCount).XPriLimits.Upper Or ChartTypes(_barCount).xbar < ChartTypes(_barCount).XPriLimits.Lower), nullchar(1).Groups(1), ChartTypes(_barCount).Xruns, _caseNames(_barCount), _caseLabels(_barCount))
                End If
				
				'° Plot all lower and upper control limits.
                If _chartParams.PrimaryFlag <> 0 Then
                    PlotDrawing.AddPlotPoint(_barCount, ChartTypes(_barCount).XPriLimits.Lower, ChartTypes(_barCount).XPriLimits.Upper, nullchar(4).Groups(1))
                End If
				
                If _chartParams.SecondaryFlag <> 0 Then
                    PlotDrawing.AddPlotPoint(_barCount, ChartTypes(_barCount).XSecLimits.Lower, ChartTypes(_barCount).XSecLimits.Upper, nullchar(5).Groups(1))
                End If
				
				' The half-width k is the distance from the center to the primary upper limit,
				' divided by the multiplier. For example, upper 13, center 10 and multiplier 3
				' give k = 1, so m = 3, 2, 1 adds the bands (7,13), (8,12) and (9,11) to three
				' successive buffers.
				lineKind = PlotDrawing.PlotLineKind.Start
				For m = 3 To 1 Step -1
                    If _chartParams.PrimaryMult > 0 Then
                        ' Abs makes a negative segment number read the same center entry as its
                        ' positive value.
                        k = (ChartTypes(_barCount).XPriLimits.Upper - _chartParams.XCenter(Abs(ChartTypes(_barCount).Segment))) / _chartParams.PrimaryMult
                    Else
                        k = 0
                    End If
                    hibound = _chartParams.XCenter(Abs(ChartTypes(_barCount).Segment)) + k * m
                    lowbound = _chartParams.XCenter(Abs(ChartTypes(_barCount).Segment)) - k * m
                    PlotDrawing.AddPlotPoint(_barCount, lowbound, hibound, nullchar(lineKind).Groups(1))
                    lineKind += 1
                Next m
                ' The center line is added per observation, so it can step where the segment
                ' changes.
                PlotDrawing.AddPlotPoint(_barCount, _chartParams.XCenter(Abs(ChartTypes(_barCount).Segment)), nullchar(2).Groups(1))
            Next
			
            ' The first and last row numbers feed the trend line below. Methods 0 and 2 use
            ' positions 1 through obscount, and methods 4 and 5 use the Row values of the first
            ' and last records. Any other value leaves both fields as they were.
            Select Case _chartParams.CalcRows.Method
                Case 0
                    _firstRow = 1
                    _factorCount = _chartParams.obscount
                Case 1
                    _firstRow = _chartParams.ChartRows.FirstRow
                    _factorCount = _chartParams.ChartRows.LastRow
                Case 2
                    _firstRow = 1
                    _factorCount = _chartParams.obscount
                Case 3
                    ' This is the start of the last N rows. For example, Last 50 and N 20 give 31.
                    _firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
                    _factorCount = _chartParams.ChartRows.Last
                Case 4
                    _firstRow = ChartTypes(1).Row
                    _factorCount = ChartTypes(_chartParams.obscount).Row
                Case 5
                    _firstRow = ChartTypes(1).Row
                    _factorCount = ChartTypes(_chartParams.obscount).Row
            End Select

            Dim axbars(2) As Double
            ' The trend value is intercept plus slope times row, using each end's own segment
            ' coefficients. For example, intercept 10, slope 0.5, _firstRow 1 and _factorCount 20
            ' give 10.5 and 20.
            axbars(1) = _chartParams.axbar(Abs(ChartTypes(1).Segment)) + _chartParams.bxbar(Abs(ChartTypes(1).Segment)) * _firstRow
            axbars(2) = _chartParams.axbar(Abs(ChartTypes(_chartParams.obscount).Segment)) + _chartParams.bxbar(Abs(ChartTypes(_chartParams.obscount).Segment)) * _factorCount
            ' Only two points are added, at the first and last positions, so the trend forms a
            ' single line between them.
            PlotDrawing.AddPlotPoint(1, axbars(1), nullchar(3).Groups(1))
            PlotDrawing.AddPlotPoint(_chartParams.obscount, axbars(2), nullchar(3).Groups(1))

            'Plot the Target, LowerSpec, and UpperSpec.
            Dim indxs(3) As Double
            ' A specification line is filled only when its flag is nonzero. Otherwise the slot
            ' gets the same large negative value the point calls use for their unused arguments.
            indxs(1) = If((_chartParams.TargetFlag <> 0), _chartParams.Target, -1.7e+308)
            indxs(2) = If((_chartParams.LowerSpecFlag <> 0), _chartParams.LowerSpec, -1.7e+308)
            indxs(3) = If((_chartParams.UpperSpecFlag <> 0), _chartParams.UpperSpec, -1.7e+308)
            PlotDrawing.AddPlotPoint(1, indxs(1), indxs(2), indxs(3), False, nullchar(9).Groups(1), 0, "")
            PlotDrawing.AddPlotPoint(_chartParams.obscount, indxs(1), indxs(2), indxs(3), False, nullchar(9).Groups(1), 0, "")
			
            '° Label Substitutes commands.
            LSI.Y = StringTable.GetString(987241)
            ' A positive LabelVar takes the axis title from the extra names at _labelIndex.
            ' Otherwise a fixed table string is used.
            If _chartParams.LabelVar > 0 Then
                LSI.X = _extraNamesA(_labelIndex)
            Else
                LSI.X = StringTable.GetString(83639)
            End If
            ' The title is built by appending a table string to the y label.
            LSI.T = LSI.Y & StringTable.GetString(223631)
            LSI.G = StringTable.GetString(24172)
            LSI.XVarDataType = _chartParams.LabelVarDataType
            Call PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Default2, _chartParams.obscount, nullchar, LSI, LF, LL, _plotFlags(_currentPass), _labelNamesA, _annotationCount, _annotationText, _annotationItems, _panelForm, 0)

        Catch C
            ' Any exception ends the build with only an error message. Points added before the
            ' failure are not removed here.
            _errorMessage = StringTable.GetString(987280)
        End Try

    End Sub
	
	
	
	
	''' <summary>
	''' Mirrors BuildPlotData for the dispersion chart. There are no raw points, no specification
	''' lines, and the bands are clamped at zero.
	''' </summary>
	Private Sub DrawControlChart()
		
		If _chartParams.obscount < 1 Then
			Exit Sub
		End If
		
		Dim k As Double
		
        Dim lowbound, hibound As Double
        Dim C0 As Exception
        Dim LSI As ScatterPlots.LabelSubstitutesType
        Dim nullchar(9) As PlotDrawing.QCPlotLineDataType
		Dim LF As Integer
		Dim LL As Integer
		
		Dim jx As Integer
		Dim m As Integer
		Dim lineKind As PlotDrawing.PlotLineKind
		
		Try 
			'° Set all points to be a single datapoint plot.
			
			For jx = 0 To 9
				nullchar(jx).Initialize(1)
			Next jx
			
			' This chart passes a different value pair to RenderPlot than the mean chart does.
			LF = 80
			LL = 81

            For _barCount = 1 To _chartParams.obscount
                ' A RangeChart of zero plots the subgroup range, and any other value plots SD.
                ' Both use the R limits and the R run data.
                If _chartParams.RangeChart = 0 Then
                    If _chartParams.PrimaryFlag = 0 Then
                        PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).Range, -1.7e+308, -1.7e+308, True, nullchar(1).Groups(1), ChartTypes(_barCount).Rruns, _caseNames(_barCount), _caseLabels(_barCount))
                    Else
                        PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).Range, -1.7e+308, -1.7e+308, (ChartTypes(_barCount).Range > ChartTypes(_barCount).Rprilimits.Upper Or ChartTypes(_barCount).Range < ChartTypes(_barCount).Rprilimits.Lower), nullchar(1).Groups(1), ChartTypes(_barCount).Rruns, _caseNames(_barCount), _caseLabels(_barCount))
                    End If
                Else
                    If _chartParams.PrimaryFlag = 0 Then
						PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).SD, -1.7e+308, -1.7e+308, True, nullchar(1).Groups(1), ChartTypes(_barCount).Rruns, _caseNames(_barCount), _caseLabels(_barCount))
					Else
						' Same rule as the mean chart: the flag is set only when the value lies
						' strictly outside the primary R limits.
						PlotDrawing.AddXbarPoints(_barCount, ChartTypes(_barCount).SD, -1.7e+308, -1.7e+308, (ChartTypes(_barCount).SD > ChartTypes(_barCount).Rprilimits.Upper Or ChartTypes(_barCount).SD < ChartTypes(_barCount).Rprilimits.Lower), nullchar(1).Groups(1), ChartTypes(_barCount).Rruns, _caseNames(_barCount), _caseLabels(_barCount))
					End If
				End If
				
				'° Plot all lower and upper control limits.
                If _chartParams.PrimaryFlag <> 0 Then
                    PlotDrawing.AddPlotPoint(_barCount, ChartTypes(_barCount).Rprilimits.Lower, ChartTypes(_barCount).Rprilimits.Upper, nullchar(4).Groups(1))
                End If

                If _chartParams.SecondaryFlag <> 0 Then
                    PlotDrawing.AddPlotPoint(_barCount, ChartTypes(_barCount).RSecLimits.Lower, ChartTypes(_barCount).RSecLimits.Upper, nullchar(5).Groups(1))
                End If

                lineKind = PlotDrawing.PlotLineKind.Start
                For m = 3 To 1 Step -1
                    If _chartParams.PrimaryMult > 0 Then
                        ' k is computed as for the means, but from the R limits and rcenter.
                        k = (ChartTypes(_barCount).Rprilimits.Upper - _chartParams.rcenter(Math.Abs(ChartTypes(_barCount).Segment))) / _chartParams.PrimaryMult
                    Else
                        k = 0
                    End If
                    ' Negative band ends are raised to 0. For example, center 2, upper 5 and
                    ' multiplier 3 give k = 1, so for m = 3 the band is (0,5) instead of (-1,5).
                    hibound = MathHelper.Max(_chartParams.rcenter(Math.Abs(ChartTypes(_barCount).Segment)) + k * m, 0)
                    lowbound = MathHelper.Max(_chartParams.rcenter(Math.Abs(ChartTypes(_barCount).Segment)) - k * m, 0)
                    PlotDrawing.AddPlotPoint(_barCount, lowbound, hibound, nullchar(lineKind).Groups(1))
                    lineKind += 1
                Next m

                ' The center line for the range chart comes from rcenter, chosen by the absolute
                ' segment number.
                PlotDrawing.AddPlotPoint(_barCount, _chartParams.rcenter(Math.Abs(ChartTypes(_barCount).Segment)), nullchar(2).Groups(1))
            Next
			
            ' Same endpoint selection as the mean chart. The two charts must stay in step so their
            ' trend lines cover the same rows.
            Select Case _chartParams.CalcRows.Method
                Case 0
                    _firstRow = 1
                    _factorCount = _chartParams.obscount
                Case 1
                    _firstRow = _chartParams.ChartRows.FirstRow
                    _factorCount = _chartParams.ChartRows.LastRow
                Case 2
                    _firstRow = 1
                    _factorCount = _chartParams.obscount
                Case 3
                    _firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
                    _factorCount = _chartParams.ChartRows.Last
                Case 4
                    _firstRow = ChartTypes(1).Row
                    _factorCount = ChartTypes(_chartParams.obscount).Row
                Case 5
                    _firstRow = ChartTypes(1).Row
                    _factorCount = ChartTypes(_chartParams.obscount).Row
            End Select
            Dim arbars(2) As Double
            ' The trend is arbar plus brbar times row at each end. Unlike the bands, it is not
            ' clamped at zero.
            arbars(1) = _chartParams.arbar(Math.Abs(ChartTypes(1).Segment)) + _chartParams.brbar(Math.Abs(ChartTypes(1).Segment)) * _firstRow
            arbars(2) = _chartParams.arbar(Math.Abs(ChartTypes(_chartParams.obscount).Segment)) + _chartParams.brbar(Math.Abs(ChartTypes(_chartParams.obscount).Segment)) * _factorCount
            PlotDrawing.AddPlotPoint(1, arbars(1), nullchar(3).Groups(1))
            PlotDrawing.AddPlotPoint(_chartParams.obscount, arbars(2), nullchar(3).Groups(1))

            '° Label Substitutes commands.
            If _chartParams.RangeChart = 0 Then
                ' The y label depends on whether ranges or standard deviations are plotted. The
                ' title below is built from it.
                LSI.Y = StringTable.GetString(987577)
            Else
                LSI.Y = StringTable.GetString(987602)
            End If
            If _chartParams.LabelVar > 0 Then
                LSI.X = _extraNamesA(_labelIndex)
            Else
                LSI.X = StringTable.GetString(83639)
            End If
            LSI.T = LSI.Y & StringTable.GetString(223631)
            LSI.G = StringTable.GetString(24172)
            LSI.XVarDataType = _chartParams.LabelVarDataType
            ' The dispersion chart renders with a different line style than the mean chart, and
            ' every other argument matches.
            Call PlotDrawing.RenderPlot(PlotDrawing.PlotLineStyles.Empty2, _chartParams.obscount, nullchar, LSI, LF, LL, _plotFlags(_currentPass), _labelNamesA, _annotationCount, _annotationText, _annotationItems, _panelForm, 0)

        Catch C0
            ' A failure is recorded with a message separate from the one the mean chart uses.
            _errorMessage = StringTable.GetString(987661)
        End Try
		
	End Sub
	
#End Region 
End Class
End Namespace
