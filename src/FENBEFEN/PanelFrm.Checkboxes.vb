' Keeps the stored value of control d, held in ParagraphValues(0) as 1 for checked and 0 for
' clear, in step with its on-screen checkbox.
Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public Class PanelFrm
    Inherits System.Windows.Forms.Form

#Region "Dimension and other variable declarations"

#End Region

#Region "Setting Routines"
    Private Sub ClearCheckbox(ByVal d As Integer)
        ControlDefs(d).ParagraphValues(0) = 0

        ' The stored value changes even when no checkbox exists at index d; only the display
        ' update is skipped.
        If Not Checkbox1(d) Is Nothing Then Checkbox1(d).Checked = False

    End Sub
    Private Sub SetCheckbox(ByVal d As Integer)
        ControlDefs(d).ParagraphValues(0) = 1

        If Not Checkbox1(d) Is Nothing Then Checkbox1(d).Checked = True

    End Sub

#End Region


End Class
End Namespace
