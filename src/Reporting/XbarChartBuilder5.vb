' Holds the per-instance state of a sealed, assembly-internal partial class: integer and double
' scalars, strings, flags, and arrays of report, chart, factor and plain values. This part only
' declares fields and an empty constructor, so it adds no behaviour of its own. A class-level Dim
' makes a field Private, but other parts of the same partial class can still read and write it.
' Because no field is Shared, separate instances never share these values.
Namespace Reporting
Friend NotInheritable Partial Class XbarChartBuilder5
	
	''' <summary>
	''' Integer and Double fields start at zero when an instance is created, so any calculation that
	''' reads one before it is assigned sees 0.
	''' </summary>
	Dim _firstIndex As Integer
	
	Dim _secondIndex As Integer
	
	Dim _thirdIndex As Integer
	
	Dim _fourthIndex As Integer
	
	Dim _valueOne As Double
	
	Dim _valueTwo As Double
	
	Dim _valueThree As Double
	
	Dim _valueFour As Double
	
	Dim _valueFive As Double
	
	Dim _valueSix As Double
	
	Dim _valueSeven As Double
	
	Dim _countOne As Integer
	
	Dim _countTwo As Integer
	
	''' <summary>
	''' String fields start as Nothing, not as an empty string, so code that reads them should allow
	''' for Nothing.
	''' </summary>
	Dim _titleText As String
	
	Dim _subtitleText As String
	
	Dim _storedPoint As Integer
	
	Dim _labelText2 As String
	
	Dim _sampleCount As Integer
	
	Dim _minimumValue As Double
	
	Dim _maximumValue As Double
	
	Dim _stepValue As Double
	
	Dim _offsetValue As Double
	
	Dim _modeCode As Integer
	
	Dim _scaleFactor As Double
	
	Dim _lowerLimit As Double
	
	Dim _upperLimit As Double
	
	Dim _groupIndex As Integer
	
	Dim _pointSigma As Double
	
	Dim _segmentCenter As Double
	
	Dim _xbarIndex As Integer
	
	Dim _highestLimit As Double
	
	Dim _lowestLimit As Double
	
	Dim _unitSigma As Double
	
	Dim _columnIndex As Integer
	
	Dim _baselineValue As Double
	
	Dim _recordLabel As String
	
	Dim _rowIndex As Integer
	
	Dim _sampleSize As Double
	
	Dim _defectCount As Double
	
	Dim _missingCount As Integer
	
	Dim _dataRow As Integer
	
	Dim _maxDefectCount As Double
	
	Dim _minDefectCount As Double
	
	Dim _maxXbar As Double
	
	Dim _minXbar As Double
	
	Dim _maxSampleSize As Double
	
	Dim _minSampleSize As Double
	
	Dim _flagOne As Integer
	
	Dim _flagTwo As Integer
	
	Dim _flagThree As Integer
	
	Dim _flagFour As Integer
	
	Dim _flagFive As Integer
	
	Dim _flagSix As Integer
	
	Dim _flagSeven As Integer
	
	Dim _flagEight As Integer
	
	Dim _chartRowLimit As Integer
	
	Dim _flagTen As Integer
	
	Dim _dimensionOne As Integer
	
	Dim _dimensionTwo As Integer
	
	Dim _dimensionThree As Integer
	
	Dim _dimensionFour As Integer
	
	Dim _dimensionFive As Integer
	
	Dim _dimensionSix As Integer
	
	Dim _errorMessage As String
	
	Dim _columnCount As Integer
	
	Dim _rowCount As Integer
	
	Dim _startIndex As Integer
	
	Dim _endIndex As Integer
	
	Dim _axisMinimum As Double
	
	Dim _axisMaximum As Double
	
	Dim _sectionIndex As Integer
	
	Dim _sectionCount As Integer
	
	Dim _bandIndex As Integer
	
	Dim _bandCount As Integer
	
	Dim _pointIndex As Integer
	
	Dim _opacityValue As Double
	
	''' <summary>
	''' These structured fields are declared without initializers, so they begin with their type's
	''' default value.
	''' </summary>
	Dim _scatPlotInfo As ReportTypes.ScatPlotInType
	
	Dim _heInfo As ReportTypes.HeType
	
	Dim _varInfo As ImportModels.VarInfoType
	
	''' <summary>
	''' Declaring the upper bound allocates the array at construction with indices 0 and 1, so it
	''' has two elements.
	''' </summary>
	Dim _sectionLists(1) As ReportTypes.SectionListType
	
	''' <summary>
	''' Arrays declared without bounds stay Nothing until they are allocated, so reading their
	''' length or an element before that throws.
	''' </summary>
	Dim _valueItems() As DataTypes.ValueType
	
	Dim _valueItemsAlt() As DataTypes.ValueType
	
	Dim _scatPlotMaker As ReportTypes.ScatPlotMakeType
	
	Dim _scatterPlots() As ScatterPlots.ScatterPlotType
	
	''' <summary>
	''' Upper bound 8 gives nine elements, indexed 0 through 8.
	''' </summary>
	Dim _rulers(8) As ReportTypes.RulerType
	
	Dim _objectRowsA() As Object
	Dim _objectRowsB() As Object
	
	Dim _stringItems() As String
	
	''' <summary>
	''' Two-dimensional array with no bounds, so it is Nothing until it is allocated with two
	''' dimensions.
	''' </summary>
	Dim _objectGrid(,) As Object
	
	Dim _intItems() As Integer
	
	Dim _breakParameters As ReportTypes.BreakParmType
	
	Dim _objectItemsA() As Object
	Dim _objectItemsB() As Object
	
	Dim _xbarData() As ChartTypes.Xbartype
	
	Dim _labelsA() As String
	Dim _labelsB() As String
	
	Dim _indexArray() As Integer
	
	Dim _chartParams As ChartTypes.QCXbarParmsType
	
	Dim _valuesA() As Double
	Dim _valuesB() As Double
	Dim _valuesC() As Double
	Dim _valuesD() As Double
	Dim _indicesA() As Integer
	''' <summary>
	''' Upper bound 9 gives ten Double elements, indexed 0 through 9, each starting at 0.
	''' </summary>
	Dim _valuesE(9) As Double
	Dim _factorsA() As Factors.FactorType
	Dim _factorsB() As Factors.FactorType
	Dim _namesA() As String
	Dim _namesB() As String
	Dim _namesC() As String
	Dim _countsArray() As Integer
	Dim _entryArray() As ReportTypes.CellRecord
	''' <summary>
	''' Form reference with no New, so it stays Nothing until something assigns it.
	''' </summary>
	Dim _panelForm As FENBEFEN.PanelFrm
	
	Dim _orderArray() As Integer
	
	''' <summary>
	''' Rectangular integer and double matrices, both Nothing until allocated.
	''' </summary>
	Dim _matrixIndices(,) As Integer
	
	Dim _matrixValues(,) As Double
	
	Dim _vectorValues() As Double
	
	Dim _permutation() As Integer
	
	Dim _ranks() As Integer
	
	Dim _labelCount As Integer
	
	Dim _labelText As String
	
	Dim _sourceNames() As String
	
	Dim _offsetIndex As Integer
	Dim _extraIndex As Integer
	''' <summary>
	''' Boolean fields start as False.
	''' </summary>
	Dim _isEnabled As Boolean
	Dim _selectedIndex As Integer
	
	Dim _selectedName As String
	
	Dim _factorCollectionA() As Factors.FactorType
	Dim _factorCollectionB() As Factors.FactorType
	Dim _factorCollectionC() As Factors.FactorType
	Dim _factorCollectionD() As Factors.FactorType
	Dim _factorCollectionE() As Factors.FactorType
	Dim _factorCollectionF() As Factors.FactorType
	Dim _factorCollectionG() As Factors.FactorType
	Dim _factorCollectionH() As Factors.FactorType
	
	Dim _countA As Integer
	Dim _countB As Integer
	Dim _countC As Integer
	Dim _countD As Integer
	Dim _countE As Integer
	Dim _countF As Integer
	Dim _countG As Integer
	Dim _countH As Integer
	Dim _countI As Integer
	Dim _countJ As Integer
	Dim _countK As Integer
	Dim _countL As Integer
	Dim _countM As Integer
	Dim _countN As Integer
	Dim _countO As Integer
	Dim _countP As Integer
	
	Dim _factorCollectionI() As Factors.FactorType
	
	Dim _rowOffset As Integer
	Dim _valuesF() As Double
	Dim _sortKeyA As Integer
	Dim _sortKeyB As Integer
	
	Dim _factorCollectionJ() As Factors.FactorType
	Dim _sortKeyC As Integer
	Dim _sortKeyD As Integer
	
	Dim _keysA() As String
	Dim _keysB() As String
	
	Dim _keyIndex As Integer
	Dim _isReady As Boolean
	Dim _valuesG() As Double
	
	Dim _objectCache() As Object
	
	Dim _cycleIndex As Integer
	Dim _cycleCount As Integer
	Dim _firstRow As Integer
	Dim _lagCount As Integer
	
	''' <summary>
	''' Does nothing itself, so right after New every scalar is 0 or False, every string and unsized
	''' array is Nothing, and the three fixed-bound arrays exist with default elements.
	''' </summary>
	Public Sub New()
		
	End Sub
	
End Class
End Namespace
