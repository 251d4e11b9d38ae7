' Declares the instance state of the Friend, non-inheritable partial class ChartLayout: numeric
' and string scalars, structure-typed settings and arrays that are either fixed-size or left
' unallocated. Each instance holds one copy of every field, and any member of the class can read
' or change it. Until they are assigned, numeric fields hold zero, strings hold Nothing and the
' Boolean holds False, so code that reads them first must allow for those starting values.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

    Private AxisMinX As Double, AxisMaxX As Double, AxisMinY As Double
    ''' <summary>
    ''' Dim at class level with no access modifier declares a Private field, the same access as the
    ''' Private declarations on the line above.
    ''' </summary>
    Dim AxisMaxY As Double, BinWidth As Double, Scale As Double
    Dim PointCount As Integer, SectionCount As Integer, RowCount As Integer, ColumnCount2 As Integer
    Dim IndexBase As Integer, Title As String, Origin As Double
    Dim Precision As Integer, Offset As Double, XLabel As String
    Dim LabelCount As Integer, YLabel As String, Level As Integer
    Dim Footer As String, Subtitle As String, Caption As String, LegendText As String, Tolerance As Double
    Dim StartRow As Integer, EndRow As Integer, StartColumn As Integer, FileName As String, DataSource As String
    Dim Mode As Integer, MarkerSize As Integer, LineWidth As Integer, FontSize As Integer
    Dim ColorName As String, Style As Integer, Pattern As String
    ''' <summary>
    ''' Flag is a 16-bit signed Int16, so it ranges from -32768 to 32767. An Integer value outside
    ''' that range overflows when it is assigned here under checked arithmetic.
    ''' </summary>
    Dim Gap As Integer, Flag As Int16, LevelI As Integer, Height As Integer, Margin As Integer
    Dim Column2 As Integer, CharIndex As Integer
    Dim CurrentLabel As String, Rank As Integer
    Dim HeaderRows As Integer, Stage As Integer
    Dim Decimals As Integer, PivotRow As Integer, NextIndex As Integer, ElementColumn As Integer, ElementRow As Integer, Bins As Integer
    Dim DiagonalRow As Integer, Amplitude As Double, Iterations As Integer, Ratio As Double
    Dim Seed As Integer, Capacity As Integer
    Dim Lower As Double, Upper As Double, Center As Double, Sign As Integer
    Dim Spread As Double, Anchor As Integer
    Dim Slope As Double, Visible As Integer, Enabled As Integer, Alignment As Integer
    Dim Angle As Double, Sampling As Integer, Radius As Integer, Coordinate As Integer, Segment As Integer, Bucket As Integer, Cursor As Integer, Phase As Integer, Dimension As Integer
    Dim Column As Integer, Row2 As Integer, Dimension2 As Integer
    Dim Minimum As Double, Maximum As Double
    Dim Marker As Integer, Divisor As Integer, Color As Integer, TermIndex As Integer, Code As Integer
    Dim Bandwidth As Double, GroupSize As Integer, NameLength As Integer, ColumnCount As Integer, Hatch As Integer, Border As Integer, LetterCode As Integer, Highlight As Integer, Spacing As Integer, Tick As Integer, Grid As Integer, Axis As Integer, Label As Integer, Order As Integer, Stride As Integer
    Dim Baseline As Integer, Total As Integer, _errorMessage As String, Row As Integer
    ''' <summary>
    ''' The brackets let the keyword End be used as a field name, and every reference to it needs
    ''' them too.
    ''' </summary>
    Dim [End] As Integer, Increment As Integer, Limit As Integer, Hits As Integer, LinesDrawn As Integer, Passes As Integer
    Dim Percentage As Double, Fraction As Double
    Dim Partitions As Integer, Groups As Integer, Folds As Integer, Repeats As Integer
    Dim Levels As Integer, Buckets As Integer, Identifier As String
    Dim Tally As Integer, Quota As Integer, _rowIndex As Integer, Lag As Integer, Window As Integer, Batch As Integer, Sampled As Integer

    ''' <summary>
    ''' These structure-typed fields are value types, so assigning one of them copies the whole
    ''' structure rather than sharing it.
    ''' </summary>
    Private HeSettings As ReportTypes.HeType
    Private ScatterInput As ReportTypes.ScatPlotInType
    ''' <summary>
    ''' The bound 1 allocates two elements, at indices 0 and 1. Their structure defaults are in
    ''' place before any member runs.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim or an assignment allocates them.
    ''' Indexing one before that throws NullReferenceException.
    ''' </summary>
    Private Values As DataTypes.ValueType()
    Private CellInfo As LayoutModel.LayoutCell
    Private Payload As Object
    Private _options As Reporting.Factors.AnalysisModel
    Private Labels() As String
    Private Factors() As Reporting.Factors.FactorType
    Private Samples() As Double, Source As Object, Records() As Object
    Private Residuals() As Double
    Private Ranks() As Integer, Indices() As Integer
    Private Effects() As Reporting.Factors.FactorType
    ''' <summary>
    ''' A bound of 11 allocates twelve slots, indices 0 through 11. The same count holds for the
    ''' ScatterPlots and _rulers arrays below.
    ''' </summary>
    Private _factors(11) As Reporting.Factors.FactorType
    Private LevelCounts() As Integer
    Private Ends() As Integer
    Private IndexMap() As Integer
    Private GroupIds() As Integer
    Private Counts() As Integer
    Private Frequencies() As Integer
    Private CurrentLevels() As Integer
    Private Positions() As Integer
    Private LevelCodes() As Integer
    Private Keys() As Integer
    Private Means() As Double, PlotValues() As Double
    Private Partners() As Integer, IsActive() As Integer
    ''' <summary>
    ''' LabelTable is two-dimensional and is unallocated until ReDim gives it both bounds. Only the
    ''' last dimension can change under ReDim Preserve.
    ''' </summary>
    Private LabelTable(,) As String
    Private Matrix(,) As Integer
    Private Sorted() As Integer, Ids() As Integer, SizeByFactor() As Integer
    Private Marks() As Integer
    Private Cells(,) As Object, Headers() As String, Dataset(,) As Object, Entries() As Object, Items() As Object
    Private Weights() As Double
    Private Indexes() As Integer
    Private Estimates() As Double
    Private Names() As String
    Private ScatterPlots(11) As Reporting.ScatterPlots.ScatterPlotType
    Private _rulers(11) As ReportTypes.RulerType
    Private Panel As FENBEFEN.PanelFrm, PanelIndex As Integer, PanelColumn As Integer
    Private BoxPlotInput As BoxPlotRendering.BoxPlotInStructure
    ''' <summary>
    ''' IsDirty starts as False and Revision starts at 0.
    ''' </summary>
    Private Revision As Integer, IsDirty As Boolean, ScatterBuilder As ReportTypes.ScatPlotMakeType
    ''' <summary>
    ''' A bound of 0 gives each of these arrays exactly one element, whose value is Nothing until it
    ''' is set.
    ''' </summary>
    Private Tags(0) As String, Aliases(0) As String, Descriptions(0) As String
    Private Blocks() As ReportTypes.CellRecord
    Private Thresholds() As Double
    Private Offsets() As Integer
    ''' <summary>
    ''' These three two-dimensional Double arrays stay Nothing until they are given bounds.
    ''' </summary>
    Private Correlations(,) As Double, Covariance(,) As Double, Loadings(,) As Double
    Private Basis() As Double
End Class
End Namespace
