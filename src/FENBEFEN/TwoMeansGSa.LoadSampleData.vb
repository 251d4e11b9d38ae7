' Collects the values of two numeric factor columns into the current look's sample arrays before a
' two-means comparison. LoadSampleData sets up both factor cells and group names, sizes the arrays
' and clears the statistics, then scans rows, keeping only filter-allowed rows and non-missing
' cells. Each column is counted on its own, so the two samples may differ in size and their
' positions need not match the same row.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

#Region "Class Level Declarations"


#End Region

    Private Sub LoadSampleData()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(798081))
        _factorCell1.VarNo = _allFactors(_anchorIndex).Var.VarNo
        _factorCell2.VarNo = _allFactors(_factorIndex2).Var.VarNo
        _factorCell1.InternalType = Enums._InternalType.Numeric
        _factorCell2.InternalType = Enums._InternalType.Numeric
        _groupOneName = ColumnWriter.GetFactorLabel(_allFactors(_anchorIndex), _factorCursor, 0)
        _groupTwoName = ColumnWriter.GetFactorLabel(_allFactors(_factorIndex2), _factorCursor, 0)
        _dataSource = _groupOneName
        _dataTag = _groupTwoName
        ' Arrays are 1-based in use: counts rise before each store, so index 0 stays unused.
        ReDim _looks(_currentIndex).X1(_lastRow)
        ReDim _looks(_currentIndex).X2(_lastRow)
        ReDim _looks(_currentIndex).Look1(_lastRow)
        ReDim _looks(_currentIndex).Look2(_lastRow)
        ReDim _labels1(_lastRow)
        ReDim _labels2(_lastRow)
        ' Statistics must be cleared first because the loop only adds to N and Mean.
        HypothesisTests.ResetMeanStats(_looks(_currentIndex).M1)
        HypothesisTests.ResetMeanStats(_looks(_currentIndex).M2)
        HypothesisTests.ResetTwoMeansResult(_looks(_currentIndex).TT)
        For _currentRow = _firstRow To _lastRow2
            ' Every 1000th row yields to the UI and writes the row number to the notes.
            If _currentRow Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentRow))
            End If
            If FilterEngine.IsRowAllowed(_currentRow) Then
                _factorCell1.Row = _currentRow
                _currentValue = CellWriter.GetCellValue(_factorCell1)
                If Not _factorCell1.IsMissing Then
                    _looks(_currentIndex).M1.N = _looks(_currentIndex).M1.N + 1
                    ' With N going from 0 to 1, the first kept value lands in X1(1) and its source
                    ' row in _labels1(1).
                    _looks(_currentIndex).X1(CInt(_looks(_currentIndex).M1.N)) = CDbl(_currentValue)
                    _labels1(CInt(_looks(_currentIndex).M1.N)) = CStr(_currentRow)
                    ' Mean holds a running sum here; no division happens in this method.
                    _looks(_currentIndex).M1.Mean = _looks(_currentIndex).M1.Mean + _currentValue
                End If
                _factorCell2.Row = _currentRow
                _currentValue = CellWriter.GetCellValue(_factorCell2)
                If Not _factorCell2.IsMissing Then
                    _looks(_currentIndex).M2.N = _looks(_currentIndex).M2.N + 1
                    _looks(_currentIndex).X2(CInt(_looks(_currentIndex).M2.N)) = CDbl(_currentValue)
                    _labels2(CInt(_looks(_currentIndex).M2.N)) = CStr(_currentRow)
                    _looks(_currentIndex).M2.Mean = _looks(_currentIndex).M2.Mean + _currentValue
                End If
            End If
        Next
    End Sub

End Class
End Namespace
