' Declares the private instance state of ReferenceIntervals: numeric results, format strings,
' counters, report and grid structures, and arrays, with no methods of its own. Because the class
' is Partial, these fields belong to the single compiled type and any other Partial
' ReferenceIntervals declaration in this namespace can read and write them. Because it is
' NotInheritable, no derived class can reach them. Fields declared with Dim at class level are
' Private, and each starts at its type's default: zero for numbers, Nothing for strings, objects
' and arrays without bounds.
Namespace FENBEFEN
    Partial Public NotInheritable Class ReferenceIntervals
        Dim _labelText As String
        Dim _rowCount2 As Integer
        Dim _meanValue As Double
        Dim _sampleSize As Integer
        Dim _footerText As String
        Dim _bootstrapEnabled As Integer
        Dim _breakParameter As Reporting.ReportTypes.BreakParmType
        ''' <summary>
        ''' In VB the declared bound is the upper index, not the length, so _factors holds six
        ''' FactorType elements, indices 0 through 5. They are allocated when the instance is
        ''' created.
        ''' </summary>
        Dim _factors(5) As Reporting.Factors.FactorType
        Dim _factorCount As Integer
        ''' <summary>
        ''' Bounds (1, 1) create a 2-by-2 Object matrix, four cells indexed 0 and 1 in each
        ''' dimension. Growing it needs ReDim, and ReDim Preserve may change only the last
        ''' dimension.
        ''' </summary>
        Dim _cellMatrix(1, 1) As Object
        Dim _blockCount As Integer
        Dim _lowerBound As Double
        Dim _upperBound As Double
        Dim _confidenceLevel As Double
        Dim _confidenceAlpha As Double
        Dim _alphaText As String
        Dim _pooledVariance As Double
        Dim _startIndex As Integer
        Dim _endIndex As Integer
        Dim _iterationCount As Integer
        Dim _tailFraction As Double
        Dim _criticalValue As Double
        Dim _degreesFreedom As Double
        Dim _marginOfError As Double
        Dim _intervalFormat As String
        Dim _percentFormat As String
        Dim _decimalFormat As String
        Dim _headerText As String
        Dim _limitFormat As String
        Dim _numberFormat As String
        Dim _alphaFormat As String
        Dim _numberFormat2 As String
        Dim _medianFormat As String
        Dim _scaleFactor As Double
        ''' <summary>
        ''' Declared without bounds, this array stays Nothing until it is assigned or ReDim'd, so
        ''' reading its Length or any element before then throws NullReferenceException. The same
        ''' holds for every other array here declared with empty parentheses.
        ''' </summary>
        Dim _observedValues() As Double
        Dim _formatPattern As String
        Dim _thresholdValue As Double
        Dim _resultCount As Integer
        Dim _expectedValues() As Double
        Dim _userData As Object
        Dim _outputPanel As PanelFrm
        Dim _valueInfo As Reporting.DataTypes.ValueType
        Dim _minimumValue As Double
        Dim _maximumValue As Double
        Dim _rangeWidth As Double
        Dim _stepSize As Double
        Dim _weightValues() As Double
        Dim _columnIndex As Integer
        Dim _report As Reporting.ReportTypes.HeType
        Dim _pValue As Double
        Dim _firstColumn As Integer
        Dim _lastColumn As Integer
        Dim _numberOfSides As Integer
        Dim _decimalPlaces As Integer
        Dim _precisionDigits As Integer
        Dim _rawEstimate As Double
        Dim _adjustedEstimate As Double
        Dim _biasValue As Double
        Dim _varianceValue As Double
        Dim _skewnessValue As Double
        Dim _kurtosisValue As Double
        Dim _chiSquareValue As Double
        Dim _fStatistic As Double
        Dim _tStatistic As Double
        Dim _residualValues() As Double
        Dim _sumOfSquares As Double
        Dim _methodName As String
        Dim _rowStart As Integer
        Dim _rowEnd As Integer
        Dim _groupCount As Integer
        Dim _levelCount As Integer
        Dim _normTest As Reporting.Grid.NormTestType
        Dim _probabilityValue As Double
        Dim _intervalCount As Integer
        Dim _pictureCount As Integer
        Dim _maxIterations As Integer
        Dim _rowCount As Integer
        Dim _cellTypes() As Reporting.ReportTypes.CellRecord
        Dim _loadFactor As Double
        Dim _coefficients() As Double
        Dim _labelValues() As Object
        Dim _percentileLevels() As Double
        Dim _signalLevel As Double
        Dim _rankValue As Integer
        Dim _commentText As String
        Dim _offsetValue As Double
        Dim _lowerLimits() As Double
        Dim _upperLimits() As Double
        ''' <summary>
        ''' The rank is fixed at two by the declaration, but no size is given. ReDim can later set
        ''' the bounds but cannot change the number of dimensions.
        ''' </summary>
        Dim _gridCells(,) As Object
        Dim _rowLabels() As Object
        Dim _gammaValue As Double
        Dim _sourceName As String
        Dim _alphaValue As Double
        Dim _betaValue As Double
        Dim _tailType As Integer
        Dim _pageCount As Integer
        Dim _dimensionCount As Integer
        Dim _parameterCount As Integer
        Dim _titles() As String
        Dim _rulers() As Reporting.ReportTypes.RulerType
        Dim _tickSpacing As Double
        Dim _sectionCount As Integer
        ''' <summary>
        ''' Bound 1 gives two SectionListType entries, indices 0 and 1, allocated with the instance.
        ''' </summary>
        Dim _sectionLists(1) As Reporting.ReportTypes.SectionListType
        Dim _axisMinimum As Double
        Dim _axisMaximum As Double
        Dim _axisStep As Double
        Dim _tableWidth As Integer
        Dim _writeNonparametric As Integer
        Dim _writeParametric As Integer
        Dim _writeRobust As Integer
        Dim _marginTop As Integer
        Dim _marginBottom As Integer
        Dim _writeNormalLimits As Integer
        Dim _writeSummary As Integer
        Dim _writePercentiles As Integer
        Dim _indexList() As Integer
        Dim _maxWidth As Integer
        Dim _sumValue As Double
        Dim _productValue As Double
        Dim _sampleValues() As Double
        Dim _logLikelihood As Double
        Dim _aicValue As Double
        Dim _bicValue As Double
        Dim _rSquaredValue As Double
        Dim _firstRuler As Reporting.Grid.NormFit
        Dim _secondRuler As Reporting.Grid.NormFit
        Dim _thirdRuler As Reporting.Grid.NormFit
        Dim _scaleValue As Double
        Dim _sectionSpec As Reporting.ReportTypes.AxisSettingsType
        Dim _mode2 As Integer
        Dim _dataSetName As String
        Dim _lowerWeights() As Double
        Dim _upperWeights() As Double
        Dim _centerValues() As Double
        Dim _deviationValue As Double
        Dim _pointSpec As Reporting.Grid.Cell
        Dim _rowIndex As Integer
        Dim _rightCount As Integer
        Dim _factorIndex As Integer
        ''' <summary>
        ''' Like _gridCells, this is a two-dimensional array with no bounds yet. It must be sized
        ''' with ReDim before any cell is indexed.
        ''' </summary>
        Dim _cells(,) As Reporting.Grid.Cell
        Dim _gridValues() As Double
        ''' <summary>
        ''' Bound 4 yields five String slots, indices 0 through 4. Each is Nothing until assigned,
        ''' so string members called on an unset slot throw.
        ''' </summary>
        Dim _gridLabels(4) As String
        Dim _scoreValues() As Double
        Dim _tagObject As Object
        Dim _predictedValues() As Double
        Dim _minimumSpacing As Double
        Dim _maximumSpacing As Double
        Dim _contextObject As Object
        Dim _factors2() As Reporting.Factors.FactorType
        Dim _secondaryFactors() As Reporting.Factors.FactorType
        Dim _primaryValueSpec As Reporting.DataTypes.ValueType
        Dim _loadings() As Double
        Dim _communality As Double
        Dim _uniqueness() As Double
        Dim _explainedVariance As Double
        Dim _componentCount As Integer
        Dim _firstValue As Double
        Dim _convergenceTolerance As Double
        Dim _tuningFixed As Integer
        Dim _madDivisor As Double
        Dim _robustTolerance As Double
        ''' <summary>
        ''' Integer fields range from -2,147,483,648 to 2,147,483,647. With VB's default overflow
        ''' checking, incrementing one past the top raises OverflowException rather than wrapping.
        ''' </summary>
        Dim _robustMaxIterations As Integer
    End Class
End Namespace
