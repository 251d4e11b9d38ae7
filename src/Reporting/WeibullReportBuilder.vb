Namespace Reporting

Friend NotInheritable Partial Class WeibullReportBuilder

    ''' <summary>
    ''' Fields start at their type defaults: numbers at zero, strings and unsized arrays at Nothing.
    ''' Each unsized array here must be dimensioned with ReDim before any element is read or
    ''' written.
    ''' </summary>
    Private _rowCount As Integer
    ''' <summary>
    ''' Arrays here are zero-based, so ReDim _rowLabels(n) gives indexes 0 through n, that is n + 1
    ''' labels; for example, ReDim _rowLabels(4) gives five.
    ''' </summary>
    Private _rowLabels() As String
    Private _logScale As Double
    Private _inverseShape As Double
    Private _groupIndexes() As Integer
    Private _groupNames() As String
    Private _groupCount As Integer
    Private _timeValues() As Double
    ''' <summary>
    ''' Until it is assigned it is Nothing. The &amp; operator treats Nothing as no text, so
    ''' building a title with it still works, but calling a member such as Length on it throws
    ''' NullReferenceException.
    ''' </summary>
    Private _titlePrefix As String
    Private _xAxisMin As Double
    Private _failureRowCount As Double
    Private _axisTicks() As Double
    Private _yAxisMin As Double
    Private _yAxisMax As Double
    Private _stepSize As Double
    Private _timeHorizon As Double
    ''' <summary>
    ''' It starts at 0, which is also the first index of a zero-based array. Its default therefore
    ''' looks the same as a row that was set to the first one.
    ''' </summary>
    Private _currentRow As Integer
    Private _lastGroup As Integer
    Private _columnIndex2 As Integer
    Private _activeFlags() As Integer
    Private _survivalTimes() As Double
    Private _censorTimes() As Double
    Private _errorMessage As String
    Private _panelForm As FENBEFEN.PanelFrm
    Private _factorTypes() As Factors.FactorType
    Private _groupIndex As Integer
    Private _sortOrder As Integer
    Private _pageNumber As Integer
    Private _titleText As String
    Private _groupLabels() As String
    Private _riskFactorVarNo As Integer
    Private _groupCodes() As Integer
    ''' <summary>
    ''' In this and the other multi-dimensional arrays, ReDim Preserve can change only the last
    ''' dimension. Changing any other dimension needs a plain ReDim, which clears the stored values.
    ''' </summary>
    Private _censorValues(,,) As Double
    Private _hazardValues() As Double
    Private _cumulativeValues() As Double
    Private _lowerBoundTable(,,) As Double
    Private _lowerLimit As Double
    Private _survivalTimeStep As Double
    ''' <summary>
    ''' ReDim _tableA(3, 4) makes 4 rows by 5 columns, 20 elements, all zero. ReDim Preserve
    ''' _tableA(3, 6) keeps those values, but ReDim Preserve _tableA(5, 4) throws
    ''' ArrayTypeMismatchException at run time.
    ''' </summary>
    Private _tableA(,) As Double
    Private _covarianceMatrix(,) As Double
    Private _confidenceMatrix(,) As Double
    Private _standardErrorMatrix(,) As Double
    ''' <summary>
    ''' ReDim _survivorsByGroupB(1, 2, 3) gives 2 × 3 × 4 = 24 elements. GetUpperBound(0),
    ''' GetUpperBound(1) and GetUpperBound(2) then return 1, 2 and 3, which is how a loop over it
    ''' can find each range.
    ''' </summary>
    Private _survivorsByGroupB(,,) As Double
    Private _heSection As ReportTypes.HeType
    Private _firstValue As Double
    Private _mleStorageRow As Integer
    Private _estimateColumnsChosen As Integer
    Private _boundsStorageRow As Integer
    Private _boundsColumnsChosen As Integer
    Private _estimateMatrix(,) As Double
    Private _residualMatrix(,) As Double
    Private _lowerMatrix(,) As Double
    Private _shapeParam As Double
    Private _scaleParam As Double
    Private _probabilities() As Double
    Private _rowIndex2 As Integer
    Private _maxRow As Integer
    Private _rowOffset As Integer
    Private _activeIndices() As Integer
    Private _atRiskCounts() As Integer
    Private _columnIndex As Integer
    Private _labelOffsetB As Integer
    Private _titleLineIndex As Integer
    Private _groupIndex2 As Integer
    Private _rowIndex As Integer
    Private _limitCounter As Integer
    Private _hazardEnabled As Integer
    Private _decimalPlaces2 As Integer
    Private _startX As Double
    Private _startY As Double
    Private _endX As Double
    Private _endY As Double
    Private _topTitle As ChartTypes.DistTitleType
    Private _bottomTitle As ChartTypes.DistTitleType
    Private _distTitleLeft As ChartTypes.DistTitleType
    Private _distTitleBottom As ChartTypes.DistTitleType
    Private _pageCounter As Integer
    Private _linePlotLines() As ScatterPlots.LinePlotLineDataType
    Private _labelOffsetA As Integer
    Private _linePlotParms As ChartTypes.LinePlotParmsType
    Private _headerTitle As ChartTypes.DistTitleType
    Private _distTitleMain As ChartTypes.DistTitleType
    Private _riskFactorTypes() As Factors.FactorType
    Private _mleCount As Integer
    Private _maxIndex As Integer
    Private _sumValue As Double
    Private _meanValue As Double
    Private _earliestFailureTime As Double
    Private _stdDevValue As Double
    Private _rankCounts() As Integer
    Private _rankIndex As Integer
    Private _lineCount As Integer
    Private _strataIndexes() As Integer
    Private _strataCounts() As Integer
    Private _strataCount As Integer
    Private _censorCount As Integer
    Private _eventCount As Integer
    Private _plotRowCount As Integer
    Private _counters() As Integer
    Private _subjectCount As Integer
    Private _timeIndex As Integer
    Private _plotSpecs() As ReportTypes.CellRecord
    Private _weibullRows() As PoissonModels.WeibullRowType
    ''' <summary>
    ''' Assigning _weibullRows to this field makes both names refer to one array, so a change
    ''' through either shows in both. Separate contents take Clone or Array.Copy, and both of those
    ''' copy only one level deep.
    ''' </summary>
    Private _weibullRowsCopy() As PoissonModels.WeibullRowType
    Private _alphaValue As Double
    Private _betaValue As Double
    Private _coefficients() As Double
    Private _numberFormat As String
    Private _modelIndexes() As Integer
    Private _logLikelihood As Double
    Private _iterationCount As Integer
    Private _maxIterations As Integer
    Private _convergenceTol As Double
    Private _gradientValues() As Double
    Private _variableNames() As String
    Private _variableCount As Integer
    Private _frequencyCount As Integer
    Private _labels() As String
    Private _noteCount As Integer
    ''' <summary>
    ''' The bound is the upper index, so this holds eleven rulers, indexes 0 through 10. Unlike the
    ''' unsized arrays, it exists as soon as the instance does.
    ''' </summary>
    Private _rulers(10) As ReportTypes.RulerType
    Private _percentileStdError As Double
    ''' <summary>
    ''' _sectionList already holds two entries at indexes 0 and 1, while this count starts at 0. The
    ''' array's length and this count are separate values that do not follow each other.
    ''' </summary>
    Private _sectionCount As Integer
    ''' <summary>
    ''' This holds two entries, indexes 0 and 1. Growing it past index 1 needs ReDim Preserve to
    ''' keep the existing sections.
    ''' </summary>
    Private _sectionList(1) As ReportTypes.SectionListType
    Private _sectionIndex As Integer
    Private _pageWidth As Integer
    Private _pageHeight As Integer
    Private _rowSpacing As Integer
    Private _includeUpperBound As Integer
    Private _includeLowerBound As Integer
    Private _outputFlags As Integer
    Private _hasFooter As Integer
    Private _numberColumn As Integer
    Private _labelColumn As Integer
    Private _valueColumn As Integer
    Private _indexColumn As Integer
    Private _countColumn As Integer
    Private _widthColumn As Integer
    Private _heightColumn As Integer
    Private _depthColumn As Integer
    Private _shapeColumn As Integer
    Private _scaleColumn As Integer
    Private _thresholdColumn As Integer
    Private _distTitles() As ChartTypes.LinePlotPart
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _scatterPoints(,) As Double
    Private _plotTitle As String
    Private _scatPlotMake As ReportTypes.ScatPlotMakeType
    Private _scatPlotMakeAlt As ReportTypes.ScatPlotMakeType
    Private _decimalPlaces(,) As Integer
    Private _survivalCurveTable(,,) As Double
    Private _currentSurvival As Double
    ''' <summary>
    ''' Until it is assigned it is 0. Dividing a Double by it then gives no error: 1 / 0 gives
    ''' Infinity and 0 / 0 gives NaN, and either value passes silently into any later arithmetic.
    ''' </summary>
    Private _intervalDivisor As Double
    Private _groupTitles() As String
    Private _groupLabels2() As String
    Private _axisLabels() As String
    Private _footerTexts() As String
    Private _footnotes() As String
    Private _thresholds() As Double
    Private _timeStep As Double
    Private _lowerTime As Double
    Private _upperTime As Double
    Private _headerText As String
    Private _exportCount As Integer
    Private _covariateTypes() As Factors.FactorType
    Private _designMatrix(,) As Double
    Private _valueTypes() As DataTypes.ValueType
    Private _valueTypesCopy() As DataTypes.ValueType
    Private _covariateNames() As String
    Private _dataSet As PoissonModels.AnalysisData
    Private _initialValues() As Double
    ''' <summary>
    ''' As Object, each cell can hold a number, text or Nothing, and a Double stored here is boxed.
    ''' Using a cell in arithmetic needs a conversion such as CDbl, which throws
    ''' InvalidCastException on text that does not parse as a number.
    ''' </summary>
    Private _cellGrid(,) As Object
    Private _fileName As String
    Private _rowValues() As Object
    Private _reportTitle As String
    Private _unitNames() As String
    Private _pValueThreshold As Double
    ''' <summary>
    ''' A cell left as Nothing converts to 0 through CDbl, so a blank cell and a cell holding zero
    ''' read back as the same number.
    ''' </summary>
    Private _tableGrid(,) As Object
    Private _tableTitle As String
    Private _lowerConfidenceLimit As Double
    Private _inputValue As Double
    Private _lowerCi As Double
    Private _upperCi As Double
    Private _percentileEstimate As Double
    Private _failureProbability As Double
    Private _cdfValue As Double
    Private _residualValue As Double

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' The array is passed as a reference, so element changes the callee makes land in _rulers
        ' itself. The 10 equals the declared upper bound of _rulers, so changing that bound
        ' without changing this argument would leave the two out of step.
        ReportPrinter.SetStandardRulers(_rulers, 10)
    End Sub

End Class

End Namespace
