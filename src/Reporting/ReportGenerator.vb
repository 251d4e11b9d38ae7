Namespace Reporting
''' <summary>
''' Procedure 304: randomization lists, a treatment for each of the subjects (cell 1) drawn from
''' the treatments named in cell 2 (separated by spaces or commas): in permuted blocks of the
''' size of cell 3, each holding every treatment equally often, or each subject at random where
''' the size is 0. Cell 4 is the random seed (0 takes one from the clock); the treatments go into
''' the variable of cell 5. The report: the list (check box 6) and each treatment's count (7).
''' </summary>
Friend NotInheritable Class ReportGenerator

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, id As Integer = procedureId
        PlotTableReport.Run(Sub() Randomize(id, settings, owner))
    End Sub

    Private Sub Randomize(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim subjects As Integer = CInt(Int(MathHelper.ReadDouble(cells(1).Values(0))))
        Dim treatments() As String = CStr(If(cells(2).Values(0), "")).Split({" "c, ","c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim block As Integer = CInt(Int(MathHelper.ReadDouble(cells(3).Values(0))))
        If subjects < 1 OrElse treatments.Length < 1 OrElse (block > 0 AndAlso block Mod treatments.Length <> 0) Then
            MsgBox("The list needs a number of subjects, the treatments, and a block size that is 0 or a multiple of the number of treatments.")
            Exit Sub
        End If
        Dim seed As Integer
        RandomSource.SeedFrom(CStr(If(cells(4).Values(0), "")), seed)
        Dim list As New List(Of String)
        Do While list.Count < subjects
            If block = 0 Then
                list.Add(treatments(CInt(Int(RandomSource.NextRandom() * treatments.Length))))
            Else
                ' A block: each treatment block / count times, shuffled.
                Dim blockList As List(Of String) = Enumerable.Range(0, block).Select(Function(k) treatments(k Mod treatments.Length)).ToList()
                For k As Integer = block - 1 To 1 Step -1
                    Dim j As Integer = CInt(Int(RandomSource.NextRandom() * (k + 1)))
                    Dim swap As String = blockList(k)
                    blockList(k) = blockList(j)
                    blockList(j) = swap
                Next
                list.AddRange(blockList)
            End If
        Loop
        list = list.Take(subjects).ToList()
        Dim store As Factors.FactorType = PlotGroups.Column(cells(5).Values(0))
        If store.Var.VarNo > 0 Then
            For row As Integer = 1 To subjects
                CellWriter.SetValue(list(row - 1), row, store.Var.VarNo)
            Next
        End If
        Dim texts() As String = Nothing
        ValueTools.LoadLabels(procedureId, texts)
        Dim report As New PlotTableReport()
        If CInt(MathHelper.ReadDouble(cells(6).Values(0))) <> 0 Then
            report.WriteTable(texts(1), "Seed " & seed, {"Subject", "Block", "Treatment"},
                Enumerable.Range(1, subjects).Select(Function(s) New Object() {s, If(block > 0, CObj((s - 1) \ block + 1), ""), list(s - 1)}).ToList())
        End If
        If CInt(MathHelper.ReadDouble(cells(7).Values(0))) <> 0 Then
            report.WriteTable(texts(1), "Counts", {"Treatment", "Count"}, treatments.Distinct().Select(Function(t) New Object() {t, list.Where(Function(x) x = t).Count()}).ToList())
        End If
        report.Finish(panel)
    End Sub

End Class
End Namespace
