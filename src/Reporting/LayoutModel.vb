Namespace Reporting
''' <summary>
''' Record of a multiple comparison table.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class LayoutModel

    ''' <summary>
    ''' Groups, contrasts and layout of one multiple comparison report.
    ''' </summary>
    <Serializable()> Public Structure LayoutCell
        ''' <summary>
        ''' A Dim inside a Structure declares a Public field. Every array field here starts as
        ''' Nothing until it is ReDim'd, so reading an element of one, such as Means(1), on a fresh
        ''' LayoutCell throws a NullReferenceException.
        ''' </summary>
        Dim Alpha As Double
        Dim CellFormat As Integer
        ''' <summary>
        ''' Cells, Coefficients and CoefNames are two-dimensional. ReDim Preserve may change only
        ''' their last dimension, so growing the row count means copying them.
        ''' </summary>
        Dim Cells(,) As String
        Dim Coefficients(,) As Double
        Dim CoefNames(,) As String
        Dim ColCnt As Integer
        Dim ColumnAlign As Integer
        Dim ColumnFormat As Integer
        Dim ComponentLabel As String
        Dim ComponentName As String
        Dim ContrastCount As Integer
        Dim ContrastSpecs() As String
        Dim ContrastValue As Double
        Dim Counts() As Double
        Dim CriticalRanges() As Double
        Dim CriticalValue As Double
        Dim CriticalValues() As Double
        Dim CurrentContrast As Integer
        Dim CurrentGroup As Integer
        Dim Decimals As Integer
        Dim DisplayMode As Integer
        Dim ErrorDF As Double
        Dim GroupCount As Integer
        Dim GroupCounts() As Double
        Dim GroupMeans() As Double
        Dim GroupNames() As String
        Dim GroupOrder() As Integer
        Dim GroupSizes() As Double
        Dim GroupStats() As Double
        Dim Headers() As String
        Dim HorizontalReference As Double
        Dim ItemCnt As Integer
        Dim LabelStyle As String
        Dim LabelWidth As Integer
        Dim Level As Double
        Dim LevelText As String
        Dim LimitValue As Double
        Dim LowerLimit As Double
        Dim LsdValues() As Double
        Dim MeanFormat As String
        Dim Means() As Double
        Dim MeanSquareError As Double
        Dim MeanValue As Double
        Dim NameWidth As Integer
        Dim Norm As Integer
        Dim ObsCnt As Integer
        Dim ObsValues() As String
        Dim OneSidedCritical() As Double
        Dim OneSidedValues() As Double
        Dim Options() As Double
        Dim PairFormat As String
        Dim PairIndex() As Integer
        ''' <summary>
        ''' PairMatrix, PairProbs, PairStats, PolyMatrix and SignificanceMatrix are also
        ''' two-dimensional and follow the same ReDim Preserve rule.
        ''' </summary>
        Dim PairMatrix(,) As Double
        Dim PairProbs(,) As Double
        Dim PairStats(,) As Double
        Dim Param As Integer
        Dim ParamCnt As Integer
        Dim ParameterValue As Double
        Dim ParamPos() As Integer
        Dim PMainPos As Integer
        Dim PolyDegree As Integer
        Dim PolyMatrix(,) As Double
        Dim PolyPowers() As Integer
        Dim PreviousValue As Double
        Dim ProbFormat As String
        Dim ProbLevel As Double
        Dim ProbThreshold As Double
        Dim RangeValues() As Double
        Dim RecInstance As Integer
        Dim RecOrd As Integer
        Dim Reference As Double
        Dim ReferenceValue As Double
        Dim RepeatCnt As Integer
        Dim ReportType As Integer
        Dim RowCnt() As Integer
        ''' <summary>
        ''' Rulers has the same element type as the Rulers field that ItemAnalysisReport passes to
        ''' ProcedureSteps, so the two can be assigned to each other directly.
        ''' </summary>
        Dim Rulers() As ReportTypes.RulerType
        Dim SafetyValue As Double
        Dim SaveResiduals As Integer
        Dim SecondVariantIndex As Integer
        Dim ShowHeader As Integer
        Dim SignificanceMatrix(,) As Double
        Dim Span As Double
        Dim StandardError As Double
        Dim StatFormat As String
        Dim StoreFlag As Integer
        Dim Subtitle As String
        Dim Sums() As Double
        Dim TestMethod As Integer
        Dim TestType As Integer
        Dim Tokens() As String
        Dim TransformLabel As String
        Dim TsFormat As String
        Dim TValue As Double
        Dim TwoSidedCritical() As Double
        Dim TwoSidedValues() As Double
        Dim TwoTail As Integer
        Dim UpperLimit As Double
        Dim ValueVars() As String
        Dim VariantIndex As Integer
        Dim VariantNames() As String
        Dim VerticalReference As Double
        ''' <summary>
        ''' Assigning one LayoutCell to another copies its scalar fields but only the references of
        ''' its array fields, so changing an element of one copy also changes it in the other.
        ''' Because the structure is Serializable, adding, removing or retyping fields changes its
        ''' serialized form.
        ''' </summary>
        Dim Widths() As Double
    End Structure

End Class
End Namespace
