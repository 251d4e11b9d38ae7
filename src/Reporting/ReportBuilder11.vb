' Holds the private state of one class as fields: counters, Double statistics, strings, arrays and
' records. Every member of the class can read and write these fields, so values set in one call
' remain available to later calls on the same instance.
Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder11

#Region "Class Level Variable Declarations for: Mtable.vb"

    ''' <summary>
    ''' Starts as Nothing and can hold a value of any type, so code that reads it must convert it to
    ''' a concrete type before use.
    ''' </summary>
    Private _tag As Object

    ''' <summary>
    ''' Like every Integer field here, this starts at 0 when the instance is created, so a read
    ''' before any assignment sees zero.
    ''' </summary>
    Private _rowStep As Integer

    Private _auxColumn As Integer
    Private _innerIndex As Integer
    Private _highLeverageCutoff As Double

    Private _zeroIndex As Integer

    ''' <summary>
    ''' Starts as Nothing. Calling a String instance method on it before it is assigned throws
    ''' NullReferenceException.
    ''' </summary>
    Private BetaNote As String

    Private _pageIndex As Integer

    Private _categoryCount As Integer

    ''' <summary>
    ''' The Double fields in this group start at 0.0, so a read before assignment sees zero rather
    ''' than an error.
    ''' </summary>
    Private _termDf As Double
    Private _maximumX As Double
    Private _minimumY As Double
    Private _maximumY As Double
    Private _dfeValue As Double
    Private _residualDf As Double
    Private _errorDf As Double

    ''' <summary>
    ''' Declared without bounds, so it is Nothing until assigned or ReDim'd, and indexing it before
    ''' then throws. Each of its two dimensions has its own upper bound, which GetUpperBound(0) and
    ''' GetUpperBound(1) report.
    ''' </summary>
    Private _dataMatrix As Double(,)
    Private _dfFitsCutoff As Double

    Private _analysisMode As Integer
    Private _criticalValue As Double
    Private _fProbability As Double
    Private _fRatio As Double

    Private _panel As FENBEFEN.PanelFrm

    Private _valueInfo As DataTypes.ValueType

    Private _cooksDistanceCutoff As Double
    ''' <summary>
    ''' This and the other unsized arrays in this block start as Nothing, so code must allocate them
    ''' before reading their Length or any element.
    ''' </summary>
    Private _selectedIndices As Integer()
    Private _leverageCutoff As Double

    Private _header As ReportTypes.HeType
    Private _groupIndices As Integer()
    Private _seriesCount As Integer

    Private _fileName As String
    Private _rowIndex As Integer
    Private _rowIndex2 As Integer
    Private _termFound As Integer
    Private _bottomMargin As Integer

    Private _inputPlot As ReportTypes.ScatPlotInType
    Private _outputPlot As ReportTypes.ScatPlotInType
    Private _pointSize As Integer

    Private _lineWidth As Integer
    Private _matrixRows As Integer

    Private _coefficientIndex As Integer
    Private _columnIndex As Integer
    Private _columnIndex2 As Integer
    Private _rowOffset As Integer
    Private _columnOffset As Integer
    Private _lineCount As Integer

    Private _valueSeries As Double()
    Private _regressionResult As BootSettings.MRType

    Private _outputTable As Double(,)

    Private _intercept As Double
    Private CurrentLabel As String
    Private _subModel As CategoryModels.MRSubMDLType
    Private _termMeanSquare As Double

    Private _matrixPrint As MatrixPrinter.MatPrintType

    Private _printWidth As Integer
    Private _pictureCount As Integer
    Private Offset As Integer
    Private _firstSection As Integer
    Private _selectedColumn As Integer
    Private _maxIterations As Integer

    Private _gridCells As ReportTypes.CellRecord()

    Private _headerText As String
    Private _footerText As String
    Private _labelText As String
    Private _observations As PoissonModels.MLObsType
    ''' <summary>
    ''' Once allocated, each element stays Nothing until it is set, because Object elements have no
    ''' other default.
    ''' </summary>
    Private _rowValues As Object()
    Private _partialF As Double
    Private _partialPValue As Double
    Private _rSquareF As Double
    Private _rSquarePValue As Double
    Private _sampleSize As Integer

    Private BetaValue As Double

    Private _rankIndices As Integer()
    Private _captionText As String

    Private _pressResidual As Double

    Private _iterationCount As Integer
    Private _auxRow As Integer
    Private _meanSquare As Double
    Private _previousR2 As Double
    Private _currentRecord As PoissonModels.ObservationRecord
    Private _secondarySeries As PoissonModels.ObservationRecord

    Private _regressionOptions As ClusterModel.RegressionType
    Private _previousPredicted As Double
    Private _previousResidual As Double
    Private _r2Delta As Double
    Private _columnNames As String()
    Private _rowNames As String()
    Private _residualCutoff As Double
    Private _labels2 As String()

    Private _frameKind As Integer

    Private _rulers As ReportTypes.RulerType()
    Private _rulerIndex As Integer
    Private _sortedIndices As Integer()

    Private _residualSquareSum As Double
    Private _sectionIndex As Integer
    ''' <summary>
    ''' A ReDim without Preserve on this array discards its existing entries. Code that grows the
    ''' array while keeping its contents needs ReDim Preserve, which can change only the last
    ''' dimension.
    ''' </summary>
    Private _sections As ReportTypes.SectionListType()
    Private _residualDifferenceSquareSum As Double
    Private _scatterPlots As ScatterPlots.ScatterPlotType()
    Private _plotTitle As String
    Private _plotBuilder As ReportTypes.ScatPlotMakeType
    Private _termSumOfSquares As Double
    Private _gridRows As Integer
    Private _evidenceSum As Double
    Private _eigenvalueSum As Double
    Private _cumulativePercent As Double
    Private _lines As String()
    Private _textLayout As ScatterPlots.TextLineStructure
    Private _labels As String()
    Private _columnLabels As String()
    Private _indexLabels As String()
    Private _plotStyle As ReportTypes.AxisSettingsType

    Private StatusText As String
    Private _clTypeText As String
    Private ScratchValue As Object
    Private ScratchTag As Object
    Private _residualText As Object
    Private _errorCode As Integer
    Private AlphaChoice As Integer
    Private _outputNames As String()
    Private _footnotes As String()
    Private _dataRows As Object()
    Private _exportName As String
    Private _cellValues As Object()
    Private _exportFolder As String
    ''' <summary>
    ''' Starts at 0 like the other Integer fields, so a read before any assignment sees zero.
    ''' </summary>
    Private _revision As Integer

#End Region

End Class
End Namespace
