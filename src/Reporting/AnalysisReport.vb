' Declares the per-instance state of an assembly-internal, non-inheritable report class: scalar
' settings, text fields, and arrays of numbers, objects and model-specific record types. Only
' fields are declared here, so each value starts at its Visual Basic default: zero for numeric
' fields, Nothing for strings, object references and arrays declared without bounds. The three
' arrays declared with an upper bound are allocated when an instance is created, each with that
' bound plus one elements.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport
    ''' <summary>
    ''' Both limits start at zero, so until one of them is assigned the range they describe has no
    ''' width.
    ''' </summary>
    Private MinX As Double
    Private MaxX As Double
    Private SampleCount As Integer
    Private IterationCount As Integer
    Private PageSize As Integer
    Private Tolerance As Double
    Private ColumnCount As Integer
    Private RowCount As Integer
    Private LabelCount As Integer
    ''' <summary>
    ''' Arrays declared without bounds, like this one, stay Nothing until a ReDim or an assignment
    ''' gives them storage. Indexing one before then throws a NullReferenceException.
    ''' </summary>
    Private ColumnIndexes() As Integer
    Private MeanValue As Double
    Private VarianceValue As Double
    Private StdDeviation As Double
    Private Title As String
    ''' <summary>
    ''' The two-dimensional array holds Object elements, so each read needs a cast or a late-bound
    ''' call before it can be used as a number or text.
    ''' </summary>
    Private CellValues As Object(,)
    Private SelectedIndex As Integer
    Private ItemCount As Integer
    Private Factors() As Factors.FactorType
    Private Alignment As Integer
    Private XLabel As String
    Private YLabel As String
    Private HeaderText As String
    Private FooterText As String
    Private SubtitleText As String
    Private NoteText As String
    Private FileName As String
    Private FirstRow As Integer
    Private LastRow As Integer
    Private Threshold As Double
    Private Precision As Integer
    Private Payload As Object
    Private TopMargin As Integer
    Private BottomMargin As Integer
    Private LeftMargin As Integer
    Private ReportName As String
    Private _panelForm As FENBEFEN.PanelFrm
    Private SecondaryFactors() As Factors.FactorType
    Private RightMargin As Integer
    Private ColumnWidth As Integer
    Private Separator As String
    Private ColumnOrder() As Integer
    Private ColumnNames() As String
    Private MaxRows As Integer
    Private Scale As Double
    Private CategoryKind As CategoryModels.MLCatType
    Private HeTestKind As ReportTypes.HeType
    Private ItemIndex As Integer
    Private GroupCount As Integer
    Private RowIndex As Integer
    Private ColumnIndex As Integer
    Private PlotIndex As Integer
    Private Iteration As Integer
    Private RandomSeed As Integer
    Private Depth As Integer
    Private LevelCount As Integer
    Private ScatterInput As ReportTypes.ScatPlotInType
    Private ScatterOutput As ReportTypes.ScatPlotInType
    Private Width As Integer
    Private Height As Integer
    Private Offset As Integer
    Private DetailCount As Integer
    Private Padding As Integer
    Private Rotation As Integer
    Private Order As Integer
    Private Frequency As Integer
    Private Weight As Integer
    Private Sequence As Integer
    Private Marker As Integer
    ''' <summary>
    ''' The brackets are required because Step is a reserved word in For loops. Unqualified
    ''' references inside the class must also write [Step], while Me.Step needs no brackets.
    ''' </summary>
    Private [Step] As Integer
    Private Channel As Integer
    Private Bin As Integer
    Private Batch As Integer
    Private Epoch As Integer
    Private Fold As Integer
    Private Trial As Integer
    Private Replicate As Integer
    Private Alpha As Double
    Private Penalty As Integer
    Private Lag As Integer
    Private Knot As Integer
    Private LowerBound As Double
    Private UpperBound As Double
    Private Mode As Integer
    Private Parameters2 As Cox.InputData
    Private SecondaryStyle As Cox.InputData
    Private Flag As Integer
    Private Group As Integer
    Private Ordinal As Integer
    Private Values() As Double
    Private Weights() As Double
    Private Units As Integer
    Private _subModel As ModelTypes.MLSubModelType
    Private SecondarySubModel As ModelTypes.MLSubModelType
    Private TertiarySubModel As ModelTypes.MLSubModelType

    Private PrintFormat As MatrixPrinter.MatPrintType
    Private Digits As Integer
    Private Shrinkage As Double
    Private Repeats As Integer
    Private Gamma As Double
    Private Iterations As Integer
    Private Attempts As Integer
    Private Limit As Integer
    Private Capacity As Integer
    Private Rank As Integer
    Private Grids() As ReportTypes.CellRecord
    Private Observations() As PoissonModels.MLObsType
    Private _observations() As PoissonModels.MLObsType
    Private _rowValues() As Object
    Private Options() As Object
    Private Entries() As Object
    Private Attributes() As Object
    Private Parameters() As Object
    Private Generation As Integer
    Private Deviance As Double
    Private DetailRows() As PoissonModels.PoisSSDetType
    Private Ratio As Double
    Private Residuals() As Double
    Private SumRows() As PoissonModels.PoisSSSumType
    Private Optimizer As SectionVariable.ResultSet
    Private Lambda As Double
    Private PreviousLogLike As Double
    Private Coefficients() As Double
    Private Tick As Integer
    Private LogLikeChange As Double
    Private Nodes As Integer
    Private Headers() As String
    Private Offsets() As Integer
    Private Caption As String
    Private Rows() As String
    ''' <summary>
    ''' An upper bound of 17 gives 18 elements, indexed 0 through 17. They exist from construction
    ''' on, each holding the default value of its element type.
    ''' </summary>
    Private _rulers(17) As ReportTypes.RulerType
    Private Axis As Integer
    Private Indexes() As Integer
    Private Cycle As Integer
    Private Phase As Integer
    Private Slope As Double
    Private Segment As Integer
    ''' <summary>
    ''' An upper bound of 1 gives two elements, at index 0 and index 1. Any index above 1 throws an
    ''' IndexOutOfRangeException unless the array is first resized with ReDim.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    Private SectionCount As Integer
    Private Chunk As Integer
    Private Results() As ChartTypes.LinePlotPart
    Private Deviation As Double
    Private Repetitions As Integer
    Private Bins As Integer
    Private Intercept As Double
    Private Dispersion As Double
    Private Means() As Double
    Private Counts() As Integer
    Private Quantile As Integer
    Private Revision As Integer
    ''' <summary>
    ''' Short is a 16-bit type with the range -32768 to 32767. Under the default overflow checking,
    ''' storing a result outside that range raises an OverflowException instead of wrapping.
    ''' </summary>
    Private ShortCode As Short
    Private Curvature As Double
    Private Curve() As Double
    Private Anchor As Integer
    Private Annotations() As Object
    Private Tier As Integer
    ''' <summary>
    ''' The three-dimensional array starts as Nothing. When it is later resized with ReDim Preserve,
    ''' only the last dimension may change; changing either of the first two throws.
    ''' </summary>
    Private Cube(,,) As Double
    Private Durations() As Double
    Private Legend As ReportTypes.AxisSettingsType
    Private Margin As Integer
    Private Hint As String
    Private Remark As String
    Private Footnote As String
    Private Proportion As Double
    Private MaxDepth As Integer
    Private MinDepth As Integer
    Private Message As String
    Private Bucket As Integer
    Private Readings() As DataTypes.ValueType
    Private Levels() As Factors.FactorType
    ''' <summary>
    ''' Both name slots exist from construction on but hold Nothing, so calling a String method on
    ''' either one before it is assigned throws a NullReferenceException.
    ''' </summary>
    Private GroupNames(1) As String
    Private Spread As Double
    Private Skew As Double
    Private Buffer() As Object
    Private DatasetName As String
    Private Pending() As Object
    Private Shift As Double
    Private Cursor As Integer
    Private Baseline As Double
    Private Treatments() As Factors.FactorType
    Private Ceiling As Double
    Private Floor As Double
    Private Median As Double
    ''' <summary>
    ''' Object elements, as in the other Object arrays here, can hold values of mixed types. Boxed
    ''' numbers must be converted back before arithmetic.
    ''' </summary>
    Private Cells() As Object
    Private Prefix As String
    Private _rowLabels() As String
    Private Lines As Integer
    Private Covariates() As Factors.FactorType
    Private Slack As Double
    Private Rounding As Integer
End Class
End Namespace
