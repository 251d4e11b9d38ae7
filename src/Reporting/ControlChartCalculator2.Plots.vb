Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

    ''' <summary>
    ''' The EWMA of the means: raw values, each point's EWMA flagged outside its limits (ExLimits),
    ''' the limits, the centre line and the target and spec lines, as XbarChartCalculator draws it.
    ''' </summary>
    Private Sub PlotEwmaXbar()
        PlotSmoothedMeans(Function(p) p.Ewmaxbar, Function(p) p.ExLimits, DensityPlotTypes.PlotLineStyles.Primary, 372723, 68, 69, 987337)
    End Sub

    ''' <summary>The moving average of the means with its limits (MaLimits), drawn as PlotEwmaXbar draws the EWMA.</summary>
    Private Sub PlotMovingAverage()
        PlotSmoothedMeans(Function(p) p.MA, Function(p) p.MaLimits, DensityPlotTypes.PlotLineStyles.Secondary, 372927, 72, 73, 987404)
    End Sub

    ''' <summary>
    ''' Draws the raw values and each point's smoothed mean (value) flagged outside its limits, the
    ''' limits, the centre line and the target and spec lines; errorId names a failure.
    ''' </summary>
    Private Sub PlotSmoothedMeans(ByVal value As Func(Of ChartTypes.Xbartype, Double), ByVal limits As Func(Of ChartTypes.Xbartype, ChartTypes.LimitsType), ByVal kind As DensityPlotTypes.PlotLineStyles, ByVal titleId As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal errorId As Integer)
        If _chartParams.obscount < 1 Then Exit Sub
        Dim LS As ScatterPlots.LabelSubstitutesType
        Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
        Try
            For i As Integer = 0 To 9
                XbarPlt(i).Initialize(1)
            Next
            For _currentIndex = 1 To _chartParams.obscount
                Dim point As ChartTypes.Xbartype = _xbarPoints(_currentIndex)
                For i As Integer = 1 To point.NumRawData
                    DensityPlotTypes.AddPlotPoint(_currentIndex, point.RawData(i), XbarPlt(0).Groups(1))
                Next
                DensityPlotTypes.AddXbarPoints(_currentIndex, value(point), -1.7E+308, -1.7E+308, _chartParams.PrimaryFlag = 0 OrElse (value(point) > limits(point).Upper Or value(point) < limits(point).Lower), XbarPlt(1).Groups(1), point.Xruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                If _chartParams.PrimaryFlag <> 0 Then DensityPlotTypes.AddPlotPoint(_currentIndex, limits(point).Lower, limits(point).Upper, XbarPlt(4).Groups(1))
                DensityPlotTypes.AddPlotPoint(_currentIndex, _chartParams.XCenter(Math.Abs(point.Segment)), XbarPlt(2).Groups(1))
            Next
            AddTargetLines(XbarPlt(9))
            SetAxisTitles(LS, titleId)
            DensityPlotTypes.RenderPlot(kind, _chartParams.obscount, XbarPlt, LS, style, edit, _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(errorId)
        End Try
    End Sub

    ''' <summary>The lower and upper cusum of each point, flagged outside ±CusumH, with the ±CusumH band.</summary>
    Private Sub PlotCusum()
        If _chartParams.obscount < 1 Then Exit Sub
        Dim LS As ScatterPlots.LabelSubstitutesType
        Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
        Dim lowerOut, upperOut As Boolean
        Try
            For i As Integer = 0 To 9
                XbarPlt(i).Initialize(1)
            Next
            For _currentIndex = 1 To _chartParams.obscount
                lowerOut = _xbarPoints(_currentIndex).Cusum.Lower > _chartParams.CusumH Or _xbarPoints(_currentIndex).Cusum.Lower < -_chartParams.CusumH
                upperOut = _xbarPoints(_currentIndex).Cusum.Upper > _chartParams.CusumH Or _xbarPoints(_currentIndex).Cusum.Upper < -_chartParams.CusumH
                DensityPlotTypes.AddCusumPoints(_currentIndex, _xbarPoints(_currentIndex).Cusum.Lower, _xbarPoints(_currentIndex).Cusum.Upper, lowerOut, upperOut, XbarPlt(1).Groups(1), _pointLabels(_currentIndex), _columnNames(_currentIndex))
            Next
            DensityPlotTypes.AddPlotPoint(1, -_chartParams.CusumH, _chartParams.CusumH, XbarPlt(4).Groups(1))
            DensityPlotTypes.AddPlotPoint(_chartParams.obscount, -_chartParams.CusumH, _chartParams.CusumH, XbarPlt(4).Groups(1))
            XbarPlt(4).Groups(1).YMinMax.Min = -_chartParams.CusumH - 1
            XbarPlt(4).Groups(1).YMinMax.Max = _chartParams.CusumH + 1
            SetAxisTitles(LS, 880046)
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Tertiary, _chartParams.obscount, XbarPlt, LS, 76, 77, _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(1337156)
        End Try
    End Sub

    ''' <summary>The target and spec lines across the whole chart (-1.7E+308 for a line that is off).</summary>
    Private Sub AddTargetLines(ByRef lines As DensityPlotTypes.QCPlotLineDataType)
        Dim target As Double = If(_chartParams.TargetFlag <> 0, _chartParams.Target, -1.7E+308)
        Dim lower As Double = If(_chartParams.LowerSpecFlag <> 0, _chartParams.LowerSpec, -1.7E+308)
        Dim upper As Double = If(_chartParams.UpperSpecFlag <> 0, _chartParams.UpperSpec, -1.7E+308)
        DensityPlotTypes.AddPlotPoint(1, target, lower, upper, False, lines.Groups(1), 0, "")
        DensityPlotTypes.AddPlotPoint(_chartParams.obscount, target, lower, upper, False, lines.Groups(1), 0, "")
    End Sub

    ''' <summary>The axis titles of a chart whose statistic is named by entry yTitle of the string table.</summary>
    Private Sub SetAxisTitles(ByRef LS As ScatterPlots.LabelSubstitutesType, ByVal yTitle As Integer)
        LS.Y = StringTable.GetString(yTitle)
        LS.X = If(_chartParams.LabelVar > 0, _blockNames(_labelIndex), StringTable.GetString(83639))
        LS.T = LS.Y & StringTable.GetString(223631)
        LS.G = StringTable.GetString(24172)
        LS.XVarDataType = _chartParams.LabelVarDataType
    End Sub

    ''' <summary>The out-of-control points of segment _currentSubgroup (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteSegmentSection()
        ControlChartRules.WriteExceptionRows(_currentSubgroup, _chartParams, _xbarPoints, _pointLabels, _restraintCodes(_currentSubgroup), _supportNodes(_currentSubgroup), _iterationLimit, _captions, _rulers, _rulerCount2, _sectionLists, _heightData, _panelForm)
    End Sub

End Class
End Namespace
