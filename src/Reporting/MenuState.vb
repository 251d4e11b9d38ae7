Namespace Reporting
''' <summary>
''' The look of the program's menu items and the Window menu's two report windows.
''' </summary>
Module MenuState

    ''' <summary>
    ''' How a menu item is drawn: Default follows the toolbar-image setting, Alternate shows text
    ''' only, Window always shows its image. The values are fixed.
    ''' </summary>
    Public Enum MenuActions
        [Default] = 0
        Alternate = 1
        Window = 2
    End Enum

    Public Sub ApplyStyle(ByVal item As ToolStripItem, ByVal action As MenuActions)
        Select Case action
            Case MenuActions.Default
                item.DisplayStyle = If(ReportSettings.ImageScaling.ShowToolbarImages, ToolStripItemDisplayStyle.ImageAndText, ToolStripItemDisplayStyle.Text)
            Case MenuActions.Alternate
                item.DisplayStyle = ToolStripItemDisplayStyle.Text
            Case MenuActions.Window
                item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        End Select
        item.ImageScaling = ToolStripItemImageScaling.SizeToFit
    End Sub

    ''' <summary>
    ''' Gives the item image at the given opacity.
    ''' </summary>
    Public Sub SetItemImage(ByRef item As ToolStripItem, ByVal image As Image, ByVal opacity As Double)
        If item Is Nothing Then Exit Sub
        item.Image = DpiScaler.ApplyOpacity(image, opacity, False)
    End Sub

    ''' <summary>
    ''' Shows the report window (the wide editor).
    ''' </summary>
    Public Sub ShowOutput()
        ReportSettings.EditorHost.ShowOutputFrm()
    End Sub

    ''' <summary>
    ''' Shows the output gallery (the standard output window).
    ''' </summary>
    Public Sub ShowOutputGallery()
        ReportSettings.PrimaryOutputFrm.ShowOutputFrm()
    End Sub

End Module
End Namespace
