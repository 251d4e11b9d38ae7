Namespace Renlevo
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _activeTabButton As RENLEVO1.ButtonNC = New RENLEVO1.ButtonNC()
    Public Property RecentList As System.Windows.Forms.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip() ' Context menu for the Recent list
    Public Property FavoritesList As System.Windows.Forms.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip() ' Context menu for the Favorites list
    Public Property CurrentsList As System.Windows.Forms.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip() ' Context menu for the Currents list
    Private _tabSeparator As RENLEVO1.PanelNC = New RENLEVO1.PanelNC()
    Private _clickedIndex As Integer = -1
    Private _visibleFieldCount As Integer = 0


End Class
End Namespace
