' Declares the private instance state of the ReportBuilder14 partial class: page and layout
' counters, regression statistics such as degrees of freedom, F ratios, p-values and R-squared
' change, diagnostic cutoffs, table and scatter-plot inputs, and report text.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

    ''' <summary>
    ''' Declared As Object, so it can hold a value of any type, with value types boxed when stored.
    ''' </summary>
    Private _pendingResult As Object
    ''' <summary>
    ''' The Integer and Double fields start at zero until assigned, so any division by one of them
    ''' needs a prior assignment.
    ''' </summary>
    Private RowsPerPage As Integer
    Private _columnIndex As Integer
    Private _columnCount As Integer
    Private _highLeverageCutoff As Double
    Private DoubleSpaced As Integer
    Private _dataLabel As String
    Private _groupIndex As Integer
    Private _fontSize As Integer
    Private _termDf As Double
    Private _modelDf As Double
    Private _numeratorDf As Double
    Private _incrementDf As Double
    Private _dfeValue As Double
    Private _denominatorDf As Double
    Private _errorDf As Double
    ''' <summary>
    ''' A two-dimensional array that stays Nothing until it is created, so indexing it first throws
    ''' NullReferenceException.
    ''' </summary>
    Private _matrixValues As Double(,)
    Private _dffitsCutoff As Double
    Private ReportKind As Integer
    Private _fCritical As Double
    Private _termPValue As Double
    Private _termFRatio As Double
    Private _panel As FENBEFEN.PanelFrm
    Private _valueKind As DataTypes.ValueType
    Private _baseline As Double
    ''' <summary>
    ''' This and the other one-dimensional array fields start as Nothing, and reading Length or an
    ''' element before assignment fails the same way.
    ''' </summary>
    Private _rowOrder As Integer()
    Private _leverageCutoff As Double
    Private _document As ReportTypes.HeType
    Private _columnOrder As Integer()
    Private _repeatCount As Integer
    Private _titleText As String
    Private _rowIndex As Integer
    Private _rowIndex2 As Integer
    Private _termMapped As Integer
    Private _legendPosition As Integer
    Private _primaryScatterInput As ReportTypes.ScatPlotInType
    Private _secondaryScatterInput As ReportTypes.ScatPlotInType
    Private _gridRows As Integer
    Private _gridColumns As Integer
    Private RowCount As Integer
    Private _labelCount As Integer
    Private _startIndex As Integer
    Private CurrentAlpha As Integer
    Private _stepSize As Integer
    Private _sheetRow As Integer
    Private _linesOnPage As Integer
    Private _laggedResiduals As Double()
    Private _model As BootSettings.MRType
    ''' <summary>
    ''' Second two-dimensional Double array, separate from _matrixValues, with the same Nothing
    ''' default.
    ''' </summary>
    Private ResultTable As Double(,)
    Private MaxRatio As Double
    Private _betaText As String
    Private _mixedSubModel As CategoryModels.MRSubMDLType
    Private _termMeanSquare As Double
    Private Table As MatrixPrinter.MatPrintType
    Private _printWidth As Integer
    Private PictureCount As Integer
    Private _labelWidth As Integer
    Private _pictureCount As Integer
    Private _pageNumber As Integer
    Private _totalPages As Integer
    Private _annotationItems As ReportTypes.CellRecord()
    Private _headerText As String
    Private _footerText As String
    Private _captionText As String
    Private _obsType As PoissonModels.MLObsType
    ''' <summary>
    ''' Object array, so each element can hold a different type, for example a String beside a boxed
    ''' Double.
    ''' </summary>
    Private _rowValues As Object()
    Private _partialF As Double
    Private _partialPValue As Double
    Private _incrementF As Double
    Private _incrementPValue As Double
    Private _degreesOfFreedom As Integer
    Private _power As Double
    Private _groupSizes As Integer()
    Private _groupLabel As String
    Private _pValue As Double
    Private _sectionIndex2 As Integer
    Private _varPointer As Integer
    Private _termRSquared As Double
    Private _chiSquare As Double
    Private _currentRow As PoissonModels.ObservationRecord
    Private _rightAnchor As PoissonModels.ObservationRecord
    Private _regressionKind As ClusterModel.RegressionType
    Private _previousActual As Double
    Private _previousResidual As Double
    Private _r2Change As Double
    Private _variableNames As String()
    Private _responseNames As String()
    Private _residualCutoff As Double
    Private SectionTitles As String()
    Private _observationCount As Integer
    Private _rulers As ReportTypes.RulerType()
    Private _rulerCount As Integer
    Private _sectionIndices As Integer()
    Private _sumSquaredResiduals As Double
    Private _sectionIndex As Integer
    Private _sectionLists As ReportTypes.SectionListType()
    Private _sumSquaredDifferences As Double
    Private _scatterPlots As ScatterPlots.ScatterPlotType()
    Private _scatterTitle As String
    Private _scatterPlotFactory As ReportTypes.ScatPlotMakeType
    Private _termSumOfSquares As Double
    Private _selectedSection As Integer
    Private _startPosition As Double
    Private TotalEvents As Double
    Private CumulativePercent As Double
    Private TopHeaders As String()
    Private _textLineLayout As ScatterPlots.TextLineStructure
    Private _columnHeaders As String()
    Private SideHeaders As String()
    Private RowNumbers As String()
    Private _reportOptions As ReportTypes.AxisSettingsType
    Private LineText As String
    Private ClassText As String
    ''' <summary>
    ''' These three fields are Object rather than String, so they can take non-text values as well.
    ''' </summary>
    Private _statisticText As Object
    Private _probabilityText As Object
    Private _correlationLimitText As Object
    Private _updateCount As Integer
    Private _decisionIndex As Integer
    Private _groupLabels As String()
    Private Footnotes As String()
    Private _pendingItems As Object()
    Private _statusMessage As String
    Private _stateSnapshots As Object()
    Private _logFileName As String
    Private _retryCount As Integer
    ''' <summary>
    ''' Boolean field that starts as False until set.
    ''' </summary>
    Private _includeFitStats As Boolean

End Class
End Namespace
