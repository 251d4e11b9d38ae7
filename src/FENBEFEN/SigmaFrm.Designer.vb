Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SigmaFrm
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
        Me.Label_Values = New System.Windows.Forms.Label()
        Me.TextBox_Values = New System.Windows.Forms.TextBox()
        Me.Button_FromValues = New System.Windows.Forms.Button()
        Me.Label_N = New System.Windows.Forms.Label()
        Me.TextBox_N = New System.Windows.Forms.TextBox()
        Me.Label_SE = New System.Windows.Forms.Label()
        Me.TextBox_SE = New System.Windows.Forms.TextBox()
        Me.Button_FromSE = New System.Windows.Forms.Button()
        Me.Label_Lower = New System.Windows.Forms.Label()
        Me.TextBox_Lower = New System.Windows.Forms.TextBox()
        Me.Label_Upper = New System.Windows.Forms.Label()
        Me.TextBox_Upper = New System.Windows.Forms.TextBox()
        Me.Label_Confidence = New System.Windows.Forms.Label()
        Me.TextBox_Confidence = New System.Windows.Forms.TextBox()
        Me.Button_FromInterval = New System.Windows.Forms.Button()
        Me.Label_Sigma = New System.Windows.Forms.Label()
        Me.TextBox_Sigma = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label_Values
        '
        Me.Label_Values.Location = New System.Drawing.Point(12, 15)
        Me.Label_Values.Name = "Label_Values"
        Me.Label_Values.Text = "x"
        Me.Label_Values.AutoSize = True
        '
        'TextBox_Values
        '
        Me.TextBox_Values.Location = New System.Drawing.Point(90, 12)
        Me.TextBox_Values.Multiline = True
        Me.TextBox_Values.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Values.Name = "TextBox_Values"
        Me.TextBox_Values.Size = New System.Drawing.Size(110, 80)
        Me.TextBox_Values.TabIndex = 0
        '
        'Button_FromValues
        '
        Me.Button_FromValues.Location = New System.Drawing.Point(206, 11)
        Me.Button_FromValues.Name = "Button_FromValues"
        Me.Button_FromValues.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromValues.TabIndex = 1
        Me.Button_FromValues.Text = "="
        Me.Button_FromValues.UseVisualStyleBackColor = True
        '
        'Label_N
        '
        Me.Label_N.Location = New System.Drawing.Point(12, 103)
        Me.Label_N.Name = "Label_N"
        Me.Label_N.Text = "n"
        Me.Label_N.AutoSize = True
        '
        'TextBox_N
        '
        Me.TextBox_N.Location = New System.Drawing.Point(90, 100)
        Me.TextBox_N.Name = "TextBox_N"
        Me.TextBox_N.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_N.TabIndex = 2
        '
        'Label_SE
        '
        Me.Label_SE.Location = New System.Drawing.Point(12, 131)
        Me.Label_SE.Name = "Label_SE"
        Me.Label_SE.Text = "SE"
        Me.Label_SE.AutoSize = True
        '
        'TextBox_SE
        '
        Me.TextBox_SE.Location = New System.Drawing.Point(90, 128)
        Me.TextBox_SE.Name = "TextBox_SE"
        Me.TextBox_SE.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_SE.TabIndex = 3
        '
        'Button_FromSE
        '
        Me.Button_FromSE.Location = New System.Drawing.Point(206, 127)
        Me.Button_FromSE.Name = "Button_FromSE"
        Me.Button_FromSE.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromSE.TabIndex = 4
        Me.Button_FromSE.Text = "="
        Me.Button_FromSE.UseVisualStyleBackColor = True
        '
        'Label_Lower
        '
        Me.Label_Lower.Location = New System.Drawing.Point(12, 159)
        Me.Label_Lower.Name = "Label_Lower"
        Me.Label_Lower.Text = "L"
        Me.Label_Lower.AutoSize = True
        '
        'TextBox_Lower
        '
        Me.TextBox_Lower.Location = New System.Drawing.Point(90, 156)
        Me.TextBox_Lower.Name = "TextBox_Lower"
        Me.TextBox_Lower.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Lower.TabIndex = 5
        '
        'Label_Upper
        '
        Me.Label_Upper.Location = New System.Drawing.Point(12, 187)
        Me.Label_Upper.Name = "Label_Upper"
        Me.Label_Upper.Text = "U"
        Me.Label_Upper.AutoSize = True
        '
        'TextBox_Upper
        '
        Me.TextBox_Upper.Location = New System.Drawing.Point(90, 184)
        Me.TextBox_Upper.Name = "TextBox_Upper"
        Me.TextBox_Upper.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Upper.TabIndex = 6
        '
        'Label_Confidence
        '
        Me.Label_Confidence.Location = New System.Drawing.Point(12, 215)
        Me.Label_Confidence.Name = "Label_Confidence"
        Me.Label_Confidence.Text = "1 - α"
        Me.Label_Confidence.AutoSize = True
        '
        'TextBox_Confidence
        '
        Me.TextBox_Confidence.Location = New System.Drawing.Point(90, 212)
        Me.TextBox_Confidence.Name = "TextBox_Confidence"
        Me.TextBox_Confidence.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Confidence.TabIndex = 7
        '
        'Button_FromInterval
        '
        Me.Button_FromInterval.Location = New System.Drawing.Point(206, 211)
        Me.Button_FromInterval.Name = "Button_FromInterval"
        Me.Button_FromInterval.Size = New System.Drawing.Size(30, 22)
        Me.Button_FromInterval.TabIndex = 8
        Me.Button_FromInterval.Text = "="
        Me.Button_FromInterval.UseVisualStyleBackColor = True
        '
        'Label_Sigma
        '
        Me.Label_Sigma.Location = New System.Drawing.Point(12, 251)
        Me.Label_Sigma.Name = "Label_Sigma"
        Me.Label_Sigma.Text = "σ"
        Me.Label_Sigma.AutoSize = True
        '
        'TextBox_Sigma
        '
        Me.TextBox_Sigma.Location = New System.Drawing.Point(90, 248)
        Me.TextBox_Sigma.ReadOnly = True
        Me.TextBox_Sigma.Name = "TextBox_Sigma"
        Me.TextBox_Sigma.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Sigma.TabIndex = 9
        '
        'SigmaFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(260, 282)
        Me.Controls.Add(Me.TextBox_Sigma)
        Me.Controls.Add(Me.Label_Sigma)
        Me.Controls.Add(Me.Button_FromInterval)
        Me.Controls.Add(Me.TextBox_Confidence)
        Me.Controls.Add(Me.Label_Confidence)
        Me.Controls.Add(Me.TextBox_Upper)
        Me.Controls.Add(Me.Label_Upper)
        Me.Controls.Add(Me.TextBox_Lower)
        Me.Controls.Add(Me.Label_Lower)
        Me.Controls.Add(Me.Button_FromSE)
        Me.Controls.Add(Me.TextBox_SE)
        Me.Controls.Add(Me.Label_SE)
        Me.Controls.Add(Me.TextBox_N)
        Me.Controls.Add(Me.Label_N)
        Me.Controls.Add(Me.Button_FromValues)
        Me.Controls.Add(Me.TextBox_Values)
        Me.Controls.Add(Me.Label_Values)
        Me.Name = "SigmaFrm"
        Me.Text = "σ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_Values As System.Windows.Forms.Label
    Friend WithEvents TextBox_Values As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromValues As System.Windows.Forms.Button
    Friend WithEvents Label_N As System.Windows.Forms.Label
    Friend WithEvents TextBox_N As System.Windows.Forms.TextBox
    Friend WithEvents Label_SE As System.Windows.Forms.Label
    Friend WithEvents TextBox_SE As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromSE As System.Windows.Forms.Button
    Friend WithEvents Label_Lower As System.Windows.Forms.Label
    Friend WithEvents TextBox_Lower As System.Windows.Forms.TextBox
    Friend WithEvents Label_Upper As System.Windows.Forms.Label
    Friend WithEvents TextBox_Upper As System.Windows.Forms.TextBox
    Friend WithEvents Label_Confidence As System.Windows.Forms.Label
    Friend WithEvents TextBox_Confidence As System.Windows.Forms.TextBox
    Friend WithEvents Button_FromInterval As System.Windows.Forms.Button
    Friend WithEvents Label_Sigma As System.Windows.Forms.Label
    Friend WithEvents TextBox_Sigma As System.Windows.Forms.TextBox
End Class
End Namespace
