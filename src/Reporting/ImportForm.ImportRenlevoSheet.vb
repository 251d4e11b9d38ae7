' Imports a data sheet into the active document in one of two source formats, either fully or as a
' preview. For the plain sheet type it imports the main file as block 0, builds numbered part
' names, then imports each part. For the compressed type it reads a fixed header at the start of
' the file, checks it against the file length, copies its fields into the shared _encodingHelper,
' reads one variable-info record per variable and hands off to ReadImportData. Preview fills Rows
' and _cellValues instead of writing variable info to the document. Failures are reported through
' HasError, and an exception closes the data file if it is still open.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits Form

#Region "ImportData"

    ''' <summary>
    ''' Preview True only fills the preview buffers; False writes variables and data into the active
    ''' document.
    ''' </summary>
    Private Sub ImportData(ByVal Preview As Boolean)

        ' FileIsOpen is set to 1 only between each open and close, so the Catch block closes the
        ' file only while it is actually open.
        Dim FileIsOpen As Integer, I As Integer
        Dim Header As EncodingTools.RecordHeader
        Dim ErrCode As Integer
        Dim VarInfo As FileApi.NDBVarInfoType, VarInfoArray() As FileApi.NDBVarInfoType
        Dim Var As Integer
        Dim bln As Boolean
        Dim FileLength As Long
        'Set up an error handler

        Try

            If (SourceFile.Type = DataTypes._FileList.RenlevoSheet) Then
                If (Not Preview) Then
                    AppContext.ActiveDocument.GetDocument().GetDataSheet().SuspendLayout()
                    ' The main file is imported first as block 0, and HasError is checked right
                    ' after, so a failure there stops the part imports.
                    ImportBlock(SourceFile.Name(0), 0, 0, False)
                    If (HasError) Then Exit Try

                    If (AppContext.ActiveDocument.GetDocument().SheetData.NumDatasheetWindows > 0) Then
                        bln = True
                        CellWriter.SetDatasheetVisible(bln)

                        FormulaParser2.ShowSpread(True)
                    End If

                    ' This call must set _blockCount and _parts before the loop, which uses them
                    ' as its bound and its file names.
                    BuildNumberedNames(SourceFile.Name(0), _blockCount, _parts)

                    Dim K As Integer
                    ' Parts are numbered from 1, so _parts(0) is not imported here.
                    For K = 1 To _blockCount
                        ImportBlock(_parts(K), K, 1, False)
                    Next K

                    LoadValueLabels()
                    CollectTransformedVariables()
                    ' Plain sheets mark the document with 1, while the compressed path below sets
                    ' 2.
                    AppContext.ActiveDocument.GetDocument().CompatibilityFlag = 1
                    ' Leaves the Try so the preview steps below run only when Preview is True.
                    Exit Try
                End If

                ImportBlock(SourceFile.Name(0), 0, 0, True)
                If (HasError) Then Exit Try

                BuildNumberedNames(_filePath, _blockCount, _parts)
                ' VB upper bounds are inclusive, so this holds DefaultPreviewRows + 1 rows by
                ' _varCount + 1 columns.
                ReDim _cellValues(DefaultPreviewRows, _varCount)

                Dim K2 As Integer
                For K2 = 1 To _blockCount
                    ImportBlock(_parts(K2), K2, 1, True)
                Next K2

            ElseIf (SourceFile.Type = DataTypes._FileList.RenlevoCompressedSheet) Then

                If (Not Preview) Then
                    Call ShowStatus(_progressText & StringTable.GetString(476810))

                    _encodingHelper.CurrentFile = 1
                    ' _parts(1) keeps the trimmed full path and _parts(0) its first field; both go
                    ' to InitOpenImportFile, which reports failure through ErrCode.
                    _parts(1) = Trim(_filePath)
                    _parts(0) = FileApi.SplitFirstField(_parts(1), StringTable.GetString(427989))

                    FileApi.InitOpenImportFile(1, _parts(0), _parts(1), ErrCode)

                    AppContext.ActiveDocument.GetDocument().GetDataSheet().SuspendLayout()

                    If (ErrCode <> 0) Then
                        HasError = True
                        Exit Try
                    End If

                    _encodingHelper.FileName = _parts(0)
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                    FileIsOpen = 0
                    FileApi.OpenDataFile(_encodingHelper)
                    FileIsOpen = 1
                    ' The header sits at byte position 1; the file length is taken while it is
                    ' open, and the file is closed again before the header is checked.
                    FileGet(_encodingHelper.FileNumber, Header, 1)
                    FileLength = LOF(_encodingHelper.FileNumber)
                    FileApi.CloseDataFile(_encodingHelper, 2)
                    FileIsOpen = 0

                    ' A header whose counts cannot fit in the file is rejected here; the
                    ' FormatException is caught below and turns into HasError.
                    If (Not HeaderFitsFile(Header.NumVars, Header.NumRows, Header.RecordLength, FileLength)) Then
                        Throw New FormatException()
                    End If

                    _encodingHelper.FileVersion = Header.FileVersion
                    _encodingHelper.NumVars = Header.NumVars
                    _encodingHelper.NumRows = Header.NumRows
                    _encodingHelper.BlockSize = Header.BlockSize
                    _encodingHelper.NumBlocks = Header.NumBlocks
                    _encodingHelper.Flags = Header.Flags
                    _encodingHelper.Created = Header.Created
                    _encodingHelper.RecordLength = Header.RecordLength
                    ' One header record plus one record per variable: with NumVars 3 and
                    ' RecordLength 128, HeaderLength is 512, and with BlockSize 100, BlockLength
                    ' is 300.
                    _encodingHelper.HeaderLength = (_encodingHelper.NumVars + 1) * _encodingHelper.RecordLength
                    _encodingHelper.BlockLength = _encodingHelper.NumVars * _encodingHelper.BlockSize

                    AppContext.ActiveDocument.GetDocument().EnsureColumns(_encodingHelper.NumVars, 256)
                    AppContext.ActiveDocument.GetDocument().EnsureRows(_encodingHelper.NumRows, 1000)

                    FileApi.OpenDataFile(_encodingHelper)
                    FileIsOpen = 1

                    VarInfoArray = New FileApi.NDBVarInfoType(_encodingHelper.NumVars) {}

                    If (SourceFile.NumVarsToImport = 0) Then
                        SourceFile.NumVarsToImport = _encodingHelper.NumVars
                        ReDim SourceFile.ImportVar(SourceFile.NumVarsToImport)
                        For I = 1 To SourceFile.NumVarsToImport
                            SourceFile.ImportVar(I) = I
                        Next I
                    End If

                    'Get the variable information for the variables
                    For I = 1 To _encodingHelper.NumVars

                        ' Status is refreshed every DefaultPreviewRows variables, such as at 100,
                        ' 200 and so on if that value is 100.
                        If (I Mod DefaultPreviewRows = 0) Then
                            Call ShowStatus(_progressText & _
                                StringTable.GetString(476867) & I & StringTable.GetString(325985) & _encodingHelper.NumVars)
                        End If

                        If (SourceFile.ImportVar.Contains(I)) Then
                            FileGet(_encodingHelper.FileNumber, VarInfoArray(I), I * _encodingHelper.RecordLength + 1)
                            ' Var is the variable's position in the selection, which is the target
                            ' column used by WriteVariableInfo.
                            Var = Array.IndexOf(SourceFile.ImportVar, I)
                            VarInfoArray(I).DataType = GetSpecialDataType(Var)
                            ' The first pass runs while the file is open and the datasheet is not
                            ' yet made visible; the second pass below runs with False after
                            ' SetDatasheetVisible.
                            Call WriteVariableInfo(Var, VarInfoArray(I), True)
                        End If
                    Next I

                    FileApi.CloseDataFile(_encodingHelper, 2)
                    FileIsOpen = 0

                    bln = True
                    CellWriter.SetDatasheetVisible(bln)

                    For I = 1 To _encodingHelper.NumVars
                        If (SourceFile.ImportVar.Contains(I)) Then
                            Var = Array.IndexOf(SourceFile.ImportVar, I)
                            Call WriteVariableInfo(Var, VarInfoArray(I), False)
                        End If
                    Next I

                    ' Shrinks the array once both passes are done with it.
                    ReDim VarInfoArray(0)

                    _encodingHelper.FirstColumnDisplayed = 1
                    _encodingHelper.FirstRowDisplayed = 1

                    ' Layout is resumed and DoEvents lets the sheet repaint before it is suspended
                    ' again for the data read.
                    AppContext.ActiveDocument.GetDocument().GetDataSheet().ResumeLayout()

                    ProgressReporter.DoEvents()

                    AppContext.ActiveDocument.GetDocument().GetDataSheet().SuspendLayout()
                    Call ReadImportData(False)
                    AppContext.ActiveDocument.GetDocument().CompatibilityFlag = 2

                    If (HasError) Then
                        MsgBox(StringTable.GetString(476908))
                        Exit Try
                    End If

                    LoadValueLabels()
                    CollectTransformedVariables()

                Else

                    ' The preview path repeats the header read and check but stores variable names
                    ' and types in Rows instead of writing to the document.
                    _encodingHelper.CurrentFile = 1
                    _parts(1) = Trim(_filePath)
                    _parts(0) = FileApi.SplitFirstField(_parts(1), StringTable.GetString(427989))

                    FileApi.InitOpenImportFile(1, _parts(0), _parts(1), ErrCode)

                    If (ErrCode <> 0) Then
                        HasError = True
                        Exit Try
                    End If

                    'OK, now that we have the name of the blocklist file, get the
                    'filename of the main file so we can open it.
                    _encodingHelper.FileName = _parts(0)

                    FileIsOpen = 0
                    FileApi.OpenDataFile(_encodingHelper)
                    FileIsOpen = 1
                    FileGet(_encodingHelper.FileNumber, Header, 1)
                    FileLength = LOF(_encodingHelper.FileNumber)
                    FileApi.CloseDataFile(_encodingHelper, 2)
                    FileIsOpen = 0

                    If (Not HeaderFitsFile(Header.NumVars, Header.NumRows, Header.RecordLength, FileLength)) Then
                        Throw New FormatException()
                    End If

                    _encodingHelper.FileVersion = Header.FileVersion
                    _encodingHelper.NumVars = Header.NumVars
                    _encodingHelper.NumRows = Header.NumRows
                    _encodingHelper.BlockSize = Header.BlockSize
                    _encodingHelper.NumBlocks = Header.NumBlocks
                    _encodingHelper.Flags = Header.Flags
                    _encodingHelper.Created = Header.Created
                    _encodingHelper.RecordLength = Header.RecordLength
                    _encodingHelper.HeaderLength = (_encodingHelper.NumVars + 1) * _encodingHelper.RecordLength
                    _encodingHelper.BlockLength = _encodingHelper.NumVars * _encodingHelper.BlockSize

                    FileApi.OpenDataFile(_encodingHelper)
                    FileIsOpen = 1

                    _varCount = _encodingHelper.NumVars
                    ReDim Rows(_varCount)
                    ReDim _cellValues(DefaultPreviewRows, _varCount)

                    For I = 1 To _encodingHelper.NumVars

                        FileGet(_encodingHelper.FileNumber, VarInfo, I * _encodingHelper.RecordLength + 1)
                        Rows(I).Name = VarInfo.Name

                        ' The stored data type is offset by 10 before conversion to VarDataType.
                        Rows(I).DataType = CType(VarInfo.DataType + 10, DataTypes.VarDataType)

                    Next I

                    FileApi.CloseDataFile(_encodingHelper, 2)
                    FileIsOpen = 0

                    _encodingHelper.FirstColumnDisplayed = 1
                    _encodingHelper.FirstRowDisplayed = 1

                    ' ReadImportData(True) reads into the preview buffers sized just above.
                    Call ReadImportData(True)

                End If
            End If

        Catch MyCompileErrorException As Exception
            ' The exception is not rethrown, so callers learn of any failure only through
            ' HasError.
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            HasError = True
            If (FileIsOpen = 1) Then
                FileIsOpen = 0
                FileApi.CloseDataFile(_encodingHelper, 2)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Parameters are Long so the checks cannot overflow. A RecordLength of zero or less is
    ''' rejected before the division. NumRows is only checked for sign.
    ''' </summary>
    Private Shared Function HeaderFitsFile(ByVal NumVars As Long, ByVal NumRows As Long, ByVal RecordLength As Long, ByVal FileLength As Long) As Boolean
        If (NumVars < 0 OrElse NumRows < 0 OrElse RecordLength <= 0) Then Return False
        ' NumVars is later used as an Integer array bound and loop limit with one extra element,
        ' so Integer.MaxValue is refused.
        If (NumVars >= Integer.MaxValue) Then Return False
        ' The file must hold the header record plus one record per variable: with FileLength 1000
        ' and RecordLength 128, 1000 \ 128 is 7, so NumVars up to 6 passes.
        Return (NumVars + 1) <= FileLength \ RecordLength
    End Function

#End Region

End Class
End Namespace
