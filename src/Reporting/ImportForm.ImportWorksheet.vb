' Reads one sheet or table of a data file through FileApi and either loads its cases into the
' active document's data grid or copies the first rows into a preview array. Both paths get a
' handle, apply an optional custom encoding, open the file, select the sheet or table, set a
' 255-character string limit and request every variable before reading cases until ReadNextCase
' returns nonzero. The full import writes only the variables listed in SourceFile.ImportVar and
' then turns each variable's value labels into a document value label set, reusing an identical
' existing set. _varCount and _rowCount persist between calls, so each sheet's variables get
' numbers after those of sheets read before it.
Namespace Reporting
    Partial Friend NotInheritable Class ImportForm
        Inherits Form

#Region "  Private Variables "
#End Region

        ''' <summary>
        ''' sheetNumber is one-based and is turned into a zero-based sheet index or TableNames index
        ''' below. previewOnly picks the preview path; otherwise every case is read. Failures are
        ''' reported through HasError rather than thrown, and both paths end at Cleanup.
        ''' </summary>
        Private Sub ImportData(ByVal sheetNumber As Integer, ByVal previewOnly As Boolean)

            Dim baseName As String 'Name of base output variable (not used here)
            Dim fileHandle As Integer 'SAV file handle number
            ' Becomes 1 once a handle has been obtained, so that Cleanup closes it; it stays 0 if
            ' getting the handle fails.
            Dim handleFlag As Integer
            Dim longName As String 'Long variable name
            Dim varInfo As ImportModels.VarInfoType
            ' Becomes 1 only after the file is opened and the sheet or table is selected; Cleanup
            ' checks GetLastError only in that case.
            Dim openFlag As Integer
            Dim numericValue As Double
            Dim matchFound As Boolean
            Dim labelList As ImportModels.ValueLabelListType
            '
            Dim buffer(3) As Byte 'Byte array used to store and retrieve integers & longs.
            Dim varIndex As Integer 'Indexing variable
            Dim varHandle As Integer 'Variable handle used in VDFLIB.DLL
            Dim readStatus As Integer 'Indicator showing end of file reached
            Dim gridLoadedFlag As Boolean
            ' The grid-loaded flag is saved here, because the full import clears it while loading
            ' and Cleanup puts the saved value back.
            gridLoadedFlag = AppContext.ActiveDocument.GetDataForm().GrdFrmLoadedFlag
            '
            'Other variables defined here to improve speed
            Dim labelIndex As Integer
            Dim bufferSize As Integer
            Dim numVars As Integer
            Dim numLabels As Integer
            Dim labelText As String
            Dim valueText As String
            Dim tempName As String 'Name of temporary variable to be read
            ' Holds 1 or 0 from the date-string test below and is passed to every ReadText call.
            Dim dateMode As Integer 'True = Date variable
            Dim selectResult As Integer 'Value varible code for reading or writing
            Dim labelType As Integer 'Value variable type for reading or writing
            Dim cellValue As String 'Valued to be stored for numeric or string
            Dim statusStep As Integer
            Dim labelSetName As String
            Dim columnIndex As Integer
            Dim caseCount As Integer
            Dim labelBytes() As Byte
            Dim valueBytes() As Byte
            Dim varNo, colNo, varNum, labelVarNo, setNo, itemNo, previewCase, previewVarNo, previewColNo, previewVarNum As Integer
            '
            'Error handling and reporting system to be used from now on
            Try
                If Not previewOnly Then 'Read all data
                    ShowStatus(_progressText & StringTable.GetString(477313))
                    AppContext.ActiveDocument.GetDataForm().GrdFrmLoadedFlag = False
                    ' handleFlag is set to 0 before GetNewHandle, so a failure there leaves
                    ' Cleanup with no handle to close.
                    handleFlag = 0
                    fileHandle = FileApi.GetNewHandle()
                    handleFlag = 1
                    FileApi.SetInputFileFlag(fileHandle, 1) 'Set input file open flag
                    FileApi.SetWordLength(fileHandle, 2) 'Set word length
                    ' The custom encoding is set on the handle before OpenFile, and only when
                    ' encoding applies, a custom encoding is chosen and its name is not empty.
                    If (SourceFile.NeedsEncoding) Then
                        If SourceFile.UseCustomEncoding Then
                            If SourceFile.CustomEncoding <> "" Then
                                FileApi.SetOption(fileHandle, 25, 0, SourceFile.CustomEncoding)
                            End If
                        End If
                    End If
                    openFlag = 0
                    ' A true result from OpenFile is treated as failure: the cursor is reset, a
                    ' message is shown, HasError is set and control jumps to Cleanup with openFlag
                    ' still 0, so the handle is closed without the GetLastError check.
                    If (FileApi.OpenFile(fileHandle, SourceFile.Type, FileApi.ToFileName(_filePath))) Then
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        Dim answer As MsgBoxResult = MsgBox(StringTable.GetString(477067), MsgBoxStyle.OkOnly)
                        HasError = True
                        GoTo Cleanup
                    End If
                    ' FileApi takes zero-based indexes, so sheetNumber 1 selects sheet 0, or the
                    ' table named in TableNames(0).
                    If SourceFile.HasSheets Then
                        selectResult = FileApi.SelectSheet(fileHandle, sheetNumber - 1)
                    End If
                    If SourceFile.HasTables Then
                        selectResult = FileApi.SelectTable(fileHandle, TableNames(sheetNumber - 1))
                    End If
                    openFlag = 1
                    FileApi.SetReadMode(fileHandle, 1)
                    FileApi.SetMaxStringLength(fileHandle, 255)
                    numVars = FileApi.GetVariableCount(fileHandle)
                    ' A sheet with no variables skips the rest of the import, which leaves
                    ' _varCount unchanged.
                    If numVars <= 0 Then GoTo Cleanup
                    ' GetVariableHandle is called for every zero-based variable index before
                    ' reading, and only the last returned handle stays in varHandle.
                    For varNo = 1 To numVars
                        varIndex = varNo - 1
                        varHandle = FileApi.GetVariableHandle(fileHandle, varIndex, 1)
                    Next
                    ' Spreadsheet formats are switched to column mode, and each column gets width
                    ' 255, the same as the maximum string length set above.
                    Select Case SourceFile.Type
                        Case DataTypes._FileList.Excel_XLS, DataTypes._FileList.Excel_XLSX, DataTypes._FileList.Lotus123, DataTypes._FileList.Quattro
                            FileApi.SetColumnMode(fileHandle, 1)
                            For colNo = 1 To numVars
                                varIndex = colNo - 1
                                FileApi.SetColumnWidth(fileHandle, varIndex, 255)
                            Next
                    End Select
                    tempName = Space(255)
                    FileApi.BeginRead(fileHandle)
                    ' For XLS, Quattro and Lotus files, the row counter starts one below the first
                    ' row when SkipHeaderRow is True, because CInt(True) is -1 and Math.Abs gives
                    ' 1. For example, first row 2 with the header skipped gives 1, and it becomes
                    ' 2 on the first case. XLSX uses the first row unchanged, and other types
                    ' start at 0.
                    If ((SourceFile.Type = DataTypes._FileList.Excel_XLS) Or (SourceFile.Type = DataTypes._FileList.Quattro) Or (SourceFile.Type = DataTypes._FileList.Lotus123)) Then
                        _rowCount = (FileApi.GetFirstRow(fileHandle)) - Math.Abs(CInt(SkipHeaderRow))
                    ElseIf SourceFile.Type = DataTypes._FileList.Excel_XLSX Then
                        _rowCount = FileApi.GetFirstRow(fileHandle)
                    Else
                        _rowCount = 0
                    End If
                    ' The date mode comes from converting a localized string to an OLE Automation
                    ' serial and comparing it with a fixed serial: 1 when they are equal, 0
                    ' otherwise.
                    If CDate(StringTable.GetString(477358)).ToOADate() = 36436 Then
                        dateMode = 1
                    Else
                        dateMode = 0
                    End If
                    ShowStatus(_progressText & StringTable.GetString(477379))
                    AppContext.ActiveDocument.GetDataForm().GetGrid().SuspendLayout()
                    'Read the data
                    caseCount = 0
                    ' The status line is updated every 1000 cases for files with fewer than 100
                    ' variables and every 100 cases for wider files; with 50 variables, updates
                    ' come at cases 1000, 2000 and so on.
                    If numVars < 100 Then
                        statusStep = 1000
                    Else
                        statusStep = 100
                    End If
                    ' The loop stops at the first nonzero read status, so a file with no cases
                    ' leaves caseCount at 0 and writes nothing.
                    Do
                        readStatus = FileApi.ReadNextCase(fileHandle)
                        If readStatus = 0 Then 'Reading data was successful
                            _rowCount = _rowCount + 1
                            caseCount = caseCount + 1
                            ' Grid row capacity is ensured for caseCount before any cell of that
                            ' row is written.
                            AppContext.ActiveDocument.GetDataForm().EnsureRowCapacity(caseCount, 1000)
                            If caseCount Mod statusStep = 0 Then ShowStatus(_progressText & StringTable.GetString(476781) & caseCount)
                            For varNum = 1 To numVars
                                ' ImportVar holds variable numbers counted across all sheets read
                                ' so far, hence the _varCount offset. If an earlier sheet had 5
                                ' variables, this sheet's second variable is 7, and its grid
                                ' column is the position of 7 in ImportVar. Empty values are not
                                ' written.
                                If SourceFile.ImportVar.Contains(_varCount + varNum) Then
                                    varIndex = varNum - 1
                                    cellValue = ReadText(fileHandle, varIndex, dateMode)
                                    If cellValue <> "" Then
                                        'Get the correct column index for the current variable to be imported
                                        columnIndex = Array.IndexOf(SourceFile.ImportVar, _varCount + varNum)
                                        CellWriter.WriteCell(cellValue, caseCount, columnIndex)
                                    End If
                                End If
                            Next
                        End If
                    Loop Until readStatus <> 0
                    ' _varCount is advanced only after all cases are read, so the label loop below
                    ' recovers each variable's number as _varCount - numVars + labelVarNo.
                    _varCount += numVars
                    bufferSize = 255
                    FileHelper.GetShortName(_filePath, baseName, longName) 'Get short name from long name for writing to spreadsheet
                    'The following loop loads the value labels list, checks if it matches a value labels
                    '  selection list already set, then puts the variable into the list from the Open File form
                    valueBytes = New Byte(255) {}
                    labelBytes = New Byte(255) {}
                    For labelVarNo = 1 To numVars
                        varIndex = labelVarNo - 1
                        numLabels = FileApi.GetValueLabelCount(fileHandle, varIndex) 'Get number of value labels for current variable
                        If numLabels > 0 Then
                            ShowStatus(_progressText & StringTable.GetString(477410) & labelVarNo)
                            labelList.NumValueLabels = numLabels
                            ' The Values and Labels arrays are filled from index 1 to numLabels,
                            ' so element 0 is left unused.
                            ReDim labelList.Values(numLabels)
                            ReDim labelList.Labels(numLabels)
                            'Get each value label
                            For labelIndex = 0 To numLabels - 1
                                bufferSize = 255
                                ' The buffers are reallocated to 256 bytes and bufferSize is reset
                                ' to 255 before every GetValueLabel call, so each label is read
                                ' into fresh buffers.
                                ReDim valueBytes(bufferSize), labelBytes(bufferSize)
                                labelType = FileApi.GetValueLabel(fileHandle, labelIndex, numericValue, valueBytes, labelBytes, bufferSize) 'Get the next value label
                                labelText = FileApi.BytesToString(labelBytes) 'Byte array labelBytes contains variable label
                                valueText = FileApi.BytesToString(valueBytes) 'Byte array valueBytes contains value variable value
                                ' The same fixed string is removed from both the label text and
                                ' the value text before they are trimmed.
                                labelText = Trim(Replace(labelText, StringTable.GetString(477479), ""))
                                valueText = Trim(Replace(valueText, StringTable.GetString(477479), ""))
                                ' Type 1 stores the numeric value converted with CStr, type 2
                                ' stores the value text, and any other type leaves both slots of
                                ' that index unset.
                                Select Case labelType
                                    Case 1
                                        labelList.Values(labelIndex + 1) = CStr(numericValue)
                                        labelList.Labels(labelIndex + 1) = labelText
                                    Case 2
                                        labelList.Values(labelIndex + 1) = valueText
                                        labelList.Labels(labelIndex + 1) = labelText
                                End Select
                            Next labelIndex
                            labelSetName = ""
                            'Compare value label to existing value label sets
                            For setNo = 1 To AppContext.ActiveDocument.GetDataForm().ValueLabelSets.NumSets
                                matchFound = True
                                With AppContext.ActiveDocument.GetDataForm().ValueLabelSets.Sets(setNo)
                                    If .NumValueLabels = labelList.NumValueLabels Then
                                        For itemNo = 1 To .NumValueLabels
                                            If (.Values(itemNo) <> labelList.Values(itemNo)) Or (.Labels(itemNo) <> labelList.Labels(itemNo)) Then
                                                matchFound = False
                                                Exit For
                                            End If
                                        Next itemNo
                                        If matchFound = False Then Continue For
                                        labelSetName = .Name
                                        Exit For
                                    Else
                                        matchFound = False
                                    End If
                                End With
                            Next setNo
                            ' With no match, a new set is added at the end, replaced with a clone
                            ' of labelList and named with a fixed prefix plus the new set count.
                            ' If there are 4 sets after the add, the suffix is 4.
                            If matchFound = False Then 'No set of value labels found, so add value label list
                                ValueLabelManager.AddValueLabel("")
                                'Copy value labels from SAV file to new list
                                AppContext.ActiveDocument.GetDataForm().ValueLabelSets.Sets(AppContext.ActiveDocument.GetDataForm().ValueLabelSets.NumSets) = CType(labelList.Clone(), ImportModels.ValueLabelListType)
                                labelSetName = StringTable.GetString(477482) & AppContext.ActiveDocument.GetDataForm().ValueLabelSets.NumSets
                                AppContext.ActiveDocument.GetDataForm().ValueLabelSets.Sets(AppContext.ActiveDocument.GetDataForm().ValueLabelSets.NumSets).Name = labelSetName
                            End If
                            ' The set name is wrapped between two fixed strings and recorded only
                            ' for variables that are in ImportVar, at the same column index used
                            ' for their data.
                            varInfo.ValueLabel = StringTable.GetString(427778) & labelSetName & StringTable.GetString(36888)
                            If SourceFile.ImportVar.Contains(_varCount - numVars + labelVarNo) Then
                                columnIndex = Array.IndexOf(SourceFile.ImportVar, _varCount - numVars + labelVarNo)
                                CellWriter.SetVariableInfo(ImportModels.ChartColumnCodes.Labels, columnIndex, varInfo) 'Save name of value labels set used for variable
                            End If
                        End If
                    Next
                    'Check number of cases with invalid characters for current encoding setting
                    If SourceFile.NeedsEncoding Then FileApi.GetFileInfo(fileHandle, 103, SourceFile.NumEncodingErrors, Nothing)

                Else 'Only read 50 cases
                    ' The preview path reads every variable whether or not it is in ImportVar, and
                    ' stops after DefaultPreviewRows cases or at the end of the data.
                    CellWriter.ShowProgress(StringTable.GetString(477511), False, True)
                    handleFlag = 0

                    fileHandle = FileApi.GetNewHandle()
                    FileApi.SetInputFileFlag(fileHandle, 1) 'Set input file open flag
                    FileApi.SetWordLength(fileHandle, 2) 'Set word length
                    If (SourceFile.NeedsEncoding) Then
                        If SourceFile.UseCustomEncoding Then
                            If SourceFile.CustomEncoding <> "" Then
                                FileApi.SetOption(fileHandle, 25, 0, SourceFile.CustomEncoding)
                            End If
                        End If
                    End If
                    ' In this path handleFlag becomes 1 only after the encoding setup, so a
                    ' failure before then leaves the handle unclosed by Cleanup.
                    handleFlag = 1
                    openFlag = 0
                    If (FileApi.OpenFile(fileHandle, SourceFile.Type, FileApi.ToFileName(_filePath))) Then
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        Dim answer As MsgBoxResult = MsgBox(StringTable.GetString(477067), MsgBoxStyle.OkOnly)
                        HasError = True
                        GoTo Cleanup
                    End If
                    If SourceFile.HasSheets Then
                        selectResult = FileApi.SelectSheet(fileHandle, sheetNumber - 1)
                    End If

                    If SourceFile.HasTables Then
                        selectResult = FileApi.SelectTable(fileHandle, TableNames(sheetNumber - 1))
                    End If
                    openFlag = 1
                    FileApi.SetReadMode(fileHandle, 1)
                    FileApi.SetMaxStringLength(fileHandle, 255)
                    numVars = FileApi.GetVariableCount(fileHandle)
                    CellWriter.ShowProgress(StringTable.GetString(477564), False, True)
                    ' Unlike the full import, a sheet with no variables does not jump to Cleanup;
                    ' it simply reads nothing and leaves _varCount unchanged.
                    If numVars > 0 Then
                        For previewVarNo = 1 To numVars
                            varIndex = previewVarNo - 1
                            varHandle = FileApi.GetVariableHandle(fileHandle, varIndex, 1)
                        Next previewVarNo
                        Select Case SourceFile.Type
                            Case DataTypes._FileList.Excel_XLS, DataTypes._FileList.Excel_XLSX, DataTypes._FileList.Lotus123, DataTypes._FileList.Quattro
                                FileApi.SetColumnMode(fileHandle, 1)
                                For previewColNo = 1 To numVars
                                    varIndex = previewColNo - 1
                                    FileApi.SetColumnWidth(fileHandle, varIndex, 255)
                                Next previewColNo
                        End Select

                        tempName = Space(255)
                        FileApi.BeginRead(fileHandle)
                        If ((SourceFile.Type = DataTypes._FileList.Excel_XLS) Or (SourceFile.Type = DataTypes._FileList.Quattro) Or (SourceFile.Type = DataTypes._FileList.Lotus123)) Then
                            _rowCount = (FileApi.GetFirstRow(fileHandle)) - Math.Abs(CInt(SkipHeaderRow))
                        Else
                            If SourceFile.Type = DataTypes._FileList.Excel_XLSX Then
                                _rowCount = FileApi.GetFirstRow(fileHandle)
                            Else
                                _rowCount = 0
                            End If
                        End If
                        If CDate(StringTable.GetString(477358)).ToOADate() = 36436 Then
                            dateMode = 1
                        Else
                            dateMode = 0
                        End If
                        previewCase = 0
                        Do
                            readStatus = FileApi.ReadNextCase(fileHandle)
                            If readStatus = 0 Then 'Reading data was successful
                                _rowCount = _rowCount + 1
                                previewCase = previewCase + 1
                                For previewVarNum = 1 To numVars
                                    varIndex = previewVarNum - 1
                                    cellValue = ReadText(fileHandle, varIndex, dateMode)
                                    If cellValue <> "" Then
                                        If IsNumeric(cellValue) Then
                                            ' Rows of _cellValues start at 1 for the first
                                            ' previewed case, and columns use the variable number
                                            ' counted across sheets.
                                            _cellValues(previewCase, _varCount + previewVarNum) = cellValue
                                        Else
                                            _cellValues(previewCase, _varCount + previewVarNum) = cellValue
                                        End If
                                    End If
                                Next previewVarNum
                            End If
                        Loop Until (readStatus <> 0 Or previewCase >= DefaultPreviewRows)
                        ' LoadedRows keeps the largest preview row count of any sheet read so far.
                        LoadedRows = MathHelper.Max(previewCase, LoadedRows)
                        _varCount = _varCount + numVars
                        'Check number of cases with invalid characters for current encoding setting
                        If SourceFile.NeedsEncoding Then FileApi.GetFileInfo(fileHandle, 103, SourceFile.NumEncodingErrors, Nothing)
                    End If
                End If
            Catch ex As Exception
                ' Any exception shows an error progress message and sets HasError, and then
                ' execution falls through to Cleanup like a normal finish.
                CellWriter.ShowProgress(_progressText & StringTable.GetString(477607), False, True)
                HasError = True
            End Try

' Reached after both paths and after every GoTo Cleanup, so the steps below run whether reading
' succeeded or failed.
Cleanup:
            'Clean up
            If openFlag = 1 Then
                ' A GetLastError result of -1 on an opened file is reported to the user and also
                ' sets HasError.
                If (FileApi.GetLastError(fileHandle) = -1) Then
                    HasError = True
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    Dim answer As MsgBoxResult = MsgBox(ReportSettings.MessageTexts(485), MsgBoxStyle.OkOnly)
                End If
            End If
            ' The handle is closed only when handleFlag shows that one was obtained.
            If (handleFlag = 1) Then
                FileApi.CloseFile(fileHandle)
                'Reset safe to load data flag
                handleFlag = 0
            End If
            ' The grid-loaded flag ends with the value it had before this call, so the full
            ' import's reset of it lasts only while reading.
            AppContext.ActiveDocument.GetDataForm().GrdFrmLoadedFlag = gridLoadedFlag

        End Sub
    End Class
End Namespace
