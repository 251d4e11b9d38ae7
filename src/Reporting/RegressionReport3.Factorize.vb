' Copies _yty and _productE into work arrays, Cholesky-factorizes both, and reduces their
' diagonals to one squared ratio in _scaleFactor. Afterwards _yty holds _productE's values. A
' failed factorization or tiny diagonal shows a message and exits early.
Namespace Reporting
Friend NotInheritable Partial Class RegressionReport3

    Private Sub Factorize()
        ReDim _decompR(_varCount, _varCount)
        ReDim _decompL(_varCount, _varCount)
        ' Only the upper triangle is walked, each entry mirrored; index 0 of the arrays is never
        ' filled.
        For _rowCursor = 1 To _varCount
            For _colIndex = _rowCursor To _varCount
                _decompL(_rowCursor, _colIndex) = _yty(_rowCursor, _colIndex)
                _decompL(_colIndex, _rowCursor) = _yty(_colIndex, _rowCursor)
                _decompR(_rowCursor, _colIndex) = _productE(_rowCursor, _colIndex)
                _decompR(_colIndex, _rowCursor) = _productE(_colIndex, _rowCursor)
                _yty(_rowCursor, _colIndex) = _productE(_rowCursor, _colIndex)
                ' The lower half takes _productE's upper entry, so _yty ends symmetric.
                _yty(_colIndex, _rowCursor) = _productE(_rowCursor, _colIndex)
            Next _colIndex
        Next _rowCursor
        '
        Call ProgressReporter.DoEvents()
        Call MatrixUtils.CholeskyDecompose(_decompL, _varCount, _errorCode)
        ' _errorCode is a shared field that both decompositions reuse; positive means failure.
        If _errorCode > 0 Then
            MsgBox(_messages(23))
            Exit Sub
        End If
        Call MatrixUtils.CholeskyDecompose(_decompR, _varCount, _errorCode)
        Call ProgressReporter.DoEvents()
        If _errorCode > 0 Then
            MsgBox(_messages(23))
            Exit Sub
        End If
        '
        _scaleFactor = 1
        For _rowCursor = 1 To _varCount
            If _decompL(_rowCursor, _rowCursor) > ReportSettings.Epsilon Then
                ' Example: diagonals 2,3 over 1,2 give 2/1·3/2 = 3, then 9 after squaring.
                _scaleFactor = _scaleFactor * _decompR(_rowCursor, _rowCursor) / _decompL(_rowCursor, _rowCursor)
            Else
                MsgBox(_messages(24))
                Exit Sub
            End If
        Next _rowCursor
        '
        Call ProgressReporter.DoEvents()
        _scaleFactor *= _scaleFactor

    End Sub

End Class
End Namespace
