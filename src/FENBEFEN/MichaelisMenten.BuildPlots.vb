Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class MichaelisMenten

    ''' <summary>
    ''' Michaelis-Menten fit (procedure 306): reads the panel's fit settings (ReadFitParameters).
    ''' In this build the run stops there: the list of X values (cell 61) is read through a Strings
    ''' function whose name is a hidden string-table entry, which cannot be found, so the program's
    ''' fatal error message is shown and no data are loaded.
    ''' </summary>
    Friend Sub BuildPlots(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        _cells = cells
        _panel = panel
        On Error GoTo L1
        ReadFitParameters(_fitSettings, cells)
        If Len(_fitSettings.FormError) > 0 Then MsgBox(_fitSettings.FormError, MsgBoxStyle.OkOnly)
        Exit Sub
L1:
        StringSplitter.ShowFatalError()
    End Sub

End Class
End Namespace
