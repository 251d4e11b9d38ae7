' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A panel with LabelText as a heading along its top, underlined.</summary>
    Public Class PanelHeadingUnderlineTop
        Inherits PanelLabelTop

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim y As Integer = HeadingHeight - 2
            e.Graphics.DrawLine(SystemPens.ControlDark, Padding.Left, y, Width - Padding.Right, y)
        End Sub
    End Class

End Namespace
