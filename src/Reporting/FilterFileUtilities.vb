' Saves spreadsheet ranges, filter conditions and whole filter states to uniquely named files in
' the report temp folder, and reads such files back into a sheet or into the main form's filter.
' Every writer deletes any file with the same name first, opens a FileListReader for output and
' returns the file name. If anything throws, the writer closes the reader and returns an empty
' string. Readers check that the file exists, read values in exactly the order the matching writer
' wrote them, and close the reader after the Try block. The module also clears unlocked columns,
' deletes temp files by extension, trims a label from a command string and sets the sheet
' selection to a filter's columns.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace Reporting
Module FilterFileUtilities

    ''' <summary>
    ''' The name joins the temp folder, a string-table prefix, ScriptName and two non-negative
    ''' random numbers with separators, so repeated saves of one script rarely collide. Cells are
    ''' written column by column, top to bottom within each column. RestoreRangeFromTempFile walks
    ''' the range in the same order, so the two loops must stay matched.
    ''' </summary>
    Public Function WriteRangeToTempFile(ByRef sheetView1 As SheetView, ByVal RangeOutput As CellRange, ByVal ScriptName As String) As String
        Dim script As New FileListReader
        Try
            Dim FileName As String = ReportSettings.TempFolder & StringTable.GetString(1367899) & ScriptName & StringTable.GetString(77094) & Math.Abs(RandomSource.NextValue()) & StringTable.GetString(77094) & Math.Abs(RandomSource.NextValue()) & ReportSettings.TempExtension
            Dim f1 As New IO.FileInfo(FileName)
            If f1.Exists Then
                f1.Delete()
            End If
            Dim ok As Boolean = script.Open(FileHelper.FileMode.Output, FileName, False)
            ' The last indices are inclusive: a range at Row 4 with RowCount 3 covers rows 4, 5
            ' and 6.
            Dim MaxRow As Integer = RangeOutput.Row + RangeOutput.RowCount - 1
            Dim MaxCol As Integer = RangeOutput.Column + RangeOutput.ColumnCount - 1
            Dim i, j As Integer
            For j = RangeOutput.Column To MaxCol
                For i = RangeOutput.Row To MaxRow
                    ' Sheet indices are zero-based while CellWriter takes a one-based row and
                    ' column, hence the +1.
                    CellWriter.WriteObject(script, CellWriter.GetCellValue(sheetView1, i + 1, j + 1))
                Next
            Next
            ok = script.Close()
            WriteRangeToTempFile = FileName
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' Closing here keeps the reader from staying open when a write fails midway. Callers
            ' detect the failure by the empty name.
            Dim ok1 As Boolean = script.Close()
            WriteRangeToTempFile = ""
        End Try
    End Function

    ''' <summary>
    ''' Puts a range saved by WriteRangeToTempFile back into the same cells, in the order it was
    ''' written, and removes the file afterwards when deleteFile is set. A missing file leaves the
    ''' sheet unchanged.
    ''' </summary>
    Public Sub RestoreRangeFromTempFile(ByRef sheetView1 As SheetView, ByVal RangeInput As CellRange, ByVal FileName As String, ByVal deleteFile As Boolean)
        Dim script As New FileListReader
        Try
            If New IO.FileInfo(FileName).Exists Then
                Dim ok As Boolean = script.Open(FileHelper.FileMode.Input, FileName, False)
                ' This uses the same column-major order and one-based shift as
                ' WriteRangeToTempFile. A range of a different shape than the saved one would put
                ' values in the wrong cells.
                For j As Integer = RangeInput.Column To RangeInput.Column + RangeInput.ColumnCount - 1
                    For i As Integer = RangeInput.Row To RangeInput.Row + RangeInput.RowCount - 1
                        CellWriter.ReadCellValue(script, i + 1, j + 1, sheetView1)
                    Next
                Next
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
        End Try
        ' The close and the optional delete run after the Try block, so the file is removed even
        ' if reading it threw.
        Dim ok1 As Boolean = script.Close()
        If deleteFile Then FileHelper.DeleteFile(FileName)
    End Sub

    ''' <summary>
    ''' Arr is read from index 1 through NumCols, so element 0 is never saved. The file holds
    ''' NumCols first, then for each condition its Column, Operation and Value in that order, which
    ''' any reader must follow.
    ''' </summary>
    Public Function WriteConditionsToTempFile(ByVal NumCols As Integer, ByVal Arr() As ImportModels.FilterCondition) As String
        Dim script As New FileListReader
        Try
            Dim FileName As String = ReportSettings.TempFolder & StringTable.GetString(1367908) & Math.Abs(RandomSource.NextValue()) & StringTable.GetString(77094) & Math.Abs(RandomSource.NextValue()) & ReportSettings.TempExtension
            Dim f1 As New IO.FileInfo(FileName)
            If f1.Exists Then
                f1.Delete()
            End If
            Dim ok As Boolean = script.Open(FileHelper.FileMode.Output, FileName, False)
            script.WriteValue(NumCols)
            Dim i As Integer
            For i = 1 To NumCols
                script.WriteValue(Arr(i).Column)
                script.WriteValue(Arr(i).Operation)
                CellWriter.WriteObject(script, Arr(i).Value)
            Next
            ok = script.Close()
            WriteConditionsToTempFile = FileName
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Dim ok1 As Boolean = script.Close()
            WriteConditionsToTempFile = ""
        End Try
    End Function

    ''' <summary>
    ''' This uses the same naming scheme and error handling as WriteRangeToTempFile. The content
    ''' layout is left entirely to FilterEngine.SaveFilterState.
    ''' </summary>
    Public Function WriteFilterToTempFile(ByVal fltr As ImportModels.FilterType, ByVal ScriptName As String) As String
        Dim script As New FileListReader
        Try
            Dim FileName As String = ReportSettings.TempFolder & StringTable.GetString(1367899) & ScriptName & StringTable.GetString(77094) & Math.Abs(RandomSource.NextValue()) & StringTable.GetString(77094) & Math.Abs(RandomSource.NextValue()) & ReportSettings.TempExtension
            Dim f1 As New IO.FileInfo(FileName)
            If f1.Exists Then
                f1.Delete()
            End If
            Dim ok As Boolean = script.Open(FileHelper.FileMode.Output, FileName, False)
            FilterEngine.SaveFilterState(fltr, script)
            ok = script.Close()
            WriteFilterToTempFile = FileName
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Dim ok1 As Boolean = script.Close()
            WriteFilterToTempFile = ""
        End Try
    End Function

    ''' <summary>
    ''' The file holds a count followed by that many records, each a one-based row, a one-based
    ''' column and a cell value. Each target cell is cleared, formatting included, before its value
    ''' is read in.
    ''' </summary>
    Public Sub ApplyRangeClearsFromFile(ByRef sheetView1 As SheetView, ByRef ScriptName As String)
        Dim script As New FileListReader
        Try
            Dim f1 As New IO.FileInfo(ScriptName)
            If f1.Exists Then
                Dim ok As Boolean = script.Open(FileHelper.FileMode.Input, ScriptName, False)
                Dim LineCount As Integer = script.ReadInteger()
                ' Layout is suspended only for the main form's data sheet. The matching resume
                ' below runs after the Try block, so it also follows a failed read.
                If sheetView1 Is My.Forms.MainForm.DataSheet() Then
                    My.Forms.MainForm.SpreadControl().SuspendLayout()
                End If
                With sheetView1
                    Dim i, u, v As Integer
                    For i = 1 To LineCount
                        u = script.ReadInteger()
                        v = script.ReadInteger()
                        ' u and v are one-based, so 1 is subtracted for ClearRange while
                        ' ReadCellValue receives them as read.
                        .ClearRange(u - 1, v - 1, 1, 1, True)
                        CellWriter.ReadCellValue(script, u, v, sheetView1)
                    Next
                End With
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
        End Try
        Dim ok1 As Boolean = script.Close()
        If sheetView1 Is My.Forms.MainForm.DataSheet() Then
            My.Forms.MainForm.SpreadControl().ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the main form's current filter settings from the file, then runs
    ''' FilterEngine.RunValidation. A missing file leaves the filter untouched.
    ''' </summary>
    Public Sub LoadFilterFromFile(ByRef ScriptName As String)
        Dim script As New FileListReader
        Try
            Dim f1 As New IO.FileInfo(ScriptName)
            If f1.Exists Then
                Dim ok As Boolean = script.Open(FileHelper.FileMode.Input, ScriptName, False)
                FilterEngine.LoadFilterState(My.Forms.MainForm.Settings.Filter, script)
                FilterEngine.RunValidation()
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
        End Try
        Dim ok1 As Boolean = script.Close()

    End Sub

    ''' <summary>
    ''' Rows and columns are one-based. A column is cleared when it is unlocked or ForceClear is
    ''' set. The result stays False unless at least one column was cleared.
    ''' </summary>
    Public Function ClearUnlockedCells(ByVal StartLine As Integer, ByVal EndLine As Integer, ByVal StartCol As Integer, ByVal EndCol As Integer, ByVal ForceClear As Boolean) As Boolean
        Dim v As SheetView = My.Forms.MainForm.DataSheet()
        Dim c As Integer
        For c = StartCol To EndCol
            If Not My.Forms.MainForm.DataSheet().Columns(c - 1).Locked Or ForceClear Then
                ' Up to row 200000 a column is cleared in one call. Above that it is cleared one
                ' cell at a time from the bottom up, with a status message every 10000 rows, for
                ' example at rows 250000, 240000 and so on.
                If EndLine <= 200000 Then
                    v.ClearRange(StartLine - 1, c - 1, EndLine - StartLine + 1, 1, True)
                    ClearUnlockedCells = True
                Else
                    Dim i As Integer
                    For i = EndLine To StartLine Step -1
                        If i Mod 10000 = 0 Then
                            CellWriter.ShowStatus(StringTable.GetString(1368001) & CStr(c) & StringTable.GetString(477847) & CStr(i), False, True)
                        End If
                        v.ClearRange(i - 1, c - 1, 1, 1, True)
                        ClearUnlockedCells = True
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' With DeleteText set, any file whose extension contains a string-table text is deleted.
    ''' Otherwise only files whose extension equals ReportSettings.TempExtension are deleted. Each
    ''' path is rebuilt from the folder, a separator text and the file name.
    ''' </summary>
    Public Sub DeleteTempFiles(Optional ByVal DeleteText As Boolean = False)
        Dim di As New IO.DirectoryInfo(ReportSettings.TempFolder)
        Dim aryFi As IO.FileInfo() = di.GetFiles()
        Dim fi As IO.FileInfo
        If DeleteText Then
            For Each fi In aryFi
                If InStr(fi.Extension, StringTable.GetString(1368050)) Then
                    My.Computer.FileSystem.DeleteFile(di.ToString & StringTable.GetString(162435) & fi.Name)
                End If
            Next
        Else
            For Each fi In aryFi
                If fi.Extension = ReportSettings.TempExtension Then
                    My.Computer.FileSystem.DeleteFile(di.ToString & StringTable.GetString(162435) & fi.Name)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts running processes named like this executable. When this is the only one, the
    ''' DeleteTempFiles(True) pass runs; otherwise only files with the temp extension are removed.
    ''' </summary>
    Public Sub CleanupTempFilesIfSingleInstance()
        Dim Atual = Process.GetCurrentProcess()
        Dim NomeArq As String = Atual.MainModule.ModuleName
        Dim NomeProg As String = System.IO.Path.GetFileNameWithoutExtension(NomeArq)
        If Process.GetProcessesByName(NomeProg).Length = 1 Then
            DeleteTempFiles(True)
        Else
            DeleteTempFiles()
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the first and last occurrences of a delimiter character taken from
    ''' the string table. The text is cut to 25 characters plus a suffix, then wrapped in a prefix
    ''' and a suffix. An empty input gives an empty string.
    ''' </summary>
    Public Function ExtractSheetName(ByVal CmdLinux As String) As String
        Dim t As Integer = Len(CmdLinux)
        If CmdLinux <> "" Then
            Dim i As Integer
            Dim c As String
            Dim barraF, barraI As Integer
            For i = t To 1 Step -1
                c = Mid(CmdLinux, i, 1)
                If c = StringTable.GetString(198336) Then
                    barraF = i
                    Exit For
                End If
            Next
            For i = 1 To t
                c = Mid(CmdLinux, i, 1)
                If c = StringTable.GetString(198336) Then
                    barraI = i
                    Exit For
                End If
            Next
            ' When the delimiter appears once or not at all, the two positions are equal and the
            ' function returns an empty string.
            If barraF <= barraI Then Return ""
            c = Left(CmdLinux, (barraF - 1))
            ' With the delimiter at positions 3 and 8, Left keeps characters 1 to 7 and Right
            ' keeps the last 8-3-1 = 4, that is, characters 4 to 7.
            c = Right(c, (barraF - barraI - 1))
            If Len(c) > 25 Then c = Left(c, 25) & StringTable.GetString(554107)
            Return StringTable.GetString(464566) & ValueFormatter.FormatText(c, False) & StringTable.GetString(50054)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Collects the sheet columns named by the filter's complete conditions and selects them in row
    ''' index 8. Advanced conditions instead select column 0 of row index 9.
    ''' </summary>
    Public Sub ApplyFilterSelection(ByRef SheetWithFilter As SheetView, ByRef TheFilter As ImportModels.FilterType, Optional ByVal SetActiveCell As Boolean = True)
        Dim FirstCol As Integer = ReportSettings.SheetColumnCount
        Dim i, h As Integer
        Dim IsNew As Boolean
        Dim VarsUsed As Integer
        Dim vars(0) As Integer
        ' The array has one slot per condition plus an unused index 0, which is enough because
        ' each condition adds at most one entry.
        ReDim vars(TheFilter.NumConditions)
        Dim NuOf As Integer
        Dim t As Boolean
        For i = 1 To TheFilter.NumConditions
            If TheFilter.Conditions(i).ConditionComplete Then
                If TheFilter.Conditions(i).ConditionType = ImportModels.ConditionKind.Advanced Then
                    t = True
                Else
                    ' A variable number of zero or below is ignored and adds no selection.
                    NuOf = CellWriter.GetVariableNumber(TheFilter.Conditions(i).VarName)
                    If NuOf > 0 Then
                        IsNew = False
                        ' A variable number already in vars is skipped, so each column is added
                        ' only once.
                        For h = 1 To VarsUsed
                            If vars(h) = NuOf Then
                                IsNew = True
                                Exit For
                            End If
                        Next
                        If Not IsNew Then
                            VarsUsed += 1
                            ' FirstCol starts at SheetColumnCount and becomes the smallest variable
                            ' number seen.
                            FirstCol = CInt(MathHelper.MinValue(NuOf, FirstCol))
                            vars(VarsUsed) = NuOf
                        End If
                    End If
                End If
            End If
        Next
        ' Example: conditions on variables 5, 3 and 5 give vars 5 and 3 and FirstCol 3. The active
        ' cell becomes row 8, column 2, and cells at columns 4 and 2 are selected. With only
        ' advanced conditions, row 9, column 0 becomes active; with neither kind, the sheet is
        ' left as it is. When SetActiveCell is False, the existing selection is kept and these
        ' cells are added to it.
        If VarsUsed > 0 Or t Then
            If VarsUsed = 0 And t Then
                If SetActiveCell Then
                    SheetWithFilter.SetActiveCell(9, 0)
                    SheetWithFilter.Models.Selection.ClearSelection()
                End If
            Else
                If SetActiveCell Then
                    SheetWithFilter.SetActiveCell(8, FirstCol - 1)
                    SheetWithFilter.Models.Selection.ClearSelection()
                End If
                For i = 1 To VarsUsed
                    SheetWithFilter.Models.Selection.AddSelection(8, vars(i) - 1, 1, 1)
                Next
            End If
            If t Then
                SheetWithFilter.Models.Selection.AddSelection(9, 0, 1, 1)
            End If
        End If
    End Sub

End Module
End Namespace
