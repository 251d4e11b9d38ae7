' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>
    ''' An orange button that drops down its ContextMenuStrip when clicked. Click is raised once an
    ''' entry is chosen, with SelectedIndex set to it; with no entry to drop down, a click does
    ''' nothing (the program's handlers index their lists with it).
    ''' </summary>
    Public Class DropDownButtonOrange
        Inherits ButtonOrange

        ''' <summary>Index of the menu entry chosen last, -1 when none was.</summary>
        Public ReadOnly Property SelectedIndex As Integer = -1

        Private _menu As ContextMenuStrip

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim menu As ContextMenuStrip = ContextMenuStrip
            If menu Is Nothing OrElse menu.Items.Count = 0 Then Return
            ' The menu may serve other buttons too, so this one listens only while it shows it.
            _menu = menu
            For Each entry As ToolStripItem In menu.Items
                AddHandler entry.Click, AddressOf OnEntryClick
            Next
            AddHandler menu.Closed, AddressOf OnMenuClosed
            menu.Show(Me, 0, Height)
        End Sub

        Private Sub OnEntryClick(ByVal sender As Object, ByVal e As EventArgs)
            _SelectedIndex = _menu.Items.IndexOf(DirectCast(sender, ToolStripItem))
            StopListening()
            MyBase.OnClick(EventArgs.Empty)
        End Sub

        Private Sub OnMenuClosed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs)
            ' The menu closes for a chosen entry before or after the entry's Click, by runtime.
            If e.CloseReason <> ToolStripDropDownCloseReason.ItemClicked Then StopListening()
        End Sub

        Private Sub StopListening()
            For Each entry As ToolStripItem In _menu.Items
                RemoveHandler entry.Click, AddressOf OnEntryClick
            Next
            RemoveHandler _menu.Closed, AddressOf OnMenuClosed
            _menu = Nothing
        End Sub
    End Class

End Namespace
