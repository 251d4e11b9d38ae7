' Holds the private per-instance state of a regression report class as fields only: integer
' counters and indexes, double-precision statistics, unsized arrays, and records typed from other
' namespaces. Option Strict Off allows implicit narrowing conversions and late-bound member calls
' on the Object fields, while Option Explicit On still requires every variable to be declared.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4
	''' <summary>
	''' Numeric fields start at zero, and String fields start as Nothing until assigned.
	''' </summary>
	Dim ResultCode As Integer
	Dim Precision As Integer
	Dim RowLimit As Integer
	Dim Alpha As Double
	Dim Tolerance As Double
	Dim Threshold As Double
	Dim ScaleFactor As Double
	Dim Offset As Double
	''' <summary>
	''' An array declared with empty parentheses has no storage and stays Nothing until it is
	''' assigned or sized with ReDim, so reading an element before that raises an exception. VB
	''' upper bounds are inclusive: ReDim Coefficients(3) gives four elements, indexes 0 to 3.
	''' </summary>
	Dim Coefficients() As Double
	Dim Intercept As Double
	Dim Slope As Double
	Dim Residual As Double
	Dim TotalVariance As Double
	Dim OwnerPanel As FENBEFEN.PanelFrm
	Dim FirstRowFlag As Integer
	Dim RowIndexes() As Integer
	''' <summary>
	''' Under Option Strict Off, calls on an Object field are bound at run time, so a wrong member
	''' name fails only when that line executes.
	''' </summary>
	Dim State As Object
	Dim TotalSumSquares As Double
	Dim _document As ReportTypes.HeType
	Dim HeTypeOutput As ReportTypes.HeType
	Dim VariableIndex As Integer
	Dim ColumnIndex As Integer
	Dim CellCount As Integer
	Dim PairIndex As Integer
	Dim GroupIndex As Integer
	Dim PlotCellValues() As Object
	Dim ScatPlotInput As ReportTypes.ScatPlotInType
	Dim ScatPlotOutput As ReportTypes.ScatPlotInType
	Dim InnerIndex As Integer
	Dim SampleCount As Integer
	Dim TotalRows As Integer
	Dim _regression As Regression.LinRegType
	Dim RegressionResult As Regression.LinRegType
	Dim OutputLevel As Integer
	Dim BootstrapSettings As PoissonModels.LRBootType
	Dim BootstrapIterations As Integer
	Dim ResponseLabel As String
	Dim MatrixPrintSettings As MatrixPrinter.MatPrintType
	Dim ScaledValues() As Double
	Dim LagCount As Integer
	Dim StandardError As Double
	Dim PValue As Double
	Dim NormalityTest As Grid.NormTestType
	Dim NormalityTestAlt As Grid.NormTestType
	Dim TableRows As Integer
	Dim TableColumns As Integer
	Dim DegreesOfFreedom As Integer
	Dim MissingCount As Integer
	Dim DataColumnCount As Integer
	Dim RangeDescriptors() As ReportTypes.CellRecord
	Dim MeanValue As Double
	Dim CountAbove As Integer
	Dim MaxValue As Double
	Dim RowLabel As String
	Dim MinValue As Double
	Dim CurrentRow As Regression.RowData
	Dim RowWeight As Double
	Dim RowResponse As Double
	Dim PredictorValues() As Double
	Dim RegressionKind As ClusterModel.RegressionType
	Dim Residuals() As Double
	Dim ResidualSum As Double
	Dim Leverage As Double
	Dim CrossProduct As Double
	Dim CurrentRowIndex As Integer
	Dim VariableNames() As String
	Dim OutputNames() As String
	Dim Confidence As Double
	Dim CategoryLabels() As String
	Dim CategoryCount As Integer
	Dim _rulers() As ReportTypes.RulerType
	Dim UpperBound As Double
	Dim LowerBound As Double
	Dim StepSize As Double
	Dim _sectionCount As Integer
	Dim _sectionLists() As ReportTypes.SectionListType
    Dim ScaledDelta As Double
    Dim WeightedSum As Double
	Dim SplineParams As ScatterPlots.SpInParmsType
	Dim PlotTitle As String
	Dim ScatterPlotBuilder As ReportTypes.ScatPlotMakeType
    Dim ScaleOffset As Double
	Dim SumSquares As Double
	Dim WeightVector() As Double
	Dim ColumnHeaders() As String
	Dim EquationTerms As Integer
	Dim InvariantSum As Double
	Dim PreviousSumWeights As Double
	Dim DeltaMean As Double
	Dim IterationCount As Integer
	Dim TextCellSettings As ReportTypes.AxisSettingsType
	Dim ExportPath As String
    Dim ExportFormat As String
	Dim CachedSelection As Object
	Dim PendingCount As Integer
	Dim Factors() As Global.Reporting.Factors.FactorType
	Dim FrequencyWeights() As Double
	Dim ErrorMessage As String
	Dim RowWeightProduct As Double
	Dim RowsProcessed As Integer
	Dim GroupLabels() As String
	Dim SeriesNames() As String
	Dim AxisLabels() As String
	Dim XValues() As Double
	Dim MeanVector() As Double
	''' <summary>
	''' Each element of an Object array can hold a value of any type, and numeric elements are
	''' boxed.
	''' </summary>
	Dim RawData() As Object
	Dim SourceName As String
	''' <summary>
	''' This two-dimensional array is Nothing until it is created with both bounds. For example,
	''' ReDim CrossProductMatrix(2, 2) gives a 3 by 3 grid of zeros.
	''' </summary>
	Dim CrossProductMatrix As Double(,)
	Dim RowLabelsData() As Object
	Dim YValues() As Double
	Dim PlotPoints() As ScatterPlots.PlotArrayType
	Dim YVector() As Double
	Dim SelectedItem As Object
	Dim CellValues() As Object
	Dim StatusText As String
	Dim PlotGroupCount As Integer
End Class
End Namespace
