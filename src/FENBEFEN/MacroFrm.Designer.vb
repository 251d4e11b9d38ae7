Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MacroFrm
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
        Me.TextBox_MacroFile = New System.Windows.Forms.TextBox()
        Me.Button_Browse = New System.Windows.Forms.Button()
        Me.Button_Play = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox_MacroFile
        '
        Me.TextBox_MacroFile.Location = New System.Drawing.Point(12, 12)
        Me.TextBox_MacroFile.ReadOnly = True
        Me.TextBox_MacroFile.Name = "TextBox_MacroFile"
        Me.TextBox_MacroFile.Size = New System.Drawing.Size(300, 20)
        Me.TextBox_MacroFile.TabIndex = 0
        '
        'Button_Browse
        '
        Me.Button_Browse.Location = New System.Drawing.Point(318, 11)
        Me.Button_Browse.Name = "Button_Browse"
        Me.Button_Browse.Size = New System.Drawing.Size(30, 22)
        Me.Button_Browse.TabIndex = 1
        Me.Button_Browse.Text = "..."
        Me.Button_Browse.UseVisualStyleBackColor = True
        '
        'Button_Play
        '
        Me.Button_Play.Location = New System.Drawing.Point(273, 44)
        Me.Button_Play.Name = "Button_Play"
        Me.Button_Play.Size = New System.Drawing.Size(75, 23)
        Me.Button_Play.TabIndex = 2
        Me.Button_Play.Text = "Play"
        Me.Button_Play.UseVisualStyleBackColor = True
        '
        'MacroFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(360, 80)
        Me.Controls.Add(Me.Button_Play)
        Me.Controls.Add(Me.Button_Browse)
        Me.Controls.Add(Me.TextBox_MacroFile)
        Me.Name = "MacroFrm"
        Me.Text = ""
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox_MacroFile As System.Windows.Forms.TextBox
    Friend WithEvents Button_Browse As System.Windows.Forms.Button
    Friend WithEvents Button_Play As System.Windows.Forms.Button
End Class
End Namespace
