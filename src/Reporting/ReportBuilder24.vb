' Declares only private instance fields for a Friend, non-inheritable partial class in the
' Reporting namespace, so every member of the class that uses them shares one set of values per
' instance. The fields hold counters and indices, Double statistics and cutoffs, label strings,
' arrays, and records typed from other namespaces. Option Strict On applies here: no implicit
' narrowing conversions or late binding are allowed, so the Object-typed fields must be explicitly
' converted wherever they are read as a specific type.
Option Strict On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

    ''' <summary>
    ''' Declared as Object, so it starts as Nothing, and under Option Strict each read needs an
    ''' explicit cast before its members can be used.
    ''' </summary>
    Private _pendingState As Object
    ''' <summary>
    ''' Integer fields like this one start at 0 until assigned, so any code dividing by them or
    ''' looping up to them sees zero on a fresh instance.
    ''' </summary>
    Private _rowsPerPage As Integer
    Private ColumnIndex As Integer
    Private ColumnCounter As Integer
    Private _highHatCutoff As Double
    Private DecimalPlaces As Integer
    ''' <summary>
    ''' String fields start as Nothing rather than an empty string: concatenation with &amp; treats
    ''' Nothing as empty, but calling a member such as Length on it throws.
    ''' </summary>
    Private _alphaLabel As String
    Private _pageIndex As Integer
    Private _columnCount As Integer
    Private _termDf As Double
    Private _modelDf As Double
    Private _dfEntered As Double
    Private _dfRemaining As Double
    Private _savedDfe As Double
    Private _dfResidual As Double
    Private _dfError As Double
    ''' <summary>
    ''' Declared with no bounds, so the two-dimensional array is Nothing until a ReDim or an
    ''' assignment gives it dimensions, and indexing it before then throws.
    ''' </summary>
    Private _coefficientMatrix(,) As Double
    Private _dffitsCutoff As Double
    Private _reportMode As Integer
    Private _criticalF As Double
    Private _termProbability As Double
    Private _termF As Double
    Private _panelForm As FENBEFEN.PanelFrm
    Private _valueKind As DataTypes.ValueType
    Private _slope As Double
    ''' <summary>
    ''' One-dimensional arrays declared this way also start as Nothing, so their Length or UBound
    ''' cannot be read until they are allocated.
    ''' </summary>
    Private _selectedColumns() As Integer
    Private _hatCutoff As Double
    Private _header As ReportTypes.HeType
    Private _rowIndices() As Integer
    Private _seriesCount As Integer
    Private _title As String
    Private _rowIndex As Integer
    Private LoopIndex As Integer
    Private _termFound As Integer
    Private _normalityStatus As Integer
    Private _primaryScatterStyle As ReportTypes.ScatPlotInType
    Private _secondaryScatterStyle As ReportTypes.ScatPlotInType
    Private _pointSize As Integer
    Private _gridLines As Integer
    Private SectionCount As Integer
    Private _labelDecimals As Integer
    Private _firstIndex As Integer
    Private _alphaIndex As Integer
    Private _selectedIndex As Integer
    Private _cursorIndex As Integer
    Private _linesOnPage As Integer
    Private _residuals() As Double
    Private _modelResults As BootSettings.MRType
    Private CorrelationTable(,) As Double
    Private _maxValue As Double
    Private _betaNote As String
    Private _subModel As CategoryModels.MRSubMDLType
    Private _termMeanSquare As Double
    Private PrintFormat As MatrixPrinter.MatPrintType
    Private _decimalPlaces As Integer
    Private _fontSize As Integer
    Private ColumnOffset As Integer
    Private _marginRight As Integer
    Private _columnWidth As Integer
    Private _rowHeight As Integer
    Private _annotationItems() As ReportTypes.CellRecord
    Private _xLabel As String
    Private _yLabel As String
    Private _formula As String
    Private _observationType As PoissonModels.MLObsType
    Private _fToEnter As Double
    Private _pToEnter As Double
    Private _fChange As Double
    Private _pChange As Double
    Private _degreesOfFreedom As Integer
    Private _power As Double
    Private _excludedRows() As Integer
    Private _dataLabel As String
    Private _confidenceLevel As Double
    Private OuterIndex As Integer
    Private RowIndex As Integer
    Private _predictedValue As Double
    Private _previousR2 As Double
    Private _currentObs As PoissonModels.ObservationRecord
    Private _upperLimit As PoissonModels.ObservationRecord
    Private _regressionKind As ClusterModel.RegressionType
    Private _alphaLevel As Double
    Private _betaLevel As Double
    Private _gammaLevel As Double
    Private _headers() As String
    Private _footers() As String
    Private _stepSize As Double
    Private _labelTexts() As String
    Private _rulerCount As Integer
    Private _rulers() As ReportTypes.RulerType
    Private _sectionCount As Integer
    Private _sectionIndices() As Integer
    Private _sectionWidth As Double
    Private _sectionIndex As Integer
    Private _sectionLists() As ReportTypes.SectionListType
    Private _plotSpacing As Double
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _legendText As String
    Private _scatterBuilder As ReportTypes.ScatPlotMakeType
    Private _termSumOfSquares As Double
    Private _axisSteps As Integer
    Private EigenSum As Double
    Private _gridSpacing As Double
    Private _cumulativePercent As Double
    Private _footerLabels() As String
    Private _textLine As ScatterPlots.TextLineStructure
    Private RowLabels() As String
    Private RowSubLabels() As String
    Private ColumnLabels() As String
    Private _layoutSettings As ReportTypes.AxisSettingsType
    Private _exportFileName As String
    Private _methodText As String
    ''' <summary>
    ''' These three Object fields follow the same rule as _pendingState, and comparing them needs
    ''' explicit conversions or Object-aware comparisons under Option Strict.
    ''' </summary>
    Private _cachedValue As Object
    Private _lastValue As Object
    Private _defaultValue As Object
    Private _activeIndex As Integer
    Private _alphaSelector As Integer
    Private _inputNames() As String
    Private _extraLabels() As String
    Private _inputValues() As Object
    Private _sourceText As String
    Private _outputValues() As Object
    Private _targetText As String
    Private _updateCount As Integer

End Class
End Namespace
