Namespace Reporting
''' <summary>
''' Records of the mixed models analysis (MxM): the settings and data of a run, the subjects and
''' groups, the covariance models and the state of the likelihood search. Arrays are used from
''' index 1 unless noted.
''' </summary>
Partial Module Analysis3

    ''' <summary>
    ''' One mixed models run. Info, MxM, FPred and Design are regression records of the data,
    ''' the model, the fixed predictors and the design.
    ''' </summary>
    <Serializable()> Structure AnalysisData
        ''' <summary>
        ''' Dim in a Structure declares a Public field. AnalysisData is a value type, so assigning
        ''' it copies every field, but an array field copies only its reference, and both copies
        ''' then share its elements. For runtime serialization to succeed, every field's type must
        ''' be serializable as well.
        ''' </summary>
        Dim ActGM As Integer
        Dim ActGMLevel As Double
        Dim ActRM As Integer
        Dim AModel As MxM_AModelType
        Dim AR1FitID As Integer
        Dim BandFitID As Integer
        Dim BetaYes As Integer
        Dim BIndex As Integer
        ''' <summary>
        ''' Like every array field here, this is Nothing in a new record until it is ReDim'd or
        ''' assigned.
        ''' </summary>
        Dim BlupVars() As Factors.FactorType
        Dim ClassLevels() As Integer
        Dim ClassVars() As Integer
        Dim CNTER2 As Integer
        Dim Components() As MxM_ComponentType
        Dim ConMaxs As Integer
        Dim CorCol As Integer
        Dim CorrTransform As Integer
        Dim CovModel() As MxM_CovModelType
        Dim CovSpecs() As MxM_CovSpecType
        Dim CovStructCutoffAbs As Integer
        Dim CPStart As Double
        Dim DataLoaded As Integer
        Dim Design As BootSettings.MRType
        Dim DfOpt As Integer
        Dim DPred() As Double
        Dim Eb As MxM_CovSpecType
        Dim Err As String
        Dim ErrMsg As String
        Dim ErrorMessage As String
        Dim ErrorStatus As Integer
        Dim EstType As Integer
        Dim Fit As CategoryModels.MdlModelType
        Dim FlagNegVar As Integer
        Dim Fmt() As String
        Dim ForG As Integer
        Dim FPred As BootSettings.MRType
        Dim Groups() As MxM_GroupType
        Dim GroupVar As Integer
        Dim ICprecCol As Integer
        Dim idSubjID As Integer
        Dim idVarID As Integer
        Dim Info As BootSettings.MRType
        Dim InteractionPlotNames() As String
        Dim InteractionPlotNo As Integer
        Dim intRowValues() As Integer
        Dim LastSect As Integer
        Dim Level2Var As Factors.FactorType
        Dim Limits As MxM_PrecisionType
        Dim LLModelForm As String
        Dim Lt() As CategoryModels.LinTestType
        Dim MaxColUsed As Integer
        Dim MaxInt As Integer
        Dim MaxReal As Double
        Dim MeanPlotNames() As String
        Dim MeanPlotNo As Integer
        Dim MeansAvailable As Integer
        Dim MessageFlag As Integer
        Dim MethodName As String
        Dim MLiteral As Integer
        Dim Models() As String
        Dim Msg As String
        Dim MuVar As Integer
        Dim MxM As BootSettings.MRType
        ''' <summary>
        ''' ScratchFile returns this field, so both names reach the same reader.
        ''' </summary>
        Dim MxM_tParm As FileListReader
        Dim Nam As String
        Dim NDSubj() As Integer
        Dim Ni As Integer
        Dim nObs() As Integer
        Dim NOBSp() As Integer
        Dim NoConstant As Integer
        Dim NonmissingCriterion As MxM_IterationType
        Dim NonZeroVar As Double
        Dim NumBlups As Integer
        Dim NumColsX As Integer
        Dim NumCorr As Integer
        Dim NumCovs As Integer
        Dim NumCovStructures As Integer
        Dim NumCovTypes As Integer
        Dim NumGroups As Integer
        Dim NumNonMSpatialCovModels As Integer
        Dim NumNonSpatialCovModels As Integer
        Dim NumNonZeroCovModels As Integer
        Dim NumRepeated As Integer
        Dim NumRepeats As Integer
        Dim NumRowsX As Integer
        Dim NumRowValues As Integer
        Dim NumSpatialCovModels As Integer
        Dim NumSpatialModels2d As Integer
        Dim NumSubject As Integer
        Dim NumSubjects As Integer
        Dim NumTime2Rows As Integer
        Dim NumUnique As Integer
        Dim NuVar As Integer
        Dim Omega As Factors.FactorType
        Dim OmegaVar As Integer
        Dim PattCol As Integer
        Dim PatYes As Integer
        Dim PConst As Integer
        Dim PCType() As Integer
        Dim PCTypeString() As String
        Dim Perm() As MxM_PermType
        Dim PJ As MxM_PJType
        Dim PJFin As MxM_PJType
        Dim Pool_E As MxM_PoolType
        Dim Pool_Ei As MxM_PoolType
        Dim PopModel As Integer
        Dim Progress As MxM_ProgressType
        Dim REMLHarmTol As Double
        ''' <summary>
        ''' AC gets and sets this same field. The getter hands back the array itself, so element
        ''' writes made through AC change Repeated.
        ''' </summary>
        Dim Repeated() As MxM_PatternType
        Dim RepTimeVariable As Integer
        Dim ResponseVar As Factors.FactorType
        Dim RhoVar As Integer
        Dim Rows() As MxM_RowType
        Dim S_Square As Double
        Dim SameParamTestTolerance As Double
        Dim SBlock As Integer
        Dim ScatterPlotNames() As String
        Dim ScatterPlotNo As Integer
        Dim SearchTol As Double
        Dim Sect() As MxM_PermType
        Dim SectList() As ReportTypes.SectionListType
        Dim SigAlpha As Double
        Dim SigRegModel As CategoryModels.MdlModelType
        Dim snglRowValues() As String
        Dim Solv As Integer
        Dim Spec() As String
        Dim SReq As MxM_PrecisionType
        Dim StdErrStart As Double
        Dim StdStartN As Integer
        Dim SubjColsID As Integer
        Dim SubjectPos As Integer
        Dim Subjects() As MxM_SubjectType
        Dim SubjectVar As Factors.FactorType
        Dim SubjIndex() As Integer
        Dim SubjNested() As Integer
        Dim Tau As Factors.FactorType
        Dim TauVar As Integer
        Dim Time1ID As Integer
        Dim Time2ID As Integer
        Dim TimeVar As Factors.FactorType
        Dim TitleExpr As String
        Dim Tolerance As Double
        Dim TpStart As Double
        Dim TRY16 As Integer
        Dim UniqueValues() As Double
        Dim UseND As Integer
        Dim VarCol As Integer
        Dim W1N As Integer
        Dim W2N As Integer
        Dim X1 As Factors.FactorType
        Dim X2 As Factors.FactorType
        Dim X2BetaN As Integer
        Dim X2yes As Integer
        Dim XInfo As MxM_XInfoType
        Dim XPosInp As Integer
        Dim Xs() As Double
        Dim Y As Factors.FactorType
        Dim YFactor As Factors.FactorType
        Dim YPosInp As Integer
        Dim Ys() As Double
        Dim ZeroVar As Integer
        Dim ZeroVarCol As Integer

        ''' <summary>The subjects' scratch file, which the likelihood reads under this name.</summary>
        ReadOnly Property ScratchFile As FileListReader
            Get
                Return MxM_tParm
            End Get
        End Property

        ''' <summary>The repeated (residual) covariance patterns, as ModelDataLoader fills them.</summary>
        Property AC As MxM_PatternType()
            Get
                Return Repeated
            End Get
            Set(ByVal value As MxM_PatternType())
                ' Only the array reference is stored, so later changes the caller makes to its
                ' array also show up here.
                Repeated = value
            End Set
        End Property
    End Structure

    <Serializable()> Structure MxM_BetListType
        Dim NBet As Integer
        Dim ToBet() As MxM_BetVarType
    End Structure

    <Serializable()> Structure MxM_BetVarType
        Dim VarId As Integer
    End Structure

    <Serializable()> Structure MxM_CovVarType
        Dim Id As Integer
        Dim Var As Factors.FactorType
    End Structure

    <Serializable()> Structure MxM_CustClassType
        Dim CustNum As Integer
    End Structure

    <Serializable()> Structure MxM_CustListType
        Dim Classes() As MxM_CustClassType
        Dim NumClasses As Integer
    End Structure

    ''' <summary>
    ''' Gradient and covariance of a Newton step and its convergence measures.
    ''' </summary>
    ''' <summary>
    ''' Iteration limits and tolerances of the likelihood search as the model loader reads them.
    ''' </summary>
    <Serializable()> Structure MxM_IterationType
        Dim ExpandLimit As Double
        Dim HalvingLimit As Double
        Dim HarmIter As Integer
        Dim Iter As Integer
        Dim MaxIter As Integer
        Dim MinCount As Integer
        Dim REMLHarmTol As Double
        Dim Tolerance As Double
        Dim TolStr As Double
        Dim Value As Double
    End Structure

    <Serializable()> Structure MxM_HyType
        Dim ConvHAbs As Double
        Dim ConvHRel As Double
        Dim GHG As Double
        Dim Gradient() As Double
        Dim HessianSing As Integer
        Dim Vc(,) As Double
    End Structure

    <Serializable()> Structure MxM_PrecisionType
        Dim Prec As Double
    End Structure

    <Serializable()> Structure MxM_AModelType
        Dim Iter As Integer
        Dim MaxIter As Integer
        Dim Tolerance As Double
        ''' <summary>
        ''' Unlike TolStr in MxM_IterationType, this TolStr is a String, so moving a tolerance
        ''' between the two records needs a conversion.
        ''' </summary>
        Dim TolStr As String
    End Structure

    <Serializable()> Structure MxM_ComponentType
        Dim B As Double
        Dim INZIR As Integer
        Dim IZIR As Integer
        Dim JNGIR As Integer
        Dim JNZIR As Integer
        Dim ZIRG As Integer
        Dim ZIRP As Integer
    End Structure

    <Serializable()> Structure MxM_CovModelType
        Dim CustList() As MxM_CustListType
        Dim Err As String
        Dim MaxCust As Integer
        Dim ModelText As String
        Dim NumCustoms As Integer
    End Structure

    <Serializable()> Structure MxM_CovSpecType
        Dim BetList() As MxM_BetListType
        Dim CovVar As MxM_CovVarType
        Dim EbV As Integer
        Dim EType As String
        Dim Msg As String
        Dim NumCov As Integer
        Dim SubjectVar As Integer
        Dim TypeCode As Integer
        Dim ValDim As Integer
    End Structure

    <Serializable()> Structure MxM_GrType
        Dim Grp() As MxM_LevelType
    End Structure

    <Serializable()> Structure MxM_GroupType
        Dim ClassIndex As Integer
        Dim NumObs As Integer
        Dim ObsNum() As Integer
        Dim SortedObs() As Integer
        Dim SortIndex() As Integer
        Dim SubIndex As Integer
        Dim Y() As Double
    End Structure

    <Serializable()> Structure MxM_LevelType
        Dim Corr() As Double
        Dim Diag() As Double
        Dim G(,) As Double
        Dim ParmG() As Double
    End Structure

    <Serializable()> Structure MxM_PJType
        Dim BestLike As Double
        Dim BestPerm As Integer
        ''' <summary>1 once the search's relative change in the likelihood is within the tolerance.</summary>
        Dim Converged As Integer
        ''' <summary>The steps the search has taken.</summary>
        Dim Iterations As Integer
        Dim CurLike As Double
        Dim GradSum As Double
        Dim GradTol As Double
        Dim HessTol As Double
        Dim LastLike As Double
        Dim MaxCycles As Integer
        Dim MaxHits As Integer
        Dim MaxIts As Integer
        Dim MaxSteps As Integer
        Dim Mode As Integer
        Dim ParmSum As Double
        Dim RelChange As Double
        Dim StartValue As Double
        Dim StdErrStart As Double
        ''' <summary>
        ''' Stop is a Visual Basic keyword, so the declaration needs brackets; after a dot, as in
        ''' .Stop, it can be written plainly.
        ''' </summary>
        Dim [Stop] As Double
        Dim Width As Double
    End Structure

    ''' <summary>
    ''' One repeated (residual) covariance pattern: its name and number, whether it is
    ''' heterogeneous, and the grouping variable (Id 0 for none).
    ''' </summary>
    <Serializable()> Structure MxM_PatternType
        Dim GroupVar As MxM_CovVarType
        Dim Heterogeneous As Integer
        Dim Pattern As Integer
        Dim PatternName As String
    End Structure

    <Serializable()> Structure MxM_PermType
        Dim B() As Double
        Dim EVE As Double
        Dim GOkay As Integer
        Dim GR() As MxM_GrType
        Dim Hy As MxM_HyType
        Dim Likelihood As Double
        Dim LikeTrouble As Integer
        Dim LnV As Double
        Dim NumB As Integer
        Dim NumSubjectVis As Integer
        Dim ParmR() As MxM_GrType
        ''' <summary>
        ''' A structure can hold an array of its own type because the array is a reference. A field
        ''' of type MxM_PermType itself would form a cycle and not compile.
        ''' </summary>
        Dim Perm() As MxM_PermType
        Dim RMat(,) As Double
        Dim ROKay As Integer
        Dim Sigma2 As Double
        Dim Subject() As MxM_SubjectType
        Dim T() As Double
        Dim XVX(,) As Double
        Dim XvX1(,) As Double
        Dim XVY() As Double
        Dim YVY As Double
    End Structure

    <Serializable()> Structure MxM_PoolType
        Dim B() As Double
        Dim Subject() As String
    End Structure

    ''' <summary>
    ''' Progress of a run; Done marks its end.
    ''' </summary>
    <Serializable()> Structure MxM_ProgressType
        Dim Finished As Boolean

        ''' <summary>
        ''' As a structure method, this changes only the instance it is called on. Calling Done on a
        ''' copy, such as one returned by a function or property, leaves the original's Finished
        ''' unchanged.
        ''' </summary>
        Sub Done()
            Finished = True
        End Sub
    End Structure

    <Serializable()> Structure MxM_RowType
        Dim CodeIndex() As Integer
        Dim Codes() As String
        Dim Row As Integer
        Dim X() As Double
        Dim Y As Double
    End Structure

    <Serializable()> Structure MxM_SDataType
        Dim EI(,) As Double
        Dim Ni As Integer
        Dim NX As Integer
        Dim Xi(,) As Double
        Dim Yi() As Double
        Dim zi() As MxM_ZiType
        Dim Zr() As MxM_ZrType
    End Structure

    <Serializable()> Structure MxM_SubjectType
        Dim Ni As Integer
        Dim NumObs As Integer
        Dim RowIndex() As Integer
        Dim TimeValues() As Double
        Dim Vars() As Integer
        Dim VI(,) As Double
        Dim X() As Double
        Dim ZIRP() As Integer
    End Structure

    <Serializable()> Structure MxM_XInfoType
        Dim NumXs As Integer
    End Structure

    <Serializable()> Structure MxM_ZiType
        Dim Grp() As Integer
    End Structure

    ''' <summary>
    ''' Nonzero entries of one row of a random-effects design block: N of them, in columns i() with
    ''' values Z().
    ''' </summary>
    <Serializable()> Structure MxM_SparseRowType
        Dim i() As Integer
        Dim N As Integer
        Dim Z() As Double
    End Structure

    <Serializable()> Structure MxM_ZrType
        Dim H() As MxM_SparseRowType
    End Structure

End Module
End Namespace
