Namespace Reporting
''' <summary>
''' The import dialog's binding to the file-import engine (the stand-in stubs/ImportEngine): the
''' engine's calls under the names the dialog uses, the helpers that turn the engine's byte buffers
''' and file names into strings, and the reader of the program's own encoded data files.
''' </summary>
Partial Module FileApi

    ''' <summary>
    ''' Properties of one variable as an encoded data file stores them.
    ''' </summary>
    <Serializable()> Public Structure NDBVarInfoType
        Dim DataType As Integer
        Dim Format As String
        Dim Label As String
        Dim Name As String
        Dim Transform As String
        Dim ValueLabel As String
    End Structure

    '---------------------------------------------------------------- strings and file names

    ''' <summary>The text of an engine buffer (UTF-8), up to its first zero byte.</summary>
    Function BytesToString(ByVal bytes() As Byte) As String
        Dim length As Integer = Array.IndexOf(bytes, CByte(0))
        If length < 0 Then length = bytes.Length
        Return Text.Encoding.UTF8.GetString(bytes, 0, length)
    End Function

    Function cGBS(ByVal bytes() As Byte) As String
        Return BytesToString(bytes)
    End Function

    ''' <summary>The full path of a file, as the engine opens it.</summary>
    Function ToFileName(ByVal path As String) As String
        Return IO.Path.GetFullPath(Trim(path))
    End Function

    Function ToNativePath(ByVal path As String) As String
        Return ToFileName(path)
    End Function

    Function cPrepareFileName(ByVal path As String) As String
        Return ToFileName(path)
    End Function

    ''' <summary>The text before the first separator (all of it when there is none).</summary>
    Function SplitFirstField(ByVal text As String, ByVal separator As String) As String
        Dim position As Integer = InStr(text, separator)
        Return If(position > 0, Left(text, position - 1), text)
    End Function

    ''' <summary>
    ''' The encoding an entry of the dialog's encoding list names: the text in its last brackets,
    ''' or the whole entry.
    ''' </summary>
    Function GetEncodingName(ByVal entry As String) As String
        Dim open As Integer = InStrRev(entry, "(")
        Dim close As Integer = InStrRev(entry, ")")
        If open > 0 AndAlso close > open Then Return Trim(Mid(entry, open + 1, close - open - 1))
        Return Trim(entry)
    End Function

    '---------------------------------------------------------------- the engine

    Function CreateHandle() As Integer
        Return ImportEngine.Engine.CreateHandle()
    End Function

    Function GetNewHandle() As Integer
        Return ImportEngine.Engine.CreateHandle()
    End Function

    Sub FreeHandle(ByVal handle As Integer)
        ImportEngine.Engine.FreeHandle(handle)
    End Sub

    Sub ReleaseHandle(ByVal handle As Integer)
        ImportEngine.Engine.FreeHandle(handle)
    End Sub

    Function OpenFile(ByVal handle As Integer, ByVal kind As Integer, ByVal path As String) As Integer
        Return ImportEngine.Engine.OpenFile(handle, kind, path)
    End Function

    Function CloseFile(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.CloseFile(handle)
    End Function

    Function GetErrorText(ByVal handle As Integer, ByRef text As String) As Integer
        Return ImportEngine.Engine.GetErrorText(handle, text)
    End Function

    Function cGetEngineMessage(ByVal handle As Integer, ByRef text As String) As Integer
        Return ImportEngine.Engine.GetErrorText(handle, text)
    End Function

    Function GetLastError(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetLastError(handle)
    End Function

    ''' <summary>Kept: the stand-in reads every file the same way.</summary>
    Sub SetInputFileFlag(ByVal handle As Integer, ByVal flag As Integer)
    End Sub

    Sub SetWordLength(ByVal handle As Integer, ByVal length As Integer)
    End Sub

    Sub SetOpenMode(ByVal handle As Integer, ByVal mode As Integer)
    End Sub

    Sub SetFileType(ByVal handle As Integer, ByVal kind As Integer)
    End Sub

    Sub SetOptions(ByVal handle As Integer, ByVal first As Integer, ByVal second As Integer)
    End Sub

    Sub SetReadMode(ByVal handle As Integer, ByVal mode As Integer)
    End Sub

    Sub SetColumnMode(ByVal handle As Integer, ByVal mode As Integer)
    End Sub

    Sub SetTextMode(ByVal handle As Integer, ByVal mode As Integer)
    End Sub

    ''' <summary>Option 25 names the encoding of the file's text.</summary>
    Sub SetOption(ByVal handle As Integer, ByVal code As Integer, ByVal number As Integer, ByVal text As String)
        ImportEngine.Engine.SetOption(handle, code, text)
    End Sub

    ''' <summary>The longest text a field gives; each call sets the limit of every field.</summary>
    Sub SetMaxStringLength(ByVal handle As Integer, ByVal length As Integer)
        ImportEngine.Engine.SetMaxLength(handle, length)
    End Sub

    Sub SetMaxFieldLength(ByVal handle As Integer, ByVal length As Integer)
        ImportEngine.Engine.SetMaxLength(handle, length)
    End Sub

    Sub cSetMaxLenVar(ByVal handle As Integer, ByVal length As Integer)
        ImportEngine.Engine.SetMaxLength(handle, length)
    End Sub

    Sub SetColumnWidth(ByVal handle As Integer, ByVal column As Integer, ByVal length As Integer)
        ImportEngine.Engine.SetMaxLength(handle, length)
    End Sub

    Sub SetFieldWidth(ByVal handle As Integer, ByVal column As Integer, ByVal length As Integer)
        ImportEngine.Engine.SetMaxLength(handle, length)
    End Sub

    Function cGetHeaderStatus(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetHeaderStatus(handle)
    End Function

    Sub cSetHeaderStatus(ByVal handle As Integer, ByVal status As Integer)
        ImportEngine.Engine.SetHeaderStatus(handle, status)
    End Sub

    Function HasTables(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.HasTables(handle)
    End Function

    Function GetTableCount(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetSheetCount(handle)
    End Function

    Function GetSheetCount(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetSheetCount(handle)
    End Function

    Function GetTableName(ByVal handle As Integer, ByVal index As Integer, ByRef name As String) As Integer
        Return ImportEngine.Engine.GetSheetName(handle, index, name)
    End Function

    Function GetSheetName(ByVal handle As Integer, ByVal index As Integer, ByRef name As String) As Integer
        Return ImportEngine.Engine.GetSheetName(handle, index, name)
    End Function

    Function SelectSheet(ByVal handle As Integer, ByVal index As Integer) As Integer
        Return ImportEngine.Engine.SelectSheet(handle, index)
    End Function

    Function cGetSheetHandle(ByVal handle As Integer, ByVal index As Integer) As Integer
        Return ImportEngine.Engine.SelectSheet(handle, index)
    End Function

    Function SelectTable(ByVal handle As Integer, ByVal name As String) As Integer
        Return ImportEngine.Engine.SelectSheetByName(handle, name)
    End Function

    Function cGetSheetHandleByName(ByVal handle As Integer, ByVal name As String) As Integer
        Return ImportEngine.Engine.SelectSheetByName(handle, name)
    End Function

    Function GetColumnCount(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetColumnCount(handle)
    End Function

    Function GetVariableCount(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetColumnCount(handle)
    End Function

    Function GetFieldCount(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetColumnCount(handle)
    End Function

    Function cGetNumCellsRow(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetColumnCount(handle)
    End Function

    ''' <summary>The handle of a column is its 0-based index.</summary>
    Function GetVariableHandle(ByVal handle As Integer, ByVal column As Integer, ByVal mode As Integer) As Integer
        Return column
    End Function

    ''' <summary>Every field is read as text (type 1).</summary>
    Function GetFieldType(ByVal handle As Integer, ByVal column As Integer, ByVal mode As Integer) As Integer
        Return 1
    End Function

    ''' <summary>Writes the name of a column into buffer; returns its length in bytes.</summary>
    Function cGetRowHeader(ByVal handle As Integer, ByVal column As Integer, ByVal buffer() As Byte) As Integer
        Return ImportEngine.Engine.GetColumnName(handle, column, buffer)
    End Function

    ''' <summary>Workbooks hold no variable labels: 0 bytes.</summary>
    Function cGetRowLabel(ByVal handle As Integer, ByVal column As Integer, ByVal buffer() As Byte) As Integer
        Return 0
    End Function

    Sub BeginRead(ByVal handle As Integer)
        ImportEngine.Engine.GoTop(handle)
    End Sub

    Sub GoTop(ByVal handle As Integer)
        ImportEngine.Engine.GoTop(handle)
    End Sub

    Function GetFirstRow(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetFirstRow(handle)
    End Function

    Function GetRecordNumber(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.GetRecordNumber(handle)
    End Function

    Function ReadNextCase(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.ReadNext(handle)
    End Function

    Function ReadNextRecord(ByVal handle As Integer) As Integer
        Return ImportEngine.Engine.ReadNext(handle)
    End Function

    Function GetFieldBytes(ByVal handle As Integer, ByVal column As Integer, ByVal buffer() As Byte) As Integer
        Return ImportEngine.Engine.GetFieldBytes(handle, column, buffer)
    End Function

    ''' <summary>Workbooks hold no value labels.</summary>
    Function GetValueLabelCount(ByVal handle As Integer, ByVal column As Integer) As Integer
        Return 0
    End Function

    Function GetValueLabel(ByVal handle As Integer, ByVal index As Integer, ByRef number As Double, ByVal valueBuffer() As Byte, ByVal labelBuffer() As Byte, ByVal length As Integer) As Integer
        Return 0
    End Function

    ''' <summary>Item 103 is the number of cases with text the encoding cannot show: none here.</summary>
    Function GetFileInfo(ByVal handle As Integer, ByVal item As Integer, ByRef value As Integer, ByVal buffer() As Byte) As Integer
        value = 0
        Return 0
    End Function

    '---------------------------------------------------------------- encoded data files

    ''' <summary>
    ''' Checks that the main file of an encoded data file (fileName) exists; errorCode is 0, or 53
    ''' (file not found).
    ''' </summary>
    Sub InitOpenImportFile(ByVal fileNumber As Integer, ByVal fileName As String, ByVal listName As String, ByRef errorCode As Integer)
        errorCode = If(IO.File.Exists(fileName), 0, 53)
    End Sub

    ''' <summary>Opens the file helper.FileName for binary reading under a free file number.</summary>
    Sub OpenDataFile(ByRef helper As EncodingTools.EncodingHelper)
        helper.FileNumber = FreeFile()
        FileOpen(helper.FileNumber, helper.FileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
    End Sub

    ''' <summary>Closes the file OpenDataFile opened (mode is 2 at every caller).</summary>
    Sub CloseDataFile(ByRef helper As EncodingTools.EncodingHelper, ByVal mode As Integer)
        If helper.FileNumber <> 0 Then FileClose(helper.FileNumber)
        helper.FileNumber = 0
    End Sub

    ''' <summary>The rows and columns to read: all of them.</summary>
    Sub CountRows(ByRef helper As EncodingTools.EncodingHelper)
        helper.FirstRow = 1
        helper.RowCount = helper.NumRows
        helper.FirstColumn = 1
        helper.LastColumn = helper.NumVars
        helper.RowsScanned = helper.NumRows
    End Sub

    ''' <summary>
    ''' Reads row of the variables values(1 to count).VarNo into their Value. After the header
    ''' (HeaderLength bytes) the rows stand in blocks of BlockSize rows; a block holds each
    ''' variable's BlockSize values (8-byte Double) in turn. A row whose values are all missing
    ''' (-1.7E+308) adds one to blankRows.
    ''' </summary>
    Sub FillVarsFromFile(ByRef helper As EncodingTools.EncodingHelper, ByVal row As Integer, ByVal count As Integer, ByRef values() As DataTypes.ValueType, ByRef blankRows As Integer)
        If helper.FileNumber = 0 Then OpenDataFile(helper)
        Dim blockStart As Long = helper.HeaderLength + CLng((row - 1) \ helper.BlockSize) * helper.BlockLength * 8
        Dim blank As Boolean = True
        Dim value As Double
        For i As Integer = 1 To count
            FileGet(helper.FileNumber, value, blockStart + (CLng(values(i).VarNo - 1) * helper.BlockSize + (row - 1) Mod helper.BlockSize) * 8 + 1)
            values(i).Value = value
            If value <> -1.7E+308 Then blank = False
        Next
        If blank Then blankRows += 1
    End Sub

    ''' <summary>Closes the data file after the rows are read (mode is 1 at every caller).</summary>
    Sub FinishImport(ByRef helper As EncodingTools.EncodingHelper, ByVal mode As Integer)
        CloseDataFile(helper, mode)
    End Sub

End Module
End Namespace
