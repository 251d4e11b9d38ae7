Namespace Reporting
''' <summary>
''' The session's command log, which is the macro the Tools menu plays back, and the list of
''' recently run procedures. Codes: a procedure id for a run, 5000s for report window commands,
''' 6000 + id for a saved default template, 7000 + id for saved recall data, 8000 + id for a
''' loaded template, minus the id for a panel opened with its template.
''' </summary>
Module CommandDispatcher

    Private ReadOnly _commands As New List(Of Integer)

    ''' <summary>
    ''' The most procedures the recent list holds.
    ''' </summary>
    Private Const MaxRecent As Integer = 20

    ''' <summary>
    ''' Adds a command to the log, unless a macro is being played.
    ''' </summary>
    Public Sub RecordCommand(ByVal code As Integer)
        If ReportSettings.MacroRunning = 0 Then _commands.Add(code)
    End Sub

    ''' <summary>
    ''' Logs a run of procedure procId and puts it first in the recent list (slot 0 holds the
    ''' count).
    ''' </summary>
    Public Sub RecordUsage(ByVal procId As Integer)
        RecordCommand(procId)
        Dim ids As New List(Of Integer)
        ids.Add(procId)
        For i As Integer = 1 To Math.Min(ReportSettings.RecentIds(0), UBound(ReportSettings.RecentIds))
            If ReportSettings.RecentIds(i) <> procId And ids.Count < MaxRecent Then ids.Add(ReportSettings.RecentIds(i))
        Next
        ids.Insert(0, ids.Count)
        ReportSettings.RecentIds = ids.ToArray()
        DocumentMaintenance.SessionEnd()
    End Sub

    ''' <summary>
    ''' Styles the macro menu's items.
    ''' </summary>
    Public Sub LoadMacroMenu(ByVal menu As ToolStripMenuItem)
        If menu Is Nothing Then Exit Sub
        For Each item As ToolStripItem In menu.DropDownItems
            MenuState.ApplyStyle(item, MenuState.MenuActions.Default)
        Next
    End Sub

    ''' <summary>
    ''' Plays the log back: each logged procedure run opens its panel and runs it again with the
    ''' panel's current settings.
    ''' </summary>
    Public Sub PlayMacro()
        PlayMacro(_commands)
    End Sub

    ''' <summary>
    ''' Plays a macro file: the codes of a command log, one a line, played as the log is.
    ''' </summary>
    Public Sub PlayMacro(ByVal fileName As String)
        PlayMacro(IO.File.ReadAllLines(fileName).Select(Function(line) CInt(Val(line))))
    End Sub

    Private Sub PlayMacro(ByVal commands As IEnumerable(Of Integer))
        Dim runs As Integer() = commands.Where(Function(c) c > 0 And c <= ReportSettings.ProcCount).ToArray()
        ReportSettings.MacroRunning = 1
        Try
            For Each procId As Integer In runs
                If SeriesBuilder.OpenEntryForm(procId) AndAlso ReportSettings.PanelForms(procId) IsNot Nothing Then
                    ReportSettings.PanelForms(procId).RunProcedure()
                End If
            Next
        Finally
            ReportSettings.MacroRunning = 0
        End Try
    End Sub

End Module
End Namespace
