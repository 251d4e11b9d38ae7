Namespace Reporting
''' <summary>
''' Records of report rows and options.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class PrintRecords

    ''' <summary>
    ''' An estimate and its limits.
    ''' </summary>
    <Serializable()> Public Structure EstimateLimits
        ''' <summary>
        ''' Lower, Upper and Value are separate fields, and nothing in the structure keeps Lower ≤
        ''' Value ≤ Upper. The code that fills an EstimateLimits decides whether that order holds.
        ''' </summary>
        Dim Lower As Double
        Dim Upper As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' One stored estimate of a sample size record file.
    ''' </summary>
    <Serializable()> Public Structure OutputRecord
        ''' <summary>
        ''' The structure puts no range on ItemIndex or VarIndex. A declared but unfilled record
        ''' holds 0 in both and 0.0 in Value.
        ''' </summary>
        Dim ItemIndex As Integer
        Dim Value As Double
        Dim VarIndex As Integer
    End Structure

    ''' <summary>
    ''' Settings and results of a two-proportion or correlation report. The twenty-odd result
    ''' parts all have the StatResult shape; each uses the fields its report fills.
    ''' </summary>
    <Serializable()> Public Structure ReportOptions
        ''' <summary>
        ''' The label and format Strings of a new ReportOptions start as Nothing, not as empty text.
        ''' A reader that joins or measures them must allow for that.
        ''' </summary>
        Dim AlphaLabel As String
        Dim AlternativeType As Integer
        ''' <summary>
        ''' BaseStat and the other StatResult parts are structures held by value, and StatResult has
        ''' only Doubles, Strings and an EstimateLimits. Assigning one ReportOptions to another
        ''' therefore copies every result, and changing the copy leaves the original as it was.
        ''' </summary>
        Dim BaseStat As StatResult
        Dim BetaPuiss As Double
        ''' <summary>
        ''' Cells and Table are two separate TableCounts. Writing the counts of one does not change
        ''' the other.
        ''' </summary>
        Dim Cells As TableCounts
        Dim ComparisonEstimate As StatResult
        Dim ConfAlpha As Double
        Dim ConfidenceData As StatResult
        Dim ConfidenceData2 As StatResult
        Dim ConfidenceLabel As String
        Dim CorrReportType As Integer
        Dim CorrTestOfSignificance As Integer
        ''' <summary>
        ''' Count11 to Count22 here are separate storage from the Count fields inside Cells and
        ''' Table. Setting Count11 = 4 leaves Cells.Count11 and Table.Count11 at 0 until they are
        ''' set themselves.
        ''' </summary>
        Dim Count11 As Double
        Dim Count12 As Double
        Dim Count21 As Double
        Dim Count22 As Double
        Dim CriticalValue As Double
        Dim cv1 As String
        Dim cv3 As String
        Dim Delta As Double
        Dim DeltaMu As Double
        Dim DeltaMuPoint5 As Double
        Dim Density As EstimateLimits
        Dim EighthStat As StatResult
        Dim EleventhStat As StatResult
        Dim EstimateFormat As String
        Dim FifthStat As StatResult
        Dim FirstRatio As EstimateLimits
        Dim FirstSeries As StatResult
        Dim FirstStat As StatResult
        Dim FourthMeasure As EstimateLimits
        Dim FourthStat As StatResult
        ''' <summary>
        ''' The HasPair flags are Integers, not Booleans, and each starts at 0.
        ''' </summary>
        Dim HasPairEight As Integer
        Dim HasPairFive As Integer
        Dim HasPairFour As Integer
        Dim HasPairOne As Integer
        Dim HasPairSeven As Integer
        Dim HasPairSix As Integer
        Dim HasPairThree As Integer
        Dim HasPairTwo As Integer
        Dim HeadingText As String
        Dim HPosit As Integer
        Dim HypoType As Integer
        Dim IC As Integer
        Dim LabelY As String
        Dim LevelLabel As String
        Dim LowerLabel As String
        Dim LowerTailTest As StatResult
        Dim MeanLabel As String
        Dim Mode As Integer
        ''' <summary>
        ''' N11 to N22 are kept apart from Count11 to Count22 and from the N fields of the nested
        ''' TableCounts. No field here is derived from another.
        ''' </summary>
        Dim N11 As Double
        Dim N12 As Double
        Dim N21 As Double
        Dim N22 As Double
        Dim NinthStat As StatResult
        Dim NomIC As String
        Dim NomStat As String
        Dim optbox As Integer
        Dim optbox2 As Integer
        Dim optbox3 As Integer
        Dim optbox4 As Integer
        Dim Option1Stat As EstimateLimits
        Dim Option2Stat As EstimateLimits
        Dim Option4Stat As EstimateLimits
        Dim OptionFive As Integer
        Dim OptionSix As Integer
        Dim PairCount As Integer
        Dim PercentFormat As String
        Dim PlotAlpha As Double
        Dim PlotLabel As String
        Dim PowerLabel As String
        Dim ProbFormat As String
        Dim ProbGreater As EstimateLimits
        Dim ProbLabelPrefix As String
        Dim ProbThreshold As Double
        Dim rCorrel As StatResult
        Dim ReferenceEstimate As StatResult
        Dim RowName As String
        Dim SampleLabel As String
        Dim SecondRatio As EstimateLimits
        Dim SecondSeries As StatResult
        Dim SecondStat As StatResult
        Dim SeventhStat As StatResult
        Dim ShowLowerTailReport As Integer
        Dim ShowTwoSidedReport As Integer
        Dim ShowUpperTailReport As Integer
        Dim SixthStat As StatResult
        Dim StatType As Integer
        Dim Table As TableCounts
        Dim TenthStat As StatResult
        Dim ThirdFormat As String
        Dim ThirdStat As StatResult
        Dim TsFormat As String
        Dim TwoSidedTest As StatResult
        Dim UpperLabel As String
        Dim UpperTailTest As StatResult
        Dim ValueFormat As String
        Dim values As StatResult
        Dim valuesComp As StatResult
        Dim ZValue As Double
    End Structure

    ''' <summary>
    ''' One row of a linear or quadratic programming model.
    ''' </summary>
    <Serializable()> Public Structure RowData
        ''' <summary>
        ''' bVar and Coefficients are arrays, so copying a RowData copies only the references.
        ''' Changing an element through the copy also changes it in the original row.
        ''' </summary>
        Dim bVar() As Double
        Dim Coefficients() As Double
        Dim Constraint As String
        Dim FunctionCode As Integer
        Dim FunctionRHS As Double
        Dim Label As String
        Dim ObsNum As Integer
        Dim OrigRow As Integer
        Dim Relation As String
        Dim Response As Integer
        Dim RightHandSide As Double
        Dim Row As Integer
        Dim RowHeader As String
        Dim RowLabel As String
        Dim RowNumber As Integer
        Dim RowType As Integer
        Dim ShadowPrice As Double
        Dim SourceRow As Integer
        Dim sVar As String
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' One data row of a discriminant table: its row number, filter flag, actual and predicted group.
    ''' </summary>
    <Serializable()> Public Structure RowInfo
        ''' <summary>
        ''' _currentRow is the storage behind both RowNumber and RecordNumber, so setting either one
        ''' changes what the other returns.
        ''' </summary>
        Dim _currentRow As Integer
        Dim _recordFlag As Integer
        ''' <summary>
        ''' _recordGroup is read and written both by RecordGroup and by Value1.
        ''' </summary>
        Dim _recordGroup As Integer
        ''' <summary>
        ''' BestGroup is a public field that Value2 also reads and writes. Either name changes the
        ''' same value.
        ''' </summary>
        Dim BestGroup As Integer
        Dim MissingCount As Integer
        ''' <summary>
        ''' MissingCount and Weight have no property aliases and are reached only as fields.
        ''' </summary>
        Dim Weight As Double

        ''' <summary>
        ''' The table pass reads under these names what the data pass stores in _currentRow,
        ''' _recordFlag, _recordGroup and BestGroup.
        ''' </summary>
        Public Property RowNumber As Integer
            Get
                Return _currentRow
            End Get
            Set(ByVal value As Integer)
                _currentRow = value
            End Set
        End Property
        ''' <summary>
        ''' RecordNumber shares _currentRow with RowNumber. After RowNumber = 12, RecordNumber
        ''' returns 12, and setting RecordNumber = 5 makes RowNumber 5.
        ''' </summary>
        Public Property RecordNumber As Integer
            Get
                Return _currentRow
            End Get
            Set(ByVal value As Integer)
                _currentRow = value
            End Set
        End Property
        Public Property RecordFlag As Integer
            Get
                Return _recordFlag
            End Get
            Set(ByVal value As Integer)
                _recordFlag = value
            End Set
        End Property
        Public Property RecordGroup As Integer
            Get
                Return _recordGroup
            End Get
            Set(ByVal value As Integer)
                _recordGroup = value
            End Set
        End Property
        ''' <summary>
        ''' Value1 is a second name for _recordGroup. After RecordGroup = 3, Value1 returns 3, and
        ''' setting Value1 = 2 makes RecordGroup 2.
        ''' </summary>
        Public Property Value1 As Integer
            Get
                Return _recordGroup
            End Get
            Set(ByVal value As Integer)
                _recordGroup = value
            End Set
        End Property
        ''' <summary>
        ''' Value2 is a second name for BestGroup, so writing Value2 = 4 sets BestGroup to 4.
        ''' </summary>
        Public Property Value2 As Integer
            Get
                Return BestGroup
            End Get
            Set(ByVal value As Integer)
                BestGroup = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' One test or estimate of a report: its level, statistic, probability, limits and decision.
    ''' </summary>
    <Serializable()> Public Structure StatResult
        ''' <summary>
        ''' Fields of similar names are separate storage: Prob, ProbValue, PValue and PValue1, and
        ''' likewise Statistic, TestStat, TestStatistic and Ts. Filling one leaves the others at 0,
        ''' so a reader must use the same field the report's code fills.
        ''' </summary>
        Dim Alpha As Double
        Dim AlphaLevel As Double
        Dim Average As Double
        ''' <summary>
        ''' CI is its own EstimateLimits, apart from Lower, Upper, LowBound and UpBound. Setting
        ''' CI.Lower does not change Lower.
        ''' </summary>
        Dim CI As EstimateLimits
        Dim Decision As String
        Dim Decision1 As String
        Dim Label As String
        Dim Level As Double
        Dim LowBound As Double
        Dim Lower As Double
        Dim NullValue As Double
        Dim Pop_Correl As Double
        Dim Prob As Double
        Dim ProbLevel As Double
        Dim ProbValue As Double
        Dim PValue As Double
        Dim PValue1 As Double
        Dim Rho As Double
        Dim Statistic As Double
        Dim TestStat As Double
        Dim TestStatistic As Double
        Dim Ts As Double
        Dim UnParam As Double
        Dim UpBound As Double
        Dim Upper As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' Counts, totals and row values of a two-by-two table.
    ''' </summary>
    <Serializable()> Public Structure TableCounts
        ''' <summary>
        ''' The totals are stored, not computed. With Count11 = 3 and Count12 = 5, Row1Total stays 0
        ''' until the filling code sets it to 8, and the column and grand totals behave the same
        ''' way.
        ''' </summary>
        Dim Col1Total As Double
        Dim Col2Total As Double
        Dim Count11 As Double
        Dim Count12 As Double
        Dim Count21 As Double
        Dim Count22 As Double
        Dim GrandTotal As Double
        ''' <summary>
        ''' N11 to N22 are separate from Count11 to Count22. One table can hold both sets with
        ''' different numbers.
        ''' </summary>
        Dim N11 As Double
        Dim N12 As Double
        Dim N21 As Double
        Dim N22 As Double
        Dim Row1Total As Double
        ''' <summary>
        ''' Row1Value1 to Row2Value2 are plain Doubles with no tie to the counts or totals in this
        ''' structure.
        ''' </summary>
        Dim Row1Value1 As Double
        Dim Row1Value2 As Double
        Dim Row2Total As Double
        Dim Row2Value1 As Double
        Dim Row2Value2 As Double
    End Structure

End Class
End Namespace
