' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>
    ''' A panel that shows LabelText in a band along its top; docked content is laid out below the
    ''' band.
    ''' </summary>
    Public Class PanelLabelTop
        Inherits Panel

        Public Sub New()
            ResizeRedraw = True
        End Sub

        Public Property LabelText As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Height of the band that holds the text.</summary>
        Protected ReadOnly Property HeadingHeight As Integer
            Get
                Return Font.Height + 8
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim area As Rectangle = MyBase.DisplayRectangle
                Return New Rectangle(area.X, area.Y + HeadingHeight, area.Width, Math.Max(0, area.Height - HeadingHeight))
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim band As New Rectangle(Padding.Left, 0, Math.Max(0, Width - Padding.Horizontal), HeadingHeight)
            TextRenderer.DrawText(e.Graphics, Text, Font, band, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub
    End Class

End Namespace
