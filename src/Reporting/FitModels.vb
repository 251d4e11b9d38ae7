Namespace Reporting
''' <summary>
''' Records of the nonlinear curve fits and of the scatter plot reports built on them.
''' </summary>
Partial Module FitModels

    ''' <summary>
    ''' One row of the paired data of a scatter plot report: the two values, their difference and
    ''' total, and the plotted point.
    ''' </summary>
    <Serializable()> Structure Bucket
        ''' <summary>
        ''' Every field of Bucket is a Double, an Integer or a String, so assigning one Bucket to
        ''' another gives a copy that shares nothing that can change. That is why the structure gets
        ''' by without a Clone method.
        ''' </summary>
        Dim Data1 As Double
        Dim Diff As Double
        Dim FactorsInt As Integer
        Dim Fitted As Double
        Dim G As Integer
        Dim GroupCode As Integer
        Dim Initial As Integer
        Dim NData1 As Double
        Dim Residual As Double
        Dim RowNumber As Integer
        Dim Total As Double
        ''' <summary>
        ''' Txt is the only reference field of Bucket. .NET strings are immutable, so two Buckets
        ''' that share the same Txt cannot see each other's later changes.
        ''' </summary>
        Dim Txt As String
        Dim Value1 As Double
        Dim Value2 As Double
        Dim X As Double
        Dim Y As Double
    End Structure

    ''' <summary>
    ''' One observation of a curve fit: raw and transformed X and Y, its row and count. All fields
    ''' are values, so Clone is a plain copy.
    ''' </summary>
    <Serializable()> Structure CFDataType : Implements ICloneable
        ''' <summary>
        ''' Every field here is an Integer or a Double. Because of that, the CFGroupType clone can
        ''' copy its D array with one shallow Array.Clone and still get rows that are independent of
        ''' the original.
        ''' </summary>
        Dim Cnt As Integer
        Dim Row As Integer
        Dim xraw As Double
        Dim XTran As Double
        Dim yraw As Double
        Dim YTran As Double

        ''' <summary>
        ''' Friend limits direct calls on the structure to the assembly, but through ICloneable any
        ''' caller can reach it. Returning Me boxes the current value as Object, and boxing copies
        ''' the structure, so the caller gets a snapshot. Unbox it with CType to CFDataType.
        ''' </summary>
        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' One group of a curve fit: its data (D, from index 1), bounds and start values, and the
    ''' fitted parameters and sums of squares.
    ''' </summary>
    <Serializable()> Structure CFGroupType : Implements ICloneable
        Dim Alpha As Double
        ''' <summary>
        ''' The array fields of CFGroupType are references. A plain assignment of one CFGroupType to
        ''' another shares them, so use Clone when the copy must be changed on its own.
        ''' </summary>
        Dim Beta() As Double
        Dim BName() As String
        Dim BName0() As String
        ''' <summary>
        ''' BT has a type declared elsewhere. Clone copies it only through the structure assignment
        ''' and does no deeper copy.
        ''' </summary>
        Dim BT As BootSettings.BootType
        Dim CantCompute As Integer
        ''' <summary>
        ''' CI holds FitCIType records, and each of those records carries its own Beta array.
        ''' </summary>
        Dim CI() As FitCIType
        Dim Corr(,) As Double
        Dim D() As CFDataType
        Dim FBeta() As Double
        Dim FBnd() As Double
        Dim GroupLabel As String
        Dim iter As Integer
        Dim Km As Double
        Dim LBnd() As Double
        Dim Mdl As String
        Dim MMCnt As Double
        Dim Model As String
        Dim Model0 As String
        Dim NumNmObs As Integer
        Dim NumObs As Integer
        Dim NumParms As Integer
        Dim R2 As Double
        Dim SSCTotal As Double
        Dim SSError As Double
        Dim SSMean As Double
        Dim SSModel As Double
        Dim SSTotal As Double
        Dim StdErr() As Double
        Dim SumCnt As Double
        Dim SV() As Double
        Dim SVFlag() As Integer
        Dim UBnd() As Double
        Dim VarKm As Double
        Dim VarVmax As Double
        Dim Vmax As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This assignment copies every field at once. The Double, Integer and String fields
            ' become independent. Each array field still points at the original's array until the
            ' lines below replace it.
            Dim copy As CFGroupType = Me
            ' Each guard skips an array that is Nothing. The assignment has already left that
            ' field as Nothing in the copy, and calling Clone on it would throw a
            ' NullReferenceException. Array.Clone is shallow, but for Double, Integer and String
            ' arrays that still gives independent contents.
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
            If BName IsNot Nothing Then copy.BName = CType(BName.Clone, String())
            If BName0 IsNot Nothing Then copy.BName0 = CType(BName0.Clone, String())
            ' The elements of CI are FitCIType structures. Array.Clone therefore copies each
            ' SSError, but the Beta reference in each element still points at the same array as in
            ' the original.
            If CI IsNot Nothing Then copy.CI = CType(CI.Clone, FitCIType())
            ' Array.Clone on a two-dimensional array keeps its rank and bounds. That is why the
            ' CType to Double(,) succeeds and the copy of Corr keeps the same shape.
            If Corr IsNot Nothing Then copy.Corr = CType(Corr.Clone, Double(,))
            ' CFDataType holds only values, so this one shallow copy gives a D whose rows can be
            ' changed without touching the original.
            If D IsNot Nothing Then copy.D = CType(D.Clone, CFDataType())
            If FBeta IsNot Nothing Then copy.FBeta = CType(FBeta.Clone, Double())
            If FBnd IsNot Nothing Then copy.FBnd = CType(FBnd.Clone, Double())
            If LBnd IsNot Nothing Then copy.LBnd = CType(LBnd.Clone, Double())
            If StdErr IsNot Nothing Then copy.StdErr = CType(StdErr.Clone, Double())
            If SV IsNot Nothing Then copy.SV = CType(SV.Clone, Double())
            If SVFlag IsNot Nothing Then copy.SVFlag = CType(SVFlag.Clone, Integer())
            If UBnd IsNot Nothing Then copy.UBnd = CType(UBnd.Clone, Double())
            ' The copy comes back boxed as Object. Callers unbox it with CType(..., CFGroupType).
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' A curve fit: settings read from the procedure panel, report formats (Fmt*, Dbl), the
    ''' iteration history and the fit itself (FPT).
    ''' </summary>
    <Serializable()> Structure CFitType : Implements ICloneable
        Dim Alpha As Double
        Dim BetaName() As String
        Dim Bias As Integer
        ''' <summary>
        ''' Bound holds FitBoundType records. Those records have only value and String fields, so
        ''' the cloned array shares nothing that can change.
        ''' </summary>
        Dim Bound() As FitBoundType
        Dim BT As BootSettings.BootType
        Dim CLAlpha As String
        Dim Corr(,) As Double
        Dim Dbl As Integer
        Dim FBeta() As Double
        Dim FmtB As String
        Dim FmtCI As String
        Dim FmtLm As String
        Dim FmtPct As String
        Dim FmtPr As String
        Dim FmtR2 As String
        Dim FmtSb As String
        Dim FmtSS As String
        Dim FmtTS As String
        Dim FmtX As String
        Dim FmtY As String
        Dim FormError As String
        ''' <summary>
        ''' FPT and FPTs are FnPlotParmsType structures held by value, so they are never Nothing.
        ''' Their array fields are what Clone has to copy for them.
        ''' </summary>
        Dim FPT As FnPlotParmsType
        Dim FPTs As FnPlotParmsType
        Dim FuncName() As String
        Dim FuncSym() As String
        Dim FuncSym0() As String
        Dim FVar As Integer
        Dim FVarName As String
        Dim FVarP As Integer
        Dim GroupType As Integer
        Dim GrpLabel() As String
        Dim GVar As Integer
        Dim GVarName As String
        Dim GVarP As Integer
        Dim Id As Integer
        Dim iP1 As Integer
        Dim iP2 As Integer
        ''' <summary>
        ''' Iter holds FitIterType records. Each of those records has its own Beta and ParmValues
        ''' arrays.
        ''' </summary>
        Dim Iter() As FitIterType
        Dim Iteration As Integer
        Dim Jacobian() As Double
        Dim Lambda As Double
        Dim LambdaDecrease As Double
        Dim LambdaIncrease As Double
        Dim LowerBound() As Double
        Dim MaxBetas As Integer
        Dim MaxIterLines As Integer
        Dim MaxIters As Integer
        Dim MCActive As Integer
        ''' <summary>
        ''' MCBB and MCBBC are three-dimensional. Clone copies them whole with the same rank and
        ''' bounds.
        ''' </summary>
        Dim MCBB(,,) As Double
        Dim MCBBC(,,) As Double
        Dim MCCount As Double
        Dim MCIters As Integer
        Dim MCNXVals As Integer
        Dim MCXVals() As Double
        Dim MCXX(,) As Double
        Dim MCXXC(,) As Double
        Dim Mdl As String
        Dim MdlHP As String
        Dim MeanSS As Double
        Dim ModelNo As Integer
        Dim ModelSS As Double
        ''' <summary>
        ''' Mt, BT and Vt use types declared elsewhere. For Mt and BT, Clone makes no copy beyond
        ''' the structure assignment.
        ''' </summary>
        Dim Mt As MatrixPrinter.MatPrintType
        Dim N As Integer
        Dim NashPhi As Double
        Dim NGrps As Integer
        Dim NumEqTests As Integer
        Dim NumIterLines As Integer
        Dim NumObs As Integer
        Dim NumPercentiles As Integer
        Dim NumTimes As Integer
        Dim NumVars As Integer
        Dim NumXs As Integer
        Dim numXys As Integer
        Dim NXVals As Integer
        Dim Percentile() As Double
        Dim PrecDbl As Double
        Dim PredVal() As Double
        Dim R2 As Double
        Dim ReportType As Integer
        Dim ResidRaw() As Double
        Dim ResidSng As Double
        Dim ResidTran() As Double
        Dim ResidVal As Double
        Dim Row As Integer
        Dim Row1 As Integer
        Dim S() As Double
        Dim ScaleFactor As Double
        Dim SectionCount As Integer
        Dim SectionList() As ReportTypes.SectionListType
        Dim Seed As Integer
        Dim ShowAOV As Integer
        Dim ShowCorrs As Integer
        Dim ShowCumFuncPlotRaw As Integer
        Dim ShowCumFuncPlotTrans As Integer
        Dim ShowEstimation As Integer
        Dim ShowFTest As Integer
        Dim ShowFuncPlotRaw As Integer
        Dim ShowFuncPlotTrans As Integer
        Dim ShowHighPrecision As Integer
        Dim ShowIters As Integer
        Dim ShowIterSum As Integer
        Dim ShowME As Integer
        Dim ShowMLE As Integer
        Dim ShowNormalityTest As Integer
        Dim ShowPercentiles As Integer
        Dim ShowProbPlotRaw As Integer
        Dim ShowProbPlotTrans As Integer
        Dim ShowPV As Integer
        Dim ShowResid As Integer
        Dim ShowResidPlotRaw As Integer
        Dim ShowResidPlotTrans As Integer
        Dim ShowRS As Integer
        Dim ShowSearch As Integer
        Dim SkipLineAfter As Integer
        Dim SSCP() As Double
        Dim StdErr() As Double
        Dim StepSize As Double
        Dim StoreCheck As Integer
        Dim StoreFlag As Integer
        Dim StoreLCL As Integer
        Dim StorePred As Integer
        Dim StoreResid As Integer
        Dim StoreUCL As Integer
        Dim StoreYhat As Integer
        Dim SWilkProb As Double
        ''' <summary>
        ''' T is a FitWaveType. Clone does not copy its Wave array, so a clone and its original
        ''' share that array.
        ''' </summary>
        Dim T As FitWaveType
        Dim T0() As Double
        Dim TermName() As String
        Dim Time() As Double
        Dim TotalSS As Double
        Dim UpperBound() As Double
        Dim ValueLabels As Integer
        Dim VariableNames As Integer
        Dim Vt() As DataTypes.ValueType
        Dim WmfName() As String
        Dim XPwr(,) As Double
        Dim XRaw() As Double
        Dim XTran() As Double
        Dim XVals() As Double
        Dim XVar As Integer
        Dim YRaw() As Double
        Dim YTran() As Double
        Dim YVar As Integer
        Dim YYHat As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This assignment copies every scalar, String and structure field. The array fields
            ' stay shared until the guarded lines below give the copy its own arrays.
            Dim copy As CFitType = Me
            If BetaName IsNot Nothing Then copy.BetaName = CType(BetaName.Clone, String())
            If Bound IsNot Nothing Then copy.Bound = CType(Bound.Clone, FitBoundType())
            If Corr IsNot Nothing Then copy.Corr = CType(Corr.Clone, Double(,))
            If FBeta IsNot Nothing Then copy.FBeta = CType(FBeta.Clone, Double())
            ' FPT and FPTs need no Nothing guard, because a structure field always has a value.
            ' FnPlotParmsType.Clone returns a boxed copy whose arrays are already duplicated, and
            ' CType unboxes it.
            copy.FPT = CType(FPT.Clone, FnPlotParmsType)
            copy.FPTs = CType(FPTs.Clone, FnPlotParmsType)
            If FuncName IsNot Nothing Then copy.FuncName = CType(FuncName.Clone, String())
            If FuncSym IsNot Nothing Then copy.FuncSym = CType(FuncSym.Clone, String())
            If FuncSym0 IsNot Nothing Then copy.FuncSym0 = CType(FuncSym0.Clone, String())
            If GrpLabel IsNot Nothing Then copy.GrpLabel = CType(GrpLabel.Clone, String())
            ' As with CI in CFGroupType, the Iter elements are copied, but the Beta and ParmValues
            ' arrays inside them stay shared with the original.
            If Iter IsNot Nothing Then copy.Iter = CType(Iter.Clone, FitIterType())
            If Jacobian IsNot Nothing Then copy.Jacobian = CType(Jacobian.Clone, Double())
            If LowerBound IsNot Nothing Then copy.LowerBound = CType(LowerBound.Clone, Double())
            ' Clone keeps the three dimensions of MCBB and MCBBC, so the casts to Double(,,)
            ' match.
            If MCBB IsNot Nothing Then copy.MCBB = CType(MCBB.Clone, Double(,,))
            If MCBBC IsNot Nothing Then copy.MCBBC = CType(MCBBC.Clone, Double(,,))
            If MCXVals IsNot Nothing Then copy.MCXVals = CType(MCXVals.Clone, Double())
            If MCXX IsNot Nothing Then copy.MCXX = CType(MCXX.Clone, Double(,))
            If MCXXC IsNot Nothing Then copy.MCXXC = CType(MCXXC.Clone, Double(,))
            If Percentile IsNot Nothing Then copy.Percentile = CType(Percentile.Clone, Double())
            If PredVal IsNot Nothing Then copy.PredVal = CType(PredVal.Clone, Double())
            If ResidRaw IsNot Nothing Then copy.ResidRaw = CType(ResidRaw.Clone, Double())
            If ResidTran IsNot Nothing Then copy.ResidTran = CType(ResidTran.Clone, Double())
            If S IsNot Nothing Then copy.S = CType(S.Clone, Double())
            ' For SectionList and Vt, Array.Clone copies the array itself. How far that copy is
            ' independent depends on element types declared elsewhere.
            If SectionList IsNot Nothing Then copy.SectionList = CType(SectionList.Clone, ReportTypes.SectionListType())
            If SSCP IsNot Nothing Then copy.SSCP = CType(SSCP.Clone, Double())
            If StdErr IsNot Nothing Then copy.StdErr = CType(StdErr.Clone, Double())
            If T0 IsNot Nothing Then copy.T0 = CType(T0.Clone, Double())
            If TermName IsNot Nothing Then copy.TermName = CType(TermName.Clone, String())
            If Time IsNot Nothing Then copy.Time = CType(Time.Clone, Double())
            If UpperBound IsNot Nothing Then copy.UpperBound = CType(UpperBound.Clone, Double())
            If Vt IsNot Nothing Then copy.Vt = CType(Vt.Clone, DataTypes.ValueType())
            If WmfName IsNot Nothing Then copy.WmfName = CType(WmfName.Clone, String())
            If XPwr IsNot Nothing Then copy.XPwr = CType(XPwr.Clone, Double(,))
            If XRaw IsNot Nothing Then copy.XRaw = CType(XRaw.Clone, Double())
            If XTran IsNot Nothing Then copy.XTran = CType(XTran.Clone, Double())
            If XVals IsNot Nothing Then copy.XVals = CType(XVals.Clone, Double())
            If YRaw IsNot Nothing Then copy.YRaw = CType(YRaw.Clone, Double())
            If YTran IsNot Nothing Then copy.YTran = CType(YTran.Clone, Double())
            ' The copy comes back boxed as Object. Callers unbox it with CType(..., CFitType).
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' One of the two samples of a scatter plot report, with the statistics of its sections.
    ''' </summary>
    <Serializable()> Structure Column2
        ''' <summary>
        ''' Column2 has no Clone. Assigning one copies its single Metrics fields in full, because
        ''' Metrics holds only values. It shares the Cells, ColumnItem, Items, Points and Values
        ''' arrays with the source.
        ''' </summary>
        Dim Cells() As Metrics
        Dim ColumnItem() As Metrics
        Dim ColumnMeasure As Metrics
        Dim ColumnName As String
        Dim Diff As Metrics
        Dim Difference As Metrics
        Dim GroupName As String
        Dim Interaction As Metrics
        Dim InteractionOnly As Metrics
        Dim Items() As Metrics
        Dim Label As String
        Dim Measure As Metrics
        Dim Name As String
        Dim Points() As Metrics
        Dim Stats As Metrics
        Dim Summary As Metrics
        Dim Title As String
        Dim Total As Metrics
        Dim Values() As Metrics
        Dim VarName As String
    End Structure

    ''' <summary>
    ''' Bounds and start value of one parameter, with its names.
    ''' </summary>
    <Serializable()> Structure FitBoundType
        ''' <summary>
        ''' FitBoundType holds only Doubles, Integers and Strings, so assignment alone copies it
        ''' completely.
        ''' </summary>
        Dim Lower As Double
        Dim Parm As String
        Dim Parm0 As String
        Dim Start As Double
        Dim StartFlag As Integer
        Dim Upper As Double
    End Structure

    ''' <summary>
    ''' Parameters and error sum of squares of one line of a group's iteration table.
    ''' </summary>
    <Serializable()> Structure FitCIType
        ''' <summary>
        ''' Beta is a reference. Copying a FitCIType shares this array, and that includes copies
        ''' made through Array.Clone of a CI array.
        ''' </summary>
        Dim Beta() As Double
        Dim SSError As Double
    End Structure

    ''' <summary>
    ''' Layout offset of the plot input.
    ''' </summary>
    <Serializable()> Structure FitInSpType
        ''' <summary>
        ''' FitInSpType holds a single Integer. The InSp field of FnPlotParmsType is therefore
        ''' copied in full by assignment.
        ''' </summary>
        Dim Offset As Integer
    End Structure

    ''' <summary>
    ''' One line of the iteration history of a fit.
    ''' </summary>
    <Serializable()> Structure FitIterType
        Dim Annotation As String
        ''' <summary>
        ''' Beta and ParmValues are the only arrays in FitIterType. Any copy of the record,
        ''' including one made by Array.Clone of an Iter array, shares them.
        ''' </summary>
        Dim Beta() As Double
        Dim Category As String
        Dim Extra As String
        Dim Forced As Integer
        Dim Header As Integer
        Dim Iter As Integer
        Dim Iterate As Integer
        Dim Lambda As Double
        Dim ParmValues() As Double
        Dim sIt As Integer
        Dim SS As Double
        Dim SSError_Renamed As Double
    End Structure

    ''' <summary>
    ''' Trend and wave lengths of a periodic model.
    ''' </summary>
    <Serializable()> Structure FitWaveType
        Dim NumWaves As Integer
        Dim Trend As Integer
        ''' <summary>
        ''' Wave is the only reference field of FitWaveType. The structure has no Clone, so every
        ''' copy shares this array.
        ''' </summary>
        Dim Wave() As Double
    End Structure

    ''' <summary>
    ''' The fitted function and its plot settings: parameters, transformations, labels, data limits
    ''' and statistics.
    ''' </summary>
    <Serializable()> Structure FnPlotParmsType : Implements ICloneable
        ''' <summary>
        ''' Add, Mult, Z and the other array fields are references. Clone below gives the copy its
        ''' own instance of each non-Nothing array.
        ''' </summary>
        Dim Add() As Double
        Dim Alpha As Double
        Dim AlphaL As Double
        Dim AlphaU As Double
        Dim Azero As Double
        Dim Beta() As Double
        Dim CantCompute As Integer
        ''' <summary>
        ''' CorrInv is two-dimensional. Clone keeps its rank and bounds.
        ''' </summary>
        Dim CorrInv(,) As Double
        Dim CtotalSS As Double
        Dim DataType As Integer
        Dim DerivStep As Double
        Dim EditInteractive As Integer
        Dim FixedBound() As Integer
        Dim FormError As String
        Dim FuncType As Integer
        Dim GName As String
        Dim Gradient() As Double
        Dim Inn() As Integer
        Dim InnLimit As Integer
        Dim InnNumerLimit As Integer
        ''' <summary>
        ''' InSp is a value structure, so the assignment in Clone copies it completely.
        ''' </summary>
        Dim InSp As FitInSpType
        ''' <summary>
        ''' Labels has a type declared elsewhere. Clone copies it only through the structure
        ''' assignment.
        ''' </summary>
        Dim Labels As ScatterPlots.LabelSubstitutesType
        Dim LabTranX As String
        Dim LabTranXs() As String
        Dim LabTranY As String
        Dim LabX As String
        Dim LabXs() As String
        Dim LabY As String
        Dim LogSgm2 As Double
        Dim MaxPower As Integer
        Dim Mdl As String
        Dim Mdl0 As String
        Dim Model As String
        Dim Model0 As String
        Dim Model1() As Integer
        Dim ModelClass As Integer
        Dim ModelType As Integer
        Dim Mult() As Double
        Dim NM As Integer
        Dim NumFpts As Integer
        Dim NumNmObs As Integer
        Dim NumObs As Integer
        Dim NumParms As Integer
        Dim NumParmsNotMasked As Integer
        Dim NumPlots As Integer
        Dim NumRows As Integer
        Dim PlotModel As String
        Dim PlotSubType As Integer
        Dim PPlotIndx() As Integer
        Dim RoutineSet As Integer
        Dim Rplotindx() As Integer
        Dim rt1 As Integer
        Dim SdErr As Double
        Dim Sgm2 As Double
        Dim ShowPL As Integer
        Dim SSError As Double
        Dim SumSquares As Double
        ''' <summary>
        ''' SV is a String array here. In CFGroupType, SV is a Double array, so the two fields
        ''' cannot be assigned to each other directly.
        ''' </summary>
        Dim SV() As String
        Dim TV As Double
        Dim XRawMax As Double
        Dim XRawMin As Double
        Dim XTranMax As Double
        Dim XTranMin As Double
        Dim Xtrans() As Integer
        Dim XTransNo As Integer
        Dim Xtransnos() As Integer
        Dim XVar As Integer
        Dim YRawMax As Double
        Dim YRawMin As Double
        Dim YTranMax As Double
        Dim YTranMin As Double
        Dim Ytrans() As Integer
        Dim YTransNo As Integer
        Dim YVar As Integer
        Dim Z() As Double
        Dim Zlo As Double
        Dim Zup As Double

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            ' This assignment copies the scalar and String fields, such as Model, Mdl0, LabX and
            ' GName. Strings need no further copy because they are immutable.
            Dim copy As FnPlotParmsType = Me
            If Add IsNot Nothing Then copy.Add = CType(Add.Clone, Double())
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
            If CorrInv IsNot Nothing Then copy.CorrInv = CType(CorrInv.Clone, Double(,))
            ' The Integer arrays FixedBound, Inn, Model1, PPlotIndx, Rplotindx, Xtrans, Xtransnos
            ' and Ytrans clone to fully independent contents.
            If FixedBound IsNot Nothing Then copy.FixedBound = CType(FixedBound.Clone, Integer())
            If Gradient IsNot Nothing Then copy.Gradient = CType(Gradient.Clone, Double())
            If Inn IsNot Nothing Then copy.Inn = CType(Inn.Clone, Integer())
            If LabTranXs IsNot Nothing Then copy.LabTranXs = CType(LabTranXs.Clone, String())
            If LabXs IsNot Nothing Then copy.LabXs = CType(LabXs.Clone, String())
            If Model1 IsNot Nothing Then copy.Model1 = CType(Model1.Clone, Integer())
            If Mult IsNot Nothing Then copy.Mult = CType(Mult.Clone, Double())
            If PPlotIndx IsNot Nothing Then copy.PPlotIndx = CType(PPlotIndx.Clone, Integer())
            If Rplotindx IsNot Nothing Then copy.Rplotindx = CType(Rplotindx.Clone, Integer())
            ' Cloning String arrays gives independent contents, since the elements cannot be
            ' changed in place.
            If SV IsNot Nothing Then copy.SV = CType(SV.Clone, String())
            If Xtrans IsNot Nothing Then copy.Xtrans = CType(Xtrans.Clone, Integer())
            If Xtransnos IsNot Nothing Then copy.Xtransnos = CType(Xtransnos.Clone, Integer())
            If Ytrans IsNot Nothing Then copy.Ytrans = CType(Ytrans.Clone, Integer())
            If Z IsNot Nothing Then copy.Z = CType(Z.Clone, Double())
            ' The copy comes back boxed as Object. CFitType.Clone unboxes it for both FPT and
            ' FPTs.
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Summary statistics of a sample or of one section of it.
    ''' </summary>
    <Serializable()> Structure Metrics
        ''' <summary>
        ''' Metrics holds only Double and Integer fields. Any copy of it, including the single
        ''' Metrics fields of Column2, is fully independent.
        ''' </summary>
        Dim Average As Double
        Dim BaseValue As Double
        Dim BoundsRecord As Double
        Dim Count As Double
        Dim CrossSum As Double
        Dim CrossSumX As Double
        Dim CrossSumY As Double
        Dim Factor As Double
        Dim LowerLimit As Double
        Dim Mean As Double
        Dim N As Integer
        Dim num_Missing_Free As Integer
        Dim PValue As Double
        Dim RangeValue As Double
        Dim ScaleStep As Double
        Dim Slope As Double
        Dim Statistic As Double
        Dim StdDev As Double
        Dim StdError As Double
        Dim SumCrossProducts As Double
        Dim SumSquares As Double
        Dim SumSquaresX As Double
        Dim SumSquaresY As Double
        Dim Threshold As Double
        Dim UpperLimit As Double
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' A predicted value with its limits and residual.
    ''' </summary>
    <Serializable()> Structure PredValueType
        ''' <summary>
        ''' PredValueType holds only Doubles, so assigning one copies all four values in full.
        ''' </summary>
        Dim LCL As Double
        Dim Resid As Double
        Dim UCL As Double
        Dim Yhat As Double
    End Structure

    ''' <summary>
    ''' Declared by the curve fit forms; nothing reads or writes its fields.
    ''' </summary>
    <Serializable()> NotInheritable Class FuncDataType
    End Class

End Module
End Namespace
