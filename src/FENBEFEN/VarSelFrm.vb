Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Picks variables of the data sheet for a field of a procedure panel: the sheet's named
''' columns are listed, and the chosen names go into the field.
''' </summary>
Public Class VarSelFrm

    ''' <summary>
    ''' Shows the picker over owner, titled caption, with the names in text selected, and on OK
    ''' writes the chosen names to text, separated by spaces; several may be chosen when multiple
    ''' is True. The panels also pass whether the field lists variable properties and a second
    ''' field's value; the picker lists names alone.
    ''' </summary>
    Friend Shared Sub GetVariable(ByRef text As String, ByVal multiple As Boolean, ByVal listProperties As Boolean, _
                                  ByVal caption As String, ByVal related As String, ByVal owner As PanelFrm)
        Using picker As New VarSelFrm
            Dim sheet As FarPoint.Win.Spread.SheetView = AppContext.ActiveDocument.GridForm.DataSheet
            Dim chosen() As String = Strings.Split(Trim(text), " ")
            picker.Text = caption
            If multiple Then picker.ListBox_Variables.SelectionMode = SelectionMode.MultiExtended
            For column As Integer = 0 To sheet.ColumnCount - 1
                Dim name As String = sheet.Columns(column).Label
                If name <> "" Then
                    picker.ListBox_Variables.Items.Add(name)
                    If Array.IndexOf(chosen, name) >= 0 Then picker.ListBox_Variables.SelectedItems.Add(name)
                End If
            Next
            If picker.ShowDialog(owner) = DialogResult.OK Then
                text = String.Join(" ", picker.ListBox_Variables.SelectedItems.Cast(Of String)())
            End If
        End Using
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click, ListBox_Variables.DoubleClick
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
