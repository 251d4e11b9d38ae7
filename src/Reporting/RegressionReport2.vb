' Holds the private state of a sealed class that is visible only inside its assembly: counters,
' indexes, running sums, text fields, arrays and records of report and model types. The
' constructor assigns nothing, so every field starts at its language default. Numbers start at
' zero, and strings, arrays and object references start at Nothing. Because every field is
' Private, only code of this class can change these values.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport2
    ''' <summary>
    ''' Declared As Object, so any value can be stored here and member access on it is late bound.
    ''' </summary>
    Private _cachedObject As Object
    Private _zeroIndex As Integer
    Private _betaSignificance As String
    Private _columnCount As Integer
    Private _sectionIndex As Integer
    Private _savedNax As Double
    Private _savedDfError As Double
    ''' <summary>
    ''' This two-dimensional array has no bounds, so it stays Nothing until a ReDim or an assignment
    ''' sizes it. Indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private _dfBetasMatrix(,) As Double
    Private _probabilityValue As Double
    Private _panelForm As FENBEFEN.PanelFrm
    Private _valueInfo As DataTypes.ValueType
    Private _pendingStatistic As Double
    ''' <summary>
    ''' Like every array declared here without bounds, this starts as Nothing and must be allocated
    ''' before use.
    ''' </summary>
    Private _rowFlagArray() As Integer
    Private _printTarget As ReportTypes.HeType
    Private _colIndexes() As Integer
    Private _currentLabel As String
    Private _currentIndex As Integer
    Private _betaIndex As Integer
    Private _scatterInputA As ReportTypes.ScatPlotInType
    Private _scatterInputB As ReportTypes.ScatPlotInType
    Private _innerIndex As Integer
    Private _rowIndex As Integer
    Private _printedCount As Integer
    Private _rowUsedValue As Integer
    Private _lineCount As Integer
    Private _lagResiduals() As Double
    Private _analysis As BootSettings.MRType
    Private _betaLabel As String
    Private _subModel As CategoryModels.MRSubMDLType
    Private _matrixPrinter As MatrixPrinter.MatPrintType
    Private _sectionCount As Integer
    Private _lagCount As Integer
    Private _maxLag As Integer
    Private _optionItems() As ReportTypes.CellRecord
    Private _warningText As String
    Private _errorText As String
    Private _notesText As String
    Private _observationData As PoissonModels.MLObsType
    Private _rowValues() As Object
    Private _groupIndexes() As Integer
    Private _reportTitle As String
    Private _currentRow As PoissonModels.ObservationRecord
    Private _previousRow As PoissonModels.ObservationRecord
    Private _regressionResult As ClusterModel.RegressionType
    Private _previousXValue As Double
    Private _previousYValue As Double
    Private _labelArrayA() As String
    Private _labelArrayB() As String
    Private _messageTexts() As String
    Private _variantMode As Integer
    Private _rulers() As ReportTypes.RulerType
    Private _sectionIds() As Integer
    ''' <summary>
    ''' These Double sums start at 0.0 when the object is created, and the constructor never resets
    ''' them.
    ''' </summary>
    Private _sumSquaredResiduals As Double
    Private _sumSquaresLag0 As Double
    Private _sumSquaresLag1 As Double
    Private _sectionNumber As Integer
    Private _sectionList() As ReportTypes.SectionListType
    Private _sumSquaredDiffs As Double
    Private _sumSquaredDiffs0 As Double
    Private _sumSquaredDiffs1 As Double
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _plotTitle As String
    Private _scatterMaker As ReportTypes.ScatPlotMakeType
    Private _plotCount As Integer
    Private _textLines As ScatterPlots.TextLineStructure
    Private _pageWriter As ReportTypes.AxisSettingsType
    Private _statusText As String
    ''' <summary>
    ''' Typed As Object rather than String, so the stored title may hold any value.
    ''' </summary>
    Private _lagTitle As Object
    Private _pageNumber As Integer
    Private _headerTexts() As String
    Private _footerTexts() As String
    Private _tableCells() As Object
    Private _tableHeader As String
    Private _rowCells() As Object
    Private _lastText As String
    Private _lineIndex As Integer
    Private _valueInfoB As DataTypes.ValueType

    ''' <summary>
    ''' The constructor is empty, so all fields keep their default values until other code of this
    ''' class sets them.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
