Namespace Reporting
Friend NotInheritable Partial Class ControlChartBuilder


    ''' <summary>
    ''' Dim at class level makes these fields Private to ControlChartBuilder. Because the class is
    ''' Partial, every file of the class reads and writes the same copy for each instance. A field
    ''' with no initializer starts at 0, False or Nothing.
    ''' </summary>
    Dim _beamWidth As Double
    ''' <summary>
    ''' Each name in this list is taken across every file of the partial class, so a second field
    ''' with the same name in another file will not compile, while a local Dim of the same name
    ''' inside a method hides the field there and sends that method's reads and writes to the local
    ''' instead.
    ''' </summary>
    Dim _beamHeight As Double
    ''' <summary>
    ''' Whether this field starts as Nothing or as a value with every member zeroed depends on
    ''' whether ReportTypes.BreakParmType is a class or a structure; if it is a structure, assigning
    ''' it to another variable copies it, so changes to the copy do not reach this field.
    ''' </summary>
    Dim _breakParameters As ReportTypes.BreakParmType
    ''' <summary>
    ''' Integer holds values up to 2,147,483,647; with VB's default integer overflow checking, a
    ''' count or sum past that throws OverflowException instead of wrapping to a negative number.
    ''' </summary>
    Dim _pointCount As Integer
    ''' <summary>
    ''' Double arithmetic does not throw on division by zero: 1.0 / 0 gives positive infinity and
    ''' 0.0 / 0 gives NaN, and any &lt;, &gt; or = comparison with NaN is False.
    ''' </summary>
    Dim _c4Factor As Double
    Dim PreviousMean As Double
    Dim CurrentMean As Double
    Dim AdjustedMean As Double
    Dim MeanError As Double
    Dim _sectionCount As Integer
    Dim CenterLine As Double
    Dim _nodeCount As Integer
    Dim _dampingRatio As Double
    Dim _spanLength As Double
    Dim _slabThickness As Double
    Dim _columnSpacing As Double
    Dim _deadLoad As Double
    ''' <summary>
    ''' Arrays declared without a size, like this one, stay Nothing until they are assigned or
    ''' ReDim'd. Reading Length or an element before that throws NullReferenceException.
    ''' </summary>
    Dim _inputLines() As String
    Dim _listColumnsByName As Integer
    Dim _loadCaseIndex As Integer
    Dim _minStress As Double
    Dim _maxStress As Double
    Dim _stiffnessRatio As Double
    Dim _liveLoad As Double
    ''' <summary>
    ''' Marker, like the other String fields, is Nothing until assigned; VB's = and &lt;&gt;
    ''' operators accept Nothing without error, but calling a member such as Length or Trim on it
    ''' throws NullReferenceException.
    ''' </summary>
    Dim Marker As String
    Dim _windPressure As Double
    Dim _seismicCoefficient As Double
    Dim _bendingMoment As Double
    Dim _torsionMoment As Double
    Dim _deflectionLimit As Double
    Dim _weldSize As Double
    ''' <summary>
    ''' VB gives the upper index, not the length, so this buffer has 26 slots (indices 0 to 25). An
    ''' index above 25 throws IndexOutOfRangeException, and the array only grows through ReDim
    ''' Preserve.
    ''' </summary>
    Dim LowerLimitBuffer() As Double = New Double(25) {}
    Dim LowerBase As Double
    Dim BaseValue As Double
    Dim UpperBase As Double
    Dim SpreadError As Double
    ''' <summary>
    ''' This buffer also has 26 slots (indices 0 to 25) and is a separate array from
    ''' LowerLimitBuffer, so resizing one leaves the other unchanged.
    ''' </summary>
    Dim LowerBoundBuffer() As Double = New Double(25) {}
    Dim D3Factor As Double
    Dim UpperScale As Double
    Dim _d3Value As Double
    ''' <summary>
    ''' _dataMax and _dataMin both start at 0, so a division by their difference before either is
    ''' set gives infinity or NaN rather than an exception.
    ''' </summary>
    Dim _dataMax As Double
    Dim _dataMin As Double
    Dim Alignment As Integer
    Dim _elementCount As Integer
    Dim _memberIndices() As Integer
    Dim _rotationAngle As Double
    Dim _supportIndices() As Integer
    Dim _releaseIndices() As Integer
    Dim _bucklingLength As Double
    Dim UpperMeanError As Double
    Dim F1Factor As Double
    Dim AdjustedUpperError As Double
    Dim SigmaUpper As Double
    Dim DeltaLower As Double
    Dim DeltaUpper As Double
    Dim _firstRow As Integer
    Dim _passCount As Integer
    Dim _errorMessage As String
    ''' <summary>
    ''' This reference is Nothing until something assigns it, so callers must not use it before
    ''' that.
    ''' </summary>
    Dim _panel As FENBEFEN.PanelFrm

    Dim Document As ReportTypes.HeType
    Dim _rowCount As Integer
    Dim _columnCount As Integer
    Dim _levelCount As Integer
    Dim _stepCount As Integer
    ''' <summary>
    ''' _subgroupCounts, _subgroupSumSquares and _subgroupSums are three independent arrays, and
    ''' nothing in their declarations ties their lengths together, so each must be ReDim'd on its
    ''' own for one index to be valid in all three.
    ''' </summary>
    Dim _subgroupCounts() As Double
    Dim _subgroupSumSquares() As Double
    Dim _subgroupSums() As Double
    Dim _plotInput As ReportTypes.ScatPlotInType
    Dim _sectionIndices() As Integer
    Dim _cycleCount As Integer
    Dim _startIndex As Integer
    Dim _chartIndex As Integer
    Dim _tableRow As Integer
    Dim _lastRow As Integer
    Dim _selectedIndex As Integer
    Dim _dynamicFactor As Double
    Dim _staticFactor As Double
    ''' <summary>
    ''' Arrays are reference types, so assigning one of these FactorType arrays to another field
    ''' shares the same elements instead of copying them; a later ReDim without Preserve on either
    ''' name gives that name a new array and leaves the other pointing at the old one.
    ''' </summary>
    Dim _labelFactors() As Factors.FactorType
    Dim _responseFactors() As Factors.FactorType
    Dim _subgroupFactors() As Factors.FactorType
    Dim _pointLabelFactors() As Factors.FactorType
    Dim _stageFactors() As Factors.FactorType
    Dim _ultimateFactors() As Factors.FactorType
    Dim _keepRowsOneFactors() As Factors.FactorType
    Dim _removeRowsOneFactors() As Factors.FactorType
    Dim _windFactors() As Factors.FactorType
    Dim _snowFactors() As Factors.FactorType
    Dim _keepRowsMultFactors() As Factors.FactorType
    Dim _removeRowsMultFactors() As Factors.FactorType
    Dim _impactFactors() As Factors.FactorType
    Dim _dynamicLoadFactors() As Factors.FactorType
    Dim _bendingStiffness As Double
    Dim _axialRatio As Double
    Dim _iterationCount As Integer
    Dim _upperBounds() As Double
    Dim _lowerBounds() As Double
    Dim _sampleCount As Integer
    Dim _outputIndex As Integer
    Dim _printIndex As Integer
    Dim _reportIndex As Integer
    Dim _unitSystem As String
    Dim _elementOrder() As Integer
    Dim _nodeOrder() As Integer
    Dim _columnIndex As Integer
    ''' <summary>
    ''' VB identifiers are not case-sensitive, so _rowIndex and RowIndex (declared below) are
    ''' distinct fields only because of the leading underscore; renaming either to match the other
    ''' would be a duplicate declaration, and the same holds for _columnIndex and ColumnIndex.
    ''' </summary>
    Dim _rowIndex As Integer
    Dim _pageNumber As Integer
    Dim _numRows As Integer
    Dim _scaleFactor As Double
    Dim _columnRowCount As Integer
    Dim _matrixPrintOptions As MatrixPrinter.MatPrintType
    Dim _maxRowCount As Integer
    Dim _responseRowCount As Integer
    ''' <summary>
    ''' _subgroupRowCount and SubgroupRowCount are two separate Integer fields that differ only by
    ''' the underscore, so a write to one does not change the other.
    ''' </summary>
    Dim _subgroupRowCount As Integer
    Dim _pointLabelRowCount As Integer
    Dim _stageRowCount As Integer
    Dim _lineStyle As Integer
    Dim _labelTexts2() As String
    Dim SubgroupIndex As Integer
    Dim Label As String
    Dim LowLimit As Double
    Dim UpLimit As Double
    Dim _keepRowsOneCount As Integer
    Dim _removeRowsOneCount As Integer
    Dim _seriesCount As Integer
    Dim _barCount As Integer
    Dim _keepRowsMultCount As Integer
    Dim _removeRowsMultCount As Integer
    Dim _dataStart As Integer
    Dim _dataEnd As Integer
    Dim _dataLength As Integer
    Dim _dataOffset As Integer
    Dim _hatchSpacings() As Double
    Dim _chartWidth As Integer
    Dim SubgroupCount As Integer
    Dim _labelVarCount As Integer
    Dim _plotLeft As Integer
    Dim _plotTop As Integer
    Dim _plotRight As Integer
    Dim _plotBottom As Integer
    Dim _tickLength As Integer
    Dim _labelOffset As Integer
    Dim _responseVarCount As Integer
    Dim _subgroupVarCount As Integer
    Dim _pointLabelVarCount As Integer
    Dim _stageVarCount As Integer
    Dim _symbolSize As Integer
    Dim _keepRowsOneVarCount As Integer
    Dim _removeRowsOneVarCount As Integer
    Dim _lineWidth As Integer
    Dim _gridStyle As Integer
    Dim _keepRowsMultVarCount As Integer
    Dim _removeRowsMultVarCount As Integer
    Dim _fillStyle As Integer
    Dim _borderStyle As Integer
    ''' <summary>
    ''' IsValidRow starts False, so a read before any assignment treats the row as not valid.
    ''' </summary>
    Dim IsValidRow As Boolean
    ''' <summary>
    ''' This array has three slots, indices 0 to 2.
    ''' </summary>
    Dim _labelPositions() As Integer = New Integer(2) {}
    Dim _maxRows As Integer
    Dim _maxColumns As Integer
    Dim _rowGroups() As Integer
    Dim Ids() As Integer
    Dim _cellIndices() As Integer
    Dim _wrapWidth As Integer
    Dim _labelVarIndex As Integer
    Dim _annotations() As ReportTypes.CellRecord
    ''' <summary>
    ''' After ReDim XbarTypes(n) the array holds n + 1 elements; if Xbartype is a class each element
    ''' starts as Nothing and needs New before its members are set, while structure elements are
    ''' usable at once with zeroed members.
    ''' </summary>
    Dim XbarTypes() As ChartTypes.Xbartype
    Dim _headerNames() As String
    Dim _footerNames() As String
    ''' <summary>
    ''' Elements of this Object array are Nothing after ReDim, and a Double or Integer stored in one
    ''' is boxed; reading it back with a conversion such as CDbl throws InvalidCastException when
    ''' the stored value cannot be converted.
    ''' </summary>
    Dim _rawValues() As Object
    Dim _rowOrder() As Integer
    Dim _meanValue As Double
    Dim _stdDeviation As Double
    Dim LowerLimit As Double
    Dim _groupIndices() As Integer
    Dim _minimumLoad As Double
    Dim _maximumLoad As Double
    Dim _averageLoad As Double
    Dim UpperLimit As Double
    Dim Parameters As ChartTypes.QCXbarParmsType
    Dim SubgroupRowCount As Integer
    Dim UseTextLabels As Boolean
    ''' <summary>
    ''' After ReDim every element of _isEnabledFlags is False; ReDim Preserve keeps existing flags
    ''' and sets only the added elements to False.
    ''' </summary>
    Dim _isEnabledFlags() As Boolean
    Dim _activeCount As Integer
    ''' <summary>
    ''' _upperLimit and _lowerLimit are separate from UpperLimit and LowerLimit declared above,
    ''' since only the underscore tells the names apart.
    ''' </summary>
    Dim _upperLimit As Double
    Dim _lowerLimit As Double
    Dim ChartMax As Double
    Dim ChartMin As Double
    Dim _solverIterations As Integer
    Dim _gridSpacing() As Double
    ''' <summary>
    ''' For a two-dimensional array such as CenterFactors, ReDim without Preserve can set both
    ''' bounds, but ReDim Preserve may change only the last dimension, and changing the first while
    ''' preserving throws at run time.
    ''' </summary>
    Dim CenterFactors(,) As Double
    Dim _massMatrix(,) As Double
    Dim _dampingCoefficient As Double
    Dim _flexibilityMatrix(,) As Double
    Dim _bearingCapacity As Double
    Dim _rLowerExtreme As Double
    Dim _soilLayerCount As Integer
    Dim _groundwaterLevel As Double
    Dim _pileCount As Integer
    Dim _pileDiameter As Double
    Dim RowIndex As Integer
    Dim Unit As String
    Dim _outputFilePath As String
    Dim _cutoffLoad As Double
    ''' <summary>
    ''' After ReDim Captions(n) each of the n + 1 strings is Nothing until assigned.
    ''' </summary>
    Dim Captions() As String
    ''' <summary>
    ''' This array has 16 slots (indices 0 to 15). _rulerCount is a separate field, so the array
    ''' itself does not record how many entries are in use.
    ''' </summary>
    Dim Rulers() As ReportTypes.RulerType = New ReportTypes.RulerType(15) {}
    Dim _rulerCount As Integer
    Dim _sectionTypeCount As Integer
    Dim _sectionDepth As Double
    Dim _sectionAreas() As Double
    ''' <summary>
    ''' For a two-dimensional array like BottomValues, GetUpperBound(0) and GetUpperBound(1) give
    ''' the last row and column index, while Length gives rows times columns; bounds (2, 3) mean 3
    ''' rows, 4 columns and a Length of 12.
    ''' </summary>
    Dim BottomValues(,) As Double
    Dim RangeMax As Double
    Dim RangeMin As Double
    Dim _sectionStresses(,) As Double
    Dim _sectionStrain As Double
    Dim _sectionCurvatures(,) As Double
    Dim _sectionRadius As Double
    Dim _sectionWeight As Double
    Dim _secondaryLower As Double
    Dim _secondaryUpper As Double
    Dim SectionCount As Integer
    ''' <summary>
    ''' This array has two slots, indices 0 and 1, and is separate from SectionCount.
    ''' </summary>
    Dim Sections() As ReportTypes.SectionListType = New ReportTypes.SectionListType(1) {}
    Dim CurrentSubgroup As Integer
    Dim _bendingStepCount As Integer
    Dim _shearStepCount As Integer
    Dim Scales(,) As Double
    Dim _momentMatrix(,) As Double
    Dim _curvatureMatrix(,) As Double
    Dim _peakValue As Double
    Dim _scatterPlotSpecs() As ScatterPlots.ScatterPlotType
    Dim _scatterTitle As String
    Dim _scatterPlotBuilder As ReportTypes.ScatPlotMakeType
    Dim _intervalLength As Double
    Dim _lowerCurve() As Double
    Dim _upperCurve() As Double
    Dim _midCurve() As Double
    Dim _baselineCurve() As Double
    Dim Numbers() As Integer
    Dim _stressRatio As Double
    Dim _strainRatio As Double
    Dim ColumnIndex As Integer
    Dim _gridOffset As Double
    Dim _gridIndices(,) As Integer
    Dim _gridRowCount As Integer
    Dim _gridSpacingX As Double
    Dim _gridSpacingY As Double
    Dim _elevationLevel As Double
    Dim _cornerRadius As Double
    Dim _cornerPoints() As Double
    Dim _edgeLength As Double
    Dim _edgeWidth As Double
    Dim _edgeThickness As Double
    Dim _edgeCount As Integer
    Dim _edgeLoad As Double
    Dim _edgeStress As Double
    Dim _edgeStrain As Double
    Dim _edgeIndices() As Integer
    Dim _pressureValue As Double
    Dim Stage As Integer
    Dim _pressureLimit As Double
    Dim _nameOption As Integer
    Dim _responseColumnFactors() As Factors.FactorType
    Dim _variableInfo As ImportModels.VarInfoType
    Dim _valueEntries() As DataTypes.ValueType
    Dim _altValueEntries() As DataTypes.ValueType
    Dim _labelTexts() As String
    Dim _sectionNames() As String
    Dim _gammaFactor As Double
    Dim _phiFactor As Double
    Dim _betaFactor As Double
    Dim _alphaFactor As Double
    Dim _kappaFactor As Double
    Dim _etaFactor As Double
    Dim _interactionMatrix(,) As Double
    Dim _centerLineTable(,) As Double
    Dim _displacementMatrix(,) As Double
    Dim _loadStepCount As Integer
    ''' <summary>
    ''' ReDim with an upper bound of _loadStepCount - 1 gives exactly _loadStepCount elements, e.g.
    ''' 5 gives indices 0 to 4; a count of 0 gives bound -1, an empty array of Length 0, which
    ''' differs from the Nothing this field holds before any ReDim.
    ''' </summary>
    Dim _loadSteps() As Double
    Dim _residualNorm As Double
    Dim _stateValues() As Object
    Dim _convergenceCount As Integer
    Dim _relaxationFactor As Double
    Dim _stepSize As Double
    Dim _maxIterationTolerance As Double
    Dim _minStepSize As Double
    Dim _pendingValues() As Object
    Dim _cachedValues() As Object
    Dim _weightVector() As Double
    Dim _biasVector() As Double
    Dim _axisLabels() As String
    Dim _inputHeaders() As String
    Dim _statusMessage As String
    Dim _ultimateStrength As Double
    Dim _objectValues() As Object
    Dim MaxLimit As Double
    Dim MinLimit As Double
    Dim _columnLoads() As Double
    Dim _columnResults() As Double
    Dim _nodalMass As Double
    ''' <summary>
    ''' This array has ten slots, indices 0 to 9.
    ''' </summary>
    Dim _nodalDisplacements() As Double = New Double(9) {}
    Dim _nodalForce As Double
    Dim _modalDamping As Double
    Dim _stiffnessValue As Double
    Dim _outputCount As Integer
    Dim _description As String
    Dim _sequenceNumber As Integer
    ''' <summary>
    ''' _mode starts at 0, so code that branches on it before assignment takes the 0 case.
    ''' </summary>
    Dim _mode As Integer

End Class
End Namespace
