' Holds the private state of the AnalysisParameters class as plain fields: numbers, labels,
' arrays, structures and Object slots, none with an initializer. Every field is Private, and the
' class is Friend and NotInheritable, so this state can only be read or changed by members of this
' class within the same assembly. Because nothing here assigns a value, each field starts at its
' Visual Basic default. Numbers start at zero, and strings, arrays and Object fields start as
' Nothing. The one exception is Rulers, which is allocated where it is declared.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisParameters
        Private BaseRate As Double
        Private LabelOne As String
        Private TargetValue As Double
        Private LabelTwo As String
        Private Decimals As Integer
        Private BreakParameter As ReportTypes.BreakParmType
        ''' <summary>
        ''' Factors, RowFactors and AllFactors are separate dynamic arrays that start as Nothing.
        ''' Before indexing any of them, code must give it storage with ReDim or assign it an array,
        ''' or the access throws NullReferenceException.
        ''' </summary>
        Private Factors() As Factors.FactorType
        Private RowCount As Integer
        Private BreakRow As Integer
        Private BreakCol As Integer
        Private DiscountFactor As Double
        Private Maximum As Double
        Private PercentText As String
        Private Mode As Integer
        Private Columns As Integer
        Private XAxisLabel As String
        Private TitleText As String
        Private HeaderText As String
        Private FooterText As String
        Private Caption2 As String
        Private OutputPath As String
        Private Comment As String
        Private ErrorMessage As String
        ''' <summary>
        ''' This field only holds a reference to a form. Declaring it does not create a form, so it
        ''' stays Nothing until something assigns one.
        ''' </summary>
        Private Panel As FENBEFEN.PanelFrm
        Private RowFactors() As Factors.FactorType
        Private HeData As ReportTypes.HeType
        Private AbsoluteValue As Double
        Private Tolerance As Double
        Private Ratio As Double
        ''' <summary>
        ''' Structure-typed fields such as BoxPlotInput, HeData and the Boundaries types hold their
        ''' own copy of the value. Changing a copy taken from one of these fields does not change
        ''' the field itself.
        ''' </summary>
        Private BoxPlotInput As BoxPlotRendering.BoxPlotInStructure
        Private InputType As FENBEFEN.Enums._InputType
        Private Weight As Double
        Private ColumnOneName As String
        Private ColumnTwoName As String
        Private GroupName As String
        Private ResponseName As String
        Private EqualVariance As Boundaries.EqualVarianceType
        Private MeanKind As Boundaries.MeanType
        Private AlternativeMeanKind As Boundaries.MeanType
        Private PairCount As Integer
        Private ColumnCount As Integer
        ''' <summary>
        ''' SampleOne and SampleTwo are two independent Double arrays. Neither array's length is
        ''' tied to PairCount or ObservationCount by anything declared here, so code that walks both
        ''' arrays must check their bounds itself.
        ''' </summary>
        Private SampleOne() As Double
        Private SampleTwo() As Double
        Private MannWhitney As Boundaries.MannWhitneytype
        Private GroupIndexes() As Integer
        Private NormTestOne As Grid.NormTestType
        Private NormTestTwo As Grid.NormTestType
        Private ColumnMax As Integer
        Private LineCount As Integer
        Private PageIndex As Integer
        Private ItemCount As Integer
        Private ColumnIndex As Integer
        Private Rows() As ReportTypes.CellRecord
        ''' <summary>
        ''' Cells is an Object array. Each element is late-bound and may hold any type, including
        ''' Nothing, so reads need a type check or conversion.
        ''' </summary>
        Private Cells() As Object
        Private MinValue As Double
        Private MaxValue As Double
        Private Mean As Double
        Private DataSourceName As String
        Private Description As String
        Private Seed As Integer
        Private StdDeviation As Double
        Private ObservationCount As Integer
        Private DecimalPlaces As Integer
        Private Offset As Integer
        Private Labels() As String
        Private Width As Integer
        Private Height As Integer
        ''' <summary>
        ''' In Visual Basic the number in parentheses is the upper bound. Rulers(23) therefore has
        ''' 24 elements, indexed 0 to 23, all allocated when the class is created. An index of 24 or
        ''' more throws IndexOutOfRangeException.
        ''' </summary>
        Private Rulers(23) As ReportTypes.RulerType
        Private ListIndex As Integer
        Private SectionLists() As ReportTypes.SectionListType
        Private CountA As Integer
        Private CountB As Integer
        Private Limit As Integer
        Private Bottom As Integer
        Private Code As Integer
        Private CountC As Integer
        Private CountD As Integer
        Private Level As Integer
        Private Depth As Integer
        Private Rank As Integer
        Private Group As Integer
        Private Revision As Integer
        Private Lower As Double
        Private Upper As Double
        Private LowerValues() As Double
        Private UpperValues() As Double
        Private Sigma As Double
        Private Alpha As Double
        Private Beta As Double
        Private Gamma As Double
        Private Items() As BootSettings.ChartSeries
        Private OutputFileName As String
        Private TemplateName As String
        Private _ttest As Boundaries.Ttest2TwoMeansType
        ''' <summary>
        ''' The Object fields from here onward are typed only as Object. Any member called on them
        ''' is resolved at run time, so a wrong member name or a Nothing value fails only when the
        ''' code runs.
        ''' </summary>
        Private ResultObject As Object
        Private Statistic As Double
        Private DegreesOfFreedom As Integer
        Private ColIndex As Integer
        Private RawResult As Object
        Private FitResult As Object
        Private ModelResult As Object
        Private CachedResult As Object
        Private SourceObject As Object
        Private ReportObject As Object
        Private PlotObject As Object
        Private ChartObject As Object
        Private ExportObject As Object
        Private ColorIndex As Integer
        Private MinimumValue As DataTypes.ValueType
        Private MaximumValue As DataTypes.ValueType
        Private Kind As Integer
        Private StartValue As DataTypes.ValueType
        Private EndValue As DataTypes.ValueType
        Private Magnitude As Integer
        Private Extent As Integer
        Private CellValue As Object
        Private HeaderValue As Object
        Private RowValue As Object
        Private ColumnValue As Object
        Private TotalValue As Object
        Private SubtotalValue As Object
        Private GroupValue As Object
        Private TagValue As Object
        Private SelectedItem As Object
        Private FocusItem As Object
        Private Caption As String
        Private Prefix As String
        Private Suffix As String
        Private Format As String
        Private DefaultValue As Object
        Private CurrentValue As Object
        Private PreviousValue As Object
        Private ValueSource As Object
        Private SelectedValue As Object
        Private UserValue As Object
        Private SavedValue As Object
        ''' <summary>
        ''' The Show fields are Integers, not Booleans, and all of them start at 0. Any test on them
        ''' should compare against the values the code actually stores rather than assume True or
        ''' False.
        ''' </summary>
        Private ShowGridLines As Integer
        Private ShowLabels As Integer
        Private ShowTitle As Integer
        Private ShowNotes As Integer
        Private ShowLegend As Integer
        Private ShowAxes As Integer
        Private ShowTotals As Integer
        Private ShowFooter As Integer
        Private ShowHeader As Integer
        Private ShowBorders As Integer
        Private ShowValues As Integer
        Private ShowPercentages As Integer
        Private ShowMarkers As Integer
        Private Headings() As String
        Private Names() As String
        Private Values() As Double
        Private Scale As Double
        Private Coefficients() As Double
        Private Residuals() As Double
        Private Intercept As Double
        Private Predictions() As Double
        Private RowLabels() As String
        Private ColumnLabels() As String
        ''' <summary>
        ''' Matrix is a two-dimensional array that starts as Nothing. It must be sized with ReDim
        ''' Matrix(r, c) before use. For example, ReDim Matrix(2, 3) gives 3 rows by 4 columns,
        ''' because both bounds are inclusive.
        ''' </summary>
        Private Matrix(,) As Double

        Private ExtraData As Object
        ''' <summary>
        ''' Mode2 is a separate field from Mode. Setting one does not change the other.
        ''' </summary>
        Private Mode2 As Integer
        Private ReportName As String
        Private AllFactors() As Factors.FactorType

    End Class
End Namespace
