' Stand-ins for the procedure classes that the run switch (FENBEFEN.PanelFrm.RunProcedure) names
' and the first commit does not hold, then for the entry methods of the classes it holds without
' the entry (their panel reading and data loading are not in the first commit either). Each entry
' throws NotImplementedException naming its procedure until the class is written.
Namespace FENBEFEN

    ''' <summary>Procedure 366.</summary>
    Friend NotInheritable Class MinSpanTreeCode
        Friend Sub BuildMinSpanTree(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (MinSpanTreeCode) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 367.</summary>
    Friend NotInheritable Class ShortestRouteCode
        Friend Sub ComputeShortestRoute(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (ShortestRouteCode) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 368.</summary>
    Friend NotInheritable Class MaxFlowCode
        Friend Sub RunMaxFlow(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (MaxFlowCode) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 369.</summary>
    Friend NotInheritable Class MinCostFlowCode
        Friend Sub RunFlowAnalysis(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (MinCostFlowCode) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 380.</summary>
    Friend NotInheritable Class TransshipmentCode
        Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (TransshipmentCode) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 398: the class is here, its entry is not.</summary>
    Partial Class CircularCorr
        Friend Sub GenerateRoseReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (CircularCorr) is not in this build")
        End Sub
    End Class

    ''' <summary>Procedure 401: the class is here, its entry is not.</summary>
    Partial Class TwoMeansGSa
        Friend Sub BuildDesignAndReport(ByRef procedureId As Integer, ByRef cells() As Reporting.ReportTypes.CellRecord, ByRef panel As PanelFrm)
            Throw New NotImplementedException("procedure " & procedureId & " (TwoMeansGSa) is not in this build")
        End Sub
    End Class

End Namespace
