' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A panel with a one-pixel blue border; its Padding keeps the content inside it.</summary>
    Public Class PanelBlueBorder
        Inherits Panel

        Public Sub New()
            ResizeRedraw = True
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.SteelBlue, ButtonBorderStyle.Solid)
        End Sub
    End Class

End Namespace
