Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ChiSquareFrm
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
        Me.Label_ChiSquare = New System.Windows.Forms.Label()
        Me.TextBox_ChiSquare = New System.Windows.Forms.TextBox()
        Me.Label_N = New System.Windows.Forms.Label()
        Me.TextBox_N = New System.Windows.Forms.TextBox()
        Me.Label_Df = New System.Windows.Forms.Label()
        Me.TextBox_Df = New System.Windows.Forms.TextBox()
        Me.Button_Calculate = New System.Windows.Forms.Button()
        Me.Label_W = New System.Windows.Forms.Label()
        Me.TextBox_W = New System.Windows.Forms.TextBox()
        Me.Label_P = New System.Windows.Forms.Label()
        Me.TextBox_P = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label_ChiSquare
        '
        Me.Label_ChiSquare.Location = New System.Drawing.Point(12, 15)
        Me.Label_ChiSquare.Name = "Label_ChiSquare"
        Me.Label_ChiSquare.Text = "χ²"
        Me.Label_ChiSquare.AutoSize = True
        '
        'TextBox_ChiSquare
        '
        Me.TextBox_ChiSquare.Location = New System.Drawing.Point(90, 12)
        Me.TextBox_ChiSquare.Name = "TextBox_ChiSquare"
        Me.TextBox_ChiSquare.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_ChiSquare.TabIndex = 0
        '
        'Label_N
        '
        Me.Label_N.Location = New System.Drawing.Point(12, 43)
        Me.Label_N.Name = "Label_N"
        Me.Label_N.Text = "N"
        Me.Label_N.AutoSize = True
        '
        'TextBox_N
        '
        Me.TextBox_N.Location = New System.Drawing.Point(90, 40)
        Me.TextBox_N.Name = "TextBox_N"
        Me.TextBox_N.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_N.TabIndex = 1
        '
        'Label_Df
        '
        Me.Label_Df.Location = New System.Drawing.Point(12, 71)
        Me.Label_Df.Name = "Label_Df"
        Me.Label_Df.Text = "df"
        Me.Label_Df.AutoSize = True
        '
        'TextBox_Df
        '
        Me.TextBox_Df.Location = New System.Drawing.Point(90, 68)
        Me.TextBox_Df.Name = "TextBox_Df"
        Me.TextBox_Df.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_Df.TabIndex = 2
        '
        'Button_Calculate
        '
        Me.Button_Calculate.Location = New System.Drawing.Point(206, 67)
        Me.Button_Calculate.Name = "Button_Calculate"
        Me.Button_Calculate.Size = New System.Drawing.Size(30, 22)
        Me.Button_Calculate.TabIndex = 3
        Me.Button_Calculate.Text = "="
        Me.Button_Calculate.UseVisualStyleBackColor = True
        '
        'Label_W
        '
        Me.Label_W.Location = New System.Drawing.Point(12, 107)
        Me.Label_W.Name = "Label_W"
        Me.Label_W.Text = "w"
        Me.Label_W.AutoSize = True
        '
        'TextBox_W
        '
        Me.TextBox_W.Location = New System.Drawing.Point(90, 104)
        Me.TextBox_W.ReadOnly = True
        Me.TextBox_W.Name = "TextBox_W"
        Me.TextBox_W.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_W.TabIndex = 4
        '
        'Label_P
        '
        Me.Label_P.Location = New System.Drawing.Point(12, 135)
        Me.Label_P.Name = "Label_P"
        Me.Label_P.Text = "p"
        Me.Label_P.AutoSize = True
        '
        'TextBox_P
        '
        Me.TextBox_P.Location = New System.Drawing.Point(90, 132)
        Me.TextBox_P.ReadOnly = True
        Me.TextBox_P.Name = "TextBox_P"
        Me.TextBox_P.Size = New System.Drawing.Size(110, 20)
        Me.TextBox_P.TabIndex = 5
        '
        'ChiSquareFrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(260, 166)
        Me.Controls.Add(Me.TextBox_P)
        Me.Controls.Add(Me.Label_P)
        Me.Controls.Add(Me.TextBox_W)
        Me.Controls.Add(Me.Label_W)
        Me.Controls.Add(Me.Button_Calculate)
        Me.Controls.Add(Me.TextBox_Df)
        Me.Controls.Add(Me.Label_Df)
        Me.Controls.Add(Me.TextBox_N)
        Me.Controls.Add(Me.Label_N)
        Me.Controls.Add(Me.TextBox_ChiSquare)
        Me.Controls.Add(Me.Label_ChiSquare)
        Me.Name = "ChiSquareFrm"
        Me.Text = "χ²"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_ChiSquare As System.Windows.Forms.Label
    Friend WithEvents TextBox_ChiSquare As System.Windows.Forms.TextBox
    Friend WithEvents Label_N As System.Windows.Forms.Label
    Friend WithEvents TextBox_N As System.Windows.Forms.TextBox
    Friend WithEvents Label_Df As System.Windows.Forms.Label
    Friend WithEvents TextBox_Df As System.Windows.Forms.TextBox
    Friend WithEvents Button_Calculate As System.Windows.Forms.Button
    Friend WithEvents Label_W As System.Windows.Forms.Label
    Friend WithEvents TextBox_W As System.Windows.Forms.TextBox
    Friend WithEvents Label_P As System.Windows.Forms.Label
    Friend WithEvents TextBox_P As System.Windows.Forms.TextBox
End Class
End Namespace
