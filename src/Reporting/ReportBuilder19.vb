' Declares the private, per-instance working state of a Friend, NotInheritable reporting class:
' numeric settings, counters, text, model records and arrays. These fields keep their values
' between method calls on the same instance, so code that reads a field sees whatever was last
' assigned to it, or the type's default if nothing was.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19
#Region "Variables"
	''' <summary>
	''' A class-level Dim makes each field Private and gives every instance its own copy. Numeric
	''' fields such as this one start at zero until they are assigned.
	''' </summary>
	Dim _alphaLevel As Double
	Dim _lowerLog As Double
	Dim _upperLog As Double
	Dim _sampleSizeN As Integer
	Dim _groupCount As Integer
	Dim _analysisData As Cox.RegressionProject
	Dim _columnIndex2 As Integer
	Dim _censorCode As Integer
	Dim _chiSquare As Double
	Dim _pValue As Double
	Dim _eventCount As Integer
	''' <summary>
	''' An array declared with empty parentheses starts as Nothing. Indexing it or calling UBound on
	''' it throws until it is sized with ReDim or given an array.
	''' </summary>
	Dim _survivalTimes() As Double
	Dim _censorWeights() As Double
	Dim _waldChiSquare As Double
	''' <summary>
	''' A String field starts as Nothing rather than holding text. Instance members such as Length
	''' throw NullReferenceException while it is unset.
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
	Dim _dfIndex As Integer
	Dim _displayOrder As Integer
	Dim _expValue As Double
	Dim _lowerRatio As Double
	Dim _upperRatio As Double
	Dim _notesPanel As FENBEFEN.PanelFrm
	Dim _interactionFactors() As Factors.FactorType
	Dim _startIndex As Integer
	Dim _strataIndices() As Integer
	Dim _hazardValue As Double
	Dim _catType As CategoryModels.MLCatType
	Dim _document As ReportTypes.HeType
	Dim _rowIndex2 As Integer
	Dim _cellHeight As Integer
	Dim _isCensored As Integer
	Dim _parseStatus As Integer
	Dim _blockSize As Integer
	Dim _scatterInput As ReportTypes.ScatPlotInType
	Dim _secondaryScatterInput As ReportTypes.ScatPlotInType
	Dim _removedTerm As Integer
	Dim _sectionCount As Integer
	Dim _factorVarIndex As Integer
	Dim _blockStart As Integer
	Dim _catVarIndex As Integer
	Dim _factorIndex As Integer
	Dim _includedXCount As Integer
	Dim _candidateDfCount As Integer
	Dim _currentRow As Integer
	Dim _rowIndex As Integer
	Dim _recordIndex As Integer
	Dim _logCap As Double
	Dim _previousRSquared As Double
	Dim _linesOnPage As Integer
	Dim _bestLogLikelihood As Double
	Dim _blockEnd As Integer
	Dim _maxVarNo As Integer
	Dim _logCapacity As Integer
	Dim _recordCount2 As Integer
	Dim _modelEquation As String
	Dim _decimalPlaces As Integer
	Dim _model As Cox.CoxModelType
	Dim _fullModel As Cox.CoxModelType
	Dim _reducedModel As Cox.CoxModelType
	Dim _recordCount As Integer
	Dim _stepIndex As Integer
	Dim _baseOffset As Integer
	Dim _formatCount As Integer
	Dim _smoothingWindow As Integer
	Dim _pictureCount As Integer
	Dim _dataRowCount As Integer
	Dim _dashStyle As Integer
	Dim _chartItems() As ReportTypes.CellRecord
	Dim _regData() As Cox.CoxRegDataType
	''' <summary>
	''' An Object array holds references of any type. Each element stays Nothing until it is filled
	''' after the array is sized.
	''' </summary>
	Dim _formattedValues() As Object
	Dim _labelValues() As Object
	Dim _addedTerm As Integer
	Dim _stepwiseDetails() As PoissonModels.PoisSSDetType
	Dim _poissonRunCount As Integer
	Dim _pValue2 As Double
	Dim _stepwiseSummaries() As PoissonModels.PoisSSSumType
	Dim _rSquared As Double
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
	Dim _termTablesWanted As Integer
	Dim _swapMade As Integer
	Dim _replacementTerm As Integer
	Dim _startTime As Double
	Dim _reportOptions As ReportTypes.AxisSettingsType
	Dim _termIndex As Integer
	Dim _footerText As String
	Dim _nameOption As Integer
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
	Dim _zValue As Double
	Dim _ratioTestPValue As Double
	Dim _procedureId As Integer
	Dim _tableColumns As Integer
	Dim _hypothesizedRatio As Double
	Dim _upperRatioBound As Double
	Dim _lowerRatioBound As Double
	''' <summary>
	''' An enum field starts at the underlying value 0 until it is assigned, whether or not the
	''' enumeration defines a member with that value.
	''' </summary>
	Dim _alternativeHypothesis As FENBEFEN.Enums._AlternativeHypo
	Dim _hypothesisLabel As String
	Dim _twoSidedAlpha As Double
	Dim _criticalZ As Double
	Dim _lowerZ As Double
	Dim _lowerPValue As Double
	Dim _upperZ As Double
	Dim _upperPValue As Double
#End Region
End Class
End Namespace
