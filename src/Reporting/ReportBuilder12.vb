' Holds the private instance state of a report builder: statistical parameters, format strings,
' page and plot layout values, factor and model records, and working arrays of cells and
' observations. Every field is a private instance member, so each is shared by all code in the
' class and lasts for the life of one builder object. No field has an initializer, so a new
' instance starts with numbers at zero, strings and unsized arrays at Nothing, and structure
' fields at their default values. The only arrays with storage from the start are the three
' fixed-size arrays.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12


#Region " Class Level Declarations "
    ''' <summary>
    ''' Neither _alpha nor _beta has an initializer, so both read 0.0 until code in the class
    ''' assigns them.
    ''' </summary>
    Private _alpha As Double
    Private _beta As Double
    Private _sampleSize As Integer
    ''' <summary>
    ''' _rowCount and RowCount (declared further down) are two separate fields, because the leading
    ''' underscore makes the names different even though Visual Basic ignores case. Writing to one
    ''' leaves the other unchanged.
    ''' </summary>
    Private _rowCount As Integer
    Private _replicateCount As Integer
    Private _effectSize As Double
    Private SectionSize As Integer
    Private _currentIndex As Integer
    Private ColumnIndex As Integer
    ''' <summary>
    ''' An array declared with no bounds is Nothing until ReDim or an assignment gives it storage.
    ''' Indexing or reading Length first raises a NullReferenceException. This applies to every
    ''' unsized array field here.
    ''' </summary>
    Private ColumnValues() As Integer
    Private _meanValue As Double
    Private _stdDeviation As Double
    Private _varianceValue As Double
    Private CellText As String
    ''' <summary>
    ''' A two-dimensional Object array, indexed as CellGrid(r, c). Its elements can hold values of
    ''' mixed types, so reading one needs a conversion or a type check.
    ''' </summary>
    Private CellGrid As Object(,)
    Private ColumnCount As Integer
    Private RowCount As Integer
    Private _factorList() As Factors.FactorType
    Private DoubleFlag As Integer
    Private _outputPath As String
    Private _dfBetaFormat As String
    ''' <summary>
    ''' XFormat, YFormat and the other format strings start as Nothing, not as an empty string,
    ''' until they are assigned.
    ''' </summary>
    Private XFormat As String
    Private _yLabel As String
    Private YFormat As String
    Private _formatCode As String
    Private _percentFormat As String
    Private _maxIterations As Integer
    Private _minIterations As Integer
    ''' <summary>
    ''' _degreesOfFreedom is a Double, while _dfNumerator and _dfDenominator below are Integers. A
    ''' fractional value can therefore only be kept in _degreesOfFreedom.
    ''' </summary>
    Private _degreesOfFreedom As Double
    Private _dfNumerator As Integer
    Private _dfDenominator As Integer
    Private _firstBlockGroup As Integer
    Private _thinInterval As Integer
    Private _exportFileName As String
    Private _panelForm As FENBEFEN.PanelFrm
    Private Factors() As Factors.FactorType
    Private _firstBlockX As Integer
    ''' <summary>
    ''' _rowIndex and RowIndex, like _columnIndex and ColumnIndex, are separate fields that differ
    ''' only by the underscore.
    ''' </summary>
    Private _rowIndex As Integer
    Private _dataSourceName As String
    Private _indexMap() As Integer
    Private _columnNames() As String
    Private _sortOrder As Integer
    Private Scale As Double
    Private _categoryType As CategoryModels.MLCatType
    Private _report As ReportTypes.HeType
    Private _precisionDigits As Integer
    Private _activeXIndex As Integer
    Private _lineWidth As Integer
    Private _printsRow As Integer
    Private _parseStatus As Integer
    Private _isMisclassified As Integer
    Private _runPosition As Integer
    Private _groupBlockSize As Integer
    Private _xBlockSize As Integer
    Private _primaryPlotStyle As ReportTypes.ScatPlotInType
    Private _secondaryPlotStyle As ReportTypes.ScatPlotInType
    Private _axisTickCount As Integer
    Private _gridLines As Integer
    Private _candidateTerm As Integer
    Private _detailTermCount As Integer
    Private _plotHeight As Integer
    Private _xBlockStart As Integer
    Private _chartRows As Integer
    Private _pageWidth As Integer
    Private _responseIsX As Integer
    Private _startRow As Integer
    Private _endRow As Integer
    Private _obsIndex As Integer
    Private _endColumn As Integer
    Private _runObs As Integer
    Private _visibleCount As Integer
    Private _rowHeight As Integer
    Private _columnWidth As Integer
    Private _runIndex As Integer
    Private _runEnd As Integer
    Private _scaleFactor As Double
    Private _lastBlockGroup As Integer
    Private _linesOnPage As Integer
    Private _strokeWidth As Integer
    ''' <summary>
    ''' _minValue and _maxValue both start at 0.0. Any code that finds a range by comparing against
    ''' them only gets a correct result if it seeds them first.
    ''' </summary>
    Private _minValue As Double
    Private _maxValue As Double
    Private _lastBlockX As Integer
    Private _dataSet As Cox.InputData
    Private _upperRange As Cox.InputData
    Private _sampleStart As Integer
    Private _sampleEnd As Integer
    Private _categoryCount As Integer
    Private _observedValues() As Double
    Private _expectedValues() As Double
    Private _modelOrder As Integer
    Private _subModel As ModelTypes.MLSubModelType
    Private _secondarySubModel As ModelTypes.MLSubModelType
    Private _tertiarySubModel As ModelTypes.MLSubModelType
    Private MatrixPrinter As MatrixPrinter.MatPrintType
    Private _runLength As Integer
    Private Ratio As Double
    Private _repeatCount As Integer
    Private _classifiedCount As Double
    Private FactorMissingCount As Integer
    Private _bootstrapCount As Integer
    Private _tableRows As Integer
    Private _tableColumns As Integer
    Private _dimensionCount As Integer
    Private _bandItems() As ReportTypes.CellRecord
    Private _primaryObservations() As PoissonModels.MLObsType
    Private _observations() As PoissonModels.MLObsType
    Private _rawLabels() As Object
    Private _rawWeights() As Object
    Private _rawCodes() As Object
    Private _rawNotes() As Object
    Private _poissonCount As Integer
    Private _poissonRate As Double
    Private _detailTerms() As PoissonModels.PoisSSDetType
    Private _expectedCount As Double
    Private _residuals() As Double
    Private _poissonSummaries() As PoissonModels.PoisSSSumType
    Private _sourceLabel As String
    Private _resultRecord As SectionVariable.ResultSet
    Private _crossoverFraction As Double
    Private _previousValue As Double
    Private _confidenceBounds() As Double
    Private _columnIndex As Integer
    Private _pValue As Double
    Private RowIndex As Integer
    Private _labelList() As String
    Private RowMap() As Integer
    Private _commandText As String
    Private _noteLines() As String
    ''' <summary>
    ''' Declared with an upper bound of 17, so it holds 18 elements, _rulers(0) through _rulers(17),
    ''' and they exist from construction.
    ''' </summary>
    Private _rulers(17) As ReportTypes.RulerType
    Private _flagCount As Integer
    Private _clusterIds() As Integer
    Private _stepCount As Integer
    Private Quantile As Integer
    Private _ratioValue As Double
    Private _sectionCount As Integer
    ''' <summary>
    ''' An upper bound of 1 gives two elements, indexes 0 and 1, so reaching index 2 needs ReDim
    ''' Preserve.
    ''' </summary>
    Private _sectionList(1) As ReportTypes.SectionListType
    Private _sectionIndex As Integer
    Private _groupIndex As Integer
    Private _tableEntries() As ChartTypes.LinePlotPart
    Private _currentY As Double
    Private _bitMask As Integer
    Private _resultCode As Integer
    Private _patternWeight As Double
    Private _classifiedTotal As Double
    Private _quantiles() As Double
    Private _rankOrder() As Integer
    Private _lagCount As Integer
    Private _seedOffset As Integer
    ''' <summary>
    ''' A Short holds 16 bits, with values from -32768 to 32767. Setting bit 15 makes the value
    ''' negative.
    ''' </summary>
    Private _flagBits As Short
    Private _classifiedFraction As Double
    Private _fitted() As Double
    Private _lineNumber As Integer
    Private _rawCells() As Object
    Private _isRendered As Integer
    ''' <summary>
    ''' A three-dimensional array indexed as (i, j, k). It stays Nothing until a ReDim gives all
    ''' three bounds.
    ''' </summary>
    Private _cubeValues(,,) As Double
    Private _stepSizes() As Double
    Private _timeRecord As ReportTypes.AxisSettingsType
    Private _columnTotal As Integer
    Private FactorLabel As String
    Private _remarks As String
    Private _accuracyText As String
    Private _stdError As Double
    Private _trialIndex As Integer
    Private HeaderLevels As Integer
    Private _pivotColumn As Integer
    Private _resultCount As Integer
    Private _valueItems() As DataTypes.ValueType
    Private _tertiaryFactors() As Factors.FactorType
    ''' <summary>
    ''' Fixed at two strings, _plotLabels(0) and _plotLabels(1), and both start as Nothing.
    ''' </summary>
    Private _plotLabels(1) As String
    Private _meanDifference As Double
    Private _currentRate As Double
    Private _rawRows() As Object
    Private _formulaText As String
    Private _rawColumns() As Object
    Private _chiValue As Double
    Private _modelCount As Integer
    Private _logLikelihood As Double
    Private _interactionFactors() As Factors.FactorType
    Private _aic As Double
    Private _bic As Double
    Private _deviance As Double
    Private _rawPredictors() As Object
    Private _modelName As String
    Private _termCount As Integer
    Private _blockFactors() As Factors.FactorType
    ''' <summary>
    ''' _tStatistic, like the other Double results, has no marker for "not yet computed". A value of
    ''' 0.0 looks the same as an unset field.
    ''' </summary>
    Private _tStatistic As Double
#End Region

End Class
End Namespace
