' Declares the private state of a Friend, NotInheritable class in the Reporting namespace, and
' nothing else: integer counters and indices, strings, doubles, untyped Object slots, dynamic
' arrays, and single records whose types come from other namespaces. Every field starts at its
' Visual Basic default until assigned: 0 for Integer and Double, and Nothing for String, Object
' and array fields.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator

    Private Caption As String

    Private FirstLine As String
    Private SecondLine As String
    ''' <summary>
    ''' These Integer fields are 32-bit signed, so each holds values from -2,147,483,648 to
    ''' 2,147,483,647.
    ''' </summary>
    Private AlphaCount As Integer
    Private PointCount As Integer
    Private GroupSize As Integer
    Private SubgroupCount As Integer
    Private FirstIndex As Integer
    Private LastIndex As Integer
    Private RowIndex As Integer
    Private ColumnIndex As Integer
    Private LowerBoundIndex As Integer
    Private UpperBoundIndex As Integer
    Private Iterations As Integer
    Private Precision As Integer
    Private DecimalPlaces As Integer
    Private Summary As String
    Private SignalCount As Integer
    Private NoteCount As Integer
    Private ReportMode As Integer

    Private DataFileName As String
    Private OutputPath As String
    Private Comment As String

    Private ColorIndex As Integer
    Private LineStyle As Integer

    Private ColumnHeader As String
    Private RowHeader As String
    Private FormulaText As String
    Private Label As String
    ''' <summary>
    ''' LowerLimit and UpperLimit both start at 0.0, so they are equal until at least one is
    ''' assigned.
    ''' </summary>
    Private LowerLimit As Double
    Private UpperLimit As Double
    Private Scale As Integer
    Private Tag As String
    Private Threshold As Double
    Private Weight As Double
    Private FooterText As String
    Private ResultCode As Integer
    Private LoopIndex As Integer
    Private Offset As Integer

    Private NotesText As String
    Private SummaryText As String
    Private DetailText As String
    Private HeaderText As String
    Private Rows As Integer
    Private Columns As Integer
    Private MethodName As String
    Private Alpha As Double
    Private SampleSize As Integer
    Private HypoProbValue As Double
    Private Sigma As Double
    Private Mode As Integer
    Private Kind As Integer
    ''' <summary>
    ''' Option and Step are Visual Basic keywords, so the brackets are required to declare fields
    ''' with these names; after a dot, as in Me.Option, the brackets are not needed.
    ''' </summary>
    Private [Option] As Integer
    ''' <summary>
    ''' EnableNormalityTest, EnableCleanup, EnableSecondPass and EnableFirstPass are Integer rather
    ''' than Boolean, so each can hold any integer value, not only two states.
    ''' </summary>
    Private EnableNormalityTest As Integer
    Private Flag As Integer
    Private [Step] As Integer
    Private EnableCleanup As Integer
    Private EnableSecondPass As Integer
    Private EnableFirstPass As Integer
    Private Bucket As Integer
    Private Direction As Integer
    Private Width As Integer
    Private Height As Integer
    Private Margin As Integer
    Private Padding As Integer
    Private Spacing As Integer
    Private TotalCount As Integer
    Private Count As Integer
    Private Index As Integer
    Private Value As Integer
    Private Limit As Integer
    Private Capacity As Integer
    Private StartIndex As Integer
    Private EndIndex As Integer
    Private Anchor As Integer
    Private Gap As Integer
    Private SeriesName As String
    Private AxisName As String
    Private GroupName As String
    Private LegendText As String

    Private SigmaLow As Double
    Private MedianRank As Double
    Private MeanLow As Double
    Private MeanHigh As Double
    Private RangeLow As Double
    Private RankSpread As Double
    Private UpperRank As Double
    Private LowerRank As Double
    Private TrendValue As Double
    Private VarianceEstimate As Double
    Private StdError As Double
    Private Dispersion As Double
    Private GroupNumber As Integer
    Private Tally As Integer

    ''' <summary>
    ''' Object fields accept any value; a Double or Integer stored here is boxed and must be
    ''' converted back before typed arithmetic.
    ''' </summary>
    Private ParameterValue As Object
    Private CachedResult As Object
    Private RawData As Object
    Private Tag2 As Object

    ''' <summary>
    ''' Arrays declared with empty parentheses are Nothing until ReDim or an assignment gives them
    ''' bounds, so calling UBound on them or reading their Length before then throws.
    ''' </summary>
    Private SortedValues() As Double
    ''' <summary>
    ''' Whether these record fields start as Nothing or as zero-filled values depends on whether
    ''' each type is a class or a structure.
    ''' </summary>
    Private MeanResults As Boundaries.MeanType
    Private IntValues() As Integer
    Private StringValues() As String
    Private HeTestResult As ReportTypes.HeType

    Private PlotIndexes() As Integer
    Private ScatterInputA As ReportTypes.ScatPlotInType
    Private ScatterInputB As ReportTypes.ScatPlotInType
    Private MeanSeriesA As Boundaries.MeanType

    Private MeanSeriesB As Boundaries.MeanType

    Private ValuesA() As Double
    Private ValuesB() As Double
    Private ValuesC() As Double

    Private NormTestA As Grid.NormTestType
    Private NormTestB As Grid.NormTestType
    Private NormTestC As Grid.NormTestType
    Private LabelsA() As String
    Private Labels() As String
    Private T2Result As SectionVariable.T2Type

    Private Ruler As ReportTypes.RulerType
    Private RulerSpecs() As ReportTypes.RulerType

    Private SectionLists() As ReportTypes.SectionListType
    Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType

    Private ScatterPlotMaker As ReportTypes.ScatPlotMakeType

    Private ValuesD() As Double
    Private ValuesE() As Double
    Private SumValues() As Double

    Private Profiles() As BootSettings.ChartSeries
    Private AxisSettings As ReportTypes.AxisSettingsType
    Private MeanOptions As Boundaries.MeanOptionsType
    Private Entries() As ReportTypes.CellRecord


    ''' <summary>
    ''' BoxedValueA through BoxedValueP are sixteen separate Object slots, each starting as Nothing.
    ''' </summary>
    Private BoxedValueA As Object
    Private BoxedValueB As Object
    Private BoxedValueC As Object
    Private BoxedValueD As Object
    Private BoxedValueE As Object
    Private BoxedValueF As Object
    Private BoxedValueG As Object
    Private BoxedValueH As Object
    Private BoxedValueI As Object
    Private BoxedValueJ As Object
    Private BoxedValueK As Object
    Private BoxedValueL As Object
    Private BoxedValueM As Object
    Private BoxedValueN As Object
    Private BoxedValueO As Object
    Private BoxedValueP As Object


    ''' <summary>
    ''' DataTypes.ValueType is a type in the DataTypes namespace; the qualifier keeps it from
    ''' resolving to System.ValueType.
    ''' </summary>
    Private ValueRecordA As DataTypes.ValueType
    Private ValueRecordB As DataTypes.ValueType
    Private ValueRecordC As DataTypes.ValueType
    Private ValueRecordD As DataTypes.ValueType

    Private BoxedValueQ As Object
    Private BoxedValueR As Object
    Private BoxedValueS As Object
    Private BoxedValueT As Object
    Private BoxedValueU As Object
    Private BoxedValueV As Object
    Private BoxedValueW As Object
    Private BoxedValueX As Object

    ''' <summary>
    ''' Object arrays like BoxedValuesA can mix element types, and each element starts as Nothing
    ''' after a ReDim.
    ''' </summary>
    Private BoxedValuesA() As Object
    Private LabelsB() As String
    Private LabelsC() As String
    Private WilcoxonResult As PowerModel.WilcoxonType

    Private ValuesF() As Double
    Private BoxedValuesB() As Object
    Private ValuesG() As Double
    Private BoxedValuesC() As Object
    Private BoxedValueY As Object
    Private IndexesA() As Integer
    Private IndexesB() As Integer

    ''' <summary>
    ''' Panel holds a reference typed as PanelFrm from the FENBEFEN namespace; it is Nothing until
    ''' assigned.
    ''' </summary>
    Private Panel As FENBEFEN.PanelFrm

    Private ReportText As String
    Private CountA As Integer

    Private CountB As Integer
    Private CountC As Integer
    Private CountD As Integer
    Private SeriesIndexA As Integer
    Private SeriesIndexB As Integer

    ''' <summary>
    ''' As Doubles, StatA and StatB never raise an error on division by zero: 1/0 gives Infinity and
    ''' 0/0 gives NaN, and either value carries through any later arithmetic.
    ''' </summary>
    Private StatA As Double
    Private StatB As Double

End Class

End Namespace
