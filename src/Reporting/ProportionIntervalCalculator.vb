' Runs a one-sample test of a binomial proportion against a null value P0 and writes the results
' into ByRef Hypo2Type records. ComputeConfidenceBounds reads the success count, sample size,
' Alpha and Pivot from instance fields. It fills four ConLimType fields through
' ProportionStatistics, then derives continuity-corrected and plain normal z statistics with their
' p values, and finally exact binomial tail probabilities. Each Hypo2Type carries Lower, Upper and
' Both slots for the P(≤), P(≥) and two-sided forms. Intermediate values live in private fields
' rather than locals, so the instance keeps the last call's working numbers.
Namespace Reporting
Partial Friend NotInheritable Class ProportionIntervalCalculator

    Private RowCount As Integer
    Private ColumnCount As Integer
    Private BinCount As Integer
    Private IterationLimit As Integer
    Private MaxSteps As Integer
    Private MinSteps As Integer
    Private SampleStart As Integer
    Private SampleEnd As Integer
    Private TableWidth As Integer
    Private TableHeight As Integer
    Private RetryCount As Integer
    Private PassCount As Integer
    Private LabelText As String
    Private TitleText As String
    ''' <summary>
    ''' Exact tail probabilities that ComputeConfidenceBounds sums into H2.Both.
    ''' </summary>
    Private UpperTailProbability As Double
    Private LowerTailProbability As Double
    Private CurrentDistance As Double
    Private SearchPoint As Double
    ''' <summary>
    ''' Counts found by the scan in ComputeConfidenceBounds that bound the region closer to the
    ''' expected count than x; −1 means not found.
    ''' </summary>
    Private UpperSearchIndex As Double
    Private LowerSearchIndex As Double
    Private MinDistance As Double
    Private ExpectedCount As Double
    Private StandardErrorAtNull As Double
    Private StandardErrorAtEstimate As Double
    Private ContinuityCorrection As Double
    ''' <summary>
    ''' Passed as the level argument to ComputeProportionLimits for modes 1 to 3; the method reads
    ''' it but does not set it.
    ''' </summary>
    Private Pivot As Double
    Private ZCritical As Double
    Private ObservedProportion As Double
    Private PrecisionDigits As Integer
    Private WeightA As Double
    ''' <summary>
    ''' Significance level used for ZCritical and for the mode 0 limits.
    ''' </summary>
    Private Alpha As Double
    Private Beta As Double
    ''' <summary>
    ''' Observed success count x; it is compared with 0 and SampleSize to decide whether statistics
    ''' that use the estimate's standard error are computed.
    ''' </summary>
    Private SuccessCount As Double
    Private NoteText As String
    ''' <summary>
    ''' Number of trials n; it must be positive before ComputeConfidenceBounds runs, since it
    ''' divides every proportion and standard error.
    ''' </summary>
    Private SampleSize As Double
    Private OutputPath As String
    Private FormatName As String
    Private HeaderText As String
    Private FooterText As String
    Private CaptionText As String
    Private UnitText As String
    Private DecimalPlaces As Integer
    Private MinRows As Integer
    Private MaxRows As Integer
    Private StartColumn As Integer
    Private EndColumn As Integer
    Private TotalPages As Integer
    Private PageIndex As Integer
    Private LineCount As Integer
    Private FontSize As Integer
    Private ColumnSpan As Integer
    Private RowSpan As Integer
    Private EffectSetting As ReportTypes.HeType
    Private SectionList(1) As ReportTypes.SectionListType
    Private PrimaryBound As Boundaries.Hypo2Type
    Private SecondaryBound As Boundaries.Hypo2Type
    Private TertiaryBound As Boundaries.Hypo2Type
    ''' <summary>
    ''' Filled by ComputeProportionLimits modes 2, 3, 0 and 1, in declaration order.
    ''' </summary>
    Private LowerConLimit As ConfidenceLimits.ConLimType
    Private UpperConLimit As ConfidenceLimits.ConLimType
    Private MidConLimit As ConfidenceLimits.ConLimType
    Private TailConLimit As ConfidenceLimits.ConLimType
    Private LowerHypoBound As Boundaries.Hypo2Type
    Private UpperHypoBound As Boundaries.Hypo2Type
    Private LowerHypoTail As Boundaries.Hypo2Type
    Private UpperHypoTail As Boundaries.Hypo2Type
    Private SeriesRangeValue As ReportTypes.AxisSettingsType
    Private ParameterArray() As Object
    Private StateObject As Object
    Private ResultObject As Object
    Private ValueObject As Object
    Private ExtraObject As Object
    Private ReserveObject As Object
    Private BufferObject As Object
    Private TokenObject As Object
    Private MarkerObject As Object
    Private HandleObject As Object
    Private KeyObject As Object
    Private ContextObject As Object
    Private SourceObject As Object
    Private TargetObject As Object
    Private StatusObject As Object
    Private TagObject As Object
    Private OwnerObject As Object
    Private SenderObject As Object
    Private ReceiverObject As Object
    Private PayloadObject As Object
    Private MetaObject As Object
    Private LabelObject As Object
    Private ScratchObject As Object
    Private OptionObject As Object
    Private FlagObject As Object
    Private MaskObject As Object
    Private DisplayText As String
    Private DescriptionText As String
    Private HelpText As String
    Private RulerList(8) As ReportTypes.RulerType
    Private NameList() As String
    Private TableRowArray() As ReportTypes.CellRecord
    Private LabelList(4) As String
    Private FirstIndex As Integer
    Private SecondIndex As Integer
    Private RecordHolder As PrintMode
    Private ReportTitle As String
    Private PanelForm As FENBEFEN.PanelFrm
    Private BreakParameters As ReportTypes.BreakParmType
    Private FactorList(10) As Factors.FactorType
    Private BoundValues() As Double
    Private GridCells(,) As Object
    Private ScaleFactor As Integer
    Private IndexMap() As Integer
    Private CellGrid(,) As Object
    Private TempArray(5) As Object
    Private MinSize As Integer
    Private MaxSize As Integer
    Private RefreshInterval As Integer
    Private SecondaryFactorList() As Factors.FactorType
    Private TimeoutMs As Integer
    Private DefaultValue As Object
    Private CurrentKey As String
    Private FallbackObject As Object
    Private FallbackValue As Object
    Private ReferenceGrid(,) As Object
    Private MeanVector() As Double
    Private Generation As Integer
    Private LastMessage As String
    Private ThresholdLow As Double
    Private ThresholdHigh As Double
    Private StartRow As Integer
    Private StopRow As Integer
    Private ScoreAlpha As Double
    Private ScoreBeta As Double
    Private ScoreGamma As Double
    Private ScoreDelta As Double
    Private PrimaryLimitA As Boundaries.Hypo2Type
    Private PrimaryLimitB As Boundaries.Hypo2Type
    Private PrimaryLimitC As Boundaries.Hypo2Type
    Private PrimaryLimitD As Boundaries.Hypo2Type
    Private SecondaryLimitA As Boundaries.Hypo2Type
    Private SecondaryLimitB As Boundaries.Hypo2Type
    Private SecondaryLimitC As Boundaries.Hypo2Type
    Private SecondaryLimitD As Boundaries.Hypo2Type
    Private TertiaryLimitA As Boundaries.Hypo2Type
    Private TertiaryLimitB As Boundaries.Hypo2Type
    Private TertiaryLimitC As Boundaries.Hypo2Type
    Private TertiaryLimitD As Boundaries.Hypo2Type
    Private QuaternaryLimitA As Boundaries.Hypo2Type
    Private QuaternaryLimitB As Boundaries.Hypo2Type

    ''' <summary>
    ''' SuccessCount, SampleSize, Alpha and Pivot must be set before the call. H2 receives exact
    ''' binomial p values, HT and HZ corrected z statistics with null and estimate standard errors,
    ''' H1GreaterLimit and H1LessLimit their normal p values, and ZAlpha2 and Pvalue the uncorrected
    ''' z with its p values.
    ''' </summary>
    Private Sub ComputeConfidenceBounds(ByVal P0 As Double, ByRef H2 As Boundaries.Hypo2Type, ByRef H1GreaterLimit As Boundaries.Hypo2Type, ByRef H1LessLimit As Boundaries.Hypo2Type, ByRef HT As Boundaries.Hypo2Type, ByRef HZ As Boundaries.Hypo2Type, ByRef ZAlpha2 As Boundaries.Hypo2Type, ByRef Pvalue As Boundaries.Hypo2Type)

        ObservedProportion = SuccessCount / SampleSize
        ' Two-sided critical value: with Alpha 0.05 the quantile is taken at 0.975, about 1.96.
        ZCritical = NormalDistribution.ComputeNormalQuantile(1 - Alpha / 2)
        ' Modes 0 to 3 each fill one ConLimType field; only mode 0 receives Alpha, the other three
        ' receive Pivot as the level argument.
        ProportionStatistics.ComputeProportionLimits(0, SuccessCount, SampleSize, Alpha, ZCritical, MidConLimit)
        ProportionStatistics.ComputeProportionLimits(1, SuccessCount, SampleSize, Pivot, ZCritical, TailConLimit)
        ProportionStatistics.ComputeProportionLimits(2, SuccessCount, SampleSize, Pivot, ZCritical, LowerConLimit)
        ProportionStatistics.ComputeProportionLimits(3, SuccessCount, SampleSize, Pivot, ZCritical, UpperConLimit)

        ' Continuity correction of half an observation on the proportion scale, 1/(2n); for n = 20
        ' it is 0.025.
        ContinuityCorrection = 1 / (SampleSize + SampleSize)
        ' At x = 0 or x = n this is zero, which is why each use of it below is guarded by 0 < x <
        ' n.
        StandardErrorAtEstimate = System.Math.Sqrt(ObservedProportion * (1 - ObservedProportion) / SampleSize)
        StandardErrorAtNull = System.Math.Sqrt(P0 * (1 - P0) / SampleSize)

        ' The correction shifts the difference toward zero. Example: n = 20, x = 5, P0 = 0.5 gives
        ' a proportion of 0.25, a null standard error of about 0.1118 and HT = (0.25 − 0.5 +
        ' 0.025) / 0.1118 ≈ −2.01.
        If ObservedProportion < P0 Then
            HT.Lower = (ObservedProportion - P0 + ContinuityCorrection) / StandardErrorAtNull
            ' When the guard fails, HZ keeps whatever value the caller passed in.
            If (SuccessCount > 0) And (SuccessCount < SampleSize) Then HZ.Lower = (ObservedProportion - P0 + ContinuityCorrection) / StandardErrorAtEstimate
        ElseIf ObservedProportion > P0 Then
            HT.Lower = (ObservedProportion - P0 - ContinuityCorrection) / StandardErrorAtNull
            If (SuccessCount > 0) And (SuccessCount < SampleSize) Then HZ.Lower = (ObservedProportion - P0 - ContinuityCorrection) / StandardErrorAtEstimate
        Else
            HT.Lower = 0
            If (SuccessCount > 0) And (SuccessCount < SampleSize) Then HZ.Lower = 0
        End If

        ' One statistic serves all three alternatives, so Upper and Both copy Lower; the p values
        ' below differ only in which tail they read.
        HT.Upper = HT.Lower
        HT.Both = HT.Lower
        HZ.Upper = HZ.Lower
        HZ.Both = HZ.Lower
        ProgressReporter.DoEvents()

        ' Lower is P(Z ≤ HT), Upper its complement, and Both the two-sided 2(1 − Φ(|HT|)). For HT
        ' ≈ −2.01 these are about 0.022, 0.978 and 0.044.
        H1GreaterLimit.Lower = NormalDistribution.NormalCdf(HT.Lower)
        H1GreaterLimit.Upper = 1 - H1GreaterLimit.Lower
        H1GreaterLimit.Both = 2 * (1 - NormalDistribution.NormalCdf(System.Math.Abs(HT.Both)))

        ' Under the same guard as HZ; at x = 0 or x = n, H1LessLimit is left as passed in.
        If (SuccessCount > 0) And (SuccessCount < SampleSize) Then
            H1LessLimit.Lower = NormalDistribution.NormalCdf(HZ.Lower)
            H1LessLimit.Upper = 1 - H1LessLimit.Lower
            H1LessLimit.Both = 2 * (1 - NormalDistribution.NormalCdf(System.Math.Abs(HZ.Both)))
        End If

        ' Uncorrected z with the null standard error. It shares the 0 < x < n guard, so ZAlpha2
        ' and Pvalue stay as passed in at the extremes.
        If (SuccessCount > 0) And (SuccessCount < SampleSize) Then
            'Compute ZValue
            ZAlpha2.Lower = (ObservedProportion - P0) / StandardErrorAtNull
            ZAlpha2.Upper = ZAlpha2.Lower
            ZAlpha2.Both = ZAlpha2.Lower
            Pvalue.Lower = NormalDistribution.NormalCdf(ZAlpha2.Lower)                              'P(Z<=ZValue)
            Pvalue.Upper = 1 - NormalDistribution.NormalCdf(ZAlpha2.Lower)                          'P(Z>=ZValue)
            Pvalue.Both = 2 * (1 - NormalDistribution.NormalCdf(System.Math.Abs(ZAlpha2.Both)))     'P(|Zcalc|>=ZValue)
        End If

        'Compute P value
        H2.Lower = SequentialProbability.CumulativeBinomial(0, SuccessCount, SampleSize, P0)               'P(X<=x)
        ' P(X ≥ x) is taken as 1 − P(X ≤ x − 1), so the observed count falls in both one-sided
        ' tails.
        H2.Upper = 1 - SequentialProbability.CumulativeBinomial(0, SuccessCount - 1, SampleSize, P0)       'P(X>=x)

        ' The exact two-sided p value sums the probabilities of every count at least as far from
        ' the expected count n·P0 as the observed one.
        ExpectedCount = SampleSize * P0
        MinDistance = Math.Abs(SuccessCount - ExpectedCount)
        LowerSearchIndex = -1
        UpperSearchIndex = -1
        ' The scan first finds LowerSearchIndex, the first count strictly closer to the
        ' expectation than x. It then finds UpperSearchIndex, the first later count at least as
        ' far again. Counts below the first and from the second onward form the two tails.
        ' Example: n = 20, P0 = 0.5, x = 5 gives expectation 10, distance 5, LowerSearchIndex 6
        ' and UpperSearchIndex 15.
        For SearchPoint = 0 To SampleSize
            CurrentDistance = System.Math.Abs(SearchPoint - ExpectedCount)
            If LowerSearchIndex = -1 Then
                If CurrentDistance < MinDistance Then LowerSearchIndex = SearchPoint
            Else
                If CurrentDistance >= MinDistance Then
                    UpperSearchIndex = SearchPoint
                    Exit For
                End If
            End If
        Next SearchPoint

        ' −1 means no count is closer than x, so every outcome is as extreme and H2.Both becomes
        ' 1. 0 means even count 0 is closer, leaving no lower tail.
        Select Case LowerSearchIndex
            Case -1
                LowerTailProbability = 1
                UpperTailProbability = 0
            Case 0
                LowerTailProbability = 0
            Case Else
                ' P(X ≤ LowerSearchIndex − 1); in the example P(X ≤ 5), about 0.0207.
                LowerTailProbability = SequentialProbability.CumulativeBinomial(0, LowerSearchIndex - 1, SampleSize, P0)
        End Select
        If LowerSearchIndex > -1 Then
            ' −1 means the scan reached n without finding a count as far as x on the upper side,
            ' so that tail is empty.
            Select Case UpperSearchIndex
                Case -1
                    UpperTailProbability = 0
                Case 0
                    UpperTailProbability = 1
                Case Else
                    ' P(X ≥ UpperSearchIndex); in the example P(X ≥ 15), also about 0.0207.
                    UpperTailProbability = 1 - SequentialProbability.CumulativeBinomial(0, UpperSearchIndex - 1, SampleSize, P0)
            End Select
        End If
        ' Example total is about 0.0414, twice the one-sided tail, because Bin(20, 0.5) is
        ' symmetric.
        H2.Both = UpperTailProbability + LowerTailProbability
    End Sub

End Class
End Namespace
