' Declares the private instance state of the CurveFitter class in the Reporting namespace. The
' class is Friend, so only code in the same assembly can use it, and NotInheritable, so no class
' can derive from it. Because it is Partial, every part of its declaration shares these fields.
' Each instance keeps its own copy, and values persist between calls on that instance until
' something overwrites them.
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter
    ''' <summary>
    ''' Integer and Double fields start at 0 when an instance is created. A counter or accumulator
    ''' here will still hold whatever the previous run on the same instance left in it unless it is
    ''' reset before reuse.
    ''' </summary>
    Private NumPairs As Integer
    Private GradientStep As Double
    Private SavedParam As Double
    ''' <summary>
    ''' Arrays declared with empty parentheses, like this one, are Nothing until something allocates
    ''' them with ReDim or assigns them an array. Indexing one before that throws
    ''' NullReferenceException.
    ''' </summary>
    Private TitleLines() As String
    Private ParamLabels() As String
    Private FitMode As Integer
    Private LastCoefIndex As Integer
    Private FitSettings As FitModels.CFitType
    ''' <summary>
    ''' As Object, this field can hold a value of any type. Value types stored in it are boxed, and
    ''' members used on it are resolved at run time rather than at compile time.
    ''' </summary>
    Private ScratchObject As Object
    ''' <summary>
    ''' String fields start as Nothing, not as a zero-length string. Calling a String method such as
    ''' Length or Trim on one before it is assigned throws NullReferenceException.
    ''' </summary>
    Private ConfidenceLabel As String
    Private ResidualSum As Double
    Private ParamsAtBound As Integer
    ''' <summary>
    ''' The (,) declares a two-dimensional array with no bounds yet. It stays Nothing until
    ''' something dimensions it, for example ReDim CovarianceMatrix(n, n), which gives indices 0
    ''' through n on each axis.
    ''' </summary>
    Private CovarianceMatrix(,) As Double
    Private PrevLabel As String
    Private CurrentLabel As String
    Private PrintMode As Integer
    Private RowCounter As Integer
    Private EquationHeader As String
    Private StepSize As Double
    Private DegreesFree As Double
    Private NumberFormat As String
    Private FormatLow As String
    Private FormatHigh As String
    Private FormatValueB As String
    Private FormatDiff As String
    Private FormatSpan As String
    Private RsqFormat As String
    Private PctFormat As String
    Private WaveLabel As String
    Private PhaseLabel As String
    Private SsFormat As String
    Private MeanFormat As String
    Private ParamStart() As Double
    Private FuncDataTypes() As FitModels.FuncDataType
    Private ChartCount As Integer
    Private ErrorMessage As String
    Private StatusCode As Integer
    ''' <summary>
    ''' A reference to a form-typed object. It is Nothing until assigned, so member access through
    ''' it needs an assignment first.
    ''' </summary>
    Private OwnerPanel As FENBEFEN.PanelFrm
    ''' <summary>
    ''' VB array bounds give the highest index, so this array is allocated at construction with 19
    ''' slots, indices 0 through 18, all initially Nothing.
    ''' </summary>
    Private ModelNames(18) As String
    Private DirectionalDerivative As Double
    Private SectionCount As Integer
    Private TableFormat As ReportTypes.HeType
    Private LoopIndex As Integer
    Private NextIndex As Integer
    Private MinStep As Double
    Private IterCount As Integer
    Private ObsCountA As Integer
    Private TrendIndex As Integer
    Private RowDiagIndex As Integer
    Private FlatIndexTemp As Integer
    Private PivotIndex As Integer
    Private ParamCountN As Integer
    Private LastObsIndex As Integer
    Private CoefCountTotal As Integer
    Private TempIndexA As Integer
    Private IterationCounter As Integer
    Private ParamLoop As Integer
    Private ParamLoopPrev As Integer
    Private BoundLoop As Integer
    Private GradientPrev() As Double
    Private InnerLoop As Integer
    Private PrevParamIndex As Integer
    Private PivotSource As Integer
    Private FlagCount As Integer
    Private ObsLoop As Integer
    Private TriangleIndex As Integer
    Private DiagIndex As Integer
    Private LambdaDamp As Double
    Private LambdaUp As Double
    Private LambdaDown As Double
    Private CoordX As Double
    Private SectionFlag As Integer
    Private SectionIndex As Integer
    Private LogDiffA As Double
    Private LogNumA As Double
    Private BoundLower() As Double
    Private RowCount As Integer
    Private ColumnCount As Integer
    Private MaxIterations As Integer
    Private FinalReport As String
    Private SsRegression As Double
    Private ModelTypeCode As Integer
    Private SsResidualRem As Double
    Private PrintWidth As Integer
    Private MatrixPrintMode As MatrixPrinter.MatPrintType
    Private ValidCount As Integer
    Private WeightSum As Double
    Private PermIndex As Integer
    Private FdStep As Integer
    Private BetaText As String
    Private PointsUsed As Integer
    ''' <summary>
    ''' The explicit initializer sets the same value an Integer field would receive by default. It
    ''' runs each time an instance is constructed.
    ''' </summary>
    Private ParamTotal As Integer = 0
    Private MarkerIndex As Integer
    Private CharCountA As Integer
    Private ParamCountM As Integer
    Private ParamCountPlus As Integer
    Private TableRows() As ReportTypes.CellRecord
    Private ColumnOrder() As Integer
    Private Epsilon As Double
    Private DeltaVector() As Double
    Private ProgressA As Integer
    Private ProgressB As Integer
    Private PowerTerm As Double
    Private ObsValue As Double
    Private ObsWeight As Double
    Private WeightVector() As Double
    Private TailValue As Double
    Private ObservedValues() As Double
    Private PrevObserved As Double
    Private ObsIndex As Integer
    Private SectionIndexLoop As Integer
    Private SectionNames() As String
    ''' <summary>
    ''' Allocated at construction with 11 elements, indices 0 through 10. Each element starts with
    ''' the default value of its element type.
    ''' </summary>
    Private RulerTypes(10) As ReportTypes.RulerType
    Private NormLambda As Double
    Private WeightTemp As Double
    Private AbsDiff As Double
    Private ParamDiff As Double
    Private ZeroCount As Integer
    Private LowerBoundary As Double
    Private SectionRowCount As Integer
    ''' <summary>
    ''' Holds two elements, indices 0 and 1. Code that needs more must ReDim Preserve it, or the
    ''' extra index throws IndexOutOfRangeException.
    ''' </summary>
    Private SectionList(1) As ReportTypes.SectionListType
    Private ColsA As Integer
    Private ColsB As Integer
    Private ColsC As Integer
    Private RestartFlag As Integer
    Private MinRows As Integer
    Private MaxRows As Integer
    Private FlagPlot As Integer
    Private SeriesCount As Integer
    Private SeriesIndex As Integer
    Private PlotLoop As Integer
    Private PlotCounter As Integer
    Private PlotFlag As Integer
    Private LabelIndex As Integer
    Private LabelCount As Integer
    Private ScatterValue As Double
    Private ScatterPlots() As ScatterPlots.ScatterPlotType
    Private ScatterTitle As String
    Private ScatterMakeMode As ReportTypes.ScatPlotMakeType
    Private GradientVector() As Double
    Private ScaledVector() As Double
    Private StepCandidate As Double
    Private InitialStep As Double
    Private LoopStart As Integer
    Private BoundCount As Integer
    Private FixedCount As Integer
    Private NonFixedCount As Integer
    Private SaveIndex As Integer
    Private ResetIndex As Integer
    Private CheckIndex As Integer
    Private SumWeights As Double
    Private TempValue As Double
    Private DirectionVector() As Double
    Private DeltaCoef As Double
    Private HeaderFlag As Integer
    Private TotalSsResid As Double
    Private ParamSetType As ReportTypes.AxisSettingsType
    Private EstimatedError As Double
    Private DataMean As Double
    Private UpperBound() As Double
    Private ScaleFactor As Double
    Private LastRow As Integer
    Private RowMap() As Integer
    Private ValueTypes() As DataTypes.ValueType
    ''' <summary>
    ''' Five slots, indices 0 through 4. Each slot is Nothing until a title is stored in it.
    ''' </summary>
    Private ColumnTitles(4) As String
    Private PivotVector() As Double
    Private CurrentY As Double
    Private CurrentYMinus As Double
    Private SigmaEst As Double
    Private SlopeEst As Double
    Private CellValuesA() As Object
    Private CellValuesB() As Object
    ''' <summary>
    ''' Like CovarianceMatrix, this is an unallocated two-dimensional Double array. Its size is
    ''' fixed only when ReDim runs, and a plain ReDim resets every element to 0.
    ''' </summary>
    Private HessianMatrix(,) As Double
    Private MeanVector() As Double
    Private YValues() As Double
    Private ChiSquare As Double
    Private TransformedRow() As Double
    Private TempRes As Double
    Private TrendCode As Integer
    Private WaveCode As Integer
    Private XValue As Double
    Private XStepped As Double
    Private SumPhase As Double
    Private SumAmp As Double
    Private StatusRows() As Object
    Private VectorB() As Double
    Private ExpDecay As Double
    Private LogRatio As Double
    Private XVals() As Double
    Private WaveTerm As Double
    Private SelectedIndex As Integer
    Private ExcludedCount As Integer
    Private AmpBuffer As Double
    ''' <summary>
    ''' A String field starting as Nothing. Repeatedly building it up with &amp; creates a new
    ''' string object on each concatenation.
    ''' </summary>
    Private TextBuffer As String
End Class
End Namespace
