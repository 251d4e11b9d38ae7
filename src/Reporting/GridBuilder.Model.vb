' Computes an eigen-based model and the per-row coefficient tables that follow from it, working
' entirely on shared fields of GridBuilder. BuildModel whitens the matrix GridCounts / ErrorDf
' through its eigenvectors, projects (Grid - GridCounts) / HypothesisDf into that space, and takes
' a second eigendecomposition to fill WeightMatrix, Values, TotalBase and InitialValue.
' SolveConstraints combines _capacityMatrix and _inputMatrix with _rotatedMatrix and LeftMatrix to
' fill ShiftCoefficients and TransposedMatrix, then calls BuildTransitionCounts. Symmetric
' matrices are held in packed storage addressed through MatrixPrinter.MapToBlockIndex, so only the
' upper triangle is written. Data indices start at 1, with row or column 0 kept for constant
' terms.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    Private ShiftCoefficients(,) As Double
    Private Grid(,) As Double
    Private GridCounts(,) As Double
    Private _rotatedMatrix(,) As Double
    Private HypothesisDf As Double
    Private ErrorDf As Double
    Private WeightMatrix(,) As Double
    Private Panel As FENBEFEN.PanelFrm
    ''' <summary>
    ''' These index fields are loop counters and outputs of MapToBlockIndex; every call or loop
    ''' overwrites them, so they carry no meaning from one step to the next.
    ''' </summary>
    Private _colIndex As Integer
    Private _srcRow As Integer
    Private _dstColumn As Integer
    Private _dstRow As Integer
    Private _innerIndex As Integer
    Private _currentCol As Integer
    Private Values() As Double
    Private TransposedMatrix(,) As Double
    Private _endRow As Integer
    Private _sampleRow As Integer
    Private LeftMatrix(,) As Double
    Private _columnLimit As Integer
    Private _hiddenCount As Integer
    Private RowCount As Integer
    Private TotalRows As Integer
    Private _accumulator As Double
    Private _inputMatrix(,) As Double
    Private TotalBase As Double
    Private _covariance(,) As Double
    Private _correlationMatrix(,) As Double
    Private _projectionMatrix(,) As Double
    Private InitialValue As Double
    Private _cellValue As Double

    Private Sub BuildModel()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(88))

        ' Sets _hiddenCount and _columnLimit to the bounds of packed storage for an n-by-n
        ' symmetric matrix, with n = _sampleCount2; both ReDims of _projectionMatrix use them.
        MatrixPrinter.MapToBlockIndexChecked(_sampleCount2, (_sampleCount2), _hiddenCount, _columnLimit)
        ' RowCount is the smaller of _groupDf and _sampleCount2, so _groupDf = 2 with
        ' _sampleCount2 = 5 gives 2.
        If _groupDf < _sampleCount2 Then
            RowCount = _groupDf
        Else
            RowCount = _sampleCount2
        End If
        ReDim Values(_sampleCount2), WeightMatrix(_sampleCount2, _sampleCount2)
        ReDim _projectionMatrix(_hiddenCount, _columnLimit), _covariance(_sampleCount2, _sampleCount2)
        For _sectionIndex = 1 To _sampleCount2
            For _innerIndex = _sectionIndex To _sampleCount2
                ' _columnMap picks which rows and columns of GridCounts take part, so the source
                ' is read at mapped positions and written at compact positions 1 to n.
                MatrixPrinter.MapToBlockIndex(_columnMap(_sectionIndex), _columnMap(_innerIndex), _srcRow, _colIndex)
                MatrixPrinter.MapToBlockIndex(_sectionIndex, _innerIndex, _dstRow, _dstColumn)
                _projectionMatrix(_dstRow, _dstColumn) = GridCounts(_srcRow, _colIndex) / ErrorDf
            Next
        Next

        ' Values receives the eigenvalues of GridCounts / ErrorDf, and _covariance receives their
        ' eigenvectors.
        MatrixPrinter.ComputeEigenDecomposition(_sampleCount2, 0, _projectionMatrix, Values, _covariance)
        ReDim _projectionMatrix(_hiddenCount, _columnLimit)
        For _sectionIndex = 1 To _sampleCount2
            For _innerIndex = 1 To _sampleCount2
                ' Dividing each eigenvector column by the square root of its eigenvalue makes C' E
                ' C the identity on the kept columns, with E = GridCounts / ErrorDf. Columns whose
                ' eigenvalue is at or below Epsilon are set to 0, so near-singular directions drop
                ' out instead of being divided by almost zero.
                If Values(_innerIndex) > ReportSettings.Epsilon Then
                    _covariance(_sectionIndex, _innerIndex) = _covariance(_sectionIndex, _innerIndex) / Math.Sqrt(Values(_innerIndex))
                Else
                    _covariance(_sectionIndex, _innerIndex) = 0.0
                End If
            Next
        Next

        ' Builds C' * ((Grid - GridCounts) / HypothesisDf) * C over the upper triangle, where C is the
        ' scaled matrix above. _accumulator holds one entry of the inner product.
        For _sectionIndex = 1 To _sampleCount2
            For _innerIndex = _sectionIndex To _sampleCount2
                MatrixPrinter.MapToBlockIndex(_sectionIndex, _innerIndex, _dstRow, _dstColumn)
                For _currentCol = 1 To _sampleCount2
                    ' _accumulator restarts for each _currentCol and ends as entry (_currentCol,
                    ' _innerIndex) of H * C. The next statement weights it by C(_currentCol,
                    ' _sectionIndex) and adds it into the packed cell.
                    _accumulator = 0.0
                    For _criticalSection = 1 To _sampleCount2
                        MatrixPrinter.MapToBlockIndex(_columnMap(_currentCol), _columnMap(_criticalSection), _sampleRow, _endRow)
                        _accumulator += _covariance(_criticalSection, _innerIndex) * ((Grid(_sampleRow, _endRow) - GridCounts(_sampleRow, _endRow)) / HypothesisDf)
                    Next
                    _projectionMatrix(_dstRow, _dstColumn) = _projectionMatrix(_dstRow, _dstColumn) + _covariance(_currentCol, _sectionIndex) * _accumulator
                Next
            Next
        Next

        ReDim _correlationMatrix(_sampleCount2, _sampleCount2)
        MatrixPrinter.ComputeEigenDecomposition(_sampleCount2, 0, _projectionMatrix, Values, _correlationMatrix)
        ' Shrinking the array frees the packed storage, so later code must not read
        ' _projectionMatrix.
        ReDim _projectionMatrix(0, 0)

        ' WeightMatrix = C * W maps the eigenvectors W of the whitened problem back to the
        ' original variables, so each column solves H v = mu E v for the scaled matrices. The +=
        ' relies on the zeroing done by the ReDim at the start.
        For _sectionIndex = 1 To _sampleCount2
            For _innerIndex = 1 To _sampleCount2
                For _criticalSection = 1 To _sampleCount2
                    WeightMatrix(_sectionIndex, _innerIndex) = WeightMatrix(_sectionIndex, _innerIndex) + _covariance(_sectionIndex, _criticalSection) * _correlationMatrix(_criticalSection, _innerIndex)
                Next
            Next
        Next

        ' Row 0 holds constant terms: minus row 0 of LeftMatrix, taken through _columnMap, applied
        ' to each coefficient column.
        For _sectionIndex = 1 To _sampleCount2
            _cellValue = 0.0
            For _criticalSection = 1 To _sampleCount2
                _cellValue += LeftMatrix(0, _columnMap(_criticalSection)) * WeightMatrix(_criticalSection, _sectionIndex)
            Next
            WeightMatrix(0, _sectionIndex) = -_cellValue
        Next
        ReDim _covariance(0, 0)
        ReDim _correlationMatrix(0, 0)

        TotalBase = 0.0
        InitialValue = 1.0
        For _sectionIndex = 1 To _sampleCount2
            ' Multiplying by HypothesisDf / ErrorDf turns eigenvalues of the scaled matrices into
            ' those of the unscaled ones. Because 1 - v/(1+v) = 1/(1+v), InitialValue ends as the
            ' product of 1/(1+v), so v = 4 contributes 0.2.
            If Values(_sectionIndex) < ReportSettings.Epsilon Then
                Values(_sectionIndex) = 0.0
            Else
                Values(_sectionIndex) = Values(_sectionIndex) * HypothesisDf / ErrorDf
            End If
            TotalBase += Values(_sectionIndex)
            InitialValue *= 1.0 - Values(_sectionIndex) / (1.0 + Values(_sectionIndex))
        Next
    End Sub

    Private Sub SolveConstraints()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(89))

        ' The ReDim zeroes the table, and both the += sums and the row TotalRows step below rely
        ' on that.
        ReDim ShiftCoefficients(TotalRows, SectionCount)
        For _sectionIndex = 1 To SectionCount
            If _activeFlags(_sectionIndex) = 1 Then
                For _criticalSection = 1 To _groupDf
                    For _innerIndex = 1 To SectionCount
                        If _activeFlags(_innerIndex) = 1 Then
                            MatrixPrinter.MapToBlockIndex(_sectionIndex, _innerIndex, _dstRow, _dstColumn)
                            ' For each active section i and row k, this adds up _capacityMatrix(i,
                            ' j) * _rotatedMatrix(k, j) over active j. Columns of inactive
                            ' sections stay 0.
                            ShiftCoefficients(_criticalSection, _sectionIndex) = ShiftCoefficients(_criticalSection, _sectionIndex) + _capacityMatrix(_dstRow, _dstColumn) * _rotatedMatrix(_criticalSection, _innerIndex)
                        End If
                    Next
                Next
            End If
        Next

        ' RowVector(0) is the divisor in the next step. Below 1, the method sets the title to
        ' Labels(30) and stops, which leaves column 0 and TransposedMatrix unfilled and skips
        ' BuildTransitionCounts.
        If RowVector(0) < 1 Then
            _chartTitle = Labels(30)
            Exit Sub
        End If
        For _criticalSection = 1 To _groupDf
            ' Column 0 is RowVector(k) / RowVector(0), less the row's coefficients applied to row
            ' 0 of LeftMatrix.
            ShiftCoefficients(_criticalSection, 0) = RowVector(_criticalSection) / RowVector(0)
            For _innerIndex = 1 To SectionCount
                If _activeFlags(_innerIndex) = 1 Then
                    ShiftCoefficients(_criticalSection, 0) = ShiftCoefficients(_criticalSection, 0) - ShiftCoefficients(_criticalSection, _innerIndex) * LeftMatrix(0, _innerIndex)
                End If
            Next
        Next

        ' Column 0 starts at 1 and the other columns start at 0. Each then has its values in rows
        ' 1 to _groupDf subtracted.
        ShiftCoefficients(TotalRows, 0) = 1.0
        ' VB's Or evaluates both sides, so _activeFlags(0) is read even for column 0. For example,
        ' if rows 1 and 2 of column 0 hold 0.3 and 0.5, row TotalRows ends at 0.2.
        For _sectionIndex = 0 To SectionCount
            If _sectionIndex = 0 Or _activeFlags(_sectionIndex) = 1 Then
                For _innerIndex = 1 To _groupDf
                    ShiftCoefficients(TotalRows, _sectionIndex) = ShiftCoefficients(TotalRows, _sectionIndex) - ShiftCoefficients(_innerIndex, _sectionIndex)
                Next
            End If
        Next

        ReDim TransposedMatrix(TotalRows, SectionCount)
        For _sectionIndex = 1 To SectionCount
            If _activeFlags(_sectionIndex) = 1 Then
                For _criticalSection = 1 To TotalRows
                    For _innerIndex = 1 To SectionCount
                        If _activeFlags(_innerIndex) = 1 Then
                            MatrixPrinter.MapToBlockIndex(_sectionIndex, _innerIndex, _dstRow, _dstColumn)
                            ' Row k of this table is _inputMatrix times row k of LeftMatrix over
                            ' the active sections, for every row from 1 to TotalRows.
                            TransposedMatrix(_criticalSection, _sectionIndex) = TransposedMatrix(_criticalSection, _sectionIndex) + _inputMatrix(_dstRow, _dstColumn) * LeftMatrix(_criticalSection, _innerIndex)
                        End If
                    Next
                Next
            End If
        Next

        If RowVector(0) < 1 Then
            _chartTitle = Labels(30)
            Exit Sub
        End If
        ' Each column j already holds (A x) at j, with x as row k of LeftMatrix and A as
        ' _inputMatrix, so column 0 becomes -1/2 x' A x. For example, one active section with A =
        ' 2 and x = 3 gives 6 in column 1 and -9 in column 0.
        For _criticalSection = 1 To TotalRows
            For _innerIndex = 1 To SectionCount
                If _activeFlags(_innerIndex) = 1 Then
                    TransposedMatrix(_criticalSection, 0) = TransposedMatrix(_criticalSection, 0) - TransposedMatrix(_criticalSection, _innerIndex) * LeftMatrix(_criticalSection, _innerIndex) / 2.0
                End If
            Next
        Next
        ' This call is reached only when both RowVector(0) checks have passed.
        BuildTransitionCounts()
    End Sub

End Class
End Namespace
