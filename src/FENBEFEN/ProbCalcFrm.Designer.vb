Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ProbCalcFrm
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
        Me.ComboBox_Distribution = New System.Windows.Forms.ComboBox()
        Me.Label_Df1 = New System.Windows.Forms.Label()
        Me.TextBox_Df1 = New System.Windows.Forms.TextBox()
        Me.Label_Df2 = New System.Windows.Forms.Label()
        Me.TextBox_Df2 = New System.Windows.Forms.TextBox()
        Me.Label_X = New System.Windows.Forms.Label()
        Me.TextBox_X = New System.Windows.Forms.TextBox()
        Me.Button_Probability = New System.Windows.Forms.Button()
        Me.Label_Lower = New System.Windows.Forms.Label()
        Me.TextBox_Lower = New System.Windows.Forms.TextBox()
        Me.Label_Upper = New System.Windows.Forms.Label()
        Me.TextBox_Upper = New System.Windows.Forms.TextBox()
        Me.Label_P = New System.Windows.Forms.Label()
        Me.TextBox_P = New System.Windows.Forms.TextBox()
        Me.Button_Quantile = New System.Windows.Forms.Button()
        Me.Label_Quantile = New System.Windows.Forms.Label()
        Me.TextBox_Quantile = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'ComboBox_Distribution
        '
        Me.ComboBox_Distribution.Location = New System.Drawing.Point(90, 12)
        Me.ComboBox_Distribution.Name = "ComboBox_Distribution"
        Me.ComboBox_Distribution.Size = New System.Drawing.Size(110, 21)
        Me.ComboBox_Distribution.TabIndex = 0
        Me.ComboBox_Distribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Distribution.Items.AddRange(New Object() {"z", "t", "χ²", "F"})
        '
        'Label_Df1
        '
        Me.Label_Df1.Location = New System.Drawing.Point(12, 45)
        Me.Label_Df1.Name = "Label_Df1"
        Me.Label_Df1.Text = "df1"
        Me.Label_Df1.AutoSize = True
        '
        'TextBox_Df1
        '
        Me.TextBox_Df1.Location = New System.Drawing.Point(90, 42)
        Me.TextBox_Df1.Name = "TextBox_Df1"
        Me.TextBox_Df1.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Df1.TabIndex = 1
        '
        'Label_Df2
        '
        Me.Label_Df2.Location = New System.Drawing.Point(12, 73)
        Me.Label_Df2.Name = "Label_Df2"
        Me.Label_Df2.Text = "df2"
        Me.Label_Df2.AutoSize = True
        '
        'TextBox_Df2
        '
        Me.TextBox_Df2.Location = New System.Drawing.Point(90, 70)
        Me.TextBox_Df2.Name = "TextBox_Df2"
        Me.TextBox_Df2.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Df2.TabIndex = 2
        '
        'Label_X
        '
        Me.Label_X.Location = New System.Drawing.Point(12, 109)
        Me.Label_X.Name = "Label_X"
        Me.Label_X.Text = "x"
        Me.Label_X.AutoSize = True
        '
        'TextBox_X
        '
        Me.TextBox_X.Location = New System.Drawing.Point(90, 106)
        Me.TextBox_X.Name = "TextBox_X"
        Me.TextBox_X.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_X.TabIndex = 3
        '
        'Button_Probability
        '
        Me.Button_Probability.Location = New System.Drawing.Point(206, 105)
        Me.Button_Probability.Name = "Button_Probability"
        Me.Button_Probability.Size = New System.Drawing.Size(30, 22)
        Me.Button_Probability.TabIndex = 4
        Me.Button_Probability.Text = "="
        Me.Button_Probability.UseVisualStyleBackColor = True
        '
        'Label_Lower
        '
        Me.Label_Lower.Location = New System.Drawing.Point(12, 137)
        Me.Label_Lower.Name = "Label_Lower"
        Me.Label_Lower.Text = "P(X ≤ x)"
        Me.Label_Lower.AutoSize = True
        '
        'TextBox_Lower
        '
        Me.TextBox_Lower.Location = New System.Drawing.Point(90, 134)
        Me.TextBox_Lower.ReadOnly = True
        Me.TextBox_Lower.Name = "TextBox_Lower"
        Me.TextBox_Lower.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Lower.TabIndex = 5
        '
        'Label_Upper
        '
        Me.Label_Upper.Location = New System.Drawing.Point(12, 165)
        Me.Label_Upper.Name = "Label_Upper"
        Me.Label_Upper.Text = "P(X > x)"
        Me.Label_Upper.AutoSize = True
        '
        'TextBox_Upper
        '
        Me.TextBox_Upper.Location = New System.Drawing.Point(90, 162)
        Me.TextBox_Upper.ReadOnly = True
        Me.TextBox_Upper.Name = "TextBox_Upper"
        Me.TextBox_Upper.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Upper.TabIndex = 6
        '
        'Label_P
        '
        Me.Label_P.Location = New System.Drawing.Point(12, 201)
        Me.Label_P.Name = "Label_P"
        Me.Label_P.Text = "p"
        Me.Label_P.AutoSize = True
        '
        'TextBox_P
        '
        Me.TextBox_P.Location = New System.Drawing.Point(90, 198)
        Me.TextBox_P.Name = "TextBox_P"
        Me.TextBox_P.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_P.TabIndex = 7
        '
        'Button_Quantile
        '
        Me.Button_Quantile.Location = New System.Drawing.Point(206, 197)
        Me.Button_Quantile.Name = "Button_Quantile"
        Me.Button_Quantile.Size = New System.Drawing.Size(30, 22)
        Me.Button_Quantile.TabIndex = 8
        Me.Button_Quantile.Text = "="
        Me.Button_Quantile.UseVisualStyleBackColor = True
        '
        'Label_Quantile
        '
        Me.Label_Quantile.Location = New System.Drawing.Point(12, 229)
        Me.Label_Quantile.Name = "Label_Quantile"
        Me.Label_Quantile.Text = "x(p)"
        Me.Label_Quantile.AutoSize = True
        '
        'TextBox_Quantile
        '
        Me.TextBox_Quantile.Location = New System.Drawing.Point(90, 226)
        Me.TextBox_Quantile.ReadOnly = True
        Me.TextBox_Quantile.Name = "TextBox_Quantile"
        Me.TextBox_Quantile.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Quantile.TabIndex = 9
        '
        'ProbCalcFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(260, 260)
        Me.Controls.Add(Me.TextBox_Quantile)
        Me.Controls.Add(Me.Label_Quantile)
        Me.Controls.Add(Me.Button_Quantile)
        Me.Controls.Add(Me.TextBox_P)
        Me.Controls.Add(Me.Label_P)
        Me.Controls.Add(Me.TextBox_Upper)
        Me.Controls.Add(Me.Label_Upper)
        Me.Controls.Add(Me.TextBox_Lower)
        Me.Controls.Add(Me.Label_Lower)
        Me.Controls.Add(Me.Button_Probability)
        Me.Controls.Add(Me.TextBox_X)
        Me.Controls.Add(Me.Label_X)
        Me.Controls.Add(Me.TextBox_Df2)
        Me.Controls.Add(Me.Label_Df2)
        Me.Controls.Add(Me.TextBox_Df1)
        Me.Controls.Add(Me.Label_Df1)
        Me.Controls.Add(Me.ComboBox_Distribution)
        Me.Name = "ProbCalcFrm"
        Me.Text = "P"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBox_Distribution As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Df1 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Df1 As System.Windows.Forms.TextBox
    Friend WithEvents Label_Df2 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Df2 As System.Windows.Forms.TextBox
    Friend WithEvents Label_X As System.Windows.Forms.Label
    Friend WithEvents TextBox_X As System.Windows.Forms.TextBox
    Friend WithEvents Button_Probability As System.Windows.Forms.Button
    Friend WithEvents Label_Lower As System.Windows.Forms.Label
    Friend WithEvents TextBox_Lower As System.Windows.Forms.TextBox
    Friend WithEvents Label_Upper As System.Windows.Forms.Label
    Friend WithEvents TextBox_Upper As System.Windows.Forms.TextBox
    Friend WithEvents Label_P As System.Windows.Forms.Label
    Friend WithEvents TextBox_P As System.Windows.Forms.TextBox
    Friend WithEvents Button_Quantile As System.Windows.Forms.Button
    Friend WithEvents Label_Quantile As System.Windows.Forms.Label
    Friend WithEvents TextBox_Quantile As System.Windows.Forms.TextBox
End Class
End Namespace
