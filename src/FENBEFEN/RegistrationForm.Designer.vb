Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RegistrationForm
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
        Me.Label_Edition = New System.Windows.Forms.Label()
        Me.Label_Status = New System.Windows.Forms.Label()
        Me.Label_LicenseNumber = New System.Windows.Forms.Label()
        Me.Button_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_Edition
        '
        Me.Label_Edition.Location = New System.Drawing.Point(12, 12)
        Me.Label_Edition.Name = "Label_Edition"
        Me.Label_Edition.AutoSize = True
        '
        'Label_Status
        '
        Me.Label_Status.Location = New System.Drawing.Point(12, 36)
        Me.Label_Status.Name = "Label_Status"
        Me.Label_Status.AutoSize = True
        '
        'Label_LicenseNumber
        '
        Me.Label_LicenseNumber.Location = New System.Drawing.Point(12, 60)
        Me.Label_LicenseNumber.Name = "Label_LicenseNumber"
        Me.Label_LicenseNumber.AutoSize = True
        '
        'Button_Close
        '
        Me.Button_Close.Location = New System.Drawing.Point(213, 95)
        Me.Button_Close.Name = "Button_Close"
        Me.Button_Close.Size = New System.Drawing.Size(75, 23)
        Me.Button_Close.TabIndex = 0
        Me.Button_Close.Text = "Close"
        Me.Button_Close.UseVisualStyleBackColor = True
        Me.Button_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'RegistrationForm
        '
        Me.AcceptButton = Me.Button_Close
        Me.CancelButton = Me.Button_Close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(300, 130)
        Me.Controls.Add(Me.Button_Close)
        Me.Controls.Add(Me.Label_LicenseNumber)
        Me.Controls.Add(Me.Label_Status)
        Me.Controls.Add(Me.Label_Edition)
        Me.Name = "RegistrationForm"
        Me.Text = ""
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_Edition As System.Windows.Forms.Label
    Friend WithEvents Label_Status As System.Windows.Forms.Label
    Friend WithEvents Label_LicenseNumber As System.Windows.Forms.Label
    Friend WithEvents Button_Close As System.Windows.Forms.Button
End Class
End Namespace
