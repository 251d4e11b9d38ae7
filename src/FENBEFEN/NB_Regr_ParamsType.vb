#Region "Imports"

Imports RENLEVO
Imports RENLEVO.Statistics
Imports RENLEVO.Matrix
Imports System.Math
Imports RENLEVO.DataAid

#End Region

Namespace FENBEFEN
''' <summary>
''' Serializable means each field's type, including Model, Storage and NumRows, must also be
''' serializable, or serializing this structure fails at run time.
''' </summary>
<Serializable()> _
Friend Structure NBRegSumType
    Implements ICloneable

#Region "Public Variables"
    Public Nrows As Integer ' Number of Rows of data.
    Public NumVars As Integer ' Number of variables to be read.
    Public N As Integer ' Number of rows non-skipped during reading.
    Public Nobs As Double ' Sum of Weights
    Public YVarNo As Integer 'Index of DepVar
    Public FVarNo As Integer  ' Index of Freq Var.
    Public TVarNo As Integer ' Index of Exposure Variable.
    Public TName As String ' Name of t variable
    Public YName As String ' Name of Y variable
    Public FName As String ' Name of Freq variable
    Public TPos As Integer 'position of Exposure variable
    Public YPos As Integer ' position of Response variable
    Public FPos As Integer 'position of weight variable
    Public NX As Integer  ' Number of Independent variables.
    Public NumTVars As Integer ' Number of Exposure Vars (0 or 1)
    Public NumECnts As Integer ' Number of exposure counts
    Public NumCXVars As Integer ' Number of covariate X Vars
    Public NumNXVars As Integer ' Number of numeric/dummy-coded independent variables
    Public NumFreqs As Integer ' Number of frequency variables.
    Public SSType As Integer
    Public SSMaxVars As Integer  ' The maximum Vars for stepwise
    Public XIndices() As Integer 'list of independent columns
    Public CcStr As String ' Character String containing names of independents
    Public Collab() As String
    Public Model As Reporting.CategoryModels.MdlModelType
    Public Alpha As Double 'Negative Binomial(Pascal) parameter
    Public PhiFlag As Integer 'Over(+1)/Under(-1) dispersion 0 if unspecified
    Public Phi As Double ' Overdispersion/Underdispersion parameter.
    Public Pearson As Double
    Public MaxIterations As Double
    Public MaxCon As Double 'Maximum relative change in coefficients between iterations
    Public Iterations As Integer 'Iterations needed before convergence
    Public LogLike0 As Double 'base (intercept only) log-likelihood
    Public LogLikeMax As Double  'maximum log-likehood
    Public LogLike As Double 'log-likelihood
    Public MinBetaChange As Double 'minimum beta change
    Public DevP As Double 'Double being summed that includes P
    Public PhiFac As Double 'critical value for checking whether dispersion is significant
    Public R2 As Double  'MacFadden Pseudo-R2
    Public SSMaxR2 As Double  'Maximum R-Squared During Subset STeps.
    Public Storage As Reporting.SectionVariable.StorageType 'sum of squares and cross products
    Public MuBar As Double 'average value of dependent for torchiano method
    Public SumWeights As Double 'sum of weights
    Public SumY As Double  'sum of denpendent times weight
    Public SumYLnY As Double  'sum of denpendent times weight times its log
    Public SumYLnT As Double  'sum of denpendent times weight times its log of exposure
    Public SumLogGammaY1 As Double  'sum of denpendent times weights
    Public SumT As Double  'sum of exposure
    Public ResType As Integer  'type of residual: raw, standardized;..;Pearson
    Public Exposure As Double  '1 if exposure not used, exposure if used
    Public Hierarchical As Integer  '1 if Hierarchical version used, 0 if not used
    Public Status() As Integer  'monotone status of each independent variable in the model
    Public ECnt() As Double   'exposure independent counts
    Public NumRows As Reporting.CategoryModels.MLCountType 'structure containing the needed counts
    Public AlphaDispFlag As Integer 'Indicates whether Power constant dispersion is used
    Public AlphaDisp As Double 'the actual power constant dispersion
    Public ZAlpha As Double 'critical value for alphatest
    Public SkipChars As Integer
#End Region

#Region "Error Strings"
    Public FormError As String ' Output formula error message.
#End Region

#Region "Interface"
    ''' <summary>
    ''' Every field is copied by hand, so a field added to the structure must also be added here.
    ''' Otherwise copies silently get zero or Nothing for it. The result comes back boxed as Object,
    ''' and callers must cast it back to NBRegSumType.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Dim M As New NBRegSumType
        M.Alpha = Alpha
        M.AlphaDisp = AlphaDisp
        M.AlphaDispFlag = AlphaDispFlag
        M.CcStr = CcStr
        M.DevP = DevP
        M.Exposure = Exposure
        M.FormError = FormError
        M.FName = FName
        M.FPos = FPos
        M.FVarNo = FVarNo
        M.Hierarchical = Hierarchical
        M.Iterations = Iterations
        M.LogLike0 = LogLike0
        M.LogLikeMax = LogLikeMax
        M.LogLike = LogLike
        M.MaxCon = MaxCon
        M.MaxIterations = MaxIterations
        ' Model is copied through its own Clone rather than by plain assignment, so the copy does
        ' not depend on a field-by-field copy of that type.
        M.Model = Model.Clone
        M.MinBetaChange = MinBetaChange
        M.MuBar = MuBar
        M.N = N
        M.Nrows = Nrows
        M.Nobs = Nobs
        M.NumCXVars = NumCXVars
        M.NumECnts = NumECnts
        M.NumFreqs = NumFreqs
        M.NumNXVars = NumNXVars
        M.NumRows = NumRows
        M.NumTVars = NumTVars
        M.NumVars = NumVars
        M.NX = NX
        M.Pearson = Pearson
        M.Phi = Phi
        M.PhiFlag = PhiFlag
        M.PhiFac = PhiFac
        M.R2 = R2
        M.ResType = ResType
        ' Storage likewise goes through its own Clone.
        M.Storage = Storage.Clone
        M.SkipChars = SkipChars
        M.SSType = SSType
        M.SSMaxVars = SSMaxVars
        M.SSMaxR2 = SSMaxR2
        M.SumLogGammaY1 = SumLogGammaY1
        M.SumT = SumT
        M.SumWeights = SumWeights
        M.SumY = SumY
        M.SumYLnT = SumYLnT
        M.SumYLnY = SumYLnY
        M.TName = TName
        M.TPos = TPos
        M.TVarNo = TVarNo
        M.YName = YName
        M.YPos = YPos
        M.YVarNo = YVarNo
        M.ZAlpha = ZAlpha
        ' Arrays are reference types, so a plain field copy would leave both structures sharing
        ' one array. Each is cloned on its own, and an array that is Nothing stays Nothing in the
        ' copy instead of throwing. Array Clone makes a shallow copy, which is enough here because
        ' Integer, Double and String elements cannot be changed in place.
        If ECnt IsNot Nothing Then M.ECnt = ECnt.Clone()
        If Collab IsNot Nothing Then M.Collab = Collab.Clone()
        If XIndices IsNot Nothing Then M.XIndices = XIndices.Clone()
        If Status IsNot Nothing Then M.Status = Status.Clone()
        Return M
    End Function
#End Region
End Structure

''' <summary>
''' One record per step of subset selection. Varin and VarOut give the variable entering and
''' leaving, and MX and NumTerms give the model size after that step.
''' </summary>
<Serializable()> _
Friend Structure NBSSDetType
    Implements ICloneable

#Region "Interface"
    ''' <summary>
    ''' All fields are value types, so this copy matches a plain assignment of the structure. It is
    ''' still field by field, so any new field must be added here too.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Dim M As New NBSSDetType
        M.Action = Action
        M.AIC1 = AIC1
        M.AICn = AICn
        M.Deviance = Deviance
        M.Varin = Varin
        M.VarOut = VarOut
        M.LogLike = LogLike
        M.MX = MX
        M.NumTerms = NumTerms
        M.R2 = R2
        Return M
    End Function
#End Region

#Region "Public Variables"
    Public Varin As Integer  ' Index of variable to enter.
    Public VarOut As Integer ' Index of Variable to leave.
    Public Action As Integer ' Action taken.
    Public MX As Integer ' Number of independent variables present in the model.
    Public LogLike As Double ' Log Likelihood
    Public Deviance As Double ' Deviance Chi Square
    Public R2 As Double ' MacFadden Pseudo-R2 value.
    Public AIC1 As Double ' Akaike's Information Criterion for the final model.
    Public AICn As Double ' Akaike's Information Criterion for the final model.
    Public NumTerms As Integer ' The number of parameters including the intercept
#End Region

End Structure

''' <summary>
''' Holds the final subset chosen by selection. NumXs counts the independent variables in it, while
''' NumTerms also counts the intercept.
''' </summary>
<Serializable()> _
Friend Structure NBSSSumType
    Implements ICloneable

#Region "Interface"
    Friend Function Clone() As Object Implements ICloneable.Clone
        Dim M As New NBSSSumType
        ' The XIndices array is cloned so that changing the copy's subset list leaves the original
        ' untouched. If it is Nothing, the copy keeps Nothing.
        If XIndices IsNot Nothing Then M.XIndices = XIndices.Clone()
        M.AIC1 = AIC1
        M.AICn = AICn
        M.Deviance = Deviance
        M.LogLike = LogLike
        M.NumTerms = NumTerms
        M.NumXs = NumXs
        M.R2 = R2
        Return M
    End Function
#End Region

#Region "Public Variables"
    Public XIndices() As Integer ' The variables in the final subset.
    Public R2 As Double ' MacFadden Pseudo-R2 value.
    Public Deviance As Double '  Deviance Chi Square
    Public LogLike As Double ' Log Likelihood
    Public AIC1 As Double ' Akaike's Information Criterion for the final model.
    Public AICn As Double ' Akaike's Information Criterion for the final model.
    Public NumXs As Integer ' The number of independent variables in the final model.
    Public NumTerms As Integer ' The number of parameters including the intercept
#End Region

End Structure
End Namespace
