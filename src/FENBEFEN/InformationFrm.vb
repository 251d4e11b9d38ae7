' Shows a modal information or yes/no dialog with an icon, a rich-text message and an optional
' check box that the user can tick so the message is not shown again. ShowMessage creates a new
' instance, lets ShowInformation configure and show it, then disposes it. The click handlers turn
' the pressed button into Yes/No or OK/Cancel according to _buttons. The Closing handler copies
' the check box into _isFlagSet, which ShowInformation returns through its ByRef CheckBox
' argument. ShowNoDataNotice uses this path to warn when there are no graphics and stores the
' user's choice.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class InformationFrm
    Private FormLoadedBefore As Boolean
    Friend _resultValue As Integer
    Private PreviousForm As Form
    Friend _isFlagSet As Boolean
    Friend _buttons As Windows.Forms.MessageBoxButtons

    Private Sub Form_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Load can fire again on the same instance, so scaling and translation are applied only
        ' the first time.
        If FormLoadedBefore = False Then
            DpiScaler.SetScaling(Me, False)
            ' PreviousForm is already set by ShowInformation, because Load runs inside ShowDialog.
            ProgressReporter.ChangeFrmToTT(ProgressReporter.DialogKind.Information, PreviousForm, Me)
            NoteWriter.ChangeLanguage(Me, NoteWriter.LanguageKind.Current)
            FormLoadedBefore = True
        End If
    End Sub

    Private Sub Form_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing fires for every way of closing, including the title-bar close box, so the check
        ' box state is always captured.
        _isFlagSet = CheckBox_NoMoreMessage.Checked
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As System.EventArgs) Handles OKBtn.Click
        ' With YesNo the same two buttons stand for Yes and No instead of OK and Cancel.
        Select Case _buttons
            Case Windows.Forms.MessageBoxButtons.YesNo
                DialogResult = System.Windows.Forms.DialogResult.Yes
            Case Else
                DialogResult = System.Windows.Forms.DialogResult.OK
        End Select
        Close()
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As System.EventArgs) Handles CancelBtn.Click
        Select Case _buttons
            Case Windows.Forms.MessageBoxButtons.YesNo
                DialogResult = System.Windows.Forms.DialogResult.No
            Case Else
                DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Select
        Close()
    End Sub

    Private Function ShowInformation(ByVal Message As String, ByVal MessagebOX As String, ByRef Icon As Icon,
                            ByVal Width As Integer, ByVal Height As Integer, ByRef BasicForm As System.Windows.Forms.Form,
                            ByVal CheckBoxVisible As Boolean, ByRef CheckBox As Integer,
                            MessageBoxButtons As MessageBoxButtons) As System.Windows.Forms.DialogResult

        Me.Text = Message
        Me.PictureBoxNC1.Image = DpiScaler.ApplyOpacity(Icon.ToBitmap, 1, True)
        ' An Integer compared with Nothing means zero, so passing 0 for either size keeps the
        ' designer size.
        If Not Width = Nothing And Not Height = Nothing Then Me.Size = New Size(Width, Height)
        PreviousForm = BasicForm
        Me.CheckBox_NoMoreMessage.Visible = CheckBoxVisible
        ' Any nonzero value ticks the box.
        Me.CheckBox_NoMoreMessage.Checked = CheckBox
        NoteWriter.SetRichText(Me.RichTextBox_Notes, MessagebOX)
        Me._buttons = MessageBoxButtons
        Select Case Me._buttons
            Case Windows.Forms.MessageBoxButtons.YesNo   '(Basic.GetResString(738)) = Yes
                Me.OKBtn.Text = LanguageManager.GetStringByID(204745)
                Me.CancelBtn.Text = LanguageManager.GetStringByID(204754)
            Case Else
                ' Only plain OK moves the OK button into the Cancel button's place.
                If Me._buttons = Windows.Forms.MessageBoxButtons.OK Then
                    Me.OKBtn.Left = Me.CancelBtn.Left
                    Me.CancelBtn.Visible = False 'Arrows of "CancelBtn" and "PanelNC1" can not be dragged and while "Hide" cannot used to hide the cancel button unless, it's location must changed!
                End If
                Me.OKBtn.Text = "OK"
                Me.CancelBtn.Text = "Cancel"
        End Select
        ShowInformation = ShowDialog()
        Dim consolidationDialogResult = DialogResult
        ' CInt(True) is -1, so Math.Abs turns a ticked box into 1 and an unticked one into 0. A
        ' hidden check box always returns 0.
        If CheckBoxVisible = True Then CheckBox = Math.Abs(CInt(_isFlagSet)) Else CheckBox = 0
        Return consolidationDialogResult
    End Function

    Friend Function ShowMessage(ByVal Message As String, ByVal MessagebOX As String, ByRef Icon As Icon,
                            ByVal Width As Integer, ByVal Height As Integer, ByRef BasicForm As System.Windows.Forms.Form,
                            ByVal CheckBoxVisible As Boolean, ByRef CheckBox As Integer, Optional MessageBoxButtons As MessageBoxButtons = MessageBoxButtons.OK) As System.Windows.Forms.DialogResult
        Dim InformationForm As New InformationFrm
        ' The function's return value is ignored. The result is read from the instance's
        ' DialogResult before Dispose.
        InformationForm.ShowInformation(Message, MessagebOX, Icon, Width, Height, BasicForm, CheckBoxVisible, CheckBox, MessageBoxButtons)
        ShowMessage = InformationForm.DialogResult
        InformationForm.Dispose()
    End Function

    Friend Sub ShowNoDataNotice(ByVal GraphicsInitType As Enums._GraphicsInitType, ByRef BasicForm As Form)
        ' The notice appears only when no graphics exist, for the no-data panel, and only until it
        ' has been shown once.
        If ReportSettings.GraphicsNum = 0 And GraphicsInitType = Enums._GraphicsInitType.PanelFrmNoData Then
            If Not ReportSettings.NoDataNoticeShown Then
                ' GraphicsNum, which is 0 here, starts the box unchecked and receives 1 back if
                ' the user ticks it.
                ShowMessage(LanguageManager.GetStringByID(204761), CStr(1422),
                                 SystemIcons.Information, 666, 480, BasicForm, True, ReportSettings.GraphicsNum, MessageBoxButtons.OK)
                If ReportSettings.GraphicsNum = 1 Then
                    ' Stores the ticked state in the user settings.
                    DpiScaler.SaveSetting(DpiScaler.ConfigStore.UserSettings, LanguageManager.GetStringByID(163172), LanguageManager.GetStringByID(204768), Trim(CStr(ReportSettings.GraphicsNum)), True)
                End If
                ReportSettings.NoDataNoticeShown = True
            End If
        End If
    End Sub
End Class
End Namespace
