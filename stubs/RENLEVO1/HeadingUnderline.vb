' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A one-line heading: LabelText in LabelColor with a line in LineColor under it.</summary>
    Public Class HeadingUnderline
        Inherits Panel

        Private _lineColor As Color = SystemColors.ControlDark

        Public Sub New()
            ResizeRedraw = True
            Height = Font.Height + 6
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

        Public Property LabelColor As Color
            Get
                Return ForeColor
            End Get
            Set(ByVal value As Color)
                ForeColor = value
            End Set
        End Property

        Public Property LineColor As Color
            Get
                Return _lineColor
            End Get
            Set(ByVal value As Color)
                _lineColor = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Text, Font, Point.Empty, ForeColor)
            Using linePen As New Pen(_lineColor)
                DrawLine(e.Graphics, linePen, TextRenderer.MeasureText(Text, Font).Width)
            End Using
        End Sub

        ''' <summary>Draws the line: here under the whole width.</summary>
        Protected Overridable Sub DrawLine(ByVal g As Graphics, ByVal linePen As Pen, ByVal textWidth As Integer)
            g.DrawLine(linePen, 0, Height - 1, Width, Height - 1)
        End Sub
    End Class

End Namespace
