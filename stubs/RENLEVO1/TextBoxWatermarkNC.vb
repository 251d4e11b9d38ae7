' Stand-in for the outside RENLEVO1 control library, which cannot be had (see README.md).
' Written from the program's own calls.

Namespace RENLEVO1

    ''' <summary>A text box that shows a grey watermark while it is empty and not focused.</summary>
    Public Class TextBoxWatermarkNC
        Inherits TextBoxNC

        Private ReadOnly _watermark As New Label()

        Public Sub New(ByVal watermark As String)
            _watermark.Text = watermark
            _watermark.ForeColor = SystemColors.GrayText
            _watermark.Dock = DockStyle.Fill
            AddHandler _watermark.Click, Sub() Focus()
            Controls.Add(_watermark)
        End Sub

        Private Sub ShowWatermark()
            _watermark.Visible = TextLength = 0 AndAlso Not Focused
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            ShowWatermark()
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ShowWatermark()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            ShowWatermark()
        End Sub
    End Class

End Namespace
