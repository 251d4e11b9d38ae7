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

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Manual makes the form open at whatever Location is set before it is shown; without it,
        ' Windows chooses the position.
        StartPosition = Windows.Forms.FormStartPosition.Manual
        ' Both menus take the font of the item GetAboutMenuItem returns, so they match the
        ' program's other menus.
        RecentList.Font = GetAboutMenuItem().Font
        FavoritesList.Font = GetAboutMenuItem().Font

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, never from the finalizer.
            If disposing Then
                If _components IsNot Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
