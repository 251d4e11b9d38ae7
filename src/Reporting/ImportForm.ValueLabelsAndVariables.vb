' Moves an imported file's contents into the active document's variable and data sheets.
' LoadSheetsAndTables opens the source through FileApi, adds each table or sheet that has columns
' to ItemList, and records its position in _columnOrder. WriteVariableInfo copies one variable's
' metadata into the variable sheet's columns. CollectTransformedVariables then rereads each stored
' transform, rewrites those with a recognised prefix through BuildRangeSpec, and lists the changed
' variable numbers in ExtraNote. LoadValueLabels tags each named column and turns each matched
' level column and its right-hand neighbour into a value-label list.
Namespace Reporting

    Partial Friend NotInheritable Class ImportForm
        Inherits System.Windows.Forms.Form

        Private Sub LoadValueLabels()
            Dim nextCount, valueCount As Integer
            Dim nFound As Integer = 0
            Dim sName As String
            ' Collects the level indices of matched columns from index 1 upward; index 0 is never
            ' assigned and stays 0, which the duplicate check below relies on.
            Dim colList(ReportSettings.SheetColumnCount) As Integer
            Dim nCol, nLevel, k, nRow As Integer

            For nCol = 1 To ReportSettings.SheetColumnCount
                sName = CStr(CellWriter.GetCell(AppContext.ActiveDocument.GetDocument().VariableSheet(), 5, nCol))
                If sName <> "" Then
                    ' Names containing the marker text get one tag, and all other names get a
                    ' second tag. Only the second kind is looked up among LevelNames.
                    If InStr(sName, StringTable.GetString(198807)) <> 0 Then
                        AppContext.ActiveDocument.GetDocument().VariableSheet().SetValue(4, nCol - 1, StringTable.GetString(476995) & sName & StringTable.GetString(36888))
                    Else
                        For nLevel = 1 To ReportSettings.SheetColumnCount
                            ' The comparison is case-insensitive on the sheet side only, because
                            ' only sName is upper-cased, so LevelNames entries must already be
                            ' upper case to match.
                            If UCase(sName) = ReportSettings.LevelNames(nLevel) Then
                                nFound = nFound + 1
                                colList(nFound) = nLevel
                                Exit For
                            End If
                        Next nLevel
                        AppContext.ActiveDocument.GetDocument().VariableSheet().SetValue(4, nCol - 1, StringTable.GetString(427778) & sName & StringTable.GetString(36888))
                    End If
                End If
            Next nCol

            If nFound > 0 Then
                ' Shrinks the array to indices 0..nFound, so the sort covers exactly the filled
                ' slots.
                ReDim Preserve colList(nFound)
                ' Sorting puts repeated levels next to each other. For example, levels found in
                ' the order 3, 1, 3 become 0, 1, 3, 3, so k=1 and k=2 are processed and k=3 is
                ' skipped as a repeat.
                Array.Sort(colList, 1, nFound)
                For k = 1 To nFound
                    If colList(k) <> colList(k - 1) Then
                        ValueLabelManager.AddValueLabel(ReportSettings.Columns(colList(k)))
                        ' The list length is the larger of the observation counts of the value
                        ' column and the label column to its right, so neither column is cut
                        ' short.
                        valueCount = CellWriter.CountObservations(colList(k), AppContext.ActiveDocument.GetDocument().DataSheet().NonEmptyRowCount)
                        nextCount = CellWriter.CountObservations(colList(k) + 1, AppContext.ActiveDocument.GetDocument().DataSheet().NonEmptyRowCount)
                        valueCount = MathHelper.MaxOf(valueCount, nextCount)
                        ' Fills whichever list ValueLabels.CurrentIndex selects once AddValueLabel
                        ' has run.
                        With AppContext.ActiveDocument.GetDocument().ValueLabels.Lists(AppContext.ActiveDocument.GetDocument().ValueLabels.CurrentIndex)
                            .NumValueLabels = valueCount
                            ' Both arrays get valueCount + 1 slots because rows are stored from
                            ' index 1, and slot 0 is left unused.
                            .Values = New String(valueCount) {}
                            .Labels = New String(valueCount) {}
                            For nRow = 1 To valueCount
                                .Values(nRow) = CStr(CellWriter.GetCell(AppContext.ActiveDocument.GetDocument().DataSheet(), nRow, colList(k)))
                                .Labels(nRow) = CStr(CellWriter.GetCell(AppContext.ActiveDocument.GetDocument().DataSheet(), nRow, colList(k) + 1))
                            Next nRow
                        End With
                    End If
                Next k
            End If
        End Sub

        Private Sub CollectTransformedVariables()
            Dim sNewTransform As String = ""
            Dim sUpper As String
            Dim tVar As ImportModels.VarInfoType
            Dim nVarNo As Integer

            For nVarNo = 1 To ReportSettings.SheetColumnCount
                CellWriter.ReadVarInfo(ImportModels.ChartColumnCodes.Type2, nVarNo, tVar)
                ' MarkTransforms(False, False) runs once for every variable with a non-empty
                ' transform, not once per call.
                If tVar.Transform <> "" Then
                    AppContext.ActiveDocument.GetDocument().MarkTransforms(False, False)
                    sUpper = UCase(tVar.Transform)
                    If Strings.Left(sUpper, 6) = StringTable.GetString(477006) Then
                        ' Must be cleared before each call, because BuildRangeSpec returns without
                        ' assigning sResult on any rejected input, and the previous variable's
                        ' result would otherwise be written again.
                        sNewTransform = ""
                        BuildRangeSpec(tVar.Transform, sNewTransform)
                        If sNewTransform <> "" Then
                        CellWriter.WriteVarInfo(sNewTransform, ImportModels.ChartColumnCodes.Type2, nVarNo)
                        ' ExtraNote is form state that accumulates variable numbers joined by a
                        ' separator string across the loop, starting without a leading separator.
                        If ExtraNote = "" Then
                            ExtraNote = CStr(nVarNo)
                        Else
                            ExtraNote = ExtraNote & StringTable.GetString(191313) & CStr(nVarNo)
                        End If
                        End If
                    End If
                End If
            Next nVarNo
        End Sub

        Private Sub BuildRangeSpec(ByVal sTransform As String, ByRef sResult As String)
            Dim sTail As String
            Dim dFirst, dFlag As Double
            Dim nParts As Integer
            Dim sError As String = ""
            Dim bHasRows As Boolean = False
            Dim args() As DataTypes.ValueType
            Dim nObs, nFirstCount, nRows, nThirdCount As Integer
            Dim nTokens As Integer = 0
            Dim nStatus As Integer = 0
            Dim nMaxVars As Integer = ReportSettings.SheetColumnCount
            Dim tokens() As DataTypes.ValueType
            Dim ranges() As Variables.RangeBounds
            Dim values() As Object
            Dim nChar, nRow As Integer

            ' Every row read below is bounded by this total observation count.
            nObs = CellWriter.GetCount()
            ' Inputs of 12 characters or fewer are rejected and leave sResult unchanged.
            If Len(sTransform) <= 12 Then
                Exit Sub
            End If
            ' Drops the first seven characters and the last one. For example, a 13-character
            ' transform keeps characters 8 through 12.
            sTransform = Trim(Mid(sTransform, 8, Len(sTransform) - 8))
            nParts = 0
            dFlag = -1

            ' The scan skips the first and last characters, so a separator in either position is
            ' not counted. At the third separator, the numeric tail becomes the flag and the text
            ' is cut before that separator.
            For nChar = 2 To Len(sTransform) - 1
                If Mid(sTransform, nChar, 1) = StringTable.GetString(37148) Then
                    nParts = nParts + 1
                    If nParts = 3 Then
                        sTail = Strings.Right(sTransform, Len(sTransform) - nChar)
                        If IsNumeric(sTail) Then
                            dFlag = MathHelper.ToDouble(sTail)
                        End If
                        sTransform = Strings.Left(sTransform, nChar - 1)
                        Exit For
                    End If
                End If
            Next nChar

            ' Only a flag of exactly 0 or 1 continues. A missing or non-numeric tail leaves dFlag
            ' at -1 and ends here.
            If Not (dFlag = 1 Or dFlag = 0) Then
                Exit Sub
            End If
            dFirst = dFlag
            If nParts <> 3 Then
                Exit Sub
            End If

            ReDim tokens(1)
            FormulaParser2.ParseTokens(sTransform, nTokens, tokens, nMaxVars, sError)
            If sError > "" Then
                Exit Sub
            End If
            ' The remaining text must parse into exactly three variable tokens: the target
            ' variable, a value column and a label column.
            If nTokens <> 3 Then
                Exit Sub
            End If

            ' All three tokens are forced to text, so records are read as strings regardless of
            ' each column's stored type.
            tokens(1).InternalType = FENBEFEN.Enums._InternalType.Text
            tokens(2).InternalType = FENBEFEN.Enums._InternalType.Text
            tokens(3).InternalType = FENBEFEN.Enums._InternalType.Text

            ReDim args(2)
            args(1) = tokens(2)
            args(2) = tokens(3)

            nFirstCount = CellWriter.CountObservations(tokens(1).VarNo, nObs)
            nRows = CellWriter.CountObservations(tokens(2).VarNo, nObs)
            nThirdCount = CellWriter.CountObservations(tokens(3).VarNo, nObs)
            ' Rows are limited to the shorter of the value and label columns, so every pair has
            ' both sides read.
            If nThirdCount < nRows Then
                nRows = nThirdCount
            End If

            ReDim ranges(nRows)
            ReDim values(nMaxVars)
            For nRow = 1 To nRows
                CellWriter.ReadRecord(nRow, 2, args, values, nStatus)
                ' ReadRecord fills values by variable number, so each side is picked out by its
                ' token's VarNo.
                ranges(nRow).ValueText = CStr(values(args(1).VarNo))
                ranges(nRow).LabelText = CStr(values(args(2).VarNo))
            Next nRow

            ' The result starts with the target variable's column name, followed by one entry per
            ' row whose value is non-empty.
            sResult = StringTable.GetString(477019) & ReportSettings.Columns(tokens(1).VarNo) & DataTypes.TermSeparator & StringTable.GetString(50054)
            For nRow = 1 To nRows
                If ranges(nRow).ValueText <> "" Then
                    ' Puts the separator only between entries, never before the first.
                    If bHasRows Then
                        sResult = sResult & DataTypes.InteractionSymbol & StringTable.GetString(50054)
                    End If
                    bHasRows = True
                    ' Numeric values and labels are written bare, and anything else goes through
                    ' QuoteText.
                    If IsNumeric(ranges(nRow).ValueText) Then
                        sResult = sResult & ranges(nRow).ValueText
                    Else
                        sResult = sResult & ValueFormatter.QuoteText(ranges(nRow).ValueText, False)
                    End If
                    sResult = sResult & StringTable.GetString(231553)
                    If ranges(nRow).LabelText <> "" Then
                        If IsNumeric(ranges(nRow).LabelText) Then
                            sResult = sResult & ranges(nRow).LabelText
                        Else
                            sResult = sResult & ValueFormatter.QuoteText(ranges(nRow).LabelText, False)
                        End If
                    Else
                        ' An empty label gets this fixed text in place of a quoted empty string.
                        sResult = sResult & StringTable.GetString(428162)
                    End If
                End If
            Next nRow

            ' The closing separator is added only when at least one entry was written.
            sResult = sResult & If(bHasRows, DataTypes.InteractionSymbol & StringTable.GetString(50054), "") & StringTable.GetString(477034)
            sResult = sResult & StringTable.GetString(36888)
        End Sub

        Public Sub BuildNumberedNames(ByVal sAddress As String, ByVal nCount As Integer, ByRef sNames() As String)
            Dim s1 As String = ""
            Dim jChar As Integer

            ' Scans from the end, so s1 is the address up to the last marker character. Without a
            ' marker, s1 stays empty.
            For jChar = Len(sAddress) To 1 Step -1
                If Mid(sAddress, jChar, 1) = StringTable.GetString(198807) Then
                    If jChar > 1 Then
                        s1 = Strings.Left(sAddress, jChar - 1)
                    Else
                        s1 = ""
                    End If
                    Exit For
                End If
            Next jChar

            ' Produces nCount + 1 names, numbered from 0. For example, nCount = 2 gives names
            ' ending in 0, 1 and 2.
            ReDim sNames(nCount)
            For jChar = 0 To nCount
                sNames(jChar) = s1 & StringTable.GetString(477059) & CStr(jChar)
            Next jChar
            s1 = ""
        End Sub

        Public Sub WriteVariableInfo(ByVal nVarNo As Integer, ByRef tInfo As FileApi.NDBVarInfoType, ByVal bNameOnly As Boolean)
            Try
                ' In name-only mode only the name column is written, and every other field is left
                ' as it is.
                If bNameOnly Then
                    CellWriter.WriteVarInfo(tInfo.Name, ImportModels.ChartColumnCodes.Name, nVarNo)
                    Exit Sub
                End If
                CellWriter.WriteVarInfo(tInfo.Label, ImportModels.ChartColumnCodes.Label3, nVarNo)
                ' For data type 2 the text replacement is done on the caller's tInfo because it is
                ' passed ByRef, so the caller sees the altered Format afterwards.
                If tInfo.DataType = 2 Then
                    tInfo.Format = Replace(tInfo.Format, StringTable.GetString(477064), StringTable.GetString(352819), 1, -1, CompareMethod.Binary)
                End If
                CellWriter.WriteVarInfo(tInfo.Format, ImportModels.ChartColumnCodes.FormatDefinition, nVarNo)
                CellWriter.WriteVarInfo(tInfo.DataType, ImportModels.ChartColumnCodes.ConfigKey, nVarNo)
                ' Data type 0 also resets the column's formatting after the type is stored.
                If tInfo.DataType = 0 Then
                    CellWriter.ResetColumnFormat(nVarNo)
                End If
                CellWriter.WriteVarInfo(tInfo.ValueLabel, ImportModels.ChartColumnCodes.Labels, nVarNo)
                CellWriter.WriteVarInfo(tInfo.Transform, ImportModels.ChartColumnCodes.Type2, nVarNo)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub LoadSheetsAndTables()
            Dim nHandle As Integer = 0
            ' These flags record what has been acquired, so the cleanup after the Try releases
            ' only what actually exists, on both the success and error paths.
            Dim nHandleCreated As Integer = 0
            Dim nOpened As Integer = 0
            Dim sName, sTemp As String
            Dim j, nSelected, nErr, nItems, nRows, nResult As Integer

            Try
                nOpened = 0
                nHandleCreated = 0
                nHandle = FileApi.CreateHandle()
                nHandleCreated = 1
                nOpened = 0

                If FileApi.OpenFile(nHandle, CInt(SourceFile.Type), FileApi.ToNativePath(_filePath)) = -1 Then
                    ' GetErrorText fills a preallocated buffer of spaces, and trimming removes the
                    ' unused padding.
                    sName = Space(255)
                    nErr = FileApi.GetErrorText(nHandle, sName)
                    sName = Trim(sName)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    If Len(sName) > 0 Then
                        MsgBox(sName, MsgBoxStyle.OkOnly)
                    Else
                        MsgBox(StringTable.GetString(477067), MsgBoxStyle.OkOnly)
                    End If
                    HasError = True
                    ' Exit Try jumps to the cleanup below, which releases the handle but skips
                    ' closing because nOpened is still 0.
                    Exit Try
                End If

                nOpened = 1
                ' Stays 1 when the file reports neither tables nor sheets, giving one pass with no
                ' Select call.
                nItems = 1
                _varCount = 0

                If FileApi.HasTables(nHandle) <> 0 Then
                    _importedRowCount = FileApi.GetTableCount(nHandle)
                    If _importedRowCount > 0 Then
                        ReDim TableNames(_importedRowCount - 1)
                        For j = 0 To _importedRowCount - 1
                            sName = Space(256)
                            nResult = FileApi.GetTableName(nHandle, j, sName)
                            TableNames(j) = StringSplitter.TrimBuffer(sName)
                            sTemp = ""
                        Next j
                        With ItemList
                            .SelectionMode = SelectionMode.One
                        End With
                        nItems = _importedRowCount
                    Else
                        SourceFile.HasTables = False
                    End If
                End If

                ' When a file has sheets, its sheet names replace any table names read above, and
                ' the list allows extended multi-selection rather than a single choice.
                If SourceFile.HasSheets Then
                    _sheetCount = FileApi.GetSheetCount(nHandle)
                    If _sheetCount > 0 Then
                        ReDim TableNames(_sheetCount - 1)
                        For j = 0 To _sheetCount - 1
                            sName = Space(256)
                            nResult = FileApi.GetSheetName(nHandle, j, sName)
                            TableNames(j) = StringSplitter.TrimBuffer(sName)
                            sTemp = ""
                        Next j
                        With ItemList
                            .SelectionMode = SelectionMode.MultiExtended
                        End With
                        nItems = _sheetCount
                    Else
                        SourceFile.HasSheets = False
                    End If
                End If

                ReDim _columnOrder(nItems)
                _importMode = 0
                ' Items without columns are left out of ItemList. _columnOrder maps each shown
                ' position, from 1, back to the item's 1-based index, so showing items 1 and 3
                ' stores _columnOrder(1)=1 and _columnOrder(2)=3.
                For j = 1 To nItems
                    If SourceFile.HasSheets Then
                        nSelected = FileApi.SelectSheet(nHandle, j - 1)
                    ElseIf _importedRowCount > 1 Then
                        nSelected = FileApi.SelectTable(nHandle, TableNames(j - 1))
                    End If
                    nRows = FileApi.GetColumnCount(nHandle)
                    If nRows > 0 Then
                        _importMode = _importMode + 1
                        _columnOrder(_importMode) = j
                        ItemList.Items.Add(TableNames(j - 1))
                    End If
                Next j

                If _importMode < 1 Then
                    MsgBox(StringTable.GetString(477132), MsgBoxStyle.OkOnly)
                    HasError = True
                    Exit Try
                End If
            Catch ex As Exception
                HasError = True
            End Try

            ' A close failure is reported separately and still sets HasError, even after an
            ' otherwise successful load.
            If nOpened = 1 Then
                If FileApi.CloseFile(nHandle) = -1 Then
                    HasError = True
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    MsgBox(ReportSettings.MessageTexts(485), MsgBoxStyle.OkOnly)
                End If
            End If
            If nHandleCreated = 1 Then
                FileApi.ReleaseHandle(nHandle)
                nHandleCreated = 0
            End If
        End Sub

    End Class

End Namespace
