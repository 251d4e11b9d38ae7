' Builds the X-bar family of control charts and a histogram of the raw data. BuildCharts writes a
' caption to the notes box, then calls the plotting routine for each chart that the parameters
' enable. It sets _chartCount to 1 for line charts and 2 for histograms, and that value picks the
' target from _chartNumbers. FillXbarPlotData turns the per-observation _xbarPoints into ten line
' series and passes them to DensityPlotTypes.RenderPlot. Before it runs, _pointLabels and
' _columnNames need entries up to obscount, and _blockNames needs an entry at _labelIndex.
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2
#Region "subroutines for Xbar Charts"
    ''' <summary>
    ''' Start and end row numbers used for the two trend-line endpoints; FillXbarPlotData sets them
    ''' from CalcRows.Method.
    ''' </summary>
    Private _firstRow As Integer
    ''' <summary>
    ''' Set to a localized message when FillXbarPlotData fails; the exception itself is not kept.
    ''' </summary>
    Private _errorMessage As String
    Private _lastRow As Integer
    Private _labelIndex As Integer
    ''' <summary>
    ''' Indexed 1 to obscount and passed with each X-bar point, together with the matching
    ''' _columnNames entry.
    ''' </summary>
    Private _pointLabels() As String
    Private _columnNames() As String
    Private _blockNames() As String
    ''' <summary>
    ''' _blockTotal and _blockText are passed unchanged to RenderPlot.
    ''' </summary>
    Private _blockTotal As Integer
    Private _blockText As String

    ''' <summary>
    ''' Charts are drawn in a fixed order, and each flag counts as enabled when it is nonzero, so
    ''' several charts can come from one call.
    ''' </summary>
    Private Sub BuildCharts()

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(46))
        If _chartParams.ShowXBARplot <> 0 Then
            _chartCount = 1
            FillXbarPlotData()
        End If

        If _chartParams.ShowEwmaXbar <> 0 Then
            _chartCount = 1
            PlotEwmaXbar()
        End If

        If _chartParams.ShowMA <> 0 Then
            _chartCount = 1
            PlotMovingAverage()
        End If

        If _chartParams.showCusum <> 0 Then
            _chartCount = 1
            PlotCusum()
        End If

        If _chartParams.ShowRplot <> 0 Then
            _chartCount = 1
            BuildXbarPlotLines()
        End If

        If _chartParams.ShowEwmaR <> 0 Then
            _chartCount = 1
            BuildEwmaPlotLines()
        End If

        If _chartParams.ShowHistogram <> 0 Then
            _chartCount = 2
            Dim tdat() As Double
            Dim it As Integer

            ' With 0 or 1 segments, one histogram takes the raw values of every observation whose
            ' Segment is positive. Otherwise there is one histogram per segment, and it only takes
            ' observations whose Segment equals that segment number, so a zero or negative Segment
            ' is left out.
            Select Case _chartParams.CalcRows.NumSegments
                Case 0, 1
                    ' The size assumes each observation has at most NumVars raw values. Index 0
                    ' stays unused because filling starts at 1.
                    ReDim tdat((_chartParams.NumVars * _chartParams.obscount))
                    it = 0
                    For _currentIndex = 1 To _chartParams.obscount
                        If _xbarPoints(_currentIndex).Segment > 0 Then
                            For _rawDataIndex = 1 To _xbarPoints(_currentIndex).NumRawData
                                it = it + 1
                                tdat(it) = _xbarPoints(_currentIndex).RawData(_rawDataIndex)
                            Next _rawDataIndex
                        End If
                    Next _currentIndex
                    ' Shrinks the buffer so its upper index equals the count; for example, 3
                    ' observations of 5 values give it = 15 and tdat(0 To 15).
                    ReDim Preserve tdat(it)
                    PlotRenderer.CreateHistogram("", _chartFields(20).Values(0), CInt(_chartFields(21).Values(0)), _chartFields(20).Size, _
                                                 _chartNumbers(_chartCount), _labelTexts, it, tdat, StringTable.GetString(39112), _
                                                 StringTable.GetString(199037), _panelForm)
                Case Else
                    For _currentSubgroup = 1 To _chartParams.CalcRows.NumSegments
                        ' The buffer is rebuilt for each segment so values from the previous
                        ' segment are not carried over.
                        ReDim tdat((_chartParams.NumVars * _chartParams.obscount))

                        If _chartParams.InputType = 1 Then
                            ' Row-based input titles the segment by its first and last row;
                            ' otherwise the stage number is appended only when StageType is 1.
                            _groupLabel = "X-bar SEGMENT #" & _chartParams.CalcRows.rFirst(_currentSubgroup) & " - " & _chartParams.CalcRows.RLast(_currentSubgroup) & _blankText
                        Else
                            If _chartParams.StageType = 1 Then
                                _groupLabel = _blankText & " #" & _currentSubgroup
                            Else
                                _groupLabel = _blankText
                            End If
                        End If

                        it = 0

                        For _currentIndex = 1 To _chartParams.obscount
                            If _xbarPoints(_currentIndex).Segment = _currentSubgroup Then
                                For _rawDataIndex = 1 To _xbarPoints(_currentIndex).NumRawData
                                    it = it + 1
                                    tdat(it) = _xbarPoints(_currentIndex).RawData(_rawDataIndex)
                                Next _rawDataIndex
                            End If
                        Next _currentIndex
                        ReDim Preserve tdat(it)
                        PlotRenderer.CreateHistogram("", _chartFields(20).Values(0), CInt(_chartFields(21).Values(0)), _chartFields(20).Size, _
                                                     _chartNumbers(_chartCount), _labelTexts, it, tdat, StringTable.GetString(39112) & _groupLabel, _
                                                     StringTable.GetString(199037), _panelForm)
                    Next _currentSubgroup
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns at once when there are no observations, because later steps read _xbarPoints(1) and
    ''' _xbarPoints(obscount).
    ''' </summary>
    Private Sub FillXbarPlotData()
        If _chartParams.obscount < 1 Then Exit Sub
        Dim Spread As Double
        Dim ipane, Mult As Integer
        Dim txtype As ScatterPlots.LabelSubstitutesType
        Dim lineKind As DensityPlotTypes.PlotLineKind
        Try
            ' Series roles: 0 holds raw values, 1 X-bar, 2 centre, 3 trend, 4 primary limits, 5
            ' secondary limits, 9 target and spec lines. The zone bands go into the slots counted
            ' up from PlotLineKind.Start.
            Dim y_var(9) As DensityPlotTypes.QCPlotLineDataType
            For i = 0 To 9
                y_var(i).Initialize(1)
            Next i
            ipane = 64
            Mult = 65
            For _currentIndex = 1 To _chartParams.obscount
                For k = 1 To _xbarPoints(_currentIndex).NumRawData
                    DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).RawData(k), y_var(0).Groups(1))
                Next k

                ' With no primary limits, every point is passed True. Otherwise the flag is true
                ' only when X-bar lies outside that point's primary limits.
                If _chartParams.PrimaryFlag = 0 Then
                    ' Passes -1.7E+308 in the two slots that get no value here; the same marker
                    ' flags disabled user limits further down.
                    DensityPlotTypes.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).xbar, -1.7E+308, -1.7E+308, True, y_var(1).Groups(1), _
                                                   _xbarPoints(_currentIndex).Xruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                Else
                    DensityPlotTypes.AddXbarPoints(_currentIndex, _xbarPoints(_currentIndex).xbar, -1.7E+308, -1.7E+308, _
                                                   _xbarPoints(_currentIndex).xbar > (_xbarPoints(_currentIndex).XPriLimits.Upper) Or _
                                                   _xbarPoints(_currentIndex).xbar < (_xbarPoints(_currentIndex).XPriLimits.Lower), y_var(1).Groups(1), _
                                                   _xbarPoints(_currentIndex).Xruns, _pointLabels(_currentIndex), _columnNames(_currentIndex))
                End If

                If _chartParams.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).XPriLimits.Lower, _xbarPoints(_currentIndex).XPriLimits.Upper, y_var(4).Groups(1))
                End If

                If _chartParams.SecondaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(_currentIndex, _xbarPoints(_currentIndex).XSecLimits.Lower, _xbarPoints(_currentIndex).XSecLimits.Upper, y_var(5).Groups(1))
                End If

                lineKind = DensityPlotTypes.PlotLineKind.Start
                ' Spread is one zone width: the distance from the centre to the primary upper
                ' limit, divided by PrimaryMult. Bands are added at ±3, ±2 and ±1 widths. For
                ' example, centre 10, upper 13 and multiplier 3 give bands 7–13, 8–12 and 9–11. A
                ' multiplier of zero or less gives a spread of 0, so all bands fall onto the
                ' centre.
                For M5 = 3 To 1 Step -1
                    Dim LLim, ULim As Double
                    If _chartParams.PrimaryMult > 0.0 Then
                        ' Abs(Segment) makes points with a negative segment number use the same
                        ' centre as the positive one.
                        Spread = (_xbarPoints(_currentIndex).XPriLimits.Upper - _chartParams.XCenter(Abs(_xbarPoints(_currentIndex).Segment))) / _chartParams.PrimaryMult
                    Else
                        Spread = 0.0
                    End If
                    ULim = _chartParams.XCenter(Abs(_xbarPoints(_currentIndex).Segment)) + Spread * M5
                    LLim = _chartParams.XCenter(Abs(_xbarPoints(_currentIndex).Segment)) + Spread * -M5
                    DensityPlotTypes.AddPlotPoint(_currentIndex, LLim, ULim, y_var(lineKind).Groups(1))
                    lineKind = CType(lineKind + 1, DensityPlotTypes.PlotLineKind)
                Next M5

                DensityPlotTypes.AddPlotPoint(_currentIndex, _chartParams.XCenter(Abs(_xbarPoints(_currentIndex).Segment)), y_var(2).Groups(1))
            Next _currentIndex

            ' Chooses the row span for the trend line. Methods 0 and 2 use all observations, and 1
            ' uses ChartRows.FirstRow/LastRow. Method 3 uses the last N rows ending at Last, so
            ' Last = 50 and N = 20 give 31 to 50. Methods 4 and 5 use the Row of the first and
            ' last points. Any other value keeps the span from the previous call.
            Select Case _chartParams.CalcRows.Method
                Case 0
                    _firstRow = 1 : _lastRow = _chartParams.obscount
                Case 1

                    _firstRow = _chartParams.ChartRows.FirstRow
                    _lastRow = _chartParams.ChartRows.LastRow
                Case 2
                    _firstRow = 1 : _lastRow = _chartParams.obscount
                Case 3
                    _firstRow = _chartParams.ChartRows.Last - _chartParams.ChartRows.N + 1
                    _lastRow = _chartParams.ChartRows.Last
                Case 4
                    _firstRow = _xbarPoints(1).Row
                    _lastRow = _xbarPoints(_chartParams.obscount).Row
                Case 5
                    _firstRow = _xbarPoints(1).Row
                    _lastRow = _xbarPoints(_chartParams.obscount).Row
            End Select

            Dim XLimits() As Double = New Double(2) {}
            ' The trend value is axbar + bxbar × row, worked out at the span ends with the
            ' coefficients of the first and last points' segments. It is drawn as a straight line
            ' from observation 1 to obscount.
            XLimits(1) = _chartParams.axbar(Abs(_xbarPoints(1).Segment)) + _chartParams.bxbar(Abs(_xbarPoints(1).Segment)) * _firstRow
            XLimits(2) = _chartParams.axbar(Abs(_xbarPoints(_chartParams.obscount).Segment)) + _chartParams.bxbar(Abs(_xbarPoints(_chartParams.obscount).Segment)) * _lastRow

            DensityPlotTypes.AddPlotPoint(1, XLimits(1), y_var(3).Groups(1))
            DensityPlotTypes.AddPlotPoint(_chartParams.obscount, XLimits(2), y_var(3).Groups(1))

            Dim UserLimits() As Double = New Double(3) {}
            ' A target or spec limit that is not enabled is marked with -1.7E+308 instead of being
            ' left out, so series 9 always gets three values at each end.
            UserLimits(1) = If(_chartParams.TargetFlag <> 0, _chartParams.Target, -1.7E+308)
            UserLimits(2) = If(_chartParams.LowerSpecFlag <> 0, _chartParams.LowerSpec, -1.7E+308)
            UserLimits(3) = If(_chartParams.UpperSpecFlag <> 0, _chartParams.UpperSpec, -1.7E+308)

            DensityPlotTypes.AddPlotPoint(1, UserLimits(1), UserLimits(2), UserLimits(3), False, _
                   y_var(9).Groups(1), 0, " ")
            DensityPlotTypes.AddPlotPoint(_chartParams.obscount, UserLimits(1), UserLimits(2), UserLimits(3), False, _
                   y_var(9).Groups(1), 0, " ")
            With txtype
                .Y = "X bar"

                ' The x-axis title comes from the label variable's block name when one is set,
                ' otherwise a fixed word.
                If _chartParams.LabelVar > 0 Then

                    .X = _blockNames(_labelIndex)
                Else

                    .X = "Observation"
                End If

                .T = .Y + " chart"
                .G = ""
                .XVarDataType = _chartParams.LabelVarDataType
            End With
            ' All ten series go to the renderer at once; ipane and Mult are passed as set above.
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Default2, _chartParams.obscount, y_var, txtype, ipane, Mult, _
                   _chartNumbers(_chartCount), _labelTexts, _blockTotal, _blockText, _chartFields, _panelForm, 0)


        Catch ex As Exception
            ' Any failure while building or rendering stops this chart only; BuildCharts goes on
            ' to the next enabled chart.
            _errorMessage = StringTable.GetString(987280)
        End Try
    End Sub


#End Region
End Class
End Namespace
