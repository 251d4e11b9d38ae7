' Saves the process fields to a timestamped file and manages the auto-save options kept in
' ReportSettings and the registry. AutoSaveProcSettings only acts when DocumentInfo.UseVariable is
' zero. It first runs PromptSaveProcessFile, which may turn saving on, and then writes the file
' only if gNumSavedFiles is 1. ToggleAutoSave flips gwarnEMA, stores it in the registry, and has
' RefreshCheckBoxes copy it onto each panel's selection checkbox.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports System
Imports System.IO
Imports System.Text
Imports System.Data
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports Microsoft.Win32
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form


    Public Sub AutoSaveProcSettings()
        Const vbKeyReset As Integer = 3
        ' Cleared first, because a value of 1 after WriteChunkedRecords decides which note gets
        ' appended.
        ReportSettings.glastreturncode = 0
        If ReportSettings.DocumentInfo.UseVariable = 0 Then
            PromptSaveProcessFile()
            ' The prompt below sets this to 1 when the user answers Yes, so a file can be written
            ' on the very call that first asks.
            If ReportSettings.gNumSavedFiles = 1 Then
                Dim tdate As Date = Date.Now
                ' CStr does not zero-pad, so a time of 9:05:03 yields the parts 9, 5 and 3.
                Dim tstr As String = CStr(tdate.Year) & StringTable.GetString(77094) & CStr(tdate.Month) & StringTable.GetString(77094) & CStr(tdate.Day) & StringTable.GetString(341362) & CStr(tdate.Hour) & StringTable.GetString(77094) & CStr(tdate.Minute) & StringTable.GetString(77094) & CStr(tdate.Second)
                ' The file name is the process abbreviation, a separator and the timestamp, placed
                ' in the default directory.
                tfilename = System.IO.Path.Combine(ReportSettings.gdefaultdirectory, ReportSettings.Procs(ProcIdNum).proc_abbr & StringTable.GetString(341606) & tstr)
                Call ButtonMetrics.WriteChunkedRecords(ReportSettings.glastreturncode, vbKeyReset, tfilename, NumFields, ControlDefs, ProcIdNum)
                If ReportSettings.glastreturncode = 1 Then
                    Call NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(341633))
                Else
                    Call NoteWriter.AppendText(RichTextBox_Notes, StringTable.GetString(341730))
                End If
            End If
        Else
            Exit Sub
        End If
    End Sub
    Private Sub PromptSaveProcessFile()
        ' CSFlung is cleared and saved before any message is shown, so the prompt appears only
        ' once even when the user answers No.
        If ReportSettings.CSFlung = 1 Then
            ReportSettings.CSFlung = 0
            DpiScaler.WriteRegistryMod(DpiScaler.ConfigStore.REGKEY11, StringTable.GetString(46966), StringTable.GetString(341860), ReportSettings.CSFlung.ToString, True)
            Dim tempstr As String = ""
            ' With no saved files the user is asked Yes/No, and Yes enables saving and persists
            ' it. Otherwise an informational OK message is shown.
            If ReportSettings.gNumSavedFiles = 0 Then
                tempstr = StringTable.GetString(341891)
                tempstr = tempstr & StringTable.GetString(342077) & ValueFormatter.FormatPath(ReportSettings.gdefaultdirectory, False) & StringTable.GetString(342287)
                tempstr = tempstr & StringTable.GetString(342294)
                tempstr = tempstr & StringTable.GetString(342528)
                tempstr = tempstr & StringTable.GetString(342601)
                If MessageBox.Show(tempstr, StringTable.GetString(342901), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ReportSettings.gNumSavedFiles = 1
                    DpiScaler.WriteRegistryMod(DpiScaler.ConfigStore.REGKEY11, StringTable.GetString(46966), StringTable.GetString(249467), ReportSettings.gNumSavedFiles.ToString, True)
                End If
            Else
                tempstr = StringTable.GetString(342936)
                tempstr = tempstr & StringTable.GetString(342989) & ValueFormatter.FormatPath(ReportSettings.gdefaultdirectory, False) & StringTable.GetString(342287)
                tempstr = tempstr & StringTable.GetString(342294)
                tempstr = tempstr & StringTable.GetString(343255)
                Dim askResp As DialogResult = MessageBox.Show(tempstr, StringTable.GetString(343334), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If
    End Sub
    Private Sub ToggleAutoSave()
        ' Math.Abs(x - 1) maps 0 to 1 and 1 to 0.
        ReportSettings.gwarnEMA = Math.Abs(ReportSettings.gwarnEMA - 1)
        DpiScaler.WriteRegistryMod(DpiScaler.ConfigStore.REGKEY11, StringTable.GetString(46966), StringTable.GetString(249508), ReportSettings.gwarnEMA.ToString, True)
        RefreshCheckBoxes()
    End Sub
    Friend Sub RefreshCheckBoxes()
        ReportSettings.skipcheck = True

        Dim i As Integer
        ' Panels are indexed from 1 to ProcCount. Only processes with a nonzero UseVariable and an
        ' existing panel are updated, and each box is checked exactly when gwarnEMA is 1.
        For i = 1 To ReportSettings.ProcCount
            If ReportSettings.Procs(i).UseVariable <> 0 Then
                If Not ReportSettings.Panels(i) Is Nothing Then CType(ReportSettings.Panels(i).GetSelectionCheckBox(), System.Windows.Forms.CheckBox).Checked = CBool(ReportSettings.gwarnEMA = 1)
            End If
        Next i
        ReportSettings.skipcheck = False
    End Sub
End Class
End Namespace
