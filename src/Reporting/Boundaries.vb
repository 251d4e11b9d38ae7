Namespace Reporting
''' <summary>
''' Records of the group sequential designs for two means and of the tests they run at each look.
''' </summary>
Partial Module Boundaries

    ''' <summary>
    ''' Working state of the factor analysis in MatrixDecompositions: counts, weights and method
    ''' switches shared by its steps.
    ''' </summary>
    <Serializable()> Structure AnalysisState
        Dim CenteringFlag As Integer
        Dim CorrMatFlag As Integer
        Dim CurrentIteration As Integer
        Dim FactorCriterion As Double
        Dim FactorMethod As Integer
        Dim FactorSelection As Integer
        Dim FinishRow As Integer
        Dim InverseReady As Integer
        Dim LogDeterminant As Double
        Dim LogDetValid As Integer
        Dim MissingCount As Integer
        Dim MissingMethod As Integer
        Dim NonMissingCount As Integer
        Dim NumberOfColumns As Integer
        Dim NumFactors As Integer
        Dim NumIterations As Integer
        Dim NVars As Integer
        Dim OffDiagonalIndex As Double
        Dim PrevPattern As Integer
        Dim RotationMethod As Integer
        Dim RowsCached As Integer
        Dim SavedNobs As Double
        Dim StartRow As Integer
        Dim SumEigenvalues As Double
        Dim SumWeights As Double
        Dim TotalCaseWeight As Double
        Dim TrueNobs As Double
        Dim UsePatternOrder As Integer
        Dim VaryingRows As Integer
        Dim Weight As Double
        Dim WeightDf As Double
        Dim WeightMethod As Integer
    End Structure

    ''' <summary>
    ''' Margins of a 2 x 2 table and the tail asked for, handed to BrentSolver.Evaluate, which
    ''' sets Probability.
    ''' </summary>
    <Serializable()> Structure BoundParams
        Dim ColumnTotal As Double
        Dim Count As Double
        Dim Probability As Double
        Dim RowTotal1 As Double
        Dim RowTotal2 As Double
        Dim Scale As Double
        Dim Tail As Integer
    End Structure

    <Serializable()> Structure Chi2TestType
        Dim Alpha As Double
        Dim Chi2 As Double
        Dim Decision As String
        Dim ProbLevel As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' Faccept: 1 before the test, 2 or 3 for the outcome against Alpha.
    ''' </summary>
    <Serializable()> Structure EqualVarianceType
        Dim Alpha As Double
        Dim Faccept As Integer
        Dim FProb As Double
        Dim FRatio As Double
    End Structure

    <Serializable()> Structure GSMeanType
        Dim BndEffLw() As Double
        Dim BndEffUp() As Double
        Dim Diff() As Double
        Dim Info() As Double
        Dim PctN() As Double
        Dim RemainLookProps As Integer
        Dim Sigma1() As Double
        Dim Sigma2() As Double

        ''' <summary>
        ''' Drops the deviations of an earlier run and leaves slot 0 ready for the entered ones.
        ''' </summary>
        Sub ResetSigmas()
            ReDim Sigma1(0)
            ReDim Sigma2(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Boundary of one kind (efficacy, futility, upper or lower) over the stages, with the alpha
    ''' or beta spent at each. Arrays run over the stages, index 0 for the start.
    ''' </summary>
    <Serializable()> Structure GSBoundType
        Dim FuncID As Integer
        Dim FuncParm As Double
        Dim HiBndZ() As Double
        Dim HiSpentCum() As Double
        Dim HiSpentInc() As Double
        Dim HiSpentPctCum() As Double
        Dim HiSpentPctInc() As Double
        Dim KeepOverlapped As Integer
        Dim LoBndZ() As Double
        Dim LoSpentCum() As Double
        Dim LoSpentInc() As Double
        Dim LoSpentPctCum() As Double
        Dim LoSpentPctInc() As Double
        Dim Name As String
        Dim NominalLevel() As Double
        Dim NumSkipped As Integer
        Dim TestDirection As Integer
        Dim TotSpentCum() As Double
        Dim TotSpentInc() As Double
        Dim TotSpentPctCum() As Double
        Dim TotSpentPctInc() As Double

        Friend Function Clone() As GSBoundType
            Dim copy As GSBoundType = Me
            copy.HiBndZ = CopyOf(HiBndZ) : copy.HiSpentCum = CopyOf(HiSpentCum) : copy.HiSpentInc = CopyOf(HiSpentInc)
            copy.HiSpentPctCum = CopyOf(HiSpentPctCum) : copy.HiSpentPctInc = CopyOf(HiSpentPctInc)
            copy.LoBndZ = CopyOf(LoBndZ) : copy.LoSpentCum = CopyOf(LoSpentCum) : copy.LoSpentInc = CopyOf(LoSpentInc)
            copy.LoSpentPctCum = CopyOf(LoSpentPctCum) : copy.LoSpentPctInc = CopyOf(LoSpentPctInc)
            copy.NominalLevel = CopyOf(NominalLevel) : copy.TotSpentCum = CopyOf(TotSpentCum) : copy.TotSpentInc = CopyOf(TotSpentInc)
            copy.TotSpentPctCum = CopyOf(TotSpentPctCum) : copy.TotSpentPctInc = CopyOf(TotSpentPctInc)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One difference to detect: its effect boundaries and the power spent over the stages.
    ''' </summary>
    <Serializable()> Structure GSDeltaType
        Dim AlphaNom() As Double
        Dim Delta As Double
        Dim Drift As Double
        Dim EffBndLow() As Double
        Dim EffBndUp() As Double
        Dim PowerSpend() As Double

        Friend Function Clone() As GSDeltaType
            Dim copy As GSDeltaType = Me
            copy.AlphaNom = CopyOf(AlphaNom) : copy.EffBndLow = CopyOf(EffBndLow) : copy.EffBndUp = CopyOf(EffBndUp) : copy.PowerSpend = CopyOf(PowerSpend)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Probabilities or statistics for the lower, upper and two-sided alternatives.
    ''' </summary>
    <Serializable()> Structure Hypo2Type
        Dim Both As Double
        Dim Lower As Double
        Dim Upper As Double
    End Structure

    ''' <summary>
    ''' One look (stage) of a two-means group sequential design: the data seen so far, the tests
    ''' on it and the boundaries. Look 0 holds the design settings.
    ''' </summary>
    <Serializable()> Structure LookType : Implements ICloneable
        Dim Action As Integer
        Dim AlternativeHypo As Integer
        Dim AlternativeHypoHold As Integer
        Dim AltHypoStr As String
        Dim BE As GSBoundType
        Dim BFE As GSBoundType
        Dim BFH As GSBoundType
        Dim BH As GSBoundType
        Dim CIAlpha As Double
        Dim CILimitType As Integer
        Dim CPwr() As Double
        Dim Del() As GSDeltaType
        Dim DelCustomFlag As Integer
        Dim DelDataFlag As Integer
        Dim DelDesignFlag As Integer
        Dim Delta As Double
        Dim Delta0 As Double
        Dim DeltaCI() As Double
        Dim DeltaData As Double
        Dim DeltaDesign As Double
        Dim Dif As MeanType
        Dim Diff As Double
        Dim FinalN1() As Double
        Dim FinalN2() As Double
        Dim GSDesign As Integer
        Dim iDelRptId As Integer
        Dim InfoMaxVal() As Double
        Dim InfoPropsAct() As Double
        Dim InfoTitle As String
        Dim InfoVal() As Double
        Dim InfoValMax As Double
        Dim k0 As Integer
        Dim Look1() As Object
        Dim Look2() As Object
        Dim LT As EqualVarianceType
        Dim M1 As MeanType
        Dim M2 As MeanType
        Dim MW As MannWhitneytype
        Dim N1() As Double
        Dim N1In() As Double
        Dim N2() As Double
        Dim N2In() As Double
        Dim Nobs() As Integer
        Dim NumDels As Integer
        Dim NumPlots As Integer
        Dim NumStages As Integer
        Dim NumStagesData As Integer
        Dim NumStagesFinal As Integer
        Dim Nt1 As Grid.NormTestType
        Dim Nt2 As Grid.NormTestType
        Dim PPwr As Double
        Dim PValueB As Double
        Dim PValueL As Double
        Dim PValueU As Double
        Dim RTest As SectionVariable.T2Type
        Dim SDdiff As Double
        ''' <summary>1 for a one-sided design, 2 for a two-sided one.</summary>
        Dim Sides As Double
        Dim Sig1K() As Double
        Dim Sig1KIn() As String
        Dim Sig1Stg() As Double
        Dim Sig1StgIn() As String
        Dim Sig2K() As Double
        Dim Sig2KIn() As String
        Dim Sig2Stg() As Double
        Dim Sig2StgIn() As String
        Dim Sigma1 As Double
        Dim Sigma2 As Double
        Dim SigKType As Integer
        Dim SigStgType As Integer
        Dim T() As BootSettings.ChartSeries
        Dim TestAlpha As Double
        Dim TestAlphaHold As Double
        Dim TestBeta As Double
        Dim TestBetaHold As Double
        Dim TT As Ttest2TwoMeansType
        Dim X1() As Double
        Dim X2() As Double
        Dim Z As Double

        ''' <summary>A copy that shares no array with this look, so the bound solvers can work on it alone.</summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Dim copy As LookType = Me
            copy.BE = BE.Clone() : copy.BFE = BFE.Clone() : copy.BFH = BFH.Clone() : copy.BH = BH.Clone()
            If Del IsNot Nothing Then
                copy.Del = CType(Del.Clone(), GSDeltaType())
                For i As Integer = 0 To Del.Length - 1
                    copy.Del(i) = Del(i).Clone()
                Next
            End If
            copy.CPwr = CopyOf(CPwr) : copy.DeltaCI = CopyOf(DeltaCI) : copy.FinalN1 = CopyOf(FinalN1) : copy.FinalN2 = CopyOf(FinalN2)
            copy.InfoMaxVal = CopyOf(InfoMaxVal) : copy.InfoPropsAct = CopyOf(InfoPropsAct) : copy.InfoVal = CopyOf(InfoVal)
            copy.Look1 = CopyOf(Look1) : copy.Look2 = CopyOf(Look2) : copy.N1 = CopyOf(N1) : copy.N1In = CopyOf(N1In)
            copy.N2 = CopyOf(N2) : copy.N2In = CopyOf(N2In) : copy.Nobs = CopyOf(Nobs)
            copy.Sig1K = CopyOf(Sig1K) : copy.Sig1KIn = CopyOf(Sig1KIn) : copy.Sig1Stg = CopyOf(Sig1Stg) : copy.Sig1StgIn = CopyOf(Sig1StgIn)
            copy.Sig2K = CopyOf(Sig2K) : copy.Sig2KIn = CopyOf(Sig2KIn) : copy.Sig2Stg = CopyOf(Sig2Stg) : copy.Sig2StgIn = CopyOf(Sig2StgIn)
            copy.T = CopyOf(T) : copy.X1 = CopyOf(X1) : copy.X2 = CopyOf(X2)
            Return copy
        End Function
    End Structure

    ''' <summary>A copy of the array (Nothing stays Nothing).</summary>
    Private Function CopyOf(Of T)(ByVal values() As T) As T()
        If values Is Nothing Then Return Nothing
        Return CType(values.Clone(), T())
    End Function

    <Serializable()> Structure MannWhitneytype
        Dim Diff0 As Double
        Dim ExactProb As Hypo2Type
        Dim G1 As Integer
        Dim G2 As Integer
        Dim KSMaxdiffAbs As Double
        Dim ksmaxdiff12 As Double
        Dim ksmaxdiff21 As Double
        Dim KSProb95 As Double
        Dim ksprobExact As Double
        Dim ksprobExactGreaterThan As Double
        Dim ksprobExactLessThan As Double
        Dim Multiplicity As Double
        Dim N() As Integer
        Dim NumTieSets As Integer
        Dim SumRanks() As Double
        Dim U() As Double
        Dim VarName() As String
        Dim Wnmean() As Double
        Dim wnsigma As Double
        Dim Z As Double
        Dim zcc As Hypo2Type
        Dim ZProb As Hypo2Type
        Dim zProbcc As Hypo2Type
    End Structure

    <Serializable()> Structure MeanOptionsType
        Dim Alpha As Double
        Dim Sigma As Double
        Dim Threshold As Double
        Dim Upper As Double
    End Structure

    ''' <summary>
    ''' Summary of one sample, or of the difference of two (Var and ZTest are set for that).
    ''' While the data are read, Mean holds the running sum.
    ''' </summary>
    <Serializable()> Structure MeanType
        Dim Alpha As Double
        Dim LCL As Double
        Dim LCLMedian As Double
        Dim Mean As Double
        Dim Median As Double
        Dim N As Double
        Dim SE As Double
        Dim StdDev As Double
        Dim SumSquares As Double
        Dim TAlpha As Double
        Dim UCL As Double
        Dim UCLMedian As Double
        Dim Var As Double
        Dim ZTest As Double
    End Structure

    ''' <summary>
    ''' Result of one t (or z) test of a difference, with its interval and power at the 5% and 1%
    ''' levels.
    ''' </summary>
    <Serializable()> Structure Ttest1Type
        Dim Alpha As Double
        Dim df As Double
        Dim Diff As Double
        Dim HypoValue As Double
        Dim LCL As Double
        Dim Power01 As Hypo2Type
        Dim Power05 As Hypo2Type
        Dim SE As Double
        Dim StdDev As Double
        Dim TAlpha As Double
        Dim TprobBoth As Double
        Dim TprobLower As Double
        Dim TprobUpper As Double
        Dim TValue As Double
        Dim UCL As Double
    End Structure

    <Serializable()> Structure Ttest2TwoMeansType
        Dim Equal As Ttest1Type
        Dim Faccept As Integer
        Dim FProb As Double
        Dim FRatio As Double
        Dim Unequal As Ttest1Type
        Dim Z As Ttest1Type
    End Structure

    <Serializable()> Structure Ttest2Type
        Dim Equal As Ttest1Type
        Dim Faccept As Integer
        Dim FProb As Double
        Dim FRatio As Double
        Dim Unequal As Ttest1Type
    End Structure

End Module
End Namespace
