' Holds the state of SummaryReport, a sealed class visible only inside its assembly. The state is
' scalar settings and counters, text fields, three fixed-size arrays (report sections, column
' formats and rulers) and unsized arrays for matrices, statistics, labels, factors and plot data.
' The one method here, InitializeRulerData, fills the ruler array through
' ReportPrinter.SetStandardRulers. Until that method runs, each ruler slot keeps its default
' value.
Namespace Reporting
Partial Friend NotInheritable Class SummaryReport

    ''' <summary>
    ''' Numeric fields declared without an initializer start at zero and String fields start at
    ''' Nothing, and nothing in the code shown assigns them, so a read before assignment sees those
    ''' defaults.
    ''' </summary>
    Private _reportTitle As String
    Private _reportSubtitle As String
    Private _rowCount As Integer
    Private _columnCount As Integer
    Private _variableCount As Integer
    Private MaxRatio As Double
    Private CumulativeSum As Double
    Private MinY As Double
    Private ChangeValue As Double
    Private Unit As String
    Private SeriesIndex As Integer
    Private PointCount As Integer
    Private LineWidth As Integer
    Private Offset As Double
    Private Offset2 As Double
    Private Angle As Double
    Private Spacing As Double
    Private Gridlines As Integer
    Private TickCount As Integer
    Private Weight As Double
    Private FontName As String
    Private Margin As Double
    Private Padding As Double
    Private Thickness As Double
    Private Tolerance As Double
    Private Threshold As Double
    Private Gain As Double
    Private Bias As Double
    Private Ratio As Double
    Private Limit As Double
    ''' <summary>
    ''' The brackets are needed because Step is a Visual Basic keyword; without them the declaration
    ''' would not compile.
    ''' </summary>
    Private [Step] As Double
    Private Baseline As Double
    Private Rank As Integer
    Private Index As Integer
    Private Density As Double
    Private Mode As Integer
    Private Flags As Integer
    Private Style As Integer
    Private Kind As Integer
    Private Opacity As Double
    Private Height As Double
    Private Width As Double
    ''' <summary>
    ''' Inside this class the unqualified name Left resolves to this Integer field, and Right does
    ''' the same two lines below, so the string functions with those names must be called qualified,
    ''' for example Strings.Left.
    ''' </summary>
    Private Left As Integer
    Private Top As Integer
    Private Right As Integer
    Private Bottom As Integer
    Private Radius As Double
    Private FirstValue As Integer
    Private SecondValue As Integer
    Private Caption As String
    Private Column As Integer
    Private Row As Integer
    Private Count As Integer
    Private Start As Integer
    ''' <summary>
    ''' End is a reserved word, so it is escaped with brackets here just as Step is above.
    ''' </summary>
    Private [End] As Integer
    Private Anchor As Integer
    Private Color As Integer
    Private Alignment As Integer
    Private HeaderText As String
    Private FooterText As String
    Private Pitch As Double
    Private Yaw As Double
    Private Roll As Double
    Private Sequence As Integer
    Private Group As Integer
    Private Batch As Integer
    Private Phase As Integer
    Private Cycle As Integer
    Private Elevation As Double
    Private Page As Integer
    Private Line As Integer
    Private Segment As Integer
    Private Subtitle As String
    Private Sigma As Double
    Private Order As Integer
    Private CurrentRow As Integer
    Private Note As String
    Private Level As Integer
    Private Source As String
    Private Destination As String
    ''' <summary>
    ''' Short is a 16-bit signed type, so this field holds only values from -32768 to 32767;
    ''' assigning a larger Integer raises an overflow exception under checked arithmetic.
    ''' </summary>
    Private Code As Short
    Private Variance As Double
    Private SampleSize As Integer
    Private Slot As Integer
    Private Momentum As Double
    Private Keyword As String
    Private Turn As Integer
    Private _factorIndex As Integer
    Private Version As Integer
    Private Partition As Integer
    Private Shift As Integer
    Private Bucket As Integer
    Private Tier As Integer
    Private Rotation As Integer
    Private LabelIndex As Integer
    Private Budget As Integer
    Private Capacity As Integer
    Private Reserve As Integer
    Private Dimension As Integer
    Private Axis As Integer
    Private Plane As Integer
    Private Hue As Integer
    Private Saturation As Integer
    Private Brightness As Integer
    Private Gamma As Integer
    Private Contrast As Integer
    Private Exposure As Integer
    Private Threads As Integer
    Private Retries As Integer
    Private Timeout As Integer
    Private Attempts As Integer
    Private Checks As Integer
    Private Errors As Integer
    Private Warnings As Integer
    Private Hits As Integer
    Private Misses As Integer
    Private Evictions As Integer
    Private Loads As Integer
    Private Saves As Integer
    Private Reads As Integer
    Private Writes As Integer
    Private Opens As Integer
    Private Closes As Integer
    Private Drift As Double
    Private Cursor As Integer
    Private Frame As Integer
    Private Tick As Integer
    Private Marker As Integer
    Private Cluster As Integer
    Private Mask As Integer
    Private Exponent As Double
    Private Numerator As Integer
    Private Denominator As Integer
    Private Delay As Integer
    Private Prefix As String
    Private Priority As Integer
    Private LastRow As Integer
    Private Generation As Integer
    Private Epoch As Integer
    Private _tableFormat As ReportTypes.HeType
    ''' <summary>
    ''' Arrays declared without bounds, like this one and most arrays below, are Nothing until they
    ''' are allocated with ReDim or assigned, so indexing them first throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _rowValues() As Object
    Private InputPlot As ReportTypes.ScatPlotInType
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private OverlayPlot As ReportTypes.ScatPlotInType
    ''' <summary>
    ''' Declared with upper bound 1, so Sections has exactly two elements, at index 0 and index 1.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    Private CurrentValue As DataTypes.ValueType
    Private ValueRows() As DataTypes.ValueType
    Private _matrixPrinter As MatrixPrinter.MatPrintType
    Private _selectedCases() As Integer
    Private PrimaryMaker As ReportTypes.ScatPlotMakeType
    Private SecondaryMaker As ReportTypes.ScatPlotMakeType
    Private DefaultValue As DataTypes.ValueType
    Private Legend As ReportTypes.AxisSettingsType
    ''' <summary>
    ''' Upper bound 9 gives ten slots, indices 0 through 9, and InitializeRulerData passes that same
    ''' 9.
    ''' </summary>
    Private _rulers(9) As ReportTypes.RulerType
    Private Cache() As Object
    Private Buffer() As Object
    Private _messageTexts() As String
    Private _eigenValues() As Double
    Private Ranks() As Integer
    Private Counts() As Integer
    Private Positions() As Integer
    Private Items() As Object
    ''' <summary>
    ''' A two-dimensional array that stays Nothing until it is dimensioned, for example ReDim
    ''' _designMatrix(r, c); the other (,) matrices below behave the same way.
    ''' </summary>
    Private _designMatrix(,) As Double
    Private _meanValues() As Double
    Private _caseRecords() As SectionVariable.FactorTerm
    Private _weightMatrix(,) As Double
    Private _frequencies() As Double
    Private _loadingMatrix(,) As Double
    Private Targets() As Double
    Private Residuals() As Double
    Private Payloads() As Object
    Private Attachments() As Object
    Private Factors() As Global.Reporting.Factors.FactorType
    Private Factors2() As Global.Reporting.Factors.FactorType
    Private Scores() As Global.Reporting.Factors.FactorType
    Private _variableNames() As String
    Private Aliases() As String
    Private _rowLabels() As String
    ''' <summary>
    ''' Upper bound 6 gives seven format strings, indices 0 through 6, each Nothing until assigned.
    ''' </summary>
    Private _columnFormats(6) As String
    Private Bands() As ReportTypes.CellRecord
    Private _panelForm As FENBEFEN.PanelFrm
    Private Context As Object
    Private _sectionIndexes() As Integer
    Private _sectionMarks(,) As Integer
    Private Means() As Double
    Private Variances() As Double
    Private Categories() As String
    Private Ids() As Integer
    Private Comments() As String
    Private Minima() As Double
    Private Maxima() As Double
    Private Sums() As Double
    Private Titles() As String
    Private Footers() As String
    Private _summaryStats(,) As Double
    Private _histogramLabels() As String
    Private _histogramFooters() As String
    Private _histogramTable(,) As Double
    Private _histogramHeaders() As String
    Private Payload() As Object
    Private Sources() As String
    Private Iteration As Integer
    Private Pass As Integer
    Private Stage As Integer
    Private Round As Integer

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulerData()
        ' The 9 passed here equals the upper bound declared for _rulers, so the call and the array
        ' agree on ten slots; if the array is resized, change this argument to match.
        ReportPrinter.SetStandardRulers(_rulers, 9)
    End Sub

End Class
End Namespace
