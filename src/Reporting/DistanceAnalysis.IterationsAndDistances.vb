' Recovers coordinates for items from their pairwise distances, then refines the fit iteratively.
' CenterDistances double-centers the negated half squared distances and hands them to an
' eigen-decomposition. ComputeBounds then turns eigenvectors into per-dimension coordinates, and
' UpdateDistances rebuilds distances from a chosen number of dimensions. RunIterations repeats
' norm, scaling and stress steps until one of five stopping tests fires. Loop counters such as
' _rowCursor and _dimensionCursor are class fields rather than locals, which is how
' UpdateDistances learns how many dimensions to use.
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis

    Private Sub RunIterations()
        'Iteratively solves for fit.
        _exitCode = 0
        TickCount = 1
        SectionCount = 1
        CenterAndScale()

        Do
            ProgressReporter.DoEvents()
            ComputeNorms()

            ' This is the percentage of compared pairs that are ascending, so 30 of 40 gives 75. A
            ' zero count yields 0 instead of a division by zero.
            If _comparedCount > 0 Then ScaleMax = 100.0 * _ascendingCount / _comparedCount Else ScaleMax = 0
            If _normalizer > 0 Then EstimateA = _stressNumerator / _normalizer Else EstimateA = 0
            InitializeScaling()

            ' The Euclidean norm of the gradient over the first _dimensionCursor rows. Entries 3
            ' and 4 give 5.
            _maxValue = 0
            For _rowCursor = 1 To _dimensionCursor
                For _columnCursor = 1 To _itemCount
                    _maxValue = _maxValue + _gradientMatrix(_rowCursor, _columnCursor) * _gradientMatrix(_rowCursor, _columnCursor)
                Next _columnCursor
            Next _rowCursor
            _maxValue = Math.Sqrt(_maxValue)

            ' Each pass overwrites the same slot, so it ends holding the last pass's value.
            _clusterWeights(_stepCursor) = ScaleMax

            SectionCount = SectionCount + 1

            SelectedIndex = 0
            If _maxValue <= ConfidenceLevel Then
                _exitCode = 2
                Exit Do
            End If

            RunIterativeScaling()
            If _convergedFlag = 0 Then
                _exitCode = 1
                Exit Do
            End If

            ' The change must be taken before EstimateA is replaced by the new stress.
            _stressChange = Math.Abs(EstimateA - _nextStress)
            EstimateA = _nextStress
            If EstimateA <= MeanError Then
                _exitCode = 3
                Exit Do
            End If

            If _stressChange <= AlphaLevel Then
                _exitCode = 4
                Exit Do
            End If
            'Write progress every 5 iterations
            TickCount = TickCount + 1
            ' The count is raised before the test, so notes appear at 5, 10 and so on.
            If TickCount Mod 5 = 0 Then NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1118866) & CStr(_stepCursor) & CStr(TickCount))
            ' TickCount starts at 1 and rises once per full pass. With SeedValue = 3, the count
            ' reaches 4 after the third pass and the loop stops.
            If TickCount > SeedValue Then
                _exitCode = 5
                Exit Do
            End If
        Loop

        ' The total sum of squares of all coordinates from the final configuration.
        _epsilon = 0
        For _columnCursor = 1 To _itemCount
            For _rowCursor = 1 To _dimensionCursor
                _epsilon = _epsilon + _coordinates(_rowCursor, _columnCursor) * _coordinates(_rowCursor, _columnCursor)
            Next _rowCursor
        Next _columnCursor
        ProgressReporter.DoEvents()

    End Sub

    Private Sub CenterDistances()
        _centeredMatrix = New Double(_itemCount, _itemCount) {}
        _rowTotals = New Double(_itemCount) {}
        _eigenValues = New Double(_itemCount) {}
        _eigenVectors = New Double(_itemCount, _itemCount) {}
        _coordinates = New Double(_itemCount, _itemCount) {}
        ' Each cell gets -0.5 times the squared distance, which is the input to double centering.
        _scalingFactor = -0.5
        _pairCounter = 0
        ' Pairs are read in upper-triangle order (1,2), (1,3) … (2,3) …, so _pairDistances needs
        ' n(n-1)/2 entries from index 1.
        For _rowCursor = 1 To _itemCount - 1
            For _columnCursor = _rowCursor + 1 To _itemCount
                _pairCounter = _pairCounter + 1
                _scratchValue = _scalingFactor * _pairDistances(_pairCounter) * _pairDistances(_pairCounter)
                _centeredMatrix(_rowCursor, _columnCursor) = _scratchValue
                _centeredMatrix(_columnCursor, _rowCursor) = _scratchValue
                ' Row 0 and column 0 collect row and column sums. Cell (0,0) gets each value twice
                ' because it is mirrored.
                _centeredMatrix(_columnCursor, 0) = _centeredMatrix(_columnCursor, 0) + _scratchValue
                _centeredMatrix(_rowCursor, 0) = _centeredMatrix(_rowCursor, 0) + _scratchValue
                _centeredMatrix(0, _columnCursor) = _centeredMatrix(0, _columnCursor) + _scratchValue
                _centeredMatrix(0, _rowCursor) = _centeredMatrix(0, _rowCursor) + _scratchValue
                _centeredMatrix(0, 0) = _centeredMatrix(0, 0) + _scratchValue + _scratchValue
            Next _columnCursor
        Next _rowCursor
        ProgressReporter.DoEvents()

        ' These divisions turn the sums into means. With n = 2 and d = 2, the off-diagonal cells
        ' are -2, each mean is -1, and the centered result is 1 on the diagonal and -1 off it.
        _centeredMatrix(0, 0) = _centeredMatrix(0, 0) / _itemCount / _itemCount
        For _rowCursor = 1 To _itemCount
            _centeredMatrix(_rowCursor, 0) = _centeredMatrix(_rowCursor, 0) / _itemCount
            _centeredMatrix(0, _rowCursor) = _centeredMatrix(0, _rowCursor) / _itemCount
        Next _rowCursor

        For _rowCursor = 1 To _itemCount
            For _columnCursor = 1 To _itemCount
                ' The diagonal entries start at zero from the fresh array.
                _centeredMatrix(_rowCursor, _columnCursor) = _centeredMatrix(_rowCursor, _columnCursor) - _centeredMatrix(_rowCursor, 0) - _centeredMatrix(0, _columnCursor) + _centeredMatrix(0, 0)
            Next _columnCursor
        Next _rowCursor

        ' The parentheses pass _itemCount by value, so the callee cannot change it.
        MatrixPrinter.ComputeEigenDecomposition((_itemCount), 1, _centeredMatrix, _eigenValues, _eigenVectors)
        ProgressReporter.DoEvents()

        ComputeBounds()

        ' A fresh array makes each error sum start at zero.
        _dimensionErrors = New Double(_itemCount) {}
        LabelCount = 1
        ' Pass k stores in _dimensionErrors(k) the squared error of distances rebuilt from the first k
        ' dimensions.
        For _dimensionCursor = 1 To _itemCount
            UpdateDistances()
        Next _dimensionCursor
        ProgressReporter.DoEvents()

        ' Accumulation is turned off, and distances are rebuilt once more for the chosen dimension
        ' count. An out-of-range choice is clamped to _itemCount.
        LabelCount = 0
        _dimensionCursor = _stepCursor
        If _dimensionCursor <= _itemCount Then
            UpdateDistances()
        Else
            _stepCursor = _itemCount
            _dimensionCursor = _itemCount
        End If
    End Sub

    Private Sub ComputeBounds()
        _columnMinimums = New Double(_itemCount) {}
        _columnMaximums = New Double(_itemCount) {}
        _tolerance = 1.7E+308
        _sumSquaresRaw = 0
        For _rowCursor = 1 To _itemCount
            ' This adds the absolute values of the eigenvalues.
            _sumSquaresRaw = _sumSquaresRaw + Math.Abs(_eigenValues(_rowCursor))
            _columnMinimums(_rowCursor) = _tolerance
            _columnMaximums(_rowCursor) = -1.7E+308
        Next _rowCursor
        ProgressReporter.DoEvents()

        For _rowCursor = 1 To _itemCount
            For _columnCursor = 1 To _itemCount
                ' Row r is dimension r and column c is item c. The eigenvector entry is scaled by
                ' the square root of the eigenvalue's magnitude.
                _coordinates(_rowCursor, _columnCursor) = _eigenVectors(_columnCursor, _rowCursor) * Math.Sqrt(Math.Abs(_eigenValues(_rowCursor)))
                ' These bounds track the unscaled eigenvector entries for each dimension across
                ' all items.
                If _eigenVectors(_rowCursor, _columnCursor) < _columnMinimums(_columnCursor) Then
                    _columnMinimums(_columnCursor) = _eigenVectors(_rowCursor, _columnCursor)
                End If
                If _eigenVectors(_rowCursor, _columnCursor) > _columnMaximums(_columnCursor) Then
                    _columnMaximums(_columnCursor) = _eigenVectors(_rowCursor, _columnCursor)
                End If
            Next _columnCursor
        Next _rowCursor
    End Sub

    Private Sub UpdateDistances()
        ' SignificantDigits must cover the n(n-1)/2 pairs.
        _expectedDistances = New Double(SignificantDigits) {}
        _pairCounter = 0
        For _rowCursor = 1 To _itemCount - 1
            For _columnCursor = _rowCursor + 1 To _itemCount
                _pairCounter = _pairCounter + 1
                _squaredDistance = 0
                For _runCount = 1 To _dimensionCursor
                    _vectorDifference = _eigenVectors(_rowCursor, _runCount) - _eigenVectors(_columnCursor, _runCount)
                    ' Each term is weighted by the signed eigenvalue. For the n = 2 example,
                    ' eigenvalue 2 with a unit eigenvector gives (√2)²·2 = 4, which rebuilds
                    ' distance 2.
                    _squaredDistance = _squaredDistance + _vectorDifference * _vectorDifference * _eigenValues(_runCount)
                Next _runCount
                ' Abs keeps the square root defined when negative eigenvalues make the sum
                ' negative.
                _expectedDistances(_pairCounter) = Math.Sqrt(Math.Abs(_squaredDistance))
                If LabelCount = 1 Then
                    ' Runs only during the per-dimension passes in CenterDistances.
                    _dimensionErrors(_dimensionCursor) = _dimensionErrors(_dimensionCursor) + (_expectedDistances(_pairCounter) - _pairDistances(_pairCounter)) * (_expectedDistances(_pairCounter) - _pairDistances(_pairCounter))
                End If
            Next _columnCursor
        Next _rowCursor
        ProgressReporter.DoEvents()
    End Sub

    Private Sub SortIndices()
        'Sort distances, put index in _sortOrder.
        _sortOrder = New Integer(SignificantDigits) {}
        ' _sortOrder is reallocated on each call, so any earlier ordering is discarded.
        ArraySorter.RankIndices(SignificantDigits, _pairDistances, _sortOrder)
    End Sub

End Class
End Namespace
