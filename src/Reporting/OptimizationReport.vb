Namespace Reporting
''' <summary>
''' Procedure 165: the descriptive tables in their older form, run by the descriptive tables'
''' builder (FENBEFEN.DescTables11, procedure 393) on the panel's cells: the variables (cell 75),
''' a frequency variable (22), the decimals setting (63) and the list of statistics (129).
''' </summary>
Friend NotInheritable Class OptimizationReport
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim tables As New FENBEFEN.DescTables11
        tables.BuildDescriptiveTable(procedureId, cells, panel)
    End Sub
End Class
End Namespace
