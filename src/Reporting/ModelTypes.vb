Namespace Reporting
''' <summary>
''' Records of the logistic and comparison models.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class ModelTypes

    ''' <summary>
    ''' One attribute of a comparison: the variable it reads, the rule and the values found for it.
    ''' </summary>
    <Serializable()> Public Structure AttributeInfo
        Dim AdjType As Integer
        Dim AdjValue As Double
        Dim Amount As Double
        Dim Caption As String
        Dim Count As Integer
        Dim CriteriaCount As Integer
        Dim CriteriaLabels(,) As String
        Dim CriteriaValues(,) As Double
        Dim Description As String
        Dim FootNote As Integer
        Dim FormatIndex As Integer
        Dim Input1 As Double
        Dim Input2 As Double
        Dim Input3 As Double
        Dim IsList As Integer
        Dim Item As Double
        Dim ItemCount As Integer
        Dim Label As String
        Dim Name As String
        Dim NumericValues As Double
        Dim NumValues As Integer
        Dim PercentLabel As String
        Dim Spec As String
        Dim StdDev As Double
        Dim StepSize As Double
        Dim strValues(,) As String
        Dim ThirdRowValues As Double
        Dim TotalValues As Double
        Dim Value As Double
        Dim ValueIndex As Integer
        Dim ValueKind As Integer
        Dim Values(,) As Double
        Dim VariableNumber As Integer
        Dim VarNo As Integer
        Dim Weight As Double
        Dim XValue As Double
        Dim YValue As Double
        Dim ZValue As Double
    End Structure

    ''' <summary>
    ''' Values of one compared record.
    ''' </summary>
    <Serializable()> Public Structure CompDataType
        Dim X() As Double
    End Structure

    ''' <summary>
    ''' One comparable record: its values, adjustments and distances to the subject.
    ''' </summary>
    <Serializable()> Public Structure CompDataType2
        Dim AbsDollarAdj As Double
        Dim Adj() As Double
        Dim Days As Double
        Dim DistanceEucl As Double
        Dim DistanceMink As Double
        Dim Label() As String
        Dim Months As Integer
        Dim OrderLabel As String
        Dim Row As Integer
        Dim SalePrice As Double
        Dim SalePriceAdj() As Double
        Dim X() As Double
        Dim XSim() As Double
    End Structure

    ''' <summary>
    ''' One fitted multinomial logistic sub-model. Clone gives the copy its own arrays.
    ''' </summary>
    <Serializable()> Public Structure MLSubModelType : Implements ICloneable
        Dim ActiveIndex() As Integer
        Dim Beta(,) As Double
        Dim Classified(,) As Double
        Dim ConEps As Double
        Dim CSeparation As Integer
        Dim Deviance As Double
        Dim DimHess As Integer
        Dim Hessian(,) As Double
        Dim IError As Integer
        Dim IH() As Integer
        Dim Iterations As Integer
        Dim IXD() As Integer
        Dim LLBest As Double
        Dim LogLike As Double
        Dim LogLikeSat As Double
        Dim Message As String
        Dim Model As String
        Dim NumActiveXs As Integer
        Dim NumBs As Integer
        Dim QSeparation As Integer
        Dim r() As Double
        Dim SaveBeta As Integer
        Dim SaveHessian As Integer
        Dim SavePred As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As MLSubModelType = Me
            If IXD IsNot Nothing Then copy.IXD = CType(IXD.Clone, Integer())
            If Classified IsNot Nothing Then copy.Classified = CType(Classified.Clone, Double(,))
            If ActiveIndex IsNot Nothing Then copy.ActiveIndex = CType(ActiveIndex.Clone, Integer())
            If Beta IsNot Nothing Then copy.Beta = CType(Beta.Clone, Double(,))
            If r IsNot Nothing Then copy.r = CType(r.Clone, Double())
            If Hessian IsNot Nothing Then copy.Hessian = CType(Hessian.Clone, Double(,))
            If IH IsNot Nothing Then copy.IH = CType(IH.Clone, Integer())
            Return copy
        End Function
    End Structure

End Class
End Namespace
