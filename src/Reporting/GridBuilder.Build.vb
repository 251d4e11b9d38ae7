' Fills ResultGrid, an object table of report cells, for the form selected by _formCode. Build
' sizes the table and calls BuildColumnData. It then writes, for each displayed row, a label into
' column 0 and a value into each of columns 1 to _columnCount. Row and column positions become
' variable indices through _rowMap, ColumnOrder and _columnMap, and MatrixPrinter.MapToBlockIndex
' turns pairs of indices into positions in Grid and GridCounts, leaving them in shared fields that
' each form reads straight after the call. Some forms store plain numbers, others strings made by
' ValueFormatter.FormatValue.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder
    ''' <summary>
    ''' Reused scratch value: in forms 1, 2 and 9 it is the square root of the column variable's
    ''' diagonal, but in form 5 it is the raw diagonal of the summed-over variable.
    ''' </summary>
    Dim SecondNorm As Double
    Dim AltLabels As String()
    Dim _currentLabel As String
    ''' <summary>
    ''' Indexed (table row, table column); displayed row r goes to table row r + 1, so the row loop
    ''' never writes table rows 0 and 1.
    ''' </summary>
    Dim ResultGrid As Object(,)
    Dim CaseCount As Double
    Dim _normA As Double
    ''' <summary>
    ''' The pairs _errorCount/_indexB, _debugLevel/_colB and _retryCount/_colA hold block positions
    ''' written by MapToBlockIndex and are read right after each call that fills them.
    ''' </summary>
    Dim _indexB As Integer
    Dim _errorCount As Integer
    Dim _colB As Integer
    Dim _debugLevel As Integer
    Dim _colA As Integer
    Dim _retryCount As Integer
    ''' <summary>
    ''' Read only by form 11, in the same (column variable, row variable) layout that form 6 uses
    ''' for LeftMatrix.
    ''' </summary>
    Dim MatrixC As Double(,)
    Dim _standardizedWeight As Double
    Dim _correlation As Double
    Dim _termVariance As Double

    Private Sub Build()
        ' The upper bounds are _rowCount2 + 1 and _columnCount, leaving column 0 for labels and
        ' columns 1 to _columnCount for values.
        ReDim ResultGrid(_rowCount2 + 1, _columnCount + 1 - 1)
        ' Called after the ReDim because ReDim without Preserve discards existing contents, which
        ' would wipe anything BuildColumnData wrote if the order were swapped.
        BuildColumnData()
        For _currentRow = 1 To _rowCount2
            Select Case _formCode
                Case 1, 2, 4, 5, 9
                    _currentLabel = RowNames(_rowMap(_currentRow))
                ' The last row of these forms holds RowVector values rather than a mapped
                ' variable, so it takes Labels(44) instead of a row name.
                Case 6, 11
                    If _currentRow < _rowCount2 Then
                        _currentLabel = RowNames(_rowMap(_currentRow))
                    Else
                        _currentLabel = Labels(44)
                    End If
                ' Names shift down by one: row 1 takes Labels(3) and row r takes the name of
                ' _rowMap(r - 1), matching the r - 1 indexing these forms use for values.
                Case 3, 7, 8
                    If _currentRow > 1 Then
                        _currentLabel = RowNames(_rowMap(_currentRow - 1))
                    Else
                        _currentLabel = Labels(3)
                    End If
                Case 10
                    _currentLabel = AltLabels(_currentRow)
                ' Form 12 takes AltLabels for every row except the last, which gets Labels(4).
                Case 12
                    If _currentRow < _rowCount2 Then
                        _currentLabel = AltLabels(_currentRow)
                    Else
                        _currentLabel = Labels(4)
                    End If
            End Select
            ResultGrid(_currentRow + 1, 0) = _currentLabel

            For _columnIndex2 = 1 To _columnCount
                Select Case _formCode
                    Case 1, 2
                        ' Cells on and above the diagonal hold the raw scaled value, unformatted.
                        ' Form 1 divides by CaseCount-1, so with CaseCount 10 a sum of 45 gives
                        ' 5.
                        If _columnIndex2 >= _currentRow Then
                            ' Fills _retryCount and _colA with the block position of the (row
                            ' variable, column variable) pair.
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), ColumnOrder(_columnIndex2), _retryCount, _colA)
                            If _formCode = 1 Then
                                _cellValue = Grid(_retryCount, _colA)
                                _cellValue /= CaseCount - 1
                            Else
                                _cellValue = GridCounts(_retryCount, _colA) / ErrorDf
                            End If
                            ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                        Else
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), ColumnOrder(_columnIndex2), _retryCount, _colA)
                            ' The two further lookups find the diagonal entries of the row and
                            ' column variables, which normalise the off-diagonal value.
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), (_rowMap(_currentRow)), _errorCount, _indexB)
                            MatrixPrinter.MapToBlockIndex(ColumnOrder(_columnIndex2), (ColumnOrder(_columnIndex2)), _debugLevel, _colB)
                            If _formCode = 1 Then
                                _cellValue = Grid(_retryCount, _colA)
                                _normA = Math.Sqrt(Grid(_errorCount, _indexB))
                                SecondNorm = Math.Sqrt(Grid(_debugLevel, _colB))
                            Else
                                _cellValue = GridCounts(_retryCount, _colA)
                                _normA = Math.Sqrt(GridCounts(_errorCount, _indexB))
                                SecondNorm = Math.Sqrt(GridCounts(_debugLevel, _colB))
                            End If
                            ' The scale cancels here, so there is no division by CaseCount - 1 or
                            ' ErrorDf. With an off-diagonal of 6 and diagonals of 4 and 9, the
                            ' cell is 6 / 2 / 3 = 1. A negative diagonal makes Math.Sqrt return
                            ' NaN, which fails the comparison and yields 0.
                            If _normA > ReportSettings.Epsilon And SecondNorm > ReportSettings.Epsilon Then
                                _cellValue = _cellValue / _normA / SecondNorm
                            Else
                                _cellValue = 0
                            End If
                            ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = ValueFormatter.FormatValue(_cellValue, StringTable.GetString(892374))
                        End If
                    Case 3
                        ' Row r shows WeightMatrix row r - 1, so row 1 shows row 0 beside its
                        ' Labels(3) label.
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = ValueFormatter.FormatValue(WeightMatrix(_currentRow - 1, _columnIndex2), StringTable.GetString(892374))
                    Case 4
                        MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), (_rowMap(_currentRow)), _retryCount, _colA)
                        ' The weight is scaled by the standard deviation of the row variable. With
                        ' a diagonal of 50 and ErrorDf 2, the weight is multiplied by 5.
                        _cellValue = WeightMatrix(_currentRow, _columnIndex2) * Math.Sqrt(GridCounts(_retryCount, _colA) / ErrorDf)
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = ValueFormatter.FormatValue(_cellValue, StringTable.GetString(892374))
                    Case 5
                        ' Sums over the first _sampleCount2 mapped variables k. Each term is k's
                        ' weight scaled by k's standard deviation, times the correlation between
                        ' the row variable and k. With a weight of 0.5, a k diagonal of 4, ErrorDf
                        ' 1, an off-diagonal of 3 and a row diagonal of 9, the term is 0.5 * 2 * 3
                        ' / 6 = 0.5.
                        _accumulator = 0
                        For _criticalSection = 1 To _sampleCount2
                            MatrixPrinter.MapToBlockIndex(_rowMap(_criticalSection), (_rowMap(_criticalSection)), _retryCount, _colA)
                            _termVariance = GridCounts(_retryCount, _colA)
                            SecondNorm = GridCounts(_retryCount, _colA)
                            ' Each MapToBlockIndex call overwrites _retryCount and _colA, so every
                            ' GridCounts read must stay directly after its own lookup.
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), (_rowMap(_criticalSection)), _retryCount, _colA)
                            _cellValue = GridCounts(_retryCount, _colA)
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), (_rowMap(_currentRow)), _retryCount, _colA)
                            _normA = GridCounts(_retryCount, _colA)
                            _standardizedWeight = WeightMatrix(_criticalSection, _columnIndex2) * Math.Sqrt(_termVariance / ErrorDf)
                            _correlation = _cellValue / Math.Sqrt(_normA * SecondNorm)
                            _accumulator += _standardizedWeight * _correlation
                        Next
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = ValueFormatter.FormatValue(_accumulator, StringTable.GetString(892374))
                    Case 6
                        ' The last column reads index 0, and the last row reads RowVector instead
                        ' of LeftMatrix, so the bottom-right cell is RowVector(0). LeftMatrix is
                        ' indexed (column variable, row variable), and values are stored
                        ' unformatted.
                        If _columnIndex2 < _columnCount Then
                            If _currentRow < _rowCount2 Then
                                _cellValue = LeftMatrix(ColumnOrder(_columnIndex2), _rowMap(_currentRow))
                            Else
                                _cellValue = RowVector(ColumnOrder(_columnIndex2))
                            End If
                        ElseIf _currentRow < _rowCount2 Then
                            _cellValue = LeftMatrix(0, _rowMap(_currentRow))
                        Else
                            _cellValue = RowVector(0)
                        End If
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                    Case 7
                        ' Uses _rowMap(_currentRow - 1) to line up with the shifted labels, so row
                        ' 1 reads _rowMap(0).
                        _cellValue = ShiftCoefficients(ColumnOrder(_columnIndex2), _rowMap(_currentRow - 1))
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                    Case 8
                        _cellValue = TransposedMatrix(ColumnOrder(_columnIndex2), _rowMap(_currentRow - 1))
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                    Case 9
                        ' Form 9 works on the difference Grid - GridCounts. The upper triangle is
                        ' divided by HypothesisDf. The lower triangle is the correlation of the
                        ' differences, with the same Epsilon and NaN handling.
                        If _columnIndex2 >= _currentRow Then
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), ColumnOrder(_columnIndex2), _retryCount, _colA)
                            _cellValue = Grid(_retryCount, _colA) - GridCounts(_retryCount, _colA)
                            _cellValue /= HypothesisDf
                            ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                        Else
                            ' Same three lookups as the lower triangle of forms 1 and 2, applied
                            ' to the differences between the two matrices.
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), ColumnOrder(_columnIndex2), _retryCount, _colA)
                            MatrixPrinter.MapToBlockIndex(_rowMap(_currentRow), (_rowMap(_currentRow)), _errorCount, _indexB)
                            MatrixPrinter.MapToBlockIndex(ColumnOrder(_columnIndex2), (ColumnOrder(_columnIndex2)), _debugLevel, _colB)
                            _cellValue = Grid(_retryCount, _colA) - GridCounts(_retryCount, _colA)
                            _normA = Math.Sqrt(Grid(_errorCount, _indexB) - GridCounts(_errorCount, _indexB))
                            SecondNorm = Math.Sqrt(Grid(_debugLevel, _colB) - GridCounts(_debugLevel, _colB))
                            If _normA > ReportSettings.Epsilon And SecondNorm > ReportSettings.Epsilon Then
                                _cellValue = _cellValue / _normA / SecondNorm
                            Else
                                _cellValue = 0
                            End If
                            ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = ValueFormatter.FormatValue(_cellValue, StringTable.GetString(892374))
                        End If
                    Case 10
                        ' Starts from row 0 of WeightMatrix, then adds LeftMatrix(row variable,
                        ' _columnMap(k)) times WeightMatrix(k, column) for each k. With a row 0
                        ' value of 1 and terms 2 * 3 and 0.5 * 4, the cell is 9.
                        _cellValue = WeightMatrix(0, _columnIndex2)
                        For _criticalSection = 1 To _sampleCount2
                            _cellValue += LeftMatrix(_rowMap(_currentRow), _columnMap(_criticalSection)) * WeightMatrix(_criticalSection, _columnIndex2)
                        Next
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                    Case 11
                        ' Same layout as form 6, with MatrixC in place of LeftMatrix and the same
                        ' RowVector final row and index-0 final column.
                        If _columnIndex2 < _columnCount Then
                            If _currentRow < _rowCount2 Then
                                _cellValue = MatrixC(ColumnOrder(_columnIndex2), _rowMap(_currentRow))
                            Else
                                _cellValue = RowVector(ColumnOrder(_columnIndex2))
                            End If
                        ElseIf _currentRow < _rowCount2 Then
                            _cellValue = MatrixC(0, _rowMap(_currentRow))
                        Else
                            _cellValue = RowVector(0)
                        End If
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = _cellValue
                    Case 12
                        ' Copies CodeTable unformatted; unlike the label, the last row still reads
                        ' through _rowMap.
                        ResultGrid(_currentRow + 1, _columnIndex2 + 1 - 1) = CodeTable(_rowMap(_currentRow), ColumnOrder(_columnIndex2))
                End Select
            Next
        Next
    End Sub

End Class
End Namespace
