Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Puts the two-by-two table being reported where the report's tables and charts read its
    ''' cells (WriteStatistics adds the margins), as Prop2Inference2014.LoadTableOptions does.
    ''' </summary>
    Private Sub LoadTable()
        _calcState.sampleSx1 = _calcState.InputRecord.Count11
        _calcState.sampleSx2 = _calcState.InputRecord.Count12
        _calcState.sampleNx1 = _calcState.InputRecord.Count21
        _calcState.sampleNx2 = _calcState.InputRecord.Count22
    End Sub

End Class
End Namespace
