Namespace Reporting

''' <summary>
''' Screening design (procedure 31): a two-level Plackett-Burman design of the factors whose
''' fields (cells 5 to 35) are filled, in the fewest runs (4, 8, 12, 16, 20, 24 or 32) that hold
''' them. A factor's field gives its low and high values, separated by a space (-1 and 1 where it
''' holds fewer than two). The runs of 4, 8, 12, 20, 24 and 32 are the cyclic shifts of Paley's
''' row (+ at 0 and at the quadratic residues modulo runs - 1, - elsewhere) and a last run of all
''' lows; the 16 runs are the signs of the 2^4 factorial's effects. The check box of cell 41 puts
''' the runs in random order; the design goes to the data sheet from the column of cell 4.
''' </summary>
Friend NotInheritable Class PowerReport3

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim levels(,) As String = Nothing
        Dim factors As Integer = ProcedureSteps.ReadTwoLevelFactors(cells, 5, 35, levels)
        If factors = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim runs As Integer = 4
        Do While runs - 1 < factors
            runs = If(runs = 24, 32, runs + 4)
        Loop
        Dim signs(,) As Integer = PlackettBurman(runs)
        Dim names(factors) As String
        Dim design(runs, factors) As Object
        For j As Integer = 1 To factors
            names(j) = ProcedureSteps.FactorLetter(j)
            For row As Integer = 1 To runs
                design(row, j) = levels(j, If(signs(row, j) < 0, 1, 2))
            Next
        Next
        If CInt(cells(41).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(design)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & runs, "Factors " & factors, HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(4).Values(0))), HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>The runs x (runs - 1) signs of the Plackett-Burman design of that many runs.</summary>
    Private Shared Function PlackettBurman(ByVal runs As Integer) As Integer(,)
        Dim result(runs, runs - 1) As Integer
        If runs = 16 Then
            For row As Integer = 1 To 16
                For column As Integer = 1 To 15
                    Dim bits As Integer = (row - 1) And column
                    result(row, column) = 1
                    Do While bits > 0
                        If (bits And 1) = 1 Then result(row, column) = -result(row, column)
                        bits >>= 1
                    Loop
                Next
            Next
            Return result
        End If
        Dim q As Integer = runs - 1
        Dim generator(q - 1) As Integer
        generator(0) = 1
        For j As Integer = 1 To q - 1
            generator(j) = -1
        Next
        For x As Integer = 1 To q - 1
            generator(x * x Mod q) = 1
        Next
        For row As Integer = 0 To q - 1
            For column As Integer = 0 To q - 1
                result(row + 1, column + 1) = generator((column - row + q) Mod q)
            Next
        Next
        For column As Integer = 1 To q
            result(runs, column) = -1
        Next
        Return result
    End Function

End Class

End Namespace
