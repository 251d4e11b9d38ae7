' Declares the private state of the partial PlotReportWriter class as fields only, which the
' class's methods share between calls. Each field starts at its type's default of zero, False or
' Nothing until it is assigned.
Namespace Reporting
Partial NotInheritable Class PlotReportWriter
    Private _groupLabelShown As Integer
    Private _forestPlotIndex As Integer
    Private _panelForm As FENBEFEN.PanelFrm
    Private _groupIndex As Integer
    Private _caption As String
    ''' <summary>
    ''' This array is declared without a size, so it stays Nothing until a ReDim or an assignment.
    ''' Indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private _groupCounts() As Integer
    Private _groupLabels() As String
    Private _sectionCount As Integer

    Private _useFixedLayout As Boolean

    'Options for Scatter Plot command and Frontier commands

    Private _headerFormat As ReportTypes.HeType
    Private _rowCursor As Integer
    ''' <summary>
    ''' This is typed Integer rather than Boolean, so it can hold more than two values. Comparisons
    ''' should test the value itself.
    ''' </summary>
    Private _isPooledMode As Integer
    Private _scatterInputA As ReportTypes.ScatPlotInType
    Private _scatterInputB As ReportTypes.ScatPlotInType
    Private _scatterInputC As ReportTypes.ScatPlotInType


    Private _forestSpecIndex As Integer
    Private _plotIndex As Integer
    Private _rowsInBlock As Integer
    Private _rowNumber As Integer
    Private _groupNumber As Integer
    Private _reservedIndex As Integer
    Private _reservedCount As Integer
    Private _reservedOffset As Integer
    Private _pageRowCount As Integer

    Private SessionConfig As ModelTypes2.ExperimentSettings
    Private _annotations() As ModelTypes2.ProbeRecord
    Private _sectionItems() As ModelTypes2.ChipResult

    Private _variableCount As Integer
    Private _metaFileIndex As Integer

    Private _axisSettings() As ReportTypes.CellRecord
    Private _columnNumber As Integer
    Private _forestSubType As FENBEFEN.Enums._ForestSubType
    Private _forestMode As Integer
    Private _zValues() As Double
    Private _headerLabels() As String
    Private _sectionNames() As String
    ''' <summary>
    ''' VB gives the upper bound here, so this array holds four rulers at indices 0 to 3, allocated
    ''' up front.
    ''' </summary>
    Private _rulerSpecs(3) As ReportTypes.RulerType
    Private _scatterSpecIndex As Integer
    Private _sectionListIndex As Integer
    ''' <summary>
    ''' The upper bound is 1, so this array has two entries at indices 0 and 1.
    ''' </summary>
    Private _sectionLists(1) As ReportTypes.SectionListType
    Private _columnOrder() As Integer
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _outputFileName As String
    Private _scatterMaker As ReportTypes.ScatPlotMakeType
    Private _sectionStarted As Integer

    Private _plotOptions As ReportTypes.AxisSettingsType
    Private _groupHeading As String
    Private _varName As String
    Private _firstRowLabel As String
    Private _secondRowLabel As String
    Private _altLabel As String
    Private _thirdRowLabel As String
    ''' <summary>
    ''' This is typed Object, so it can hold any value, including an array. Reading it needs a cast
    ''' or late binding.
    ''' </summary>
    Private _plotArguments As Object
    Private _factors() As Factors.FactorType
    Private _standardError As Double
    ''' <summary>
    ''' The upper bound is 4, so this array holds five names at indices 0 to 4.
    ''' </summary>
    Private _metaFileNames(4) As String
    ''' <summary>
    ''' This starts as Nothing, not as an empty array, until it is assigned.
    ''' </summary>
    Private _pendingArguments As Object()
    Private _lastLabel As String
    Private _weights As Double()
    Private _extraArguments As Object()
    Private _titleText As String
    Private _defaultWeight As Double
    Private _footerText As String

End Class
End Namespace
