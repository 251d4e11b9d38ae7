Namespace Reporting
''' <summary>
''' Records of data import and range editing.
''' Its types are always named through the container, so they stay out of the namespace where
''' other modules hold types of the same names.
''' </summary>
Partial Friend NotInheritable Class Variables

    ''' <summary>
    ''' What a clear-range action removes and how the result is laid out.
    ''' </summary>
    <Serializable()> Public Structure ClearRangeOptions
        Dim AddTotalColumn As Boolean
        Dim ColumnCount As Integer
        Dim FirstColumn As Integer
        Dim GroupCount As Integer
        Dim GroupVariables() As Integer
        Dim IncludeNames As Boolean
        Dim IncludeNotes As Boolean
        Dim ItemCount As Integer
        Dim Mode As ImportModels.SelectionMode2
        Dim Orientation As Integer
        Dim ResizeTarget As Boolean
        Dim ResultRowCount As Integer
        Dim SourceRowCount As Integer
        Dim SourceVariableCount As Integer
        Dim SourceVariables() As Integer
        Dim TargetSize As Integer
    End Structure

    ''' <summary>
    ''' One column of a file being imported.
    ''' </summary>
    <Serializable()> Public Structure ColumnDefinition
        Dim DataType As DataTypes.VariableKind
        Dim Description As String
        Dim Format As String
        Dim Name As String
    End Structure

    ''' <summary>
    ''' The file an import reads and the choices made for it. Clone gives the copy its own arrays.
    ''' </summary>
    <Serializable()> Public Structure FileInfoType : Implements ICloneable
        Dim CustomEncoding As String
        Dim Delimiter As String
        Dim FixedTextFileFormat As String
        Dim HasSheets As Boolean
        Dim HasTables As Boolean
        Dim ImportListString As String
        Dim ImportVar() As Integer
        Dim LinesPerObs As Integer
        Dim Name() As String
        Dim NeedsEncoding As Boolean
        Dim NumEncodingErrors As Integer
        Dim NumSpecialDataTypes As Integer
        Dim NumTablesImported As Integer
        Dim NumVarsToImport As Integer
        Dim SDTDataType() As DataTypes.DataKind
        Dim SDTNewVarNo() As Integer
        Dim SDTOrigVarNo() As Integer
        Dim TablesImported() As Integer
        Dim TablesImportedName() As String
        Dim Type As DataTypes._FileList
        Dim UseCustomEncoding As Boolean
        Dim VarNamesRow As Integer

        Friend Function Clone() As Object Implements System.ICloneable.Clone
            Dim copy As FileInfoType = Me
            If ImportVar IsNot Nothing Then copy.ImportVar = CType(ImportVar.Clone, Integer())
            If Name IsNot Nothing Then copy.Name = CType(Name.Clone, String())
            If TablesImported IsNot Nothing Then copy.TablesImported = CType(TablesImported.Clone, Integer())
            If TablesImportedName IsNot Nothing Then copy.TablesImportedName = CType(TablesImportedName.Clone, String())
            If SDTNewVarNo IsNot Nothing Then copy.SDTNewVarNo = CType(SDTNewVarNo.Clone, Integer())
            If SDTOrigVarNo IsNot Nothing Then copy.SDTOrigVarNo = CType(SDTOrigVarNo.Clone, Integer())
            If SDTDataType IsNot Nothing Then copy.SDTDataType = CType(SDTDataType.Clone, DataTypes.DataKind())
            Return copy
        End Function
    End Structure

    ''' <summary>
    ''' Cell type of a preview column that shows the text as read, with the given decimal places.
    ''' </summary>
    Public Class PreviewResult
        Implements FarPoint.Win.Spread.CellType.ICellType
        Public ReadOnly Decimals As Integer

        Public Sub New(ByVal decimals As Integer)
            Me.Decimals = decimals
        End Sub
    End Class

    ''' <summary>
    ''' One value range of a transform and its label.
    ''' </summary>
    <Serializable()> Public Structure RangeBounds
        Dim LabelText As String
        Dim ValueText As String
    End Structure

End Class

''' <summary>
''' What a restore-range action puts back: the data block (FirstColumn, ColumnCount, RowCount and
''' the height before, OriginalRowCount), and how the restored columns are named and noted. The
''' columns come from SourceColumns(1 To SourceCount), each repeated ItemCount times in Order from
''' StartColumn; a Grid kind splits them by the values ByValues(by, item) of ByColumns(1 To ByCount).
''' ExtraColumns(1 To ExtraCount) are copied from ExtraStartColumn. Named through no container, as
''' RestoreRangeUndoAction names it.
''' </summary>
<Serializable()> Friend Structure RestoreRangeOptions
    Dim ByColumns() As Integer
    Dim ByCount As Integer
    Dim ByValues(,) As String
    Dim CodeLengths() As Integer
    Dim ColumnCount As Integer
    Dim ExtraColumns() As Integer
    Dim ExtraCount As Integer
    Dim ExtraStartColumn As Integer
    Dim FirstColumn As Integer
    Dim ItemCount As Integer
    Dim Kind As ImportModels.DataKind
    Dim Order As ImportModels.Sequence
    Dim OriginalRowCount As Integer
    Dim RequiredColumnCount As Integer
    Dim RowCount As Integer
    Dim ShowCodeLengths As Boolean
    Dim SourceColumns() As Integer
    Dim SourceCount As Integer
    Dim StartColumn As Integer
    Dim WriteNames As Boolean
    Dim WriteNotes As Boolean
End Structure

End Namespace
