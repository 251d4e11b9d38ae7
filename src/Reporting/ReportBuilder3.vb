Namespace Reporting
''' <summary>
''' Procedure 84: linear programming, the older menu item of the linear program that procedure 361
''' runs (FENBEFEN.LP11Code). Its panel is that procedure's (LineRecordParser, layout 361) and the
''' run hands the panel's cells to it.
''' </summary>
Friend NotInheritable Class ReportBuilder3

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim program As New FENBEFEN.LP11Code
        program.BuildReport(procedureId, cells, panel)
    End Sub

End Class
End Namespace
