' Declares three serializable structures of counts, names, positions and statistics, each
' implementing ICloneable so that a caller can get an independent copy boxed as Object and cast it
' back to the structure type. Assigning a structure copies its value fields but only the
' references of its array members, so each Clone duplicates those arrays. The first structure also
' duplicates its Model and Storage members through their own Clone methods. Edits to a copy made
' this way then leave the original's arrays untouched.
Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Drawing.Printing
Imports TXTextControl
Namespace FENBEFEN
''' <summary>
''' Marked Serializable so the .NET formatters can write out the whole record, including its arrays
''' and the nested Model, NumRows and Storage values; each of those member types must itself be
''' serializable for that to succeed.
''' </summary>
<Serializable()> Structure GeoRegSumType : Implements ICloneable
	Dim Alpha As Double
	Dim AlphaDisp As Double
	Dim AlphaDispFlag As Integer
	Dim CcStr As String
    Dim Collab As String()
    Dim DevP As Double
	Dim Exposure As Double
	Dim ECnt() As Double
    Dim FormError As String
    Dim FName As String
    Dim FPos As Integer
    Dim FVarNo As Integer
    Dim Hierarchical As Integer
    Dim Iterations As Integer
    Dim IXD() As Integer
    Dim LogLike0 As Double
    Dim LogLikeMax As Double
    Dim LogLike As Double
    Dim MaxCon As Double
    Dim MaxIterations As Double
    Dim Model As Reporting.CategoryModels.MdlModelType
    Dim MinBetaChange As Double
    Dim MuBar As Double
    Dim N As Integer
    Dim Nrows As Integer
    Dim Nobs As Double
    Dim NumCXVars As Integer
    Dim NumECnts As Integer
    Dim NumFreqs As Integer
    Dim NumNXVars As Integer
    Dim NumRows As Reporting.CategoryModels.MLCountType
	Dim NumTVars As Integer
	Dim NumVars As Integer
    Dim NX As Integer
    Dim Pearson As Double
    Dim Phi As Double
    Dim PhiFlag As Integer
    Dim PhiFac As Double
    Dim R2 As Double
    Dim ResType As Integer
    Dim Storage As Reporting.SectionVariable.StorageType
    Dim SkipChars As Integer
    Dim SSType As Integer
    Dim SSMaxVars As Integer
    Dim SSMaxR2 As Double
    Dim Status As Integer()
    Dim SumLogGammaY1 As Double
    Dim SumT As Double
    Dim SumWeights As Double
    Dim SumY As Double
    Dim SumYLnT As Double
    Dim SumYLnY As Double
    Dim TName As String
    Dim TPos As Integer
    Dim TVarNo As Integer
    Dim YName As String
    Dim YPos As Integer
    Dim YVarNo As Integer
    Dim ZAlpha As Double

    ''' <summary>
    ''' The method is Friend, but any caller can still reach it through the ICloneable interface. It
    ''' builds a fresh record field by field rather than returning Me, because a boxed copy of Me
    ''' would still share every array with the original.
    ''' </summary>
    Friend Function Clone() As Object Implements System.ICloneable.Clone
        Dim gStruct As New GeoRegSumType
        gStruct.Alpha = Alpha
        gStruct.AlphaDisp = AlphaDisp
        gStruct.AlphaDispFlag = AlphaDispFlag
        gStruct.CcStr = CcStr
        gStruct.DevP = DevP
        gStruct.Exposure = Exposure
        gStruct.FormError = FormError
        gStruct.FName = FName
        gStruct.FPos = FPos
        gStruct.FVarNo = FVarNo
        gStruct.Hierarchical = Hierarchical
        gStruct.Iterations = Iterations
        gStruct.LogLike0 = LogLike0
		gStruct.LogLikeMax = LogLikeMax
        gStruct.LogLike = LogLike
        gStruct.MaxCon = MaxCon
        gStruct.MaxIterations = MaxIterations
        ' Model is duplicated through its own Clone and cast back rather than assigned, so the
        ' copy does not share it with the original; Storage is handled the same way below.
        gStruct.Model = CType(Model.Clone, Reporting.CategoryModels.MdlModelType)
        gStruct.MinBetaChange = MinBetaChange
        gStruct.MuBar = MuBar
		gStruct.N = N
        gStruct.Nrows = Nrows
        gStruct.Nobs = Nobs
        gStruct.NumCXVars = NumCXVars
        gStruct.NumECnts = NumECnts
        gStruct.NumFreqs = NumFreqs
        gStruct.NumNXVars = NumNXVars
        gStruct.NumRows = NumRows
		gStruct.NumTVars = NumTVars
        gStruct.NumVars = NumVars
        gStruct.NX = NX
        gStruct.Pearson = Pearson
        gStruct.Phi = Phi
        gStruct.PhiFlag = PhiFlag
        gStruct.PhiFac = PhiFac
        gStruct.R2 = R2
        gStruct.ResType = ResType
        gStruct.Storage = CType(Storage.Clone, Reporting.SectionVariable.StorageType)
        gStruct.SkipChars = SkipChars
        gStruct.SSType = SSType
        gStruct.SSMaxVars = SSMaxVars
        gStruct.SSMaxR2 = SSMaxR2
        gStruct.SumLogGammaY1 = SumLogGammaY1
        gStruct.SumT = SumT
        gStruct.SumWeights = SumWeights
        gStruct.SumY = SumY
        gStruct.SumYLnT = SumYLnT
        gStruct.SumYLnY = SumYLnY
        gStruct.TName = TName
        gStruct.TPos = TPos
        gStruct.TVarNo = TVarNo
        gStruct.YName = YName
        gStruct.YPos = YPos
        gStruct.YVarNo = YVarNo
        gStruct.ZAlpha = ZAlpha

        ' Array.Clone makes a shallow copy. For the Double and Integer arrays that is a full copy
        ' of the values. For Collab, the new array holds the same String references, and strings
        ' cannot be altered in place. An array that is Nothing stays Nothing in the copy rather
        ' than becoming an empty array.
        If ECnt IsNot Nothing Then gStruct.ECnt = CType(ECnt.Clone, Double())
        If Collab IsNot Nothing Then gStruct.Collab = CType(Collab.Clone, String())
        If IXD IsNot Nothing Then gStruct.IXD = CType(IXD.Clone, Integer())
        If Status IsNot Nothing Then gStruct.Status = CType(Status.Clone, Integer())
        Return gStruct
    End Function

End Structure

<Serializable()> Structure GeoSSDetType : Implements ICloneable
  Dim Action As Integer
  Dim AIC1 As Double
  Dim AICn As Double
  Dim Deviance As Double
  Dim Varin As Integer
  Dim VarOut As Integer
  Dim LogLike As Double
  Dim MX As Integer
  Dim NumTerms As Integer
  Dim R2 As Double

  ''' <summary>
  ''' Every field here is a value type, so copying each one gives a fully independent record. The
  ''' local needs no New, because a structure variable starts out holding default values for all of
  ''' its fields.
  ''' </summary>
  Friend Function Clone() As Object Implements System.ICloneable.Clone
    Dim gStruct As GeoSSDetType
    gStruct.Action = Action
    gStruct.AIC1 = AIC1
    gStruct.AICn = AICn
    gStruct.Deviance = Deviance
    gStruct.Varin = Varin
    gStruct.VarOut = VarOut
    gStruct.LogLike = LogLike
    gStruct.MX = MX
    gStruct.NumTerms = NumTerms
    gStruct.R2 = R2
    Return gStruct
  End Function


End Structure
<Serializable()> Structure GeoSSSumType : Implements ICloneable
  Dim AIC1 As Double
  Dim AICn As Double
  Dim Deviance As Double
  Dim XIndices() As Integer
  Dim LogLike As Double
  Dim NumTerms As Integer
  Dim NumXs As Integer
  Dim R2 As Double

  Friend Function Clone() As Object Implements System.ICloneable.Clone
    Dim gStruct As New GeoSSSumType
    ' XIndices is the only reference-type field, so it is the only one duplicated. When it is
    ' Nothing, the copy keeps Nothing, so callers must still check for it before reading its
    ' length or elements.
    If XIndices IsNot Nothing Then gStruct.XIndices = CType(XIndices.Clone(), Integer())
    gStruct.AIC1 = AIC1
    gStruct.AICn = AICn
    gStruct.Deviance = Deviance
    gStruct.LogLike = LogLike
    gStruct.NumTerms = NumTerms
    gStruct.NumXs = NumXs
    gStruct.R2 = R2
    Return gStruct
  End Function

End Structure

End Namespace
