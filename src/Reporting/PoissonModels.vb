Namespace Reporting
Partial Friend NotInheritable Class PoissonModels

    ''' <summary>
    ''' Holds the settings and running values of one analysis as public fields, since Dim inside a
    ''' Structure declares Public members. Assigning one AnalysisData to another copies every scalar
    ''' and string, but the two copies still share all of their arrays. Writing Times(0) through
    ''' either copy changes what the other sees. Clone is the way to get a copy whose arrays can be
    ''' changed on their own.
    ''' </summary>
    <Serializable()> Public Structure AnalysisData : Implements ICloneable
        Dim Alpha As Double
        Dim AxisScale As Integer
        Dim Bandwidth As Double
        Dim BandwidthInput As Integer
        Dim BandwidthType As Integer
        Dim CalcRows As Double
        Dim CauseCount As Integer
        Dim CensorColumn As Integer
        Dim CensorValues() As String
        Dim CensorVarNo As Integer
        Dim ConfidenceIndex As Integer
        Dim ConfLimitType As Integer
        Dim ConvergenceTolerance As Double
        Dim CountVarNo As Integer
        Dim CrossoverProbability As Double
        Dim CrossoverRate As Double
        Dim CurrentGroup As Integer
        Dim DataOption As Integer
        Dim DerivativeEpsilon As Double
        Dim DeriveStepFactor As Double
        Dim DigitCount As Integer
        Dim DisplayLevel As Integer
        Dim Dist As Integer
        Dim Distribution As Integer
        Dim DistributionIndex As Integer
        Dim DistributionType As Integer
        Dim DistType As Integer
        Dim Epsilon As Double
        Dim EstimationMethod As Integer
        Dim EventNames() As String
        Dim FailedLabel As String
        Dim FirstData As Double
        Dim FixedThreshold As Integer
        Dim ForDec As Double
        Dim FreqColumn As Integer
        ''' <summary>
        ''' Group and Groups are two separate arrays of WeibullGroupType. Nothing in this structure
        ''' links them, so filling one leaves the other as it was. The counts such as NumGroups,
        ''' Ngroups and GroupCount are also plain fields, and the structure does not tie them to
        ''' either array's length.
        ''' </summary>
        Dim Group() As WeibullGroupType
        Dim GroupCount As Integer
        Dim GroupFactor As Integer
        Dim GroupIndex As Integer
        Dim GroupLabelFormat As String
        Dim GroupPointer As Integer
        Dim Groups() As WeibullGroupType
        Dim GroupVariable As Integer
        Dim GroupVariableIndex As Integer
        Dim GroupVarNo As Integer
        Dim HazardLimitHigh As Double
        Dim HazardLimitLow As Double
        Dim HazardMax As Double
        Dim HazardMin As Double
        Dim HazardValueHigh As Double
        Dim HazardValueLow As Double
        Dim IGroup As Integer
        Dim Initialized As Integer
        Dim InitialShape As Double
        Dim InitialStepSize As Double
        Dim InputCount As Integer
        Dim InputValues() As Double
        Dim IntervalCensorLabel As String
        Dim ItemCount As Integer
        Dim KernelType As Integer
        Dim LabelFormat As String
        Dim LabFlag As Integer
        Dim LeftCensorLabel As String
        Dim LowerAxisLimit As Double
        Dim LowerBound As Double
        Dim MaxFailTime As Double
        Dim MaxIterations As Integer
        Dim MaxNewtonIterations As Integer
        Dim MaxRestarts As Integer
        Dim MaxRows As Integer
        Dim MaxSearchIterations As Integer
        Dim MaxSteps As Integer
        Dim MaxTime As Double
        Dim MaxVarNo As Integer
        Dim MinTime As Double
        Dim MixFactor As Double
        Dim MutationFactor As Double
        Dim Ngroups As Integer
        Dim NoteText1 As String
        Dim NoteText2 As String
        Dim NoteText3 As String
        Dim NoteText4 As String
        Dim Nrows As Integer
        Dim NumberFormat As String
        Dim NumCensorLevels As Integer
        Dim NumEventNames As Integer
        Dim NumGroups As Integer
        Dim NumObs As Integer
        Dim NumPercentiles As Integer
        Dim NumProbabilities As Integer
        Dim NumReliabilityTimes As Integer
        Dim NumRelTimes As Integer
        Dim NumRows As Integer
        Dim NumTimes As Integer
        Dim NumValues As Integer
        Dim NumVariables As Integer
        ''' <summary>
        ''' NumVars is declared as a Double, while NumVariables and VariableCount are Integers, so
        ''' these are three independent values rather than one value under three names.
        ''' </summary>
        Dim NumVars As Double
        Dim OutputTypeCount As Integer
        Dim P1DC As Integer
        Dim P1DG As Integer
        Dim P1DL As Integer
        Dim P1DP As Integer
        Dim P1DX() As Double
        Dim P1MaxDec As Double
        Dim ParameterCount As Integer
        Dim ParamLabelFlag As Integer
        Dim PercentileCount As Integer
        Dim PercentileProbabilities() As Double
        Dim PercentileProbs() As Double
        Dim Percentiles() As Double
        Dim PercentileValues() As Integer
        Dim PlotColumns As Integer
        Dim PlotSymbol As Integer
        Dim PopulationSize As Integer
        Dim Precision As Double
        Dim PrintAllHeaderFont As Integer
        Dim Probabilities() As Double
        Dim ProbabilityCount As Integer
        Dim RangeValue As Double
        Dim RankMethod As Integer
        Dim RankOption As Integer
        Dim RegressionDirection As Integer
        Dim RegressionType As Integer
        Dim ReliabilityCount As Integer
        Dim ReliabilityTimes() As Double
        Dim RelTimes() As Double
        Dim ReportRows As Integer
        Dim Resolution As Double
        Dim RightCensorLabel As String
        Dim RowCount As Integer
        Dim RowCounter As Integer
        Dim RowLimit As Integer
        Dim ScaleStart As Double
        Dim ScaleType As Integer
        Dim SearchSteps As Integer
        Dim ShapeStart As Double
        Dim SortOption As Integer
        Dim Spread As Double
        Dim StartingValue As Double
        Dim StartSpread As Double
        Dim StartTimeIndex As Integer
        Dim StepReduction As Double
        Dim StepSize As Double
        Dim StopRows As Integer
        Dim StrataVarNo As Integer
        Dim SymbolIndex As Integer
        Dim SymbolSize As Double
        Dim ThresholdLowerLimit As Double
        Dim ThresholdMethod As Integer
        Dim ThresholdMode As Integer
        Dim ThresholdStart As Integer
        Dim ThresholdText As String
        Dim ThresholdValue As Double
        Dim Time0VarNo As Integer
        Dim TimeCount As Integer
        Dim TimeFractions() As Double
        Dim Times() As Double
        Dim TimeScale As Integer
        Dim TimeUnit As Integer
        Dim Tmax As Double
        Dim Tolerance As Double
        Dim TransformMode As Integer
        Dim TransformType As Integer
        Dim UnitIndex As Integer
        Dim UpperAxisLimit As Double
        Dim UpperBound As Double
        Dim ValueFormat As String
        Dim VariableCount As Integer
        Dim Variables As Double
        Dim WeibullGroupIdx As Integer
        Dim WeightMode As Integer
        Dim XMax As Double
        Dim XMin As Double
        Dim ZeroTime As Double
        Dim ZeroTimeValue As Double
        Dim ZValue As Double

        ''' <summary>
        ''' Builds a copy that shares no array with the original. Clone is Friend, so code outside
        ''' the assembly reaches it only through the ICloneable interface. The result is boxed as
        ''' Object, so callers cast it back with CType(x.Clone, AnalysisData). Any array field that
        ''' is Nothing stays Nothing in the copy, and code reading the clone must still test for it.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' Assigning Me makes a value copy of the whole structure, which carries over every
            ' number and string. Strings are immutable, so sharing them is harmless. Only the
            ' array references still need replacing after this line.
            Dim cloned As AnalysisData = Me
            ' Each array is copied only when it has been allocated. Calling Clone on a Nothing
            ' array would throw a NullReferenceException, so each copy is guarded by this test.
            If CensorValues IsNot Nothing Then cloned.CensorValues = CType(CensorValues.Clone, String())
            If EventNames IsNot Nothing Then cloned.EventNames = CType(EventNames.Clone, String())
            ' Group.Clone alone gives a new array, but it holds value copies of each
            ' WeibullGroupType. Those copies would still share their inner arrays: NumRows,
            ' SumCount, TMn, TMx and the matrices inside wMLE and wPP. The loop therefore replaces
            ' each element with that element's own deep Clone. For a three-element Group the loop
            ' runs for index 0, 1 and 2; for an empty array it does not run at all.
            If Group IsNot Nothing Then
                cloned.Group = CType(Group.Clone, WeibullGroupType())
                For index As Integer = 0 To Group.Length - 1
                    cloned.Group(index) = CType(Group(index).Clone, WeibullGroupType)
                Next
            End If
            ' Groups is deep-copied the same way as Group, element by element. Without the loop,
            ' changing a group's counts in the clone would also change them in the original.
            If Groups IsNot Nothing Then
                cloned.Groups = CType(Groups.Clone, WeibullGroupType())
                For index As Integer = 0 To Groups.Length - 1
                    cloned.Groups(index) = CType(Groups(index).Clone, WeibullGroupType)
                Next
            End If
            ' Arrays of Double or Integer hold only values, so Array.Clone gives a fully
            ' independent copy. These fields need no loop.
            If InputValues IsNot Nothing Then cloned.InputValues = CType(InputValues.Clone, Double())
            If P1DX IsNot Nothing Then cloned.P1DX = CType(P1DX.Clone, Double())
            If PercentileProbabilities IsNot Nothing Then cloned.PercentileProbabilities = CType(PercentileProbabilities.Clone, Double())
            If PercentileProbs IsNot Nothing Then cloned.PercentileProbs = CType(PercentileProbs.Clone, Double())
            If Percentiles IsNot Nothing Then cloned.Percentiles = CType(Percentiles.Clone, Double())
            If PercentileValues IsNot Nothing Then cloned.PercentileValues = CType(PercentileValues.Clone, Integer())
            If Probabilities IsNot Nothing Then cloned.Probabilities = CType(Probabilities.Clone, Double())
            If ReliabilityTimes IsNot Nothing Then cloned.ReliabilityTimes = CType(ReliabilityTimes.Clone, Double())
            If RelTimes IsNot Nothing Then cloned.RelTimes = CType(RelTimes.Clone, Double())
            If TimeFractions IsNot Nothing Then cloned.TimeFractions = CType(TimeFractions.Clone, Double())
            If Times IsNot Nothing Then cloned.Times = CType(Times.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' BinClusterRow has no Clone. Assigning one row to another shares all eight Double arrays. The
    ''' two BinClusType fields are copied by value, but their own arrays stay shared too. Writing an
    ''' element through either copy is therefore visible through the other.
    ''' </summary>
    <Serializable()> Public Structure BinClusterRow
        Dim Estimates() As Double
        Dim FactorValues() As Double
        Dim Labels() As Double
        Dim LowerLimits() As Double
        Dim Means() As Double
        Dim PrimaryCluster As BinClusType
        Dim SecondaryCluster As BinClusType
        Dim StdErrors() As Double
        Dim UpperLimits() As Double
        Dim Variances() As Double
    End Structure

    ''' <summary>
    ''' Has four arrays and no Clone. A copy of this structure refers to the same CIP, P, SDP and
    ''' VarP arrays as the original.
    ''' </summary>
    <Serializable()> Public Structure BinClusType
        Dim CIP() As Double
        Dim P() As Double
        Dim SDP() As Double
        Dim VarP() As Double
    End Structure

    ''' <summary>
    ''' Holds the summary values of one bootstrapped quantity together with three arrays. Only the
    ''' arrays need copying when the structure is cloned.
    ''' </summary>
    <Serializable()> Public Structure BootDetailType : Implements ICloneable
        Dim LCL() As Double
        Dim Max As Double
        Dim Mean As Double
        Dim Min As Double
        Dim S As Double
        Dim UCL() As Double
        Dim Value As Double
        Dim X() As Double

        ''' <summary>
        ''' Copies LCL, UCL and X when they are allocated. Max, Mean, Min, S and Value come across
        ''' with the value copy of Me on the line above.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As BootDetailType = Me
            If LCL IsNot Nothing Then cloned.LCL = CType(LCL.Clone, Double())
            If UCL IsNot Nothing Then cloned.UCL = CType(UCL.Clone, Double())
            If X IsNot Nothing Then cloned.X = CType(X.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds the settings, counts, time ranges and results of one censored regression. Four
    ''' one-dimensional arrays (Ave, B, Percentiles and RelTimes) and two matrices (Vc and XXInv)
    ''' are the only members that a plain assignment would leave shared.
    ''' </summary>
    <Serializable()> Public Structure CensorRegType : Implements ICloneable
        Dim Ave() As Double
        Dim B() As Double
        Dim CFail As String
        Dim CInterval As String
        Dim CLAlpha As Double
        Dim CLeft As String
        Dim CRight As String
        Dim distribution As Integer
        Dim IntervalVar As Integer
        Dim iter As Integer
        Dim Lambda As Double
        Dim LogFlag As Integer
        Dim LogLikelihood As Double
        Dim MaxIters As Integer
        Dim MaxStress As Double
        Dim MinRelChange As Double
        Dim MinStress As Double
        Dim MP As Double
        Dim N As Integer
        Dim NumIntCensorRows As Double
        Dim NumLeftCensorRows As Double
        Dim NumPercentiles As Integer
        Dim NumRelTimes As Integer
        Dim NumRowsCensor As Double
        Dim NumRowsFail As Double
        Dim NumRowsMissing As Double
        Dim Nx1 As Integer
        Dim Percentiles() As Double
        Dim RelTimes() As Double
        Dim RSquared As Double
        Dim S As Double
        Dim StressA As String
        Dim StressB As Double
        Dim StressVar As Integer
        Dim Sts As Double
        Dim SumCensorCount As Integer
        Dim SumFailedCount As Integer
        Dim SumIntCensorCount As Integer
        Dim SumLeftCensorCount As Integer
        Dim TMax As Double
        Dim TMaxCensor As Double
        Dim TMaxFail As Double
        Dim TMaxICensor As Double
        Dim TMaxLCensor As Double
        Dim TMin As Double
        Dim TMinCensor As Double
        Dim TMinFail As Double
        Dim TMinICensor As Double
        Dim TMinLCensor As Double
        ''' <summary>
        ''' Vc and XXInv are two-dimensional. Clone must copy them as Double(,) so that both
        ''' dimensions are kept.
        ''' </summary>
        Dim Vc(,) As Double
        Dim XXInv(,) As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As CensorRegType = Me
            If Ave IsNot Nothing Then cloned.Ave = CType(Ave.Clone, Double())
            If B IsNot Nothing Then cloned.B = CType(B.Clone, Double())
            If Percentiles IsNot Nothing Then cloned.Percentiles = CType(Percentiles.Clone, Double())
            If RelTimes IsNot Nothing Then cloned.RelTimes = CType(RelTimes.Clone, Double())
            ' Calling Clone on a Double(,) keeps both dimensions and their bounds. The copied
            ' matrix is indexed exactly like the original, for example Vc(1, 2), and none of its
            ' elements is shared.
            If Vc IsNot Nothing Then cloned.Vc = CType(Vc.Clone, Double(,))
            If XXInv IsNot Nothing Then cloned.XXInv = CType(XXInv.Clone, Double(,))
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds one time point's values for one group. It has nine arrays of Doubles, all of which
    ''' Clone copies, and the rest of its fields are scalars.
    ''' </summary>
    <Serializable()> Public Structure GroupData : Implements ICloneable
        Dim AtRisk As Double
        Dim CauseDeaths() As Double
        Dim CensorCounts() As Double
        Dim CumulativeIncidence() As Double
        Dim Deaths As Double
        Dim Events As Double
        Dim GroupIndex As Integer
        Dim GroupNum As Integer
        Dim IncidenceLower() As Double
        Dim IncidenceSE() As Double
        Dim IncidenceUpper() As Double
        Dim KMSurvival As Double
        Dim LowerLimit() As Double
        Dim PriorSurvival As Double
        Dim Row As Double
        Dim Survival() As Double
        Dim Time As Double
        Dim Total As Double
        Dim UpperLimit() As Double

        ''' <summary>
        ''' Starts from a value copy of Me, so AtRisk, Deaths, Time, Total and the other scalars are
        ''' already set. It then gives each allocated array its own copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As GroupData = Me
            If CauseDeaths IsNot Nothing Then cloned.CauseDeaths = CType(CauseDeaths.Clone, Double())
            If CensorCounts IsNot Nothing Then cloned.CensorCounts = CType(CensorCounts.Clone, Double())
            If CumulativeIncidence IsNot Nothing Then cloned.CumulativeIncidence = CType(CumulativeIncidence.Clone, Double())
            If IncidenceLower IsNot Nothing Then cloned.IncidenceLower = CType(IncidenceLower.Clone, Double())
            If IncidenceSE IsNot Nothing Then cloned.IncidenceSE = CType(IncidenceSE.Clone, Double())
            If IncidenceUpper IsNot Nothing Then cloned.IncidenceUpper = CType(IncidenceUpper.Clone, Double())
            If LowerLimit IsNot Nothing Then cloned.LowerLimit = CType(LowerLimit.Clone, Double())
            If Survival IsNot Nothing Then cloned.Survival = CType(Survival.Clone, Double())
            If UpperLimit IsNot Nothing Then cloned.UpperLimit = CType(UpperLimit.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' The statistics of one group of angles that RoseStatistics.ComputeRoseStatistics fills; the
    ''' rose report's tables (GroupTableBuilder) read the mean direction's limits also as Estimate
    ''' and MeanAngle.
    ''' </summary>
    <Serializable()> Public Structure GroupStatistics
        Dim Angle1 As Double
        Dim Angle2 As Double
        Dim AngularDeviation As Double
        Dim BimodalProb As Double
        Dim BimodalTest As Double
        Dim CircularStdDev As Double
        Dim CircularVariance As Double
        Dim ConcentrationTest As TestResultType
        Dim Cos0 As Double
        Dim Cos2 As Double
        Dim CosSum As Double
        Dim Count As Double
        ''' <summary>
        ''' DirectionLimits and DirectionLimits2 are separate fields.
        ''' </summary>
        Dim DirectionLimits As ConfidenceLimits.ConLimType
        Dim DirectionLimits2 As ConfidenceLimits.ConLimType
        Dim Dispersion As Double
        Dim Kappa As Double
        Dim KappaCorrected As Double
        Dim KappaLimits As ConfidenceLimits.ConLimType
        Dim KuiperProb As Double
        Dim KuiperV As Double
        Dim Kurtosis As Double
        Dim LinearTest As TestResultType
        Dim MeanCos As Double
        Dim MeanDirection As Double
        Dim MeanDirection2 As Double
        Dim MeanResultant As Double
        Dim MeanSin As Double
        Dim MedianDirection As Double
        Dim ParagraphValues As Double
        Dim Power As Double
        Dim ProbLevel As Double
        Dim RayleighTest As TestResultType
        Dim RayleighZ As Double
        Dim RayleighZ2 As Double
        Dim RayleighZ2Prob As Double
        Dim RayleighZProb As Double
        Dim RBar As Double
        Dim RBarCopy As Double
        Dim ResultantLength As Double
        Dim ResultantLength0 As Double
        Dim ResultantLength2 As Double
        Dim Sin0 As Double
        Dim Sin2 As Double
        Dim SinSum As Double
        Dim Skewness As Double
        Dim Stat1 As Double
        Dim Stat2 As Double
        Dim Stat3 As Double
        Dim Stat4 As Double
        Dim Stat5 As Double
        Dim Stat6 As Double
        Dim Stat7 As Double
        Dim Statistic5 As Double
        Dim Statistic6 As Double
        Dim TestStatistic As Double
        Dim VonMisesU2 As Double
        Dim VonMisesU2Prob As Double
        Dim WatsonTest As TestResultType
        Dim WatsonU2 As Double
        Dim WatsonU2Prob As Double
        Dim ZTest As TestResultType
        ''' <summary>
        ''' Estimate and MeanAngle both read DirectionLimits and never DirectionLimits2. Neither has
        ''' a setter, so new limits are stored by assigning DirectionLimits. Because these are
        ''' properties with no fields behind them, they add nothing to the serialized form.
        ''' </summary>
        ReadOnly Property Estimate As ConfidenceLimits.ConLimType
            Get
                Return DirectionLimits
            End Get
        End Property
        ReadOnly Property MeanAngle As ConfidenceLimits.ConLimType
            Get
                Return DirectionLimits
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' All six fields are values, so an ordinary assignment gives a fully independent copy. Prob1
    ''' and Prob2 are Integers here, unlike in TestResultType, and can hold whole numbers only.
    ''' </summary>
    <Serializable()> Public Structure HypoType
        Dim Prob As Double
        Dim Prob1 As Integer
        Dim Prob2 As Integer
        Dim Ts As Double
        Dim TS1 As Double
        Dim TS2 As Double
    End Structure

    ''' <summary>
    ''' Declares no members, so a value of this type carries no data.
    ''' </summary>
    <Serializable()> Public Structure LRBootType
    End Structure

    ''' <summary>
    ''' Holds one observation's values: indices, weights, design values, residuals and diagnostics,
    ''' including the two-dimensional DFBeta. There are fifteen arrays, and Clone copies each one
    ''' that is allocated.
    ''' </summary>
    <Serializable()> Public Structure MLObsType : Implements ICloneable
        Dim CI() As Integer
        Dim DFBeta(,) As Double
        Dim DFC() As Double
        Dim DFCBar() As Double
        Dim DFChi2() As Double
        Dim DFDev() As Double
        Dim FMissing As Integer
        Dim Hat() As Double
        Dim Mj As Double
        Dim Nrows As Integer
        Dim Pred() As ConfidenceLimits.ConLimType
        Dim PredGroup As Integer
        Dim Resid() As Double
        Dim ResidD As Double
        Dim ResidP As Double
        Dim Row As Integer
        Dim Rows() As Double
        Dim Score() As ConfidenceLimits.ConLimType
        Dim Used As Integer
        Dim Validate As Integer
        Dim Vld() As Double
        Dim Weight As Double
        Dim Weights() As Double
        Dim X() As Double
        Dim Xd() As Double
        Dim YMissing As Integer

        ''' <summary>
        ''' Works in the same pattern as the other Clone methods. It starts from a value copy, which
        ''' carries FMissing, Mj, Nrows, Row, Used, Validate, Weight and YMissing. It then replaces
        ''' each allocated array with a copy.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As MLObsType = Me
            If CI IsNot Nothing Then cloned.CI = CType(CI.Clone, Integer())
            ' DFBeta is two-dimensional, so it is cast back as Double(,). A one-dimensional cast
            ' here would throw an InvalidCastException.
            If DFBeta IsNot Nothing Then cloned.DFBeta = CType(DFBeta.Clone, Double(,))
            If DFC IsNot Nothing Then cloned.DFC = CType(DFC.Clone, Double())
            If DFCBar IsNot Nothing Then cloned.DFCBar = CType(DFCBar.Clone, Double())
            If DFChi2 IsNot Nothing Then cloned.DFChi2 = CType(DFChi2.Clone, Double())
            If DFDev IsNot Nothing Then cloned.DFDev = CType(DFDev.Clone, Double())
            If Hat IsNot Nothing Then cloned.Hat = CType(Hat.Clone, Double())
            ' Pred and Score are arrays of ConfidenceLimits.ConLimType. Array.Clone gives each its
            ' own new array, holding the same elements as the original.
            If Pred IsNot Nothing Then cloned.Pred = CType(Pred.Clone, ConfidenceLimits.ConLimType())
            If Resid IsNot Nothing Then cloned.Resid = CType(Resid.Clone, Double())
            If Rows IsNot Nothing Then cloned.Rows = CType(Rows.Clone, Double())
            If Score IsNot Nothing Then cloned.Score = CType(Score.Clone, ConfidenceLimits.ConLimType())
            If Vld IsNot Nothing Then cloned.Vld = CType(Vld.Clone, Double())
            If Weights IsNot Nothing Then cloned.Weights = CType(Weights.Clone, Double())
            If X IsNot Nothing Then cloned.X = CType(X.Clone, Double())
            If Xd IsNot Nothing Then cloned.Xd = CType(Xd.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' ObservationRecord has no Clone. Its five MLObsType fields and its RowFitType are copied by
    ''' value when the record is assigned, but the arrays inside them stay shared with the original
    ''' record.
    ''' </summary>
    <Serializable()> Public Structure ObservationRecord
        Dim ActualY As Double
        Dim Data As MLObsType
        Dim DfBeta As Double
        Dim DifAsRowVPY As Double
        Dim Distance As Double
        Dim Estimate As Double
        ''' <summary>
        ''' Obs is the design row that every MLObsType alias below returns. Data, Observations,
        ''' Predictors and X are separate fields, and none of the aliases reads them.
        ''' </summary>
        Dim Obs As MLObsType
        Dim Observations As MLObsType
        Dim pra As Double
        ''' <summary>
        ''' Pred is the fit that Diag and Fit return. RowFitType is a structure, so each read
        ''' through an alias gives a copy. Writes such as setting Hat must therefore go to Pred
        ''' itself to be kept.
        ''' </summary>
        Dim Pred As RowFitType
        Dim PredictedValue As Double
        Dim Predictors As MLObsType
        Dim RobPredSE As Double
        Dim RobustWeight As Double
        Dim Transformed As Double
        Dim X As MLObsType
        Dim XValue As Double
        Dim Y As Double
        Dim YHat As Double

        ' The regression reports read the row's response, design row, fit and robust weight
        ' under these names as well.
        ReadOnly Property Actual As Double
            Get
                Return ActualY
            End Get
        End Property
        ' ReportBuilder5 reads the design row as Observation and the fit as Diag.
        ReadOnly Property Observation As MLObsType
            Get
                Return Obs
            End Get
        End Property
        ReadOnly Property Diag As RowFitType
            Get
                Return Pred
            End Get
        End Property
        ''' <summary>
        ''' ActualValue, YValue and VarValue, like Actual, all return ActualY. The separate Y field
        ''' is never read by them, so a record that set only Y reads 0 through each of these names.
        ''' </summary>
        ReadOnly Property ActualValue As Double
            Get
                Return ActualY
            End Get
        End Property
        ReadOnly Property YValue As Double
            Get
                Return ActualY
            End Get
        End Property
        ReadOnly Property VarValue As Double
            Get
                Return ActualY
            End Get
        End Property
        ''' <summary>
        ''' DesignColumns, Inputs and MLObs are further names for Obs. Because MLObsType is a
        ''' structure, each returns a copy, and that copy's arrays are shared with Obs.
        ''' </summary>
        ReadOnly Property DesignColumns As MLObsType
            Get
                Return Obs
            End Get
        End Property
        ReadOnly Property Inputs As MLObsType
            Get
                Return Obs
            End Get
        End Property
        ReadOnly Property MLObs As MLObsType
            Get
                Return Obs
            End Get
        End Property
        ''' <summary>
        ''' Fit returns the same Pred as Diag.
        ''' </summary>
        ReadOnly Property Fit As RowFitType
            Get
                Return Pred
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' A row of the censored regression: its count (Censor, read as Freq and Frequency) and its
    ''' status, 0 right-censored, 1 failure, 2 left- and 3 interval-censored (CensorStatus, read as
    ''' CensorType and CensorCode).
    ''' </summary>
    <Serializable()> Public Structure ObservationRow
        ''' <summary>
        ''' Censor holds the row's count. The status is kept separately in CensorStatus.
        ''' </summary>
        Dim Censor As Double
        Dim CensorStatus As Integer
        ''' <summary>
        ''' Label and RowLabel are two independent strings, and no property reads either of them.
        ''' </summary>
        Dim Label As String
        Dim R_Orig As Integer
        Dim RowLabel As String
        ReadOnly Property CensorType As Integer
            Get
                Return CensorStatus
            End Get
        End Property
        ReadOnly Property CensorCode As Integer
            Get
                Return CensorStatus
            End Get
        End Property
        ReadOnly Property Freq As Double
            Get
                Return Censor
            End Get
        End Property
        ReadOnly Property Frequency As Double
            Get
                Return Censor
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Holds the sums and results for one pair of variables. Every field is a value, so assigning a
    ''' PairStatistics copies it completely.
    ''' </summary>
    <Serializable()> Public Structure PairStatistics
        Dim Correlation As Double
        Dim CosX As Double
        Dim CosY As Double
        Dim Count As Double
        Dim MeanX As Double
        Dim MeanY As Double
        Dim ObservationRow3 As Double
        Dim Prob As Double
        Dim RValue As Double
        Dim SinX As Double
        Dim SinY As Double
        Dim SumXX As Double
        Dim SumXXYY As Double
        Dim SumXY As Double
        Dim SumYY As Double
        Dim YValue As Double
        Dim ZValue As Double
        ' The correlation table reads the correlation, its z value and probability under these names.
        ReadOnly Property Value As Double
            Get
                Return Correlation
            End Get
        End Property
        ''' <summary>
        ''' Statistic returns ZValue, not RValue or YValue.
        ''' </summary>
        ReadOnly Property Statistic As Double
            Get
                Return ZValue
            End Get
        End Property
        ReadOnly Property Probability As Double
            Get
                Return Prob
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' All six fields are values, so a plain assignment gives an independent record.
    ''' </summary>
    <Serializable()> Public Structure PoisSSDetType
        Dim Action As Integer
        Dim LogLike As Double
        Dim MX As Integer
        Dim NumTerms As Integer
        Dim Varin As Integer
        Dim VarOut As Integer
    End Structure

    ''' <summary>
    ''' Holds three values and no arrays, so it is copied completely by assignment.
    ''' </summary>
    <Serializable()> Public Structure PoisSSSumType
        Dim LogLike As Double
        Dim NumTerms As Integer
        Dim NumXs As Integer
    End Structure

    ''' <summary>
    ''' Coefficients is an array and the structure has no Clone. Copies therefore share one
    ''' coefficient array, while Degree and Nxy are copied by value.
    ''' </summary>
    <Serializable()> Public Structure RegressionData
        Dim Coefficients() As Double
        Dim Degree As Integer
        Dim Nxy As Integer
    End Structure

    ''' <summary>
    ''' Holds one angle's values as Doubles and Integers only.
    ''' </summary>
    <Serializable()> Public Structure RoseDataType : Implements ICloneable
        Dim Cos As Double
        Dim Cos0 As Double
        Dim CosOff As Double
        Dim Count As Integer
        Dim Degree As Double
        Dim Group As Integer
        Dim Radian As Double
        Dim Sin As Double
        Dim Sin0 As Double
        Dim SinOff As Double
        Dim Value As Double

        ''' <summary>
        ''' Returning Me boxes a copy of the structure. With only Double and Integer fields, that
        ''' copy already shares nothing with the original, so no field needs a copy of its own.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' Holds the settings and results of a rose plot. Its strings (CAlphaStr, HeadingGrp and
    ''' HeadingVar) need no copying. Its six arrays (FTest, FTestProb, KappaProb, KappaTest, USProb
    ''' and USValue) are the ones Clone must copy.
    ''' </summary>
    <Serializable()> Public Structure RoseType : Implements ICloneable
        Dim CAlpha As Double
        Dim CAlphaStr As String
        Dim CircleRefPosition As Double
        Dim ClockWise As Integer
        Dim DataType As Integer
        Dim Deg0 As Double
        Dim Deg360 As Double
        Dim Factor As Double
        Dim FTest() As Double
        Dim FTestProb() As Double
        Dim GroupType As Integer
        Dim GroupVar As Integer
        Dim HeadingGrp As String
        Dim HeadingVar As String
        Dim HistoRadius As Double
        Dim Kappa0 As Double
        Dim KappaProb() As Double
        Dim KappaTest() As Double
        Dim MaxCount As Double
        Dim MaxPCount As Double
        Dim MaxPGCount As Integer
        Dim N As Integer
        Dim NRowsAll As Integer
        Dim NumGroups As Integer
        Dim NumPairs As Integer
        Dim NumPetals As Integer
        Dim NumPositions As Integer
        Dim NumRows As Integer
        Dim NumYs As Integer
        Dim Offset As Double
        Dim PetalSpace As Double
        Dim PlotObjects As Integer
        Dim RoseRadius As Double
        Dim ShowCorr As Boolean
        Dim ShowMeans As Integer
        Dim ShowNotes As Integer
        Dim Theta0 As Double
        Dim Theta0R As Double
        Dim USProb() As Double
        Dim USValue() As Double

        ''' <summary>
        ''' Starts from a value copy of Me, which brings across every scalar and string. It then
        ''' replaces each allocated array, so clearing USValue in a clone leaves the original's
        ''' values intact.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As RoseType = Me
            If FTest IsNot Nothing Then cloned.FTest = CType(FTest.Clone, Double())
            If FTestProb IsNot Nothing Then cloned.FTestProb = CType(FTestProb.Clone, Double())
            If KappaProb IsNot Nothing Then cloned.KappaProb = CType(KappaProb.Clone, Double())
            If KappaTest IsNot Nothing Then cloned.KappaTest = CType(KappaTest.Clone, Double())
            If USProb IsNot Nothing Then cloned.USProb = CType(USProb.Clone, Double())
            If USValue IsNot Nothing Then cloned.USValue = CType(USValue.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds one row's fit and its diagnostics. There is no Clone, so every copy of a RowFitType
    ''' shares the DfBetas array.
    ''' </summary>
    <Serializable()> Public Structure RowFitType
        Dim Actual As Double
        Dim ActualMinusR As Double
        Dim cd As Double
        Dim Change As Double
        Dim Coefficient As Double
        Dim Confidence As ConfidenceLimits.ConLimType
        Dim CooksD As Double
        Dim CovRatio As Double
        Dim cv As Double
        Dim DfBetas() As Double
        Dim Dffits As Double
        Dim Diagnostic1 As Double
        Dim Diagnostic2 As Double
        Dim Diagnostic3 As Double
        Dim Diagnostic4 As Double
        Dim DiffB As Double
        Dim DiffP As Double
        Dim DiffY As Double
        Dim Estimate As Double
        Dim FitStdError As Double
        Dim Fitted As Double
        ''' <summary>
        ''' HatDiag and HatDiagonal are Integer fields kept apart from Leverage. The Hat property
        ''' reads and writes only Leverage.
        ''' </summary>
        Dim HatDiag As Integer
        Dim HatDiagonal As Integer
        Dim Leverage As Double
        Dim MeanLimits As ConfidenceLimits.ConLimType
        Dim Measure1 As Double
        Dim Measure2 As Double
        Dim Measure3 As Double
        Dim Measure4 As Double
        Dim ObservedValue As Double
        Dim Prediction As ConfidenceLimits.ConLimType
        Dim PredLimits As ConfidenceLimits.ConLimType
        Dim PressResidual As Double
        Dim pry As Double
        Dim Resid As Double
        Dim Residual As Double
        Dim ResidualVariance As Integer
        Dim RStudent As Double
        Dim StdResidual As Double
        Dim StudentizedResid As Integer
        Dim StudentizedResidual As Double
        Dim StudentResidual As Double
        Dim TestStatistic As Double
        Dim TolXi As Double
        Dim Variance As Double
        Dim VarStab As Double
        Dim WeightedResid As Integer
        Dim Y As Double
        Dim Yhat As Double

        ' The regression reports read a row's fit under these names as well: the fitted value,
        ' residual, limits of the mean and of a prediction, standardized and deleted residuals,
        ' leverage, DFFITS, covariance ratio, Cook's distance and the residual's variance.
        ''' <summary>The leverage; the fit of MRType.Row is given and read under this name.</summary>
        Property Hat As Double
            Get
                Return Leverage
            End Get
            Set(value As Double)
                ' Hat is the only alias here with a setter. Storing through it changes Leverage
                ' directly, so Hat and Leverage always hold the same value.
                Leverage = value
            End Set
        End Property
        ''' <summary>
        ''' Predicted and Mean both return Yhat. The Fitted, Estimate and Y fields are separate, and
        ''' neither property reads them.
        ''' </summary>
        ReadOnly Property Predicted As Double
            Get
                Return Yhat
            End Get
        End Property
        ''' <summary>
        ''' MeanCI and PredCI return MeanLimits and PredLimits. They do not read Confidence or
        ''' Prediction, which are further ConLimType fields of their own.
        ''' </summary>
        ReadOnly Property MeanCI As ConfidenceLimits.ConLimType
            Get
                Return MeanLimits
            End Get
        End Property
        ReadOnly Property PredCI As ConfidenceLimits.ConLimType
            Get
                Return PredLimits
            End Get
        End Property
        ReadOnly Property PressResid As Double
            Get
                Return PressResidual
            End Get
        End Property
        ''' <summary>
        ''' StudentResid, StudRes and StandardizedResidual all return StdResidual.
        ''' StudentizedResidual, StudentResidual and the Integer StudentizedResid are separate
        ''' fields that none of these properties reads.
        ''' </summary>
        ReadOnly Property StudentResid As Double
            Get
                Return StdResidual
            End Get
        End Property
        ''' <summary>
        ''' DFBet hands out the DfBetas array itself, not a copy. A caller that writes into it
        ''' changes this row's values and those of any other copy sharing the array.
        ''' </summary>
        ReadOnly Property DFBet As Double()
            Get
                Return DfBetas
            End Get
        End Property
        ReadOnly Property Mean As Double
            Get
                Return Yhat
            End Get
        End Property
        ''' <summary>
        ''' Res returns Residual. The Resid field is separate, and Res does not read it.
        ''' </summary>
        ReadOnly Property Res As Double
            Get
                Return Residual
            End Get
        End Property
        ReadOnly Property StudRes As Double
            Get
                Return StdResidual
            End Get
        End Property
        ReadOnly Property StandardizedResidual As Double
            Get
                Return StdResidual
            End Get
        End Property
        ''' <summary>
        ''' DelStudRes returns RStudent. It does not read StdResidual, which is reached through the
        ''' names above.
        ''' </summary>
        ReadOnly Property DelStudRes As Double
            Get
                Return RStudent
            End Get
        End Property
        ''' <summary>
        ''' DFits returns Dffits, and CookD below returns CooksD. The fields cd, cv and the
        ''' Diagnostic and Measure fields are unrelated to either property.
        ''' </summary>
        ReadOnly Property DFits As Double
            Get
                Return Dffits
            End Get
        End Property
        ReadOnly Property CookD As Double
            Get
                Return CooksD
            End Get
        End Property
        ''' <summary>
        ''' Var returns the Double Variance, not the Integer ResidualVariance.
        ''' </summary>
        ReadOnly Property Var As Double
            Get
                Return Variance
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Holds four values and no arrays. GroupStatistics holds several of these, such as
    ''' RayleighTest and WatsonTest, each copied by value with its parent.
    ''' </summary>
    <Serializable()> Public Structure TestResultType
        Dim Prob As Double
        Dim Prob1 As Double
        Dim Prob2 As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' Holds one group's row counts, time ranges, sums and two parameter sets, wMLE and wPP. Clone
    ''' copies four arrays and both parameter sets, so a cloned group can be refitted without
    ''' touching the original.
    ''' </summary>
    <Serializable()> Public Structure WeibullGroupType : Implements ICloneable
        Dim CensorType As String
        Dim Label As String
        Dim LogLikelihood As Double
        Dim MeanCensorTime As Double
        Dim MeanFailedTime As Double
        Dim N As Integer
        Dim NumFailCensorRows As Double
        Dim NumIntCensorRows As Double
        Dim NumLeftCensorRows As Double
        Dim NumRightCensorRows As Double
        Dim NumRows() As Integer
        Dim NumRowsCensor As Integer
        Dim NumRowsFail As Integer
        Dim NumRowsTotal As Integer
        Dim Nxy As Integer
        Dim SigmaFailedTime As Double
        Dim SumCensorCount As Double
        Dim SumCensorTime As Double
        Dim SumCount() As Double
        Dim SumFailCensorCount As Double
        Dim SumFailedCount As Double
        Dim SumFailedTime As Double
        Dim SumIntCensorCount As Double
        Dim SumLeftCensorCount As Double
        Dim SumRightCensorCount As Double
        Dim SumTotalCount As Double
        Dim TCount As Double
        Dim TMax As Double
        Dim TMaxCensor As Double
        Dim TMaxFail As Double
        Dim TMaxFCensor As Double
        Dim TMaxICensor As Double
        Dim TMaxLCensor As Double
        Dim TMaxRCensor As Double
        Dim TMin As Double
        Dim TMinCensor As Double
        Dim TMinFail As Double
        Dim TMinFCensor As Double
        Dim TMinICensor As Double
        Dim TMinLCensor As Double
        Dim TMinRCensor As Double
        Dim TMn() As Double
        Dim TMx() As Double
        Dim wMLE As WeibullParmsType
        Dim wPP As WeibullParmsType

        ''' <summary>
        ''' Starts from a value copy of Me, which carries every count, sum and time limit. It then
        ''' replaces NumRows, SumCount, TMn and TMx when they are allocated.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As WeibullGroupType = Me
            If NumRows IsNot Nothing Then cloned.NumRows = CType(NumRows.Clone, Integer())
            If SumCount IsNot Nothing Then cloned.SumCount = CType(SumCount.Clone, Double())
            If TMn IsNot Nothing Then cloned.TMn = CType(TMn.Clone, Double())
            If TMx IsNot Nothing Then cloned.TMx = CType(TMx.Clone, Double())
            ' wMLE and wPP are structures, so they can never be Nothing and are cloned without a
            ' test. Their own Clone copies their matrices and limit arrays, which the value copy
            ' of Me would otherwise have left shared.
            cloned.wMLE = CType(wMLE.Clone, WeibullParmsType)
            cloned.wPP = CType(wPP.Clone, WeibullParmsType)
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Pairs a likelihood value with the coefficient array B that goes with it.
    ''' </summary>
    <Serializable()> Public Structure WeibullLikelihoodType : Implements ICloneable
        Dim B() As Double
        Dim Likelihood As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As WeibullLikelihoodType = Me
            If B IsNot Nothing Then cloned.B = CType(B.Clone, Double())
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds a fitted parameter set with five matrices (B, F2Int, F3Int, Vc and Vc1) and two arrays
    ''' of limits. MxLike nests a WeibullLikelihoodType, whose own B array needs deep copying as
    ''' well.
    ''' </summary>
    <Serializable()> Public Structure WeibullParmsType : Implements ICloneable
        Dim A As Double
        Dim B(,) As Double
        Dim B1 As Double
        Dim DeIters As Integer
        Dim F2Int(,) As Double
        Dim F3Int(,) As Double
        Dim iter As Integer
        Dim LogLikelihood As Double
        Dim M As Integer
        Dim Mean As Double
        Dim median As Double
        Dim Mode As Double
        Dim MxLike As WeibullLikelihoodType
        Dim NwIters As Integer
        Dim NwRestarts As Integer
        Dim P As ConfidenceLimits.ConLimType
        Dim Percentile() As ConfidenceLimits.ConLimType
        Dim Q As ConfidenceLimits.ConLimType
        Dim Reliability() As ConfidenceLimits.ConLimType
        Dim Scale As ConfidenceLimits.ConLimType
        Dim Shape As ConfidenceLimits.ConLimType
        Dim Threshold As ConfidenceLimits.ConLimType
        Dim Variance As Double
        Dim Vc(,) As Double
        Dim Vc1(,) As Double

        ''' <summary>
        ''' Copies each allocated matrix and limit array. A clone can then be changed, for example
        ''' with new Shape limits or a new Vc, without altering the parameter set it came from.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As WeibullParmsType = Me
            If B IsNot Nothing Then cloned.B = CType(B.Clone, Double(,))
            If F2Int IsNot Nothing Then cloned.F2Int = CType(F2Int.Clone, Double(,))
            If F3Int IsNot Nothing Then cloned.F3Int = CType(F3Int.Clone, Double(,))
            ' MxLike is a structure and so is never Nothing. Calling its Clone gives the copy its
            ' own B array.
            cloned.MxLike = CType(MxLike.Clone, WeibullLikelihoodType)
            If Percentile IsNot Nothing Then cloned.Percentile = CType(Percentile.Clone, ConfidenceLimits.ConLimType())
            If Reliability IsNot Nothing Then cloned.Reliability = CType(Reliability.Clone, ConfidenceLimits.ConLimType())
            If Vc IsNot Nothing Then cloned.Vc = CType(Vc.Clone, Double(,))
            If Vc1 IsNot Nothing Then cloned.Vc1 = CType(Vc1.Clone, Double(,))
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Holds one data row with its counts, ranks and times. Hazard and SurvivalCL are its only
    ''' arrays, and Clone copies them.
    ''' </summary>
    <Serializable()> Public Structure WeibullRowType : Implements ICloneable
        Dim Censor As Integer
        Dim Count As Double
        Dim Group As Integer
        Dim GroupNum As Integer
        Dim Hazard() As ConfidenceLimits.ConLimType
        Dim Rank As Double
        Dim ReverseRank As Double
        Dim Row As Integer
        Dim SortRow As Integer
        Dim SurvivalCL() As ConfidenceLimits.ConLimType
        Dim Time As Double
        Dim Time0 As Double
        Dim X As Double
        Dim Y As Double

        ''' <summary>
        ''' Starts from a value copy of Me, so Censor, Count, the ranks and both times are already
        ''' in place. It then gives the copy its own Hazard and SurvivalCL arrays when these are
        ''' allocated.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As WeibullRowType = Me
            If Hazard IsNot Nothing Then cloned.Hazard = CType(Hazard.Clone, ConfidenceLimits.ConLimType())
            If SurvivalCL IsNot Nothing Then cloned.SurvivalCL = CType(SurvivalCL.Clone, ConfidenceLimits.ConLimType())
            Return cloned
        End Function
    End Structure

End Class
End Namespace
