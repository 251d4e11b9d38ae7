Namespace Reporting

''' <summary>
''' D-optimal design (procedure 105): the runs (cell 1) chosen from a set of candidate points by
''' the exchange search of Algorithms.RunAnalysis (random starts, cell 8, from the seed of cell 3;
''' the least and most promising points tried in each exchange, cells 13 and 14, all where 0).
''' With variables in cell 2 the candidates are the data sheet's rows where all of them hold a
''' number, each variable a column of the model (after the intercept, where cell 10 is checked).
''' Without, the candidates are the grid of the factors of the model of cell 6
''' (Algorithms.ParseSpecification, the categorical factors of cell 11), in the blocks of cell 25.
''' The chosen runs go to the data sheet from the column of cell 7 (in random order where cell 41
''' is checked), their candidate numbers (the rows of the sheet) to the column of cell 27; the
''' report gives the summary (cell 16), the determinant of each start (17) and the design (18).
''' </summary>
Friend NotInheritable Class ReportBuilder7

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim state As ModelState
        Dim candidates(,) As Double
        Dim model(,) As Double = Nothing
        Dim design() As Integer = Nothing
        Dim variables() As Factors.FactorType = Nothing
        Dim count As Integer
        Dim names() As String
        Dim rows() As Integer = Nothing
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim seed As Integer
        RandomSource.SeedFrom(CStr(cells(3).Values(0)), seed)
        state.NumRuns = CInt(MathHelper.ReadDouble(cells(1).Values(0)))
        state.NumStarts = Math.Max(1, CInt(MathHelper.ReadDouble(cells(8).Values(0))))
        state.Intercept = CInt(cells(10).Values(0))
        state.NumBlocks = Math.Max(1, CInt(MathHelper.ReadDouble(cells(25).Values(0))))
        state.MaxOrder = 10
        ReDim state.BlockSizes(state.NumBlocks)
        For b As Integer = 1 To state.NumBlocks
            state.BlockSizes(b) = state.NumRuns \ state.NumBlocks
        Next
        CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, count, variables)
        If count > 0 Then
            state.NumBlocks = 1
            state.NumInputRows = count + state.Intercept
            state.NumParameters = state.NumInputRows
            Dim columns As New List(Of Double())
            Dim values() As Double = Nothing
            ReDim rows(CellWriter.GetCount())
            For row As Integer = 1 To CellWriter.GetCount()
                Dim point(state.NumInputRows) As Double
                point(1) = 1
                For v As Integer = 1 To count
                    Dim cell As DataTypes.ValueType
                    cell.VarNo = variables(v).Var.VarNo
                    cell.Row = row
                    point(v + state.Intercept) = CDbl(CellWriter.GetValue(cell))
                    If cell.IsMissing OrElse Not FilterEngine.IsRowAllowed(row) Then point = Nothing : Exit For
                Next
                If point IsNot Nothing Then
                    columns.Add(point)
                    rows(columns.Count) = row
                End If
            Next
            state.NumInputCandidates = columns.Count
            state.NumCandidates = columns.Count
            ReDim candidates(state.NumInputRows, columns.Count + 1)
            For c As Integer = 1 To columns.Count
                For r As Integer = 1 To state.NumInputRows
                    candidates(r, c) = columns(c - 1)(r)
                Next
            Next
            ReDim model(state.NumInputRows, columns.Count + 1)
            ReDim names(count)
            For v As Integer = 1 To count
                names(v) = variables(v).VarName
            Next
        Else
            Dim formula As String = Trim(CStr(cells(6).Values(0)))
            If formula = "" Then
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If
            Algorithms.ParseSpecification(formula, CStr(cells(11).Values(0)), "", state)
            If state.ErrorMessage <> "" Then
                MsgBox(state.ErrorMessage)
                Exit Sub
            End If
            state.GenerateCandidates = 1
            state.CandidatesPerBlock = state.NumCombinations
            state.NumCandidates = state.NumCombinations * state.NumBlocks
            ReDim candidates(state.NumFactors + state.NumBlocks, state.NumCandidates + 1)
            ReDim names(state.NumFactors + If(state.NumBlocks > 1, 1, 0))
            For f As Integer = 1 To state.NumFactors
                names(f) = state.Factors(f).Name
            Next
            If state.NumBlocks > 1 Then names(names.Length - 1) = "Block"
        End If
        If state.NumRuns < state.NumParameters OrElse state.NumCandidates < 1 Then
            MsgBox("The runs must be at least the model's " & state.NumParameters & " parameters.")
            Exit Sub
        End If
        state.DeletionCount = CInt(MathHelper.ReadDouble(cells(13).Values(0)))
        state.AdditionCount = CInt(MathHelper.ReadDouble(cells(14).Values(0)))
        If state.DeletionCount < 1 OrElse state.DeletionCount > state.NumRuns Then state.DeletionCount = state.NumRuns
        If state.AdditionCount < 1 OrElse state.AdditionCount > state.NumCandidates Then state.AdditionCount = state.NumCandidates

        Algorithms.RunAnalysis(state, candidates, model, design, panel)

        Dim last As Integer = names.Length
        ReDim Preserve names(last)
        names(last) = "Candidate"
        Dim runs(state.NumRuns, last) As Object
        For run As Integer = 1 To state.NumRuns
            For j As Integer = 1 To last - 1
                If count > 0 Then
                    runs(run, j) = candidates(j + state.Intercept, design(run))
                ElseIf j <= state.NumFactors Then
                    runs(run, j) = candidates(j, design(run))
                Else
                    For b As Integer = 1 To state.NumBlocks
                        If candidates(state.NumFactors + b, design(run)) = 1 Then runs(run, j) = b
                    Next
                End If
            Next
            runs(run, last) = If(count > 0, rows(design(run)), design(run))
        Next
        If CInt(cells(41).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(runs)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & state.NumRuns, "Candidates " & state.NumCandidates, HeData, Rulers)
        If CInt(cells(16).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Runs", "Parameters", "Candidates", "Starts", "Determinant", "D-efficiency (%)"}, HeData)
            ProcedureSteps.WriteCells(New Object() {state.NumRuns, state.NumParameters, state.NumCandidates, state.NumStarts, state.Determinants(0),
                100 * state.Determinants(0) ^ (1.0 / state.NumParameters) / state.NumRuns}, HeData)
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(17).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Start", "Determinant"}, HeData)
            For start As Integer = 1 To state.NumStarts
                ProcedureSteps.WriteCells(New Object() {start, state.Determinants(start)}, HeData)
            Next
            ReportPrinter.WriteBlankLine(HeData)
        End If
        ProcedureSteps.WriteDesign(names, runs, SpecParser.ReadFirstValue(0, CStr(cells(7).Values(0))), HeData, True, SpecParser.ReadFirstValue(0, CStr(cells(27).Values(0))), CInt(cells(18).Values(0)) <> 0)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
