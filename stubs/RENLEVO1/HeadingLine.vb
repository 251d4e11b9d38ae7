' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Imports System.Drawing.Drawing2D

Namespace RENLEVO1

    ''' <summary>
    ''' A one-line heading: LabelText in LabelFont and LabelColor, followed by a line in LineColor
    ''' and LineStyle that runs to the right edge.
    ''' </summary>
    Public Class HeadingLine
        Inherits HeadingUnderline

        Private _lineStyle As DashStyle = DashStyle.Solid

        Public Property LabelFont As Font
            Get
                Return Font
            End Get
            Set(ByVal value As Font)
                Font = value
            End Set
        End Property

        Public Property LineStyle As DashStyle
            Get
                Return _lineStyle
            End Get
            Set(ByVal value As DashStyle)
                _lineStyle = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub DrawLine(ByVal g As Graphics, ByVal linePen As Pen, ByVal textWidth As Integer)
            linePen.DashStyle = _lineStyle
            g.DrawLine(linePen, textWidth + 4, Height \ 2, Width, Height \ 2)
        End Sub
    End Class

End Namespace
