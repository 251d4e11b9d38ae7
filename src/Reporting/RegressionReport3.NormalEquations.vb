' Both routines remove the influence of one block of variables from cross-product matrices by
' inverting a copied block and subtracting a projection. ComputeNormalEquations inverts _yty and
' stores _xtx minus _xty times that inverse times the transpose of _xty in _scatterMatrix.
' ComputeProjectionMatrices does the same with _covariance, adjusting _xtx and _xty in place and
' storing the residual of _yty in _productE. All loops share the field cursors _rowCursor,
' _colIndex and _loopK and use indices from 1, leaving index 0 of each array unused.
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport3

    Private Sub ComputeNormalEquations()
        ' The copy is inverted so _yty itself is kept intact; ReDim also zeroes _productA, which
        ' the accumulation below relies on.
        ReDim _transposeX(_varCount, _varCount)
        ReDim _productA(_termCount, _varCount)
        For _rowCursor = 1 To _varCount
            ' Starting at the diagonal visits each off-diagonal pair once and fills both halves
            ' exactly as they stand in _yty.
            For _colIndex = _rowCursor To _varCount
                _transposeX(_rowCursor, _colIndex) = _yty(_rowCursor, _colIndex)
                _transposeX(_colIndex, _rowCursor) = _yty(_colIndex, _rowCursor)
            Next _colIndex
        Next _rowCursor
        MatrixPrinter.InvertMatrixInPlace(_transposeX, _varCount, _checkValue, ReportSettings.Epsilon)
        ' An inverse whose check value is at or below Epsilon counts as singular; the sub then
        ' returns and leaves _scatterMatrix unchanged.
        If _checkValue <= ReportSettings.Epsilon Then
            Dim message As MsgBoxResult = MsgBox(_messages(25))
            Exit Sub
        End If
        ' _productA becomes _xty times the inverse of _yty.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _varCount
                For _loopK = 1 To _varCount
                    _productA(_rowCursor, _colIndex) = _productA(_rowCursor, _colIndex) + _xty(_rowCursor, _loopK) * _transposeX(_loopK, _colIndex)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ' This adds onto whatever _scatterMatrix already holds, since it is not re-dimensioned
        ' here.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _termCount
                For _loopK = 1 To _varCount
                    _scatterMatrix(_rowCursor, _colIndex) = _scatterMatrix(_rowCursor, _colIndex) + _productA(_rowCursor, _loopK) * _xty(_colIndex, _loopK)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ' With one term and one variable, _xtx 10, _xty 4 and _yty 2 give an inverse of 0.5,
        ' _productA 2, an accumulated 8 and a final 10 - 8 = 2.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _termCount
                _scatterMatrix(_rowCursor, _colIndex) = _xtx(_rowCursor, _colIndex) - _scatterMatrix(_rowCursor, _colIndex)
            Next _colIndex
        Next _rowCursor
    End Sub


    Private Sub ComputeProjectionMatrices()
        ' ReDim zeroes every product array, so each triple loop starts its sums from zero.
        ReDim _transposeY(_predictorCount, _predictorCount)
        ReDim _productB(_termCount, _predictorCount)
        ReDim _productC(_termCount, _varCount)
        ReDim _productD(_varCount, _predictorCount)
        ReDim _productE(_varCount, _varCount)
        ReDim _productF(_termCount, _termCount)
        For _rowCursor = 1 To _predictorCount
            For _colIndex = _rowCursor To _predictorCount
                _transposeY(_rowCursor, _colIndex) = _covariance(_rowCursor, _colIndex)
                _transposeY(_colIndex, _rowCursor) = _covariance(_colIndex, _rowCursor)
            Next _colIndex
        Next _rowCursor
        ' If inversion fails, _xtx, _xty and _productE are not touched, and the product arrays
        ' stay zero.
        MatrixPrinter.InvertMatrixInPlace(_transposeY, _predictorCount, _checkValue, ReportSettings.Epsilon)
        If _checkValue <= ReportSettings.Epsilon Then
            Dim message As MsgBoxResult = MsgBox(_messages(22))
            Exit Sub
        End If
        ' _productB is _zCross times the inverse covariance; _productD below is the same for
        ' _xyCross.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _predictorCount
                For _loopK = 1 To _predictorCount
                    _productB(_rowCursor, _colIndex) = _productB(_rowCursor, _colIndex) + _zCross(_rowCursor, _loopK) * _transposeY(_loopK, _colIndex)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ProgressReporter.DoEvents()
        For _rowCursor = 1 To _varCount
            For _colIndex = 1 To _predictorCount
                For _loopK = 1 To _predictorCount
                    _productD(_rowCursor, _colIndex) = _productD(_rowCursor, _colIndex) + _xyCross(_rowCursor, _loopK) * _transposeY(_loopK, _colIndex)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ProgressReporter.DoEvents()
        ' _productF, _productE and _productC each multiply by the transpose of _zCross or
        ' _xyCross, forming the projections that are subtracted below.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _termCount
                For _loopK = 1 To _predictorCount
                    _productF(_rowCursor, _colIndex) = _productF(_rowCursor, _colIndex) + _productB(_rowCursor, _loopK) * _zCross(_colIndex, _loopK)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        For _rowCursor = 1 To _varCount
            For _colIndex = 1 To _varCount
                For _loopK = 1 To _predictorCount
                    _productE(_rowCursor, _colIndex) = _productE(_rowCursor, _colIndex) + _productD(_rowCursor, _loopK) * _xyCross(_colIndex, _loopK)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ProgressReporter.DoEvents()
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _varCount
                For _loopK = 1 To _predictorCount
                    _productC(_rowCursor, _colIndex) = _productC(_rowCursor, _colIndex) + _productB(_rowCursor, _loopK) * _xyCross(_colIndex, _loopK)
                Next _loopK
            Next _colIndex
        Next _rowCursor
        ' _xtx is overwritten here, so a later ComputeNormalEquations call works on the adjusted
        ' matrix.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _termCount
                _xtx(_rowCursor, _colIndex) = _xtx(_rowCursor, _colIndex) - _productF(_rowCursor, _colIndex)
            Next _colIndex
        Next _rowCursor
        ProgressReporter.DoEvents()
        ' _yty stays unchanged; its adjusted form exists only in _productE.
        For _rowCursor = 1 To _varCount
            For _colIndex = 1 To _varCount
                _productE(_rowCursor, _colIndex) = _yty(_rowCursor, _colIndex) - _productE(_rowCursor, _colIndex)
            Next _colIndex
        Next _rowCursor
        ' _xty is changed in place, like _xtx above.
        For _rowCursor = 1 To _termCount
            For _colIndex = 1 To _varCount
                _xty(_rowCursor, _colIndex) = _xty(_rowCursor, _colIndex) - _productC(_rowCursor, _colIndex)
            Next _colIndex
        Next _rowCursor
    End Sub


End Class
End Namespace
