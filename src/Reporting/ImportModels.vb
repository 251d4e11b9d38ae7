Namespace Reporting
''' <summary>
''' Records and codes of data import, filters and variable properties.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class ImportModels

    ''' <summary>
    ''' The column properties CellWriter reads and writes for a variable; each value is the
    ''' property's row on the variable sheet (names in row 0 and notes in row 7, as the undo
    ''' actions save them; value labels in row 4, as the import reads them).
    ''' </summary>
    Public Enum ChartColumnCodes
        Name = 0
        Label3 = 1
        Type2 = 2
        FormatDefinition = 3
        Labels = 4
        ConfigKey = 5
        Filter = 6
        Notes = 7
        AdvancedFilter = 8
        SaveTempFilter = 9
    End Enum

    ''' <summary>
    ''' How the parts of a condition combine: a single part, all parts, or any part.
    ''' </summary>
    Public Enum CombineMode
        Single2 = 0
        Intersect = 1
        Union = 2
    End Enum

    ''' <summary>
    ''' How ConditionToString writes a condition.
    ''' </summary>
    Public Enum ConditionFormat
        Standard = 0
        Aligned = 1
        ValuesOnly = 2
        Compact = 3
        NoVarName = 4
    End Enum

    ''' <summary>
    ''' A condition on a list of values, on a range, or a typed statement. New conditions are List.
    ''' </summary>
    Public Enum ConditionKind
        List = 0
        Range = 1
        Advanced = 2
    End Enum

    ''' <summary>
    ''' Part of a data sheet.
    ''' </summary>
    Public Enum DataKind
        Header = 0
        Grid = 1
        Footer = 2
    End Enum

    Public Enum FileSelection
        All = 0
        Selected = 1
        Custom = 2
    End Enum

    ''' <summary>
    ''' Comparison of a filter condition. Filter files store the numbers.
    ''' </summary>
    Public Enum LogicOperator
        None = 0
        Equal = 1
        NotEqual2 = 2
        LessThan2 = 3
        GreaterThan2 = 4
        LessOrEqual = 5
        GreaterOrEqual = 6
        Include = 7
    End Enum

    Public Enum RangeOrientation
        LabelFirst = 0
        LabelLast = 1
    End Enum

    Public Enum SelectionMode2
        ByRows = 0
        ByColumns = 1
    End Enum

    Public Enum SelectionState
        DataSheet = 0
        OutputGrid = 1
    End Enum

    Public Enum Sequence
        RowMajor = 0
        ColumnMajor = 1
    End Enum

    Public Enum TransformKinds
        Transformed = 0
    End Enum

    Public Enum ValueLabelSource
        Inline = 0
        List = 1
        File = 2
    End Enum

    ''' <summary>
    ''' One parsed term of a filter expression.
    ''' </summary>
    <Serializable()> Public Structure ConditionEntry
        Dim CombineType As CombineMode
        Dim Kind As ConditionKind
        Dim Logics() As LogicOperator
        Dim ValueCount As Integer
        Dim Values() As String
    End Structure

    ''' <summary>
    ''' One condition written to a temporary filter file. Value is the cell value as the sheet holds it.
    ''' </summary>
    <Serializable()> Public Structure FilterCondition
        Dim Column As Integer
        Dim Operation As Integer
        Dim Value As Object
    End Structure

    ''' <summary>
    ''' One condition of a data filter. All fields are values or strings, so Clone equals assignment.
    ''' </summary>
    <Serializable()> Public Structure FilterConditionType : Implements ICloneable
        Dim AdvancedString As String
        Dim ConditionComplete As Boolean
        Dim ConditionString As String
        Dim ConditionType As ConditionKind
        Dim HasError As Boolean
        Dim ListLogic As LogicOperator
        Dim ListValues As String
        Dim RangeCombineType As CombineMode
        Dim RangeLogic1 As LogicOperator
        Dim RangeLogic2 As LogicOperator
        Dim RangeValue1 As String
        Dim RangeValue2 As String
        Dim VarName As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' A data filter: its conditions, how they combine, and the typed statement. Clone copies the
    ''' condition array.
    ''' </summary>
    <Serializable()> Public Structure FilterType : Implements ICloneable
        Dim ConditionCombineType As CombineMode
        Dim Conditions() As FilterConditionType
        Dim HasError As Boolean
        Dim NumConditions As Integer
        Dim Statement As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As FilterType = Me
            If Conditions IsNot Nothing Then copy.Conditions = CType(Conditions.Clone, FilterConditionType())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Cell type of a numeric preview column: the number format it shows and its decimal places.
    ''' </summary>
    Public Class NumericCellType
        Implements FarPoint.Win.Spread.CellType.ICellType
        Public ReadOnly Format As String
        Public ReadOnly Decimals As Integer

        Public Sub New(ByVal format As String, ByVal decimals As Integer)
            Me.Format = format
            Me.Decimals = decimals
        End Sub
    End Class

    ''' <summary>
    ''' A named set of value labels.
    ''' </summary>
    <Serializable()> Public Structure ValueLabelListType : Implements ICloneable
        Dim Labels() As String
        Dim Name As String
        Dim NumValueLabels As Integer
        Dim Values() As String

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As ValueLabelListType = Me
            If Labels IsNot Nothing Then copy.Labels = CType(Labels.Clone, String())
            If Values IsNot Nothing Then copy.Values = CType(Values.Clone, String())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' The stored properties of one variable (column).
    ''' </summary>
    <Serializable()> Public Structure VarInfoType
        Dim AdvancedFilter As String
        Dim Filter As String
        Dim Format As String
        Dim Name As String
        Dim Note As String
        Dim Transform As String
        Dim ValueLabel As String
    End Structure

    ''' <summary>
    ''' The filter of a data sheet: whether it is on (Active) and defined, its conditions, the
    ''' parsed statement and the data it is evaluated on, the included and excluded row counts, and
    ''' the change and display flags the filter window keeps.
    ''' </summary>
    Public Class ViewStateInfo
        Public Active As Boolean
        Public HasFilter As Boolean
        Public Filter As FilterType
        Public ParseStates() As FormulaStateType
        ''' <summary>One slot from the start: the filter's commands read slot 0 before any statement is parsed.</summary>
        Public EvalData(0) As FormulaDataType
        Public IncludedCount As Integer
        Public ExcludedCount As Integer
        Public IsValid As Boolean
        Public FilterBuilt As Boolean
        Public FilterChanged As Boolean
        Public FilterBusy As Boolean
        Public HideFlaggedRows As Boolean
        Public IsDirty As Boolean
        Public WindowActivating As Boolean
    End Class

    ''' <summary>
    ''' A filter statement being parsed: its text, the parse position and error, the variable
    ''' numbers it names (VN, from 1 to NumVarNamesInMath) and the value of the last evaluation.
    ''' </summary>
    <Serializable()> Public Structure FormulaStateType
        Dim ErrorMessage As String
        Dim NumVarNamesInMath As Integer
        Dim PointerPos As Integer
        Dim Result As Object
        Dim Statement As String
        Dim VN() As Integer
    End Structure

    ''' <summary>
    ''' The data a filter statement is evaluated on: the variables read per row (VariableInfos, from
    ''' 1 to TNumUsedRows), the row count, the row being evaluated, and IStart 1 once it parsed.
    ''' </summary>
    <Serializable()> Public Structure FormulaDataType
        Dim ChunkSize As Integer
        Dim CurrentRow As Integer
        Dim IStart As Integer
        Dim RowCount As Integer
        Dim RowTotals As Integer
        Dim TNumUsedRows As Integer
        Dim VariableInfos() As DataTypes.ValueType
    End Structure

End Class
End Namespace
