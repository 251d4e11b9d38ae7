Namespace Reporting
''' <summary>
''' Records of the two-by-two and rate table analyses.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Tables

    ''' <summary>
    ''' A two-by-two table analysis: its break variables, layout settings and messages.
    ''' </summary>
    <Serializable()> Public Structure CrossTab22Type
        Dim Bp() As ReportTypes.BreakParmType
        Dim Break() As Factors.FactorType
        Dim BreakCounts() As Double
        Dim BreakLabels() As String
        Dim BreakRows() As Integer
        Dim BreakValues() As String
        Dim ByCvars() As Factors.FactorType
        Dim ByRvars() As Factors.FactorType
        Dim ColumnJustifyType As Integer
        Dim ColumnWidthType As Integer
        Dim ColVar As Integer
        Dim ColVarString As String
        Dim CustomColumnWidthString As String
        Dim DFmt() As String
        Dim ErrorFlag As Integer
        Dim FormError As String
        Dim InputType As Integer
        Dim NumBreakVars As Integer
        Dim NumColLevels As Integer
        Dim NumRowLevels As Integer
        Dim RowJustification As Integer
        Dim RowVar As Integer
        Dim RowVarString As String
        Dim SectionAddLong As String
        Dim SectionAddShort As String
        Dim ShowTables As Integer
        Dim SplitColumnHeadings As Integer
        Dim TablesDisplayed As Integer

        ''' <summary>
        ''' Returns the display settings to their defaults before a report sets them again, and gives
        ''' DFmt room for its entry 1 and Bp for the column (1) and row (2) settings.
        ''' </summary>
        Public Sub Reset()
            RowJustification = 0
            ShowTables = 0
            TablesDisplayed = 0
            ColumnJustifyType = 0
            ColumnWidthType = 0
            CustomColumnWidthString = ""
            SplitColumnHeadings = 0
            ReDim DFmt(1)
            ReDim Bp(2)
        End Sub

        Public Sub ClearTable()
            Reset()
        End Sub
    End Structure

    ''' <summary>
    ''' Settings of a descriptive tables report; the report keeps one but reads none of its parts.
    ''' </summary>
    <Serializable()> Public Class ReportConfig
    End Class

    ''' <summary>
    ''' Filters, date limits and rate settings of a rate summary.
    ''' </summary>
    <Serializable()> Public Structure TestOptions
        Dim Alpha As Double
        Dim CvAsPercent As Integer
        Dim DateFormat As String
        Dim DateVar As DataTypes.ValueType
        Dim ExposureAdjustment As Double
        Dim FilterValueCount As Integer
        Dim FilterValues() As String
        Dim FilterVar As DataTypes.ValueType
        Dim LowerDate As Double
        Dim LowerRate As Double
        Dim RateMultiplier As Double
        Dim ReferenceMonth As Double
        Dim UpperDate As Double
        Dim UpperRate As Double
        Dim UseLowerDate As Integer
        Dim UseLowerRate As Integer
        Dim UseUpperDate As Integer
        Dim UseUpperRate As Integer
    End Structure

End Class
End Namespace
