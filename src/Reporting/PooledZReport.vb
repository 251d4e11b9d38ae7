Namespace Reporting

''' <summary>
''' Latin square design (procedure 99): the square of the n treatments of cell 5 (their names
''' separated by spaces), treatment (i + j) mod n in row i and column j; with the n names of cell 6
''' a Graeco-Latin square, the second letter (i + 2 j) (for n odd, and in the field of 4 for n = 4).
''' The rows and columns take the names of cells 3 and 4 where each holds n of them, else their
''' numbers. The check box of cell 12 randomizes the square (its rows, columns and letters in a
''' random order); the runs, one a cell, go to the data sheet from the column of cell 1.
''' </summary>
Friend NotInheritable Class PooledZReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim words(4)() As String
        For k As Integer = 1 To 4
            words(k) = CStr(cells(k + 2).Values(0)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Next
        Dim n As Integer = words(3).Length
        If n = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim factors As Integer = If(words(4).Length = n, 4, 3)
        If factors = 4 AndAlso n Mod 2 = 0 AndAlso n <> 4 Then
            MsgBox("A Graeco-Latin square is built here for an odd number of treatments or for 4.")
            Exit Sub
        End If
        For k As Integer = 1 To 2
            If words(k).Length <> n Then words(k) = Enumerable.Range(1, n).Select(Function(i) CStr(i)).ToArray()
        Next
        Dim order(4)() As Integer
        For k As Integer = 1 To 4
            order(k) = If(CInt(cells(12).Values(0)) <> 0, ProcedureSteps.RandomOrder(n), Enumerable.Range(0, n).ToArray())
        Next
        Dim s As Integer = If(n = 4, 4, n)
        Dim names() As String = {"", "Row", "Column", "Treatment", "Second treatment"}
        Dim design(n * n, factors) As Object
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                Dim run As Integer = i * n + j + 1
                design(run, 1) = words(1)(i)
                design(run, 2) = words(2)(j)
                design(run, 3) = words(3)(order(3)(GoodnessOfFitReport.FieldSum(s, order(1)(i), order(2)(j))))
                If factors = 4 Then design(run, 4) = words(4)(order(4)(GoodnessOfFitReport.FieldSum(s, order(1)(i), GoodnessOfFitReport.FieldProduct(s, 2, order(2)(j)))))
            Next
        Next
        ReDim Preserve names(factors)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Treatments " & n, "", HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0))), HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
