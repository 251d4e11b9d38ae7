' Stand-ins for the procedure classes that the run switch (FENBEFEN.PanelFrm.RunProcedure) names
' and the first commit does not hold, then for the entry methods of the classes it holds without
' the entry (their panel reading and data loading are not in the first commit either). Each entry
' throws NotImplementedException naming its procedure until the class is written.
Namespace FENBEFEN

    ''' <summary>Procedure 424.</summary>
    Friend NotInheritable Class ClusRandMeansDatabase
        Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ClusRandMeansDatabase) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 425.</summary>
    Friend NotInheritable Class ClusRandPropsDatabase
        Friend Sub RunReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ClusRandPropsDatabase) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 426.</summary>
    Friend NotInheritable Class ClusRandRatesDatabase
        Friend Sub RunReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ClusRandRatesDatabase) is not in this build")
        End Sub
    End Class

End Namespace
