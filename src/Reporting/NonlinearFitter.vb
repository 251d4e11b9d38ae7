' Holds the state for a fit and its report as class-level fields, and fills the ruler table
' through one short routine. Each field is declared with Dim, so it is private to the class and
' shared by all its members instead of being passed between them. A value left by one call is
' still there for the next. Numeric fields start at zero and strings at Nothing. Array fields stay
' Nothing until assigned, apart from those sized in their declarations, and RulerList is one of
' those, so it already exists when InitializeRulers passes it on.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

#Region " Variable declarations"
    ''' <summary>
    ''' Dim at class level makes the field Private, and each Double and Integer starts at zero, so a
    ''' member that reads one before any assignment gets 0 rather than an error.
    ''' </summary>
    Dim SquaredOperand As Double
    Dim OperationMode As Integer
    Dim FunctionResult As Double
    Dim LeftOperand As Double
    Dim RightOperand As Double
    Dim ClampedRatio As Double
    Dim RemainingError As Double
    Dim ErrorSpan As Double
    Dim SpareCounter01 As Integer
    Dim SpareCounter02 As Integer
    Dim ExtraObservationCount As Double
    Dim NormalizingDivisor As Double
    Dim RowIndex As Integer
    Dim StepScale As Double
    Dim ScaleBuffer As Double
    Dim FlatIndex As Integer
    Dim DegreesOfFreedom As Double
    Dim SpareValue01 As Double
    Dim TotalSumSquares As Double
    Dim ConfidenceHalfWidth As Double
    Dim SpareCounter03 As Integer
    Dim PreviousValue As Double
    Dim PointStatus As Integer
    Dim OperatorCode As Integer
    Dim TokenIndex As Integer
    Dim ClampedCount As Integer
    Dim StepCandidate As Double
    Dim BestStep As Double
    Dim DirectionalDerivative As Double
    Dim SolverTolerance As Double
    Dim SolverStatus As Integer
    Dim PreviousIndex As Integer
    Dim PackedIndex As Integer
    Dim PreviousResidual As Double
    Dim ParameterValue As Double
    Dim ParameterIndex As Integer
    Dim CurrentResidual As Double
    Dim ModeFlag As Integer
    Dim InitialError As Double
    Dim FinalError As Double
    Dim ObservationTotal As Integer
    Dim PackedSize As Integer
    Dim IterationLimit As Integer
    Dim ConstraintCount As Integer
    Dim ArgumentIndex As Integer
    Dim SpareText01 As String
    Dim SpareCounter04 As Integer
    Dim OperatorPrecedence As Integer
    Dim StackTopToken As String
    Dim StackTopIndex As Integer
    Dim OutputValueCount As Integer
    Dim OperatorStackDepth As Integer
    Dim OutputTokenCount As Integer
    Dim CurrentTokenKind As String
    Dim FirstCharacter As String
    Dim CurrentToken As String
    Dim TokenCount As Integer
    Dim NormalizedFormula As String
    Dim NameLength As Integer
    Dim MaxNameLength As Integer
    Dim CandidateNameLength As Integer
    Dim LongestNameLength As Integer
    Dim CurrentChar As String
    Dim CharPosition As Integer
    Dim FormulaLength As Integer
    Dim ReplacementTerm As String
    Dim CandidateName As String
    Dim ScaleFactor As Double
    Dim SqrtAbsScale As Double
    Dim SpareCounter05 As Integer
    Dim SpareValue02 As Double
    Dim SentinelValue As Double
    Dim ParameterStep As Double
    Dim StepSize As Double
    Dim SpareValue03 As Double
    Dim SpareValue04 As Double
    Dim LastPredicted As Double
    Dim SpareCounter06 As Integer
    Dim SpareCounter07 As Integer
    Dim MissingCount As Integer
    Dim CandidateVarNo As Integer
    Dim UniqueVarCount As Integer
    Dim VarMaxCandidate As Integer
    Dim MaxVarNo As Integer
    Dim VarTableHandle As Integer
    Dim LoopIndex As Integer
    Dim ParameterTokenCount As Integer
    Dim TokenTotal As Integer
    Dim SpareText02 As String
    Dim DataIndex As Integer
    Dim PlotPointCount As Integer
    Dim SpareText03 As String
    Dim SpareText04 As String
    Dim ValueCount As Integer
    Dim ObservationIndex As Integer
    Dim SpareCounter08 As Integer
    Dim UpperCaseToken As String
    Dim SpareText05 As String
    Dim ReplacementName As String
    Dim ReportRowCount As Integer
    Dim PlotRowIndex As Integer
    Dim PlotKind As Integer
    Dim InitialStep As Double
    Dim IterationCount As Integer
    Dim DataRowCount As Integer
    Dim ReportLabel As String
    Dim FormulaText As String
    Dim VarFoundFlag As Integer
    Dim SpareCounter09 As Integer
    Dim SpareCounter10 As Integer
    Dim SpareCounter11 As Integer
    Dim SpareCounter12 As Integer
    Dim SpareText06 As String
    Dim SpareCounter13 As Integer
    Dim SpareText07 As String
    Dim ColumnIndex As Integer
    Dim SpareCounter14 As Integer
    Dim ParameterCount As Integer
    Dim MinNameLength As Integer
    Dim SpareCounter15 As Integer
    Dim SpareCounter16 As Integer
    Dim SpareCounter17 As Integer
    Dim SpareCounter18 As Integer
    Dim SpareCounter19 As Integer
    Dim SpareText08 As String
    Dim ConfidenceLevel As Double
    Dim SpareCounter20 As Integer
    Dim SpareCounter21 As Integer
    Dim SpareCounter22 As Integer
    Dim SpareCounter23 As Integer
    Dim SpareCounter24 As Integer
    Dim SpareCounter25 As Integer
    Dim ShowReportFlag As Integer
    Dim MaxIterationsAllowed As Integer
    Dim ErrorMessage As String
    Dim MomentumTerm As Double
    Dim LambdaNumerator As Double
    Dim LambdaDenominator As Double
    Dim LambdaDamping As Double
    Dim ErrorSuffix As String
    Dim SpareText09 As String
    Dim TargetVarNo As Integer
    Dim ScaleInit As Double
    Dim FormatFlag As Integer
    Dim VariableLabelCount As Integer
    Dim CandidateTokenCount As Integer
    Dim SpareText10 As String
    Dim InnerIndex As Integer
    Dim SpareCounter26 As Integer
    Dim SpareText11 As String
    Dim OperatorChars As String
    Dim SpareCounter27 As Integer
    Dim VariableCount As Integer
    Dim SpareCounter28 As Integer
    Dim Tolerance As Double
    ''' <summary>
    ''' Whether these fields start as a default instance or as Nothing depends on whether each named
    ''' type is a structure or a class, which decides if their members can be set before any
    ''' assignment.
    ''' </summary>
    Dim ReportSection As ReportTypes.HeType
    Dim ScatterPlotInputSpec As ReportTypes.ScatPlotInType
    ''' <summary>
    ''' Declared without a size, this array stays Nothing until a member assigns or ReDims it, and
    ''' indexing it before then throws NullReferenceException.
    ''' </summary>
    Dim ScatterPlotItems() As ScatterPlots.ScatterPlotType
    ''' <summary>
    ''' Visual Basic array sizes give the upper bound, so (1) creates two elements, at indices 0 and
    ''' 1, when the instance is constructed.
    ''' </summary>
    Dim SectionList() As ReportTypes.SectionListType = New ReportTypes.SectionListType(1) {}
    Dim MatrixPrintSpec As MatrixPrinter.MatPrintType
    Dim VariableValues() As DataTypes.ValueType
    Dim VariableNumbers() As Integer
    Dim ScratchRecord As ReportTypes.AxisSettingsType
    ''' <summary>
    ''' Upper bound 10 gives eleven slots, 0 through 10, allocated with the instance, so the array
    ''' already exists before InitializeRulers hands it on.
    ''' </summary>
    Dim RulerList() As ReportTypes.RulerType = New ReportTypes.RulerType(10) {}
    Dim ReportPhrases() As String
    Dim ValueArray() As Object
    Dim LowerBounds() As Double
    Dim SecondaryValues() As Double
    Dim WorkArrayA() As Double
    Dim YValues() As Double
    Dim ScatterPlotMakerSpec As ReportTypes.ScatPlotMakeType
    Dim PlotSpecs() As ReportTypes.CellRecord
    Dim OutputPanel As FENBEFEN.PanelFrm
    Dim ColumnMap() As Integer
    ''' <summary>
    ''' Five entries, indices 0 through 4, each Nothing until filled.
    ''' </summary>
    Dim ColumnNames() As String = New String(4) {}
    Dim LowerLimit As Double
    Dim UpperLimit As Double
    Dim ParameterValues() As Object
    Dim ParameterEstimates() As Object
    Dim RowValues() As Object
    ''' <summary>
    ''' These two-dimensional arrays stay Nothing until dimensioned, and a ReDim Preserve on either
    ''' one could change only its last dimension.
    ''' </summary>
    Dim CovarianceMatrix(,) As Double
    Dim NormalMatrix(,) As Double
    Dim RawTokens() As String
    Dim VariableNameList() As String
    Dim LowerBoundValues() As Double
    Dim TokenNames() As String
    Dim CurrentEstimates() As Double
    Dim PreviousEstimates() As Double
    Dim ParameterActiveFlags() As Double
    Dim NormalEquations() As Double
    Dim PackedNormalMatrix() As Double
    Dim StepDirection() As Double
    Dim GradientVector() As Double
    Dim JacobianColumn() As Double
    Dim UpperBoundValues() As Double
    Dim ParameterTokenIndexes() As Integer
    Dim UniqueVarNumbers() As Integer
    Dim PreviousTokens() As String
    ''' <summary>
    ''' Upper bound 26 gives 27 elements, 0 through 26, all zero at first, and ParameterLabels and
    ''' SpareTokenList on the next lines are created with the same 27 slots.
    ''' </summary>
    Dim OperatorPrecedenceTable() As Integer = New Integer(26) {}
    Dim ParameterLabels() As String = New String(26) {}
    Dim SpareTokenList() As String = New String(26) {}
    ''' <summary>
    ''' The stacks and token lists are unsized here, so each needs a ReDim or an assignment to reach
    ''' the length it is indexed to before it is used.
    ''' </summary>
    Dim OutputStack() As Double
    Dim OperatorStack() As String
    Dim OutputTokens() As String
    Dim InputTokens() As String
    Dim ParameterValuesList() As Double
    Dim ParameterTypeCodes() As Integer
    Dim VariableOrder() As Integer
    Dim SpareNames() As String
    ''' <summary>
    ''' Two entries, at indices 0 and 1.
    ''' </summary>
    Dim SpareStrings() As String = New String(1) {}
    Dim ResultValues() As Double
    Dim SpareResults() As Double
#End Region

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Arrays are reference types, so SetStandardRulers receives the same eleven-element array
        ' the field holds, and whatever it writes into RulerList's elements is still there after
        ' this routine returns.
        ReportPrinter.SetStandardRulers(RulerList, 7)
    End Sub

End Class
End Namespace
