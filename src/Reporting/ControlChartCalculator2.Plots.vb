Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

    ''' <summary>
    ''' The EWMA of the means: raw values, each point's EWMA flagged outside its limits (ExLimits),
    ''' the limits, the centre line and the target and spec lines, as XbarChartCalculator draws it.
    ''' </summary>
    Private Sub PlotEwmaXbar()
        If _chartParams.obscount < 1 Then Exit Sub
        Dim LS As ScatterPlots.LabelSubstitutesType
        Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
        Try
            For i As Integer = 0 To 9
                XbarPlt(i).Initialize(1)
            Next
            For _currentIndex = 1 To _chartParams.obscount
                For i As Integer = 1 To _xbarPoints(_currentIndex).NumRawData
                    DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).RawData(i), XbarPlt(0).Groups(1))
                Next
                DensityPlotTypes.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).Ewmaxbar, -1.7E+308, -1.7E+308, _chartParams.PrimaryFlag = 0 OrElse (_xbarPoints(_currentIndex).Ewmaxbar > _xbarPoints(_currentIndex).ExLimits.Upper Or _xbarPoints(_currentIndex).Ewmaxbar < _xbarPoints(_currentIndex).ExLimits.Lower), XbarPlt(1).Groups(1), _xbarPoints(_currentIndex).Xruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                If _chartParams.PrimaryFlag <> 0 Then DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).ExLimits.Lower, _xbarPoints(_currentIndex).ExLimits.Upper, XbarPlt(4).Groups(1))
                DensityPlotTypes.AddPlotPoint(_currentIndex, _chartParams.XCenter(Math.Abs(_xbarPoints(_currentIndex).Segment)), XbarPlt(2).Groups(1))
            Next
            AddTargetLines(XbarPlt(9))
            SetAxisTitles(LS, 372723)
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Primary, _chartParams.obscount, XbarPlt, LS, 68, 69, _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(987337)
        End Try
    End Sub

    ''' <summary>The moving average of the means with its limits (MaLimits), drawn as PlotEwmaXbar draws the EWMA.</summary>
    Private Sub PlotMovingAverage()
        If _chartParams.obscount < 1 Then Exit Sub
        Dim LS As ScatterPlots.LabelSubstitutesType
        Dim XbarPlt(9) As DensityPlotTypes.QCPlotLineDataType
        Try
            For i As Integer = 0 To 9
                XbarPlt(i).Initialize(1)
            Next
            For _currentIndex = 1 To _chartParams.obscount
                For i As Integer = 1 To _xbarPoints(_currentIndex).NumRawData
                    DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).RawData(i), XbarPlt(0).Groups(1))
                Next
                DensityPlotTypes.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).MA, -1.7E+308, -1.7E+308, _chartParams.PrimaryFlag = 0 OrElse (_xbarPoints(_currentIndex).MA > _xbarPoints(_currentIndex).MaLimits.Upper Or _xbarPoints(_currentIndex).MA < _xbarPoints(_currentIndex).MaLimits.Lower), XbarPlt(1).Groups(1), _xbarPoints(_currentIndex).Xruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                If _chartParams.PrimaryFlag <> 0 Then DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).MaLimits.Lower, _xbarPoints(_currentIndex).MaLimits.Upper, XbarPlt(4).Groups(1))
                DensityPlotTypes.AddPlotPoint(_currentIndex, _chartParams.XCenter(Math.Abs(_xbarPoints(_currentIndex).Segment)), XbarPlt(2).Groups(1))
            Next
            AddTargetLines(XbarPlt(9))
            SetAxisTitles(LS, 372927)
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Secondary, _chartParams.obscount, XbarPlt, LS, 72, 73, _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)
        Catch ex As Exception
            _errorMessage = StringTable.GetString(987404)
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

    ' BuildCharts calls the same charts under these names.
    Private Sub PlotEwmaXbar_A()
        PlotEwmaXbar()
    End Sub
    Private Sub PlotXbarM_A()
        PlotMovingAverage()
    End Sub
    Private Sub PlotXbar_Cusum_B()
        PlotCusum()
    End Sub

    ''' <summary>The out-of-control points of segment _currentSubgroup (ControlChartRules.WriteExceptionRows).</summary>
    Private Sub WriteSegmentSection()
        ControlChartRules.WriteExceptionRows(_currentSubgroup, _chartParams, _xbarPoints, _pointLabels, _restraintCodes(_currentSubgroup), _supportNodes(_currentSubgroup), _iterationLimit, _captions, _rulers, _rulerCount2, _sectionLists, _heightData, _panelForm)
    End Sub

End Class
End Namespace
