Namespace FENBEFEN
Partial Public NotInheritable Class OutputFrm
    Inherits System.Windows.Forms.Form

    Public RecentList As New System.Windows.Forms.ContextMenuStrip()
    Public FavoritesList As New System.Windows.Forms.ContextMenuStrip()
    Public CurrentsList As New System.Windows.Forms.ContextMenuStrip()
    ''' <summary>
    ''' Field initializers run before the constructor body, so the handler gets this form before
    ''' InitializeComponent has created its controls. Its recent-files menu item is assigned in the
    ''' constructor after InitializeComponent.
    ''' </summary>
    Private _fileHandler As New OutputFileHandler(Me)
    Private _outputIndex As Integer = 60
    Private _embedder As New EmbedderUtilities_PN()
    Public NodeBackColor As Color = Color.LightGray
    Public StopWatch As New System.Diagnostics.Stopwatch()
    ''' <summary>
    ''' The suffix text is read once, when the form is created.
    ''' </summary>
    Private _cellSuffix As String = Reporting.StringTable.GetString(327849)

    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReplaceSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContactSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CheckSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem

    ''Constructors & Destructors

    Friend Sub New(ByVal currentView As Reporting.DpiScaler.MenuState, ByVal pageNumber As Integer)

        'This call is required by the designer.
        InitializeComponent()


        ''Set Defaults
        _fileHandler.RecentFilesMenuItem = Menu_File_Recent
        _pageNumber = pageNumber
        ' Binding the ruler to the text control makes it follow the editor's margins and tabs.
        textControl1.RulerBar = RulerBar
        ' The context menus take the window menu's font so they match the main menu.
        RecentList.Font = GetWindowMenuItemOne().Font
        FavoritesList.Font = GetWindowMenuItemOne().Font
        ' ApplyModeSettings runs last, once the page number, ruler and view passed in are in
        ' place.
        _currentView = currentView
        ApplyModeSettings()

        'If the program restores the window shape from "RESULTS4_" then the
        'window shape is set to "Maximized".  Then later we try to change
        'the window state to "Normal" by setting Me.WindowState = FormWindowState.Normal.
        'This won't work.  Setting the ShowInTaskbar property to TRUE enables
        'the user to return the window to the normal size by clicking on the 
        'appropriate Taskbar button at the bottom of the screen.
        Me.ShowInTaskbar = True

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from the finalizer, so other managed objects may
        ' already be gone and only the base cleanup runs.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' The base form is disposed on both paths, after the component list.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
