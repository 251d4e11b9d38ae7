' Handles the import form's preview grid, option controls and keyboard navigation, and runs the
' import itself. Grid edits, selection buttons and key presses turn sheet columns into import
' flags through ApplyColumnImportState, converting 0-based sheet columns to 1-based ones.
' Delimiter, file-type, format and table controls write their choices into SourceFile; a delimiter
' change rereads the file and lays out the sheet again. LoadFile is the entry point for the real
' import: it marks the work form busy, calls RunImport until that has once succeeded, then
' ImportData, and reports the outcome through the status line. RunImport picks a loader by
' SourceFile.Type and then trims the list of variables to import, and Rows with it, to what was
' actually found.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits Form

    ''' <summary>
    ''' Only edits in sheet rows 0 and 1, and only while _hasHeaderRow is set, count as import
    ''' toggles; the check box's new state becomes the import flag for that column.
    ''' </summary>
    Private Sub OnImportCheckBoxEdit(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs) Handles FPSPreview.EditChange

        If _hasHeaderRow Then
            If e.Row <= 1 Then
                If TypeOf e.EditingControl Is FarPoint.Win.FpCheckBox Then
                    Dim checkedValue As Boolean = CType(e.EditingControl, FarPoint.Win.FpCheckBox).Checked
                    ' Sheet columns are 0-based but ApplyColumnImportState takes a 1-based column, hence
                    ' the +1.
                    ApplyColumnImportState(e.Column + 1, checkedValue, CellWriter.GetColumnKind(CStr(FPSPreview_Sheet1.Columns(e.Column).Tag)), True)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows or hides each column whose tag IsImportColumn rejects, following the check box; import
    ''' columns keep their visibility. With no columns the loop does nothing.
    ''' </summary>
    Private Sub ApplyColumnVisibility(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_HideNonImportCols.CheckedChanged
        Dim i As Integer
        Dim sheet As FarPoint.Win.Spread.SheetView = FPSPreview_Sheet1
        For i = 1 To sheet.ColumnCount
            If CellWriter.IsImportColumn(CStr(sheet.Columns(i - 1).Tag)) = False Then
                sheet.Columns(i - 1).Visible = Not CType(CheckBox_HideNonImportCols, CheckBox).Checked
            End If
        Next i
    End Sub
    Private Sub OnSelectionCheckClick(ByVal sender As Object, ByVal e As EventArgs) Handles Button_ImportSelection.Click, Button_DoNotImportSelection.Click
        Dim i As Integer
        Dim firstColumn As Integer
        Dim importSelected As Boolean
        Dim selectionCount As Integer
        Dim lastColumn As Integer
        ' Both buttons share this handler, so the flag is True only when the sender's Name matches
        ' Button_ImportSelection; the other button clears the import flag.
        importSelected = ((CType(sender, Button).Name = CType(Button_ImportSelection, Control).Name))
        With FPSPreview_Sheet1
            selectionCount = .Models.Selection.Count
            For i = 1 To selectionCount
                firstColumn = .Models.Selection(i - 1).Column
                ' Each selected range is expanded column by column, for example a range starting
                ' at column 2 with ColumnCount 3 covers columns 2, 3 and 4.
                lastColumn = firstColumn + .Models.Selection(i - 1).ColumnCount - 1
                For j As Integer = firstColumn To lastColumn
                    ' The +1 converts the 0-based sheet column to the 1-based column
                    ' ApplyColumnImportState expects.
                    ApplyColumnImportState(j + 1, importSelected, CellWriter.GetColumnKind(CStr(.Columns(j).Tag)), True)
                Next
            Next i
        End With
    End Sub
    Private Sub OnSelectAllClick(ByVal sender As Object, ByVal e As EventArgs) Handles Button_SelectAllCols.Click
        With FPSPreview_Sheet1
            ' Drops any current selection and adds a single range from cell 0,0 spanning every row
            ' and column.
            .Models.Selection.ClearSelection() : .Models.Selection.AddSelection(0, 0, .RowCount, .ColumnCount)
        End With
    End Sub
    ''' <summary>
    ''' If OptionOne is already checked, the delimiter is reapplied directly. Otherwise checking
    ''' OptionOne raises its CheckedChanged event, which reaches OnDelimiterChanged with OptionOne
    ''' as sender. Either way the typed text becomes the delimiter.
    ''' </summary>
    Private Sub OnRadioClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondInputBox.TextChanged

        If CType(OptionOne, RadioButton).Checked Then
            OnDelimiterChanged(OptionOne, New System.EventArgs)
        Else
            CType(OptionOne, RadioButton).Checked = True
        End If

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the option being cleared and for the one being set, so the
    ''' Checked test lets only the newly checked option reparse. Nothing happens at all unless
    ''' _hasHeaderRow is set.
    ''' </summary>
    Private Sub OnDelimiterChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionOne.CheckedChanged, OptionTwo.CheckedChanged, OptionThree.CheckedChanged, OptionFour.CheckedChanged, OptionFive.CheckedChanged, OptionSix.CheckedChanged

        If _hasHeaderRow Then
            If CType(sender, RadioButton).Checked Then
                Select Case CType(sender, RadioButton).Name
                    Case CType(OptionFive, Control).Name
                        SourceFile.Delimiter = StringTable.GetString(37148)
                    Case CType(OptionFour, Control).Name
                        SourceFile.Delimiter = StringTable.GetString(76846)
                    Case CType(OptionOne, Control).Name
                        ' OptionOne takes the text box contents as typed, with no trimming or
                        ' length check.
                        SourceFile.Delimiter = CType(SecondInputBox, TextBox).Text
                    Case CType(OptionThree, Control).Name
                        SourceFile.Delimiter = StringTable.GetString(327389)
                    Case CType(OptionTwo, Control).Name
                        SourceFile.Delimiter = StringTable.GetString(50054)
                    Case CType(OptionSix, Control).Name
                        SourceFile.Delimiter = StringTable.GetString(476371)
                End Select
                ' The file is reread with the new delimiter before the sheet layout is rebuilt, so
                ' the layout sees the new columns.
                ImportFile()
                ApplySheetLayout(False)
            End If
        End If
    End Sub
    Private Sub OnDocumentScroll(ByVal sender As Object, ByVal e As EventArgs) Handles DocumentBox.VScroll
        LogoPicture.Invalidate()
    End Sub
    Private Sub OnFileTypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptionSeven.CheckedChanged, RB_FixedWidth.CheckedChanged
        ' OptionSeven checked means delimited; any other state of the pair means fixed width.
        If CType(OptionSeven, RadioButton).Checked Then
            SourceFile.Type = DataTypes._FileList.ASCII_Delimited
        Else
            SourceFile.Type = DataTypes._FileList.ASCII_Fixed
        End If
        IsDirty = True
    End Sub
    Private Sub OnFixedFormatTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles InputBox.TextChanged
        ' Only the typed text is upper-cased, so a match needs _encodingName to equal that
        ' upper-cased form. When they differ the form is dirty and the update button is enabled.
        ' The text is stored in SourceFile in both cases.
        If UCase(CType(InputBox, TextBox).Text) <> _encodingName Then
            IsDirty = True
            CType(FixedUpdateBtn, Control).Enabled = True
        Else
            IsDirty = False
            CType(FixedUpdateBtn, Control).Enabled = False
        End If
        SourceFile.FixedTextFileFormat = CType(InputBox, TextBox).Text
    End Sub
    Private Sub OnTableSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ItemList.SelectedIndexChanged
        Dim i As Integer
        Dim selectedIndex As Integer
        ' The dirty flag and update button change only when _hasHeaderRow is set, but the table
        ' list is rebuilt and resolved every time.
        If _hasHeaderRow Then
            IsDirty = True
            CType(TablesUpdateBtn, Control).Enabled = True
        End If
        With SourceFile
            .NumTablesImported = CType(ItemList, ListBox).SelectedIndices.Count
            ' With nothing selected, NumTablesImported is 0 and the array is redimensioned with
            ' upper bound -1, which leaves it empty.
            ReDim SourceFile.TablesImportedName(.NumTablesImported - 1)
            For i = 1 To .NumTablesImported
                selectedIndex = CType(ItemList, ListBox).SelectedIndices(i - 1)
                ' _columnOrder is read 1-based and holds 1-based positions into TableNames: list
                ' index 0 reads _columnOrder(1), and if that holds 3 the name is TableNames(2).
                SourceFile.TablesImportedName(i - 1) = TableNames(_columnOrder(selectedIndex + 1) - 1)
            Next i
        End With
        ResolveImportedTables()
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Keys are intercepted only while the preview grid has focus. In step 3, Left and Right
        ' move the active column by one, select that whole column, scroll it into view and notify
        ' the column hooks. Tab and Shift+Tab jump to fixed buttons. In other steps only Tab and
        ' Shift+Tab are redirected. Returning True marks the key as handled, so the base form does
        ' not process it.
        If CType(FPSPreview, Control).Focused = True Then
            If CurrentStep = 3 Then
                If keyData = Keys.Left Then
                    If FPSPreview_Sheet1.ActiveColumnIndex > 0 Then
                        FPSPreview_Sheet1.ActiveColumnIndex -= 1
                        FPSPreview_Sheet1.Models.Selection.ClearSelection()
                        FPSPreview_Sheet1.Models.Selection.AddSelection(-1, FPSPreview_Sheet1.ActiveColumnIndex, -1, 1) 'Select the selected column
                        FPSPreview.ShowColumn(0, FPSPreview_Sheet1.ActiveColumnIndex, FarPoint.Win.Spread.HorizontalPosition.Right) 'Scroll to the column
                        OnActiveColumnChanged(FPSPreview_Sheet1.ActiveColumnIndex)
                        OnColumnSelectionChanged(FPSPreview_Sheet1.ActiveColumnIndex)
                        Return True
                    End If
                ElseIf keyData = Keys.Right Then
                    If FPSPreview_Sheet1.ActiveColumnIndex < FPSPreview_Sheet1.ColumnCount - 1 Then
                        FPSPreview_Sheet1.ActiveColumnIndex = FPSPreview_Sheet1.ActiveColumnIndex + 1
                        FPSPreview_Sheet1.Models.Selection.ClearSelection()
                        FPSPreview_Sheet1.Models.Selection.AddSelection(-1, FPSPreview_Sheet1.ActiveColumnIndex, -1, 1) 'Select the selected column
                        FPSPreview.ShowColumn(0, FPSPreview_Sheet1.ActiveColumnIndex, FarPoint.Win.Spread.HorizontalPosition.Right) 'Scroll to the column
                        OnActiveColumnChanged(FPSPreview_Sheet1.ActiveColumnIndex)
                        OnColumnSelectionChanged(FPSPreview_Sheet1.ActiveColumnIndex)
                        Return True
                    End If
                ElseIf keyData = (Keys.Shift Or Keys.Tab) Then
                    Button_SelectAllCols.Focus()
                    Return True
                ElseIf keyData = Keys.Tab Then
                    Button_ImportSelection.Focus()
                    Return True
                Else 'Let the base function process the key
                    Return MyBase.ProcessCmdKey(msg, keyData)
                End If
            Else
                If keyData = (Keys.Shift Or Keys.Tab) Then
                    CType(CancelButton, Control).Focus()
                    Return True
                ElseIf keyData = Keys.Tab Then
                    CType(HelpButton, Control).Focus()
                    Return True
                Else 'Let the base function process the key
                    Return MyBase.ProcessCmdKey(msg, keyData)
                End If
            End If
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If

    End Function

    Private Sub OnActiveColumnChanged(ByVal column As Integer)
    End Sub
    Private Sub OnColumnSelectionChanged(ByVal column As Integer)
    End Sub

    ''' <summary>
    ''' ImportInProgress stays True for the whole run and is reset at the end, because the Catch
    ''' keeps exceptions from leaving early. The trimValues choice is kept in _trimValues and
    ''' selects which progress text is built. RunImport is skipped once an earlier call has set
    ''' _importSucceeded, so later calls go straight to ImportData with the data already loaded.
    ''' </summary>
    Friend Sub LoadFile(Optional ByVal trimValues As Boolean = False)

        AppContext.ActiveDocument.WorkForm.ImportInProgress = True
        _trimValues = trimValues
        If _trimValues Then
            _progressText = StringTable.GetString(476376) & ValueFormatter.FormatName(SourceFile.Name(3), False) & StringTable.GetString(1743)
        Else
            _progressText = StringTable.GetString(476376) & ValueFormatter.FormatName(SourceFile.Name(6), False) & StringTable.GetString(476397)
        End If

        HasError = False

        ' DataSpread layout is suspended before the Try and resumed after it, so a caught
        ' exception still reaches the resume.
        AppContext.ActiveDocument.WorkForm.DataSpread.SuspendLayout()
        Try

            ShowStatus(_progressText & StringTable.GetString(476402))

            If _importSucceeded = False Then
                RunImport()
            End If

            ImportData()

            If HasError = False Then
                CellWriter.ShowStatus(_progressText & StringTable.GetString(476427), False, True)
            Else
                CellWriter.ShowStatus(_progressText & StringTable.GetString(340974), False, True)
            End If

        Catch ex As Exception
            ' Any exception from RunImport or ImportData ends here: it shows the failure status
            ' and sets HasError instead of propagating.
            CellWriter.ShowStatus(_progressText & StringTable.GetString(340974), False, True)
            HasError = True
        End Try


        AppContext.ActiveDocument.WorkForm.DataSpread.ResumeLayout()
        AppContext.ActiveDocument.WorkForm.OutputSpread.ResumeLayout()
        Cursor.Current = Cursors.Default

        AppContext.ActiveDocument.WorkForm.ImportInProgress = False

    End Sub
    Private Sub RunImport()

        'This procedure checks if the file is defined correctly as to enable the import of the data.

        Dim i As Integer

        Try
            ' HasError and _varCount start from zero on every run, before any loader runs.
            HasError = False
            _varCount = 0

            ShowStatus(_progressText & StringTable.GetString(476470))

            Select Case SourceFile.Type

                Case DataTypes._FileList.ASCII_Fixed

                    ParseFixedWidthFile()

                Case DataTypes._FileList.ASCII_Delimited, DataTypes._FileList.ASCII_CSV

                    LoadFileData()


                ' These two types load nothing in this method, and the second Select also skips
                ' variable trimming for them.
                Case DataTypes._FileList.RenlevoSheet, DataTypes._FileList.RenlevoCompressedSheet


                Case Else

                    ' Files with tables or sheets load their list first. In _importMode 1 only the
                    ' table at _columnOrder(1) is loaded. Otherwise each resolved table is loaded
                    ' in turn, with its name in the progress text.
                    If (SourceFile.HasTables) Or (SourceFile.HasSheets) Then

                        LoadSheetsAndTables()
                        ' Leaves before any entries load, with _importSucceeded left as it was.
                        If HasError = True Then Exit Sub

                        If _importMode = 1 Then

                            SourceFile.NumTablesImported = 1
                            ReDim SourceFile.TablesImported(0)
                            SourceFile.TablesImported(0) = _columnOrder(1)

                            LoadEntries(SourceFile.TablesImported(0))

                        Else

                            ResolveImportedTables()

                            For i = 1 To SourceFile.NumTablesImported
                                ShowStatus(_progressText & StringTable.GetString(476503) & SourceFile.TablesImportedName(i - 1))
                                LoadEntries(SourceFile.TablesImported(i - 1))
                            Next i

                        End If

                    Else 'For all other file types

                        LoadEntries(1)

                    End If

            End Select

            Select Case SourceFile.Type

                Case DataTypes._FileList.RenlevoSheet, DataTypes._FileList.RenlevoCompressedSheet

                Case Else

                    ' Comparing an Integer to Nothing compares it to 0, so a count of zero means
                    ' import everything. ImportVar is then filled with 1 to n at indices 1 to n,
                    ' and index 0 is not used.
                    If SourceFile.NumVarsToImport = Nothing Then 'All variables have to be imported

                        SourceFile.NumVarsToImport = _varCount

                        ReDim SourceFile.ImportVar(_varCount)

                        For i = 1 To SourceFile.NumVarsToImport
                            SourceFile.ImportVar(i) = i
                        Next i

                    Else 'Some variables are to be imported

                        With SourceFile

                            Dim keepPos As Integer
                            ' The loop's upper bound is fixed when the loop starts, so lowering
                            ' NumVarsToImport inside it does not shorten the loop. For example,
                            ' with _varCount 4 and ImportVar(1 to 3) holding 2, 5 and 4, the 5 is
                            ' dropped and the count becomes 2. ImportVar(1) stays 2, ImportVar(2)
                            ' becomes 4, and the ReDim then cuts the array to that length.
                            For i = 1 To .NumVarsToImport
                                ' Entries that point past the variables actually found are cleared
                                ' and not counted; the others are moved forward in order.
                                If .ImportVar(i) > _varCount Then
                                    .NumVarsToImport = .NumVarsToImport - 1 'Reduce the number of variables to import
                                    .ImportVar(i) = Nothing
                                Else
                                    keepPos += 1
                                    .ImportVar(keepPos) = .ImportVar(i)
                                End If
                            Next i

                            ReDim Preserve .ImportVar(.NumVarsToImport)

                        End With

                    End If

                    ' When only some variables are kept, the matching Rows are moved forward in
                    ' ascending index order and the array is cut to the kept count. Continuing the
                    ' example, Rows(1) takes Rows(2), Rows(2) takes Rows(4), and Rows ends with
                    ' upper bound 2.
                    If _varCount <> SourceFile.NumVarsToImport Then 'resize the array only if it changes the number

                        Dim importPos As Integer

                        For i = 1 To _varCount

                            If SourceFile.ImportVar.Contains(i) Then
                                importPos += 1
                                Rows(importPos) = Rows(i)
                            End If

                        Next i

                        ReDim Preserve Rows(SourceFile.NumVarsToImport)
                    End If


            End Select


            ' This is set only after loading and trimming both finish; it is what lets LoadFile
            ' skip RunImport on later calls.
            _importSucceeded = True

        Catch ex As Exception

            Cursor.Current = Cursors.Default
            ' The message joins a message text, Err.Number and its error text. It is shown in a
            ' message box, and the exception is not rethrown; callers see the failure only through
            ' HasError and _importSucceeded.
            Dim errorParts As String() = {ReportSettings.MessageTexts(484), StringTable.GetString(327846), Format(Err.Number, ""), StringTable.GetString(50054), ErrorToString(Err.Number)}
            MsgBox(String.Concat(errorParts))
            HasError = True

            _importSucceeded = False
        End Try

    End Sub

End Class
End Namespace
