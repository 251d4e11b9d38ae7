Namespace Reporting
Partial Module BootSettings

    ''' <summary>
    ''' Bootstrap settings and results of one analysis: how many samples (Nb) with how many retries
    ''' (Redos), the confidence levels Alpha(1 to NAlphas), and the resampled statistics of the
    ''' proportion (P2B), two-sample (T2B), linear (LRB) and multiple (MRB) regression tests.
    ''' </summary>
    <Serializable()> Public Structure BootType : Implements ICloneable
        Public Active As Integer
        Public Alpha() As Double
        Public Azero As Double
        Public Beta() As Double
        Public CL_Type As Integer
        Public j As Integer
        Public LRB As LRBType
        Public MCActive As Integer
        Public MCIters As Integer
        Public Method As Integer
        Public MRB As MRBType
        Public N As Integer
        Public NAlphas As Integer
        Public Nb As Integer
        Public NoInt As Integer
        Public NXVals As Integer
        Public P2B As P2BType
        Public Percentiles As Integer
        Public Redos As Integer
        Public Seed As Integer
        Public T2B As T2BType
        Public Trouble As Integer
        Public XVals() As Double

        ''' <summary>
        ''' Returns a copy that keeps none of this value's arrays. The structure copy brings the
        ''' value fields across, each array is cloned, and each nested result structure is copied
        ''' through its own Clone. Changing Alpha or LRB.YCL in the copy therefore leaves the source
        ''' as it was. The result is boxed as Object, so callers convert it back with CType, as
        ''' MRType.Clone does for its BT field.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' Assigning Me copies every field of the structure at once. Integers and doubles are
            ' then independent, but each array field still refers to the source's array until it
            ' is replaced below.
            Dim copy As BootType = Me
            ' A Nothing array stays Nothing in the copy. Array.Clone on a Double array makes a new
            ' array with the same values: with NAlphas = 3 the copy gets its own Alpha, and
            ' writing copy.Alpha(2) does not touch the source.
            If Alpha IsNot Nothing Then copy.Alpha = CType(Alpha.Clone(), Double())
            If XVals IsNot Nothing Then copy.XVals = CType(XVals.Clone(), Double())
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone(), Double())
            ' LRB, MRB, P2B and T2B are structures, so they are never Nothing and need no check.
            ' Each is copied through its own Clone, which in turn clones the arrays and
            ' BootDetailType values inside it.
            copy.LRB = CType(LRB.Clone(), LRBType)
            copy.MRB = CType(MRB.Clone(), MRBType)
            copy.P2B = CType(P2B.Clone(), P2BType)
            copy.T2B = CType(T2B.Clone(), T2BType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Data and bootstrap settings of a one- or two-sample test: the samples, their summaries and the
    ''' bootstrap settings used (Boot, RunOptions, Options).
    ''' </summary>
    Public Structure ChartSeries
        ''' <summary>
        ''' Boot, Options and RunOptions are BootType values. Assigning a ChartSeries copies their
        ''' integer and double fields, but their arrays, such as Alpha and XVals, stay shared with
        ''' the source unless BootType.Clone is used on them.
        ''' </summary>
        Public Boot As BootType
        ''' <summary>
        ''' Array fields are references, so two ChartSeries values copied by assignment refer to the
        ''' same FirstGroupData, SecondGroupData, Values, Values1, Values2 and XSorted arrays.
        ''' </summary>
        Public FirstGroupData() As Double
        Public FirstGroupStats As Boundaries.MeanType
        Public GroupOne As Boundaries.MeanType
        Public Options As BootType
        Public RunOptions As BootType
        Public SA As Boundaries.MeanType
        Public SampleStats As Boundaries.MeanType
        Public SB As Boundaries.MeanType
        Public SecondGroupData() As Double
        Public SecondGroupStats As Boundaries.MeanType
        Public Summary As Boundaries.MeanType
        Public Values() As Double
        Public Values1() As Double
        Public Values2() As Double
        Public XSorted() As Double
    End Structure

    ''' <summary>
    ''' Cochrane-Orcutt iterations for autocorrelated errors: the estimated Rho, the coefficients of
    ''' each iteration and the residual series.
    ''' </summary>
    <Serializable()> Public Structure CochraneOrcuttType : Implements ICloneable
        Public Active As Integer
        Public Beta(,) As Double
        ''' <summary>
        ''' DW is a structure of value fields only, so the plain structure copy at the start of
        ''' Clone copies it in full and no separate step is needed.
        ''' </summary>
        Public DW As DurbinWatsonType
        Public iter As Integer
        Public LastBeta() As Double
        Public LastResid As Double
        Public LastRow As Integer
        Public LR() As Double
        Public Max() As Double
        Public MaxChange() As Double
        Public MaxIters As Integer
        Public Mean() As Double
        Public Min() As Double
        Public MinBetaChange As Double
        Public NR1 As Integer
        Public NR2 As Integer
        Public Resid0() As Double
        Public Resid1() As Double
        Public Rho As Double
        Public SD() As Double
        Public SerialCorr() As Double

        ''' <summary>
        ''' Copies the structure, then gives the copy its own instance of each non-null array.
        ''' Changing Beta, Resid0 or Resid1 in the copy then leaves the source unchanged. Rho, iter
        ''' and the other scalars come across with the structure copy.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As CochraneOrcuttType = Me
            ' Cloning a Double(,) yields a new rectangular array of the same shape with every cell
            ' copied; for example, a 5 by 3 Beta clones to a separate 5 by 3 array.
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone(), Double(,))
            If LastBeta IsNot Nothing Then copy.LastBeta = CType(LastBeta.Clone(), Double())
            If LR IsNot Nothing Then copy.LR = CType(LR.Clone(), Double())
            If Max IsNot Nothing Then copy.Max = CType(Max.Clone(), Double())
            If MaxChange IsNot Nothing Then copy.MaxChange = CType(MaxChange.Clone(), Double())
            If Mean IsNot Nothing Then copy.Mean = CType(Mean.Clone(), Double())
            If Min IsNot Nothing Then copy.Min = CType(Min.Clone(), Double())
            If Resid0 IsNot Nothing Then copy.Resid0 = CType(Resid0.Clone(), Double())
            If Resid1 IsNot Nothing Then copy.Resid1 = CType(Resid1.Clone(), Double())
            If SD IsNot Nothing Then copy.SD = CType(SD.Clone(), Double())
            If SerialCorr IsNot Nothing Then copy.SerialCorr = CType(SerialCorr.Clone(), Double())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Durbin-Watson statistic with the probabilities of positive and negative serial correlation.
    ''' </summary>
    Public Structure DurbinWatsonType
        ''' <summary>
        ''' All four fields are values, so an assignment makes a full independent copy. That is why
        ''' the Clone methods of the structures holding a DurbinWatsonType never touch it.
        ''' </summary>
        Public DW As Double
        Public MaxN As Integer
        Public NegProb As Double
        Public PosProb As Double
    End Structure

    ''' <summary>
    ''' Bootstrap results of a simple linear regression: coefficients, fit statistics and the limits
    ''' at each X value.
    ''' </summary>
    <Serializable()> Public Structure LRBType : Implements ICloneable
        ''' <summary>
        ''' Each field is a PoissonModels.BootDetailType, and Clone calls Clone on every one, so the
        ''' copy holds whatever BootDetailType.Clone returns rather than the source values.
        ''' </summary>
        Public B0 As PoissonModels.BootDetailType
        Public B1 As PoissonModels.BootDetailType
        Public Bo0 As PoissonModels.BootDetailType
        Public Bo1 As PoissonModels.BootDetailType
        Public r As PoissonModels.BootDetailType
        Public R2 As PoissonModels.BootDetailType
        Public S As PoissonModels.BootDetailType
        Public YCL() As PoissonModels.BootDetailType
        Public YPL() As PoissonModels.BootDetailType

        ''' <summary>
        ''' B0 through S are single fields and are cloned without a check. YCL and YPL are arrays
        ''' that may be Nothing, so they are checked first and then copied in two steps.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As LRBType = Me
            copy.B0 = CType(B0.Clone(), PoissonModels.BootDetailType)
            copy.B1 = CType(B1.Clone(), PoissonModels.BootDetailType)
            copy.Bo0 = CType(Bo0.Clone(), PoissonModels.BootDetailType)
            copy.Bo1 = CType(Bo1.Clone(), PoissonModels.BootDetailType)
            copy.r = CType(r.Clone(), PoissonModels.BootDetailType)
            copy.R2 = CType(R2.Clone(), PoissonModels.BootDetailType)
            copy.S = CType(S.Clone(), PoissonModels.BootDetailType)
            If YCL IsNot Nothing Then
                ' Cloning the array gives a new array of the same length. The loop then replaces
                ' each element with the result of its own Clone instead of the element Array.Clone
                ' copied over.
                copy.YCL = CType(YCL.Clone(), PoissonModels.BootDetailType())
                ' GetUpperBound(0) is the last index, so for 4 limits the loop runs k = 0 to 3. An
                ' empty array gives -1, so the loop does not run and the empty copy is kept as is.
                For k As Integer = 0 To YCL.GetUpperBound(0)
                    copy.YCL(k) = CType(YCL(k).Clone(), PoissonModels.BootDetailType)
                Next
            End If
            ' YPL gets the same two-step copy as YCL. It is checked on its own because either
            ' array may be Nothing while the other is set.
            If YPL IsNot Nothing Then
                copy.YPL = CType(YPL.Clone(), PoissonModels.BootDetailType())
                For k As Integer = 0 To YPL.GetUpperBound(0)
                    copy.YPL(k) = CType(YPL(k).Clone(), PoissonModels.BootDetailType)
                Next
            End If
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Matrices and per-coefficient results of a multiple regression: cross products, inverse,
    ''' correlations, eigenvalues, coefficients with their errors and tests, and sums of squares.
    ''' </summary>
    <Serializable()> Public Structure MatrixSetType : Implements ICloneable
        ''' <summary>
        ''' Every field is an array, so a plain assignment of MatrixSetType copies only references
        ''' and the two values would share every matrix; Clone is how an independent set is
        ''' obtained.
        ''' </summary>
        Public A(,) As Double
        Public AX(,) As Double
        Public Axx(,) As Double
        Public AxxEv() As Double
        Public AxxEvC(,) As Double
        Public Beta() As Double
        Public C(,) As Double
        Public Corr(,) As Double
        Public CorrEv() As Double
        Public CorrEvC(,) As Double
        Public IncSeqSS() As Double
        Public InvDiag() As Double
        Public Iss() As Double
        Public LastSS() As Double
        Public MaxHold() As Double
        Public Mean() As Double
        Public MinHold() As Double
        Public MuResid() As Double
        Public PartialCorr() As Double
        Public SeBeta() As Double
        Public SerialCorr() As Double
        Public SimpleCorr() As Double
        Public Smpr2() As Double
        Public Sqr2() As Double
        Public SsResid() As Double
        Public StdBeta() As Double
        Public TpBeta() As Double
        Public TvBeta() As Double
        Public vif() As Double
        Public XX(,) As Double
        Public XXI(,) As Double

        ''' <summary>
        ''' Replaces each non-null array with its own copy, one line per field. Rank is kept, so
        ''' Double(,) fields clone to Double(,) and Double() fields to Double(). A field added to
        ''' this structure stays shared with the source until a matching line is added here.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As MatrixSetType = Me
            If A IsNot Nothing Then copy.A = CType(A.Clone(), Double(,))
            If AX IsNot Nothing Then copy.AX = CType(AX.Clone(), Double(,))
            If Axx IsNot Nothing Then copy.Axx = CType(Axx.Clone(), Double(,))
            If AxxEv IsNot Nothing Then copy.AxxEv = CType(AxxEv.Clone(), Double())
            If AxxEvC IsNot Nothing Then copy.AxxEvC = CType(AxxEvC.Clone(), Double(,))
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone(), Double())
            If C IsNot Nothing Then copy.C = CType(C.Clone(), Double(,))
            If Corr IsNot Nothing Then copy.Corr = CType(Corr.Clone(), Double(,))
            If CorrEv IsNot Nothing Then copy.CorrEv = CType(CorrEv.Clone(), Double())
            If CorrEvC IsNot Nothing Then copy.CorrEvC = CType(CorrEvC.Clone(), Double(,))
            If IncSeqSS IsNot Nothing Then copy.IncSeqSS = CType(IncSeqSS.Clone(), Double())
            If InvDiag IsNot Nothing Then copy.InvDiag = CType(InvDiag.Clone(), Double())
            If Iss IsNot Nothing Then copy.Iss = CType(Iss.Clone(), Double())
            If LastSS IsNot Nothing Then copy.LastSS = CType(LastSS.Clone(), Double())
            If MaxHold IsNot Nothing Then copy.MaxHold = CType(MaxHold.Clone(), Double())
            If Mean IsNot Nothing Then copy.Mean = CType(Mean.Clone(), Double())
            If MinHold IsNot Nothing Then copy.MinHold = CType(MinHold.Clone(), Double())
            If MuResid IsNot Nothing Then copy.MuResid = CType(MuResid.Clone(), Double())
            If PartialCorr IsNot Nothing Then copy.PartialCorr = CType(PartialCorr.Clone(), Double())
            If SeBeta IsNot Nothing Then copy.SeBeta = CType(SeBeta.Clone(), Double())
            If SerialCorr IsNot Nothing Then copy.SerialCorr = CType(SerialCorr.Clone(), Double())
            If SimpleCorr IsNot Nothing Then copy.SimpleCorr = CType(SimpleCorr.Clone(), Double())
            If Smpr2 IsNot Nothing Then copy.Smpr2 = CType(Smpr2.Clone(), Double())
            If Sqr2 IsNot Nothing Then copy.Sqr2 = CType(Sqr2.Clone(), Double())
            If SsResid IsNot Nothing Then copy.SsResid = CType(SsResid.Clone(), Double())
            If StdBeta IsNot Nothing Then copy.StdBeta = CType(StdBeta.Clone(), Double())
            If TpBeta IsNot Nothing Then copy.TpBeta = CType(TpBeta.Clone(), Double())
            If TvBeta IsNot Nothing Then copy.TvBeta = CType(TvBeta.Clone(), Double())
            If vif IsNot Nothing Then copy.vif = CType(vif.Clone(), Double())
            If XX IsNot Nothing Then copy.XX = CType(XX.Clone(), Double(,))
            If XXI IsNot Nothing Then copy.XXI = CType(XXI.Clone(), Double(,))
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Bootstrap results of a multiple regression: coefficients B and limits YCL and YPL by index,
    ''' and R squared.
    ''' </summary>
    <Serializable()> Public Structure MRBType : Implements ICloneable
        Public B() As PoissonModels.BootDetailType
        Public R2 As PoissonModels.BootDetailType
        Public YCL() As PoissonModels.BootDetailType
        Public YPL() As PoissonModels.BootDetailType

        ''' <summary>
        ''' Copies the structure, then gives each non-null array a new array whose elements are
        ''' cloned one by one. R2 is a single BootDetailType and is cloned directly.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As MRBType = Me
            If B IsNot Nothing Then
                copy.B = CType(B.Clone(), PoissonModels.BootDetailType())
                ' With three coefficients GetUpperBound(0) is 2, so the loop clones B(0), B(1) and
                ' B(2). When B is empty the bound is -1 and nothing is cloned.
                For k As Integer = 0 To B.GetUpperBound(0)
                    copy.B(k) = CType(B(k).Clone(), PoissonModels.BootDetailType)
                Next
            End If
            copy.R2 = CType(R2.Clone(), PoissonModels.BootDetailType)
            If YCL IsNot Nothing Then
                copy.YCL = CType(YCL.Clone(), PoissonModels.BootDetailType())
                For k As Integer = 0 To YCL.GetUpperBound(0)
                    copy.YCL(k) = CType(YCL(k).Clone(), PoissonModels.BootDetailType)
                Next
            End If
            If YPL IsNot Nothing Then
                copy.YPL = CType(YPL.Clone(), PoissonModels.BootDetailType())
                For k As Integer = 0 To YPL.GetUpperBound(0)
                    copy.YPL(k) = CType(YPL(k).Clone(), PoissonModels.BootDetailType)
                Next
            End If
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' A multiple regression: its model (Mdl), variables, row counts, matrices (Mat), fit and
    ''' analysis of variance statistics, residual tests, the robust (Rob) and Cochrane-Orcutt (CO)
    ''' fits, stepwise details (PD, PS), bootstrap results (BT) and the output formats.
    ''' </summary>
    <Serializable()> Public Structure MRType : Implements ICloneable
        ''' <summary>
        ''' A is a RowArraysType, and all its fields are arrays. They would be shared by plain
        ''' assignment, so MRType.Clone copies A through RowArraysType.Clone.
        ''' </summary>
        Public A As RowArraysType
        Public AAPError As Double
        Public AAPErrorN As Integer
        Public AD As Double
        Public ADProb As Double
        Public AllRows As Integer
        Public AlphaAssumptions As Double
        ''' <summary>
        ''' String fields such as AlphaAssumptionsStr are immutable. The structure copy shares them
        ''' with the source, but neither side can change the other's text through them.
        ''' </summary>
        Public AlphaAssumptionsStr As String
        Public AlphaTests As Double
        Public AlphaTestsStr As String
        Public AmatYY As Double
        Public AndersonDarling As Double
        ''' <summary>
        ''' BT is copied through BootType.Clone, which reaches down to the BootDetailType values in
        ''' LRB, MRB, P2B and T2B.
        ''' </summary>
        Public BT As BootType
        Public BuiltFlag As Integer
        Public C00 As Double
        Public CO As CochraneOrcuttType
        Public ConfLevel As Double
        Public ConfLevelStr As String
        Public CV As Double
        Public CVars() As Factors.FactorType
        Public df As Double
        Public DfBetasFlag As Integer
        Public DFe As Double
        ''' <summary>
        ''' DW, NumRows and Row are structures of value fields only, so the structure copy at the
        ''' start of Clone copies them fully.
        ''' </summary>
        Public DW As DurbinWatsonType
        Public Err As String
        Public ErrorSpec As Integer
        Public FFProb As Double
        ''' <summary>
        ''' Fmt is an array of strings: cloning the array is enough for independence, since its
        ''' string elements cannot be changed in place.
        ''' </summary>
        Public Fmt() As String
        Public FmtBeta As String
        Public FmtCorr As String
        Public FmtMean As String
        Public FmtMS As String
        Public FmtPr As String
        Public FmtT As String
        Public FmtV() As Integer
        Public FmtY As String
        Public FormError As String
        Public FRatio As Double
        Public FreqColumn As Integer
        Public FreqPos As Integer
        Public FrmFlag As Integer
        Public FVars() As Factors.FactorType
        Public Hierarchical As Integer
        Public i() As Integer
        ''' <summary>
        ''' IC and IR are two-dimensional integer arrays. Clone copies each of them whole in one
        ''' call, as it does the one-dimensional i and Oh.
        ''' </summary>
        Public IC(,) As Integer
        Public iPD As Integer
        Public IR(,) As Integer
        ''' <summary>
        ''' Mat holds only arrays and is copied through MatrixSetType.Clone, so the copy's matrices
        ''' are separate from the source's.
        ''' </summary>
        Public Mat As MatrixSetType
        Public MaxCases As Integer
        Public MaxCIndex As Integer
        Public MaxColUsed As Integer
        Public MaxRIndex As Integer
        Public MC As Integer
        Public MCY As Integer
        Public Mdl As CategoryModels.MdlModelType
        Public ModelText As String
        Public MSE As Double
        Public MSError As Double
        Public MSModel As Double
        Public MSTotal As Double
        Public N As Integer
        Public NAX As Integer
        Public NAX1 As Integer
        Public NaxPlusOne As Integer
        Public NNc As Integer
        Public NNr As Integer
        Public Nobs As Integer
        Public NOh As Integer
        Public NonPredictors As Integer
        Public NonPredictorsMinusOne As Integer
        Public NP As Integer
        Public NP1 As Integer
        Public Ntd As Grid.NormTestType
        Public NumCXVars As Integer
        Public NumFVars As Integer
        Public NumNoMissResid As Integer
        Public NumNXVars As Integer
        Public NumRows As RowCountsType
        Public NumVars As Integer
        Public NumYVars As Integer
        Public NX As Integer
        Public Oh() As Integer
        Public P As Double
        Public PartialRSquare As Double
        Public PD() As FENBEFEN.GeoSSDetType
        Public PictureSizeFlag As Integer
        Public Precision As Double
        Public Press As Double
        Public PressAbs As Double
        Public PressR2 As Double
        Public PS() As FENBEFEN.GeoSSSumType
        Public R2 As Double
        Public RBar As Double
        Public Rob As RobustType
        Public RootMSE As Double
        Public Row As RowFitType
        Public RSquare As Double
        Public S As SectionVariable.StorageType
        Public ShowAOVD As Integer
        Public Si As Double
        Public SkipChars As Integer
        Public SSError As Double
        Public SSMaxVars As Integer
        Public SSMean As Double
        Public SSModel As Double
        Public SST As Double
        Public SSTotal As Double
        Public SSType As Integer
        Public StartStrat As Integer
        Public SumAbsResid As Double
        Public SumWeights As Double
        Public SWilk As Double
        Public SWilkProb As Double
        Public TTValue As Double
        Public Vt() As DataTypes.ValueType
        Public Warning As String
        ''' <summary>
        ''' XObs holds objects. Array.Clone makes a new array but not new objects, so the copy and
        ''' the source refer to the same element objects.
        ''' </summary>
        Public XObs() As Object
        Public XVars() As Factors.FactorType
        Public YNum As Integer
        Public YPos As Integer
        Public YVars() As Factors.FactorType
        Public ZWarn As Integer

        ''' <summary>
        ''' Builds the copy in layers. Value fields and strings come with the structure copy. The
        ''' nested structures A, BT, CO, Mat, Mdl, Rob and S go through their own Clone, and plain
        ''' arrays are cloned whole. The arrays of FactorType, GeoSSSumType and ValueType are cloned
        ''' and then element by element.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As MRType = Me
            copy.A = CType(A.Clone(), RowArraysType)
            copy.BT = CType(BT.Clone(), BootType)
            copy.CO = CType(CO.Clone(), CochraneOrcuttType)
            ' Each factor list is cloned as an array and then element by element; for CVars of
            ' length 2 the loop clones CVars(0) and CVars(1). A Nothing list stays Nothing in the
            ' copy.
            If CVars IsNot Nothing Then
                copy.CVars = CType(CVars.Clone(), Factors.FactorType())
                For k As Integer = 0 To CVars.GetUpperBound(0)
                    copy.CVars(k) = CType(CVars(k).Clone(), Factors.FactorType)
                Next
            End If
            If Fmt IsNot Nothing Then copy.Fmt = CType(Fmt.Clone(), String())
            If FmtV IsNot Nothing Then copy.FmtV = CType(FmtV.Clone(), Integer())
            If FVars IsNot Nothing Then
                copy.FVars = CType(FVars.Clone(), Factors.FactorType())
                For k As Integer = 0 To FVars.GetUpperBound(0)
                    copy.FVars(k) = CType(FVars(k).Clone(), Factors.FactorType)
                Next
            End If
            If i IsNot Nothing Then copy.i = CType(i.Clone(), Integer())
            If IC IsNot Nothing Then copy.IC = CType(IC.Clone(), Integer(,))
            If IR IsNot Nothing Then copy.IR = CType(IR.Clone(), Integer(,))
            copy.Mat = CType(Mat.Clone(), MatrixSetType)
            copy.Mdl = CType(Mdl.Clone(), CategoryModels.MdlModelType)
            If Oh IsNot Nothing Then copy.Oh = CType(Oh.Clone(), Integer())
            If PD IsNot Nothing Then copy.PD = CType(PD.Clone(), FENBEFEN.GeoSSDetType())
            ' After the array copy, each PS element is replaced with the result of
            ' GeoSSSumType.Clone, the same two-step copy used for the factor lists.
            If PS IsNot Nothing Then
                copy.PS = CType(PS.Clone(), FENBEFEN.GeoSSSumType())
                For k As Integer = 0 To PS.GetUpperBound(0)
                    copy.PS(k) = CType(PS(k).Clone(), FENBEFEN.GeoSSSumType)
                Next
            End If
            copy.Rob = CType(Rob.Clone(), RobustType)
            copy.S = CType(S.Clone(), SectionVariable.StorageType)
            ' Vt is cloned the same way: each DataTypes.ValueType element is replaced with its own
            ' Clone result.
            If Vt IsNot Nothing Then
                copy.Vt = CType(Vt.Clone(), DataTypes.ValueType())
                For k As Integer = 0 To Vt.GetUpperBound(0)
                    copy.Vt(k) = CType(Vt(k).Clone(), DataTypes.ValueType)
                Next
            End If
            If XObs IsNot Nothing Then copy.XObs = CType(XObs.Clone(), Object())
            If XVars IsNot Nothing Then
                copy.XVars = CType(XVars.Clone(), Factors.FactorType())
                For k As Integer = 0 To XVars.GetUpperBound(0)
                    copy.XVars(k) = CType(XVars(k).Clone(), Factors.FactorType)
                Next
            End If
            If YVars IsNot Nothing Then
                copy.YVars = CType(YVars.Clone(), Factors.FactorType())
                For k As Integer = 0 To YVars.GetUpperBound(0)
                    copy.YVars(k) = CType(YVars(k).Clone(), Factors.FactorType)
                Next
            End If
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Bootstrap results of a two-proportion test: difference D, odds ratio O and ratio r.
    ''' </summary>
    <Serializable()> Public Structure P2BType : Implements ICloneable
        Public D As PoissonModels.BootDetailType
        Public O As PoissonModels.BootDetailType
        Public r As PoissonModels.BootDetailType

        ''' <summary>
        ''' All three results are single BootDetailType fields with no arrays at this level, so
        ''' Clone copies the structure and then clones each field in turn.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As P2BType = Me
            copy.D = CType(D.Clone(), PoissonModels.BootDetailType)
            copy.O = CType(O.Clone(), PoissonModels.BootDetailType)
            copy.r = CType(r.Clone(), PoissonModels.BootDetailType)
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Working values of the 2 x 2 table calculations in ProportionStatistics and
    ''' OddsRatioCalculator: cell counts, margins, fitted cells for a given odds ratio and the roots
    ''' and derivatives used to find it.
    ''' </summary>
    Public Structure QuadraticTerms
        ''' <summary>
        ''' Every field is a Double, so assigning one QuadraticTerms value to another copies all of
        ''' them, and the two values never affect each other.
        ''' </summary>
        Public LinearCoef As Double
        Public ExpectedA As Double
        Public ExpectedB As Double
        Public ExpectedD As Double
        Public ExpectedC As Double
        Public ColumnMargin1 As Double
        Public RowMargin1 As Double
        Public TrialRatio As Double
        Public RowMargin2 As Double
        Public SqrtDiscriminant As Double
        Public ColumnMargin2 As Double
        Public CellA As Double
        Public CellB As Double
        Public CellC As Double
        Public CellD As Double
        Public Coef As Double
        Public Coefficient As Double
        Public Col1 As Double
        Public Col1Total As Double
        Public Col2 As Double
        Public Col2Total As Double
        Public ColTotal1 As Double
        Public ColTotal2 As Double
        Public Deriv As Double
        Public Derivative As Double
        Public DerivativeFactor As Double
        Public DerivSum As Double
        Public Factor As Double
        Public FitA As Double
        Public FitB As Double
        Public FitC As Double
        Public FitD As Double
        Public Fitted11 As Double
        Public Fitted12 As Double
        Public Fitted21 As Double
        Public Fitted22 As Double
        Public FunctionValue As Double
        Public FValue As Double
        Public GrandTotal As Double
        Public OddsRatio As Double
        Public Psi As Double
        Public ReciprocalSquareSum As Double
        Public ReciprocalSum As Double
        Public Residual As Double
        Public Root As Double
        Public RootTerm As Double
        Public Row1 As Double
        Public Row1Total As Double
        Public Row2 As Double
        Public Row2Total As Double
        Public RowTotal1 As Double
        Public RowTotal2 As Double
        Public Slope As Double
        Public SquaredSum As Double
        Public SumInv As Double
        Public Total As Double
        Public VarianceSum As Double
    End Structure

    ''' <summary>
    ''' Iteratively reweighted (robust) regression: its settings, the coefficients of each iteration
    ''' and the residual quartiles by iteration.
    ''' </summary>
    <Serializable()> Public Structure RobustType : Implements ICloneable
        Public Active As Integer
        Public Beta(,) As Double
        Public C As Double
        Public Cs As Double
        Public iter As Integer
        Public LastBeta() As Double
        Public MAD() As Double
        Public MaxChange() As Double
        Public MaxIters As Integer
        Public MinBetaChng As Double
        Public R100() As Double
        Public R25() As Double
        Public R50() As Double
        Public R75() As Double
        Public RobustLimit() As Double
        Public RType As Integer
        Public WCut As Double

        ''' <summary>
        ''' Copies the structure and clones each non-null array, including the two-dimensional Beta.
        ''' C, Cs, WCut, iter and the other scalars need no step, since the structure copy already
        ''' made them independent.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As RobustType = Me
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone(), Double(,))
            If LastBeta IsNot Nothing Then copy.LastBeta = CType(LastBeta.Clone(), Double())
            If MAD IsNot Nothing Then copy.MAD = CType(MAD.Clone(), Double())
            If MaxChange IsNot Nothing Then copy.MaxChange = CType(MaxChange.Clone(), Double())
            If R100 IsNot Nothing Then copy.R100 = CType(R100.Clone(), Double())
            If R25 IsNot Nothing Then copy.R25 = CType(R25.Clone(), Double())
            If R50 IsNot Nothing Then copy.R50 = CType(R50.Clone(), Double())
            If R75 IsNot Nothing Then copy.R75 = CType(R75.Clone(), Double())
            If RobustLimit IsNot Nothing Then copy.RobustLimit = CType(RobustLimit.Clone(), Double())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Row numbers of the observations used, in use order and as resampled, with their residuals.
    ''' </summary>
    <Serializable()> Public Structure RowArraysType : Implements ICloneable
        Public Resid() As Double
        Public Row() As Integer
        Public RowNM() As Integer
        Public RowNY() As Integer
        Public RowUsed() As Integer

        ''' <summary>
        ''' All five fields are arrays, and each is cloned only when set. A RowArraysType whose
        ''' arrays were never assigned clones to another with all fields Nothing.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As RowArraysType = Me
            If Resid IsNot Nothing Then copy.Resid = CType(Resid.Clone(), Double())
            If Row IsNot Nothing Then copy.Row = CType(Row.Clone(), Integer())
            If RowNM IsNot Nothing Then copy.RowNM = CType(RowNM.Clone(), Integer())
            If RowNY IsNot Nothing Then copy.RowNY = CType(RowNY.Clone(), Integer())
            If RowUsed IsNot Nothing Then copy.RowUsed = CType(RowUsed.Clone(), Integer())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Row counts of a regression: total, used, filtered and missing by cause.
    ''' </summary>
    Public Structure RowCountsType
        ''' <summary>
        ''' Six integer counts and nothing else, so a RowCountsType is copied in full by assignment;
        ''' MRType.Clone copies NumRows this way.
        ''' </summary>
        Public Filtered As Integer
        Public FMissing As Integer
        Public Total As Integer
        Public Used As Integer
        Public XMissing As Integer
        Public YMissing As Integer
    End Structure

    ''' <summary>
    ''' Fitted value and leverage of the row being predicted.
    ''' </summary>
    Public Structure RowFitType
        ''' <summary>
        ''' Both fields are doubles, so an assignment copies the structure fully; MRType.Clone
        ''' copies Row this way.
        ''' </summary>
        Public Hat As Double
        Public Yhat As Double
    End Structure

    ''' <summary>
    ''' Bootstrap results of a two-sample test: the difference and the two means.
    ''' </summary>
    <Serializable()> Public Structure T2BType : Implements ICloneable
        Public Diff As PoissonModels.BootDetailType
        Public M1 As PoissonModels.BootDetailType
        Public M2 As PoissonModels.BootDetailType

        ''' <summary>
        ''' Clones Diff, M1 and M2 one after another. BootType.Clone reaches this method through its
        ''' T2B field, so a cloned BootType gets its own copies of these three results.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As T2BType = Me
            copy.Diff = CType(Diff.Clone(), PoissonModels.BootDetailType)
            copy.M1 = CType(M1.Clone(), PoissonModels.BootDetailType)
            copy.M2 = CType(M2.Clone(), PoissonModels.BootDetailType)
            Return copy
        End Function
    End Structure

End Module
End Namespace
