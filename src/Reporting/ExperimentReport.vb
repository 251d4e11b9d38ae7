' Holds the working state of an assembly-internal, non-inheritable report class as private fields:
' page and text layout values, factor and level indices, running statistics such as sums of
' squares, means and variance, and arrays for labels, values, ranks, weights and matrices. No
' methods are declared here. Because the class is Partial, every other declaration of
' ExperimentReport in the Reporting namespace shares these fields. Numeric fields start at zero,
' and String and Object fields start at Nothing until assigned.
Namespace Reporting
Friend NotInheritable Partial Class ExperimentReport
    ''' <summary>
    ''' Dim at class level declares a Private field, so each field below is reachable only from
    ''' inside ExperimentReport, across all of its partial declarations.
    ''' </summary>
    Dim Caption As String
    Dim Threshold As Double
    Dim SectionCount As Integer
    Dim PageWidth As Integer
    Dim PageHeight As Integer
    Dim Margin As Integer
    Dim Prefix As String
    Dim Suffix As String
    Dim Precision As Integer
    Dim Decimals As Integer
    Dim Width As Integer
    Dim Height As Integer
    Dim HeaderText As String
    Dim FooterText As String
    Dim LineCount As Integer
    ''' <summary>
    ''' Flags is a 16-bit Short, so it holds only -32768 to 32767, unlike the Integer fields around
    ''' it.
    ''' </summary>
    Dim Flags As Short
    Dim MinIndex As Integer
    Dim MaxIndex As Integer
    Dim Seed As Integer
    Dim Separator As String
    Dim RowOffset As Integer
    Dim ColumnOffset As Integer
    Dim GroupSize As Integer
    Dim Variance As Double
    Dim MeanSquare As Double
    Dim SumSquares As Double
    Dim StdDeviation As Double
    Dim InteractionEffect As Double
    Dim FactorBEffect As Double
    Dim FactorAEffect As Double
    Dim Contrast As Double
    Dim LevelC As Integer
    ''' <summary>
    ''' VB array bounds are upper indices, so CellCounts(0, 0, 0) holds exactly one Integer. It must
    ''' be resized with ReDim before any index above zero is used in any dimension, or an
    ''' IndexOutOfRangeException follows.
    ''' </summary>
    Dim CellCounts(0, 0, 0) As Integer
    Dim ThirdFactorIndex As Integer
    Dim HighMean As Double
    Dim MidHighMean As Double
    Dim MidLowMean As Double
    Dim LowMean As Double
    Dim LevelB As Integer
    Dim LevelA As Integer
    Dim FactorBIndex As Integer
    Dim FactorAIndex As Integer
    Dim LabelLength As Integer
    Dim MaxLabelLength As Integer
    Dim MinRatio As Double
    Dim RatioValue As Double
    Dim RatioLimit As Double
    Dim Scale As Double
    Dim SpreadValue As Double
    ''' <summary>
    ''' Step, Option and End are VB keywords, so these field names are bracketed, and unqualified
    ''' references inside the class need the brackets too.
    ''' </summary>
    Dim [Step] As Double
    Dim Share As Double
    Dim ProgressStep As Integer
    Dim TotalShare As Double
    Dim Marker As Integer
    Dim Snapshot As Object
    Dim Residual As Double
    Dim TotalSquares As Double
    Dim ReplicateCount As Integer
    Dim FirstTerm As Double
    Dim SecondTerm As Double
    Dim ColumnNo As Integer
    Dim RepeatCount As Integer
    Dim SuffixLength As Integer
    Dim Rank As Integer
    Dim Summary As String
    Dim StdError As Double
    Dim ItemIndex As Integer
    Dim NameIndex As Integer
    Dim MatchCount As Integer
    Dim PartIndex As Integer
    Dim PartCount As Integer
    Dim ColumnWidth As Integer
    Dim CheckCount As Integer
    Dim Stride As Integer
    Dim DataRows As Integer
    Dim RowIndex As Integer
    Dim LoopIndex As Integer
    Dim MaxParts As Integer
    Dim Capacity As Integer
    Dim Correlation As Double
    Dim Report As String
    Dim CaseIndex As Integer
    Dim CellLimit As Integer
    Dim EffectiveLevels As Integer
    Dim DefaultLevels As Integer
    Dim RepeatIndex As Integer
    Dim HighestBit As Integer
    Dim TrialCount As Integer
    Dim SumOfMeans As Double
    Dim Columns As Integer
    Dim FactorCount As Integer
    Dim Occurrences As Integer
    Dim Found As Integer
    Dim Index As Integer
    Dim Deviation As Double
    Dim Sum As Double
    Dim StdDevMean As Double
    Dim MaxAbs As Double
    Dim Token As String
    Dim CharIndex As Integer
    Dim Word As String
    Dim WordLength As Integer
    Dim SignIndex As Integer
    Dim TermIndex As Integer
    Dim RowCounter As Integer
    Dim SumSq As Double
    Dim Mean As Double
    Dim RowCountN As Integer
    Dim Replicates As Integer
    Dim ColumnCount As Integer
    Dim LevelCount As Integer
    Dim SourceCount As Integer
    Dim Bound As Integer
    Dim [Option] As Integer
    Dim Counter As Integer
    Dim ExperimentCount As Integer
    Dim Runs As Integer
    Dim FactorLimit As Integer
    Dim MaxWidth As Integer
    Dim Format As String
    Dim NumberFormat As String
    Dim Count As Integer
    Dim Rows As Integer
    Dim Level As Integer
    Dim LevelIndex As Integer
    Dim Start As Integer
    Dim [End] As Integer
    Dim Total As Integer
    Dim LowerBound As Double
    Dim UpperBound As Double
    Dim Comment As String
    Dim Labels As Integer
    Dim ErrorMessage As String
    Dim FactorIndex As Integer
    Dim ThirdFactorCount As Integer
    Dim Flag As Integer
    Dim Offset As Integer
    Dim Mode As Integer
    Dim ZeroPad As Integer
    Dim Writer As ReportTypes.HeType
    Dim Cell As Object
    ''' <summary>
    ''' Arrays declared without bounds are Nothing until they are given a ReDim or an assignment, so
    ''' reading Length or an element before that throws a NullReferenceException.
    ''' </summary>
    Dim RawValues() As Object
    Dim SortedValues() As Object
    Dim Cache() As Object
    Dim Grid(,) As Object
    Dim Table(,) As Object
    Dim Order() As Object
    Dim CurrentLevels() As Object
    Dim Current As Object
    ''' <summary>
    ''' FactorNames, Headers and RowLabels each start with a single element at index 0, whose value
    ''' is Nothing.
    ''' </summary>
    Dim FactorNames(0) As String
    Dim Headers(0) As String
    Dim RowLabels(0) As String
    ''' <summary>
    ''' Sections(1) allocates two elements, at indices 0 and 1, and Rulers(8) allocates nine, at
    ''' indices 0 through 8.
    ''' </summary>
    Dim Sections(1) As ReportTypes.SectionListType
    Dim Rulers(8) As ReportTypes.RulerType
    Dim Titles() As String
    Dim Notes() As String
    Dim Factors() As Factors.FactorType
    Dim FactorsByIndex() As Factors.FactorType
    Dim FactorList() As Factors.FactorType
    Dim ValueTypes() As DataTypes.ValueType
    Dim Values() As Object
    Dim Bins() As Object
    Dim Names() As String
    Dim Keys() As String
    Dim Counts() As Integer
    Dim Means() As Double
    Dim Ranks() As Integer
    Dim LevelNames() As String
    Dim Scores() As Double
    Dim Indices() As Integer
    Dim Lows() As Double
    Dim Highs() As Double
    Dim Responses() As Double
    Dim Text() As String
    Dim Matrix(,) As Integer
    Dim Codes() As String
    Dim Flagged() As Integer
    Dim TotalColumns As Integer
    Dim Pieces() As String
    Dim Lines() As String
    Dim OriginalIndex() As Integer
    Dim Interaction(,) As Integer
    Dim Selected() As Integer
    Dim SelectedCount As Integer
    Dim LastIndex As Integer
    Dim ScatterSettings As ReportTypes.ScatPlotMakeType
    Dim SortIndex() As Integer
    Dim Items() As ReportTypes.CellRecord
    Dim Panel As FENBEFEN.PanelFrm
    Dim Averages() As Double
    Dim Spread() As Double
    Dim Groups() As Integer
    Dim GroupIndex() As Integer
    Dim Weights() As Double
    Dim Adjusted() As Double
    Dim Projections() As Double
    Dim Sums() As Double
    ''' <summary>
    ''' Coefficients and Covariances are rectangular arrays. After ReDim Coefficients(n, m) they
    ''' hold (n + 1) × (m + 1) values, so ReDim Coefficients(2, 2) gives 9.
    ''' </summary>
    Dim Coefficients(,) As Double
    Dim Covariances(,) As Double
    Dim Norms() As Double
    Dim Magnitudes() As Double
    Dim Headings() As String
    Dim Pairs(,) As Integer
    Dim Pairwise(,) As Double
    Dim Ordering() As Integer
    Dim Keywords() As String
    Dim Descriptors() As String
    Dim Vector() As Double
    ''' <summary>
    ''' Cube(0, 0, 0) is a single Double. ReDim Preserve can change only its last dimension, so
    ''' growing the first two needs a plain ReDim, which clears the contents.
    ''' </summary>
    Dim Cube(0, 0, 0) As Double
    Dim Dimension As Integer
    Dim Phase As Integer
    Dim Stage As Integer
    Dim Group As Integer
    Dim BoxPlot As BoxPlotRendering.BoxPlotInStructure
    Dim Anchor As Integer
End Class
End Namespace
