' Holds the private per-instance state of the sealed class TwoMeansGS: numeric scalars, format and
' label strings, arrays, Object slots and values of types from the Reporting namespaces, none of
' them given an initial value here.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' No field has an initializer, so each starts at its type's default: 0 for Integer and Double,
    ''' and Nothing for String, Object and every array. An array must be created with New or ReDim
    ''' before it is indexed, or the access throws NullReferenceException.
    ''' </summary>
    Private _baseline As Double
    Private Title As String
    Private Footnote As String
    Private _probabilityThreshold As Double
    Private Caption As String
    ''' <summary>
    ''' Estimates and Variances are independent Double arrays, and nothing here ties their lengths
    ''' together, so code that walks both with one index must size them alike.
    ''' </summary>
    Private Estimates() As Double
    Private Variances() As Double
    Private AlphaCount As Integer
    Private Boundary As Double
    Private ZTypes() As Integer
    Private Weights() As Double
    Private Lower() As Double
    Private Upper() As Double
    Private Residuals() As Double
    ''' <summary>
    ''' The brackets are needed because Variant is a reserved keyword in Visual Basic; they let it
    ''' serve as an ordinary field name.
    ''' </summary>
    Private [Variant] As Integer
    Private _breakParams As Reporting.ReportTypes.BreakParmType
    ''' <summary>
    ''' Visual Basic names are case-insensitive, but the leading underscore makes _factors a
    ''' different name from Factors, so the class keeps two separate FactorType arrays.
    ''' </summary>
    Private _factors() As Reporting.Factors.FactorType
    ''' <summary>
    ''' _grid is a two-dimensional Object array, so a numeric value is boxed when stored and must be
    ''' converted back when read.
    ''' </summary>
    Private _grid(,) As Object
    Private _cellKind As Integer
    Private _groupOneCode As Integer
    Private _groupTwoCode As Integer
    Private StandardError As Double
    Private Significance As Double
    Private ExtraLabel As String
    Private MinCount As Integer
    Private ResultCode As Integer
    Private Description As String
    Private _meanFormat As String
    Private PValueFormat As String
    Private _stdDevFormat As String
    Private _zFormat As String
    Private _countFormat As String
    Private _valueFormat As String
    Private PropsFormat As String
    Private PowerFormat As String
    Private _hypoFormat As String
    Private Pattern As String
    Private PercentFormat As String
    Private FirstLabel As String
    Private SecondLabel As String
    Private Mode As String
    Private _panel As PanelFrm
    Private Positions() As Integer
    Private Subjects() As Reporting.Results.GSSubjectType
    Private GroupSequentialData As Reporting.Results.GroupSequentialType
    Private _meanResults As Reporting.Boundaries.GSMeanType
    Private Effects() As Reporting.Factors.FactorType
    Private Reference As String
    Private Sheet As String
    Private _report As Reporting.ReportTypes.HeType
    Private _hypoValue As Double
    Private Rank As Integer
    Private BoxPlot As Reporting.BoxPlotRendering.BoxPlotInStructure
    Private InputKind As Enums._InputType
    Private CurrentIndex As Integer
    Private Height As Integer
    Private _actualStages As Integer
    Private _stageIndex As Integer
    Private Columns As Integer
    ''' <summary>
    ''' _sampleCount and SampleCount differ only by the underscore, so they are two distinct Integer
    ''' fields that can hold different values.
    ''' </summary>
    Private _sampleCount As Integer
    Private Offset As Integer
    Private Scale As Double
    ''' <summary>
    ''' The full qualification means this ValueType is the Reporting.DataTypes type, not
    ''' System.ValueType.
    ''' </summary>
    Private _valueOne As Reporting.DataTypes.ValueType
    Private Precision As Integer
    Private Format As String
    Private _looks() As Reporting.Boundaries.LookType
    Private _factorsOne() As Reporting.Factors.FactorType
    Private Headline As String
    Private Tooltip As String
    Private Source As String
    Private _maxObs As Integer
    Private Total As Integer
    Private ExtraPageCount As Integer
    Private SampleCount As Integer
    ''' <summary>
    ''' Step is also a reserved keyword, hence the brackets.
    ''' </summary>
    Private [Step] As Integer
    Private PlotTemplates() As Reporting.ReportTypes.CellRecord
    Private _rowValues() As Object
    Private Sequence As Integer
    Private Factor1Label As String
    Private Factor2Label As String
    Private Mean As Double
    Private RowCounter As Integer
    Private StartRow As Integer
    Private EndRow As Integer
    Private Captions() As String
    Private _rulers() As Reporting.ReportTypes.RulerType
    Private TitleRow As Integer
    Private _sectionLists() As Reporting.ReportTypes.SectionListType
    Private Depth As Integer
    Private ShowDetails As Integer
    Private Alignment As Integer
    Private Padding As Integer
    Private Border As Integer
    Private Extent As Integer
    Private Gap As Integer
    Private Region As Integer
    Private Cursor As Integer
    Private Anchor As Integer
    Private Flags As Integer
    Private Mask As Integer
    Private Bias As Integer
    Private Limit As Integer
    Private Ceiling As Integer
    Private Floor As Integer
    Private Pivot As Integer
    Private Slope As Integer
    ''' <summary>
    ''' The nine _computeStage fields are separate Integers rather than an array, so they cannot be
    ''' reached in a loop by index; each one has to be named.
    ''' </summary>
    Private _computeStage1 As Integer
    Private _computeStage2 As Integer
    Private _computeStage3 As Integer
    Private _computeStage4 As Integer
    Private _computeStage5 As Integer
    Private _computeStage6 As Integer
    Private _computeStage7 As Integer
    Private _computeStage8 As Integer
    Private _computeStage9 As Integer
    Private Code As Integer
    Private _oneSidedUpperFlag As Integer
    Private _oneSidedLowerFlag As Integer
    Private _oneSidedStage2Flag As Integer
    Private _oneSidedStage3Flag As Integer
    Private _oneSidedStage4Flag As Integer
    Private _oneSidedStage5Flag As Integer
    Private _oneSidedStage6Flag As Integer
    ''' <summary>
    ''' Frame sits between _loopStage6Flag and _loopStage7Flag, but declaration order has no effect
    ''' on how fields are used.
    ''' </summary>
    Private _loopStage1Flag As Integer
    Private _loopStage2Flag As Integer
    Private _loopStage3Flag As Integer
    Private _loopStage4Flag As Integer
    Private _loopStage5Flag As Integer
    Private _loopStage6Flag As Integer
    Private Frame As Integer
    Private _loopStage7Flag As Integer
    Private _loopStage8Flag As Integer
    Private _loopStage9Flag As Integer
    Private _loopStage10Flag As Integer
    Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    Private Summary As String
    Private TypeLabel As String
    ''' <summary>
    ''' These fields are typed Object, so any value can be assigned. Structures and numbers are
    ''' boxed, and reading members back needs a cast or late binding.
    ''' </summary>
    Private Context As Object
    Private Deviation As Double
    Private Factor1Index As Integer
    Private Factor2Index As Integer
    Private Handle As Object
    Private Token As Object
    Private Snapshot As Object
    Private Cache As Object
    Private Pending As Object
    Private Bound As Object
    Private Sentinel As Object
    Private Proxy As Object
    Private Carrier As Object
    Private _levelCount As Integer
    Private Factor1Cell As Reporting.DataTypes.ValueType
    Private SecondValue As Reporting.DataTypes.ValueType
    Private Bits As Integer
    Private Factor2Cell As Reporting.DataTypes.ValueType
    Private FourthValue As Reporting.DataTypes.ValueType
    Private Choice As Integer
    Private ScratchIndex As Integer
    Private Reserved As Object
    Private Scratch As Object
    Private Spare As Object
    Private Workspace As Object
    Private Memo As Object
    Private Placeholder As Object
    Private Stash As Object
    Private Holder As Object
    Private Sink As Object
    Private Vault As Object
    Private _labelOne As String
    Private Factor1Name As String
    Private Factor2Name As String
    Private Detail As String
    Private Opaque As Object
    Private Lookup As Object
    Private Cookie As Object
    Private Envelope As Object
    Private Shadow As Object
    Private Mirror As Object
    ''' <summary>
    ''' Sigma through Nu are thirteen Integer fields. A Double assigned to one of them under
    ''' implicit conversion is rounded half-to-even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private Sigma As Integer
    Private Beta As Integer
    Private Gamma As Integer
    Private Delta As Integer
    Private Epsilon As Integer
    Private Zeta As Integer
    Private Eta As Integer
    Private Theta As Integer
    Private Iota As Integer
    Private Kappa As Integer
    Private Lambda As Integer
    Private Mu As Integer
    Private Nu As Integer
    Private Notices() As String
    Private Notes() As String
    Private Variance As Double
    ''' <summary>
    ''' Assigning one Double array field to another copies only the reference, so after _savedX2 =
    ''' _savedX1 a change to an element through either name is seen through both.
    ''' </summary>
    Private _savedX1() As Double
    Private Skewness As Double
    Private _savedX2() As Double
    Private Labels1() As String
    Private Labels2() As String
    Private CurrentValue As Object
    Private Revision As Integer
    Private _breakNote As String
    Private Factors() As Reporting.Factors.FactorType

End Class
End Namespace
