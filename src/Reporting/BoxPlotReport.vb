' Declares the private working state of a sealed, assembly-internal report class. The state covers
' sample arrays, statistical results, layout measures, chart objects and labels, all held as
' instance fields. No field has an initializer, so each starts at its type's default: numbers at
' zero, strings and Object fields at Nothing, and unsized arrays at Nothing until some member
' allocates them. Every field is private and per-instance, so all methods of the class share the
' same copies, and the order in which members fill these fields decides what later members read.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotReport

#Region "Class Level Variables"
   Private _testAlpha As Double
   Private _titleText As String
   Private _ceiling As Double
   Private _footnote As String
   Private _reportKind As Integer
   Private _breakParams As ReportTypes.BreakParmType
   ''' <summary>
   ''' _factors, _secondaryFactorTypes and _auxFactors are separate unsized arrays of the same
   ''' element type. Each one must be allocated or assigned before it is indexed, otherwise indexing
   ''' throws a NullReferenceException.
   ''' </summary>
   Private _factors() As Factors.FactorType
   ''' <summary>
   ''' This two-dimensional Object array has no bounds given, so it stays Nothing until a ReDim or
   ''' an assignment gives it dimensions. Because its cells are Object, they can hold mixed types,
   ''' and numeric values stored in it are boxed.
   ''' </summary>
   Private _grid(,) As Object
   Private _rowCount As Integer
   Private _breakRow As Integer
   Private _breakCol As Integer
   Private _complement As Double
   Private _percent As Double
   Private _percentText As String
   Private _testType As Integer
   Private _mode As Integer
   Private _groupOneName As String
   Private _firstLabel As String
   Private _dataSourcePath As String
   Private _outputFilePath As String
   Private _fourthLabel As String
   Private _headerText As String
   Private _footerText As String
   Private _errorMessage As String
   ''' <summary>
   ''' This holds a reference to a panel form and is Nothing until assigned, so any member that uses
   ''' it must run after it has been set.
   ''' </summary>
   Private _inputPanel As FENBEFEN.PanelFrm
   Private _secondaryFactorTypes() As Factors.FactorType
   Private _document As ReportTypes.HeType
   Private _lowerLimit As Double
   Private _upperLimit As Double
   Private _confidenceLevel As Double
   Private _boxPlotConfig As BoxPlotRendering.BoxPlotInStructure
   Private _inputKind As FENBEFEN.Enums._InputType
   Private _alpha As Double
   Private _commentText As String
   Private _sheetName As String
   Private _titleSuffix As String
   Private _summaryLine As String
   Private _equalVarianceOption As Boundaries.EqualVarianceType
   Private _meanOption As Boundaries.MeanType
   Private _secondMeanOption As Boundaries.MeanType
   Private _iterationCount As Integer
   Private _inputRowCount As Integer
   ''' <summary>
   ''' _firstSample and _secondSample have no declared length. Nothing here ties their sizes to
   ''' _inputRowCount or to each other, so code that pairs them must check lengths itself.
   ''' </summary>
   Private _firstSample() As Double
   Private _secondSample() As Double
   Private _mannWhitneyOption As Boundaries.MannWhitneytype
   Private _rankArray() As Integer
   Private _normalityTestOne As Grid.NormTestType
   Private _normalityTestTwo As Grid.NormTestType
   Private _degreesOfFreedom As Integer
   Private _rowIndex As Integer
   Private _columnIndex As Integer
   Private _dataRowCount As Integer
   Private _levelCount As Integer
   Private _cells() As ReportTypes.CellRecord
   Private _rawValues() As Object
   Private _chiSquareValue As Double
   Private _pValue As Double
   Private _zScore As Double
   Private _firstSampleLabel As String
   Private _secondSampleLabel As String
   Private _valueIndex As Integer
   Private _tStatistic As Double
   Private _dataRow As Integer
   Private _firstDataRow As Integer
   Private _lastDataRow As Integer
   Private _columnHeaders() As String
   Private _pageCount As Integer
   Private _printWidth As Integer
   ''' <summary>
   ''' Unlike the other arrays, this one is sized at construction with upper bound 23, which gives
   ''' 24 elements with indices 0 to 23. Each element starts at its type's default value, and an
   ''' index of 24 or more throws IndexOutOfRangeException.
   ''' </summary>
   Private _rulers(23) As ReportTypes.RulerType
   Private _breakIndex As Integer
   Private _sectionList() As ReportTypes.SectionListType
   Private _sectionCount As Integer
   ''' <summary>
   ''' _showBoxPlot, _showHistograms, _showMannWhitney and _showProbabilityPlots are Integer rather
   ''' than Boolean. They start at 0 and can hold any integer, not just 0 and 1.
   ''' </summary>
   Private _showBoxPlot As Integer
   Private _endCount As Integer
   Private _startColumn As Integer
   Private _endColumn As Integer
   Private _showHistograms As Integer
   Private _showMannWhitney As Integer
   Private _limitA As Integer
   Private _limitB As Integer
   Private _limitC As Integer
   Private _showProbabilityPlots As Integer
   Private _scaleB As Integer
   Private _sumOfSquares As Double
   Private _standardDeviation As Double
   Private _observedValues() As Double
   Private _expectedValues() As Double
   Private _lowerQuartile As Double
   Private _upperQuartile As Double
   Private _medianValue As Double
   Private _modeValue As Double
   Private _extraItems() As BootSettings.ChartSeries
   Private _resultSummary As String
   Private _conclusionText As String
   Private _ttest As Boundaries.Ttest2TwoMeansType
   Private _summaryText As Object
   Private _tolerance As Double
   Private _factorIndex As Integer
   Private _currentIteration As Integer
   ''' <summary>
   ''' The chart fields are typed Object, so calls on them are resolved at run time through late
   ''' binding, which needs Option Strict Off. A misspelled member name fails only when that line
   ''' runs, not at compile time.
   ''' </summary>
   Private _chartSeries As Object
   Private _chartAxis As Object
   Private _chartLegend As Object
   Private _chartTitle As Object
   Private _chartTheme As Object
   Private _chartBackground As Object
   Private _chartGrid As Object
   Private _chartPalette As Object
   Private _chartLabel As Object
   Private _labelOption As Integer
   Private _primaryValueType As DataTypes.ValueType
   Private _secondaryValueType As DataTypes.ValueType
   Private _spanB As Integer
   Private _tertiaryValueType As DataTypes.ValueType
   Private _quaternaryValueType As DataTypes.ValueType
   Private _outputWidth As Integer
   Private _nameOption As Integer
   Private _previewImage As Object
   Private _printerSettings As Object
   Private _exportOptions As Object
   Private _viewerState As Object
   Private _undoStack As Object
   Private _redoStack As Object
   Private _clipboardData As Object
   Private _selectionModel As Object
   Private _scrollState As Object
   Private _zoomState As Object
   Private _breakFactorName As String
   Private _firstGroupName As String
   Private _secondGroupName As String
   Private _versionText As String
   Private _cacheStore As Object
   Private _sessionState As Object
   Private _historyList As Object
   Private _eventLog As Object
   Private _dialogState As Object
   Private _filterState As Object
   Private _sortState As Object
   Private _rowHeight As Integer
   Private _columnWidth As Integer
   Private _headerHeight As Integer
   Private _footerHeight As Integer
   Private _leftPadding As Integer
   Private _rightPadding As Integer
   Private _topPadding As Integer
   Private _bottomPadding As Integer
   Private _fontSize As Integer
   Private _lineSpacing As Integer
   Private _tabWidth As Integer
   Private _indentLevel As Integer
   Private _zoomPercent As Integer
   Private _labels() As String
   Private _columnLabels() As String
   Private _weightValues() As Double
   Private _scaleFactor As Double
   Private _lowerBounds() As Double
   Private _upperBounds() As Double
   Private _precisionValue As Double
   Private _coefficients() As Double
   Private _factorNames() As String
   Private _levelNames() As String
   ''' <summary>
   ''' Like _grid, this two-dimensional Double array has no bounds until it is allocated. Once
   ''' allocated, every cell starts at 0.
   ''' </summary>
   Private _matrixValues(,) As Double
   Private _dataCache As Object
   Private _activeTab As Integer
   Private _breakLabel As String
   ''' <summary>
   ''' _auxFactors is a separate array reference from _factors. Changing one does not affect the
   ''' other unless both are assigned the same array.
   ''' </summary>
   Private _auxFactors() As Factors.FactorType
#End Region
End Class
End Namespace
