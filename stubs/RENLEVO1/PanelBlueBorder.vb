' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>
    ''' A panel with a one-pixel blue border; its Padding keeps the content inside it. It fills its
    ''' parent unless told otherwise (the forms' layouts leave that default out).
    ''' </summary>
    Public Class PanelBlueBorder
        Inherits Panel

        Public Sub New()
            ResizeRedraw = True
            Dock = DockStyle.Fill
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.SteelBlue, ButtonBorderStyle.Solid)
        End Sub
    End Class

End Namespace
