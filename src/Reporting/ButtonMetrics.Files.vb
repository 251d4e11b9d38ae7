Namespace Reporting
Partial Module ButtonMetrics

    ''' <summary>True for text with nothing but spaces in it (Nothing counts as blank).</summary>
    Public Function IsBlank(ByVal text As String) As Boolean
        Return Len(Trim(text)) = 0
    End Function

    ''' <summary>
    ''' Lets the user choose the file a panel field names: title heads the dialog, which lists the
    ''' files ReportSettings.DialogDefault (a file dialog filter) selects and starts at fileName.
    ''' fileName is the choice, or "" when the dialog is cancelled. The panels pass kind 3.
    ''' </summary>
    Public Sub LoadPanel(ByVal kind As Integer, ByRef fileName As String, ByVal title As String, ByVal owner As FENBEFEN.PanelFrm)
        Using dialog As New OpenFileDialog()
            dialog.Title = title
            dialog.FileName = fileName
            dialog.Filter = ReportSettings.DialogDefault
            fileName = If(dialog.ShowDialog(owner) = DialogResult.OK, dialog.FileName, "")
        End Using
    End Sub

End Module
End Namespace
