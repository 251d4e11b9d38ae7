Imports Reporting

Namespace FENBEFEN
''' <summary>
''' The program's options, one page per part: the program (whether the getting started window
''' stays away), the procedure windows (their toolbar) and the report (whether it is laid out on
''' pages). The callers open it on the page they belong to. OK keeps the changes, and stores the
''' first two where the getting started window and the procedure window's menu store them.
''' </summary>
Public Class OptionsForm

    Private Sub OptionsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        CheckBox_NoMoreMessage.Checked = ReportSettings.NoMoreMessage = 1
        CheckBox_ToolBarControl.Checked = ReportSettings.ToolBarControl <> 0
        CheckBox_PaginateOutput.Checked = ReportSettings.PaginateOutput <> 0
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        ReportSettings.NoMoreMessage = If(CheckBox_NoMoreMessage.Checked, 1, 0)
        ReportSettings.ToolBarControl = If(CheckBox_ToolBarControl.Checked, 1, 0)
        ReportSettings.PaginateOutput = If(CheckBox_PaginateOutput.Checked, 1, 0)
        DpiScaler.WriteINI(DpiScaler.ConfigStore.MySettings, "INIT", "NoMoreMessage", CStr(ReportSettings.NoMoreMessage), True)
        DpiScaler.WriteIniText(DpiScaler.ConfigStore.WriteText, StringTable.GetString(46966), StringTable.GetString(249467), ReportSettings.ToolBarControl.ToString, True)
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
