' Declares the private instance fields of the sealed, Friend-scoped class ReportBuilder22 in the
' Reporting namespace, and nothing else. No field has an initializer, so every Integer and Double
' field starts at zero and every String, array and Object field starts as Nothing until some
' member of the class assigns it. The imported namespaces cover numerics and statistics, charting,
' spreadsheet cells, SQL client access, drawing, printing and text-control document output.
Imports Extreme.Numerics
Imports Extreme.Statistics
Imports Extreme.Statistics.Distributions
Imports Extreme.Statistics.Multivariate
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.GraphicsCore
Imports RENLEVO
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports System.Math
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Drawing.Printing
Imports TXTextControl
Imports TXTextControl.DocumentTarget


Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22



#Region "Temp Variables"

    ''' <summary>
    ''' Declared As Object, so any value may be stored here; a value type assigned to it is boxed
    ''' and must be converted back before it is used as a number.
    ''' </summary>
    Private _userData As Object
    Private RowSpacing As Integer
    Private ColumnIndex As Integer

    Private InnerIndex As Integer
    Private _leverageCutoff As Double
    Private BlankSpan As Integer
    Private _alphaMarker As String

    Private _pageWidth As Integer


    Private _pageHeight As Integer
    Private _termDf As Double
    Private _modelDf As Double


    Private _sectionDfA As Double
    Private _sectionDfB As Double
    Private _errorDf As Double
    Private _residualDfA As Double
    Private _residualDfB As Double

    ''' <summary>
    ''' A rectangular two-dimensional array that starts as Nothing; it must be created, for example
    ''' with ReDim, before any element is read or written, or the access throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _coefficientMatrix As Double(,)

    Private _dffitsCutoff As Double

    ''' <summary>
    ''' Integer fields such as this start at zero, so zero is the value any code reading it sees
    ''' before it is first assigned.
    ''' </summary>
    Private ReportMode As Integer

    Private _criticalF As Double
    Private _termProbability As Double

    Private _termF As Double

    Private _panelForm As FENBEFEN.PanelFrm

    Private _valueSelection As DataTypes.ValueType

    Private _scaleFactor As Double

    Private _selectedColumns As Integer()

    Private _weightValue As Double

    Private _document As ReportTypes.HeType


    ''' <summary>
    ''' Integer arrays like this one start as Nothing, so reading Length or an element needs the
    ''' array assigned first.
    ''' </summary>
    Private _excludedRows As Integer()

    Private _randomSeed As Integer
    Private _fileName As String


    Private _bootstrapReps As Integer
    Private _lineStyleIndex As Integer
    Private _primaryScatterInput As ReportTypes.ScatPlotInType
    Private _secondaryScatterInput As ReportTypes.ScatPlotInType

    Private _xColumnIndex As Integer

    Private _yColumnIndex As Integer

    Private ActiveCount As Integer
    Private _columnValue As Integer

    Private _columnIndex As Integer
    Private _columnOffset As Integer
    Private _displayMode As Integer

    Private _residualValues As Double()
    Private Results As BootSettings.MRType
    Private AlternateResults As BootSettings.MRType
    Private ResultTable As Double(,)

    Private _confidenceLevel As Double
    Private _reportHeader As String

    Private _primarySubModel As CategoryModels.MRSubMDLType
    Private _secondarySubModel As CategoryModels.MRSubMDLType

    Private _termMeanSquare As Double
    Private PrintFormat As MatrixPrinter.MatPrintType

    Private _printPrecision As Integer
    Private PictureCount As Integer
    Private ColumnOffset As Integer
    Private _rowsPerPage As Integer
    Private _tableFontSize As Integer

    Private _columnWidth As Integer
    Private _controlItems As ReportTypes.CellRecord()

    Private _dataSourcePath As String
    Private _exportFolder As String
    Private _templateName As String

    Private _mlObservations As PoissonModels.MLObsType
    Private _rowValues As Object()
    Private _effectA As Double
    Private _effectB As Double
    Private _effectC As Double
    Private _effectD As Double

    Private _maxIterations As Integer

    Private _power As Double
    Private _bootstrapIndices As Integer()
    Private _groupLabel As String
    Private _pivotThreshold As Double
    Private SectionCounter As Integer
    Private MappedIndex As Integer
    Private _termShare As Double
    Private _upperBound As Double
    Private _currentObservation As PoissonModels.ObservationRecord
    Private _secondaryCurve As PoissonModels.ObservationRecord

    Private _regressionSettings As ClusterModel.RegressionType

    Private _previousX As Double

    Private _previousResidual As Double
    Private _correlationValue As Double

    ''' <summary>
    ''' Both string arrays start as Nothing, and Nothing differs from an empty array: Length returns
    ''' zero on an empty array but throws on Nothing.
    ''' </summary>
    Private _columnNames As String()
    Private _rowNames As String()

    Private _standardError As Double

    Private Labels As String()

    Private _factorCount As Integer

    Private _rulers As ReportTypes.RulerType()
    Private _lineCount As Integer

    Private _pageBreaks As Integer()
    Private _dwDenominator As Double
    Private _sectionCount As Integer

    Private _sections As ReportTypes.SectionListType()

    Private _dwNumerator As Double
    Private _scatterPlots As ScatterPlots.ScatterPlotType()

    Private _chartTitle As String
    Private _scatterPlotMaker As ReportTypes.ScatPlotMakeType
    Private _termSumOfSquares As Double
    Private _histogramWidth As Integer

    Private EvTotal As Double
    Private _axisLabelSize As Double
    Private _cumulativePercent As Double

    Private _topHeaders As String()

    Private _textLayout As ScatterPlots.TextLineStructure

    Private LabelNames As String()
    Private SecondaryLabels As String()
    Private RowLabels As String()

    Private _outlierOptions As ReportTypes.AxisSettingsType

    Private LineText As String
    Private TypeText As String

    ''' <summary>
    ''' These three Object fields share the default of Nothing, so an Is Nothing check tells whether
    ''' each has been set.
    ''' </summary>
    Private _cachedResult As Object
    Private _lastResult As Object
    Private _pendingResult As Object

    Private _minimumRowCount As Integer
    ''' <summary>
    ''' This field is an Integer, unlike the Double _leverageCutoff, so it cannot hold a fractional
    ''' value.
    ''' </summary>
    Private _alphaLevel2 As Integer

    Private _groupNames As String()
    Private Headers As String()

    Private _cellValues As Object()

    Private _errorMessage As String

    Private _resultValues As Object()
    Private _statusMessage As String
    ''' <summary>
    ''' Because this Integer defaults to zero, which is also a valid first array index, its value
    ''' alone cannot show whether it was ever assigned.
    ''' </summary>
    Private _selectionIndex As Integer

#End Region


End Class
End Namespace
