' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Imports System.Drawing.Drawing2D

Namespace RENLEVO1

    ''' <summary>The corners of a PanelCurvedNC that are rounded.</summary>
    <Flags()> Public Enum CurveCorners
        TopLeft = 1
        TopRight = 2
        BottomRight = 4
        BottomLeft = 8
        All = 15
    End Enum

    ''' <summary>
    ''' A panel with rounded corners (radius Curvature, corners chosen by CurveMode), filled from
    ''' BackColor at the top to BackColor2 at the bottom, outlined in BorderColor when one is set or
    ''' when BorderStyle asks for a border.
    ''' </summary>
    Public Class PanelCurvedNC
        Inherits Panel

        Private _backColor2 As Color = Color.Empty
        Private _curvature As Integer = 6
        Private _curveMode As CurveCorners = CurveCorners.All
        Private _borderColor As Color = Color.Empty
        Private _borderStyle As BorderStyle = BorderStyle.None

        Public Sub New()
            ResizeRedraw = True
            DoubleBuffered = True
        End Sub

        ''' <summary>Colour at the bottom of the fill; empty for a plain BackColor fill.</summary>
        Public Property BackColor2 As Color
            Get
                Return _backColor2
            End Get
            Set(ByVal value As Color)
                _backColor2 = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Radius of the rounded corners, in pixels.</summary>
        Public Property Curvature As Integer
            Get
                Return _curvature
            End Get
            Set(ByVal value As Integer)
                _curvature = value
                Invalidate()
            End Set
        End Property

        Public Property CurveMode As CurveCorners
            Get
                Return _curveMode
            End Get
            Set(ByVal value As CurveCorners)
                _curveMode = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Drawn along the rounded outline inside the panel, so the client area and the children stay
        ''' where they are (a window frame would move them under a pointer hovering them).
        ''' </summary>
        Public Shadows Property BorderStyle As BorderStyle
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyle)
                _borderStyle = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' Outside the rounded corners the parent shows through.
            If Parent IsNot Nothing Then
                Dim state As GraphicsState = e.Graphics.Save()
                e.Graphics.TranslateTransform(-Left, -Top)
                InvokePaintBackground(Parent, New PaintEventArgs(e.Graphics, Bounds))
                e.Graphics.Restore(state)
            End If
            Dim outline As New Rectangle(0, 0, Width - 1, Height - 1)
            If outline.Width < 1 OrElse outline.Height < 1 Then Return
            Dim bottomColor As Color = If(_backColor2.IsEmpty, BackColor, _backColor2)
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Using path As GraphicsPath = OutlinePath(outline),
                  fill As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), BackColor, bottomColor, LinearGradientMode.Vertical)
                e.Graphics.FillPath(fill, path)
                If Not _borderColor.IsEmpty OrElse _borderStyle <> BorderStyle.None Then
                    Using borderPen As New Pen(If(_borderColor.IsEmpty, SystemColors.ControlDark, _borderColor))
                        e.Graphics.DrawPath(borderPen, path)
                    End Using
                End If
            End Using
        End Sub

        Private Function OutlinePath(ByVal r As Rectangle) As GraphicsPath
            Dim d As Integer = Math.Min(2 * Math.Max(0, _curvature), Math.Min(r.Width, r.Height))
            Dim path As New GraphicsPath()
            If d = 0 Then
                path.AddRectangle(r)
                Return path
            End If
            AddCorner(path, CurveCorners.TopLeft, New Rectangle(r.Left, r.Top, d, d), 180, New Point(r.Left, r.Top))
            AddCorner(path, CurveCorners.TopRight, New Rectangle(r.Right - d, r.Top, d, d), 270, New Point(r.Right, r.Top))
            AddCorner(path, CurveCorners.BottomRight, New Rectangle(r.Right - d, r.Bottom - d, d, d), 0, New Point(r.Right, r.Bottom))
            AddCorner(path, CurveCorners.BottomLeft, New Rectangle(r.Left, r.Bottom - d, d, d), 90, New Point(r.Left, r.Bottom))
            path.CloseFigure()
            Return path
        End Function

        ''' <summary>Adds a quarter arc in box for a rounded corner, else the square corner point.</summary>
        Private Sub AddCorner(ByVal path As GraphicsPath, ByVal corner As CurveCorners, ByVal box As Rectangle, ByVal startAngle As Single, ByVal square As Point)
            If (_curveMode And corner) <> 0 Then
                path.AddArc(box, startAngle, 90)
            Else
                path.AddLine(square, square)
            End If
        End Sub
    End Class

End Namespace
