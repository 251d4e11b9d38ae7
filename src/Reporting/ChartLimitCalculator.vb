' Holds the private state of ChartLimitCalculator, a sealed class visible only inside its
' assembly, as instance fields with no initializers. Because the class is Partial, every part
' declared under this name compiles into one type, so each field here is shared by all of its
' members and keeps its value between calls on one instance. Scalars start at zero, False or
' Nothing. Fixed-bound arrays are allocated with the object. Arrays declared with empty
' parentheses stay Nothing until they are assigned or sized with ReDim, so that must happen before
' any element is read.
Namespace Reporting
	Partial Friend NotInheritable Class ChartLimitCalculator

#Region " Private members "

		''' <summary>
		''' With no initializer, _minValue and _maxValue both start at 0.0, so a comparison against
		''' them before assignment sees a range from 0 to 0 rather than raising an error.
		''' </summary>
		Private _minValue As Double
		Private _maxValue As Double
		Private _breakParms As ReportTypes.BreakParmType
		Private _pointCount As Integer
		Private _sigmaLow As Double
		Private PreviousCenter As Double
		Private LastCenter As Double
		Private AdjustedFactor As Double
		Private AdjustedMeanRatio As Double
		Private _sampleSize As Integer
		Private CenterLine As Double
		Private _pastFirstValue As Integer
		Private _targetValue As Double
		Private _stepSize As Double
		Private _offsetX As Double
		Private _offsetY As Double
		Private _scaleFactor As Double
		''' <summary>
		''' Declared without a bound, so the field is Nothing until assigned; calling UBound on it
		''' or reading an element first throws rather than returning an empty result.
		''' </summary>
		Private _labelNames() As String
		Private _listEveryVariableName As Integer
		Private _subgroupValueCount As Integer
		Private _thresholdLow As Double
		Private _thresholdHigh As Double
		Private _baseline As Double
		Private _tolerance As Double
		''' <summary>
		''' String fields such as this start as Nothing; VB's Len returns 0 for Nothing, but calling
		''' an instance member like Length on it throws NullReferenceException.
		''' </summary>
		Private _title As String
		Private _marginLeft As Double
		Private _marginRight As Double
		Private _marginTop As Double
		Private _marginBottom As Double
		Private _axisMin As Double
		Private _axisMax As Double
		''' <summary>
		''' A bound of 25 in VB gives 26 elements, indexes 0 through 25, allocated when the instance
		''' is created; index 26 throws IndexOutOfRangeException. MinCountScale below has the same
		''' bound, so one loop index can address both.
		''' </summary>
		Private MinCountWeights(25) As Double
		Private PrevSigma As Double
		Private PrevRangeValue As Double
		Private PrevRangeSigma As Double
		Private RangeSigmaEstimate As Double
		Private MinCountScale(25) As Double
		Private ChartSigma As Double
		Private MinCountMean As Double
		Private DistributionMean As Double
		Private _slope As Double
		Private _intercept As Double
		Private _decimals As Integer
		Private _minorTicks As Integer
		Private _tickIndices() As Integer
		Private _padding As Double
		Private _highlightIndices() As Integer
		Private _hiddenIndices() As Integer
		Private _lineWidth As Double
		Private F1Mean As Double
		Private F1Center As Double
		Private F1Scale As Double
		Private SigmaLine As Double
		Private SigmaSpan As Double
		Private SigmaSpanSecond As Double
		Private _sortOrder As Integer
		Private _errorMessage As String
		Private _panel As FENBEFEN.PanelFrm
		Private _heType As ReportTypes.HeType
		Private _seriesCount As Integer
		Private _dataOffset As Integer
		Private _startRow As Integer
		Private _endRow As Integer

		''' <summary>
		''' These three arrays are sized independently, and nothing in the declarations keeps their
		''' lengths equal, so pairing their elements by index holds only once they have been sized
		''' to the same length.
		''' </summary>
		Private _rawData() As Double
		Private _smoothedData() As Double
		Private _residuals() As Double
		Private _scatPlotInput As ReportTypes.ScatPlotInType
		Private _sequenceIndices() As Integer

		Private _legendPosition As Integer
		Private _iterationCount As Integer
		Private SubgroupIndex As Integer

		Private _subgroupNumber As Integer
		Private _exceptionCount As Integer
		Private _pixelWidth As Double
		Private _previousMean As Double

		''' <summary>
		''' Fourteen factor arrays, A through N, each unsized and Nothing until assigned; a
		''' fifteenth, _factorsO, is declared further down.
		''' </summary>
		Private _factorsA() As Factors.FactorType
		Private _factorsB() As Factors.FactorType
		Private _factorsC() As Factors.FactorType
		Private _factorsD() As Factors.FactorType
		Private _factorsE() As Factors.FactorType
		Private _factorsF() As Factors.FactorType
		Private _factorsG() As Factors.FactorType
		Private _factorsH() As Factors.FactorType
		Private _factorsI() As Factors.FactorType
		Private _factorsJ() As Factors.FactorType
		Private _factorsK() As Factors.FactorType
		Private _factorsL() As Factors.FactorType
		Private _factorsM() As Factors.FactorType
		Private _factorsN() As Factors.FactorType

		Private _inputScale As Double
		Private _outputScale As Double
		Private _buildPass As Integer

		Private _sampleValues() As Double
		Private _weightValues() As Double

		Private _startIndex As Integer
		Private _endIndex As Integer
		Private _stepCount As Integer
		Private _totalCount As Integer

		Private _baseTitle As String
		Private _groupSizes() As Integer
		Private _groupOffsets() As Integer
		Private _largestVariableNumber As Integer
		Private _columnsPerPage As Integer
		Private _firstRow As Integer

		Private _lastRow As Integer

		Private _meanMovingRange As Double
		Private _observationCount As Integer
		Private _matPrintType As MatrixPrinter.MatPrintType
		Private _maxObservationCount As Integer
		Private _responseObservationCount As Integer
		Private _chartType As Integer
		Private _pointLabelObservationCount As Integer
		Private _stageObservationCount As Integer
		Private _fillStyle As Integer

		Private _columnHeaders() As String
		Private _groupCount As Integer
		Private _selectedName As String
		Private _lowerLimit As Double
		Private _maxScale As Double
		Private _keepRowsCalcOneCount As Integer
		Private _removeRowsCalcOneCount As Integer
		Private _levelCount As Integer
		Private _cellCount As Integer
		Private _keepRowsCalcMultCount As Integer
		Private _removeRowsCalcMultCount As Integer

		Private _slotCount As Integer
		Private _phaseCount As Integer
		Private _stageCount As Integer
		Private _segmentCount As Integer
		Private _segmentValues() As Double
		Private _currentPass As Integer
		Private SubgroupCount As Integer

		Private _pivotIndex As Integer
		Private _pivotRow As Integer
		Private _pivotColumn As Integer
		Private _tableRows As Integer
		Private _tableColumns As Integer
		Private _tableOffset As Integer

		Private _tableSpan As Integer
		Private _tableCount As Integer
		Private _tableIndex As Integer
		Private _dimensionCount As Integer
		Private _dimensionSize As Integer
		Private _dimensionIndex As Integer
		Private _dimensionOffset As Integer
		Private _dimensionStep As Integer
		Private _dimensionLimit As Integer
		Private _dimensionWidth As Integer
		Private _dimensionHeight As Integer
		Private _dimensionDepth As Integer
		Private _dimensionRank As Integer
		Private _dimensionTotal As Integer

		Private _isEnabled As Boolean

		''' <summary>
		''' A bound of 2 gives three elements, indexes 0 to 2, already allocated, so they can be
		''' read (as 0) without a ReDim.
		''' </summary>
		Private _enabledIndices(2) As Integer
		Private _optionCount As Integer
		Private _optionIndex As Integer

		Private _optionValues() As Integer
		Private _optionOffsets() As Integer
		Private _optionLimits() As Integer
		Private _optionTotal As Integer

		Private _labelIndex As Integer

		Private _cellTypes() As ReportTypes.CellRecord
		Private Subgroups() As ChartTypes.Xbartype

		Private _headerNames() As String
		Private _footerNames() As String
		Private _cellValues() As Object
		Private _rankOrder() As Integer
		Private _meanLow As Double
		Private _meanHigh As Double
		Private LowerBand As Double
		Private _countArray() As Integer
		Private _sumX As Double
		Private _sumY As Double
		Private _sumXY As Double
		Private UpperBand As Double
		Private Parameters As ChartTypes.QCXbarParmsType
		Private _qcLevel As Integer
		''' <summary>
		''' Starts False for a new instance, and because it is a field it keeps whatever value it
		''' was last given across calls until it is reset.
		''' </summary>
		Private _awaitingFirstValue As Boolean
		''' <summary>
		''' A two-dimensional Object array; ReDim Preserve can change only its last dimension, so
		''' growing the first dimension while keeping contents needs a new array and a copy.
		''' </summary>
		Private _gridValues(,) As Object

		Private _flagArray() As Boolean
		Private _movingRangeCount As Integer

		Private _upperBound As Double
		Private MaxUpperRange As Double
		Private MinLowerRange As Double
		Private _cycleCount As Integer

		Private _coefficients() As Double
		''' <summary>
		''' Unsized two-dimensional array, Nothing until ReDim gives both bounds; for example ReDim
		''' CenterMatrix(2, 3) makes 3 by 4 = 12 elements, each 0.0.
		''' </summary>
		Private CenterMatrix(,) As Double
		Private _matrixB(,) As Double

		Private _epsilon As Double
		Private _matrixC(,) As Double
		Private PrimaryLimitBound As Double
		Private SecondaryLimitBound As Double
		Private _knotCount As Integer
		Private _learningRate As Double
		Private _epochCount As Integer
		Private _momentum As Double
		Private _batchSize As Integer

		Private _rowLabel As String
		Private _chartTitle As String

		Private _movingRangeSum As Double
		Private _labels() As String
		''' <summary>
		''' A bound of 15 gives sixteen preallocated entries, indexes 0 to 15; _rulerCount is a
		''' separate Integer that nothing here ties to the array, so any count used as an index must
		''' stay at or below 15.
		''' </summary>
		Private _rulers(15) As ReportTypes.RulerType
		Private _rulerCount As Integer
		Private _tickCount As Integer
		Private _deviation As Double

		Private _tickValues() As Double
		Private MeanMatrix(,) As Double
		Private MaxUpperRangeAlt As Double
		Private MinLowerRangeAlt As Double
		Private _offsetGrid(,) As Double
		Private _offsetValue As Double
		Private _rotationGrid(,) As Double
		Private _rotationAngle As Double
		Private _skewAngle As Double
		Private _secondaryLower As Double
		Private _centerOffset As Double
		Private _sectionCount As Integer
		''' <summary>
		''' A bound of 1 gives two preallocated elements, indexes 0 and 1.
		''' </summary>
		Private _sections(1) As ReportTypes.SectionListType
		''' <summary>
		''' Row and Column are fields rather than locals, so their values persist on the instance
		''' between calls and are seen by every member of the class.
		''' </summary>
		Private Row As Integer
		Private _firstPassMarker As Integer
		Private _secondPassMarker As Integer
		Private ScaleMatrix(,) As Double
		Private _sectionGridB(,) As Double
		Private _sectionGridC(,) As Double
		Private SigmaFactor As Double
		Private _scatterPlots() As ScatterPlots.ScatterPlotType
		Private _plotTitle As String
		Private _scatPlotMaker As ReportTypes.ScatPlotMakeType

		Private _plotScale As Double
		''' <summary>
		''' The pooled arrays and _largestSubgroupSize are unsized and sized independently, each
		''' Nothing until assigned.
		''' </summary>
		Private _pooledSquareSum() As Double
		Private _pooledDf() As Double
		Private _pooledSdSquareSum() As Double
		Private _pooledSdDf() As Double
		Private _largestSubgroupSize() As Integer
		Private _plotOffsetX As Double
		Private _plotOffsetY As Double
		Private Column As Integer
		Private _plotRadius As Double
		''' <summary>
		''' Unsized Integer grid, Nothing until ReDim; once it is allocated, unset cells read as 0.
		''' </summary>
		Private _plotCells(,) As Integer
		Private _plotRowCount As Integer
		Private _plotWidthRatio As Double
		Private _plotHeightRatio As Double
		Private _plotAspect As Double
		Private _plotInset As Double
		Private _pooledVariance() As Double
		Private _plotAngle As Double
		Private _plotShift As Double
		Private _plotSpread As Double
		Private LimitOffset As Double
		Private _plotCenterY As Double
		Private _plotSkew As Double
		Private _plotBins() As Integer
		Private _plotLimit As Double
		Private _chartMode As Integer
		Private _currentMean As Double
		Private _plotLevel As Integer
		''' <summary>
		''' Another unsized factor array alongside _factorsA through _factorsN, likewise Nothing
		''' until assigned.
		''' </summary>
		Private _factorsO() As Factors.FactorType
		Private _varInfo As ImportModels.VarInfoType
		Private _valueEntries() As DataTypes.ValueType
		Private _extraValueEntries() As DataTypes.ValueType
		Private _itemNames() As String
		Private _itemLabels() As String
		Private _currentValue As Double
		Private _weightB As Double
		Private _weightC As Double
		Private _subgroupMean As Double
		Private _plotMax As Double
		Private _plotMin As Double
		''' <summary>
		''' The transform grids and MeanStdMatrix are two-dimensional and unsized; after ReDim,
		''' GetUpperBound(0) and GetUpperBound(1) give their two bounds.
		''' </summary>
		Private _transformA(,) As Double
		Private MeanStdMatrix(,) As Double
		Private _transformC(,) As Double
		Private _transformSize As Integer
		Private _transformVector() As Double
		Private _limitDelta As Double
		Private _transformOptions() As Object
		Private _transformMode As Integer
		Private PrimaryLimitLow As Double
		Private ScratchValue As Double
		Private _transformStep As Double
		Private _transformLimit As Double
		Private _transformExtras() As Object
		Private _extraValuesA() As Double
		Private _extraValuesB() As Double
		Private _extraLabelsA() As String
		Private _extraLabelsB() As String
		Private _extraTitle As String
		Private _extraScale As Double
		''' <summary>
		''' Object arrays box value types, so a Double stored in an element must be converted back,
		''' for example with CDbl, when it is read under Option Strict On.
		''' </summary>
		Private _extraObjects() As Object
		Private SecondaryRangeAlt As Double
		Private SecondaryCenterAlt As Double
		Private _extraCoefficients() As Double
		Private _extraWeights() As Double
		Private _extraBias As Double
		''' <summary>
		''' A bound of 9 gives ten preallocated elements, indexes 0 to 9, each starting at 0.0.
		''' </summary>
		Private _extraTerms(9) As Double
		Private _extraRate As Double
		Private _extraLimit As Double
		Private _extraSpan As Double
		Private _extraCount As Integer
		Private _extraNote As String
		Private _extraIndex As Integer
		Private _extraSlot As Integer

#End Region

	End Class
End Namespace
