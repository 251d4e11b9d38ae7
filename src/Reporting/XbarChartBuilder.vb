' Declares only the per-instance state of a Friend, NotInheritable partial class in the Reporting
' namespace. Each class-level Dim is a Private instance field, so every declaration of this
' partial class can read and write these fields, and nothing outside the class can. No field has
' an initializer. Numbers therefore start at zero, Booleans at False, and strings and object
' references at Nothing. Arrays declared without bounds stay Nothing until assigned or ReDim'd,
' while arrays given an upper bound are allocated when each instance is constructed.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder

    ''' <summary>
    ''' A class-level Dim with no access modifier is Private, so this field and the ones after it
    ''' exist once per instance and are not shared between builders.
    ''' </summary>
    Dim _minX As Double
    Dim _maxX As Double
    ''' <summary>
    ''' This holds a value of a type from ReportTypes; whether it starts empty or as Nothing depends
    ''' on whether that type is a Structure or a Class.
    ''' </summary>
    Dim _breakParm As ReportTypes.BreakParmType
    Dim _pointCount As Integer
    Dim _c4Value As Double
    Dim PreviousCenter As Double
    Dim BaseCenter As Double
    Dim AdjustedMinCount As Double
    Dim CenterUpperValue As Double
    Dim _sectionCount As Integer
    Dim CenterValue As Double
    Dim _loadCount As Integer
    Dim _spanWidth As Double
    Dim _spanHeight As Double
    Dim _baseLength As Double
    Dim _baseWidth As Double
    Dim _basePlateArea As Double
    ''' <summary>
    ''' Arrays declared with empty parentheses hold no storage until assigned or ReDim'd, so reading
    ''' Length or an element before then throws a NullReferenceException.
    ''' </summary>
    Dim _materialNames() As String
    Dim _memberCount As Integer
    Dim _nodeCount As Integer
    Dim _axialForce As Double
    Dim _shearForce As Double
    Dim _bendingMoment As Double
    Dim _torsionMoment As Double
    ''' <summary>
    ''' Strings start as Nothing rather than an empty string, so code that calls string methods on
    ''' this field before it is assigned will fail.
    ''' </summary>
    Dim _labelSuffix As String
    Dim _dampingRatio As Double
    Dim _naturalFrequency As Double
    Dim _elasticModulus As Double
    Dim _poissonRatio As Double
    Dim _yieldStrength As Double
    Dim _ultimateStrength As Double
    ''' <summary>
    ''' An upper bound of 25 gives 26 elements, indices 0 to 25, all 0.0 until written. Index 26
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Dim MinCountValues(25) As Double
    Dim CurrentCenterBase As Double
    Dim BaseSpread As Double
    Dim UpperLimit As Double
    Dim SigmaValue As Double
    ''' <summary>
    ''' This array has the same 0 to 25 bounds as MinCountValues, so any index valid in one is valid
    ''' in the other.
    ''' </summary>
    Dim LowerLimitValues(25) As Double
    Dim D3Factor As Double
    Dim LowerFactor As Double
    Dim _stressLimit As Double
    Dim _strainValue As Double
    Dim _curvatureValue As Double
    Dim _decimalPlaces As Integer
    Dim _maxIterations As Integer
    Dim _elementConnectivity() As Integer
    Dim _tolerance As Double
    Dim _supportNodes() As Integer
    Dim _restrainedDofs() As Integer
    Dim _xOffset As Double
    Dim UpperFactor As Double
    Dim F1MinCount As Double
    Dim AdjustedSigma As Double
    Dim CurrentSigma As Double
    Dim SigmaScaledLow As Double
    Dim SigmaScaledUp As Double
    Dim _firstRow As Integer
    Dim _columnCount As Integer
    Dim _errorMessage As String
    Dim _panelIndex As Integer
    Dim _sectionIndex As Integer
    Dim _elementIndex As Integer
    Dim _nodeIndex As Integer
    Dim _stressValues() As Double
    Dim _strainValues() As Double
    Dim _displacementValues() As Double
    Dim _scatPlotIn As ReportTypes.ScatPlotInType
    Dim _dofIndices() As Integer
    Dim _groupCount As Integer
    Dim _layerCount As Integer
    Dim _barCount As Integer
    Dim _jointCount As Integer
    Dim _factorCount As Integer
    Dim _combinationCount As Integer
    Dim _minFactor As Double
    Dim _previousXbar As Double
    Dim _factorsA() As Factors.FactorType
    Dim _factorsB() As Factors.FactorType
    Dim _factorsC() As Factors.FactorType
    Dim _factorsD() As Factors.FactorType
    Dim _factorsE() As Factors.FactorType
    Dim _factorsF() As Factors.FactorType
    Dim _factorsG() As Factors.FactorType
    Dim _factorsH() As Factors.FactorType
    Dim _factorsI() As Factors.FactorType
    Dim _factorsJ() As Factors.FactorType
    Dim _factorsK() As Factors.FactorType
    Dim _factorsL() As Factors.FactorType
    Dim _factorsM() As Factors.FactorType
    Dim _factorsN() As Factors.FactorType
    Dim _cornerX As Double
    Dim _cornerY As Double
    Dim _sectionDepths() As Double
    Dim _sectionWidths() As Double
    Dim _firstIndex As Integer
    Dim _secondIndex As Integer
    Dim _thirdIndex As Integer
    Dim _fourthIndex As Integer
    Dim _pointIds() As Integer
    Dim _lineIds() As Integer
    Dim _startNodeId As Integer
    Dim _endNodeId As Integer
    Dim _materialId As Integer
    Dim _sectionId As Integer
    Dim _scaleValue As Double
    Dim _printCount As Integer
    Dim _printType As MatrixPrinter.MatPrintType
    Dim _maxObsCount As Integer
    Dim _responseObsCount As Integer
    Dim _subgroupObsCount As Integer
    Dim _pointLabelObsCount As Integer
    Dim _stageObsCount As Integer
    Dim _marginRight As Integer
    Dim _columnHeaders() As String
    Dim ValueCount As Integer
    Dim _chartLabel As String
    Dim _headerHeight As Double
    Dim _footerHeight As Double
    Dim _firstRow2 As Integer
    Dim _lastRow As Integer
    Dim _firstColumn As Integer
    Dim _lastColumn As Integer
    Dim _keepRowsObsCount As Integer
    Dim _removeRowsObsCount As Integer
    Dim _copyCount As Integer
    Dim _copyIndex As Integer
    Dim _collateCount As Integer
    Dim _duplexMode As Integer
    Dim _scaleRatios() As Double
    Dim _resolutionDpi As Integer
    Dim _colorMode As Integer
    Dim _paperSizeCode As Integer
    Dim _trayCode As Integer
    Dim _sortMode As Integer
    Dim _spoolMode As Integer
    Dim _priorityLevel As Integer
    Dim _retryCount As Integer
    Dim _timeoutSeconds As Integer
    Dim _delayCount As Integer
    Dim _batchSize As Integer
    Dim _queueLength As Integer
    Dim _bufferSize As Integer
    Dim _cacheSize As Integer
    Dim _logLevel As Integer
    Dim _errorCount As Integer
    Dim _warningCount As Integer
    Dim _messageCount As Integer
    Dim _stepCount As Integer
    Dim _cycleCount As Integer
    ''' <summary>
    ''' This starts as False on each new instance; it holds the last value written and does not
    ''' reset by itself.
    ''' </summary>
    Dim RowIncluded As Boolean
    ''' <summary>
    ''' The bound 2 allocates three Integer slots, indices 0 to 2, each starting at 0.
    ''' </summary>
    Dim _plotFlags(2) As Integer
    Dim _selectionStart As Integer
    Dim _selectionEnd As Integer
    Dim _rowIndices() As Integer
    Dim _columnIndices() As Integer
    Dim _cellIndices() As Integer
    Dim _maxRows As Integer
    Dim _labelIndex As Integer
    ''' <summary>
    ''' This array stays Nothing until sized. ReDim without Preserve discards existing elements,
    ''' while ReDim Preserve keeps them.
    ''' </summary>
    Dim _annotationItems() As ReportTypes.CellRecord
    Dim ChartTypes() As Reporting.ChartTypes.Xbartype
    Dim _caseNames() As String
    Dim _caseLabels() As String
    ''' <summary>
    ''' Object elements hold boxed values, so numeric use needs a conversion, and an unassigned
    ''' element is Nothing.
    ''' </summary>
    Dim _rawValues() As Object
    Dim _rankIndices() As Integer
    Dim _meanValue As Double
    Dim _deviationValue As Double
    Dim UpperBarScratch As Double
    Dim _groupIndices() As Integer
    Dim _minBound As Double
    Dim _maxBound As Double
    Dim _stepValue As Double
    Dim UpperBarTemp As Double
    Dim ObservationCount As Integer
    ''' <summary>
    ''' Boolean fields start at False, so a check on this flag sees False until something sets it.
    ''' </summary>
    Dim FirstValueFlag As Boolean
    ''' <summary>
    ''' A two-dimensional array starts as Nothing. ReDim Preserve can only resize its last
    ''' dimension, so changing the row count of an existing array needs a new allocation.
    ''' </summary>
    Dim CellValues(,) As Object
    Dim _flagValues() As Boolean
    Dim _flagCount As Integer
    Dim _sigmaValue As Double
    Dim MaxBarUpper As Double
    Dim MinBarLower As Double
    Dim _seedValue As Integer
    Dim _weights() As Double
    ''' <summary>
    ''' This is a rectangular Double table with no bounds yet; its dimensions come entirely from the
    ''' first ReDim or assignment.
    ''' </summary>
    Dim CenterTable(,) As Double
    Dim _massMatrix(,) As Double
    Dim _dampingValue As Double
    Dim _transformMatrix(,) As Double
    Dim _gravityValue As Double
    Dim _thresholdValue As Double
    Dim _sampleCount As Integer
    Dim _sampleRate As Double
    Dim _sampleIndex As Integer
    Dim _sampleMean As Double
    Dim RowIndex As Integer
    Dim _scaleLimit As Double
    ''' <summary>
    ''' The bound 15 gives 16 slots, indices 0 to 15; their initial contents follow from whether
    ''' RulerType is a value or reference type.
    ''' </summary>
    Dim _rulers(15) As ReportTypes.RulerType
    Dim _rulerCount As Integer
    Dim _rulerIndex As Integer
    Dim _rulerSpacing As Double
    Dim _rulerPositions() As Double
    ''' <summary>
    ''' This is another unbounded two-dimensional Double array, Nothing until allocated, with the
    ''' same ReDim Preserve restriction as CellValues.
    ''' </summary>
    Dim F1CenterTable(,) As Double
    Dim RangeUpperBar As Double
    Dim RangeLowerBar As Double
    Dim _sectionGrid(,) As Double
    Dim _sectionArea As Double
    Dim _sectionInertia(,) As Double
    Dim _sectionModulus As Double
    Dim _sectionRadius As Double
    Dim _secondaryLower As Double
    Dim _secondaryUpper As Double
    ''' <summary>
    ''' The bound 1 allocates exactly two entries, indices 0 and 1.
    ''' </summary>
    Dim _sectionList(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' This is a two-dimensional Double array that is unallocated until ReDim'd; GetUpperBound(0)
    ''' and GetUpperBound(1) report its row and column limits once it exists.
    ''' </summary>
    Dim SigmaMultiplierTable(,) As Double
    Dim _plotGridY(,) As Double
    Dim _plotGridZ(,) As Double
    Dim _limitSigma As Double
    Dim _scatterPlots() As ScatterPlots.ScatterPlotType
    Dim _plotTitle As String
    Dim _scatPlotMake As ReportTypes.ScatPlotMakeType
    Dim _plotLimit As Double
    Dim _xValues() As Double
    Dim _yValues() As Double
    Dim _zValues() As Double
    Dim _wValues() As Double
    Dim _indexValues() As Integer
    Dim _lowerLimit As Double
    Dim _upperLimit As Double
    Dim SubIndex As Integer
    Dim _labelSpacing As Double
    Dim _labelGrid(,) As Integer
    Dim _tickSpacing As Double
    Dim _tickOffset As Double
    Dim _tickLength As Double
    Dim _tickScale As Double
    Dim _tickValues() As Double
    Dim _axisMin As Double
    Dim _axisMax As Double
    Dim _axisStep As Double
    Dim _limitWidth As Double
    Dim _axisScale As Double
    Dim _axisOffset As Double
    Dim _axisIndices() As Integer
    Dim _axisLength As Double
    Dim _axisCount As Integer
    Dim _currentXbar As Double
    Dim _axisIndex As Integer
    Dim _factorsO() As Factors.FactorType
    Dim _varInfo As ImportModels.VarInfoType
    Dim _valueTypesA() As DataTypes.ValueType
    Dim _valueTypesB() As DataTypes.ValueType
    Dim _yieldValue As Double
    Dim _ultimateValue As Double
    Dim _creepValue As Double
    Dim _shrinkageValue As Double
    Dim _fatigueValue As Double
    Dim _minLimit As Double
    Dim _influenceMatrix(,) As Double
    Dim _meanTable(,) As Double
    Dim _compliance(,) As Double
    Dim _dofCount As Integer
    Dim _dofValues() As Double
    Dim _dofTotal As Double
    Dim _dofLabels() As Object
    Dim _dofOffset As Integer
    Dim _dofScale As Double
    Dim _dofWeight As Double
    Dim _dofTolerance As Double
    Dim _dofLimit As Double
    Dim _extraValues() As Object
    Dim _extraA() As Double
    Dim _extraB() As Double
    Dim _extraNamesA() As String
    Dim _extraNamesB() As String
    Dim _extraText As String
    Dim _extraScale As Double
    Dim _extraObjects() As Object
    Dim UpperBarValue As Double
    Dim LowerBarValue As Double
    Dim _extraValuesA() As Double
    Dim _extraValuesB() As Double
    Dim _extraLimit As Double
    ''' <summary>
    ''' The bound 9 gives ten coefficients, indices 0 to 9, each starting at 0.0.
    ''' </summary>
    Dim _extraCoefficients(9) As Double
    Dim _extraFactor As Double
    Dim _extraOffset As Double
    Dim _extraRatio As Double
    Dim _annotationCount As Integer
    Dim _annotationText As String
    Dim _extraCount As Integer
    ''' <summary>
    ''' Integer counters such as this one start at 0 and, with integer overflow checks on by
    ''' default, throw OverflowException if incremented past Integer.MaxValue.
    ''' </summary>
    Dim _extraTotal As Integer

End Class
End Namespace
