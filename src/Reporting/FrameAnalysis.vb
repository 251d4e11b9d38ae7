' Declares the private instance state of the FrameAnalysis class. It holds integer, real and
' string scalars, factor and data-set record arrays, numeric matrices and vectors, report-type
' tables and one panel reference. Every member of the class can read and write these fields, so
' each instance has one shared copy. No field has an initializer, so each starts at its .NET
' default: 0 for Integer, 0.0 for Double, and Nothing for String, Object, array and class
' references.
Namespace Reporting
Partial Friend NotInheritable Class FrameAnalysis

#Region " CS-Variables "
    ''' <summary>
    ''' These scalars read as 0, 0.0 or Nothing until a member of the class assigns them. The String
    ''' fields start as Nothing rather than holding any text.
    ''' </summary>
    Private textValue1 As String
    Private realValue1 As Double
    Private realValue2 As Double
    Private realValue3 As Double
    Private textValue2 As String
    Private textValue3 As String
    Private textValue4 As String
    Private textValue5 As String
    Private intValue1 As Integer
    Private intValue2 As Integer
    Private intValue3 As Integer
    Private intValue4 As Integer
    Private realValue4 As Double
    Private intValue5 As Integer
    Private intValue6 As Integer
    Private realValue5 As Double
    Private realValue6 As Double
    Private intValue7 As Integer
    Private textValue6 As String
    Private RegressionData As Integer
    Private intValue8 As Integer
    Private realValue7 As Double
    Private intValue9 As Integer
    Private intValue10 As Integer
    Private intValue11 As Integer
    Private CurrentRow As Integer
    Private intValue12 As Integer
    Private realValue8 As Double
    Private intValue13 As Integer
    Private ErrorSink As Integer
    Private realValue9 As Double
    Private realValue10 As Double
    Private intValue14 As Integer
    Private realValue11 As Double
    Private realValue12 As Double
    Private Sign2 As Integer
    Private intValue15 As Integer
    Private intValue16 As Integer
    Private intValue17 As Integer
    Private textValue7 As String
    Private SkipFlag As Integer
    Private intValue18 As Integer
    Private intValue19 As Integer
    Private intValue20 As Integer
    Private intValue21 As Integer
    Private intValue22 As Integer
    Private intValue23 As Integer
    Private textValue8 As String
    Private intValue24 As Integer
    Private intValue25 As Integer
    Private CodeIndex As Integer
    Private intValue26 As Integer
    Private realValue13 As Double
    Private intValue27 As Integer
    Private realValue14 As Double
    Private textValue9 As String
    Private realValue15 As Double
    Private textValue10 As String
    Private textValue11 As String
    Private intValue28 As Integer
    Private intValue29 As Integer
    Private intValue30 As Integer
    Private intValue31 As Integer
    Private intValue32 As Integer
    Private intValue33 As Integer
    Private intValue34 As Integer
    Private intValue35 As Integer
    Private intValue36 As Integer
    Private intValue37 As Integer
#End Region

#Region " CS-Types "
    Private ReportSection As ReportTypes.HeType
    ''' <summary>
    ''' An array declared with empty parentheses is Nothing until ReDim or an assignment gives it
    ''' bounds. Indexing it before then throws NullReferenceException.
    ''' </summary>
    Private Descriptors() As Factors.FactorType
    Private factorList1() As Factors.FactorType
    Private factorList2() As Factors.FactorType
    Private factorList3() As Factors.FactorType
    Private factorList4() As Factors.FactorType
    Private factorList5() As Factors.FactorType
    Private factorList6() As Factors.FactorType
    ''' <summary>
    ''' objectTable is two-dimensional with Object elements. Any value type stored in it is boxed
    ''' and has to be converted back to its own type when it is read.
    ''' </summary>
    Private objectTable(,) As Object
    Private dataSetRecords1() As StudyData.DataSetRecord
    Private AnalysisState2() As StudyData.DataSetRecord
    Private dataSetRecords2() As StudyData.DataSetRecord
    Private dataSetRecords3() As StudyData.DataSetRecord
    Private sumLog As StudyData.StudyParameters
#End Region

#Region " CS-Arrays "
    ''' <summary>
    ''' After ReDim m(r, c), a two-dimensional Double array has (r+1)*(c+1) cells, because VB upper
    ''' bounds are inclusive. For example, ReDim m(2, 3) gives 12 cells, indexed 0..2 by 0..3, each
    ''' starting at 0.0.
    ''' </summary>
    Private matrix1(,) As Double
    Private matrix2(,) As Double
    Private vector1() As Double
    Private intArray1() As Integer
    Private intMatrix1(,) As Integer
    Private textArray1() As String
    Private textArray2() As String
    Private textArray3() As String
    Private textArray4() As String
    Private textArray5() As String
    Private textArray6() As String
    Private textArray7() As String
    Private matrix3(,) As Double
    Private matrix4(,) As Double
    Private vector2() As Double
    Private vector3() As Double
    Private matrix5(,) As Double
    Private matrix6(,) As Double
    Private vector4() As Double
    Private matrix7(,) As Double
    Private matrix8(,) As Double
    Private matrix9(,) As Double
    Private vector5() As Double
    Private matrix10(,) As Double
    Private matrix11(,) As Double
    Private vector6() As Double
    Private matrix12(,) As Double
    Private matrix13(,) As Double
    Private vector7() As Double
    Private vector8() As Double
    Private textArray8() As String
    Private textArray9() As String
    Private vector9() As Double
    Private vector10() As Double
    Private intArray2() As Integer
    Private intArray3() As Integer
    Private intArray4() As Integer
    Private intArray5() As Integer
    Private VariableInfos() As DataTypes.ValueType
    Private VariableInfo As ReportTypes.BreakParmType
    Private LabelTable() As String
    Private RawValues() As Object
    Private cellValues() As Object
    ''' <summary>
    ''' StyleSlots is allocated with every instance. Its bound of 12 is inclusive, so it holds 13
    ''' elements indexed 0 to 12, each starting at its type's default value.
    ''' </summary>
    Private StyleSlots(12) As ReportTypes.RulerType
    ''' <summary>
    ''' sectionLists is also allocated at construction. Its bound of 1 gives two elements, at
    ''' indexes 0 and 1.
    ''' </summary>
    Private sectionLists(1) As ReportTypes.SectionListType
    Private intArray6() As Integer
    Private intArray7() As Integer
    Private intArray8() As Integer
    Private intArray9() As Integer
    Private OptionTable() As ReportTypes.CellRecord
#End Region

#Region " CS-Containers "
    ''' <summary>
    ''' The panel reference starts as Nothing and stays Nothing until a member assigns it.
    ''' </summary>
    Private AnalysisPanel As FENBEFEN.PanelFrm
#End Region

    ''' <summary>
    ''' These two matrices sit outside the regions but follow the same rule as the other unbounded
    ''' arrays. They are Nothing until given bounds.
    ''' </summary>
    Private matrix14(,) As Double
    Private matrix15(,) As Double

End Class
End Namespace
