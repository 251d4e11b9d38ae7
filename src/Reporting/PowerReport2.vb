Namespace Reporting

''' <summary>
''' Response surface design (procedure 30) of the factors of cell 1 (2 to 8), coded -1 to 1. Cell 2
''' chooses the central composite design (the 2^k factorial in standard order, then the 2k axial
''' runs at the distance of cell 3, or (2^k)^(1/4), rotatable, where it is 0) or Box-Behnken's
''' (the 2^2 factorial of every pair of factors, the others at 0); both end in the center runs of
''' cell 4. The design goes to the data sheet from the column of cell 6, in random order where
''' cell 5 is checked.
''' </summary>
Friend NotInheritable Class PowerReport2

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim k As Integer = CInt(MathHelper.ReadDouble(cells(1).Values(0)))
        Dim boxBehnken As Boolean = CInt(MathHelper.ReadDouble(cells(2).Values(0))) = 1
        Dim distance As Double = MathHelper.ReadDouble(cells(3).Values(0))
        Dim centers As Integer = Math.Max(0, CInt(MathHelper.ReadDouble(cells(4).Values(0))))
        If k < 2 OrElse k > 8 OrElse (boxBehnken AndAlso k < 3) Then
            MsgBox("The design takes 2 to 8 factors (Box-Behnken's 3 to 8).")
            Exit Sub
        End If
        If distance <= 0 Then distance = (2 ^ k) ^ 0.25
        Dim points As New List(Of Double())
        If boxBehnken Then
            For i As Integer = 1 To k - 1
                For j As Integer = i + 1 To k
                    For Each corner As Integer() In {({-1, -1}), ({1, -1}), ({-1, 1}), ({1, 1})}
                        Dim point(k) As Double
                        point(i) = corner(0)
                        point(j) = corner(1)
                        points.Add(point)
                    Next
                Next
            Next
        Else
            Dim sizes(k) As Integer
            For j As Integer = 1 To k
                sizes(j) = 2
            Next
            Dim count As Integer
            Dim combos(,) As Integer = ProcedureSteps.FactorialRuns(k, sizes, count)
            For run As Integer = 1 To count
                Dim point(k) As Double
                For j As Integer = 1 To k
                    point(j) = 2 * combos(k - j + 1, run) - 3
                Next
                points.Add(point)
            Next
            For j As Integer = 1 To k
                For Each sign As Integer In {-1, 1}
                    Dim point(k) As Double
                    point(j) = sign * distance
                    points.Add(point)
                Next
            Next
        End If
        For c As Integer = 1 To centers
            points.Add(New Double(k) {})
        Next
        Dim names(k) As String
        Dim design(points.Count, k) As Object
        For j As Integer = 1 To k
            names(j) = ProcedureSteps.FactorLetter(j)
            For run As Integer = 1 To points.Count
                design(run, j) = points(run - 1)(j)
            Next
        Next
        If CInt(cells(5).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(design)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & points.Count, "Factors " & k, HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(6).Values(0))), HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
