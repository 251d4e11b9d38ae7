Namespace Reporting

''' <summary>
''' Taguchi design (procedure 32): the orthogonal array of the numbers of factors at 2, 3, 4 and 5
''' levels (cells 4 to 7). The array is the linear one over the field of s elements, s the most
''' levels asked for: its s^m runs are the vectors x of m digits (the first changing slowest), its
''' columns the vectors a whose last nonzero digit is 1 (L4, L8, L16, ... for s = 2, L9, L27, ...
''' for 3), the entry a.x + 1; m is the fewest that give a column to every factor. Factors with
''' more levels take the first columns; a factor of fewer levels than s takes its column's levels
''' in turn (a dummy level). The check box of cell 11 puts the runs in random order; the design
''' goes to the data sheet from the column of cell 3.
''' </summary>
Friend NotInheritable Class GoodnessOfFitReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim factorLevels As New List(Of Integer)
        For levels As Integer = 5 To 2 Step -1
            For k As Integer = 1 To CInt(MathHelper.ReadDouble(cells(levels + 2).Values(0)))
                factorLevels.Add(levels)
            Next
        Next
        If factorLevels.Count = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim s As Integer = factorLevels(0)
        Dim m As Integer = 1
        Do While (s ^ m - 1) / (s - 1) < factorLevels.Count
            m += 1
        Loop
        Dim runs As Integer = CInt(s ^ m)
        Dim columns As New List(Of Integer)
        For a As Integer = 1 To runs - 1
            If a \ CInt(s ^ Math.Floor(Math.Log(a) / Math.Log(s) + 0.000000001)) = 1 Then columns.Add(a)
        Next
        Dim names(factorLevels.Count) As String
        Dim design(runs, factorLevels.Count) As Object
        For j As Integer = 1 To factorLevels.Count
            names(j) = ProcedureSteps.FactorLetter(j)
            For run As Integer = 0 To runs - 1
                Dim entry As Integer = 0
                For digit As Integer = 0 To m - 1
                    Dim x As Integer = CInt(run \ s ^ (m - 1 - digit)) Mod s
                    Dim coefficient As Integer = CInt(columns(j - 1) \ s ^ digit) Mod s
                    entry = FieldSum(s, entry, FieldProduct(s, coefficient, x))
                Next
                design(run + 1, j) = entry Mod factorLevels(j - 1) + 1
            Next
        Next
        If CInt(cells(11).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(design)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & runs, "Factors " & factorLevels.Count, HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(3).Values(0))), HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>a + b in the field of s elements (s a prime, or 4: the bits of a and b added).</summary>
    Friend Shared Function FieldSum(ByVal s As Integer, ByVal a As Integer, ByVal b As Integer) As Integer
        Return If(s = 4, a Xor b, (a + b) Mod s)
    End Function

    ''' <summary>a b in the field of s elements (s a prime, or 4 with 2 a root of x^2 + x + 1).</summary>
    Friend Shared Function FieldProduct(ByVal s As Integer, ByVal a As Integer, ByVal b As Integer) As Integer
        If s <> 4 Then Return a * b Mod s
        Dim powers() As Integer = {1, 2, 3}
        If a = 0 OrElse b = 0 Then Return 0
        Return powers((Array.IndexOf(powers, a) + Array.IndexOf(powers, b)) Mod 3)
    End Function

End Class

End Namespace
