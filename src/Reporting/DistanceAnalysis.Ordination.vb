' Fits point configurations in a range of dimension counts so that distances between points follow
' the order of the input pair distances, and keeps the result for one chosen dimension count.
' RunOrdination clamps the range, orders the pairs with SortIndices and counts tied distances. It
' then fits each dimension count from ReplicateCount up to LastRow through RunIterations,
' recording EstimateA and _exitCode for each. CenterAndScale and ComputeConfigurationDistances
' work on the shared _coordinates array, laid out as dimension by item with 1-based indices, and
' take the current dimension count from _dimensionCursor. ComputeConfigurationDistances reads
' pairs through _sortOrder, so it needs the ordering that RunOrdination sets up first.
Option Strict Off
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis

    '
    '***************************************************************************************************
    '   RunOrdination
    '
    '   **Purpose: Fit the scaling for each number of dimensions in turn and keep the
    '              configuration of the selected dimension.
    '***************************************************************************************************
    '
    Private Sub RunOrdination()
        ' The highest dimension count is capped at the item count and the lowest at the highest,
        ' so the fitting loop below runs at least once and the selected dimension always falls
        ' inside it.
        If LastRow > _itemCount Then
            LastRow = _itemCount
        End If
        If ReplicateCount > LastRow Then
            ReplicateCount = LastRow
        End If
        '
        _dimensionCursor = LastRow
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1118887))
        ' When _randomStart is 1 the start comes from CenterDistances. Otherwise _coordinates is
        ' zeroed here and, when _randomStart is 0, refilled with random values for each dimension
        ' in the loop.
        If _randomStart = 1 Then
            CenterDistances()
        Else
            ReDim _coordinates(_dimensionCursor, _itemCount)
        End If
        ' _dimensionCursor is set back to LastRow because the arrays below are sized from it.
        _dimensionCursor = LastRow

        ReDim _rowWeights(SignificantDigits)
        ReDim _mergeBounds(SignificantDigits)
        ReDim _clusterHeights(SignificantDigits)
        ReDim _gradientMatrix(_dimensionCursor, _itemCount)
        ReDim JacobianMatrix(_dimensionCursor, _itemCount)
        ReDim _clusterMembers(SignificantDigits)
        ReDim _levelCounts(10)
        ReDim _levelTotals(10)
        SortIndices()
        ReDim _sortedScores(SignificantDigits)
        ' _sortedScores(k) holds the input distance of the k-th pair in _sortOrder. Index 0 of
        ' these arrays is never used.
        For LineWidth = 1 To SignificantDigits
            _sortedScores(LineWidth) = _pairDistances(_sortOrder(LineWidth))
        Next

        '
        '    count tied distances
        '
        For _rowCursor = 1 To SignificantDigits
            _clusterMembers(_rowCursor) = 1
        Next
        _rowCursor = 1
        _columnCursor = 2
        Do
            If _sortedScores(_rowCursor) = _sortedScores(_columnCursor) Then
                _clusterMembers(_rowCursor) = _clusterMembers(_rowCursor) + 1
                _columnCursor = _columnCursor + 1
                If _columnCursor > SignificantDigits Then Exit Do
            Else
                _rowCursor = _rowCursor + 1
                If _rowCursor = SignificantDigits Then Exit Do
                _columnCursor = _rowCursor + 1
            End If
        Loop

        ReDim _clusterCentres(_itemCount)
        ReDim _clusterSizes(_itemCount)
        ReDim _clusterWeights(_itemCount)
        For _stepCursor = ReplicateCount To LastRow
            _dimensionCursor = _stepCursor
            ProgressReporter.DoEvents()
            For _rowCursor = 1 To _dimensionCursor
                For _columnCursor = 1 To _itemCount
                    ' Each coordinate takes the magnitude of one NextRandom draw, and a second
                    ' draw above 0.5 flips its sign. With another start mode, the fit starts from
                    ' the coordinates already held.
                    If _randomStart = 0 Then
                        _coordinates(_rowCursor, _columnCursor) = RandomSource.NextRandom()
                        If RandomSource.NextRandom() > 0.5 Then
                            _coordinates(_rowCursor, _columnCursor) = -_coordinates(_rowCursor, _columnCursor)
                        End If
                    End If
                Next
            Next
            RunIterations()
            ' The selected count is VisibleRows bounded to the fitted range. With ReplicateCount 1
            ' and LastRow 3, VisibleRows 2 selects 2, and VisibleRows 5 selects 3. Its coordinates
            ' and its _rowWeights are saved before the next, larger fit overwrites them.
            If _stepCursor = System.Math.Min(System.Math.Max(VisibleRows, ReplicateCount), LastRow) Then
                ReDim _bestCoordinates(_stepCursor, _itemCount)
                ReDim _savedWeights(SignificantDigits)
                For _rowCursor = 1 To SignificantDigits
                    _savedWeights(_rowCursor) = _rowWeights(_rowCursor)
                Next
                For _rowCursor = 1 To _stepCursor
                    For _columnCursor = 1 To _itemCount
                        _bestCoordinates(_rowCursor, _columnCursor) = _coordinates(_rowCursor, _columnCursor)
                    Next
                Next
            End If
            ' Per-dimension results are indexed by dimension count, which is why these arrays are
            ' sized by _itemCount.
            _clusterCentres(_dimensionCursor) = EstimateA
            _clusterSizes(_dimensionCursor) = _exitCode
        Next

        ' The saved configuration is restored so that _coordinates ends holding the selected fit.
        _stepCursor = System.Math.Min(System.Math.Max(VisibleRows, ReplicateCount), LastRow)
        For _rowCursor = 1 To _stepCursor
            For _columnCursor = 1 To _itemCount
                _coordinates(_rowCursor, _columnCursor) = _bestCoordinates(_rowCursor, _columnCursor)
            Next
        Next
    End Sub
    '
    '***************************************************************************************************
    '   CenterAndScale
    '
    '   **Purpose: Center each dimension of the configuration and scale it to unit sum of squares.
    '***************************************************************************************************
    '
    Private Sub CenterAndScale()
        ' SelectedIndex counts the calls to this routine.
        SelectedIndex = SelectedIndex + 1
        _clusterSum = 0.0
        For _rowCursor = 1 To _dimensionCursor
            _columnMean = 0.0
            For _columnCursor = 1 To _itemCount
                _columnMean = _columnMean + _coordinates(_rowCursor, _columnCursor)
            Next
            _columnMean = _columnMean / _itemCount
            For _columnCursor = 1 To _itemCount
                _coordinates(_rowCursor, _columnCursor) = _coordinates(_rowCursor, _columnCursor) - _columnMean
                _clusterSum = _clusterSum + _coordinates(_rowCursor, _columnCursor) * _coordinates(_rowCursor, _columnCursor)
            Next
        Next
        ' If every point coincides, the sum is zero and the configuration is left centred but
        ' unscaled, avoiding a division by zero.
        If _clusterSum <= 0.0 Then Return

        ' One factor scales all dimensions, so the total sum of squares becomes 1. For example,
        ' items at 1 and 3 centre to -1 and 1, giving a sum of 2, and scale to about -0.707 and
        ' 0.707.
        _clusterSum = System.Math.Sqrt(1.0 / _clusterSum)

        For _rowCursor = 1 To _dimensionCursor
            For _columnCursor = 1 To _itemCount
                _coordinates(_rowCursor, _columnCursor) = _clusterSum * _coordinates(_rowCursor, _columnCursor)
            Next
        Next
    End Sub
    '
    '***************************************************************************************************
    '   ComputeConfigurationDistances
    '
    '   **Purpose: Compute the distances between the configured points in sorted order and count
    '              the pairs that do not decrease.
    '***************************************************************************************************
    '
    Private Sub ComputeConfigurationDistances()
        _ascendingCount = 0
        _comparedCount = 0
        For _columnCursor = 1 To SignificantDigits
            _pairRow = _pairRowIndices(_sortOrder(_columnCursor))
            _pairColumnItem = _pairColumnIndices(_sortOrder(_columnCursor))
            _fittedDistance = 0.0
            '
            For _rowCursor = 1 To _dimensionCursor
                _diff = _coordinates(_rowCursor, _pairRow) - _coordinates(_rowCursor, _pairColumnItem)
                _fittedDistance = _fittedDistance + (_diff * _diff)
            Next
            '
            _fittedDistance = System.Math.Sqrt(_fittedDistance)
            ' The fitted distance is stored at the pair's sorted position, so _rowWeights lines up
            ' with _sortedScores.
            _rowWeights(_columnCursor) = _fittedDistance

            ' The first pair has no predecessor, so _comparedCount ends at SignificantDigits - 1.
            ' For fitted distances 1, 2, 2, 1.5, two of the three steps do not decrease.
            If _columnCursor <= 1 Then Continue For
            '
            If _rowWeights(_columnCursor) >= _rowWeights(_columnCursor - 1) Then _ascendingCount = _ascendingCount + 1
            _comparedCount = _comparedCount + 1
        Next
    End Sub
End Class
End Namespace
