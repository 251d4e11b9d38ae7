' Lays out the import form for the current source file and fills a text preview from the file's
' first lines. ConfigureLayout hides every optional panel, then shows and resizes panels by
' SourceFile.Type. It also builds the spreadsheet preview with two frozen settings rows above
' numbered, locked data rows, and sets MinStep, MaxStep and CurrentStep. LoadPreview reads up to
' 200 lines through _reader into DocumentBox, records _lineCount, _lastLineRead and LoadedRows,
' and for delimited files guesses a delimiter from the last line read. Read errors are shown in a
' message box and recorded in HasError rather than rethrown.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts from a hidden, base-size layout so that each file-type branch below only has to
    ''' reveal its own panels and add their heights.
    ''' </summary>
    Private Sub ConfigureLayout()
        Me.Height = 350 + ContentPanel.Height
        Me.Width = 900
        LeftPanel.Visible = False
        RightPanel.Visible = False
        SidePanel.Visible = False
        SubheadingPanel.Visible = False
        FooterPanel.Visible = False
        GB_ImportInfo.Visible = False
        GB_Encoding.Visible = False
        GB_DataPreview.Visible = False
        HeadingPanel.Visible = False
        GB_Progress.Visible = False
        Me.HeadingPanel.Dock = DockStyle.Fill
        ApplyButton.Enabled = False

        'Format the header renderer
        With _headerRenderer
            ' Copies the look of the document's own spreadsheet headers. The selected colours are
            ' then set to the normal ones, so selecting a cell does not recolour the preview
            ' headers.
            .WordWrap = AppContext.ActiveDocument.SpreadSheetHandler().ECRHR2.WordWrap
            .ActiveBackgroundColor = AppContext.ActiveDocument.SpreadSheetHandler().ECRHR2.ActiveBackgroundColor
            .NormalBackgroundColor = AppContext.ActiveDocument.SpreadSheetHandler().ECRHR2.NormalBackgroundColor
            .NormalGridLineColor = AppContext.ActiveDocument.SpreadSheetHandler().ECRHR2.NormalGridLineColor
            .SelectedActiveBackgroundColor = .NormalBackgroundColor
            .SelectedBackgroundColor = .NormalBackgroundColor
            .SelectedGridLineColor = .NormalGridLineColor
        End With

        'Create the checkbox cell type
        Dim cbt As New FarPoint.Win.Spread.CellType.CheckBoxCellType()
        'Customize the appearance
        With cbt
            .FocusRectangle = FarPoint.Win.FocusRectangle.None
            .TextAlign = FarPoint.Win.ButtonTextAlign.TextRightPictureLeft
            .TextTrue = StringTable.GetString(199614)
            .TextFalse = StringTable.GetString(199621)
            ' The four pictures cover the checkbox's unchecked and checked images, each drawn at
            ' 40% opacity.
            .Picture(0) = DpiScaler.ApplyOpacity(Icons.License_NotAccepted, 0.4, True)
            .Picture(1) = DpiScaler.ApplyOpacity(Icons.License_Accepted, 0.4, True)
            .Picture(2) = DpiScaler.ApplyOpacity(Icons.License_NotAccepted, 0.4, True)
            .Picture(3) = DpiScaler.ApplyOpacity(Icons.License_Accepted, 0.4, True)
        End With

        'Create the combo cell type
        Dim cbo As New FarPoint.Win.Spread.CellType.ComboBoxCellType()
        ' EditorValue is set to Index further down, so this row stores the chosen position 0, 1 or
        ' 2 rather than the item text.
        cbo.Items = New String() {StringTable.GetString(24271), StringTable.GetString(45176), StringTable.GetString(472657)}

        'Customize the cell types
        FPSPreview.Skin = AppContext.ActiveDocument.SpreadSheetHandler().GetSpread().Skin
        With FPSPreview_Sheet1
            .DefaultStyle.Font = FPSPreview.Font
            .ColumnHeader.DefaultStyle.Renderer = _headerRenderer
            .RowHeader.DefaultStyle.Renderer = _headerRenderer
            .DefaultStyle.CellType = AppContext.ActiveDocument.SpreadSheetHandler().TextCellType
            .Rows.Default.Height = DpiScaler.ScaleCoordinate(22)
            .ColumnHeader.Rows(0).Font = New Font(FPSPreview.Font, FontStyle.Bold)
            ' Two extra rows hold the settings rows. For example, DefaultPreviewRows = 10 gives 12
            ' rows, and the loop labels indexes 2 to 11 as 1 to 10.
            .RowCount = DefaultPreviewRows + 2
            .FrozenRowCount = 2 'Keep the two settings rows frozen
            For r As Integer = 3 To .RowCount
                .Rows(r - 1).Label = CStr(r - 2)
                .Rows(r - 1).Locked = True
            Next r
            ' Row 0 is the checkbox settings row and row 1 the combo row. Both stay unlocked so
            ' they can be edited, while data rows are locked.
            .Rows(0).CellType = cbt
            .Rows(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .Rows(0).BackColor = Color.LightYellow
            .Rows(0).ForeColor = Color.Black

            .RowHeader.Cells(0, 0).Font = New Font(FPSPreview.Font, FontStyle.Bold)
            .RowHeader.Cells(0, 0).ForeColor = Color.DarkGreen

            .Rows(1).CellType = cbo
            cbo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.Index
            .Rows(1).BackColor = Color.LightYellow 'Set look and feel. Rows are 0 based
            .Rows(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            .RowHeader.Cells(1, 0).Font = New Font(FPSPreview.Font, FontStyle.Bold)
            .RowHeader.Cells(1, 0).ForeColor = Color.DarkGreen
        End With

        ' These defaults hold for non-text sources. The ASCII branches lower MinStep to 1 before
        ' CurrentStep is taken from it at the end.
        MinStep = 2
        MaxStep = 3
        Me.Text = StringTable.GetString(472674) & SourceFile.Name(3) & StringTable.GetString(327220)

        Me.GB_DataPreview.LabelText = StringTable.GetString(472709) & ValueFormatter.Quote(SourceFile.Name(6), False) & StringTable.GetString(472732)

        Me.HeadingPanel.LabelText = StringTable.GetString(472709) & ValueFormatter.Quote(SourceFile.Name(6), False) & StringTable.GetString(472765)

        Select Case SourceFile.Type
            Case DataTypes._FileList.ASCII_Fixed, DataTypes._FileList.ASCII_Delimited
                Me.TopLabelPanel.LabelText = StringTable.GetString(472800)
                Me.SidePanel.Visible = True  'Adjust screen for fixed
                Me.SubheadingPanel.Visible = True
                Me.HeadingPanel.Visible = True
                Me.SubheadingPanel.LabelText = StringTable.GetString(472845)
                Me.InputBox.Text = ReportSettings.Delimiter
                Me.TitleLabel.Text = StringTable.GetString(472896)
                FixedUpdateBtn.Enabled = False
                ' Fixed and delimited files also show SidePanel, so its height is added on top of
                ' the CSV case. At scale 1 with a 40-pixel subheading and an 80-pixel side panel,
                ' the form grows by 320.
                Height += DpiScaler.ScaleCoordinate(200) + SidePanel.Height + SubheadingPanel.Height
                AcceptButton = Me.ResetButton
                Me.MinStep = 1
            Case DataTypes._FileList.ASCII_CSV
                Me.TopLabelPanel.LabelText = StringTable.GetString(473354)
                Me.SubheadingPanel.Visible = True
                Me.HeadingPanel.Visible = True
                Me.SubheadingPanel.LabelText = StringTable.GetString(473417)
                Height += DpiScaler.ScaleCoordinate(200) + SubheadingPanel.Height
                AcceptButton = Me.ResetButton
                Me.MinStep = 1
            ' Non-text sources use the data preview group instead of the heading panels.
            Case Else
                GB_DataPreview.Visible = True
                Label_DataPreviewNotes.Visible = False
                Panel_DataPreviewHeading.Visible = False
                Me.TopLabelPanel.LabelText = StringTable.GetString(473454)
                If (SourceFile.HasTables Or SourceFile.HasSheets) Then
                    FooterPanel.Visible = True
                    TablesUpdateBtn.Enabled = False
                    AcceptButton = CancelButton
                    ' CInt rounds to the nearest even integer on a .5 tie, so a 402-pixel client
                    ' width gives a column width of 100.
                    ItemList.ColumnWidth = CInt(ItemList.ClientSize.Width / 4)
                    If SourceFile.HasTables Then
                        Me.CaptionLabel.Text = StringTable.GetString(473515)
                        Me.SaveButton.Visible = False
                        Me.FooterLabel.Visible = False
                        ' The footer is shrunk before its doubled height is added, so a 100-pixel
                        ' footer becomes 65 and the form grows by 130.
                        FooterPanel.Height -= 35
                        Height += 2 * FooterPanel.Height
                    Else
                        Me.CaptionLabel.Text = StringTable.GetString(473582)
                        Me.SaveButton.Visible = True
                        Me.FooterLabel.Visible = True
                        ' The sheet case keeps the full footer and adds 1.6 times its height, for
                        ' example 160 for a 100-pixel footer. The result is rounded back to an
                        ' integer.
                        Me.Height = CInt(Height + 1.6 * FooterPanel.Height)
                    End If
                Else
                    Height += GB_ImportInfo.Height + 230
                End If
        End Select

        ' Runs after every branch, so the encoding group can appear alongside any file-type
        ' layout.
        If SourceFile.NeedsEncoding Then
            FillFormatList()
            GB_Encoding.Visible = True
        End If

        ' Must come last because the branches above may have changed MinStep.
        CurrentStep = MinStep
    End Sub

    ''' <summary>
    ''' Fills DocumentBox from the file and, for delimited files, selects a delimiter option. It
    ''' relies on DocumentBox already being empty, because text is appended to it.
    ''' </summary>
    Private Sub LoadPreview()
        Dim Values() As String
        Dim PValue As String
        Dim x As Integer
        Dim y As Integer
        Try
            ' The return value is not checked; a failed open surfaces through the Catch block only
            ' if the reader throws.
            Dim b As Boolean = _reader.Open(FileHelper.FileMode.Input, _filePath, False)
            PValue = ""
            ' Indexes 1 to 200 hold lines, so at most 200 are read; index 0 is unused.
            Values = New String(200) {}
            If Not _reader.AtEndOfFile() Then
                For x = 1 To 200
                    ' Each line has one string replaced by another before it is stored. The
                    ' delimiter test below relies on this when it looks for the replacement text.
                    _reader.ReadLine(PValue) : PValue = Replace(PValue, StringTable.GetString(327389), StringTable.GetString(473657))
                    Values(x) = PValue : _lineCount = x : _lastLineRead = x
                    If _reader.AtEndOfFile() Then
                        Exit For
                    End If
                Next x
            End If

            'Pad the preview to at least two lines
            Do While _lineCount < 2
                ' An empty file leaves _lineCount below 2, so padding entries are added until two
                ' preview lines exist.
                Values(_lineCount + 1) = StringTable.GetString(196649)
                _lineCount += 1
            Loop

            ' For example, 150 lines read with DefaultPreviewRows = 10 gives LoadedRows = 10.
            Me.LoadedRows = MathHelper.Min(_lineCount, DefaultPreviewRows)

            ' The separator is placed between lines only, with no trailing separator after the
            ' last one.
            For y = 1 To _lineCount - 1
                Me.DocumentBox.Text &= Values(y) & StringTable.GetString(196649)
            Next y
            Me.DocumentBox.Text &= Values(_lineCount)

            If SourceFile.Type = DataTypes._FileList.ASCII_Delimited Then
                ' Only the last line read is examined, and the first matching test wins. Finding
                ' the replacement text means the line originally held the replaced string, so that
                ' string becomes the delimiter.
                If InStr(Values(_lineCount), StringTable.GetString(473657)) Then
                    Me.OptionThree.Checked = True
                    SourceFile.Delimiter = StringTable.GetString(327389)
                ElseIf InStr(Values(_lineCount), DataTypes.InteractionSymbol) Then
                    ' When the interaction symbol equals the string tested in a later branch,
                    ' OptionFour is ticked, matching that branch.
                    If DataTypes.InteractionSymbol = StringTable.GetString(76846) Then
                        Me.OptionFour.Checked = True
                    Else
                        Me.OptionFive.Checked = True
                    End If
                    SourceFile.Delimiter = DataTypes.InteractionSymbol

                ElseIf InStr(Values(_lineCount), StringTable.GetString(37148)) Then
                    Me.OptionFive.Checked = True
                    SourceFile.Delimiter = StringTable.GetString(37148)
                ElseIf InStr(Values(_lineCount), StringTable.GetString(50054)) Then
                    Me.OptionTwo.Checked = True
                    SourceFile.Delimiter = StringTable.GetString(50054)
                ElseIf InStr(Values(_lineCount), StringTable.GetString(76846)) Then
                    Me.OptionFour.Checked = True
                    SourceFile.Delimiter = StringTable.GetString(76846)
                Else
                    ' No known separator was found, so the delimiter is left empty for the user to
                    ' choose.
                    Me.OptionOne.Checked = True
                    SourceFile.Delimiter = "" 'Dont pick one
                End If
            End If

        Catch oError As Exception
            ' The preview text is replaced with a fixed message, and the cursor is reset before
            ' the modal message box so the wait cursor does not remain.
            Me.DocumentBox.Text = StringTable.GetString(473660)
            Cursor.Current = Cursors.Default
            Dim Msg As MsgBoxResult = MsgBox(ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number, "") & StringTable.GetString(50054) & ErrorToString(Err.Number), MsgBoxStyle.OkOnly)
            Me.HasError = True
        End Try

        ' Runs after both the success path and the handled error, so the reader is closed whether
        ' or not reading failed.
        Dim closed As Boolean = _reader.Close()
    End Sub

End Class
End Namespace
