Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SurviveFrm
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
        Me.Label_Time = New System.Windows.Forms.Label()
        Me.TextBox_Time = New System.Windows.Forms.TextBox()
        Me.Label_Hazard = New System.Windows.Forms.Label()
        Me.TextBox_Hazard = New System.Windows.Forms.TextBox()
        Me.Button_FromHazard = New System.Windows.Forms.Button()
        Me.Label_Median = New System.Windows.Forms.Label()
        Me.TextBox_Median = New System.Windows.Forms.TextBox()
        Me.Button_FromMedian = New System.Windows.Forms.Button()
        Me.Label_Survival = New System.Windows.Forms.Label()
        Me.TextBox_Survival = New System.Windows.Forms.TextBox()
        Me.Button_FromSurvival = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_Time
        '
        Me.Label_Time.Location = New System.Drawing.Point(12, 15)
        Me.Label_Time.Name = "Label_Time"
        Me.Label_Time.Text = "T"
        Me.Label_Time.AutoSize = True
        '
        'TextBox_Time
        '
        Me.TextBox_Time.Location = New System.Drawing.Point(90, 12)
        Me.TextBox_Time.Name = "TextBox_Time"
        Me.TextBox_Time.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Time.TabIndex = 0
        '
        'Label_Hazard
        '
        Me.Label_Hazard.Location = New System.Drawing.Point(12, 43)
        Me.Label_Hazard.Name = "Label_Hazard"
        Me.Label_Hazard.Text = "λ"
        Me.Label_Hazard.AutoSize = True
        '
        'TextBox_Hazard
        '
        Me.TextBox_Hazard.Location = New System.Drawing.Point(90, 40)
        Me.TextBox_Hazard.Name = "TextBox_Hazard"
        Me.TextBox_Hazard.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Hazard.TabIndex = 1
        '
        'Button_FromHazard
        '
        Me.Button_FromHazard.Location = New System.Drawing.Point(206, 39)
        Me.Button_FromHazard.Name = "Button_FromHazard"
        Me.Button_FromHazard.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromHazard.TabIndex = 2
        Me.Button_FromHazard.Text = "="
        Me.Button_FromHazard.UseVisualStyleBackColor = True
        '
        'Label_Median
        '
        Me.Label_Median.Location = New System.Drawing.Point(12, 71)
        Me.Label_Median.Name = "Label_Median"
        Me.Label_Median.Text = "Median"
        Me.Label_Median.AutoSize = True
        '
        'TextBox_Median
        '
        Me.TextBox_Median.Location = New System.Drawing.Point(90, 68)
        Me.TextBox_Median.Name = "TextBox_Median"
        Me.TextBox_Median.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Median.TabIndex = 3
        '
        'Button_FromMedian
        '
        Me.Button_FromMedian.Location = New System.Drawing.Point(206, 67)
        Me.Button_FromMedian.Name = "Button_FromMedian"
        Me.Button_FromMedian.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromMedian.TabIndex = 4
        Me.Button_FromMedian.Text = "="
        Me.Button_FromMedian.UseVisualStyleBackColor = True
        '
        'Label_Survival
        '
        Me.Label_Survival.Location = New System.Drawing.Point(12, 99)
        Me.Label_Survival.Name = "Label_Survival"
        Me.Label_Survival.Text = "S(T)"
        Me.Label_Survival.AutoSize = True
        '
        'TextBox_Survival
        '
        Me.TextBox_Survival.Location = New System.Drawing.Point(90, 96)
        Me.TextBox_Survival.Name = "TextBox_Survival"
        Me.TextBox_Survival.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Survival.TabIndex = 5
        '
        'Button_FromSurvival
        '
        Me.Button_FromSurvival.Location = New System.Drawing.Point(206, 95)
        Me.Button_FromSurvival.Name = "Button_FromSurvival"
        Me.Button_FromSurvival.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromSurvival.TabIndex = 6
        Me.Button_FromSurvival.Text = "="
        Me.Button_FromSurvival.UseVisualStyleBackColor = True
        '
        'SurviveFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(260, 132)
        Me.Controls.Add(Me.Button_FromSurvival)
        Me.Controls.Add(Me.TextBox_Survival)
        Me.Controls.Add(Me.Label_Survival)
        Me.Controls.Add(Me.Button_FromMedian)
        Me.Controls.Add(Me.TextBox_Median)
        Me.Controls.Add(Me.Label_Median)
        Me.Controls.Add(Me.Button_FromHazard)
        Me.Controls.Add(Me.TextBox_Hazard)
        Me.Controls.Add(Me.Label_Hazard)
        Me.Controls.Add(Me.TextBox_Time)
        Me.Controls.Add(Me.Label_Time)
        Me.Name = "SurviveFrm"
        Me.Text = "S(T)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_Time As System.Windows.Forms.Label
    Friend WithEvents TextBox_Time As System.Windows.Forms.TextBox
    Friend WithEvents Label_Hazard As System.Windows.Forms.Label
    Friend WithEvents TextBox_Hazard As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromHazard As System.Windows.Forms.Button
    Friend WithEvents Label_Median As System.Windows.Forms.Label
    Friend WithEvents TextBox_Median As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromMedian As System.Windows.Forms.Button
    Friend WithEvents Label_Survival As System.Windows.Forms.Label
    Friend WithEvents TextBox_Survival As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromSurvival As System.Windows.Forms.Button
End Class
End Namespace
