' Opens the help program with a command string, reusing a running copy when there is one. ShowHelp
' looks for the help window. If it finds one, it sends the command to the receiving window and
' brings help to the front. Otherwise it starts the executable with the command. ShowRecordHelp
' builds the command from a Procs entry, and ShowHelpFallback only messages a running copy.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Module HelpLauncher

    Private Const PROGRAM_NAME As String = "RENLEVO 12 Help System"
    Friend Const HelpExecutableName As String = PROGRAM_NAME & ".exe"

    Private Const RECEIVE_FORM As String = "Invisible RENLEVO 12 .NET Help Receive Data Form"

    Public Sub ShowHelp(ByRef sCmd As String, Optional ByVal iForm As Integer = 0)

        Dim sPath As String = ReportSettings.ProgramDirectory & StringTable.GetString(196255)
        Dim hHtmlHelp As Integer
        Dim sTitle As String = Nothing
        Dim sWindow As String = StringTable.GetString(1352169)

        ' A nonzero handle means a help window was found, so the command goes to it instead of
        ' starting a second copy.
        hHtmlHelp = HelpApi.FindWindow(sTitle, sWindow)

        If hHtmlHelp <> 0 Then
            sWindow = StringTable.GetString(1352208)
            HelpApi.SendCommand(sWindow, sCmd)
            Dim iActivated As Integer = HelpApi.SetForegroundWindow(hHtmlHelp)
        Else
            Dim iLaunched As Integer = HelpApi.LaunchProgram(sPath, sCmd)
        End If

    End Sub


    Public Sub ShowRecordHelp(ByVal iHelpFile As Integer, ByVal eCmd As DisplayMode)
        Dim sCmd As String = Nothing
        ' An eCmd outside these three cases leaves sCmd as Nothing, which is still passed to
        ' ShowHelp.
        Select Case eCmd
            Case DisplayMode.Plain
                sCmd = ReportSettings.Procs(iHelpFile).Description & StringTable.GetString(352723)
            Case DisplayMode.Numbered
                sCmd = ReportSettings.Procs(iHelpFile).Description & StringTable.GetString(77094) & Format(ReportSettings.Procs(iHelpFile).Number, StringTable.GetString(553518))
            Case DisplayMode.Dated
                sCmd = ReportSettings.Procs(iHelpFile).Description & StringTable.GetString(77094) & Format(ReportSettings.Procs(iHelpFile).DateStamp, StringTable.GetString(553518))
        End Select
        ShowHelp(sCmd, 0)
    End Sub


    Public Sub ShowHelpFallback()
        Dim hHtmlHelp As Integer
        Dim sTitle As String = Nothing
        Dim sWindow As String = StringTable.GetString(1352169)

        hHtmlHelp = HelpApi.FindWindow(sTitle, sWindow)

        ' Unlike ShowHelp, nothing is launched when no help window is found.
        If hHtmlHelp <> 0 Then
            sWindow = StringTable.GetString(1352208)
            sTitle = StringTable.GetString(198339)
            HelpApi.SendCommand(sWindow, sTitle)
        End If
    End Sub

    ''' <summary>
    ''' Chooses what ShowRecordHelp appends to the entry description: a fixed suffix only, or the
    ''' entry's Number or DateStamp formatted with the same pattern.
    ''' </summary>
    Friend Enum DisplayMode As Integer
        Plain = 0
        Numbered = 1
        Dated = 2
    End Enum

End Module
End Namespace
