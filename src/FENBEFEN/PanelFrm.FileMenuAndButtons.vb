#Region "Imports"

Imports RENLEVO1

#End Region

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each field here is declared WithEvents, so a Handles clause naming it binds to whatever
    ''' control the field holds; assigning a new control moves those handlers, and assigning Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents menuFile As ToolStripMenuItem
    Friend WithEvents menuFileNew As ToolStripMenuItem
    Friend WithEvents menuFileOpen As ToolStripMenuItem
    Friend WithEvents menuFileClose As ToolStripMenuItem
    Friend WithEvents menuFileSaveTemplate As ToolStripMenuItem
    Friend WithEvents menuFileExit As ToolStripMenuItem
    Friend WithEvents menuRun As ToolStripMenuItem
    Friend WithEvents menuRunProc As ToolStripMenuItem
    Friend WithEvents separatorToolStripMenuItem53 As ToolStripSeparator
    Friend WithEvents separatorToolStripMenuItem57 As ToolStripSeparator
    ''' <summary>
    ''' These buttons are typed as ButtonOrange rather than a plain Button, so only members that
    ''' type exposes are available through these fields.
    ''' </summary>
    Friend WithEvents btnSaveTemplate As ButtonOrange
    Friend WithEvents btnNewTemplate As ButtonOrange
    Friend WithEvents btnSpreadsheet As ButtonOrange
    Friend WithEvents btnPassHome As ButtonOrange
    Friend WithEvents btnOutputWindow As ButtonOrange
    ''' <summary>
    ''' MenuStrip1, RecentButton and FavoritesButton are Public while the rest are Friend, so only
    ''' these three are reachable from other assemblies; renaming them or narrowing their access can
    ''' break callers there.
    ''' </summary>
    Public WithEvents MenuStrip1 As MenuStrip
    ''' <summary>
    ''' menuHelpGuideMe stays Friend even though it sits among the Public fields, so other
    ''' assemblies cannot reach it.
    ''' </summary>
    Friend WithEvents menuHelpGuideMe As ToolStripMenuItem
    Public WithEvents RecentButton As DropDownButtonOrange
    Public WithEvents FavoritesButton As DropDownButtonOrange
    Friend WithEvents btnOutputCollection As ButtonOrange
    ''' <summary>
    ''' The layout panels are also Friend WithEvents, so code in this assembly can reach them and
    ''' Handles clauses can bind to their events.
    ''' </summary>
    Friend WithEvents panelSeparatorTop As PanelNC
    Friend WithEvents btnOpenTemplate As ButtonOrange
    Friend WithEvents btnAddToFavorites As ButtonOrange
    Friend WithEvents panelProcTabs As PanelNC
    Friend WithEvents panelTabControlBack As PanelNC
    Friend WithEvents panelTabSectionBack As PanelNC
    Friend WithEvents panelCurvedTabsLightGrayBack As PanelCurvedNC
    Friend WithEvents panelLeftBottom As PanelNC
    Friend WithEvents panelWingLineCover As PanelNC
#End Region

End Class
End Namespace
