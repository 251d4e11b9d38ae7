Namespace Reporting
Partial Module DataTypes

    ''' <summary>
    ''' The list separator (the comma that value lists, saved templates and comma-delimited files
    ''' use; commas and semicolons typed in a list are turned into it), and the separator between
    ''' the conditions of a filter statement.
    ''' </summary>
    Public Const InteractionSymbol As String = ","
    Public Const TermSeparator As String = ";"

    ''' <summary>
    ''' One variable reference or cell value: the column (VarNo), the row, how the value is stored and
    ''' whether it is missing. Missing holds the variable's missing-value codes, text or numbers, from
    ''' index 1 to NumMissing.
    ''' </summary>
    <Serializable()> Public Structure ValueType : Implements ICloneable
        Public addconstant As Double
        Public DataType As DataKind
        Public Format As String
        Public formatflag As Integer
        Public GVS As GroupValueSpan
        Public InternalType As Integer
        Public IsMissing As Boolean
        Public Missing() As Object
        Public NumMissing As Integer
        Public powertrans As Integer
        Public Row As Integer
        Public Value As Object
        ''' <summary>Role of the variable in a two-stage model: 1 response, 2 intercept, 3 exogenous, 4 endogenous, 5 instrument.</summary>
        Public VarId As Integer
        Public VarNo As Integer

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As ValueType = Me
            If Missing IsNot Nothing Then copy.Missing = CType(Missing.Clone(), Object())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Smallest and largest value of a variable within a group.
    ''' </summary>
    Public Structure GroupValueSpan
        Public maximum As Double
        Public minimum As Double
    End Structure

    ''' <summary>
    ''' Kind of data in a column. Import previews code a column as this value plus 10, so cell type
    ''' 11 is Boolean; the preview's type combo lists the kinds in this order.
    ''' </summary>
    Public Enum DataKind
        Number = 0
        [Boolean] = 1
        Date2 = 2
        Text = 3
        Mixed = 4
        Unknown = 5
    End Enum

    ''' <summary>
    ''' Column type of an import preview: the DataKind value plus 10.
    ''' </summary>
    Public Enum VarDataType
        Number = 10
        [Boolean] = 11
    End Enum

    ''' <summary>
    ''' Column type read from a text layout: the DataKind value plus 10, as in VarDataType.
    ''' </summary>
    Public Enum VariableKind
        Number = 10
        [Boolean] = 11
    End Enum

    ''' <summary>
    ''' File formats the data import reads.
    ''' </summary>
    Public Enum _FileList
        RENLEVO_8 = 0
        RenlevoSheet = 1
        RenlevoCompressedSheet = 2
        ASCII_Delimited = 3
        ASCII_CSV = 4
        ASCII_Fixed = 5
        Excel_XLS = 6
        Excel_XLSX = 7
        Lotus123 = 8
        Quattro = 9
    End Enum

    ''' <summary>
    ''' Cell type of the import preview's number columns: text typed into them is read as a
    ''' number, shown with Format. Callers pass 0 as Decimals.
    ''' </summary>
    Public Class ColumnCellType : Implements FarPoint.Win.Spread.CellType.ICellType
        Public ReadOnly Format As String
        Public ReadOnly Decimals As Integer

        Public Sub New(ByVal format As String, ByVal decimals As Integer)
            Me.Format = format
            Me.Decimals = decimals
        End Sub
    End Class

    ''' <summary>
    ''' How the panel grids mark their active cell: the standard look, and the looks while a grid
    ''' has and lacks the focus.
    ''' </summary>
    Public ReadOnly FocusRenderer As New FarPoint.Win.Spread.FocusIndicatorRenderer()
    Public ReadOnly ActiveFocusRenderer As New FarPoint.Win.Spread.FocusIndicatorRenderer()
    Public ReadOnly InactiveFocusRenderer As New FarPoint.Win.Spread.FocusIndicatorRenderer()

End Module
End Namespace
