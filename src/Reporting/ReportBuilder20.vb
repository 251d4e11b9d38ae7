' Holds the working state of a report-building class as private fields and fills its table rulers.
' Each field is declared with Dim, so it is private to the class and shared by all its methods
' instead of being passed between them. Arrays declared without a size start as Nothing, while
' those with a bound are allocated when the object is created. LoadRulerDefaults hands the ruler
' array and its upper bound to ReportPrinter.SetStandardRulers.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20
    Dim _probThreshold As Double
    Dim _alphaText As String
    Dim _data As Factors.AnalysisModel
    Dim _tolerance As Double

    Dim _titleSuffix As String

    ''' <summary>
    ''' This array and every other array declared without a size stays Nothing until it is sized
    ''' with ReDim, so indexing it before then raises a NullReferenceException.
    ''' </summary>
    Dim _sampleValues() As Double
    Dim _currentRow As Integer
    Dim _columnCount As Integer
    Dim _rowLabels() As String
    Dim _groupSizes() As Integer
    Dim _defaultAlign As Integer
    Dim _frequencies() As Integer

    Dim _numberFormats As ReportTypes.DecimalFormatType

    Dim _headerText As String
    Dim _means() As Double
    ''' <summary>
    ''' With no As clause this field is typed Object and can hold any value. That only compiles with
    ''' Option Strict Off, so member access on it is late bound.
    ''' </summary>
    Dim _pendingValue
    Dim _categoryNames() As String
    Dim _tableCells(,) As String
    Dim _pooledSigma As Double
    Dim _currentLabel As String
    Dim _groupIndex As Integer
    Dim _repeatCount As Integer
    Dim _maxLevel As Integer
    ''' <summary>
    ''' An upper bound of 1 gives two elements, indexes 0 and 1. The other arrays declared with (1)
    ''' below have the same two slots.
    ''' </summary>
    Dim _factorLevels(1) As Factors.FactorType
    Dim _headingText As String
    Dim _footerText As String
    Dim _sectionFlags() As Integer

    Dim _captionText As String
    Dim _probabilityValue As Double
    Dim _notesPanel As FENBEFEN.PanelFrm
    Dim _ratioValue As Double
    Dim _sourceName As String
    Dim _columnTitles() As String
    Dim _totalWeight As Double
    Dim _rowHeaders() As String
    Dim _showFactorNames As Integer
    Dim _reportSection As ReportTypes.HeType
    Dim _boxPlotData As BoxPlotRendering.BoxPlotInStructure
    Dim _sectionStart As Integer
    Dim _sectionEnd As Integer
    Dim _statsResult As Regression.LinRegOptionSet
    Dim _rankedItems() As Regression.RegressionTerm
    Dim _distanceMatrix(,) As Double
    Dim _itemCount As Integer
    Dim _groupCount As Integer
    Dim _groupLengths(1) As Integer
    Dim _tieCounts() As Integer
    Dim _cellValues(,) As Object
    Dim _sectionIndex As Integer
    Dim _fTestOne As Boundaries.EqualVarianceType
    Dim _fTestTwo As Boundaries.EqualVarianceType
    Dim _fTestThree As Boundaries.EqualVarianceType
    Dim _fTestFour As Boundaries.EqualVarianceType
    Dim _sampleSums() As Double
    Dim _sampleSizes(1) As Integer
    Dim _sampleRanks() As Integer
    Dim _decimalPlaces As Integer
    Dim _pageNumber As Integer
    Dim _lineNumber As Integer
    Dim _columnNumber As Integer
    Dim _correlationMatrices As LayoutModel.LayoutCell
    Dim _pairCounts() As Integer
    Dim _pValue As Double
    Dim _varianceValues() As Double
    Dim _stdDevValues() As Double
    Dim _sortIndexes() As Integer
    Dim _observedRatio As Double
    Dim _previousValue As Double
    Dim _accumulator As Double
    Dim _matrixPrintMode As MatrixPrinter.MatPrintType
    Dim Estimates() As Double
    Dim _skewness As Double
    Dim _pairIndex As Integer
    Dim _normalStat As Double
    Dim _normalityTest As Grid.NormTestType
    Dim _groupNumber As Integer
    Dim _groupOrder(1) As Integer
    Dim _totalCount As Integer
    Dim _groupTotal As Integer
    Dim _tieTotal As Integer
    Dim _groupCounts(1) As Integer
    Dim _runCount As Integer
    Dim _lastIndex As Integer
    Dim _startRow As Integer
    Dim _endRow As Integer
    Dim _caseRowCount As Integer
    Dim _endColumn As Integer
    Dim _tableColumns As Integer
    Dim _chartStyles() As ReportTypes.CellRecord
    Dim _rowValues() As Object
    Dim _cellIndex As Integer
    Dim _meanValue As Double
    Dim _varianceTotal As Double
    Dim _lineMode As Integer
    Dim _weights() As Double
    Dim _formattedText As String
    Dim _precision As Integer
    Dim _textLines() As String
    Dim _firstRow As Integer
    Dim _lastRow As Integer
    Dim _columnHeaders() As String
    ''' <summary>
    ''' An upper bound of 18 gives 19 rulers, indexes 0 through 18. LoadRulerDefaults passes the
    ''' same 18 as a literal, so the declared size and that call have to be changed together.
    ''' </summary>
    Dim _rulers(18) As ReportTypes.RulerType
    Dim _lineBuffer As String
    Dim _rulerCount As Integer
    Dim _sectionList(1) As ReportTypes.SectionListType
    Dim _showSampleTable As Integer
    Dim _showNormalityTests As Integer
    Dim _showMeanPlot As Integer
    Dim _colorIndex As Integer
    Dim _showPageOne As Integer
    Dim _showGroupStats As Integer
    Dim _showKruskalWallis As Integer
    Dim _storeGroupData As Integer
    Dim _showHomogeneity As Integer
    Dim _chartTitle As String
    Dim _scatterPlotMode As ReportTypes.ScatPlotMakeType
    Dim _lowerBounds() As Double
    Dim _sumOfSquares() As Double
    Dim _totalsByGroup() As Double
    Dim _storageMode As SectionVariable.StorageType
    Dim _valueSum As Double
    Dim _sampleMax As Integer
    Dim _tableValues(,) As Object
    Dim _rowCount As Integer
    Dim _grandMean As Double
    Dim _groupSums() As Double
    Dim _outputFormat As ReportTypes.AxisSettingsType
    Dim _statusText As String
    Dim _chiSquare As Double
    Dim _degreesOfFreedom As Integer
    Dim _rankOffset As Integer
    Dim _factorIndex As Integer
    Dim _sectionHeading As String
    Dim _valueRecords() As DataTypes.ValueType
    Dim _standardDeviations() As Double
    Dim _comparisonCount As Integer
    ''' <summary>
    ''' Both summary arrays have an upper bound of 3, which gives four strings each at indexes 0 to
    ''' 3.
    ''' </summary>
    Dim _summaryLabels(3) As String
    Dim _summaryValues(3) As String
    Dim _sumOfRanks As Double
    Dim _sampleEntries() As Cox.SampleEntry
    Dim _cachedRows() As Object
    Dim _pageTitle As String
    Dim _tempRow() As Object
    ''' <summary>
    ''' Like _pendingValue, this has no As clause, so it is an Object.
    ''' </summary>
    Dim _pendingObject
    Dim _valueMatrix(,) As Double
    Dim _rankMatrix(,) As Double
    Dim _labelMatrix(,) As String
    Dim _groupLimit As Integer
    Dim _kappa As Double
    Dim _rowBuffer() As Object
    Dim _rowText As String
    Dim _rankCounts() As Integer
    Dim _resultCode As Integer
    Dim _factorTypes() As Factors.FactorType
    Dim _outputRow() As Object
    Dim _meanRanks() As Double

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub LoadRulerDefaults()
        ' Arrays are reference types, so any elements the shared method sets land in _rulers
        ' itself, whether the parameter is declared ByVal or ByRef. The 18 equals the declared
        ' upper bound of _rulers.
        ReportPrinter.SetStandardRulers(_rulers, 18)
    End Sub

End Class
End Namespace
