Namespace Reporting
''' <summary>
''' Records of the correlation, regression and fit analyses. Its types are always named through
''' the class, so they stay out of the namespace where other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class SectionVariable

    ''' <summary>
    ''' One response of a correlation table: the pair matrices and per-response results. The three
    ''' analyses that fill it name the same parts differently, so every spelling they use is here.
    ''' </summary>
    <Serializable()> Public Structure AxisItem
        ''' <summary>
        ''' Every field of AxisItem is an array, so assigning one AxisItem to another copies only
        ''' the array references. A later write such as Corr0(i, j) through either variable is seen
        ''' by both. Inside SectionVariable the name CellRecord resolves to the nested
        ''' SectionVariable.CellRecord, not to a CellRecord of another namespace.
        ''' </summary>
        Dim Cells() As CellRecord
        Dim CombinedVariance(,) As Double
        ''' <summary>
        ''' Corr0/Corr1, CorrA/CorrB and CorrX/CorrY are six separate matrices with no link between
        ''' them. Filling CorrA leaves Corr0 as it was, so a reader must index the matrices its own
        ''' analysis filled. Each element is a CorrType value, so an assignment like Corr0(i, j) =
        ''' CorrA(i, j) copies all seven numbers.
        ''' </summary>
        Dim Corr0(,) As CorrType
        Dim Corr1(,) As CorrType
        Dim CorrA(,) As CorrType
        Dim CorrB(,) As CorrType
        Dim CorrX(,) As CorrType
        Dim CorrY(,) As CorrType
        Dim CountsA(,) As Double
        Dim CountsB(,) As Double
        Dim Covariance(,) As Double
        Dim CovX(,) As Double
        Dim CovY(,) As Double
        Dim CrossMeans() As Double
        ''' <summary>
        ''' Like every array field here, N0, N1, Var0 and Var1 are Nothing in a new AxisItem until a
        ''' caller ReDims them. Indexing them before that throws a NullReferenceException.
        ''' </summary>
        Dim N0(,) As Double
        Dim N1(,) As Double
        Dim Records() As CellRecord
        Dim Responses() As CellRecord
        Dim SumSquaresA(,) As Double
        Dim SumSquaresB(,) As Double
        Dim Theta() As Double
        Dim UStat() As Double
        Dim Var0(,) As Double
        Dim Var1(,) As Double
        Dim WeightX(,) As Double
        Dim WeightY(,) As Double
    End Structure

    ''' <summary>
    ''' A two-sided test range and the level and normal quantile it is tested at.
    ''' </summary>
    <Serializable()> Public Structure BoundsType
        ''' <summary>
        ''' All four fields are Doubles, so a BoundsType copy is fully independent of its source. Z
        ''' is stored beside Alpha rather than computed from it, so code that changes Alpha must
        ''' also set Z if the two are to agree.
        ''' </summary>
        Dim Alpha As Double
        Dim LowBound As Double
        Dim UpBound As Double
        Dim Z As Double
    End Structure

    ''' <summary>
    ''' One column of fitted, observed and deviation values with the summary statistics computed from it.
    ''' </summary>
    <Serializable()> Public Structure Cell2
        ''' <summary>
        ''' Count and Rows are two separate counts, and Data and Values are two separate arrays.
        ''' Stat1 to Stat13 and Value1 to Value13 are thirteen named fields each, not arrays, so a
        ''' loop over them must name each field in turn.
        ''' </summary>
        Dim Count As Integer
        Dim Data() As Double
        Dim Heading As String
        Dim Label As String
        Dim Rows As Integer
        Dim Stat1 As Double
        Dim Stat10 As Double
        Dim Stat11 As Double
        Dim Stat12 As Double
        Dim Stat13 As Double
        Dim Stat2 As Double
        Dim Stat3 As Double
        Dim Stat4 As Double
        Dim Stat5 As Double
        Dim Stat6 As Double
        Dim Stat7 As Double
        Dim Stat8 As Double
        Dim Stat9 As Double
        Dim Value1 As Double
        Dim Value10 As Double
        Dim Value11 As Double
        Dim Value12 As Double
        Dim Value13 As Double
        Dim Value2 As Double
        Dim Value3 As Double
        Dim Value4 As Double
        Dim Value5 As Double
        Dim Value6 As Double
        Dim Value7 As Double
        Dim Value8 As Double
        Dim Value9 As Double
        Dim Values() As Double
    End Structure

    ''' <summary>
    ''' Settings and counts of one correlation or cross-tabulation run, read from the dialog.
    ''' </summary>
    <Serializable()> Public Structure CellFormat
        ''' <summary>
        ''' CellFormat holds eleven BoundsType fields (Bounds, Bounds1 to Bounds5 and LimitA to
        ''' LimitE) and three TestSettings fields (Chart, Plot, TestOptions) by value. Copying a
        ''' CellFormat duplicates those nested numbers, but its FactorType and Double arrays, such
        ''' as AllFactors or ListValues, stay shared with the source.
        ''' </summary>
        Dim AllFactors() As Factors.FactorType
        ''' <summary>
        ''' The top-level Alpha, AlphaZ, TestAlpha and TailAlpha are separate from the Alpha inside
        ''' each BoundsType and TestSettings field. Setting one of them changes none of the others.
        ''' </summary>
        Dim Alpha As Double
        Dim AlphaZ As Double
        Dim AltStatFormat As String
        Dim BlockCount As Integer
        Dim BlockNames() As String
        Dim BlockVar As Integer
        Dim BlockVars() As Factors.FactorType
        Dim Bounds As BoundsType
        Dim Bounds1 As BoundsType
        Dim Bounds2 As BoundsType
        Dim Bounds3 As BoundsType
        Dim Bounds4 As BoundsType
        Dim Bounds5 As BoundsType
        Dim BreakVarIndex As Integer
        Dim BreakVars() As Factors.FactorType
        Dim Chart As TestSettings
        Dim CName As String
        Dim CompareMethod As Integer
        Dim ConfidenceLabel As String
        Dim ConfidenceLabel2 As String
        Dim ConfidenceText As String
        Dim ConfLevelText As String
        Dim ConfLevelText2 As String
        Dim ConstantOption As Integer
        Dim CorrFormat As String
        Dim CountFormat As String
        Dim CovarianceOption As Integer
        Dim Data() As Factors.FactorType
        Dim DataVars() As Factors.FactorType
        Dim Decimals As Integer
        Dim DifferenceType As Integer
        Dim DigitsOption As Integer
        Dim DisplayOption As Integer
        ''' <summary>
        ''' EntryCount, ObsCount, ObservationCount, ValidRowCount and RowCount are all distinct
        ''' fields, as are VarCount and VariableCount. Unlike ReportData's properties, none of these
        ''' is an alias of another.
        ''' </summary>
        Dim EntryCount As Integer
        Dim ExtraCount As Integer
        Dim ExtraFactors() As Factors.FactorType
        Dim ExtraIndex As Integer
        Dim FactorCount As Integer
        Dim FirstResponse As Integer
        Dim FirstResponseVar As Integer
        Dim FirstVar As Integer
        Dim FirstVariableIndex As Integer
        Dim FrequencyCount As Integer
        Dim FrequencyFactors() As Factors.FactorType
        Dim FrequencyIndex As Integer
        Dim FreqVar As Integer
        Dim FreqVarIndex As Integer
        Dim GroupCount As Integer
        Dim GroupFactors() As Factors.FactorType
        Dim GroupIndex As Integer
        Dim GroupLabels() As String
        Dim GroupName As String
        Dim GroupVar As Integer
        Dim GroupVarIndex As Integer
        Dim InputVars() As Factors.FactorType
        Dim IterationLimit As Integer
        Dim LabelCount As Integer
        Dim LabelFactors() As Factors.FactorType
        Dim LabelIndex As Integer
        Dim LabelMode As Integer
        Dim LabelOption As Integer
        Dim Limit1 As Double
        Dim Limit2 As Double
        Dim Limit3 As Double
        Dim Limit4 As Double
        Dim LimitA As BoundsType
        Dim LimitB As BoundsType
        Dim LimitC As BoundsType
        Dim LimitD As BoundsType
        Dim LimitE As BoundsType
        Dim LimitRange As Double
        Dim LimitWidth As Double
        Dim ListCount As Integer
        Dim ListData As Integer
        Dim ListValues() As Double
        Dim LName As String
        Dim LocalStrata As Integer
        Dim LogRange As Double
        Dim LogRatio As Double
        Dim LowerLimit As Double
        Dim LowerProb As Double
        Dim LowerZ As Double
        Dim MatrixOption As Integer
        Dim MaxVar As Integer
        Dim MissingOption As Integer
        Dim NameFormat As Integer
        Dim NullCount As Integer
        Dim NullValues() As Double
        Dim ObsCount As Integer
        Dim ObservationCount As Integer
        Dim OneSidedLabel As String
        Dim OneSidedText As String
        ''' <summary>
        ''' The Option, ShowReport, ShowSection and Value fields carry numbers in their names, but
        ''' they are plain fields, not array elements. They cannot be reached by an index computed
        ''' at run time.
        ''' </summary>
        Dim Option10 As Integer
        Dim Option110 As Integer
        Dim Option111 As Integer
        Dim Option112 As Integer
        Dim Option113 As Integer
        Dim Option114 As Integer
        Dim Option115 As Integer
        Dim Option116 As Integer
        Dim Option117 As Integer
        Dim Option118 As Integer
        Dim Option119 As Integer
        Dim Option12 As Integer
        Dim Option120 As Integer
        Dim Option121 As Integer
        Dim Option122 As Integer
        Dim Option123 As Integer
        Dim Option124 As Integer
        Dim Option131 As Integer
        Dim Option136 As Integer
        Dim Option138 As Integer
        Dim Option14 As Integer
        Dim Option149 As Integer
        Dim Option150 As Integer
        Dim Option151 As Integer
        Dim Option152 As Integer
        Dim Option154 As Integer
        Dim Option155 As Integer
        Dim Option156 As Integer
        Dim Option157 As Integer
        Dim Option16 As Integer
        Dim Option163 As Integer
        Dim Option164 As Integer
        Dim Option17 As Integer
        Dim Option18 As Integer
        Dim Option19 As Integer
        Dim Option4 As Integer
        Dim Option73 As Integer
        Dim Option74 As Integer
        Dim Option80 As Integer
        Dim Option81 As Integer
        Dim Option82 As Integer
        Dim Option83 As Integer
        Dim PartialCount As Integer
        Dim PartialFactors() As Factors.FactorType
        Dim PartialIndex As Integer
        Dim PercentFormat As String
        Dim Plot As TestSettings
        Dim PlotOption As Integer
        Dim PlotSpecCount As Integer
        Dim PlotSpecValues() As Double
        Dim PName As String
        Dim PointCount As Integer
        Dim PrecisionMode As Integer
        Dim ProbFormat As String
        Dim ProbRange As Double
        Dim ProportionFormat As String
        Dim RangeCount As Integer
        Dim RangeHigh As Double
        Dim RangeLow As Double
        Dim RangeMode As Integer
        Dim RangeValue2 As Double
        Dim RangeValue3 As Double
        Dim RangeValues() As Double
        Dim ReportCount As Integer
        Dim ReportOption19 As Integer
        Dim ResponseCount As Integer
        Dim ResponseFactors() As Factors.FactorType
        Dim ResponseIndex As Integer
        Dim ResponseName As String
        Dim Responses() As Factors.FactorType
        Dim ResponseVars() As Factors.FactorType
        Dim RName As String
        Dim RowCount As Integer
        Dim RowOption As Integer
        Dim SampleCount As Integer
        Dim ScaleOption As Integer
        Dim SecondCount As Integer
        Dim SecondFactors() As Factors.FactorType
        Dim SecondIndex As Integer
        Dim SecondNullCount As Integer
        Dim SecondNullValues() As Double
        Dim SecondVariableIndex As Integer
        Dim SetSize As Integer
        Dim ShowDefinitions As Integer
        Dim ShowExtra As Integer
        Dim ShowNotes As Integer
        Dim ShowPlots As Integer
        ''' <summary>
        ''' ShowReport1 to ShowReport16 and ShowReport100 to ShowReport115 make thirty-two separate
        ''' Integer fields. The ten ShowSection fields after them run 3 to 7 and 17 to 21.
        ''' </summary>
        Dim ShowReport1 As Integer
        Dim ShowReport10 As Integer
        Dim ShowReport100 As Integer
        Dim ShowReport101 As Integer
        Dim ShowReport102 As Integer
        Dim ShowReport103 As Integer
        Dim ShowReport104 As Integer
        Dim ShowReport105 As Integer
        Dim ShowReport106 As Integer
        Dim ShowReport107 As Integer
        Dim ShowReport108 As Integer
        Dim ShowReport109 As Integer
        Dim ShowReport11 As Integer
        Dim ShowReport110 As Integer
        Dim ShowReport111 As Integer
        Dim ShowReport112 As Integer
        Dim ShowReport113 As Integer
        Dim ShowReport114 As Integer
        Dim ShowReport115 As Integer
        Dim ShowReport12 As Integer
        Dim ShowReport13 As Integer
        Dim ShowReport14 As Integer
        Dim ShowReport15 As Integer
        Dim ShowReport16 As Integer
        Dim ShowReport2 As Integer
        Dim ShowReport3 As Integer
        Dim ShowReport4 As Integer
        Dim ShowReport5 As Integer
        Dim ShowReport6 As Integer
        Dim ShowReport7 As Integer
        Dim ShowReport8 As Integer
        Dim ShowReport9 As Integer
        Dim ShowSection17 As Integer
        Dim ShowSection18 As Integer
        Dim ShowSection19 As Integer
        Dim ShowSection20 As Integer
        Dim ShowSection21 As Integer
        Dim ShowSection3 As Integer
        Dim ShowSection4 As Integer
        Dim ShowSection5 As Integer
        Dim ShowSection6 As Integer
        Dim ShowSection7 As Integer
        Dim SizeFormat As String
        Dim SmoothingValue As Double
        Dim SName As String
        Dim SortOption As Integer
        Dim SpecCount As Integer
        Dim SpecValues() As Double
        Dim StatFormat As String
        Dim StrataCount As Integer
        Dim StrataLabels() As String
        Dim StrataVar As Integer
        Dim StrataVars() As Factors.FactorType
        Dim SubTitle As String
        Dim SurvivorCount As Integer
        Dim TableCount As Integer
        Dim TailAlpha As Double
        Dim TailAlphaLabel As String
        Dim TermType As Integer
        Dim TestAlpha As Double
        Dim TestAlphaText As String
        Dim TestFormat As String
        Dim TestOptions As TestSettings
        Dim TName As String
        Dim TransformOption As Integer
        Dim TwoSidedLabel As String
        Dim TwoSidedText As String
        Dim TypeVar As Integer
        Dim UpperLimit As Double
        Dim UpperProb As Double
        Dim UpperZ As Double
        Dim ValidRowCount As Integer
        Dim Value126 As Double
        Dim Value127 As Double
        Dim Value128 As Double
        Dim Value129 As Double
        Dim Value139 As Double
        Dim ValueCount As Integer
        Dim ValueFormat As String
        Dim ValueList() As Double
        Dim ValueSource As Integer
        Dim VarCount As Integer
        Dim VariableCount As Integer
        Dim VariableFactors() As Factors.FactorType
        Dim Variables() As Factors.FactorType
        Dim Weight As Double
        Dim WeightCount As Integer
        Dim WeightFactors() As Factors.FactorType
        Dim WeightIndex As Integer
        Dim WeightVar As Integer
        Dim XCount As Integer
        Dim XFactors() As Factors.FactorType
        Dim XIndex As Integer
        Dim XName As String
        Dim XVarName As String
        Dim YName As String
        Dim ZFormat As String
        Dim ZValue As Double
    End Structure

    ''' <summary>
    ''' One data row: its values, weight and the block it belongs to.
    ''' </summary>
    <Serializable()> Public Structure CellItem
        ''' <summary>
        ''' Freq and Frequency are two separate Doubles, and Data and Values are two separate
        ''' arrays. A writer of one does not update the other.
        ''' </summary>
        Dim BlockIndex As Integer
        Dim BlockName As String
        Dim Data() As Double
        Dim FirstResiduals() As Double
        Dim Freq As Double
        Dim Frequency As Double
        Dim Group As Double
        Dim GroupIndex As Integer
        Dim Label As String
        ''' <summary>
        ''' The four Placement arrays carry the same 0, 1, X and Y suffixes as CellRecord's Values0,
        ''' Values1, ValuesX and ValuesY. Nothing in this structure links them, so each is sized and
        ''' filled on its own.
        ''' </summary>
        Dim Placement0() As Double
        Dim Placement1() As Double
        Dim PlacementX() As Double
        Dim PlacementY() As Double
        Dim SecondResiduals() As Double
        Dim StrataIndex As Integer
        Dim StrataLabel As String
        Dim Values() As Double
        Dim Weight As Double
    End Structure

    ''' <summary>
    ''' The values of one response, all groups together and per group, with their sorted forms and moments.
    ''' </summary>
    <Serializable()> Public Structure CellRecord
        ''' <summary>
        ''' AllSortedCount, XSortedCount and YSortedCount are kept apart from the arrays they
        ''' describe. ReDimming AllSortedValues does not change AllSortedCount, so code that resizes
        ''' one must set the other too.
        ''' </summary>
        Dim AllSortedCount As Integer
        Dim AllSortedFreqs() As Double
        Dim AllSortedValues() As Double
        Dim AllSummary() As Double
        Dim AllValues() As Double
        Dim Count As Integer
        Dim Count0 As Integer
        Dim Count1 As Integer
        Dim CountA As Integer
        Dim CountB As Integer
        Dim CountX As Integer
        Dim CountY As Integer
        Dim Descriptives() As Double
        Dim Descriptives0() As Double
        Dim Descriptives1() As Double
        Dim Freqs() As Double
        Dim Freqs0() As Double
        Dim Freqs1() As Double
        Dim FreqsX() As Double
        Dim FreqsY() As Double
        Dim Groups() As Double
        Dim HA() As Double
        Dim HB() As Double
        Dim Label As String
        ''' <summary>
        ''' MomentsX, MomentsY, Stats0, Stats1, StatsA and StatsB are nested MomentsType values.
        ''' Reading rec.Stats0 into a variable and changing it leaves rec itself unchanged until the
        ''' value is assigned back.
        ''' </summary>
        Dim MomentsX As MomentsType
        Dim MomentsY As MomentsType
        Dim NA As Integer
        Dim NB As Integer
        Dim ShortLabel As String
        Dim ShortTitle As String
        Dim Sorted() As Double
        Dim Sorted0() As Double
        Dim Sorted1() As Double
        Dim SortedFreqs() As Double
        Dim SortedFreqs0() As Double
        Dim SortedFreqs1() As Double
        Dim Stats0 As MomentsType
        Dim Stats1 As MomentsType
        Dim StatsA As MomentsType
        Dim StatsB As MomentsType
        Dim Title As String
        Dim TotalH() As Double
        Dim TotalN As Integer
        Dim TotalN0 As Integer
        Dim TotalN1 As Integer
        Dim TotalW() As Double
        Dim TotalX() As Double
        Dim Values0() As Double
        Dim Values1() As Double
        Dim ValuesA() As Double
        Dim ValuesB() As Double
        Dim ValuesX() As Double
        Dim ValuesY() As Double
        Dim WA() As Double
        Dim WB() As Double
        Dim Weights() As Double
        Dim WeightsA() As Double
        Dim WeightsB() As Double
        Dim XA() As Double
        Dim XB() As Double
        Dim XSortedCount As Integer
        Dim XSortedFreqs() As Double
        Dim XSortedValues() As Double
        Dim XSummary() As Double
        Dim YSortedCount As Integer
        Dim YSortedFreqs() As Double
        Dim YSortedValues() As Double
        Dim YSummary() As Double
    End Structure

    ''' <summary>
    ''' Sums, means and correlation of one pair of responses. All fields are values, so Clone equals assignment.
    ''' </summary>
    <Serializable()> Public Structure CorrType : Implements ICloneable
        ''' <summary>
        ''' Because every field is a Double, the structure holds no references, and any copy, boxed
        ''' or not, is independent of its source.
        ''' </summary>
        Dim MeanX As Double
        Dim MeanY As Double
        Dim N As Double
        Dim r As Double
        Dim SDX As Double
        Dim SDY As Double
        Dim SXY As Double

        ''' <summary>
        ''' Clone returns Me boxed as an Object, so callers must cast the result back to CorrType.
        ''' Being Friend, it is reachable outside the assembly only through an ICloneable reference.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    <Serializable()> Public Structure FactorRow
        ''' <summary>
        ''' CellCounts is three-dimensional and the other three fields are one-dimensional. As with
        ''' all array fields here, copying a FactorRow shares the arrays rather than duplicating
        ''' them.
        ''' </summary>
        Dim CellCounts(,,) As Double
        Dim Estimates() As Double
        Dim LevelCounts() As Double
        Dim StdErrors() As Double
    End Structure

    ''' <summary>
    ''' Results of one ridge or principal-component fit.
    ''' </summary>
    <Serializable()> Public Structure FactorTerm
        Dim Alphas() As Double
        ''' <summary>
        ''' Coefficient and Coefficients are two separate arrays, as are Deviation and Deviations. A
        ''' fit that fills one of each pair leaves the other as it was.
        ''' </summary>
        Dim Coefficient() As Double
        Dim Coefficients() As Double
        Dim CoefStdErrors() As Double
        Dim Components As Integer
        Dim Correlations() As Double
        Dim Counts() As Double
        Dim CumulativePercent As Double
        Dim CurrentRow As Double
        Dim Deviation() As Double
        Dim Deviations() As Double
        Dim Estimate As Double
        Dim Fitted() As Double
        Dim KValue As Double
        Dim Limit As Double
        Dim Loadings() As Double
        Dim PrimaryValues() As Double
        Dim Proportion As Double
        Dim RegressionSS As Double
        Dim Residuals() As Double
        Dim ResidualSD As Double
        Dim ResidualSS As Double
        Dim RootMse As Double
        Dim RSquared As Double
        Dim ScaledCoefficients() As Double
        Dim Score As Double
        Dim SecondaryValues() As Double
        Dim StandardErrors() As Double
        Dim Standardized() As Double
        Dim Statistic() As Double
        Dim StdError As Double
        Dim SumOfSquares As Double
        Dim Total As Double
        Dim Value As Double
        Dim Values() As Double
        Dim VarianceFactors() As Double
        Dim VarianceInflation() As Double
        Dim Weights() As Double
        Dim XValue As Double
    End Structure

    ''' <summary>
    ''' One parameter of a model fit: its variable, bounds and value. Clone gives the copy its own XVar.
    ''' </summary>
    <Serializable()> Public Structure FBBetaType : Implements ICloneable
        ''' <summary>
        ''' Beta, StartValue, LowerBound, UpperBound and FixedBound are independent Doubles.
        ''' Assigning Beta does not check it against the bounds anywhere in this structure.
        ''' </summary>
        Dim Beta As Double
        Dim BetaName As String
        Dim Discrete As Integer
        Dim FixedBound As Double
        Dim Group As Integer
        Dim LowerBound As Double
        Dim Name As String
        Dim NameComp As String
        Dim NameType As String
        Dim StartValue As Double
        Dim Type As Integer
        Dim UpperBound As Double
        Dim VIndex As Integer
        Dim XVar As Factors.FactorType

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me copies every field, including the XVar reference, and the next line
            ' replaces that reference in the copy with the result of XVar.Clone. The String fields
            ' stay shared, which cannot leak changes because .NET strings are immutable.
            Dim copy As FBBetaType = Me
            copy.XVar = CType(XVar.Clone, Factors.FactorType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Mean and standard deviation of one response.
    ''' </summary>
    <Serializable()> Public Structure MomentsType
        ''' <summary>
        ''' SD and StdDev are two separate fields, so setting one leaves the other at its previous
        ''' value.
        ''' </summary>
        Dim Mean As Double
        Dim SD As Double
        Dim StdDev As Double
    End Structure

    ''' <summary>
    ''' One case of the two-sample T-squared test: its values and its group, 1 or 2.
    ''' </summary>
    <Serializable()> Public Structure Observation
        ''' <summary>
        ''' X is an array, so two Observation copies share the same values. Only Ng is copied
        ''' independently.
        ''' </summary>
        Dim Ng As Integer
        Dim X() As Double
    End Structure

    ''' <summary>
    ''' An estimate and its confidence limits.
    ''' </summary>
    <Serializable()> Public Structure P2IntervalType
        ''' <summary>
        ''' Four Doubles make this a pure value: a copy of the interval never changes with its
        ''' source.
        ''' </summary>
        Dim Lower As Double
        Dim SE As Double
        Dim Upper As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' State of the exact score interval search for two proportions.
    ''' </summary>
    <Serializable()> Public Structure P2ScoreType
        ''' <summary>Whether the search runs, the largest total count it runs for, and the
        ''' factor its step shrinks by.</summary>
        Dim Active As Integer
        ''' <summary>
        ''' CI and T are nested structures held by value. Assigning a P2ScoreType copies the whole
        ''' 2x2 table, so the search changes a caller's table only if it receives the score by
        ''' reference.
        ''' </summary>
        Dim Alpha As Double
        Dim CI As P2IntervalType
        Dim Delta As Double
        Dim DX As Double
        Dim DY As Double
        Dim FY As Double
        Dim LPi1 As Double
        Dim LPi2 As Double
        Dim LQi1 As Double
        Dim LQi2 As Double
        Dim MaxN As Double
        Dim NFlag As Integer
        Dim NumBins As Integer
        Dim NumSteps As Integer
        Dim OddsRatio As Double
        Dim P1T As Double
        Dim P2T As Double
        Dim Pi1 As Double
        Dim Pi2 As Double
        Dim Ratio As Double
        Dim Reduct As Double
        Dim RSum As Double
        Dim T As P2TableType
        Dim TType As Integer
    End Structure

    ''' <summary>
    ''' The 2x2 table of the score search: the counts and margins, and a flag that is 0 until the
    ''' margins are filled in. The two-proportion procedures read their input into it
    ''' (ReportOptions.InputRecord) and hand it to the search whole.
    ''' </summary>
    <Serializable()> Public Structure P2TableType
        ''' <summary>
        ''' Cell11 to Cell22 and Count11 to Count22 are separate fields, as are N1/N2 and
        ''' Row1Total/Row2Total. MaxN here is also separate from P2ScoreType.MaxN.
        ''' </summary>
        Dim N2 As Double
        Dim Cell12 As Double
        Dim Cell21 As Double
        Dim Cell11 As Double
        Dim N1 As Double
        Dim Cell22 As Double
        Dim MarginsSet As Integer
        Dim Alpha As Double
        Dim Mean As Double
        Dim StdError As Double
        Dim Value As Double
        Dim S1 As Double
        Dim T1 As Double
        Dim P1 As Double
        Dim P2 As Double
        Dim Count11 As Double
        Dim Count12 As Double
        Dim Count21 As Double
        Dim Count22 As Double
        Dim EffectiveAlpha As Double
        Dim GrandTotal As Double
        Dim Kappa As Double
        Dim LowerCount As Integer
        Dim MaxN As Double
        Dim nn As Double
        Dim NumDiff As Integer
        Dim Psi As Integer
        Dim Row1Total As Double
        Dim Row2Total As Double
        Dim Total As Double
        Dim UpperCount As Integer
    End Structure

    ''' <summary>
    ''' Settings and results of the hybrid model's parameter search (ParameterOptimizer). ReportBuilder25
    ''' and ScatterReportBuilder run the same search and name the same members differently, and each
    ''' reads some results under names other than those it sets them under: the fields hold each value
    ''' once, the properties below are its other names. StandardDeviation holds the smallest predicted
    ''' value, which the reports warn about when it is not positive.
    ''' </summary>
    <Serializable()> Public Structure ReportData
        ''' <summary>
        ''' Betas and Terms are arrays of FBBetaType, so copying a ReportData shares both arrays. A
        ''' deep copy must also copy each element through FBBetaType.Clone to give every parameter
        ''' its own XVar.
        ''' </summary>
        Dim BetaCount As Integer
        Dim Betas() As FBBetaType
        Dim Convergence As Double
        Dim CriterionLabel As String
        Dim CriterionShort As String
        Dim CriterionTitle As String
        Dim CriterionType As Integer
        Dim CutValue As Double
        Dim ErrorMessage As String
        Dim ErrorTol As Double
        Dim FactorCount As Integer
        Dim GroupList As String
        Dim GroupNames() As String
        Dim LevelCount As Integer
        Dim LowerValue As Double
        Dim MaxCycles As Integer
        Dim MaxEvaluations As Integer
        Dim MaxGroup As Integer
        Dim MaxPercent As Double
        Dim MaxRestarts As Integer
        Dim MaxSteps As Integer
        Dim MinWidth As Double
        Dim NumTries As Integer
        Dim PercentValue As Double
        Dim ReportMode As Integer
        Dim RowCount As Integer
        Dim RowList() As Integer
        Dim SearchWidth As Double
        Dim SectionMode As Integer
        Dim SelectedIndex As Integer
        Dim SelectedValue As Double
        Dim ShowDetail As Integer
        Dim StandardDeviation As Double
        Dim TermCount As Integer
        Dim Terms() As FBBetaType
        Dim TimeMode As Integer
        Dim Tolerance As Double
        Dim TypeLabel0 As String
        Dim TypeLabel1 As String
        Dim TypeLabel2 As String
        Dim UpperValue As Double
        Dim ValueCount As Integer
        Dim VarPerStep As String
        Dim VarToAdd As String
        Dim VarToMove As String
        Dim WidthFactor As Double

        ' The names ScatterReportBuilder sets.

        Public Property AlphaLDANum As Integer
            Get
                ' Setting AlphaLDANum writes BetaCount, which ReferenceIndex and SumCount also
                ' return. After AlphaLDANum = 3, all three read 3.
                Return BetaCount
            End Get
            Set(ByVal value As Integer)
                BetaCount = value
            End Set
        End Property

        Public Property AlphaMapWork As Integer()
            Get
                ' AlphaMapWork hands out the RowList array itself, not a copy, so writing
                ' AlphaMapWork(i) changes what PointNumbers returns at i.
                Return RowList
            End Get
            Set(ByVal value As Integer())
                RowList = value
            End Set
        End Property

        Public Property Alphas As FBBetaType()
            Get
                Return Betas
            End Get
            Set(ByVal value As FBBetaType())
                Betas = value
            End Set
        End Property

        Public Property Bound As String
            Get
                ' Bound and the read-only LabelText both reach CriterionLabel, so a label set
                ' under Bound is the one the reports read.
                Return CriterionLabel
            End Get
            Set(ByVal value As String)
                CriterionLabel = value
            End Set
        End Property

        Public Property C_Strings As String()
            Get
                ' C_Strings and the read-only VariableNames return the same GroupNames array
                ' reference.
                Return GroupNames
            End Get
            Set(ByVal value As String())
                GroupNames = value
            End Set
        End Property

        Public Property CAlphas As FBBetaType()
            Get
                ' CAlphas is Terms, which is separate from Alphas (Betas). The two FBBetaType
                ' arrays are never aliased to each other.
                Return Terms
            End Get
            Set(ByVal value As FBBetaType())
                Terms = value
            End Set
        End Property

        Public Property CorrectionPrintLevel As Integer
            Get
                ' CorrectionPrintLevel stores into MaxSteps, and the field keeps that value under
                ' both names.
                Return MaxSteps
            End Get
            Set(ByVal value As Integer)
                MaxSteps = value
            End Set
        End Property

        Public Property CovType As Integer
            Get
                Return CriterionType
            End Get
            Set(ByVal value As Integer)
                CriterionType = value
            End Set
        End Property

        Public Property CovTypeCode As String
            Get
                Return CriterionShort
            End Get
            Set(ByVal value As String)
                CriterionShort = value
            End Set
        End Property

        Public Property FinalValue As Double
            Get
                ' FinalValue stores into SelectedValue, but FinalIndex reads SelectedIndex, a
                ' different field. Setting FinalValue leaves FinalIndex unchanged.
                Return SelectedValue
            End Get
            Set(ByVal value As Double)
                SelectedValue = value
            End Set
        End Property

        Public Property LoopPrintLevel As Integer
            Get
                Return MaxEvaluations
            End Get
            Set(ByVal value As Integer)
                MaxEvaluations = value
            End Set
        End Property

        Public Property LoopTolerance As Double
            Get
                ' LoopTolerance and LoopToleranceDelta map to LowerValue and UpperValue
                ' respectively, while LoopToleranceSlow maps to SearchWidth.
                Return LowerValue
            End Get
            Set(ByVal value As Double)
                LowerValue = value
            End Set
        End Property

        Public Property LoopToleranceCoarse As Integer
            Get
                ' LoopToleranceCoarse is an Integer because MaxCycles is one. A fractional
                ' tolerance assigned to it is converted to an Integer, or rejected under Option
                ' Strict.
                Return MaxCycles
            End Get
            Set(ByVal value As Integer)
                MaxCycles = value
            End Set
        End Property

        Public Property LoopToleranceDelta As Double
            Get
                Return UpperValue
            End Get
            Set(ByVal value As Double)
                UpperValue = value
            End Set
        End Property

        Public Property LoopToleranceSlow As Double
            Get
                Return SearchWidth
            End Get
            Set(ByVal value As Double)
                SearchWidth = value
            End Set
        End Property

        Public Property NumColsAlphas As Integer
            Get
                ' NumColsAlphas and the read-only PointCount both reach RowCount. After
                ' NumColsAlphas = 10, PointCount reads 10.
                Return RowCount
            End Get
            Set(ByVal value As Integer)
                RowCount = value
            End Set
        End Property

        Public Property NumGroups As Integer
            Get
                ' NumGroups and the read-only VariableCount both reach MaxGroup.
                Return MaxGroup
            End Get
            Set(ByVal value As Integer)
                MaxGroup = value
            End Set
        End Property

        Public Property NumModelAlphas As Integer
            Get
                Return TermCount
            End Get
            Set(ByVal value As Integer)
                TermCount = value
            End Set
        End Property

        Public Property RegName0 As String
            Get
                ' RegName0, ResponseName and VariableName all reach GroupList, so one string
                ' serves all three names.
                Return GroupList
            End Get
            Set(ByVal value As String)
                GroupList = value
            End Set
        End Property

        Public Property RelGroupEqVars As Integer
            Get
                ' RelGroupEqVars and the read-only ShowRowTable share ShowDetail, so the value set
                ' under RelGroupEqVars is the one the reports test as ShowRowTable.
                Return ShowDetail
            End Get
            Set(ByVal value As Integer)
                ShowDetail = value
            End Set
        End Property

        Public Property SearchNumTries As Double
            Get
                ' SearchNumTries stores a Double into Convergence. It does not touch the Integer
                ' field NumTries.
                Return Convergence
            End Get
            Set(ByVal value As Double)
                Convergence = value
            End Set
        End Property

        Public Property SearchPrintLevel As Integer
            Get
                Return MaxRestarts
            End Get
            Set(ByVal value As Integer)
                MaxRestarts = value
            End Set
        End Property

        Public Property SlowDampFactor As Double
            Get
                Return WidthFactor
            End Get
            Set(ByVal value As Double)
                WidthFactor = value
            End Set
        End Property

        Public Property SlowDampLower As Double
            Get
                ' SlowDampLower maps to MaxPercent and SlowDampUpper to MinWidth, while
                ' SlowDampFactor maps to WidthFactor.
                Return MaxPercent
            End Get
            Set(ByVal value As Double)
                MaxPercent = value
            End Set
        End Property

        Public Property SlowDampUpper As Double
            Get
                Return MinWidth
            End Get
            Set(ByVal value As Double)
                MinWidth = value
            End Set
        End Property

        Public Property ToleranceScale As Double
            Get
                Return PercentValue
            End Get
            Set(ByVal value As Double)
                PercentValue = value
            End Set
        End Property

        ' The names the reports read the results under.

        Public ReadOnly Property FinalIndex As Integer
            Get
                ' FinalIndex has no setter, and no settable property here writes SelectedIndex, so
                ' a search must assign the SelectedIndex field directly.
                Return SelectedIndex
            End Get
        End Property

        Public ReadOnly Property LabelText As String
            Get
                Return CriterionLabel
            End Get
        End Property

        Public ReadOnly Property LastRowIndex As Integer
            Get
                ' LastRowIndex reads FactorCount, which no property here writes, so FactorCount is
                ' set only through the field.
                Return FactorCount
            End Get
        End Property

        Public ReadOnly Property LastValueIndex As Integer
            Get
                ' LastValueIndex and StepCount both return ValueCount, so a single assignment to
                ' the field gives both the same value.
                Return ValueCount
            End Get
        End Property

        Public ReadOnly Property LimitValue As Double
            Get
                ' LimitValue has no setter, so the smallest predicted value must be written into
                ' the StandardDeviation field itself.
                Return StandardDeviation
            End Get
        End Property

        Public ReadOnly Property PointCount As Integer
            Get
                Return RowCount
            End Get
        End Property

        Public ReadOnly Property PointNumbers As Integer()
            Get
                Return RowList
            End Get
        End Property

        Public ReadOnly Property ReferenceIndex As Integer
            Get
                Return BetaCount
            End Get
        End Property

        Public ReadOnly Property ResponseName As String
            Get
                Return GroupList
            End Get
        End Property

        Public ReadOnly Property ShowRowTable As Integer
            Get
                Return ShowDetail
            End Get
        End Property

        Public ReadOnly Property StepCount As Integer
            Get
                Return ValueCount
            End Get
        End Property

        Public ReadOnly Property SumCount As Integer
            Get
                Return BetaCount
            End Get
        End Property

        Public ReadOnly Property VariableCount As Integer
            Get
                Return MaxGroup
            End Get
        End Property

        Public ReadOnly Property VariableName As String
            Get
                Return GroupList
            End Get
        End Property

        Public ReadOnly Property VariableNames As String()
            Get
                Return GroupNames
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Classification counts at one cutoff and the rates computed from them.
    ''' </summary>
    <Serializable()> Public Structure ResultSet
        ''' <summary>
        ''' The counts are Doubles, so rates can be formed from them without converting from Integer
        ''' first.
        ''' </summary>
        Dim FalseNegatives As Double
        Dim FalsePositives As Double
        Dim Sensitivity As Double
        Dim Specificity As Double
        Dim TrueNegatives As Double
        Dim TruePositives As Double

        ' ReportBuilder12 spells the counts in the singular; the properties keep both spellings on
        ' the same values, so CrossProducts.ComputeRates serves every caller.
        Public Property TruePositive As Double
            Get
                ' Each singular property reads and writes its plural field directly. After
                ' TruePositive = 5, TruePositives is 5.
                Return TruePositives
            End Get
            Set(ByVal value As Double)
                TruePositives = value
            End Set
        End Property
        Public Property FalsePositive As Double
            Get
                Return FalsePositives
            End Get
            Set(ByVal value As Double)
                FalsePositives = value
            End Set
        End Property
        Public Property TrueNegative As Double
            Get
                Return TrueNegatives
            End Get
            Set(ByVal value As Double)
                TrueNegatives = value
            End Set
        End Property
        Public Property FalseNegative As Double
            Get
                Return FalseNegatives
            End Get
            Set(ByVal value As Double)
                FalseNegatives = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Layout of the result columns an analysis stores back into the data.
    ''' </summary>
    <Serializable()> Public Structure StorageType : Implements ICloneable
        ''' <summary>
        ''' NumSVC appears both here and in each StorageVariable as separate fields, and neither is
        ''' updated from the other.
        ''' </summary>
        Dim DesCol As Integer
        Dim ErrStr As String
        Dim FirstCol As Integer
        Dim IDstr As String
        Dim NCols() As Integer
        Dim NumSV As Integer
        Dim NumSVC As Integer
        Dim RtOffset As Integer
        Dim SV() As StorageVariable

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As StorageType = Me
            ' Array.Clone copies only the array's elements, but StorageVariable holds only
            ' Integers and a String, so the cloned elements are independent of the source's. A
            ' Nothing SV or NCols stays Nothing in the copy, because the If skips the Clone call.
            If SV IsNot Nothing Then copy.SV = CType(SV.Clone, StorageVariable())
            If NCols IsNot Nothing Then copy.NCols = CType(NCols.Clone, Integer())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One stored result: whether it is wanted, its name and its first and last column.
    ''' </summary>
    <Serializable()> Public Structure StorageVariable
        ''' <summary>
        ''' FCol, LCol and NCols are stored separately. Nothing here computes NCols from FCol and
        ''' LCol, so code that moves the columns must keep all three in agreement.
        ''' </summary>
        Dim Active As Integer
        Dim FCol As Integer
        Dim LCol As Integer
        Dim Name As String
        Dim NCols As Integer
        Dim NumSVC As Integer
    End Structure

    ''' <summary>
    ''' Count, means and sums of squares of one group of the T-squared test.
    ''' </summary>
    <Serializable()> Public Structure T2GroupType
        ''' <summary>
        ''' Mean, Ss and Vc are arrays, so a T2GroupType copy shares them with its source. N is the
        ''' only field copied independently.
        ''' </summary>
        Dim Mean() As Double
        Dim N As Double
        Dim Ss(,) As Double
        Dim Vc(,) As Double
    End Structure

    ''' <summary>
    ''' Controls and group summaries of the two-sample T-squared test. G(0) pools the groups.
    ''' </summary>
    <Serializable()> Public Structure T2Type
        Dim ErrFlag As Integer
        Dim G() As T2GroupType
        Dim MCSamples As Integer
        ''' <summary>Randomization probability of T2O over MCSamples samples (Charting.ReportT2).</summary>
        Dim MCProb As Double
        Dim NG As Integer
        Dim Nobs As Integer
        Dim NumXs As Integer
        ''' <summary>
        ''' The field names t2 and T2O differ in more than case, which matters in case-insensitive
        ''' Visual Basic. A field named T2 here would collide with t2.
        ''' </summary>
        Dim t2(,) As Double
        Dim T2O As Double
        Dim V() As Double
    End Structure

    ''' <summary>
    ''' Which of three tests to run and the value each is tested against.
    ''' </summary>
    <Serializable()> Public Structure TestSettings
        ''' <summary>
        ''' Test1Value to Test3Value are fields apart from FirstValue, SecondValue and ThirdValue,
        ''' just as Test1On to Test3On are apart from ShowFirst to ShowThird. A reader must use the
        ''' set its caller filled.
        ''' </summary>
        Dim Alpha As Double
        Dim BandSize As Double
        Dim FirstValue As Double
        Dim LineSize As Double
        Dim MeanSize As Double
        Dim Proportion As Double
        Dim Scale As Double
        Dim SecondValue As Double
        Dim ShowBands As Integer
        Dim ShowFirst As Integer
        Dim ShowLines As Integer
        Dim ShowMeans As Integer
        Dim ShowSecond As Integer
        Dim ShowThird As Integer
        Dim Test1On As Integer
        Dim Test1Value As Double
        Dim Test2On As Integer
        Dim Test2Value As Double
        Dim Test3On As Integer
        Dim Test3Value As Double
        Dim ThirdValue As Double
        Dim Tolerance As Double
    End Structure

    ''' <summary>
    ''' Data, estimates and fit statistics of a two-stage least squares regression.
    ''' </summary>
    <Serializable()> Public Structure TSLSType
        Dim AX(,) As Double
        Dim Beta() As Double
        Dim BetaOLS() As Double
        Dim BetaStg1(,) As Double
        Dim Collab() As String
        Dim DFE As Double
        Dim DFEOLS As Double
        Dim DFEstg1() As Double
        Dim DFM As Double
        Dim DFMOLS As Double
        Dim DFMstg1() As Double
        Dim DFT As Double
        Dim DFTOLS As Double
        Dim DFTstg1() As Double
        Dim HausmanPr As Double
        Dim HausmanX2 As Double
        Dim Intercept As Integer
        ''' <summary>
        ''' The first/last index pairs are stored apart from NumVenVars, NumXexVars and NumXivVars.
        ''' Nothing in this structure derives either from the other.
        ''' </summary>
        Dim iVen_First As Integer
        Dim iVen_Last As Integer
        Dim iXex_First As Integer
        Dim iXex_Last As Integer
        Dim iXiv_First As Integer
        Dim iXiv_Last As Integer
        Dim iY As Integer
        Dim Ken As Integer
        Dim Kex As Integer
        Dim Kiv As Integer
        Dim Kx As Integer
        Dim Kz As Integer
        Dim MaxHold() As Double
        Dim Mean() As Double
        Dim MinHold() As Double
        Dim MSE As Double
        Dim MSEOLS As Double
        Dim MSEstg1() As Double
        Dim N As Integer
        Dim NumRowsAfterFilter As Integer
        ''' <summary>
        ''' NumRowsTotal, NumRowsNoMissing, NumRowsAfterFilter and N are four separate counts.
        ''' RowsNoMissing and RowsAfterFilter are arrays whose lengths are not tied to those counts
        ''' here.
        ''' </summary>
        Dim NumRowsNoMissing As Integer
        Dim NumRowsTotal As Integer
        Dim NumVars As Integer
        Dim NumVenVars As Integer
        Dim NumXexVars As Integer
        Dim NumXivVars As Integer
        Dim OlsRSquared As Double
        Dim R2 As Double
        Dim R2stg1() As Double
        Dim RootMSE As Double
        Dim RootMSEOLS As Double
        Dim RowsAfterFilter() As Integer
        Dim RowsNoMissing() As Integer
        Dim SbStg1(,) As Double
        Dim SSE As Double
        Dim SSEOLS As Double
        Dim SSM As Double
        Dim SSMean As Double
        Dim SSMeanOLS As Double
        Dim SSMOLS As Double
        Dim SST As Double
        Dim SSTOLS As Double
        Dim StandardDeviations() As Double
        Dim Sum() As Double
        Dim TypeStr() As String
        Dim Vars() As Factors.FactorType
        Dim VC(,) As Double
        Dim VCOLS(,) As Double
        Dim VenVars() As Factors.FactorType
        Dim VT() As DataTypes.ValueType
        Dim XexVars() As Factors.FactorType
        Dim XivVars() As Factors.FactorType
        Dim XZXI(,) As Double
        Dim YVars() As Factors.FactorType

        ''' <summary>
        ''' The estimation reads the number of usable rows under this name; the data pass counts
        ''' them in N.
        ''' </summary>
        Public ReadOnly Property SampleSize As Integer
            Get
                ' SampleSize has no setter, so the row count must be written to N. A value set
                ' there is what SampleSize then returns.
                Return N
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Iteration records of the parameter search. Only the search itself reads or writes them.
    ''' </summary>
    Public Class FBIterType
    End Class

    ''' <summary>
    ''' One cell of the ROC curves' test grid (CrossProducts.ComputeTests): a curve's area (index 0)
    ''' and partial area (index 1) with their standard errors, its standardized partial area and
    ''' binormal fit; or the difference of two curves' areas.
    ''' </summary>
    Public Class GridCell
        ''' <summary>
        ''' GridCell is a class, not a structure, so assigning one GridCell variable to another
        ''' shares a single instance. Each New GridCell gets its own two-element Estimate, StdError
        ''' and Binormal arrays from these initializers, indexed 0 and 1.
        ''' </summary>
        Public Estimate(1) As Double
        Public StdError(1) As Double
        Public Standardized As Double
        Public A As Double
        Public B As Double
        Public Binormal(1) As Double
    End Class

End Class
End Namespace
