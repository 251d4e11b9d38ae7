' Holds the working state of a reporting class and sets up the rulers its tables use. The class is
' split across partial files, so every private field here can be read and written by methods in
' any of those files, and the values stay with the instance between calls. Scalars start at zero,
' Nothing or an empty value, and arrays declared with empty parentheses stay Nothing until some
' method allocates or assigns them. InitializeRulers is the only method here; it passes the
' _rulers field to ReportPrinter.
Namespace Reporting
Friend NotInheritable Partial Class ReportWriter

#Region " Class Variables "
    'Dimension Variables
    Private _rowCount As Integer
    ''' <summary>
    ''' Both dimension counts start at zero, so loops bounded by them run no times until the counts
    ''' are set.
    ''' </summary>
    Private _columnCount As Integer
    'Input Variables
    Private LogLikeDifference As Double
    Private _chiSquarePValue As Double
    ''' <summary>
    ''' The observed and expected arrays are Nothing until allocated, so code that indexes them
    ''' before allocation throws NullReferenceException.
    ''' </summary>
    Private _observedValues() As Double
    Private _expectedValues() As Double
    ''' <summary>
    ''' Like every other FactorType array here, this one is Nothing until assigned and has no bounds
    ''' fixed by this declaration.
    ''' </summary>
    Private _factorLevels() As Factors.FactorType
    'Calculation Variables
    Private FieldWidth As Integer
    Private _decimalsChoice As Integer
    Private _formatStrings() As String
    Private _sampleSizeMin As Integer
    Private _sampleSizeMax As Integer
    Private _leftPadding As Double
    Private _pivotValue As Double
    Private _extraGap As Double
    ''' <summary>
    ''' DegreesOfFreedom is a Double, so it can hold fractional values, unlike the Integer _dfIndex
    ''' next to it.
    ''' </summary>
    Private DegreesOfFreedom As Double
    Private _dfIndex As Integer
    Private _weight As Double

    'Menu Variables
    Private _panelForm As FENBEFEN.PanelFrm
    ''' <summary>
    ''' _secondaryFactors is separate from _factorLevels, _factors, _blockingFactors and
    ''' _interactionFactors, so filling one array leaves the others as they were.
    ''' </summary>
    Private _secondaryFactors() As Factors.FactorType
    Private RootTerm As Double
    Private ScaledProduct As Double
    Private _categoryType As CategoryModels.MLCatType
    Private Header As ReportTypes.HeType
    Private ActiveIndex As Integer
    ''' <summary>
    ''' ActiveIndex and _activeIndex are different fields. Visual Basic ignores case in names but
    ''' not the underscore, so changing one does not change the other.
    ''' </summary>
    Private _activeIndex As Integer
    Private _readStatus As Integer
    Private _primaryPlotInput As ReportTypes.ScatPlotInType
    Private _secondaryPlotInput As ReportTypes.ScatPlotInType
    Private _markerSize As Integer
    Private _gridLines As Integer
    Private _stepCount As Integer
    Private _factorSlot As Integer
    Private ColumnIndex As Integer
    Private _startRow As Integer
    Private _endRow As Integer
    Private _selectedIndex As Integer
    ''' <summary>
    ''' RowIndex is a different field from _dataRowIndex and _recordIndex. Each keeps its own value
    ''' between calls.
    ''' </summary>
    Private RowIndex As Integer
    Private _outputRowCount As Integer
    Private _dataRowIndex As Integer


    'Common Regression Variables
    Private _coefficients() As Double
    Private _linesOnPage As Integer
    Private _bestLogLike As Double
    Private _logCoefficient As Double
    Private _expectedValues2() As Double
    Private _groupCount As Integer
    Private _expLimit As Double
    Private _maximums() As Double
    Private _detailCapacity As Integer
    Private _recordCount As Integer
    Private _betaText As String
    Private _weightedSums() As Double
    Private _minimums() As Double
    Private _subModel As FENBEFEN.PRSubModelType
    Private _secondarySubModel As FENBEFEN.PRSubModelType
    Private _tertiarySubModel As FENBEFEN.PRSubModelType
    Private _matrixPrintFormat As MatrixPrinter.MatPrintType
    'Residual Variables
    Private Coefficient As Double
    'Individual Variables
    Private _rowOffset As Integer
    Private _columnOffset As Integer
    Private _blockSize As Integer
    Private _cellCount As Integer
    Private _labelCount As Integer
    'Variable Transform Variables
    Private _pairCount As Integer
    Private _dataColumns() As ReportTypes.CellRecord
    Private Rows() As DataPoint
    Private _summaryEntries() As DataPoint
    'Influence Variables
    Private RowValues() As Object
    Private _recordIndex As Integer
    Private _model As Analysis2
    'Poisson Regression Variables
    Private _detailRows() As PoissonModels.PoisSSDetType
    Private _dataRowCount As Integer
    Private _lambdaValue As Double
    Private PValue As Double
    Private _scaleParameter As Double
    Private _thresholdValue As Double
    Private _poissonSummaries() As PoissonModels.PoisSSSumType
    'Asymptotic Variables
    Private _improvementRatio As Double
    Private Offset As Double
    Private _plotKind As Integer
    'ROC Variables
    Private _startOffset As Double
    'Index Plot Variables
    Private LowerLimit2 As Double
    ''' <summary>
    ''' This pair is separate from LowerLimit and UpperLimit, so both sets of limits can be held at
    ''' the same time.
    ''' </summary>
    Private UpperLimit2 As Double
    Private _exportFileName As String
    'Constrained Simulation Variables
    Private _columnHeaders() As String
    ''' <summary>
    ''' This field is filled by InitializeRulers, which must run before any code reads the rulers.
    ''' </summary>
    Private _rulers() As ReportTypes.RulerType
    Private _ticksCount As Integer
    Private Ratio As Double
    Private Root As Double
    'Section Listing Variables
    Private _sectionCount As Integer
    Private _sections() As ReportTypes.SectionListType
    'Scatter Plot Variables
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _plotTitle As String
    Private _primaryPlotMaker As ReportTypes.ScatPlotMakeType
    Private _secondaryPlotMaker As ReportTypes.ScatPlotMakeType
    Private LowerBound As Double
    Private _colorIndex As Integer
    Private _writeTermSections As Integer
    'Residual Analysis Variables
    Private _logValues() As Double
    Private _orderIndices() As Integer
    Private _repeatSearch As Integer
    Private _secondTermEntered As Integer
    Private _layoutOptions As ReportTypes.AxisSettingsType
    'Linkage Variables
    Private TermIndex As Integer
    Private _footnoteText As String
    'Future Data Scoring Variables
    Private _factors() As Factors.FactorType
    Private _lowerConfidence() As Double
    'For Plotting
    Private _upperConfidence() As Double
    Private _valueCount As Integer

    'List Variables
    Private _valueTypes() As DataTypes.ValueType
    'Predict Variables
    Private Factor As Double
    'Chart Header
    Private _titleText As String
    Private _frequency As Double
    'Logistic Regression Variables
    Private _alternativeIndex As Integer
    Private _rowLabels() As String
    Private _columnLabels() As String
    Private _cellValues() As Object
    Private _blockIndices() As Integer
    Private _errorMessage As String
    'Ridge Kernel Regression Variables
    Private _stageCount As Integer
    Private _extraValues() As Object
    'Robust Regression Variables
    Private _cellValue As Double
    'Lasso Regression Variables
    Private _blockingFactors() As Factors.FactorType
    Private _pValues() As Double
    Private LowerLimit As Double
    Private UpperLimit As Double
    'Log Linear Variables
    Private _defaultValues() As Object
    'Pasting Variables
    Private _sourceName As String
    Private _interactionFactors() As Factors.FactorType


#End Region


    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' The current _rulers reference, which may still be Nothing, is handed over with the fixed
        ' argument 14. Whatever rulers the report gets depends entirely on SetStandardRulers.
        ReportPrinter.SetStandardRulers(_rulers, 14)
    End Sub

End Class
End Namespace
