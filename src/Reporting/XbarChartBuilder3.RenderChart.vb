' Builds an X-bar control chart from the per-subgroup data in BarTypes and the settings in
' _chartParams. RenderChart fills ten plot-line buffers: raw values, subgroup means, limits, zone
' bands, center, trend and target/spec lines. It then hands all of them with axis labels to
' DensityPlotTypes.RenderPlot. It writes the fields _subgroupIndex, FirstCount and ColorIndex, and
' sets _errorMessage if an exception occurs.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

  Private Sub RenderChart()

    ' With no subgroups nothing is drawn, and the BarTypes(1) and BarTypes(obscount) lookups
    ' further down are never reached.
    If (_chartParams.obscount < 1) Then Exit Sub
    ' Slots 0–9: 0 raw values, 1 means, 2 center, 3 trend, 4 primary limits, 5 secondary limits, 9
    ' target/spec; the zone bands go into consecutive slots starting at PlotLineKind.Start.
    Dim AllPlots(9) As DensityPlotTypes.QCPlotLineDataType
    Dim LineChartLabelSubstitutes As ScatterPlots.LabelSubstitutesType

    Dim UCLline, LCLline As Integer
    Dim Kind As DensityPlotTypes.PlotLineKind
    Dim Multiplier As Integer
    Dim myexception As Exception


    Try
      For i As Integer = 0 To 9
        AllPlots(i).Initialize(1)
      Next i
      UCLline = 64
      LCLline = 65

      ' The loop variable is a class field, so after the loop it holds obscount + 1 and other
      ' members can see it.
      For _subgroupIndex = 1 To _chartParams.obscount

        For col As Integer = 1 To BarTypes(_subgroupIndex).NumRawData
          Call DensityPlotTypes.AddPlotPoint(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).RawData(col), AllPlots(0).Groups(1))
        Next col
        ' Without primary limits every mean is passed as flagged (True); otherwise a mean is
        ' flagged only when it lies outside XPriLimits. -1.7E+308 fills the unused value slots,
        ' the same value used below for absent target/spec values.
        If (_chartParams.PrimaryFlag = 0) Then
          Call DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).xbar, -1.7E+308, -1.7E+308, True, AllPlots(1).Groups(1), BarTypes(_subgroupIndex).Xruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
        Else
          Call DensityPlotTypes.AddXbarPoints(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).xbar, -1.7E+308, -1.7E+308, (BarTypes(_subgroupIndex).xbar > BarTypes(_subgroupIndex).XPriLimits.Upper) Or (BarTypes(_subgroupIndex).xbar < BarTypes(_subgroupIndex).XPriLimits.Lower), AllPlots(1).Groups(1), BarTypes(_subgroupIndex).Xruns, FirstNames(_subgroupIndex), SecondNames(_subgroupIndex))
        End If

        '---------------------------
        '      Limits
        '---------------------------
        If _chartParams.PrimaryFlag <> 0 Then Call DensityPlotTypes.AddPlotPoint(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).XPriLimits.Lower, BarTypes(_subgroupIndex).XPriLimits.Upper, AllPlots(4).Groups(1))
        If _chartParams.SecondaryFlag <> 0 Then Call DensityPlotTypes.AddPlotPoint(CDbl(_subgroupIndex), BarTypes(_subgroupIndex).XSecLimits.Lower, BarTypes(_subgroupIndex).XSecLimits.Upper, AllPlots(5).Groups(1))

        '---------------------------
        '      Zone Lines
        '---------------------------

        Kind = DensityPlotTypes.PlotLineKind.Start
        ' Example: Upper 13, center 10, PrimaryMult 3 give OneStdError 1, so the bands are 7–13,
        ' 8–12 and 9–11, each in the next Kind slot. If PrimaryMult ≤ 0, all three bands collapse
        ' onto the center.
        For Multiplier = 3 To 1 Step -1
          Dim OneStdError As Double
          If _chartParams.PrimaryMult > 0.0# Then
            ' The absolute Segment value selects that segment's center, so a negative segment
            ' number reads the same center as its positive counterpart.
            OneStdError = (BarTypes(_subgroupIndex).XPriLimits.Upper - _chartParams.XCenter(Math.Abs(BarTypes(_subgroupIndex).Segment))) / _chartParams.PrimaryMult
          Else
            OneStdError = 0.0#
          End If
          Dim OneStdErrorAbove As Double = _chartParams.XCenter(Math.Abs(BarTypes(_subgroupIndex).Segment)) + (OneStdError * Multiplier)
          Dim OneStdErrorBelow As Double = _chartParams.XCenter(Math.Abs(BarTypes(_subgroupIndex).Segment)) + (OneStdError * -Multiplier)
          Call DensityPlotTypes.AddPlotPoint(CDbl(_subgroupIndex), OneStdErrorBelow, OneStdErrorAbove, AllPlots(Kind).Groups(1))
          Kind = CType(Kind + 1, DensityPlotTypes.PlotLineKind)
        Next Multiplier

        '---------------------------
        '      Center Line
        '---------------------------
        Call DensityPlotTypes.AddPlotPoint(_subgroupIndex, _chartParams.XCenter(Math.Abs(BarTypes(_subgroupIndex).Segment)), AllPlots(2).Groups(1))

      Next _subgroupIndex


      ' FirstCount and ColorIndex are the x values for the two ends of the trend line a + b·x.
      ' Methods 0 and 2 span 1..obscount, and a Method value outside 0–5 leaves both unchanged.
      Select Case _chartParams.CalcRows.Method
        Case 0
          FirstCount = 1
          ColorIndex = _chartParams.obscount
        Case 1
          FirstCount = _chartParams.ChartRows.FirstRow
          ColorIndex = _chartParams.ChartRows.LastRow
        Case 2
          FirstCount = 1
          ColorIndex = _chartParams.obscount
        Case 3
          FirstCount = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
          ColorIndex = _chartParams.ChartRows.Last
        Case 4
          FirstCount = BarTypes(1).Row
          ColorIndex = BarTypes(_chartParams.obscount).Row
        Case 5
          FirstCount = BarTypes(1).Row
          ColorIndex = BarTypes(_chartParams.obscount).Row
      End Select
      Dim Test(2) As Double
      ' Example: axbar 5, bxbar 0.5, FirstCount 1, ColorIndex 20 give 5.5 and 15, drawn at x = 1
      ' and x = obscount. Each end uses the coefficients of its own subgroup's segment.
      Test(1) = _chartParams.axbar(Math.Abs(BarTypes(1).Segment)) + (_chartParams.bxbar(Math.Abs(BarTypes(1).Segment)) * CDbl(FirstCount))
      Test(2) = _chartParams.axbar(Math.Abs(BarTypes(_chartParams.obscount).Segment)) + (_chartParams.bxbar(Math.Abs(BarTypes(_chartParams.obscount).Segment)) * CDbl(ColorIndex))
      Call DensityPlotTypes.AddPlotPoint(1.0#, Test(1), AllPlots(3).Groups(1))
      Call DensityPlotTypes.AddPlotPoint(CDbl(_chartParams.obscount), Test(2), AllPlots(3).Groups(1))
      '---------------------------
      '      Target
      '---------------------------
      Dim Target(3) As Double
      ' An unset flag substitutes the sentinel value, so that line has no real value.
      Target(1) = If(_chartParams.TargetFlag <> 0, _chartParams.Target, -1.7E+308)
      Target(2) = If(_chartParams.LowerSpecFlag <> 0, _chartParams.LowerSpec, -1.7E+308)
      Target(3) = If(_chartParams.UpperSpecFlag <> 0, _chartParams.UpperSpec, -1.7E+308)
      ' The same three values at the first and last x produce horizontal target and spec lines
      ' across the whole chart.
      Call DensityPlotTypes.AddPlotPoint(1.0#, Target(1), Target(2), Target(3), False, AllPlots(9).Groups(1), 0, "")
      Call DensityPlotTypes.AddPlotPoint(CDbl(_chartParams.obscount), Target(1), Target(2), Target(3), False, AllPlots(9).Groups(1), 0, "")

      LineChartLabelSubstitutes.Y = StringTable.GetString(987241)
      If _chartParams.LabelVar > 0 Then
        ' When a label variable is set, the x-axis label comes from FirstNameList at SecondSpan
        ' instead of the fixed string.
        LineChartLabelSubstitutes.X = FirstNameList(SecondSpan)
      Else
        LineChartLabelSubstitutes.X = StringTable.GetString(83639)
      End If
      ' The title is the y-axis label followed by a suffix string.
      LineChartLabelSubstitutes.T = LineChartLabelSubstitutes.Y & StringTable.GetString(223631)
      LineChartLabelSubstitutes.G = StringTable.GetString(24172)
      LineChartLabelSubstitutes.XVarDataType = _chartParams.LabelVarDataType
      Call DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Default2, _chartParams.obscount, AllPlots, LineChartLabelSubstitutes, UCLline, LCLline, DisplayOrder(FirstStage),
                  FirstTexts, LimitCount, LimitName, RulerInfos, _panelForm, 0)


    Catch myexception
      ' The exception is not rethrown, and RenderPlot is skipped if the failure happens before it;
      ' callers must check _errorMessage.
      _errorMessage = StringTable.GetString(987280)
    End Try
  End Sub

End Class
End Namespace
