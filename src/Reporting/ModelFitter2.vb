' Holds the working state of one partial, non-inheritable class as instance fields that keep their
' values between method calls, plus one method that passes the ruler array to
' ReportPrinter.SetStandardRulers. The fields are not set here. Each starts at its type's default:
' zero, Nothing or an unallocated array, until other code assigns it. Counters, arrays and report
' objects are shared across methods. Any method that reads one depends on an earlier step having
' set it.
Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2
#Region "Variables"
    ''' <summary>
    ''' Dim at class level declares a Private field, so every field in this region is visible only
    ''' inside the class. They start at 0, Nothing or a default structure value when an instance is
    ''' created.
    ''' </summary>
    Dim TriangleSize As Integer
    ''' <summary>
    ''' In VB.NET, one As clause covers every name in the list, so both GradientRatio and SavedBeta
    ''' are Double. The same applies to the pair on the StepDelta line.
    ''' </summary>
    Dim GradientRatio, SavedBeta As Double
    Dim TermLabels() As String
    Dim TermIndex As Integer
    Dim RankLimit As Integer
    Dim FitParameters As FitModels.CFitType
    Dim ReportRow As Object
    Dim SummaryText As String
    Dim SumWeights As Double
    Dim ParamsAtBound As Integer
    ''' <summary>
    ''' Declared with two dimensions but no bounds, so it stays Nothing until a ReDim gives it a
    ''' size. Indexing it before then throws a NullReferenceException. The same holds for every
    ''' other array here declared with empty parentheses.
    ''' </summary>
    Dim RawCovariance(,) As Double
    Dim ModelLabel As String
    Dim TermText As String
    Dim OutputMode As Integer
    Dim IterationLimit As Integer
    Dim SecondaryTermText As String
    Dim StepDelta, ResidualDegrees As Double
    Dim StartBeta() As Double
    Dim FuncData() As FitModels.FuncDataType
    Dim ErrorCount As Integer
    Dim ErrorMessage As String
    Dim ReportPage As Integer
    Dim OwnerPanel As FENBEFEN.PanelFrm
    ''' <summary>
    ''' A VB bound gives the upper index, not the length, so this array has 19 slots, indices 0
    ''' through 18. The elements start as Nothing, not as strings of length zero.
    ''' </summary>
    Dim InputLabels(18) As String
    Dim DirectionalSlope As Double
    Dim ScalingIndex As Integer
    Dim ReportWriter As ReportTypes.HeType
    Dim CurrentTerm As Integer
    Dim NextTerm As Integer
    Dim ScaledFactor As Double
    Dim ConvergeCount As Integer
    Dim LoopMarker As Integer
    Dim BuildPassCount As Integer
    Dim PivotIndex As Integer
    Dim ElementIndex As Integer
    Dim ColumnIndex As Integer
    Dim RowIndex As Integer
    Dim TermCountOffset As Integer
    Dim StepCount As Integer
    Dim SolutionFlag As Integer
    Dim IterationCount As Integer
    Dim ParamIndex As Integer
    Dim PrevParamIndex As Integer
    Dim BoundIndex As Integer
    Dim PriorSolution() As Double
    Dim InnerIndex As Integer
    Dim PrevIndex As Integer
    Dim ParamRowIndex As Integer
    Dim SpareIndex As Integer
    Dim ObsIndex As Integer
    Dim PackedIndex As Integer
    Dim PackedPivot As Integer
    Dim Lambda As Double
    Dim LambdaIncrease As Double
    Dim LambdaDecrease As Double
    Dim LambdaInit As Double
    Dim BlockSize As Integer
    Dim SubBlock As Integer
    Dim LogB As Double
    Dim LogA As Double
    Dim _lowerBounds() As Double
    Dim SampleCount As Integer
    Dim DisplayCount As Integer
    Dim MaxRetries As Integer
    Dim FinalReport As String
    Dim RegressionSS As Double
    Dim DfRegression As Integer
    Dim ResidualSS As Double
    Dim PrecisionDigits As Integer
    Dim MatrixPrintMode As MatrixPrinter.MatPrintType
    Dim ValidObsCount As Integer
    Dim Penalty As Double
    Dim RankValue As Integer
    Dim ParamStep As Integer
    Dim ModelText As String
    Dim ObsValidCount As Integer
    Dim CountA As Integer
    Dim CountB As Integer
    Dim ModelTermCount As Integer
    Dim TermMatrixSize As Integer

    Dim ScoreItems() As ReportTypes.CellRecord
    Dim ModelTermOrder() As Integer
    Dim Epsilon As Double
    Dim PrevBeta() As Double
    Dim ErrorCode As Integer
    Dim PanelRow As Integer
    Dim ErrorBoundA As Double
    Dim CurrentY As Double
    Dim CurrentX As Double
    Dim XValues() As Double
    Dim SecondaryTolerance As Double
    Dim YValues() As Double
    Dim PreviousY As Double
    Dim ObservationIndex As Integer
    Dim ConfigFlag As Integer
    Dim RSquared As Double
    Dim Messages() As String
    ''' <summary>
    ''' Eleven slots, indices 0 through 10. DefineRulers hands this array to the printer helper.
    ''' </summary>
    Dim RulerTypes(10) As ReportTypes.RulerType
    Dim Convergence As Double
    Dim StepScale As Double
    Dim AbsStep As Double
    Dim StepDiff As Double
    Dim RepeatCount As Integer
    Dim RelativeChange As Double
    Dim SectionCount As Integer
    ''' <summary>
    ''' Upper bound 1, so there are two section entries, indices 0 and 1. Each element starts as a
    ''' default SectionListType value.
    ''' </summary>
    Dim Sections(1) As ReportTypes.SectionListType
    Dim LoopMaxA As Integer
    Dim PrintRow As Integer
    Dim PrintColumn As Integer
    Dim VerboseLevel As Integer
    Dim ScaleIndex As Integer
    Dim CutoffIndex As Integer
    Dim PageIndex As Integer
    Dim AxisIndex As Integer
    Dim ReportLineCount As Integer
    Dim Correction As Double
    Dim ScatterPlots() As ScatterPlots.ScatterPlotType
    Dim PlotTitle As String
    Dim ScatterPlotBuilder As ReportTypes.ScatPlotMakeType
    Dim GradientVector() As Double
    Dim JacobianColumn() As Double
    Dim BestStep As Double
    Dim InitialStep As Double
    Dim RowsUsed As Integer
    Dim ColumnCountA As Integer
    Dim ColumnCountB As Integer
    Dim ErrorSumCount As Integer
    Dim ParamsRemoved As Integer
    Dim SignalIndex As Integer
    Dim MaxRows As Integer
    Dim Weight As Double
    Dim CurrentValue As Double
    Dim Direction() As Double
    Dim Delta As Double
    Dim ProcessedCount As Integer
    Dim TotalSS As Double
    Dim ParamOptions As ReportTypes.AxisSettingsType
    Dim BetaAdjust As Double
    Dim ErrorAdjust As Double
    Dim UpperBounds() As Double
    Dim Offset As Double
    Dim SignFlag As Integer
    Dim IndexList() As Integer
    Dim ValueTypes() As DataTypes.ValueType
    ''' <summary>
    ''' Five slots, indices 0 through 4, each Nothing until assigned.
    ''' </summary>
    Dim Labels(4) As String
    Dim AuxBeta() As Double
    Dim CurrentXValue As Double
    Dim Residual As Double
    Dim LowerLimit As Double
    Dim UpperLimit As Double
    Dim TableCells() As Object
    Dim ReportCells() As Object
    ''' <summary>
    ''' Like RawCovariance, this is a two-dimensional field that has no storage until something
    ''' sizes it.
    ''' </summary>
    Dim CorrelationMatrix(,) As Double
    Dim HessianDiag() As Double
    Dim YObserved() As Double
    Dim Sigma As Double
    Dim PredictedTerms() As Double
    Dim ValueAccum As Double
    Dim ParamRowCount As Integer
    Dim ParamColCount As Integer
    Dim CurrentXRaw As Double
    Dim PivotValue As Double
    Dim MeanY As Double
    Dim TrialValue As Double
    Dim ParamObjects() As Object
    Dim ScratchVector() As Double
    Dim TempValue As Double
    Dim Threshold As Double
    Dim XData() As Double
    Dim LambdaBase As Double
    Dim ModelIndex As Integer
    Dim ReportIndex As Integer
    Dim TotalBoundary As Double
    Dim TermBuffer As String
#End Region

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub DefineRulers()
        ' Arrays are reference types, so any element the callee sets lands in the RulerTypes field
        ' itself and persists for later report code. The second argument, 10, equals the array's
        ' upper bound; the array holds 11 elements.
        ReportPrinter.SetStandardRulers(RulerTypes, 10)
    End Sub

End Class
End Namespace
