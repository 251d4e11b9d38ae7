Namespace Reporting
Partial Module ChartTypes

    ''' <summary>
    ''' Label with a count and two words, kept twice inside KMType as LFailureTime and LHazardRate.
    ''' Its fields are numbers and strings, and strings are immutable, so copying the structure
    ''' gives a value that shares nothing that can be changed.
    ''' </summary>
    <Serializable()> Structure DistTitleType
        Dim Label As String
        Dim N As Integer
        Dim Word1 As String
        Dim Word2 As String
    End Structure

    ''' <summary>
    ''' Results for a pair of groups, stored in KMType.H as a two-dimensional array. It declares no
    ''' array fields of its own, so its Clone needs no per-field copying, unlike KMRowType and
    ''' KMType.
    ''' </summary>
    <Serializable()> Structure HazRatType : Implements ICloneable
        Dim CS_CM As CategoryModels.TestStatisticType
        Dim CS_MH As CategoryModels.TestStatisticType
        Dim Ea As Double
        Dim EB As Double
        Dim Hra As Double
        Dim Hrb As Double
        Dim LRatioCM As ConfidenceLimits.ConLimType
        Dim LRatioMH As ConfidenceLimits.ConLimType
        Dim Oa As Double
        Dim Ob As Double
        Dim RatioCM As ConfidenceLimits.ConLimType
        Dim RatioMH As ConfidenceLimits.ConLimType
        Dim V As Double

        ''' <summary>
        ''' Returning Me from a structure boxes a copy of the current value, so the caller gets a
        ''' separate object. Fields of structure type travel with that copy by value.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' Per-cell results stored only as scalar and ConLimType fields, with no arrays. Plain
    ''' assignment of one cell to another therefore copies every Double directly, and the structure
    ''' declares no Clone.
    ''' </summary>
    <Serializable()> Structure KaplanMeierCell
        Dim ABar As ConfidenceLimits.ConLimType
        Dim AHat_R_ As ConfidenceLimits.ConLimType
        Dim HIJ As Double
        Dim LambdaHat As Double
        Dim LambdaHatK As ConfidenceLimits.ConLimType
        Dim MHat As Double
        Dim NAtRiskMid As Double
        Dim NCensor As Double
        Dim NDeaths As Double
        Dim SHat As ConfidenceLimits.ConLimType
        Dim STSHat As Double
        Dim STSHat_SE As ConfidenceLimits.ConLimType
        Dim TBar As Double
        Dim ZIJ As Double
        Dim ZIJP1 As Double
    End Structure

    ''' <summary>
    ''' Per-group extremes, row counts and sums, used as the element type of KMType.Wg. Every field
    ''' is an Integer or a Double.
    ''' </summary>
    <Serializable()> Structure KMGroupRangeType
        Dim N As Integer
        Dim NumRowsCensor As Integer
        Dim NumRowsFail As Integer
        Dim SumRowsCensor As Double
        Dim SumRowsFail As Double
        Dim TMax As Double
        Dim TMaxCensor As Double
        Dim TMaxFail As Double
        Dim TMin As Double
        Dim TMinCensor As Double
        Dim TMinFail As Double
    End Structure

    ''' <summary>
    ''' Per-row record that owns the arrays Z and ZS. Assignment alone would leave a copy sharing
    ''' those arrays with its source, which is why the structure implements ICloneable.
    ''' </summary>
    <Serializable()> Structure KMRowType : Implements ICloneable
        Dim Censor As Integer
        Dim Count As Double
        Dim Di As Double
        Dim Group As Integer
        Dim GroupNum As Integer
        Dim HI As Double
        Dim HT As ConfidenceLimits.ConLimType
        Dim Ri As Double
        Dim Risk As Double
        Dim Si As Double
        Dim ST As ConfidenceLimits.ConLimType
        Dim Time As Double
        Dim Time0 As Double
        Dim Z() As Double
        Dim ZS(,) As Double

        ''' <summary>
        ''' Assignment copies every field, but Z and ZS would still refer to the source's arrays.
        ''' Cloning each array that is not Nothing lets edits to the copy leave the original
        ''' untouched, and a Nothing array stays Nothing. Because the arrays hold Doubles,
        ''' Array.Clone copies their contents completely.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As KMRowType = Me
            If Z IsNot Nothing Then cloned.Z = CType(Z.Clone, Double())
            If ZS IsNot Nothing Then cloned.ZS = CType(ZS.Clone, Double(,))
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Settings and results of the survival analysis across all groups. It holds the variable
    ''' selections (TimeVar, GroupVar, CensorVar, FreqVar, Time0Var), format strings, per-group
    ''' arrays and matrices, and the nested structures LPP, LFailureTime and LHazardRate.
    ''' </summary>
    <Serializable()> Structure KMType : Implements ICloneable
        Dim BandWidth As Double
        Dim BandWidthAmt As Double
        Dim BandWidthType As Integer
        Dim CCensor As String
        Dim CensorVar As Integer
        Dim CFail As String
        Dim CL_Type As Integer
        Dim CLAlpha As String
        Dim CLAlphaStr As String
        Dim Cs() As Double
        Dim Dbl As Double
        Dim DescPercentiles() As Double
        Dim FlipCons As Double
        Dim FmtChi2 As String
        Dim FmtPct As String
        Dim FmtRatio As String
        Dim FmtTime As String
        Dim FormError As String
        Dim FreqVar As Integer
        Dim G As Integer
        Dim GOrder() As Integer
        Dim Group() As Integer
        Dim GroupLabels() As String
        Dim GroupLastObs() As Integer
        Dim GroupName As String
        Dim GroupPos As Integer
        Dim GroupVar As Integer
        Dim H(,) As HazRatType
        Dim HazardCLMax As Double
        Dim HazardCLMin As Double
        Dim HazardMax As Double
        Dim HazardMin As Double
        Dim HazardVarType As Integer
        Dim HazNP(,) As Double
        Dim HazNPCLL(,) As Double
        Dim HazNPCLU(,) As Double
        Dim HazNPV(,) As Double
        Dim HR(,) As Double
        Dim HRCLL(,) As Double
        Dim HRCLU(,) As Double
        Dim HRV(,) As Double
        Dim Kernel As Integer
        ''' <summary>
        ''' LFailureTime, LHazardRate and LPP are structure fields. The opening assignment in Clone
        ''' already copies them by value, so they need no line of their own there.
        ''' </summary>
        Dim LFailureTime As DistTitleType
        Dim LHazardRate As DistTitleType
        Dim LPP As LinePlotParmsType
        Dim MaxColUsed As Integer
        Dim MaxHazardRate As Double
        Dim MaxHazardRateCL As Double
        Dim Method As Integer
        Dim MinHazardRate As Double
        Dim MinHazardRateCL As Double
        Dim N As Integer
        Dim NMC As Integer
        Dim NumGroups As Integer
        Dim NumPercentiles As Integer
        Dim NumRelTimes As Integer
        Dim NumRowsCensor As Integer
        Dim NumRowsFail As Integer
        Dim NumTests As Integer
        Dim NumVars As Double
        Dim OverAllMax As Double
        Dim Percentiles() As Double
        Dim PlotSize As Integer
        Dim RandProb() As Double
        Dim RelTimes() As Double
        Dim SumRowsCensor As Double
        Dim SumRowsFail As Double
        Dim Time0Min As Double
        Dim Time0Var As Integer
        Dim TimeVar As Integer
        Dim TMax As Double
        Dim TMaxCensor As Double
        Dim TMaxFail As Double
        Dim TMin As Double
        Dim TMinCensor As Double
        Dim TMinFail As Double
        Dim UnKnownType As Integer
        Dim ValueLabels As Double
        Dim Vars() As Factors.FactorType
        Dim Vt() As DataTypes.ValueType
        Dim Wg() As KMGroupRangeType
        Dim Z(,) As Double
        Dim ZAlpha As Double
        Dim ZS(,,) As Double

        ''' <summary>
        ''' Starts from a field-by-field copy, then replaces each listed array with an Array.Clone
        ''' copy when it is not Nothing, so the copy and the source stop sharing those arrays.
        ''' Array.Clone is shallow: it copies the elements themselves and nothing they refer to. A
        ''' new array field needs its own line here before copies can be edited apart from the
        ''' source.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim cloned As KMType = Me
            If Cs IsNot Nothing Then cloned.Cs = CType(Cs.Clone, Double())
            If DescPercentiles IsNot Nothing Then cloned.DescPercentiles = CType(DescPercentiles.Clone, Double())
            If GOrder IsNot Nothing Then cloned.GOrder = CType(GOrder.Clone, Integer())
            If Group IsNot Nothing Then cloned.Group = CType(Group.Clone, Integer())
            If GroupLabels IsNot Nothing Then cloned.GroupLabels = CType(GroupLabels.Clone, String())
            If GroupLastObs IsNot Nothing Then cloned.GroupLastObs = CType(GroupLastObs.Clone, Integer())
            ' The elements of H are HazRatType structures, so this shallow clone copies each pair
            ' result by value rather than sharing it.
            If H IsNot Nothing Then cloned.H = CType(H.Clone, HazRatType(,))
            If HazNP IsNot Nothing Then cloned.HazNP = CType(HazNP.Clone, Double(,))
            If HazNPCLL IsNot Nothing Then cloned.HazNPCLL = CType(HazNPCLL.Clone, Double(,))
            If HazNPCLU IsNot Nothing Then cloned.HazNPCLU = CType(HazNPCLU.Clone, Double(,))
            If HazNPV IsNot Nothing Then cloned.HazNPV = CType(HazNPV.Clone, Double(,))
            If HR IsNot Nothing Then cloned.HR = CType(HR.Clone, Double(,))
            If HRCLL IsNot Nothing Then cloned.HRCLL = CType(HRCLL.Clone, Double(,))
            If HRCLU IsNot Nothing Then cloned.HRCLU = CType(HRCLU.Clone, Double(,))
            If HRV IsNot Nothing Then cloned.HRV = CType(HRV.Clone, Double(,))
            If Percentiles IsNot Nothing Then cloned.Percentiles = CType(Percentiles.Clone, Double())
            If RandProb IsNot Nothing Then cloned.RandProb = CType(RandProb.Clone, Double())
            If RelTimes IsNot Nothing Then cloned.RelTimes = CType(RelTimes.Clone, Double())
            If Vars IsNot Nothing Then cloned.Vars = CType(Vars.Clone, Factors.FactorType())
            ' KMGroupRangeType holds only Integers and Doubles, so cloning Wg gives group ranges
            ' that are fully separate from the source.
            If Wg IsNot Nothing Then cloned.Wg = CType(Wg.Clone, KMGroupRangeType())
            If Z IsNot Nothing Then cloned.Z = CType(Z.Clone, Double(,))
            If ZS IsNot Nothing Then cloned.ZS = CType(ZS.Clone, Double(,,))
            Return cloned
        End Function
    End Structure

    ''' <summary>
    ''' Pair of bounds reused for histogram bins and for each limit set of Xbartype. Nothing here
    ''' keeps Lower at or below Upper; the code that fills the pair decides the order.
    ''' </summary>
    <Serializable()> Structure LimitsType
        Dim Lower As Double
        Dim Upper As Double
    End Structure

    ''' <summary>
    ''' Plot settings held by value in KMType.LPP, so KMType.Clone copies them without a separate
    ''' step.
    ''' </summary>
    <Serializable()> Structure LinePlotParmsType
        Dim NumGroups As Integer
        Dim NumSurvivors As Integer
        Dim obscount As Integer
        Dim PlotSubtitle As String
        Dim ReportSubTitle As String
        Dim XMax As Double
        Dim XMin As Double
    End Structure

    <Serializable()> Structure LinePlotPart
    End Structure

    ''' <summary>
    ''' Control chart parameters. It holds arrays of limits, centers, sigmas and capability indices,
    ''' display switches stored as Integer flags rather than Boolean, and the CalcRows and ChartRows
    ''' row ranges.
    ''' </summary>
    <Serializable()> Structure QcParmsType
        Dim arbar() As Double
        Dim axbar() As Double
        Dim bin(,) As LimitsType
        Dim bincount(,) As Integer
        Dim brbar() As Double
        Dim bxbar() As Double
        Dim CalcRows As RowRangeType
        Dim capcount() As Double
        Dim ChartRows As RowRangeType
        Dim ChartType As Integer
        Dim cl3Lower() As Double
        Dim cl3upper() As Double
        Dim cl4lower() As Double
        Dim cl4upper() As Double
        Dim Count() As Integer
        Dim CP() As Double
        Dim cpk() As Double
        Dim cpk1() As Double
        Dim cpk2() As Double
        Dim cpkLower() As Double
        Dim cpkUpper() As Double
        Dim cpLower() As Double
        Dim cpUpper() As Double
        Dim CusumH As Double
        Dim CuSumK As Double
        Dim CuSumRestart As Integer
        Dim d3mc As Double
        Dim Ewma As Double
        Dim EwmaAdjustment As Double
        Dim EwmaFactor As Double
        Dim EwmaFirstFlag As Integer
        Dim f1mc As Double
        Dim First As Integer
        Dim FixedMeanInt As Integer
        Dim FixedSigma As Double
        Dim fixedxbar As Double
        Dim Freq(,) As Double
        Dim LabelFmt As String
        Dim LabelVar As Integer
        Dim LabelVarDataType As Integer
        Dim LabelVarFormat As String
        Dim Last As Integer
        Dim LowerSpec As Double
        Dim LowerSpecFlag As Integer
        Dim MAmax As Double
        Dim MAmin As Double
        Dim MaWidth As Integer
        Dim MaxCount As Integer
        Dim Mean() As Double
        Dim mincount() As Integer
        Dim Newma As Integer
        Dim NewmaR As Integer
        Dim Nma As Integer
        Dim normalcount As Integer
        Dim NumRows As Integer
        Dim NumVars As Integer
        Dim obscount As Integer
        Dim PlotSubtitle As String
        Dim PrcntLs() As Double
        Dim PrcntUs() As Double
        Dim PrimaryFlag As Integer
        Dim PrimaryMult As Double
        Dim RangeChart As Integer
        Dim rbarLow() As Double
        Dim rbarUp() As Double
        Dim rcenter() As Double
        Dim ReportSubTitle As String
        Dim REWMAmax As Double
        Dim REWMAmin As Double
        Dim RowStart As Integer
        Dim RowStop As Integer
        Dim rowvarskip As Integer
        Dim rsigma() As Double
        Dim sbarLow() As Double
        Dim sbarUp() As Double
        Dim SecondaryFlag As Integer
        Dim SecondaryMult As Double
        Dim showCap As Integer
        Dim showCusum As Integer
        Dim ShowEwmaR As Integer
        Dim ShowEwmaXbar As Integer
        Dim ShowHistogram As Integer
        Dim showHistoSpecs As Integer
        Dim showIndData As Integer
        Dim ShowLowerLimit As Integer
        Dim ShowMA As Integer
        Dim ShowMean As Integer
        Dim shownormal As Integer
        Dim showOOClabels As Integer
        Dim ShowRplot As Integer
        Dim Showruns As Integer
        Dim showspecs As Integer
        Dim showtrend As Integer
        Dim ShowXBARplot As Integer
        Dim showzones As Integer
        Dim Sigma() As Double
        Dim Target As Double
        Dim TargetFlag As Integer
        Dim UpperSpec As Double
        Dim UpperSpecFlag As Integer
        Dim UseRuns As Integer
        Dim xbarLow() As Double
        Dim xbarUp() As Double
        Dim XCenter() As Double
        Dim xewmamax As Double
        Dim xewmamin As Double
        Dim XSigma() As Double
        Dim yLastHold As Double
        Dim zlower() As Double
        Dim ztarget() As Double
        Dim zupper() As Double
    End Structure

    ''' <summary>
    ''' Carries the same fields as QcParmsType and adds row keep and remove filters, stage,
    ''' subgroup, response and point-label variable settings, NumExceptions, CuSumStart, dsum, nSum,
    ''' pBarLow, pBarUp, InputType, Program, RSpecType and RValues.
    ''' </summary>
    <Serializable()> Structure QCXbarParmsType
        Dim arbar() As Double
        Dim axbar() As Double
        Dim bin(,) As LimitsType
        ''' <summary>
        ''' bincount is Double here but Integer in QcParmsType. Values moved between the two
        ''' parameter types are converted here.
        ''' </summary>
        Dim bincount(,) As Double
        Dim brbar() As Double
        Dim bxbar() As Double
        Dim CalcRows As RowRangeType
        Dim capcount() As Double
        Dim ChartRows As RowRangeType
        Dim ChartType As Integer
        Dim cl3Lower() As Double
        Dim cl3upper() As Double
        Dim cl4lower() As Double
        Dim cl4upper() As Double
        Dim Count() As Integer
        Dim CP() As Double
        Dim cpk() As Double
        Dim cpk1() As Double
        Dim cpk2() As Double
        Dim cpkLower() As Double
        Dim cpkUpper() As Double
        Dim cpLower() As Double
        Dim cpUpper() As Double
        Dim CusumH As Double
        Dim CuSumK As Double
        Dim CuSumRestart As Integer
        Dim CuSumStart As Integer
        Dim d3mc As Double
        Dim dsum() As Double
        Dim Ewma As Double
        Dim EwmaAdjustment As Double
        Dim EwmaFactor As Double
        Dim EwmaFirstFlag As Integer
        Dim f1mc As Double
        Dim First As Integer
        Dim FixedMeanInt As Integer
        Dim FixedSigma As Double
        Dim fixedxbar As Double
        Dim Freq(,) As Double
        Dim InputType As Integer
        ''' <summary>
        ''' Each row filter uses four fields: the variable, its data type, its format and the value
        ''' text. The One set takes a single value and the Mult set takes several, and the
        ''' RemoveRows fields repeat the same layout.
        ''' </summary>
        Dim KeepRowsCalcMultVal As String
        Dim KeepRowsCalcMultVar As Integer
        Dim KeepRowsCalcMultVarDataType As Integer
        Dim KeepRowsCalcMultVarFormat As String
        Dim KeepRowsCalcOneVal As String
        Dim KeepRowsCalcOneVar As Integer
        Dim KeepRowsCalcOneVarDataType As Integer
        Dim KeepRowsCalcOneVarFormat As String
        Dim LabelFmt As String
        Dim LabelVar As Integer
        Dim LabelVarDataType As Integer
        Dim LabelVarFormat As String
        Dim Last As Integer
        Dim LowerSpec As Double
        Dim LowerSpecFlag As Integer
        Dim MAmax As Double
        Dim MAmin As Double
        Dim MaWidth As Integer
        Dim MaxCount As Integer
        Dim Mean() As Double
        Dim mincount() As Integer
        Dim Newma As Integer
        Dim NewmaR As Integer
        Dim Nma As Integer
        Dim normalcount As Integer
        Dim nSum() As Double
        Dim NumExceptions As Integer
        Dim NumRows As Integer
        Dim NumVars As Integer
        Dim obscount As Integer
        Dim pBarLow() As Double
        Dim pBarUp() As Double
        Dim PlotSubtitle As String
        Dim PointLabelUpperVar As Integer
        Dim PointLabelUpperVarDataType As Integer
        Dim PointLabelUpperVarFormat As String
        Dim PointLabelVar As Integer
        Dim PointLabelVarDataType As Integer
        Dim PointLabelVarFormat As String
        Dim PrcntLs() As Double
        Dim PrcntUs() As Double
        Dim PrimaryFlag As Integer
        Dim PrimaryMult As Double
        Dim Program As Integer
        Dim RangeChart As Integer
        Dim rbarLow() As Double
        Dim rbarUp() As Double
        Dim rcenter() As Double
        Dim RemoveRowsCalcMultVal As String
        Dim RemoveRowsCalcMultVar As Integer
        Dim RemoveRowsCalcMultVarDataType As Integer
        Dim RemoveRowsCalcMultVarFormat As String
        Dim RemoveRowsCalcOneVal As String
        Dim RemoveRowsCalcOneVar As Integer
        Dim RemoveRowsCalcOneVarDataType As Integer
        Dim RemoveRowsCalcOneVarFormat As String
        Dim ReportSubTitle As String
        Dim RespVar As Integer
        Dim RespVarDataType As Integer
        Dim RespVarFormat As String
        Dim REWMAmax As Double
        Dim REWMAmin As Double
        Dim RowStart As Integer
        Dim RowStop As Integer
        Dim rowvarskip As Integer
        Dim rsigma() As Double
        Dim RSpecType As Integer
        Dim RValues As String
        Dim sbarLow() As Double
        Dim sbarUp() As Double
        Dim SecondaryFlag As Integer
        Dim SecondaryMult As Double
        Dim showCap As Integer
        Dim showCusum As Integer
        Dim ShowEwmaR As Integer
        Dim ShowEwmaXbar As Integer
        Dim ShowHistogram As Integer
        Dim showHistoSpecs As Integer
        Dim showIndData As Integer
        Dim ShowLowerLimit As Integer
        Dim ShowMA As Integer
        Dim ShowMean As Integer
        Dim shownormal As Integer
        Dim showOOClabels As Integer
        Dim ShowRplot As Integer
        Dim Showruns As Integer
        Dim showspecs As Integer
        Dim showtrend As Integer
        Dim ShowXBARplot As Integer
        Dim showzones As Integer
        Dim Sigma() As Double
        Dim StagesSpecType As Integer
        Dim StageType As Integer
        Dim StageVar As Integer
        Dim StageVarDataType As Integer
        Dim StageVarFormat As String
        Dim SubgroupSize As Integer
        Dim SubgroupType As Integer
        Dim SubgroupVar As Integer
        Dim SubgroupVarDataType As Integer
        Dim SubgroupVarFormat As String
        Dim Target As Double
        Dim TargetFlag As Integer
        Dim UpperSpec As Double
        Dim UpperSpecFlag As Integer
        Dim UseRuns As Integer
        Dim xbarLow() As Double
        Dim xbarUp() As Double
        Dim XCenter() As Double
        Dim xewmamax As Double
        Dim xewmamin As Double
        Dim XSigma() As Double
        Dim yLastHold As Double
        ''' <summary>
        ''' zlower, ztarget and zupper are Object arrays here but Double arrays in QcParmsType.
        ''' Reading them as numbers needs a conversion.
        ''' </summary>
        Dim zlower() As Object
        Dim ztarget() As Object
        Dim zupper() As Object
    End Structure

    ''' <summary>
    ''' Row selection. It holds First and Last, FirstRow and LastRow, per-segment start and end rows
    ''' in rFirst and RLast with matching rFirstHold and RLastHold arrays, NumSegments,
    ''' RowKeepMethod and a rowList text.
    ''' </summary>
    <Serializable()> Structure RowRangeType
        Dim First As Integer
        Dim FirstRow As Integer
        Dim Last As Integer
        Dim LastRow As Integer
        Dim Method As Integer
        Dim N As Integer
        Dim NumSegments As Integer
        Dim rFirst() As Integer
        Dim rFirstHold() As Integer
        Dim RLast() As Integer
        Dim RLastHold() As Integer
        Dim RowKeepMethod As Integer
        Dim rowList As String
    End Structure

    ''' <summary>
    ''' Per-subgroup record. WriteExceptionRows reads subgroup records by these field names. It
    ''' matches Segment through Math.Abs and treats a nonzero Xruns or Rruns as an exception. It
    ''' takes the label from the absolute value of Xruns and prints Row, xbar and either Range or
    ''' SD.
    ''' </summary>
    <Serializable()> Structure Xbartype
        Dim Count As Integer
        ''' <summary>
        ''' Xbartype holds eight LimitsType pairs: Cusum, ErLimits, ExLimits, MaLimits, Rprilimits,
        ''' RSecLimits, XPriLimits and XSecLimits. Copying a record copies all eight by value.
        ''' </summary>
        Dim Cusum As LimitsType
        Dim ErLimits As LimitsType
        Dim EwmaRbar As Double
        Dim Ewmaxbar As Double
        Dim ExLimits As LimitsType
        Dim MA As Double
        Dim MaLimits As LimitsType
        Dim Missing As Integer
        Dim NumRawData As Integer
        Dim Range As Double
        ''' <summary>
        ''' RawData and Runs are arrays, and Xbartype declares no Clone. Assigning one record to
        ''' another leaves both pointing at the same arrays, so edits through one show in the other.
        ''' </summary>
        Dim RawData() As Double
        Dim Row As Integer
        Dim Rprilimits As LimitsType
        Dim Rruns As Integer
        Dim RSecLimits As LimitsType
        Dim Runs() As Double
        Dim SD As Double
        Dim Segment As Integer
        Dim SSTotal As Double
        Dim SsTotalCount As Integer
        Dim xbar As Double
        Dim XPriLimits As LimitsType
        Dim Xruns As Integer
        Dim XSecLimits As LimitsType
    End Structure

End Module
End Namespace
