Namespace Reporting
''' <summary>
''' Settings of the control charts and the records of the runs tests report.
''' </summary>
Partial Module ChartModels

    ''' <summary>
    ''' Grouping variable kinds of the runs tests report.
    ''' </summary>
    Public Enum AlignmentKind
        Male = 0
        Female = 1
        Neutral = 2
        Other = 3
    End Enum

    ''' <summary>
    ''' Rows used for the trend line and limits. The values are those the chart settings store
    ''' in CalcRows.Method.
    ''' </summary>
    Public Enum CalcRowsTypes
        FirstAndLastRow = 0
        SpecifiedStartEndRows = 1
        AllRows = 2
        LastNRows = 3
        SelectedRowsFromGrid = 4
        SelectedColumnFromGrid = 5
    End Enum

    ''' <summary>
    ''' The center that the runs are counted about.
    ''' </summary>
    Public Enum CenterType
        Mean = 0
        Median = 1
        Mode = 2
        UserValue = 3
    End Enum

    ''' <summary>
    ''' Kinds of hypothesis of the report.
    ''' </summary>
    Public Enum LayoutKind
        OneSided = 0
        Equivalence = 1
        NonInferiority = 2
        Superiority = 3
    End Enum

    ''' <summary>
    ''' PrimaryFlag values; 0 means no primary limits.
    ''' </summary>
    Public Enum PrimaryFlagTypes
        No = 0
    End Enum

    ''' <summary>
    ''' RangeChart values; 0 means no range chart.
    ''' </summary>
    Public Enum RangeChartTypes
        No = 0
    End Enum

    ''' <summary>
    ''' How much of the report is written.
    ''' </summary>
    Public Enum ScaleMode
        Full = 0
        Body = 1
        Appendix = 2
    End Enum

    ''' <summary>
    ''' SecondaryFlag values; 0 means no secondary limits.
    ''' </summary>
    Public Enum SecondaryFlagTypes
        No = 0
    End Enum

    ''' <summary>
    ''' How a value equal to the center (or to the previous value) is counted.
    ''' </summary>
    Public Enum TieHandling
        Positive = 0
        Negative = 1
        Previous = 2
        Ignore = 3
    End Enum

    ''' <summary>
    ''' Data and results of the runs tests: runs above and below the center, runs up and down,
    ''' and runs of the categories. Arrays are used from index 1.
    ''' </summary>
    <Serializable()> Structure ChartData
        Dim CategoryCount As Integer
        Dim CenterChoice As Integer
        Dim CenterText As String
        Dim CenterValue As Double
        Dim ColumnCount As Integer
        Dim ColumnNames() As String
        Dim Count As Integer
        Dim DesignText As String
        Dim DirectionCount As Integer
        Dim Directions() As Integer
        Dim DroppedCount As Integer
        Dim ExcludedRows As Integer
        Dim ExpectedRuns As Double
        Dim FirstAlternative As Integer
        Dim FirstCount As Integer
        Dim FirstGroupType As Integer
        Dim FirstValue As Double
        Dim FirstValueB As Double
        Dim GroupCounts() As Integer
        Dim GroupCountsB() As Integer
        Dim GroupNames() As String
        Dim GroupStatistics() As Double
        Dim GroupStatisticsB() As Double
        Dim GroupVariable As String
        Dim Kind As Integer
        Dim LongestRun As Integer
        Dim LongestRunCategory As Integer
        Dim LongestRunStart As Integer
        Dim Margin As Double
        Dim MaximumRuns As Double
        Dim MaxRunLength As Integer
        Dim Mean As Double
        Dim Median As Double
        Dim MinimumRuns As Double
        Dim Mode As Double
        Dim ModeValue As Double
        Dim PrimaryFooter1 As Double
        Dim PrimaryFooter2 As Double
        Dim PrimaryFooter3 As Double
        Dim ResponseVariable As String
        Dim RowCount As Integer
        Dim RowNames() As String
        Dim RowsUsed As Integer
        Dim RunCount As Integer
        Dim RunDroppedCount As Integer
        Dim RunLengthCounts(,) As Integer
        Dim RunLengthTotal As Integer
        Dim RunTieCount As Integer
        Dim RunTieOption As Integer
        Dim SecondAlternative As Integer
        Dim SecondaryFooter1 As Double
        Dim SecondaryFooter2 As Double
        Dim SecondaryFooter3 As Double
        Dim SecondaryRowCount As Integer
        Dim SecondaryRowNames() As String
        Dim SecondCount As Integer
        Dim SecondGroupType As Integer
        Dim SecondSuffix As String
        Dim SecondValue As Double
        Dim SecondValueB As Double
        Dim Signs() As Integer
        Dim Statistic As Double
        Dim SubType As Integer
        Dim Suffix As String
        Dim TestStatistic As Double
        Dim TestStatisticB As Double
        Dim ThirdValue As Double
        Dim ThirdValueB As Double
        Dim TieCount As Integer
        Dim TieOption As Integer
        Dim TotalCount As Integer
        Dim TotalCountB As Integer
        Dim TotalRows As Integer
        Dim UpDownExpectedRuns As Double
        Dim UpDownLongestRun As Integer
        Dim UpDownLongestRunCategory As Integer
        Dim UpDownLongestRunStart As Integer
        Dim UpDownMaximumRuns As Double
        Dim UpDownMaxRunLength As Integer
        Dim UpDownMinimumRuns As Double
        Dim UpDownRunCount As Integer
        Dim UpDownRunLengthCounts(,) As Integer
        Dim UpDownRunLengthTotal As Integer
        Dim UserValue As Double
        Dim Values() As Double
        Dim VariableLabel As String

        ''' <summary>The group names, as the detail table reads them.</summary>
        ReadOnly Property GroupLabels As String()
            Get
                Return GroupNames
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' One section of the runs tests report (indexed by CountingHelpers.ColumnIndex) with the
    ''' result of its test.
    ''' </summary>
    <Serializable()> Structure ColumnSetting
        Dim CategoryCount As Integer
        Dim CategoryCounts() As Integer
        Dim Count As Integer
        Dim ExpectedRuns As Double
        Dim LevelCount As Integer
        Dim Levels() As Double
        Dim MaximumRuns As Double
        Dim Mean As Double
        Dim MinimumRuns As Double
        Dim OtherCount As Integer
        Dim Percent As Double
        Dim Probability1 As Double
        Dim Probability2 As Double
        Dim Probability3 As Double
        Dim RunCount As Integer
        Dim Selected As Integer
        Dim ShowFlag As Integer
        Dim TestValue As Double
        Dim ValueCount As Integer
    End Structure

End Module
End Namespace
