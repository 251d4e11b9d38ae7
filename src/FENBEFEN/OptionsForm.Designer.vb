Namespace FENBEFEN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class OptionsForm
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
        Me.OptionsTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage_Program = New System.Windows.Forms.TabPage()
        Me.TabPage_Procedures = New System.Windows.Forms.TabPage()
        Me.TabPage_Report = New System.Windows.Forms.TabPage()
        Me.CheckBox_NoMoreMessage = New System.Windows.Forms.CheckBox()
        Me.CheckBox_ToolBarControl = New System.Windows.Forms.CheckBox()
        Me.CheckBox_PaginateOutput = New System.Windows.Forms.CheckBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.OptionsTabControl.SuspendLayout()
        Me.TabPage_Program.SuspendLayout()
        Me.TabPage_Procedures.SuspendLayout()
        Me.TabPage_Report.SuspendLayout()
        Me.SuspendLayout()
        '
        'OptionsTabControl
        '
        Me.OptionsTabControl.Controls.Add(Me.TabPage_Program)
        Me.OptionsTabControl.Controls.Add(Me.TabPage_Procedures)
        Me.OptionsTabControl.Controls.Add(Me.TabPage_Report)
        Me.OptionsTabControl.Location = New System.Drawing.Point(12, 12)
        Me.OptionsTabControl.Name = "OptionsTabControl"
        Me.OptionsTabControl.Size = New System.Drawing.Size(296, 132)
        Me.OptionsTabControl.TabIndex = 0
        '
        'TabPage_Program
        '
        Me.TabPage_Program.Controls.Add(Me.CheckBox_NoMoreMessage)
        Me.TabPage_Program.Name = "TabPage_Program"
        Me.TabPage_Program.Text = "Program"
        '
        'TabPage_Procedures
        '
        Me.TabPage_Procedures.Controls.Add(Me.CheckBox_ToolBarControl)
        Me.TabPage_Procedures.Name = "TabPage_Procedures"
        Me.TabPage_Procedures.Text = "Procedures"
        '
        'TabPage_Report
        '
        Me.TabPage_Report.Controls.Add(Me.CheckBox_PaginateOutput)
        Me.TabPage_Report.Name = "TabPage_Report"
        Me.TabPage_Report.Text = "Report"
        '
        'CheckBox_NoMoreMessage
        '
        Me.CheckBox_NoMoreMessage.Location = New System.Drawing.Point(12, 12)
        Me.CheckBox_NoMoreMessage.Name = "CheckBox_NoMoreMessage"
        Me.CheckBox_NoMoreMessage.TabIndex = 1
        Me.CheckBox_NoMoreMessage.Text = "NoMoreMessage"
        Me.CheckBox_NoMoreMessage.AutoSize = True
        '
        'CheckBox_ToolBarControl
        '
        Me.CheckBox_ToolBarControl.Location = New System.Drawing.Point(12, 12)
        Me.CheckBox_ToolBarControl.Name = "CheckBox_ToolBarControl"
        Me.CheckBox_ToolBarControl.TabIndex = 2
        Me.CheckBox_ToolBarControl.Text = "ToolBarControl"
        Me.CheckBox_ToolBarControl.AutoSize = True
        '
        'CheckBox_PaginateOutput
        '
        Me.CheckBox_PaginateOutput.Location = New System.Drawing.Point(12, 12)
        Me.CheckBox_PaginateOutput.Name = "CheckBox_PaginateOutput"
        Me.CheckBox_PaginateOutput.TabIndex = 3
        Me.CheckBox_PaginateOutput.Text = "PaginateOutput"
        Me.CheckBox_PaginateOutput.AutoSize = True
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(152, 155)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 4
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(233, 155)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 5
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.Button_OK
        Me.CancelButton = Me.Button_Cancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 190)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.OptionsTabControl)
        Me.Name = "OptionsForm"
        Me.Text = ""
        Me.OptionsTabControl.ResumeLayout(False)
        Me.TabPage_Program.ResumeLayout(False)
        Me.TabPage_Program.PerformLayout()
        Me.TabPage_Procedures.ResumeLayout(False)
        Me.TabPage_Procedures.PerformLayout()
        Me.TabPage_Report.ResumeLayout(False)
        Me.TabPage_Report.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OptionsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_Program As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_Procedures As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_Report As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox_NoMoreMessage As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_ToolBarControl As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_PaginateOutput As System.Windows.Forms.CheckBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
End Namespace
