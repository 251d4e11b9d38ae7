Namespace FENBEFEN
''' <summary>
''' The main data window: the data sheet that the analyses read, the variable sheet above it (one
''' column per variable, one row per attribute: name on row 0, notes on row 7, filter conditions on
''' rows 8 and 9), the filter toolbar and the program's menus. Reporting.MainForm is the startup
''' form and this window's default instance; AppContext.ActiveDocument hands it out under the many
''' names its callers use.
''' </summary>
Partial Public Class GridForm
    Inherits Form

    ''' <summary>
    ''' True once the window has loaded. Code that rewrites cells clears it for the time being, so
    ''' that its edits are not taken as the user's.
    ''' </summary>
    Friend GrdFrmLoadedFlag As Boolean
    Friend SuppressCellEvents As Boolean
    ''' <summary>True while an undo or redo rewrites the sheet; no undo entries are recorded then.</summary>
    Friend IsUndoing As Boolean
    Friend ImportInProgress As Boolean
    Friend ScriptRunning As Boolean
    Friend FileLoading As Boolean
    ''' <summary>How the data was read: 1 from a sheet or text file, 2 from a compressed data file.</summary>
    Friend CompatibilityFlag As Integer

    ''' <summary>IsUndoing, as the range undo actions name it.</summary>
    Friend Property UndoInProgress As Boolean
        Get
            Return IsUndoing
        End Get
        Set(ByVal value As Boolean)
            IsUndoing = value
        End Set
    End Property

    ''' <summary>IsUndoing, as the filter's undo entries read it.</summary>
    Friend ReadOnly Property UndoSuspended As Boolean
        Get
            Return IsUndoing
        End Get
    End Property

    ''' <summary>Shows the wait cursor over the window while busy.</summary>
    Friend Sub SetBusy(ByVal busy As Boolean)
        UseWaitCursor = busy
    End Sub

    ''' <summary>The plain arrow cursor when arrow is set: the window is no longer busy.</summary>
    Friend Sub ArrowLook(ByVal arrow As Boolean)
        SetBusy(Not arrow)
    End Sub

    ''' <summary>Opens the help index, as Help > Index does.</summary>
    Friend Sub ShowHelp()
        Menu_Help_Index.PerformClick()
    End Sub

End Class
End Namespace
