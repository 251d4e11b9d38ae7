' Runs one sweep step over three packed symmetric matrices at once and rebuilds the column and row
' index arrays. InvertMatrix locates each (section, section) entry through
' MatrixPrinter.MapToBlockIndex. It checks all three pivots before writing anything, scales the
' pivot's column, updates the upper triangle of every other section, then stores reciprocals at
' the pivot and toggles that section's _activeFlags entry. The permutation helpers each ReDim
' ColumnOrder and _rowMap, which clears them, and fill positions 1 upward, leaving index 0 unused.
' ResetPermutations and CopyPermutation size the arrays from counts set by an earlier
' LoadPermutation or ResizeAndReset call.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    Private _pivotRowC As Double
    Private _pivotRowA As Double
    Private _pivotRowB As Double
    Private _columnIndex2 As Integer
    Private ColumnOrder() As Integer
    Private _rowValueC As Double
    Private _columnCount As Integer
    Private _rowCount2 As Integer
    Private _rowValueA As Double
    Private _pivotA As Double
    Private _pivotB As Double
    Private _rowValueB As Double
    Private _blockColumn As Integer
    Private _blockRow As Integer
    Private _innerBlockColumn As Integer
    Private _innerBlockRow As Integer
    Private _pivotColumn As Integer
    Private _pivotRow As Integer
    Private _rowMap() As Integer
    Private _pivotC As Double
    Private _sweepStatus As Integer

#Region " Private Methods "

    ''' <summary>
    ''' One sweep on the variable at _firstColumn, applied in step to all three matrices. _sweepStatus
    ''' is 0 on success and -1 when a pivot is below Epsilon. On -1 no matrix has been changed yet.
    ''' </summary>
    Private Sub InvertMatrix()
        'Perform the sweep step of the SWEEP algorithm.

        _sweepStatus = 0
        _criticalSection = _firstColumn

        ' The diagonal pair (k, k) gives the pivot's position. The parentheses pass a copy, so a
        ' ByRef parameter cannot change _criticalSection.
        Call MatrixPrinter.MapToBlockIndex(_criticalSection, (_criticalSection), _pivotRow, _pivotColumn)

        _pivotA = _capacityMatrix(_pivotRow, _pivotColumn)
        If _pivotA < ReportSettings.Epsilon Then
            _sweepStatus = -1
            Exit Sub
        Else
            _pivotB = _matrixB(_pivotRow, _pivotColumn)
            _pivotC = _inputMatrix(_pivotRow, _pivotColumn)

            ' All three pivots are checked against Epsilon. The third matrix's entries
            ' are scaled only when its pivot is positive.
            If _pivotB < ReportSettings.Epsilon OrElse _pivotC < ReportSettings.Epsilon Then
                _sweepStatus = -1
                Exit Sub
            End If
        End If

        ' Scales every entry paired with the swept section by its own matrix's pivot, the pivot
        ' included; the pivot is overwritten again at the end. With a pivot of 4, an entry of 2
        ' becomes 0.5.
        For _sectionIndex = 1 To SectionCount
            Call MatrixPrinter.MapToBlockIndex(_sectionIndex, _criticalSection, _blockRow, _blockColumn)

            _capacityMatrix(_blockRow, _blockColumn) = _capacityMatrix(_blockRow, _blockColumn) / _pivotA

            _matrixB(_blockRow, _blockColumn) = _matrixB(_blockRow, _blockColumn) / _pivotB

            If _pivotC > 0.0 Then
                _inputMatrix(_blockRow, _blockColumn) = _inputMatrix(_blockRow, _blockColumn) / _pivotC
            End If
        Next

        ' For each other section i, every entry (i, j) with j from i upward is reduced by the
        ' product of the two scaled column entries times the pivot. With a pivot of 4 and entries
        ' 2 and 6, the scaled values are 0.5 and 1.5, so 0.5 * 1.5 * 4 = 3 = 2 * 6 / 4 is
        ' subtracted.
        For _sectionIndex = 1 To SectionCount
            If Not _sectionIndex = _criticalSection Then
                Call MatrixPrinter.MapToBlockIndex(_sectionIndex, _criticalSection, _blockRow, _blockColumn)

                _rowValueA = _capacityMatrix(_blockRow, _blockColumn)
                _rowValueB = _matrixB(_blockRow, _blockColumn)
                _rowValueC = _inputMatrix(_blockRow, _blockColumn)

                ' The copies are taken before the inner loop, which never writes column k because
                ' it skips _innerIndex = _criticalSection. The sign flips when sections k and i
                ' differ in swept state and k comes first.
                If Not _activeFlags(_criticalSection) = _activeFlags(_sectionIndex) Then
                    If _criticalSection < _sectionIndex Then
                        _rowValueA = -_rowValueA
                        _rowValueB = -_rowValueB
                        _rowValueC = -_rowValueC
                    End If
                End If

                For _innerIndex = _sectionIndex To SectionCount
                    Call MatrixPrinter.MapToBlockIndex(_sectionIndex, _innerIndex, _dstRow, _dstColumn)

                    If Not _innerIndex = _criticalSection Then

                        Call MatrixPrinter.MapToBlockIndex(_innerIndex, _criticalSection, _innerBlockRow, _innerBlockColumn)

                        _pivotRowA = _capacityMatrix(_innerBlockRow, _innerBlockColumn)
                        _pivotRowB = _matrixB(_innerBlockRow, _innerBlockColumn)
                        _pivotRowC = _inputMatrix(_innerBlockRow, _innerBlockColumn)

                        ' Mirrors the sign rule above for the second factor: it flips when the
                        ' states differ and j comes before k.
                        If Not (_activeFlags(_criticalSection) = _activeFlags(_innerIndex)) AndAlso _innerIndex < _criticalSection Then
                            _pivotRowA = -_pivotRowA
                            _pivotRowB = -_pivotRowB
                            _pivotRowC = -_pivotRowC
                        End If

                        _capacityMatrix(_dstRow, _dstColumn) = _capacityMatrix(_dstRow, _dstColumn) - _rowValueA * _pivotRowA * _pivotA
                        _matrixB(_dstRow, _dstColumn) = _matrixB(_dstRow, _dstColumn) - _rowValueB * _pivotRowB * _pivotB
                        _inputMatrix(_dstRow, _dstColumn) = _inputMatrix(_dstRow, _dstColumn) - _rowValueC * _pivotRowC * _pivotC

                    End If

                Next

                ' Once section i's products have been used, its column entry is negated in place
                ' when i precedes k. Entries with i above k keep the scaled value.
                If _sectionIndex < _criticalSection Then
                    _capacityMatrix(_blockRow, _blockColumn) = -_capacityMatrix(_blockRow, _blockColumn)
                    _matrixB(_blockRow, _blockColumn) = -_matrixB(_blockRow, _blockColumn)
                    _inputMatrix(_blockRow, _blockColumn) = -_inputMatrix(_blockRow, _blockColumn)
                End If
            End If
        Next

        ' Each pivot becomes the reciprocal of its original value, so 4 becomes 0.25.
        _capacityMatrix(_pivotRow, _pivotColumn) = 1.0 / _pivotA
        _matrixB(_pivotRow, _pivotColumn) = 1.0 / _pivotB
        _inputMatrix(_pivotRow, _pivotColumn) = 1.0 / _pivotC
        ' Incrementing and wrapping 2 back to 0 makes a flag of 0 or 1 alternate on each sweep of
        ' that section.
        _activeFlags(_criticalSection) = _activeFlags(_criticalSection) + 1

        If _activeFlags(_criticalSection) = 2 Then
            _activeFlags(_criticalSection) = 0
        End If

        ' This is reached only after a full sweep, because both failure paths exit before any
        ' write.
        _adjustPending = 1
    End Sub
    Private Sub LoadPermutation()

        ' Both counts equal _sampleCount2, and both arrays receive the same copy of
        ' _columnMap(1.._sampleCount2).
        _columnCount = _sampleCount2
        _rowCount2 = _sampleCount2

        ReDim ColumnOrder(_columnCount)
        ReDim _rowMap(_rowCount2)

        For _columnIndex2 = 1 To _columnCount
            ColumnOrder(_columnIndex2) = _columnMap(_columnIndex2)
            _rowMap(_columnIndex2) = _columnMap(_columnIndex2)
        Next

    End Sub
    Private Sub ResetPermutations()
        ReDim ColumnOrder(_columnCount)
        ReDim _rowMap(_rowCount2)

        For _columnIndex2 = 1 To _columnCount
            ColumnOrder(_columnIndex2) = _columnIndex2
        Next

        ' Every row but the last copies _columnMap, and the last is set to 0. With _rowCount2 = 4,
        ' _rowMap holds _columnMap(1) through _columnMap(3), then 0.
        For _currentRow = 1 To _rowCount2
            If _currentRow < _rowCount2 Then
                _rowMap(_currentRow) = _columnMap(_currentRow)
            Else
                _rowMap(_currentRow) = 0
            End If
        Next
    End Sub
    ''' <summary>
    ''' Differs from ResetPermutations in one respect: the last row is also copied from _columnMap.
    ''' </summary>
    Private Sub CopyPermutation()
        ReDim ColumnOrder(_columnCount)
        ReDim _rowMap(_rowCount2)

        For _columnIndex2 = 1 To _columnCount
            ColumnOrder(_columnIndex2) = _columnIndex2
        Next

        For _currentRow = 1 To _rowCount2
            _rowMap(_currentRow) = _columnMap(_currentRow)
        Next
    End Sub
    Private Sub ResizeAndReset()

        ' Both counts are set one past their sources. With _sampleCount2 = 3, rows 1 to 3 copy
        ' _columnMap and row 4 gets 0.
        _columnCount = TotalRows + 1
        _rowCount2 = _sampleCount2 + 1

        ReDim ColumnOrder(_columnCount)
        ReDim _rowMap(_rowCount2)

        For _columnIndex2 = 1 To _columnCount
            ColumnOrder(_columnIndex2) = _columnIndex2
        Next

        For _currentRow = 1 To _rowCount2
            If _currentRow < _rowCount2 Then
                _rowMap(_currentRow) = _columnMap(_currentRow)
            Else
                _rowMap(_currentRow) = 0
            End If
        Next
    End Sub

#End Region


End Class
End Namespace
