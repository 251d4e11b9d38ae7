Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public MustInherit Class HelpTextWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox_Text = New System.Windows.Forms.TextBox()
        Me.Button_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox_Text
        '
        Me.TextBox_Text.Location = New System.Drawing.Point(12, 12)
        Me.TextBox_Text.Multiline = True
        Me.TextBox_Text.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Text.ReadOnly = True
        Me.TextBox_Text.Name = "TextBox_Text"
        Me.TextBox_Text.Size = New System.Drawing.Size(376, 141)
        Me.TextBox_Text.TabIndex = 0
        '
        'Button_Close
        '
        Me.Button_Close.Location = New System.Drawing.Point(313, 165)
        Me.Button_Close.Name = "Button_Close"
        Me.Button_Close.Size = New System.Drawing.Size(75, 23)
        Me.Button_Close.TabIndex = 1
        Me.Button_Close.Text = "Close"
        Me.Button_Close.UseVisualStyleBackColor = True
        Me.Button_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'HelpTextWindow
        '
        Me.AcceptButton = Me.Button_Close
        Me.CancelButton = Me.Button_Close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(400, 200)
        Me.Controls.Add(Me.Button_Close)
        Me.Controls.Add(Me.TextBox_Text)
        Me.Name = "HelpTextWindow"
        Me.Text = ""
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox_Text As System.Windows.Forms.TextBox
    Friend WithEvents Button_Close As System.Windows.Forms.Button
End Class
End Namespace
