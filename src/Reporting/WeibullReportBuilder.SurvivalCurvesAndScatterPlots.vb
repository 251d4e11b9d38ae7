' Turns the data set into Weibull rows, records per-group row times against each probability
' level, tabulates survival curves with confidence bounds on an evenly spaced time grid, and sends
' scatter data to the plot writer. Every method works on fields shared by the partial class, and
' the loop counters _groupIndex and _groupIndex2 are fields too, so each call overwrites them.
' LoadInputs must run first because it fills _weibullRows and the parsed time range in
' _dataSet.Times that the later steps read. BuildScatterPlot relies on _groupIndex, _currentRow
' and the rank grids already being set by its caller.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder
    Private Sub LoadInputs()
        ' Sized to the variable count so PrepareDataRows can fill one slot per variable (index 0
        ' is left over by VB's inclusive bounds).
        ReDim _rowValues(_dataSet.NumVariables)

        Call WeibullCalculations.PrepareDataRows(_dataSet, _groupLabels, _covariateTypes, _valueTypes, _labels, _cellValues, _linePlotParms, _weibullRows, _rowValues, _errorMessage, _panelForm)

        ' A non-empty message from row preparation stops loading here, so the range spec is not
        ' parsed and _dataSet.Times keeps whatever it held before.
        If Len(_errorMessage) > 0 Then Exit Sub

        ProgressReporter.DoEvents()
        ' A blank range spec is replaced by a default string before parsing, so ParseRangeSpec
        ' always receives text.
        If Len(Trim(_plotSpecs(11).Values(0))) = 0 Then
            _plotSpecs(11).Values(0) = StringTable.GetString(638470)
        End If
        SpecParser.ParseRangeSpec(_plotSpecs(11).Values(0), _dataSet.RangeValue, _dataSet.NumTimes, _dataSet.Times)
    End Sub

    Private Sub FillTimeTable()

        '-----------------------------------------------------------------------
        ' Make array of first times that are failures
        '    then set censors to those times for each group
        '-----------------------------------------------------------------------
        ReDim _scatterPoints(_dataSet.NumGroups, _dataSet.NumProbabilities + 1)

        ' Every group/probability cell starts at a value near the lowest Double, which marks that
        ' no row has filled it.
        For _groupIndex = 1 To _dataSet.NumGroups
            For _titleLineIndex = 1 To _dataSet.NumProbabilities
                _scatterPoints(_groupIndex, _titleLineIndex) = -1.7E+308
            Next
        Next

        ' Rows are walked from last to first and later writes overwrite earlier ones. For each
        ' cell, the time kept therefore comes from the lowest-numbered row that qualifies. For
        ' example, if rows 5 and 2 of group 1 both qualify for probability 1, row 5 is written
        ' first and row 2's time replaces it.
        For _groupIndex2 = _dataSet.NumRows To 1 Step -1
            If _weibullRows(_groupIndex2).Censor <> 0 Then
                For _titleLineIndex = 1 To _dataSet.NumProbabilities
                    ' A row fills a probability column only when its first survival limit is below
                    ' that probability level. Column NumProbabilities+1 is allocated but not
                    ' filled here.
                    If _weibullRows(_groupIndex2).SurvivalCL(1).Value < _dataSet.Probabilities(_titleLineIndex) Then
                        _scatterPoints(_weibullRows(_groupIndex2).GroupNum, _titleLineIndex) = _weibullRows(_groupIndex2).Time
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub ComputeSurvivalCurves()
        Dim unitValue As Double

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(54))

        ' The first index 0 of each table holds the grid time, and indices 1 to 3 receive the
        ' three values returned by the matching calculation.
        ReDim _survivalCurveTable(3, _dataSet.NumGroups, _linePlotParms.NumSurvivors)
        ReDim _lowerBoundTable(3, _dataSet.NumGroups, _linePlotParms.NumSurvivors)
        If _includeUpperBound Then
            ReDim _survivorsByGroupB(3, _dataSet.NumGroups, _linePlotParms.NumSurvivors)
        End If

        ' Two-sided normal quantile for the confidence level; alpha 0.05 gives about 1.96.
        _cdfValue = NormalDistribution.ComputeNormalQuantile(1 - _dataSet.Alpha / 2)

        _upperTime = MathHelper.ReadDouble(_plotSpecs(139).Values(0))
        ' The requested upper time is raised to at least the last parsed time, so the grid always
        ' reaches the end of the range.
        If _upperTime < _dataSet.Times(_dataSet.NumTimes) Then _upperTime = _dataSet.Times(_dataSet.NumTimes)
        ' Reset once before the group loop, not once per group.
        _sumValue = 0

        For _groupIndex = 1 To _dataSet.NumGroups
            ProgressReporter.DoEvents()
            With _dataSet.Groups(_groupIndex)
                _intervalDivisor = _linePlotParms.NumSurvivors - 1      'adjusted failures
                ' With one survivor point the divisor would be 0, so it is forced to 1 to keep the
                ' step finite.
                If _intervalDivisor <= 0# Then _intervalDivisor = 1
                ' A positive upper time gives every group the same horizon. Only when it is not
                ' positive does each group use its own TMax.
                If _upperTime > 0 Then
                    _timeHorizon = _upperTime
                Else
                    _timeHorizon = .TMax
                End If

                _timeStep = _timeHorizon / _intervalDivisor
                ' Starting one step below zero makes the first increment land exactly on time 0.
                ' With 11 points and a horizon of 100, the step is 10 and the grid runs 0, 10, …,
                ' 100.
                _currentSurvival = -_timeStep
                For _groupIndex2 = 1 To _linePlotParms.NumSurvivors
                    _currentSurvival = _currentSurvival + _timeStep

                    If _currentSurvival < 0# Then _currentSurvival = 0
                    _survivalCurveTable(0, _groupIndex, _groupIndex2) = _currentSurvival
                    _lowerBoundTable(0, _groupIndex, _groupIndex2) = _currentSurvival
                    If _includeUpperBound Then _survivorsByGroupB(0, _groupIndex, _groupIndex2) = _currentSurvival
                    With _dataSet.Groups(_groupIndex)
                        ' Groups whose fitted scale is effectively zero are skipped, so columns 1
                        ' to 3 stay at their default values while column 0 still holds the time.
                        If Math.Abs(.wMLE.Scale.Value) > 1.0E-30 Then
                            ' The time is shifted by the fitted threshold before it is passed to
                            ' the bound calculations.
                            _inputValue = _currentSurvival - .wMLE.Threshold.Value
                            unitValue = 1
                            WeibullCalculations.ComputeBoundsOnY(unitValue, _inputValue, _dataSet.ConfLimitType, _dataSet.DistType, .wMLE.M, .wMLE.B(1, 1), .wMLE.B(1, 2), .wMLE.Vc, _cdfValue, _survivalCurveTable(1, _groupIndex, _groupIndex2), _survivalCurveTable(2, _groupIndex, _groupIndex2), _survivalCurveTable(3, _groupIndex, _groupIndex2))
                            WeibullCalculations.ComputeConfidenceLimits(_inputValue, _dataSet.ConfLimitType, _dataSet.DistType, .wMLE.M, .wMLE.B(1, 1), .wMLE.B(1, 2), .wMLE.Vc, _cdfValue, _lowerBoundTable(1, _groupIndex, _groupIndex2), _lowerBoundTable(2, _groupIndex, _groupIndex2), _lowerBoundTable(3, _groupIndex, _groupIndex2), _sumValue)
                            ' The upper-bound table gets the unshifted time because it takes the
                            ' whole data set rather than the group's fit values.
                            If _includeUpperBound Then WeibullCalculations.ComputeThresholdLikelihoodBounds(_currentSurvival, _cdfValue, _dataSet, _survivorsByGroupB(1, _groupIndex, _groupIndex2), _survivorsByGroupB(2, _groupIndex, _groupIndex2), _survivorsByGroupB(3, _groupIndex, _groupIndex2))
                        End If
                    End With
                Next
            End With
        Next

    End Sub

    Private Sub BuildScatterPlot()
        Dim plotIndex As Integer

        Dim parms As ScatterPlots.SpInParmsType
        Dim plotData As ScatterPlots.PlotArrayType()

        'below added 01Oct2014
        If (_dataSet.Groups(_groupIndex).N <= 2) Then Exit Sub
        'above added 01Oct2014

        plotIndex = 78
        ' Plot spec 78 supplies the display options, and spec 79 supplies the interactive-edit
        ' setting.
        parms = New ScatterPlots.SpInParmsType
        parms.IndPlots = 1
        parms.EditInteractive = _plotSpecs(79).Values(0)
        parms.VariableLabels = _exportCount
        parms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        parms.Overlay = False
        parms.PlotSubType = _plotSpecs(plotIndex).PlotSubType
        parms.ShowRadiusPct = _plotSpecs(plotIndex).ShowRadiusPct
        parms.ShowNoInt = _plotSpecs(plotIndex).ShowNoInt
        parms.ShowAlpha = _plotSpecs(plotIndex).ShowAlpha
        parms.NumGroups = _dataSet.NumGroups
        ReDim parms.GroupName(parms.NumGroups)
        For _groupIndex2 = 1 To parms.NumGroups
            parms.GroupName(_groupIndex2) = _groupLabels(_groupIndex2)
        Next
        ' This is only a provisional count. It is replaced by the number of points actually
        ' collected before writing.
        parms.NumRows = _dataSet.Groups(_groupIndex).N

        parms.Labels.X = WeibullCalculations.GetDistributionName(_dataSet.DistType) & StringTable.GetString(1019082)
        parms.Labels.Y = WeibullCalculations.BuildThresholdLabel(_dataSet)
        'below added 19Sep2014
        parms.Labels.XVar = parms.Labels.X
        parms.Labels.YVar = parms.Labels.Y
        'above added 19Sep2014
        parms.Labels.T = WeibullCalculations.GetDistributionName(_dataSet.DistType) & StringTable.GetString(1019101)
        parms.Labels.T2 = _unitNames(_dataSet.TimeUnit) & StringTable.GetString(567839) & _groupLabels(_groupIndex)
        parms.Labels.T1 = ""
        parms.Labels.G = _unitNames(_dataSet.TimeUnit)
        parms.Labels.XVarDataType = DataTypes.DataKind.Number
        parms.Labels.YVarDataType = DataTypes.DataKind.Number
        ' Matching points are packed from index 1 upward, so plotData has no gaps even when other
        ' groups' columns are skipped.
        ReDim plotData(_dataSet.Groups(_groupIndex).N)
        _plotRowCount = 0
        For _groupIndex2 = 1 To _rankCounts(_currentRow)
            ' Only rank columns whose group code equals the data set's current group become
            ' points.
            If _groupCodes(_groupIndex2) = _dataSet.CurrentGroup Then
                _plotRowCount = _plotRowCount + 1
                With plotData(_plotRowCount)
                    .Text = CStr(_groupIndex2)
                    .W = 1
                    .F = _axisTicks(_groupIndex2)
                    .X = _cellGrid(_currentRow, _groupIndex2)
                    .Y = _tableGrid(_currentRow, _groupIndex2)
                    .Group = _groupCodes(_groupIndex2)
                End With
            End If
        Next
        ' If no column matched the current group, nothing is written.
        If _plotRowCount > 0 Then
            parms.NumRows = _plotRowCount
            PlotWriter2.WritePlot(parms, plotData, _eventCount, _covariateNames, _plotSpecs(plotIndex).Values(0), _panelForm)
        End If

    End Sub

    Private Sub BuildSimpleScatterPlot()
        Dim plotIndex As Integer
        Dim parms As ScatterPlots.SpInParmsType
        Dim plotData As ScatterPlots.PlotArrayType()

        ' Rows with two or fewer ranked points produce no plot.
        If _rankCounts(_currentRow) <= 2 Then Exit Sub

        plotIndex = 78
        parms = New ScatterPlots.SpInParmsType
        parms.EditInteractive = _plotSpecs(79).Values(0)
        parms.VariableLabels = _exportCount
        parms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        parms.Overlay = False
        parms.PlotSubType = _plotSpecs(plotIndex).PlotSubType
        parms.ShowRadiusPct = _plotSpecs(plotIndex).ShowRadiusPct
        parms.ShowNoInt = _plotSpecs(plotIndex).ShowNoInt
        parms.ShowAlpha = _plotSpecs(plotIndex).ShowAlpha
        parms.NumGroups = _dataSet.NumGroups
        ReDim parms.GroupName(parms.NumGroups)
        For _groupIndex2 = 1 To parms.NumGroups
            parms.GroupName(_groupIndex2) = _groupLabels(_groupIndex2)
        Next
        ' This is only a provisional count. It is replaced by the rank count of the current row
        ' before writing.
        parms.NumRows = _dataSet.NumRows

        parms.Labels.X = WeibullCalculations.GetDistributionName(_currentRow) & StringTable.GetString(1019082)
        parms.Labels.Y = WeibullCalculations.BuildThresholdLabel(_dataSet)
        'below added 19Sep2014
        parms.Labels.XVar = parms.Labels.X
        parms.Labels.YVar = parms.Labels.Y
        'above added 19Sep2014
        parms.Labels.T = WeibullCalculations.GetDistributionName(_currentRow) & StringTable.GetString(1019101)
        ' Unlike the grouped plot, the subtitle is blank because the plot mixes every group.
        parms.Labels.T2 = ""
        parms.Labels.T1 = ""
        parms.Labels.G = _unitNames(_dataSet.TimeUnit)
        parms.Labels.XVarDataType = DataTypes.DataKind.Number
        parms.Labels.YVarDataType = DataTypes.DataKind.Number

        ReDim plotData(_rankCounts(_currentRow))
        ' Every rank column of the current row becomes a point whatever its group, and each point
        ' keeps its group code so the plot can tell the groups apart.
        For _groupIndex2 = 1 To _rankCounts(_currentRow)
            With plotData(_groupIndex2)
                .Text = CStr(_groupIndex2)
                .W = 1
                .F = _axisTicks(_groupIndex2)
                .X = _cellGrid(_currentRow, _groupIndex2)
                .Y = _tableGrid(_currentRow, _groupIndex2)
                .Group = _groupCodes(_groupIndex2)
            End With
        Next
        If _rankCounts(_currentRow) > 0 Then
            parms.NumRows = _rankCounts(_currentRow)
            PlotWriter2.WritePlot(parms, plotData, _eventCount, _covariateNames, _plotSpecs(plotIndex).Values(0), _panelForm)
        End If

    End Sub

End Class
End Namespace
