' Holds the private instance state of a Friend, NotInheritable report class: numeric matrices and
' vectors, counters and loop indices, label and caption strings, and references to a panel, a
' report document, scatter-plot inputs and print settings. Only fields are declared here, so this
' code sets no call order. None of them is Shared, so each instance keeps its own copies. Each
' field starts at its type's default: zero for numbers, and Nothing for strings, object references
' and arrays declared without bounds.
Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

    Private LowerBound As Double
    Private Epsilon As Double
    Private UpperBound As Double
    ''' <summary>
    ''' This rank-2 array has no bounds, so it stays Nothing until a ReDim or an assignment gives it
    ''' a shape. A later ReDim Preserve can change only its last dimension, so the first dimension
    ''' must be settled before any data is kept.
    ''' </summary>
    Private FactorLoadings(,) As Double
    Private StdDevs() As Double
    ''' <summary>
    ''' It is an Integer rather than a Boolean, so it can hold values other than 0 and 1. It starts
    ''' at 0.
    ''' </summary>
    Private IsComputed As Integer
    Private SampleSize As Integer
    Private VarIndex As Integer
    Private RowLabels() As String
    ''' <summary>
    ''' Strings start as Nothing rather than as an empty string. VB's = comparison and &amp;
    ''' concatenation treat Nothing as empty, but calling an instance method such as Length or Trim
    ''' on it throws NullReferenceException.
    ''' </summary>
    Private LabelPrefix As String
    Private Factors() As Factors.FactorType
    Private Correlations(,) As Double
    Private InputMatrix(,) As Double
    Private ScaleRatio As Double
    Private SourceName As String
    Private MeanValue As Double
    Private TotalWeight As Double
    Private DecimalPlaces As Integer
    Private MinLimit As Double
    Private MaxLimit As Double
    Private Determinant As Double
    Private ResidualSum As Double
    Private TotalVariance As Double
    Private VarNumbers() As Integer
    Private Offsets() As Double
    Private Tolerance As Double
    Private Eigenvalues() As Double
    ''' <summary>
    ''' Numeric fields start at 0. A Double divisor that is used before it is set yields Infinity or
    ''' NaN instead of throwing. An Integer divisor used with \ or Mod throws DivideByZeroException.
    ''' </summary>
    Private NormDivisor As Double
    Private ObservationCount As Double
    Private Status As Integer
    Private CutoffLower As Double
    Private ErrorMessage As String
    Private DisplayScale As Double
    Private Panel As FENBEFEN.PanelFrm
    Private Document As ReportTypes.HeType
    Private ItemIndex As Integer
    Private ColumnIndex As Integer
    Private RowCount As Integer
    Private ScatterInput As ReportTypes.ScatPlotInType
    Private SectionIndex As Integer
    Private StartColumn As Integer
    Private EndColumn As Integer
    Private RowIndex As Integer
    Private ShiftedIndex As Integer
    Private ColIndex As Integer
    Private PairIndex As Integer
    Private ObsIndex As Integer
    Private InnerIndex As Integer
    Private OffsetIndex As Integer
    Private YVarIndex As Integer
    Private XVarIndex As Integer
    Private TotalDim As Integer
    Private ScratchMatrix(,) As Double
    Private PartialLoadings(,) As Double
    Private ExpandedMatrix(,) As Double
    Private SymbolCount As Integer
    Private MaxStep As Integer
    Private Scores() As Double
    Private ReadError As Integer
    Private MaxDim As Integer
    Private MinDim As Integer
    Private PrintSpec As MatrixPrinter.MatPrintType
    Private BlockSize As Integer
    Private NumFactors As Integer
    Private NumVariables As Integer
    Private SortKey As Integer
    Private NumObservations As Integer
    Private NumPairs As Integer
    Private NumSelected As Integer
    Private ReadStatus As Integer
    Private CaseCount As Double
    Private NumSelectedVars As Integer
    Private PlotSequence As Integer
    Private SelectedCount As Integer
    Private NumCases As Integer
    Private CountSecond As Integer
    Private NumCols As Integer
    Private NumDataVars As Integer
    Private LabelWidth As Integer
    Private GroupWidth As Integer
    Private PlotSettings() As ReportTypes.CellRecord
    ''' <summary>
    ''' Object elements box numbers and can hold values of any type. Readers must convert each
    ''' element back before doing arithmetic, and a conversion that doesn't match the stored type
    ''' fails at run time.
    ''' </summary>
    Private RowValues() As Object
    Private PctDiff As Double

#Region "Properties"

    ''' <summary>
    ''' The Properties region only folds code in the editor. Everything inside it, down to the
    ''' region's end, is an ordinary private field and exposes nothing outside the class.
    ''' </summary>
    Private FactorsAlt() As Factors.FactorType

    Private TransformMatrix(,) As Double

    Private PictureMode As Integer

    Private Scale1 As Double

    Private RemainingCount As Double

    Private PairIdx As Integer

    Private ConfigValue As Double

    Private RawLoadings(,) As Double

    Private TotalMean As Double

    Private WorkMatrix(,) As Double

    Private MaxValue2 As Double

    Private Tally As Double


    Private RunningSum As Double


    Private StepSize As Double

    Private ColumnIdx As Integer

    Private SelectionFlags() As Integer
    Private ColumnLabels() As String

    Private XLabelPrefix As String

    Private Comments() As String

    Private Notes() As String

    Private FactorTable() As Factors.FactorType


    Private Messages() As String

    ''' <summary>
    ''' An upper bound of 10 gives eleven elements, indices 0 through 10. They are allocated when
    ''' the instance is created, unlike the unbounded arrays that start as Nothing.
    ''' </summary>
    Private Rulers(10) As ReportTypes.RulerType

    Private SampleMean As Double


    Private AverageDiff As Double

    Private ProductA As Double

    Private ProductB As Double

    Private LocalMatrix(,) As Double

    Private CurrentSection As Integer
    Private ScoreMatrix(,) As Double

    Private IsPrepared As Integer

    Private PageIndex As Integer

    ''' <summary>
    ''' An upper bound of 1 gives two elements, indices 0 and 1, allocated with the instance. Using
    ''' index 2 throws IndexOutOfRangeException.
    ''' </summary>
    Private SectionList(1) As ReportTypes.SectionListType

    Private ExtraOffset As Integer
    Private MaxSteps As Integer

    Private CutLine As Integer
    Private PassCount As Integer

    Private HeightCount As Integer
    Private TiesCount As Integer

    Private DimCount As Integer
    Private ShowCount As Integer

#End Region

    ''' <summary>
    ''' This array starts as Nothing, so reading its Length or any element before it is sized throws
    ''' NullReferenceException.
    ''' </summary>
    Private ScatterPlots() As ScatterPlots.ScatterPlotType

    Private PlotTitle As String

    Private ScatterMaker As ReportTypes.ScatPlotMakeType

    Private VarianceSums() As Double
    Private VarianceSumsB() As Double

    Private IterationCount As Integer

    Private RunningTotal As Double

    Private VarMeans() As Double


    Private ColMeans() As Double

    Private SumX As Double

    Private SumY As Double
    Private SumA As Double

    Private SumB As Double

    Private CovMatrix(,) As Double

    Private FactorsSelected() As Factors.FactorType

    Private HeaderWritten As Integer
    Private Threshold As Double

    Private Standardized(,) As Double


    Private FactorOptions As Integer
    Private HeaderA As String

    Private CellText As String

    Private Line1PartA As String

    Private Line1PartB As String

    Private Variables() As DataTypes.ValueType

    Private BucketCount As Double

    Private BucketRatio As Double

    Private Footer As String

    Private ErrorNote As String

    Private DenomSums() As Double
    Private DiagScores() As Double

    Private ColSquaredSums() As Double

    Private CurrentValue As Double

    Private Captions() As String

    Private Diff As Double

    Private ScaledCoefs() As Double

    Private Diff2 As Double


    Private WeightedMeans() As Double

    Private RowData() As Object

    Private ValueText As String

    Private DataRows() As Object
    Private CaseValues() As Double

    Private FactorsAux() As Factors.FactorType

    Private Headers() As String

    Private TableRow() As Object

    Private SectionLabel As String

    Private FactorsFull() As Factors.FactorType

End Class
End Namespace
