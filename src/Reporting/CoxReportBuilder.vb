' Declares the per-instance working state of the report builder: many private numeric, string,
' array, object and structure-typed fields, plus a default constructor that only runs the base
' initializer. The constructor assigns nothing, so every field keeps its language default until a
' method writes to it. Option Strict Off allows late binding and implicit narrowing conversions,
' which the Object-typed arrays below depend on. Option Explicit On still requires every variable
' to be declared.
Option Strict Off
Option Explicit On

Namespace Reporting
	Partial Friend NotInheritable Class CoxReportBuilder
#Region "Analysis Class Variables for Local Data"
		''' <summary>
		''' Numeric fields such as this Double start at zero, so reading one before it is assigned
		''' yields 0 and raises no error.
		''' </summary>
		Private _sheetValue As Double
		Private _lowerLimit As Double
		Private _upperLimit As Double


		Private _rowCount2 As Integer
		Private _bestTerm As Integer
		Private _analysis As Cox.RegressionProject

		Private _outputIndex As Integer
		Private _censorCode As Integer
		Private _chiSquare As Double
		Private _waldPValue As Double
		Private _rowsPerPage As Integer
		''' <summary>
		''' Arrays declared with empty parentheses are Nothing until they are sized with ReDim or
		''' assigned. Indexing them or calling UBound before that throws at run time.
		''' </summary>
		Private _timeValues() As Double
		Private _survivalValues() As Double

		Private _chiSquare2 As Double
		''' <summary>
		''' String fields start as Nothing rather than holding text, and stay that way until they
		''' are assigned.
		''' </summary>
		Private _categoryText As String
		Private _primaryFactors() As Factors.FactorType
		Private _numberFormat As Integer
		Private _decimalsChoice As Integer
		Private _labels() As String
		Private _censorCount As Integer
		Private _eventCount As Integer
		Private _degreesFreedom As Double
		Private _dfIndex As Integer
		Private _pageIndex As Integer
		Private _expBase As Double
		Private _expLower As Double
		Private _expUpper As Double
		Private _panel As FENBEFEN.PanelFrm
		Private _secondaryFactors() As Factors.FactorType
		Private _firstIndex As Integer
		Private _groupIndices() As Integer

		Private _hazard As Double
		Private _categoryInfo As CategoryModels.MLCatType
		Private _document As ReportTypes.HeType
		Private _currentIndex As Integer
		Private _covariateIndex As Integer
		Private _headerRows As Integer
		Private _parseStatus As Integer
		Private _blockSize As Integer
		Private _primaryScatterInput As ReportTypes.ScatPlotInType
		Private _secondaryScatterInput As ReportTypes.ScatPlotInType
		Private _removedTerm As Integer
		Private _logRowCount As Integer
		Private _factorVarIndex As Integer
		Private _blockStart As Integer
		Private _catIndex As Integer
		Private _factorIndex As Integer
		Private _includedXCount As Integer
		Private _candidateDfCount As Integer
		Private _rowIndex2 As Integer
		Private _rowIndex As Integer
		Private _labelIndex As Integer
		Private _logThreshold As Double
		Private _previousRSquared As Double
		Private _lineCount As Integer
		Private _logLikelihood As Double
		Private _lastIndex As Integer
		Private _maxVarNo As Integer
		Private _logCapacity As Integer
		Private _sheetRowCount As Integer
		Private _modelEquation As String
		Private _missingCount As Integer
		Private _model As Cox.CoxModelType
		Private _secondaryCoxModel As Cox.CoxModelType
		Private _referenceCoxModel As Cox.CoxModelType
		Private _rowCount As Integer
		Private _stepIndex As Integer
		Private _foldCount As Integer
		Private _labelCount As Integer
		Private _maximumCount As Integer
		Private _pictureCount As Integer
		Private _dataRowCount As Integer
		Private _columnIndex2 As Integer
		Private _chartSeries() As ReportTypes.CellRecord
		Private _records() As Cox.CoxRegDataType
		''' <summary>
		''' Elements of Object arrays can hold values of any type. Under Option Strict Off they are
		''' converted when used, so a value that cannot convert raises InvalidCastException at that
		''' point instead of failing at compile time.
		''' </summary>
		Private _headerRow() As Object
		Private _footerValues() As Object
		Private _addedTerm As Integer
		Private _stepwiseDetails() As PoissonModels.PoisSSDetType
		Private _sampleCountTotal As Integer
		Private _pValue As Double
		Private _stepwiseSummaries() As PoissonModels.PoisSSSumType
		Private _rSquared As Double
		Private _expectedCounts() As Double

		Private _previousRow1 As Integer
		Private _columnLabels() As String
		Private _rowLabels() As String
		Private _formulaText As String
		Private _termNames() As String
		Private _reportMode As Integer

		''' <summary>
		''' This array, like the others, holds nothing until it is sized. Each element then starts
		''' at its type's default value.
		''' </summary>
		Private _rulers() As ReportTypes.RulerType

		Private _adjustment As Double
		Private _sectionIndex As Integer

		Private _standardError As Double
		Private _sectionCount As Integer
		Private _sections() As ReportTypes.SectionListType
		Private _scatterPlots() As ScatterPlots.ScatterPlotType

		Private _scatterLabel As String
		Private _axisPrecision As Integer
		Private _gridColumns As Integer

		Private _swapMade As Integer
		Private _replacementTerm As Integer
		Private _startTime As Double
		Private _layoutSettings As ReportTypes.AxisSettingsType
		Private _termIndex As Integer
		Private _caption As String
		Private _nameOption As Integer
		Private _tertiaryFactors() As Factors.FactorType 'Factor Types
		Private _columnIndex As Integer

		Private _valueEntries() As DataTypes.ValueType
		Private _dateFormat As String
		Private _scaleFactor As Double
		Private _groupLabels() As String
		Private _labelNames() As String
		Private _cellFormats() As Object
		Private _varNumbers() As Integer
		Private _caption2 As String
		Private _recordValues() As Object
		Private _auxiliaryFactors() As Factors.FactorType
		Private _summaryValues() As Object
		Private _footnote As String

		Private _zValue As Double


		'DEFAULT CONSTRUCTOR
		''' <exclude/>
		Public Sub New()

			' Runs only the base type's constructor. No field receives an explicit initial value
			' here, so each instance begins with every field at its default.
			MyBase.New()


		End Sub
#End Region
	End Class
End Namespace
