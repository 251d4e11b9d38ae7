Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Puts the two-by-two table being reported where the report's tables, charts and summary read its
    ''' cells (WriteStatistics adds the margins), as Prop2Inference2014.LoadTableOptions does.
    ''' </summary>
    Private Sub LoadTable()
        _calcState.sampleSx1 = _calcState.InputRecord.Count11
        _calcState.sampleSx2 = _calcState.InputRecord.Count12
        _calcState.sampleNx1 = _calcState.InputRecord.Count21
        _calcState.sampleNx2 = _calcState.InputRecord.Count22
        ' The summary's two proportions (the first measure's, rows, and the second's, columns) and
        ' the discordant pairs whose ratio is the odds ratio.
        With _calcState.InputRecord
            If .Total > 0 Then
                _calcState.Mean1 = (.Count11 + .Count12) / .Total
                _calcState.Mean2 = (.Count11 + .Count21) / .Total
            End If
            _calcState.MeanSD1 = .Count21
            _calcState.MeanSD2 = .Count12
        End With
    End Sub

End Class
End Namespace
