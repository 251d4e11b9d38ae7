' Holds the per-instance state of SectionModel: text, double and integer scalars, factor and
' data-set record arrays, numeric matrices and vectors, name and index arrays, and report and
' print formatting structures, with no code here that reads or writes them.
Namespace Reporting
    Partial Friend NotInheritable Class SectionModel
        ''' <summary>
        ''' Scalar fields keep their language defaults until assigned, so a String reads as Nothing,
        ''' a Double as 0.0 and an Integer as 0 rather than raising an error.
        ''' </summary>
        Private text1 As String
        Private value1 As Double
        Private value2 As Double
        Private value3 As Double
        Private text2 As String
        Private text3 As String
        Private text4 As String
        Private text5 As String
        Private count1 As Integer
        Private count2 As Integer
        Private count3 As Integer
        Private value4 As Double
        Private value5 As Double
        Private count4 As Integer
        Private count5 As Integer
        Private count6 As Integer
        Private value6 As Double
        Private count7 As Integer
        Private ErrorSink As Integer
        Private count8 As Integer
        Private value7 As Double
        Private value8 As Double
        Private Sign2 As Integer
        Private count9 As Integer
        Private count10 As Integer
        Private count11 As Integer
        Private text6 As String
        Private SkipFlag As Integer
        Private Identifier As Integer
        Private count12 As Integer
        Private Cohorts As Integer
        Private count13 As Integer
        Private count14 As Integer
        Private count15 As Integer
        Private text7 As String
        Private count16 As Integer
        Private count17 As Integer
        Private CodeIndex As Integer
        Private count18 As Integer
        Private value9 As Double
        Private count19 As Integer
        Private value10 As Double
        Private text8 As String
        ''' <summary>
        ''' Iterations is a Double, unlike the Integer counters, so it can hold fractional values
        ''' and counts above the Integer limit of 2,147,483,647.
        ''' </summary>
        Private Iterations As Double
        Private text9 As String
        Private value11 As Double
        ''' <summary>
        ''' Seed is stored as a String, so any arithmetic use needs an explicit conversion, which
        ''' fails on text that is not numeric.
        ''' </summary>
        Private Seed As String
        Private text10 As String
        Private count20 As Integer
        Private count21 As Integer
        Private count22 As Integer
        Private count23 As Integer
        Private count24 As Integer
        Private count25 As Integer
        Private count26 As Integer
        Private count27 As Integer
        Private count28 As Integer
        Private IsComputed As Integer
        Private count29 As Integer
        Private count30 As Integer
        Private count31 As Integer
        Private ReportSection As ReportTypes.HeType
        ''' <summary>
        ''' Arrays declared with empty parentheses, such as these factor arrays, get no storage and
        ''' stay Nothing until code allocates them with ReDim or assigns an array, so indexing one
        ''' before that throws NullReferenceException.
        ''' </summary>
        Private Descriptors() As Factors.FactorType
        Private factors1() As Factors.FactorType
        Private factors2() As Factors.FactorType
        Private factors3() As Factors.FactorType
        Private factors4() As Factors.FactorType
        Private factors5() As Factors.FactorType
        Private factors6() As Factors.FactorType
        ''' <summary>
        ''' cellGrid is a two-dimensional Object array, so each cell can hold a value of a different
        ''' type, with numbers boxed on the way in.
        ''' </summary>
        Private cellGrid(,) As Object
        Private TslsModelState() As StudyData.DataSetRecord
        Private AnalysisState2() As StudyData.DataSetRecord
        Private records1() As StudyData.DataSetRecord
        Private records2() As StudyData.DataSetRecord
        Private sumLog As StudyData.StudyParameters
        Private modelSettings As StudyData.ModelSettings
        ''' <summary>
        ''' Two-dimensional Double arrays such as this one are addressed by two indexes and, being
        ''' unsized, stay Nothing until allocated.
        ''' </summary>
        Private matrix1(,) As Double
        Private names1() As String
        Private names2() As String
        Private names3() As String
        Private names4() As String
        Private names5() As String
        Private names6() As String
        Private names7() As String
        Private indexes1() As Integer
        Private indexes2() As Integer
        Private indexes3() As Integer
        Private indexes4() As Integer
        Private matrix2(,) As Double
        Private matrix3(,) As Double
        Private vector1() As Double
        Private vector2() As Double
        Private matrix4(,) As Double
        Private matrix5(,) As Double
        Private vector3() As Double
        Private matrix6(,) As Double
        Private matrix7(,) As Double
        Private matrix8(,) As Double
        Private vector4() As Double
        Private matrix9(,) As Double
        Private matrix10(,) As Double
        Private vector5() As Double
        Private matrix11(,) As Double
        Private matrix12(,) As Double
        Private vector6() As Double
        Private vector7() As Double
        Private vector8() As Double
        Private names8() As String
        Private names9() As String
        Private names10() As String
        Private names11() As String
        Private vector9() As Double
        Private vector10() As Double
        Private indexes5() As Integer
        Private indexes6() As Integer
        Private indexes7() As Integer
        Private indexGrid(,) As Integer
        Private indexes8() As Integer
        Private indexes9() As Integer
        Private indexes10() As Integer
        Private indexes11() As Integer
        Private indexes12() As Integer
        Private indexes13() As Integer
        Private outputRecord As PrintRecords.OutputRecord
        Private TableOptions As MatrixPrinter.MatPrintType
        ''' <summary>
        ''' sectionLists(1) is a fixed array of two elements, indexes 0 and 1, allocated with the
        ''' instance, so index 2 throws IndexOutOfRangeException.
        ''' </summary>
        Private sectionLists(1) As ReportTypes.SectionListType
        Private VariableInfos() As DataTypes.ValueType
        ''' <summary>
        ''' StyleSlots(12) holds 13 elements, indexes 0 through 12, because a Visual Basic bound
        ''' gives the upper index rather than the element count.
        ''' </summary>
        Private StyleSlots(12) As ReportTypes.RulerType
        Private VariableInfo As ReportTypes.BreakParmType
        Private LabelTable() As String
        Private RawValues() As Object
        Private cellValues() As Object
        Private OptionTable() As ReportTypes.CellRecord
        ''' <summary>
        ''' AnalysisPanel holds a reference to a PanelFrm and is Nothing until assigned, so any use
        ''' of it before assignment must check for that.
        ''' </summary>
        Private AnalysisPanel As FENBEFEN.PanelFrm
        Private matrix13(,) As Double
        Private matrix14(,) As Double
    End Class
End Namespace
