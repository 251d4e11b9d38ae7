Namespace Reporting

''' <summary>
''' Balanced Latin square (procedure 104; no menu item opens it): Williams' cross-over design of
''' the t treatments of cell 4 (their names separated by spaces), each sequence taking every
''' treatment once and each treatment following every other equally often. The first sequence
''' is 0, 1, t - 1, 2, t - 2, ..., sequence i adds i (mod t); for t odd the sequences reversed
''' follow. The check box of cell 7 puts the sequences and the treatment names in random order;
''' the runs (sequence, period, treatment) go to the data sheet from the column of cell 1.
''' </summary>
Friend NotInheritable Class ReportBuilder29

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim treatments() As String = CStr(cells(4).Values(0)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim t As Integer = treatments.Length
        If t = 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim first(t - 1) As Integer
        For k As Integer = 1 To t - 1
            first(k) = If(k Mod 2 = 1, (k + 1) \ 2, t - k \ 2)
        Next
        Dim sequences As Integer = If(t Mod 2 = 0, t, 2 * t)
        Dim random As Boolean = CInt(cells(7).Values(0)) <> 0
        Dim sequenceOrder() As Integer = If(random, ProcedureSteps.RandomOrder(sequences), Enumerable.Range(0, sequences).ToArray())
        Dim names() As Integer = If(random, ProcedureSteps.RandomOrder(t), Enumerable.Range(0, t).ToArray())
        Dim design(sequences * t, 3) As Object
        For sequence As Integer = 0 To sequences - 1
            Dim i As Integer = sequenceOrder(sequence)
            For period As Integer = 0 To t - 1
                Dim place As Integer = If(i < t, period, t - 1 - period)
                Dim run As Integer = sequence * t + period + 1
                design(run, 1) = sequence + 1
                design(run, 2) = period + 1
                design(run, 3) = treatments(names((first(place) + i Mod t) Mod t))
            Next
        Next

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Treatments " & t, "Sequences " & sequences, HeData, Rulers)
        ProcedureSteps.WriteDesign({"", "Sequence", "Period", "Treatment"}, design, SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0))), HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class

End Namespace
