Namespace Reporting
''' <summary>
''' What a reshape of data columns (stacking or splitting by groups) wrote, so that
''' RestoreRangeUndoAction can undo and redo it: the source, by and extra columns, where the result
''' starts, its size, and whether column names and notes were written.
''' </summary>
Friend NotInheritable Class RestoreRangeOptions
    Public Kind As ImportModels.DataKind
    Public Order As ImportModels.Sequence
    Public FirstColumn As Integer
    Public StartColumn As Integer
    Public RowCount As Integer
    Public OriginalRowCount As Integer
    Public ColumnCount As Integer
    Public RequiredColumnCount As Integer
    Public SourceCount As Integer
    Public SourceColumns() As Integer
    Public ItemCount As Integer
    Public ByCount As Integer
    Public ByColumns() As Integer
    ''' <summary>The value of each by column for each item, (by, item).</summary>
    Public ByValues(,) As String
    Public ExtraCount As Integer
    Public ExtraStartColumn As Integer
    Public ExtraColumns() As Integer
    Public WriteNames As Boolean
    Public WriteNotes As Boolean
    Public ShowCodeLengths As Boolean
    Public CodeLengths() As Integer
End Class
End Namespace
