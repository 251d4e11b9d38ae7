Namespace Reporting
Partial Friend NotInheritable Class FrameAnalysis

    ''' <summary>
    ''' Procedure 299: greedy matching. Each treatment row of the panel (DataMatching) in turn, in
    ''' the data's order or, with list 24 at 1, in a random order from the seed of cell 19, takes
    ''' the nearest control not yet matched within the distance allowed. The matched pairs are
    ''' stored and reported as DataMatching does.
    ''' </summary>
    Friend Sub RunAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim texts() As String = Nothing
        On Error GoTo Failed

        Dim matching As New DataMatching
        If Not matching.Load(cells) Then Exit Sub
        Dim order As IEnumerable(Of Integer) = Enumerable.Range(1, matching.TreatedCount)
        If CInt(MathHelper.ReadDouble(cells(24).Values(0))) = 1 Then
            Dim random As New Random(CInt(MathHelper.ReadDouble(cells(19).Values(0))))
            order = order.OrderBy(Function(t) random.Next()).ToList()
        End If
        For Each t As Integer In order
            Dim best As Integer = 0
            For c As Integer = 1 To matching.ControlCount
                If matching.Partner(c) = 0 AndAlso matching.Distances(t, c) <> -1.7E+308 AndAlso (best = 0 OrElse matching.Distances(t, c) < matching.Distances(t, best)) Then best = c
            Next
            If best > 0 Then matching.Partner(best) = t
        Next
        ValueTools.LoadLabels(procedureId, texts)
        matching.Report(texts(1), panel)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
