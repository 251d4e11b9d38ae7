' Searches, for each subset size from 1 to _order, for a set of variables whose ratio of
' determinants between the _scatterMatrix and _xtx submatrices is smallest, storing the chosen
' variable numbers in _orderMatrix and the ratios in _coefficients. Both matrices are first copied
' and fully Cholesky-factored to reject input that cannot be factored and to compute _determinant.
' Subsets then grow one variable at a time; after each addition, members are traded with outside
' candidates and the partial Cholesky factors are rebuilt, until no trade lowers the ratio or the
' retry limit is reached. All state lives in class fields, reordered together with _pivotOrder by
' MatrixUtils.SwapPivotRows.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport3
    Private Sub SolveLeastSquares()
        'Initialize Variables
        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(10))
        _previousValue = 0
        _retryCount = 0
        ' Row k of _orderMatrix receives the k variable numbers chosen for size k, and
        ' _coefficients(k) receives that subset's ratio.
        ReDim _orderMatrix(_order, _order)
        ReDim _coefficients(_order)
        ReDim _decompL(_termCount, _termCount)
        ReDim _decompR(_termCount, _termCount)
        _sizeN = _termCount
        ' Both triangles are copied so the full factorizations below work on copies and leave _xtx
        ' and _scatterMatrix intact for the search.
        For _rowCursor = 1 To _sizeN
            For _colIndex = _rowCursor To _sizeN
                _decompL(_rowCursor, _colIndex) = _xtx(_rowCursor, _colIndex)
                _decompL(_colIndex, _rowCursor) = _xtx(_colIndex, _rowCursor)
                _decompR(_rowCursor, _colIndex) = _scatterMatrix(_rowCursor, _colIndex)
                _decompR(_colIndex, _rowCursor) = _scatterMatrix(_colIndex, _rowCursor)
            Next
        Next
        ProgressReporter.DoEvents()
        'Cholesky decomposition of both matrices
        MatrixUtils.CholeskyDecompose(_decompL, _sizeN, _errorCode)
        ' A positive error code from either factorization stops the whole procedure before any
        ' subset is stored.
        If _errorCode > 0 Then
            MsgBox(_messages(24))
            Exit Sub
        End If
        MatrixUtils.CholeskyDecompose(_decompR, _sizeN, _errorCode)
        If _errorCode > 0 Then
            MsgBox(_messages(24))
            Exit Sub
        End If
        ProgressReporter.DoEvents()

        _determinant = 1
        ' _pivotOrder starts as the identity permutation; every later swap keeps it in step with
        ' the reordered matrices.
        For _rowCursor = 1 To _sizeN
            _pivotOrder(_rowCursor) = _rowCursor
            If _decompL(_rowCursor, _rowCursor) > ReportSettings.Epsilon Then
                _determinant = _determinant * _decompR(_rowCursor, _rowCursor) / _decompL(_rowCursor, _rowCursor)
            Else
                MsgBox(_messages(24))
                Exit Sub
            End If
        Next
        ' The squared product of diagonal ratios equals det(scatter)/det(xtx); for example,
        ' diagonals R = (3, 1) and L = (2, 1) give (1.5 × 1)² = 2.25.
        _determinant *= _determinant
        'Find the single variable with the smallest ratio
        _minRatio = 1
        For _rowCursor = 1 To _sizeN
            ' Single-variable ratio; scatter 2 over xtx 8 gives 0.25. Because _minRatio starts at
            ' 1, a ratio above 1 is never chosen, and if every ratio exceeds 1, _bestIndex keeps
            ' the value it already held.
            _ratio = _scatterMatrix(_rowCursor, _rowCursor) / _xtx(_rowCursor, _rowCursor)
            If _minRatio >= _ratio Then
                _minRatio = _ratio
                _bestIndex = _rowCursor
            End If
        Next
        ProgressReporter.DoEvents()
        If _bestIndex <> 1 Then
            MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, 1, _bestIndex, _pivotOrder)
            ProgressReporter.DoEvents()
        End If
        ' The first column of each factor only needs the square root of the leading diagonal once
        ' the best variable is in position 1.
        _decompL(1, 1) = Math.Sqrt(_xtx(1, 1))
        _decompR(1, 1) = Math.Sqrt(_scatterMatrix(1, 1))
        _trialValue = _scatterMatrix(1, 1) / _xtx(1, 1)
        _currentOrder = 1
        _orderMatrix(1, 1) = _pivotOrder(1)
        _coefficients(1) = _trialValue
        If _order <> 1 Then
            _currentOrder = 2
            _refineFlag = 0
            ' Pair search: for each candidate, the residual diagonals after removing variable 1
            ' are compared. The loop swaps the pair's members and repeats until, with _refineFlag
            ' set, the partner found is the one already in position 2.
            Do
                _minRatio = 1
                For _rowCursor = 2 To _sizeN
                    _scaleA = _scatterMatrix(_rowCursor, 1) / _decompR(1, 1)
                    _scaleB = _xtx(_rowCursor, 1) / _decompL(1, 1)
                    _scaleA = _scatterMatrix(_rowCursor, _rowCursor) - _scaleA * _scaleA
                    _scaleB = _xtx(_rowCursor, _rowCursor) - _scaleB * _scaleB
                    _ratio = _scaleA / _scaleB
                    If _minRatio >= _ratio Then
                        _minRatio = _ratio
                        _bestIndex = _rowCursor
                    End If
                Next
                If _refineFlag = 1 And _bestIndex = 2 Then
                    _orderMatrix(2, 1) = _pivotOrder(1)
                    _orderMatrix(2, 2) = _pivotOrder(2)
                    _coefficients(2) = _trialValue
                    Exit Do
                End If
                If _bestIndex <> 2 Then
                    MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, 2, _bestIndex, _pivotOrder)
                End If
                _trialValue = _decompR(1, 1) / _decompL(1, 1)
                ' The ratio of 2×2 determinants is (R11/L11)² times the residual ratio; R11 = 3,
                ' L11 = 2 and _minRatio = 0.4 give 2.25 × 0.4 = 0.9.
                _trialValue = _trialValue * _trialValue * _minRatio
                ' Moving the partner to position 1 lets the next pass test whether the former
                ' first variable is still the best partner for it.
                MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, 1, 2, _pivotOrder)
                _refineFlag = 1
                _decompL(1, 1) = Math.Sqrt(_xtx(1, 1))
                _decompR(1, 1) = Math.Sqrt(_scatterMatrix(1, 1))
            Loop

            If _order <> 2 Then
                For _rowCursor = 2 To _sizeN
                    ' Column 1 of both factors is filled below the diagonal so that the row
                    ' updates in the main loop can start at column 2.
                    _decompL(_rowCursor, 1) = _xtx(_rowCursor, 1) / _decompL(1, 1)
                    _decompR(_rowCursor, 1) = _scatterMatrix(_rowCursor, 1) / _decompR(1, 1)
                Next
                _refineFlag = 1
                _currentOrder = 3
                _pivotEnd = 2
                _pivotStart = 2
                GoTo StartSearch
RestartColumns:
                _decompL(1, 1) = Math.Sqrt(_xtx(1, 1))
                _decompR(1, 1) = Math.Sqrt(_scatterMatrix(1, 1))
                For _rowCursor = 2 To _sizeN
                    _decompL(_rowCursor, 1) = _xtx(_rowCursor, 1) / _decompL(1, 1)
                    _decompR(_rowCursor, 1) = _scatterMatrix(_rowCursor, 1) / _decompR(1, 1)
                Next
StartSearch:
                ' Each pass recomputes factor columns _pivotStart to _pivotEnd; columns before
                ' _pivotStart stay valid because they depend only on earlier rows. After the loop,
                ' _loopK equals _pivotEnd + 1, the first slot outside the subset.
                Do
                    'Update the decompositions
                    For _rowCursor = _pivotStart To _pivotEnd
                        ProgressReporter.DoEvents()
                        _innerCol = _rowCursor - 1
                        _innerSumA = 0
                        _innerSumB = 0
                        For _colIndex = 1 To _innerCol
                            _innerSumA += _decompL(_rowCursor, _colIndex) * _decompL(_rowCursor, _colIndex)
                            _innerSumB += _decompR(_rowCursor, _colIndex) * _decompR(_rowCursor, _colIndex)
                        Next
                        _decompL(_rowCursor, _rowCursor) = Math.Sqrt(_xtx(_rowCursor, _rowCursor) - _innerSumA)
                        _decompR(_rowCursor, _rowCursor) = Math.Sqrt(_scatterMatrix(_rowCursor, _rowCursor) - _innerSumB)
                        _loopK = _rowCursor + 1
                        For _innerRow = _loopK To _sizeN
                            _innerSumA = 0
                            _innerSumB = 0
                            For _colIndex = 1 To _innerCol
                                _innerSumB += _decompR(_rowCursor, _colIndex) * _decompR(_innerRow, _colIndex)
                                _innerSumA += _decompL(_rowCursor, _colIndex) * _decompL(_innerRow, _colIndex)
                            Next
                            _decompL(_innerRow, _rowCursor) = (_xtx(_innerRow, _rowCursor) - _innerSumA) / _decompL(_rowCursor, _rowCursor)
                            _decompR(_innerRow, _rowCursor) = (_scatterMatrix(_innerRow, _rowCursor) - _innerSumB) / _decompR(_rowCursor, _rowCursor)
                        Next
                    Next
                    'Find the element to put next
                    _minRatio = 1
                    For _innerRow = _loopK To _sizeN
                        _innerSumA = 0
                        _innerSumB = 0
                        For _innerCol = 1 To _pivotEnd
                            _innerSumB += _decompR(_innerRow, _innerCol) * _decompR(_innerRow, _innerCol)
                            _innerSumA += _decompL(_innerRow, _innerCol) * _decompL(_innerRow, _innerCol)
                        Next
                        ' When a candidate is almost a linear combination of the members in _xtx,
                        ' its ratio is set to 1. It can then still win a tie against the starting
                        ' value of 1, because the test uses >=.
                        If _xtx(_innerRow, _innerRow) - _innerSumA > ReportSettings.Epsilon Then
                            _ratio = (_scatterMatrix(_innerRow, _innerRow) - _innerSumB) / (_xtx(_innerRow, _innerRow) - _innerSumA)
                        Else
                            _ratio = 1
                        End If
                        If _minRatio >= _ratio Then
                            _minRatio = _ratio
                            _bestIndex = _innerRow
                        End If
                    Next
                    ProgressReporter.DoEvents()
                    ' With _refineFlag clear, a member has just been moved into slot _loopK;
                    ' finding it again as best means the exchange gives no gain, so the next
                    ' member is tried.
                    If _refineFlag <> 1 Then
                        If _bestIndex <> _loopK Then GoTo SwapBest
                        GoTo NextPass
                    End If
                    If _bestIndex = _loopK Then GoTo EvaluateSubset
SwapBest:
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1336846) & _iterationPass)
                    ProgressReporter.DoEvents()
                    MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, _loopK, _bestIndex, _pivotOrder)
EvaluateSubset:
                    _iterationPass = 1
                    _refineFlag = 0
                    _pivotStart = 2
                    ' The subset of _pivotEnd + 1 variables gets the ratio (product of R/L
                    ' diagonals)² × _minRatio, which extends the 2×2 formula above.
                    _trialValue = 1
                    For _rowCursor = 1 To _pivotEnd
                        _trialValue = _trialValue * _decompR(_rowCursor, _rowCursor) / _decompL(_rowCursor, _rowCursor)
                    Next
                    _trialValue = _trialValue * _trialValue * _minRatio
                    ' A repeated value counts as a retry, and more than five retries end the
                    ' exchanges for this size through NextPass. A second NaN in a row raises error
                    ' 33000 instead.
                    If _trialValue = _previousValue Then
                        _retryCount += 1
                        MsgBox(_messages(28))
                    End If
                    If Double.IsNaN(_trialValue) Then
                        If Double.IsNaN(_previousValue) Then
                            _retryCount += 1
                            Err.Raise(33000, , StringTable.GetString(1336869))
                        End If
                    End If
                    If _retryCount <= 5 Then
                        _previousValue = _trialValue
                        ' After an accepted exchange, slots _loopK and 1 are swapped and the
                        ' factors are rebuilt from column 1, so the search restarts from the
                        ' changed subset.
                        MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, _loopK, 1, _pivotOrder)
                        GoTo RestartColumns
                    End If
NextPass:
                    _iterationPass += 1
                    _retryCount = 0
                    ' Right after an evaluation, _iterationPass becomes 2 and slot 2 is tried
                    ' without advancing; later passes move to the next member and store the subset
                    ' once the last one has been tried.
                    If _iterationPass <> 2 Then
                        If _pivotStart = _pivotEnd Then GoTo StoreSubset
                        _pivotStart += 1
                    End If
                    MatrixUtils.SwapPivotRows(_xtx, _scatterMatrix, _sizeN, _pivotStart, _loopK, _pivotOrder)
                    _innerRow = _pivotStart - 1
                    For _rowCursor = 1 To _innerRow
                        ' The finished prefix columns of the two swapped rows are exchanged as
                        ' well, so only columns from _pivotStart on need to be recomputed.
                        MathHelper.SwapElements(_decompL(_pivotStart, _rowCursor), _decompL(_loopK, _rowCursor))
                        MathHelper.SwapElements(_decompR(_pivotStart, _rowCursor), _decompR(_loopK, _rowCursor))
                    Next
                    Continue Do
StoreSubset:
                    For _copyColumn = 1 To _currentOrder
                        _orderMatrix(_currentOrder, _copyColumn) = _pivotOrder(_copyColumn)
                    Next
                    _coefficients(_currentOrder) = _trialValue
                    ' Storing stops once a subset of _order variables is saved; otherwise the next
                    ' size starts with one new slot and _refineFlag set.
                    If _order = _loopK OrElse _order = 3 Then
                        Exit Do
                    End If
                    _currentOrder = _loopK + 1
                    _pivotStart = _loopK
                    _pivotEnd = _loopK
                    _refineFlag = 1
                Loop
            End If
        End If
        'Sort the variables of each subset
        ReDim _rowBuffer(_order)
        For _loopK = 1 To _order
            For _rowCursor = 1 To _loopK
                _rowBuffer(_rowCursor) = _orderMatrix(_loopK, _rowCursor)
            Next
            ' RankIndices writes its ranking into _pivotOrder, so the search permutation is
            ' overwritten here; each row is rebuilt in ranked order.
            ArraySorter.RankIndices(_loopK, _rowBuffer, _pivotOrder)
            For _rowCursor = 1 To _loopK
                _orderMatrix(_loopK, _rowCursor) = CInt(_rowBuffer(_pivotOrder(_rowCursor)))
            Next
        Next
        ProgressReporter.DoEvents()
    End Sub
End Class
End Namespace
