Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class OddsRatioFrm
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
        Me.Label_P1 = New System.Windows.Forms.Label()
        Me.TextBox_P1 = New System.Windows.Forms.TextBox()
        Me.Label_P2 = New System.Windows.Forms.Label()
        Me.TextBox_P2 = New System.Windows.Forms.TextBox()
        Me.Button_FromP2 = New System.Windows.Forms.Button()
        Me.Label_OddsRatio = New System.Windows.Forms.Label()
        Me.TextBox_OddsRatio = New System.Windows.Forms.TextBox()
        Me.Button_FromOddsRatio = New System.Windows.Forms.Button()
        Me.Label_RiskRatio = New System.Windows.Forms.Label()
        Me.TextBox_RiskRatio = New System.Windows.Forms.TextBox()
        Me.Button_FromRiskRatio = New System.Windows.Forms.Button()
        Me.Label_Difference = New System.Windows.Forms.Label()
        Me.TextBox_Difference = New System.Windows.Forms.TextBox()
        Me.Button_FromDifference = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_P1
        '
        Me.Label_P1.Location = New System.Drawing.Point(12, 15)
        Me.Label_P1.Name = "Label_P1"
        Me.Label_P1.Text = "p1"
        Me.Label_P1.AutoSize = True
        '
        'TextBox_P1
        '
        Me.TextBox_P1.Location = New System.Drawing.Point(90, 12)
        Me.TextBox_P1.Name = "TextBox_P1"
        Me.TextBox_P1.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_P1.TabIndex = 0
        '
        'Label_P2
        '
        Me.Label_P2.Location = New System.Drawing.Point(12, 43)
        Me.Label_P2.Name = "Label_P2"
        Me.Label_P2.Text = "p2"
        Me.Label_P2.AutoSize = True
        '
        'TextBox_P2
        '
        Me.TextBox_P2.Location = New System.Drawing.Point(90, 40)
        Me.TextBox_P2.Name = "TextBox_P2"
        Me.TextBox_P2.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_P2.TabIndex = 1
        '
        'Button_FromP2
        '
        Me.Button_FromP2.Location = New System.Drawing.Point(206, 39)
        Me.Button_FromP2.Name = "Button_FromP2"
        Me.Button_FromP2.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromP2.TabIndex = 2
        Me.Button_FromP2.Text = "="
        Me.Button_FromP2.UseVisualStyleBackColor = True
        '
        'Label_OddsRatio
        '
        Me.Label_OddsRatio.Location = New System.Drawing.Point(12, 71)
        Me.Label_OddsRatio.Name = "Label_OddsRatio"
        Me.Label_OddsRatio.Text = "OR"
        Me.Label_OddsRatio.AutoSize = True
        '
        'TextBox_OddsRatio
        '
        Me.TextBox_OddsRatio.Location = New System.Drawing.Point(90, 68)
        Me.TextBox_OddsRatio.Name = "TextBox_OddsRatio"
        Me.TextBox_OddsRatio.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_OddsRatio.TabIndex = 3
        '
        'Button_FromOddsRatio
        '
        Me.Button_FromOddsRatio.Location = New System.Drawing.Point(206, 67)
        Me.Button_FromOddsRatio.Name = "Button_FromOddsRatio"
        Me.Button_FromOddsRatio.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromOddsRatio.TabIndex = 4
        Me.Button_FromOddsRatio.Text = "="
        Me.Button_FromOddsRatio.UseVisualStyleBackColor = True
        '
        'Label_RiskRatio
        '
        Me.Label_RiskRatio.Location = New System.Drawing.Point(12, 99)
        Me.Label_RiskRatio.Name = "Label_RiskRatio"
        Me.Label_RiskRatio.Text = "RR"
        Me.Label_RiskRatio.AutoSize = True
        '
        'TextBox_RiskRatio
        '
        Me.TextBox_RiskRatio.Location = New System.Drawing.Point(90, 96)
        Me.TextBox_RiskRatio.Name = "TextBox_RiskRatio"
        Me.TextBox_RiskRatio.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_RiskRatio.TabIndex = 5
        '
        'Button_FromRiskRatio
        '
        Me.Button_FromRiskRatio.Location = New System.Drawing.Point(206, 95)
        Me.Button_FromRiskRatio.Name = "Button_FromRiskRatio"
        Me.Button_FromRiskRatio.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromRiskRatio.TabIndex = 6
        Me.Button_FromRiskRatio.Text = "="
        Me.Button_FromRiskRatio.UseVisualStyleBackColor = True
        '
        'Label_Difference
        '
        Me.Label_Difference.Location = New System.Drawing.Point(12, 127)
        Me.Label_Difference.Name = "Label_Difference"
        Me.Label_Difference.Text = "p2 - p1"
        Me.Label_Difference.AutoSize = True
        '
        'TextBox_Difference
        '
        Me.TextBox_Difference.Location = New System.Drawing.Point(90, 124)
        Me.TextBox_Difference.Name = "TextBox_Difference"
        Me.TextBox_Difference.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Difference.TabIndex = 7
        '
        'Button_FromDifference
        '
        Me.Button_FromDifference.Location = New System.Drawing.Point(206, 123)
        Me.Button_FromDifference.Name = "Button_FromDifference"
        Me.Button_FromDifference.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromDifference.TabIndex = 8
        Me.Button_FromDifference.Text = "="
        Me.Button_FromDifference.UseVisualStyleBackColor = True
        '
        'OddsRatioFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(260, 160)
        Me.Controls.Add(Me.Button_FromDifference)
        Me.Controls.Add(Me.TextBox_Difference)
        Me.Controls.Add(Me.Label_Difference)
        Me.Controls.Add(Me.Button_FromRiskRatio)
        Me.Controls.Add(Me.TextBox_RiskRatio)
        Me.Controls.Add(Me.Label_RiskRatio)
        Me.Controls.Add(Me.Button_FromOddsRatio)
        Me.Controls.Add(Me.TextBox_OddsRatio)
        Me.Controls.Add(Me.Label_OddsRatio)
        Me.Controls.Add(Me.Button_FromP2)
        Me.Controls.Add(Me.TextBox_P2)
        Me.Controls.Add(Me.Label_P2)
        Me.Controls.Add(Me.TextBox_P1)
        Me.Controls.Add(Me.Label_P1)
        Me.Name = "OddsRatioFrm"
        Me.Text = "OR"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_P1 As System.Windows.Forms.Label
    Friend WithEvents TextBox_P1 As System.Windows.Forms.TextBox
    Friend WithEvents Label_P2 As System.Windows.Forms.Label
    Friend WithEvents TextBox_P2 As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromP2 As System.Windows.Forms.Button
    Friend WithEvents Label_OddsRatio As System.Windows.Forms.Label
    Friend WithEvents TextBox_OddsRatio As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromOddsRatio As System.Windows.Forms.Button
    Friend WithEvents Label_RiskRatio As System.Windows.Forms.Label
    Friend WithEvents TextBox_RiskRatio As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromRiskRatio As System.Windows.Forms.Button
    Friend WithEvents Label_Difference As System.Windows.Forms.Label
    Friend WithEvents TextBox_Difference As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromDifference As System.Windows.Forms.Button
End Class
End Namespace
