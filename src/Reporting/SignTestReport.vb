Namespace Reporting

    ''' <summary>
    ''' Ratio-of-polynomials search of one response on one X (procedure 18): the search of its
    ''' several-variable sibling (procedure 14, ModelSolver) run with Y in cell 1 and X in cell 3, as
    ''' the one-variable fit (procedure 17) takes them; X is the search's first predictor, U in the
    ''' designs.
    ''' </summary>
    Friend NotInheritable Class SignTestReport

        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            Dim search As New ModelSolver
            search.Build(procedureId, cells, panel, {0, 3, 0, 0, 0, 1})
        End Sub

    End Class

End Namespace
