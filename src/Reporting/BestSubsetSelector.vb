' Holds the private state of BestSubsetSelector as plain fields: statistical settings such as
' alpha, power and sample counts, report layout values, model and observation records, and untyped
' scratch arrays. The declaration has no methods or initialisers, so each field starts at its
' type's default: 0 for numbers, Nothing for strings, object references and dynamic arrays, and a
' default value in each slot of the fixed-size arrays. Any code that reads these fields must set
' them first, or it gets those defaults.
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
    Private Alpha As Double
    Private Power As Double
    Private SampleCount As Integer
    Private GroupCount As Integer
    Private RepeatCount As Integer
    Private EffectSize As Double
    Private RowCount As Integer
    Private ColumnCount As Integer
    Private ColumnIndex2 As Integer
    ''' <summary>
    ''' Declared with no bounds, so this stays Nothing until a ReDim gives it a size; indexing it
    ''' earlier throws a NullReferenceException.
    ''' </summary>
    Private ColumnMap() As Integer
    Private MeanValue As Double
    Private VarianceValue As Double
    Private StdDeviation As Double
    Private CellText As String
    ''' <summary>
    ''' Two-dimensional Object array with no bounds; it needs a ReDim with both dimensions before
    ''' any cell can be stored, and each cell holds a value boxed as Object.
    ''' </summary>
    Private CellValues(,) As Object
    Private NumColumns As Integer
    Private DisplayMode As Integer
    Private FactorTypes() As Factors.FactorType
    Private DefaultIndex As Integer
    ''' <summary>
    ''' InputFilePath and the other String fields start as Nothing, not as an empty string, until
    ''' something assigns them.
    ''' </summary>
    Private InputFilePath As String
    Private OutputFilePath As String
    Private LabelX As String
    Private LabelY As String
    Private NoteText As String
    Private ExportFileName As String
    Private ErrorMessage As String
    Private RunNumber As Integer
    Private Seed As Integer
    Private DegreesOfFreedom As Double
    Private ColumnIndex As Integer
    Private RowIndex As Integer
    Private StartIndex As Integer
    Private EndIndex As Integer
    Private ReportTitle As String
    Private ParentPanel As FENBEFEN.PanelFrm
    Private Factors() As Factors.FactorType
    Private PageCount As Integer
    Private CategoryIndex As Integer
    Private SourceName As String
    Private Ranks() As Integer
    Private ColumnNames() As String
    Private Priority As Integer
    Private Ratio As Double
    Private CategoryType As CategoryModels.MLCatType
    Private Report As ReportTypes.HeType
    Private Width As Integer
    Private Height As Integer
    Private LeftMargin As Integer
    Private TopMargin As Integer
    Private RightMargin As Integer
    Private BottomMargin As Integer
    Private Columns As Integer
    Private Rows As Integer
    Private FontSize As Integer
    Private PrimaryScatterInput As ReportTypes.ScatPlotInType
    Private SecondaryScatterInput As ReportTypes.ScatPlotInType
    Private Offset As Integer
    ''' <summary>
    ''' Step is a Visual Basic keyword, so the brackets are needed to use it as a field name; code
    ''' refers to it as [Step] or Me.Step.
    ''' </summary>
    Private [Step] As Integer
    Private MinValue As Integer
    Private MaxValue As Integer
    Private ItemCount As Integer
    Private TotalCount As Integer
    Private FirstIndex As Integer
    Private LastIndex As Integer
    Private CurrentIndex As Integer
    Private PreviousIndex As Integer
    Private GroupIndex As Integer
    Private TrialCount As Integer
    Private ResultCount As Integer
    Private SampleIndex As Integer
    Private ObservationCount As Integer
    Private DisplayWidth As Integer
    Private DisplayHeight As Integer
    Private OffsetX As Integer
    Private OffsetY As Integer
    Private ScaleFactor As Double
    Private Precision As Integer
    Private _linesOnPage As Integer
    Private Flags As Integer
    Private LowerBound As Double
    Private UpperBound As Double
    Private SelectedRow As Integer
    Private Data As Cox.InputData
    Private SecondaryPlotSettings As Cox.InputData
    Private IterationLimit As Integer
    Private ReferenceIndex As Integer
    Private MaxCount As Integer
    Private Means() As Double
    Private Variances() As Double
    Private LoopCount As Integer
    Private SubModel As ModelTypes.MLSubModelType
    Private SecondarySubModel As ModelTypes.MLSubModelType
    Private TertiarySubModel As ModelTypes.MLSubModelType
    Private PrintFormat As MatrixPrinter.MatPrintType
    Private PendingIndex As Integer
    Private Baseline2 As Double
    Private Mode As Integer
    Private Epsilon As Double
    Private Divisor As Integer
    Private Multiplier As Integer
    Private Exponent As Integer
    Private Rank As Integer
    Private Capacity As Integer
    Private LayerItems() As ReportTypes.CellRecord
    Private Observations() As PoissonModels.MLObsType
    Private ObservationHistory() As PoissonModels.MLObsType
    ''' <summary>
    ''' RawValues and the arrays after it are Object-typed, so reading an element back as a number
    ''' or string needs a cast or a late-bound conversion at run time.
    ''' </summary>
    Private RawValues() As Object
    Private RawInputs() As Object
    Private RawOutputs() As Object
    Private RawParameters() As Object
    Private RawCache() As Object
    Private Generation As Integer
    Private Intercept As Double
    Private DetailRows() As PoissonModels.PoisSSDetType
    Private PValue As Double
    Private Residuals() As Double
    Private SummaryRows() As PoissonModels.PoisSSSumType
    Private ModelName As String
    Private Cell As SectionVariable.ResultSet
    Private ChiSquare As Double
    Private PValue2 As Double
    Private Weights() As Double
    Private BinCount As Integer
    Private StandardError As Double
    Private Iteration As Integer
    Private ItemLabels() As String
    Private Indices() As Integer
    Private SeparatorText As String
    Private LineNames() As String
    ''' <summary>
    ''' A fixed size of 17 in Visual Basic means upper bound 17, so this holds 18 RulerType entries,
    ''' indices 0 through 17, allocated when the object is built.
    ''' </summary>
    Private Rulers(17) As ReportTypes.RulerType
    Private Alignment As Integer
    Private Positions() As Integer
    Private Margin As Integer
    Private Padding As Integer
    Private Gap As Double
    Private SectionCount2 As Integer
    ''' <summary>
    ''' Upper bound 1 gives exactly two SectionListType slots, indices 0 and 1; SectionCount and
    ''' SectionIndex are separate integers, and nothing here limits them to these bounds.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    Private SectionCount As Integer
    Private SectionIndex As Integer
    Private SeriesItems() As ChartTypes.LinePlotPart
    Private Scale As Double
    Private ColorIndex As Integer
    Private StyleIndex As Integer
    Private Slope As Double
    Private ClassifiedSum As Double
    Private Predictions() As Double
    Private Counts() As Integer
    Private Repetitions As Integer
    Private Sequence As Integer
    ''' <summary>
    ''' Short is a 16-bit signed integer, so Flag holds only -32768 to 32767, unlike the Integer
    ''' fields around it.
    ''' </summary>
    Private Flag As Short
    Private Reference As Double
    Private Samples() As Double
    Private Attempts As Integer
    Private ExtraValues() As Object
    Private Phase As Integer
    ''' <summary>
    ''' Three-dimensional Double array with no bounds; ReDim must give all three dimensions before
    ''' use, and ReDim Preserve can change only the last one.
    ''' </summary>
    Private Cube(,,) As Double
    Private Vector() As Double
    Private ChartOptionsValue As ReportTypes.AxisSettingsType
    Private Phase2 As Integer
    Private CategoryLabel As String
    Private FileSuffix As String
    Private Caption As String
    Private Magnitude As Double
    Private Turns As Integer
    Private HeaderCount As Integer
    Private Level As Integer
    Private Category As Integer
    Private Values() As DataTypes.ValueType
    Private TreatmentFactors() As Factors.FactorType
    ''' <summary>
    ''' Two String slots, indices 0 and 1, created with the object but each Nothing until assigned.
    ''' </summary>
    Private Headers(1) As String
    Private LowerLimit As Double
    Private CurrentX As Double
    ''' <summary>
    ''' Parameters, Arguments and Metadata are untyped Object arrays that start as Nothing, so code
    ''' must allocate them before it stores any element.
    ''' </summary>
    Private Parameters() As Object
    Private DescriptionText As String
    Private Arguments() As Object
    Private Bias As Double
    Private Bucket As Integer
    Private Weight As Double
    Private BlockFactors() As Factors.FactorType
    Private Cost As Double
    Private Baseline As Double
    Private Gamma As Double
    Private Metadata() As Object
    Private Tag As String
    Private Version As Integer
    ''' <summary>
    ''' NestedFactors, TreatmentFactors and BlockFactors are separate FactorType arrays, each
    ''' Nothing until allocated, so filling one does not size the others.
    ''' </summary>
    Private NestedFactors() As Factors.FactorType
    ''' <summary>
    ''' Delta, like Gamma, Bias and the other Double fields, is 0.0 until assigned, so dividing by
    ''' one of these before it is set gives Infinity or NaN, not an exception.
    ''' </summary>
    Private Delta As Double
End Class
End Namespace
