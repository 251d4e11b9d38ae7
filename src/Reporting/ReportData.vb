Namespace Reporting

''' <summary>
''' Two-level factorial design (procedure 33; no menu item opens it): the 2^k runs of the factors
''' whose fields (cells 7 to 13) are filled, in standard order (the first factor changing
''' fastest), each field giving the factor's low and high values separated by a space (-1 and 1
''' where it holds fewer than two). The runs are repeated as many times as cell 1 asks, each
''' replicate a block, in random order within the block where cell 20 is checked. The factors go
''' to the data sheet from the column of cell 6, the block to the column of cell 5.
''' </summary>
Friend NotInheritable Class ReportData

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim levels(,) As String = Nothing
        Dim factors As Integer = ProcedureSteps.ReadTwoLevelFactors(cells, 7, 13, levels)
        If factors = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim replicates As Integer = Math.Max(1, CInt(MathHelper.ReadDouble(cells(1).Values(0))))
        Dim sizes(factors) As Integer
        For j As Integer = 1 To factors
            sizes(j) = 2
        Next
        Dim count As Integer
        Dim combos(,) As Integer = ProcedureSteps.FactorialRuns(factors, sizes, count)
        Dim names(factors + 1) As String
        Dim design(count * replicates, factors + 1) As Object
        For j As Integer = 1 To factors
            names(j) = ProcedureSteps.FactorLetter(j)
        Next
        names(factors + 1) = "Block"
        For block As Integer = 1 To replicates
            For run As Integer = 1 To count
                Dim row As Integer = (block - 1) * count + run
                For j As Integer = 1 To factors
                    design(row, j) = levels(j, combos(factors - j + 1, run))
                Next
                design(row, factors + 1) = block
            Next
            If CInt(cells(20).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(design, (block - 1) * count + 1, block * count)
        Next

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & count * replicates, "Factors " & factors, HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(6).Values(0))), HeData, True, SpecParser.ReadFirstValue(0, CStr(cells(5).Values(0))))
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
