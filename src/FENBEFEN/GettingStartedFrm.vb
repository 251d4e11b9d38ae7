' A getting-started help dialog. On its first load it reprocesses each button image through
' DpiScaler, centres itself and positions itself against the owner form. It then shows the stored
' NoMoreMessage setting in the checkbox. Load sets the Loaded flag last, and every handler checks
' that flag, so events raised during setup do nothing. Ticking the checkbox saves the choice to
' the INI store straight away.
Imports Reporting

Namespace FENBEFEN
Public NotInheritable Class GettingStartedFrm

    ''' <summary>
    ''' Stays False until Load finishes. This makes setup run once and stops handlers from acting on
    ''' events raised during initialisation.
    ''' </summary>
    Dim Loaded As Boolean
    ''' <summary>
    ''' Read only in Load, where it is passed to PositionDialog to place this dialog relative to it.
    ''' </summary>
    Friend _ownerForm As Form

    Private Sub GettingStartedFrm_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        If Loaded = False Then
            Btn_GettingStartedVideo.Image = DpiScaler.ApplyOpacity(Btn_GettingStartedVideo.Image, 1.0, True)
            Btn_DemoVideo.Image = DpiScaler.ApplyOpacity(Btn_DemoVideo.Image, 1.0, True)
            Btn_TrainingVideos.Image = DpiScaler.ApplyOpacity(Btn_TrainingVideos.Image, 1.0, True)
            Btn_Documentation.Image = DpiScaler.ApplyOpacity(Btn_Documentation.Image, 1.0, True)
            Btn_ContactUs.Image = DpiScaler.ApplyOpacity(Btn_ContactUs.Image, 1.0, True)

            DpiScaler.CentreForm(Me, False)

            ProgressReporter.PositionDialog(ProgressReporter.DialogKind.Help, _ownerForm, Me)

            ' Assigning Checked can raise CheckedChanged; that handler does nothing yet because
            ' Loaded is still False, so the stored value is not written back during load.
            Me.CheckBox_NoMoreMessage.Checked = ReportSettings.NoMoreMessage = 1
            Loaded = True
        End If
    End Sub

    Private Sub CheckBox_NoMoreMessage_CheckedChanged(Sender As System.Object, e As System.EventArgs) Handles CheckBox_NoMoreMessage.CheckedChanged
        '12.0.01  added test for loaded
        If Loaded Then
            ' In VB, CInt(True) is -1, so Math.Abs turns checked into 1 and unchecked into 0. This
            ' matches the = 1 test in Load.
            ReportSettings.NoMoreMessage = (Math.Abs(CInt(Me.CheckBox_NoMoreMessage.Checked)))
            DpiScaler.WriteINI(DpiScaler.ConfigStore.MySettings, "INIT", "NoMoreMessage", CStr(ReportSettings.NoMoreMessage), True)
        End If
    End Sub

    Private Sub Btn_DemoVideo_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_DemoVideo.Click
        '12.0.01  added test for loaded
        If Loaded Then MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.DemoVideo)
    End Sub

    Private Sub Btn_Documentation_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_Documentation.Click
        '12.0.01  added test for loaded
        If Loaded Then HelpLauncher.ShowHelp("Docs.pdf", 0)
    End Sub

    Private Sub Btn_GettingStartedVideo_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_GettingStartedVideo.Click
        '12.0.01  added test for loaded
        If Loaded Then MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.Examples)
    End Sub

    Private Sub Btn_TrainingVideos_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_TrainingVideos.Click
        '12.0.01  added test for loaded
        If Loaded Then MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.Tips)
    End Sub

    Private Sub Btn_ContactUs_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_ContactUs.Click
        '12.0.01  added test for loaded
        If Loaded Then MenuSetup.OpenHelpTopic(MenuSetup.HelpTopic.Manual)
    End Sub

    Private Sub Btn_Close_Click(Sender As System.Object, e As System.EventArgs) Handles Btn_Close.Click
        '12.0.01  added test for loaded
        If Loaded Then Me.Close()
    End Sub
End Class
End Namespace
