' Builds a distance matrix between variables in two passes over the filtered records. The first
' pass finds pairwise means, and the second sums squared deviations and cross-deviations to form
' correlations. Each correlation is then turned into a distance and stored in flat pair arrays.
' ComputeCorrelations must run before ComputeVariance, because ComputeVariance relies on the pair
' count and distance total it leaves behind.
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis

#Region " Basic Correlation Methods "

    Private Sub ComputeCorrelations()

        ' Mapping the last diagonal cell (_inputSize, _inputSize) gives the block dimensions that
        ' every accumulator array must reach.
        MatrixPrinter.MapToBlockIndexChecked(_inputSize, (_inputSize), _matrixRows, _matrixColumns)
        MatrixPrinter.MapToBlockIndex(_inputSize, _inputSize, _reportWidth, _reportHeight)

        ReDim _pairCounts(_matrixRows, _matrixColumns)
        ReDim _weightMatrix(_matrixRows, _matrixColumns)
        ReDim _crossProductsB(_matrixRows, _matrixColumns)
        ReDim _crossProducts(_matrixRows, _matrixColumns)
        ReDim _columnSums(_matrixRows, _matrixColumns)
        ReDim _rowSums(_matrixRows, _matrixColumns)
        ReDim _recordValues(_inputSize)

        'Compute sums and counts
        For _pairCounter = 1 To _pairLimit
            If _pairCounter Mod 100 = 0 Then ProgressReporter.DoEvents()
            If FilterEngine.IsRowAllowed(_pairCounter) Then
                CellWriter.ReadRecord(_pairCounter, _inputSize, _valueItems, ExtraObjects, _missingCount)
                ' MissingFlags is rebuilt for each record so that flags from the previous record
                ' never carry over.
                ReDim MissingFlags(_inputSize)
                _missingCount = 0
                For _rowCursor = 1 To _inputSize
                    _recordValues(_rowCursor) = CDbl(ExtraObjects(_valueItems(_rowCursor).VarNo))
                    ' -1.7E+308 marks a missing value, and it excludes that variable from every
                    ' pair it takes part in for this record.
                    If _recordValues(_rowCursor) = -1.7E+308 Then MissingFlags(_rowCursor) = 1
                Next _rowCursor
                For _outerIndex = 1 To _inputSize
                    For _innerIndex = _outerIndex To _inputSize
                        MatrixPrinter.MapToBlockIndex(_innerIndex, _outerIndex, _blockIndex, _blockOffset)
                        ' The means are pairwise: each cell counts only records where both
                        ' variables are present, so different cells can have different counts.
                        If MissingFlags(_outerIndex) + MissingFlags(_innerIndex) = 0 Then
                            _crossProducts(_blockIndex, _blockOffset) += _recordValues(_outerIndex)
                            _crossProductsB(_blockIndex, _blockOffset) += _recordValues(_innerIndex)
                            _pairCounts(_blockIndex, _blockOffset) += 1
                        End If
                    Next _innerIndex
                Next _outerIndex
            End If
        Next _pairCounter

        ProgressReporter.DoEvents()

        ' Dividing the sums by the pair counts turns them into means. A cell with zero count keeps
        ' a sum of 0.
        For _outerIndex = 1 To _inputSize
            For _innerIndex = _outerIndex To _inputSize
                MatrixPrinter.MapToBlockIndex(_innerIndex, _outerIndex, _blockIndex, _blockOffset)
                If _pairCounts(_blockIndex, _blockOffset) > 0 Then
                    _crossProducts(_blockIndex, _blockOffset) = _crossProducts(_blockIndex, _blockOffset) / _pairCounts(_blockIndex, _blockOffset)
                    _crossProductsB(_blockIndex, _blockOffset) = _crossProductsB(_blockIndex, _blockOffset) / _pairCounts(_blockIndex, _blockOffset)
                End If
            Next _innerIndex
        Next _outerIndex

        ProgressReporter.DoEvents()

        'Loop through row data again.  Compute cross product matrix
        For _pairCounter = 1 To _pairLimit
            If _pairCounter Mod 100 = 0 Then ProgressReporter.DoEvents()
            If FilterEngine.IsRowAllowed(_pairCounter) Then
                CellWriter.ReadRecord(_pairCounter, _inputSize, _valueItems, ExtraObjects, _missingCount)
                ReDim MissingFlags(_inputSize)
                _missingCount = 0
                For _rowCursor = 1 To _inputSize
                    _recordValues(_rowCursor) = CDbl(ExtraObjects(_valueItems(_rowCursor).VarNo))
                    If _recordValues(_rowCursor) = -1.7E+308 Then MissingFlags(_rowCursor) = 1
                Next _rowCursor
                For _outerIndex = 1 To _inputSize
                    For _innerIndex = _outerIndex To _inputSize
                        MatrixPrinter.MapToBlockIndex(_innerIndex, _outerIndex, _blockIndex, _blockOffset)
                        If MissingFlags(_outerIndex) + MissingFlags(_innerIndex) = 0 Then

                            'This is the numerically stable version that reduces round-off error

                            _deltaX = _recordValues(_outerIndex) - _crossProducts(_blockIndex, _blockOffset)
                            _deltaY = _recordValues(_innerIndex) - _crossProductsB(_blockIndex, _blockOffset)
                            ' On the diagonal (outer = inner), _deltaX equals _deltaY, so all
                            ' three sums are equal there and the cell normalizes to 1.
                            _columnSums(_blockIndex, _blockOffset) += _deltaX * _deltaX
                            _rowSums(_blockIndex, _blockOffset) += _deltaY * _deltaY
                            _weightMatrix(_blockIndex, _blockOffset) += _deltaX * _deltaY
                        End If
                    Next _innerIndex
                Next _outerIndex
            End If
        Next _pairCounter

        For _outerIndex = 1 To _inputSize
            For _innerIndex = _outerIndex To _inputSize
                MatrixPrinter.MapToBlockIndex(_innerIndex, _outerIndex, _blockIndex, _blockOffset)
                _columnNorm = _columnSums(_blockIndex, _blockOffset)
                _rowNorm = _rowSums(_blockIndex, _blockOffset)
                ' Cells whose product of squared-deviation sums is not above _minCorrelation are
                ' left as raw cross-deviation sums rather than divided.
                If _columnNorm * _rowNorm > _minCorrelation Then
                    _weightMatrix(_blockIndex, _blockOffset) = _weightMatrix(_blockIndex, _blockOffset) / System.Math.Sqrt(_columnNorm * _rowNorm)
                End If
            Next _innerIndex
        Next _outerIndex

        ProgressReporter.DoEvents()

        ' The mean and sum accumulators are zeroed here; only _weightMatrix, which now holds
        ' correlations, is read below.
        Array.Clear(_pairCounts, 0, _pairCounts.Length)
        Array.Clear(_crossProductsB, 0, _crossProductsB.Length)
        Array.Clear(_crossProducts, 0, _crossProducts.Length)
        Array.Clear(_rowSums, 0, _rowSums.Length)
        Array.Clear(_columnSums, 0, _columnSums.Length)

        'Convert correlations to distances
        _pairCounter = 0
        _sumOfSquares = 0.0#
        _totalDistance = 0.0#
        ' Pairs are numbered row by row. For 4 variables, (1,2)…(1,4) become 1–3, (2,3) and (2,4)
        ' become 4–5, and (3,4) becomes 6.
        For _rowCursor = 1 To _inputSize - 1
            MatrixPrinter.MapToBlockIndex(_rowCursor, _rowCursor, _rowLeft, _rowRight)
            For _columnCursor = _rowCursor + 1 To _inputSize
                MatrixPrinter.MapToBlockIndex(_rowCursor, _columnCursor, _loopLeft, _colLeft)
                MatrixPrinter.MapToBlockIndex(_columnCursor, _columnCursor, _loopMid, _colRight)
                ' The distance is sqrt(r_ii + r_jj − 2·r_ij). With unit diagonals, r = 0.5 gives
                ' sqrt(1) = 1, r = 1 gives 0, and r = −1 gives 2.
                _distance = _weightMatrix(_rowLeft, _rowRight) + _weightMatrix(_loopMid, _colRight) - 2.0# * _weightMatrix(_loopLeft, _colLeft)
                ' This clamp keeps round-off from producing a slightly negative value before Sqrt.
                If _distance < 0.0# Then _distance = 0.0#
                _distance = System.Math.Sqrt(_distance)
                _pairCounter += 1
                ' The pair number is written in both orders so that lookups work whichever index
                ' comes first.
                _pairIndexMatrix(_rowCursor, _columnCursor) = _pairCounter
                _pairIndexMatrix(_columnCursor, _rowCursor) = _pairCounter
                _pairDistances(_pairCounter) = _distance
                _pairRowIndices(_pairCounter) = _rowCursor
                _pairColumnIndices(_pairCounter) = _columnCursor
                _totalDistance += _distance
                _sumOfSquares += _distance * _distance
            Next _columnCursor
        Next _rowCursor

        ProgressReporter.DoEvents()

        ' The correlations are cleared once all distances have been copied into _pairDistances.
        Array.Clear(_weightMatrix, 0, _weightMatrix.Length)

        ' When ComputeVariance is called, _pairCounter holds the number of pairs, n(n−1)/2, and
        ' _totalDistance holds their sum.
        Call ComputeVariance()

    End Sub

    Private Sub ComputeVariance()

        ' With fewer than two variables, there are no pairs. _maxStress stays 0 and _totalDistance
        ' is left as is.
        _maxStress = 0.0#
        If _pairCounter > 0 Then
            ' _totalDistance is overwritten in place with the mean distance. For the three
            ' distances 1, 2 and 3, the mean is 2 and the squared deviations add up to 2.
            _totalDistance /= _pairCounter
            For _rowCursor = 1 To _pairCounter
                _maxStress += (_pairDistances(_rowCursor) - _totalDistance) * (_pairDistances(_rowCursor) - _totalDistance)
            Next _rowCursor
            ProgressReporter.DoEvents()
        End If

    End Sub

#End Region

End Class
End Namespace
