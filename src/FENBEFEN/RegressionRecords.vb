Namespace FENBEFEN

''' <summary>
''' One fitted sub-model of a geometric regression. Clone gives the copy its own arrays.
''' </summary>
<Serializable()> Friend Structure GeoSubModelType : Implements ICloneable
    Dim AIC1 As Double
    Dim AICn As Double
    Dim Beta() As Double
    Dim BetaNew() As Double
    Dim BIC_L As Double
    Dim BIC_Q As Double
    Dim BIC_R As Double
    Dim Deviance As Double
    Dim Grad() As Double
    Dim Hess(,) As Double
    Dim HessInv(,) As Double
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LLBest As Double
    Dim LogLike As Double
    Dim LogLike0 As Double
    Dim LogLikeMax As Double
    Dim NumActiveXs As Integer
    Dim PctDiffLL As Double
    Dim R2 As Double
    Dim SumLogFactorialY As Double

    Friend Function Clone() As Object Implements System.ICloneable.Clone
        Dim copy As GeoSubModelType = Me
        If IXD IsNot Nothing Then copy.IXD = CType(IXD.Clone, Integer())
        If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
        If BetaNew IsNot Nothing Then copy.BetaNew = CType(BetaNew.Clone, Double())
        If Grad IsNot Nothing Then copy.Grad = CType(Grad.Clone, Double())
        If Hess IsNot Nothing Then copy.Hess = CType(Hess.Clone, Double(,))
        If HessInv IsNot Nothing Then copy.HessInv = CType(HessInv.Clone, Double(,))
        Return copy
    End Function
End Structure

''' <summary>
''' One fitted sub-model of a negative binomial regression. Clone gives the copy its own arrays.
''' </summary>
<Serializable()> Friend Structure NBSubModelType : Implements ICloneable
    Dim AIC1 As Double
    Dim AICn As Double
    Dim Beta() As Double
    Dim BetaNew() As Double
    Dim BIC_L As Double
    Dim BIC_Q As Double
    Dim BIC_R As Double
    Dim Deviance As Double
    Dim Grad() As Double
    Dim Hess(,) As Double
    Dim HessInv(,) As Double
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LLBest As Double
    Dim LogLike As Double
    Dim LogLike0 As Double
    Dim LogLikeMax As Double
    Dim NumActiveXs As Integer
    Dim PctDiffLL As Double
    Dim R2 As Double
    Dim SumLogFactorialY As Double

    Friend Function Clone() As Object Implements System.ICloneable.Clone
        Dim copy As NBSubModelType = Me
        If IXD IsNot Nothing Then copy.IXD = CType(IXD.Clone, Integer())
        If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
        If BetaNew IsNot Nothing Then copy.BetaNew = CType(BetaNew.Clone, Double())
        If Grad IsNot Nothing Then copy.Grad = CType(Grad.Clone, Double())
        If Hess IsNot Nothing Then copy.Hess = CType(Hess.Clone, Double(,))
        If HessInv IsNot Nothing Then copy.HessInv = CType(HessInv.Clone, Double(,))
        Return copy
    End Function
End Structure

''' <summary>
''' One fitted sub-model of a Poisson regression. Clone gives the copy its own arrays.
''' </summary>
<Serializable()> Friend Structure PRSubModelType : Implements ICloneable
    Dim ActiveIndex() As Integer
    Dim Beta() As Double
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LLBest As Double
    Dim LogLike As Double
    Dim NumActiveXs As Integer
    Dim XXI(,) As Double

    Friend Function Clone() As Object Implements System.ICloneable.Clone
        Dim copy As PRSubModelType = Me
        If ActiveIndex IsNot Nothing Then copy.ActiveIndex = CType(ActiveIndex.Clone, Integer())
        If IXD IsNot Nothing Then copy.IXD = CType(IXD.Clone, Integer())
        If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double())
        If XXI IsNot Nothing Then copy.XXI = CType(XXI.Clone, Double(,))
        Return copy
    End Function
End Structure

''' <summary>
''' The fitted count or zero part of a zero-inflated negative binomial regression.
''' </summary>
<Serializable()> Friend Structure ZINBSubModelType
    Dim AIC1 As Double
    Dim AICn As Double
    Dim Beta() As Double
    Dim BetaNew() As Double
    Dim Grad() As Double
    Dim Hess(,) As Double
    Dim HessInv(,) As Double
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LogLike As Double
    Dim NumActiveXs As Integer
    Dim PctDiffLL As Double
    Dim SumLogFactorialY As Double
End Structure

''' <summary>
''' The fitted count or zero part of a zero-inflated Poisson regression.
''' </summary>
<Serializable()> Friend Structure ZIPSubModelType
    Dim AIC1 As Double
    Dim AICn As Double
    Dim Beta() As Double
    Dim BetaNew() As Double
    Dim Grad() As Double
    Dim Hess(,) As Double
    Dim HessInv(,) As Double
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LogLike As Double
    Dim NumActiveXs As Integer
    Dim PctDiffLL As Double
    Dim SumLogFactorialY As Double
End Structure

''' <summary>
''' Data summary and settings of a zero-inflated negative binomial regression. Mdl(0) is the
''' count model and Mdl(1) the zero model.
''' </summary>
<Serializable()> Friend Structure ZINBRegSumType
    Dim Alpha As Double
    Dim AlphaDisp As Double
    Dim AlphaDispFlag As Integer
    Dim CcStr As String
    Dim DevP As Double
    Dim ECnt() As Double
    Dim Exposure As Double
    Dim FormError As String
    Dim Hierarchical As Integer
    Dim LogLike0 As Double
    Dim LogLikeMax As Double
    Dim MaxIterations As Double
    Dim Mdl() As Reporting.CategoryModels.MdlModelType
    Dim MinBetaChange As Double
    Dim NumECnts As Integer
    Dim NX As Integer
    Dim PcntZero As Double
    Dim Pearson As Double
    Dim PhiFlag As Integer
    Dim ResType As Integer
    Dim SkipChars As Integer
    Dim SSMaxR2 As Double
    Dim SSMaxVars As Integer
    Dim SSType As Integer
    Dim ZAlpha As Double
End Structure

''' <summary>
''' Data summary and settings of a zero-inflated Poisson regression. Mdl(ZIPModels.ModelCounting)
''' is the count model and Mdl(ZIPModels.ModelZeroProcess) the zero model.
''' </summary>
<Serializable()> Friend Structure ZIPRegSumType
    Dim Alpha As Double
    Dim CcStr As String
    Dim DevP As Double
    Dim ECnt() As Double
    Dim Exposure As Double
    Dim FormError As String
    Dim Hierarchical As Integer
    Dim LogLike0 As Double
    Dim LogLikeMax As Double
    Dim MaxIterations As Double
    Dim Mdl() As Reporting.CategoryModels.MdlModelType
    Dim MinBetaChange As Double
    Dim NumECnts As Integer
    Dim NX As Integer
    Dim PcntZero As Double
    Dim Pearson As Double
    Dim PhiFlag As Integer
    Dim ResType As Integer
    Dim SkipChars As Integer
    Dim SSMaxR2 As Double
    Dim SSMaxVars As Integer
    Dim SSType As Integer
    Dim ZAlpha As Double
End Structure

''' <summary>
''' One step of a zero-inflated negative binomial subset search, like GeoSSDetType.
''' </summary>
<Serializable()> Friend Structure ZINBSSDetType
    Dim Action As Integer
    Dim LogLike As Double
    Dim MX As Integer
    Dim NumTerms As Integer
    Dim Varin As Integer
    Dim VarOut As Integer
End Structure

''' <summary>
''' Best model of one size in a zero-inflated negative binomial subset search.
''' </summary>
<Serializable()> Friend Structure ZINBSSSumType
    Dim LogLike As Double
    Dim NumXs As Integer
End Structure

''' <summary>
''' One step of a zero-inflated Poisson subset search, like GeoSSDetType.
''' </summary>
<Serializable()> Friend Structure ZIPSSDetType
    Dim Action As Integer
    Dim LogLike As Double
    Dim MX As Integer
    Dim NumTerms As Integer
    Dim Varin As Integer
    Dim VarOut As Integer
End Structure

''' <summary>
''' Best model of one size in a zero-inflated Poisson subset search.
''' </summary>
<Serializable()> Friend Structure ZIPSSSumType
    Dim LogLike As Double
    Dim NumXs As Integer
End Structure

''' <summary>
''' Index of each part in the Mdl array of ZIPRegSumType.
''' </summary>
Friend Enum ZIPModels
    ModelCounting = 0
    ModelZeroProcess = 1
End Enum

End Namespace
