Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public MustInherit Class ChartDialog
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
        Me.PictureBox_Plot = New System.Windows.Forms.PictureBox()
        Me.TextBox_Settings = New System.Windows.Forms.TextBox()
        Me.Button_Draw = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        CType(Me.PictureBox_Plot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox_Plot
        '
        Me.PictureBox_Plot.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox_Plot.Name = "PictureBox_Plot"
        Me.PictureBox_Plot.Size = New System.Drawing.Size(496, 300)
        Me.PictureBox_Plot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox_Plot.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'TextBox_Settings
        '
        Me.TextBox_Settings.Location = New System.Drawing.Point(12, 318)
        Me.TextBox_Settings.Multiline = True
        Me.TextBox_Settings.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Settings.Name = "TextBox_Settings"
        Me.TextBox_Settings.Size = New System.Drawing.Size(496, 90)
        Me.TextBox_Settings.TabIndex = 0
        '
        'Button_Draw
        '
        Me.Button_Draw.Location = New System.Drawing.Point(271, 419)
        Me.Button_Draw.Name = "Button_Draw"
        Me.Button_Draw.Size = New System.Drawing.Size(75, 23)
        Me.Button_Draw.TabIndex = 1
        Me.Button_Draw.Text = "Draw"
        Me.Button_Draw.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(352, 419)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 2
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(433, 419)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 3
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'ChartDialog
        '
        Me.AcceptButton = Me.Button_OK
        Me.CancelButton = Me.Button_Cancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(520, 454)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Draw)
        Me.Controls.Add(Me.TextBox_Settings)
        Me.Controls.Add(Me.PictureBox_Plot)
        Me.Name = "ChartDialog"
        Me.Text = ""
        CType(Me.PictureBox_Plot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox_Plot As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox_Settings As System.Windows.Forms.TextBox
    Friend WithEvents Button_Draw As System.Windows.Forms.Button
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
End Namespace
