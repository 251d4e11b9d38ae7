Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19
#Region "Variables"
	''' <summary>
	''' Dim at class level makes these fields Private. Because the class is Partial, every part of
	''' ReportBuilder19 shares them, and they keep their values between calls on the same instance.
	''' </summary>
	Dim _alphaLevel As Double
	Dim _lowerLog As Double
	Dim _effectSize As Double
	''' <summary>
	''' Numeric fields start at 0. A count read before it is assigned is zero, so with / it gives
	''' Infinity or NaN, and with \ it throws DivideByZeroException.
	''' </summary>
	Dim _sampleSizeN As Integer
	Dim _groupCount As Integer
	Dim _analysisData As Cox.RegressionProject
	Dim _columnIndex2 As Integer
	Dim _censorCode As Integer
	Dim _hazardRatio As Double
	Dim _pValue As Double
	Dim _eventCount As Integer
	''' <summary>
	''' Arrays start as Nothing, not empty. Using Length or indexing one before ReDim throws
	''' NullReferenceException.
	''' </summary>
	Dim _survivalTimes() As Double
	Dim _censorWeights() As Double
	Dim _logLikelihood As Double
	''' <summary>
	''' Strings start as Nothing. The &amp; operator treats Nothing as empty, but calling a member
	''' such as Length on it throws.
	''' </summary>
	Dim _censorText As String
	Dim _primaryFactors() As Factors.FactorType
	Dim _secondaryFactors() As Factors.FactorType
	Dim _columnGap As Integer
	Dim _columnCount As Integer
	Dim _formatStrings() As String
	Dim _seedValue As Integer
	Dim _replicateCount As Integer
	Dim _dfValue As Double
	Dim _selectedIndex As Integer
	Dim _displayOrder As Integer
	Dim _expValue As Double
	Dim _lowerRatio As Double
	Dim _stepSize As Double
	Dim _notesPanel As FENBEFEN.PanelFrm
	Dim _interactionFactors() As Factors.FactorType
	Dim _startIndex As Integer
	Dim _strataIndices() As Integer
	Dim _hazardValue As Double
	Dim _catType As CategoryModels.MLCatType
	Dim _headerType As ReportTypes.HeType
	Dim _rowIndex2 As Integer
	Dim _cellHeight As Integer
	Dim _isCensored As Integer
	Dim _marginTop As Integer
	Dim _legendPosition As Integer
	Dim _scatterInput As ReportTypes.ScatPlotInType
	Dim _secondaryScatterInput As ReportTypes.ScatPlotInType
	Dim _xAxisTicks As Integer
	Dim _sectionCount As Integer
	Dim _plotWidth As Integer
	Dim _plotHeight As Integer
	Dim _catVarIndex As Integer
	Dim _factorIndex As Integer
	Dim _labelOffset As Integer
	Dim _markerSize As Integer
	Dim _currentRow As Integer
	Dim _rowIndex As Integer
	Dim _pageCount As Integer
	Dim _logCap As Double
	Dim _maxX As Double
	Dim _linesOnPage As Integer
	Dim _meanResponse As Double
	Dim _bootstrapRuns As Integer
	Dim _dataOffset As Integer
	Dim _dataLength As Integer
	Dim _recordCount2 As Integer
	Dim _outputFileName As String
	Dim _decimalPlaces As Integer
	Dim _model As Cox.CoxModelType
	Dim _fullModel As Cox.CoxModelType
	Dim _reducedModel As Cox.CoxModelType
	Dim _recordCount As Integer
	Dim _covariateCount As Integer
	Dim _baseOffset As Integer
	Dim _tiesCount As Integer
	Dim _smoothingWindow As Integer
	Dim _nodeLimit As Integer
	Dim _colorIndex As Integer
	Dim _dashStyle As Integer
	Dim _chartItems() As ReportTypes.CellRecord
	Dim _regData() As Cox.CoxRegDataType
	Dim _formattedValues() As Object
	Dim _labelValues() As Object
	Dim _poissonDesignIndex As Integer
	Dim _poissonDetails() As PoissonModels.PoisSSDetType
	Dim _poissonRunCount As Integer
	Dim _pValue2 As Double
	Dim _poissonSummaries() As PoissonModels.PoisSSSumType
	Dim _currentWeight As Double
	Dim _exposureTimes() As Double
	Dim _exposureCount As Integer
	Dim _headerLabels() As String
	Dim _footerLabels() As String
	Dim _sourceFilePath As String
	Dim _categoryNames() As String
	Dim _layoutVariant As Integer
	Dim _rulers() As ReportTypes.RulerType
	Dim _effectiveCount As Double
	Dim _sectionIndex As Integer
	Dim _standardError As Double
	Dim _activeSections As Integer
	Dim _sections() As ReportTypes.SectionListType
	Dim _scatterPlots() As ScatterPlots.ScatterPlotType
	Dim _chartCaption As String
	Dim _exportFormat As Integer
	Dim _exportWidth As Integer
	Dim _exportHeight As Integer
	Dim _exportDpi As Integer
	Dim _axisOffset As Double
	Dim _reportOptions As ReportTypes.AxisSettingsType
	Dim _termIndex As Integer
	Dim _footerText As String
	Dim _printCopies As Integer
	Dim _outcomeFactors() As Factors.FactorType
	Dim _columnIndex As Integer
	Dim _argValues() As DataTypes.ValueType
	Dim _blankText As String
	Dim _chiSquareValue As Double
	Dim _rowHeaders() As String
	Dim _columnHeaders() As String
	Dim _dataCells() As Object
	Dim _columnWidths() As Integer
	Dim _dateStamp As String
	Dim _rowValues2() As Object
	Dim _weightFactors() As Factors.FactorType
	Dim _extraCells() As Object
	Dim _analystName As String
	Dim _confidenceLevel As Double
	Dim _marginOfError As Double
	Dim _tableRows As Integer
	Dim _tableColumns As Integer
	Dim _kappaValue As Double
	Dim _betaValue As Double
	Dim _deltaValue As Double
	''' <summary>
	''' An enum field starts at underlying value 0, which holds even if no member of the enum has
	''' that value.
	''' </summary>
	Dim _alternativeHypothesis As FENBEFEN.Enums._AlternativeHypo
	Dim _hypothesisLabel As String
	Dim _sigmaValue As Double
	Dim _thetaValue As Double
	Dim _lambdaValue As Double
	Dim _gammaValue As Double
	Dim _omegaValue As Double
	Dim _rhoValue As Double
#End Region
End Class
End Namespace
