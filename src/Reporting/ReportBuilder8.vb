' Holds the working state of a report builder as private instance fields: fitted regression
' results and their test statistics, diagnostic cutoffs, correlation bounds, plot and axis
' settings, the report's title and style state, panel control records, and loop counters. Option
' Strict is off, so a field declared without a type is Object, and members called on it are
' resolved at run time. Each field starts at its type's default (0, Nothing, or a structure with
' every field at its default) until code assigns it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
	Private Offset As Double
	
	Private DisplayMode As Integer
	Private _rowCount As Integer
	Private _alphaCount As Integer
	Private _index As Integer
	
	Private BaseSpacing As Double
	Private Spacing As Double
	Private Amount2 As Double
	Private Mode As Integer
	Private Bias As Double
	Private _pValue As Double
	Private _intercept As Double
	Private _slope As Double
	Private TValue As Double
	Private PValue As Double
	Private Bottom As Double
	Private Probability As Double
	Private TStatistic As Double
	Private ProbabilityValue As Double
	Private _highLeverageCutoff As Double
	Private _criticalValue As Double
	Private _determinant As Double
	''' <summary>
	''' An array field declared with empty parentheses is Nothing until ReDim gives it bounds, so
	''' taking its length or an element before that throws; the same holds for every array field
	''' below.
	''' </summary>
	Private _coefficients() As Double
	Private _dffitsCutoff As Double
	Private SpearmanLowerBound As Double
	Private SpearmanUpperBound As Double
	
	Private _probability As Double
	Private _panelForm As FENBEFEN.PanelFrm
	Private _centerFlag As Integer
	Private _rowOrder() As Integer
	''' <summary>
	''' With no As clause this is Object under Option Strict Off, as is _dataSource.
	''' </summary>
	Private _sourceData
	Private _leverageCutoff As Double
	
	''' <summary>
	''' HeType is a structure, so assigning _document to _secondaryHe copies it, yet both copies
	''' still share TitleRuler's Style and TB arrays; only HeType.Clone gives the copy arrays of its
	''' own.
	''' </summary>
	Private _document As ReportTypes.HeType
	Private _secondaryHe As ReportTypes.HeType
	
	Private Amount As Double
	Private IsCompact As Integer
	Private _rowIndex2 As Integer
	Private _yCount As Integer
	Private _numPredictors As Integer
	Private _sumIndex As Integer
	Private _innerIndex As Integer
	Private _extraData() As Object
	Private _scatterInputA As ReportTypes.ScatPlotInType
	Private _scatterInputB As ReportTypes.ScatPlotInType
	
	Private _crossIndex As Integer
	Private _sortCount As Integer
	Private _boundsIndex As Integer
	Private Middle As Double
	Private Lower As Double
	Private _regression As Regression.LinRegType
	Private _linRegOutput As Regression.LinRegType
	
	''' <summary>
	''' The brackets are needed because Step is a Visual Basic keyword.
	''' </summary>
	Private [Step] As Integer
	Private _bootstrapType As PoissonModels.LRBootType
	Private _bootstrapCount As Integer
	
	Private _summaryText As String
	Private _matrixPrintType As MatrixPrinter.MatPrintType
	Private _residualVector() As Double
	
	Private Dimension As Integer
	Private _errorDf As Double
	Private _deletedErrorDf As Double
	Private _normalityTestA As Grid.NormTestType
	Private _normalityTestB As Grid.NormTestType
	
	Private _iterationCount As Integer
	Private _extraSectionCount As Integer
	Private _firstSectionCount As Integer
	Private _plotCount As Integer
	Private _plotIndex As Integer
	''' <summary>
	''' A record's Values array is returned by many property names (Opts, V, Vals, OptionVal and
	''' others), so a change made through one is seen through all of them.
	''' </summary>
	Private _cells() As ReportTypes.CellRecord
	
	Private _parameterCount As Double
	Private _sampleIndex As Integer
	Private _adjustedRSquared As Double
	Private _outputFileName As String
	
	Private _pressResidual As Double
	Private _currentRow As Regression.RowData
	
	Private PearsonLowerR2 As Double
	Private PearsonUpperR2 As Double
	Private _predictorMeans() As Double
	
	Private _regressionKind As ClusterModel.RegressionType
	Private _standardErrors() As Double
	Private _previousResidual As Double
	Private PearsonLowerBound As Double
	Private PearsonUpperBound As Double
	Private _rowIndex As Integer
	Private _variableNames() As String
	Private _predictorNames() As String
	Private _residualCutoff As Double
	Private _labelsText() As String
	Private _labelCount As Integer
	Private _rulers() As ReportTypes.RulerType
	Private SpearmanTValue As Double
	Private PStatistic As Double
	Private _sumSquaredResiduals As Double
	Private _sectionCount As Integer
	Private _sectionLists() As ReportTypes.SectionListType
	Private _dataValues() As Object
	
	Private _weightedDelta As Double
	Private _sumSquaredDifferences As Double
	Private _scatterParams As ScatterPlots.SpInParmsType
	Private _connectionText As String
	Private _scatterMaker As ReportTypes.ScatPlotMakeType
	Private SpearmanLowerR2 As Double
	Private SpearmanUpperR2 As Double
	Private _axisValues() As Double
	Private _axisLabels() As String
	
	Private _axisCount As Integer
	Private _gridStep As Double
	Private _previousSumWeights As Double
	Private _meanDelta As Double
	Private _stringIndex As Integer
	''' <summary>
	''' Every member of AxisSettingsType is a String, and each stays Nothing until set, since a new
	''' structure leaves its reference fields empty.
	''' </summary>
	Private _axisSettings As ReportTypes.AxisSettingsType
	
	
	Private _rowLabel As String
	Private _className As String
	
	Private _maxIterations As Integer
	Private _factors() As Factors.FactorType
	
	Private DataX() As Double
	Private _errorFormat As String
	
	Private _rowWeight As Double
	Private _alphaCode As Integer
	Private _comparisonNames() As String
	Private _captions() As String
	Private _footerNames() As String
	Private DataY() As Double
	Private _rowValues() As Double
	Private _tableRows() As Object
	Private _modelName As String
	Private _covariance(,) As Double
	Private _yValues() As Double
	Private _plotPoints() As ScatterPlots.PlotArrayType
	Private DataRanks() As Double
	Private _dataSource
	Private _groupedData() As Object
	
	Private _statusText As String
	
	Private _yIndex As Integer
End Class
End Namespace
