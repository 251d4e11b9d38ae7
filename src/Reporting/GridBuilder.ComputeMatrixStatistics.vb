' Computes per-group case counts, group means and standard deviations, and the total and
' within-group cross-product matrices for the variables listed in _factors, then publishes the two
' matrices in Grid and GridCounts. A first pass over all records keeps those that pass
' FilterEngine and whose _recordFlag is not 1 or -1, and sums values by the group left in
' _recordGroup, with row 0 holding totals over all groups. Empty groups are then removed and the
' rest renumbered. A second pass rereads each kept flag-0 record to accumulate deviations, and the
' between-group part is finally subtracted from the total.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    Private Sub ComputeMatrixStatistics()

        NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(91))

        ' Index 0 of RowVector, LeftMatrix and MatrixC holds totals over all groups; indexes 1 to
        ' TotalRows hold each group, and variable columns run from 1 to SectionCount.
        RowVector = New Integer(TotalRows) {}
        LeftMatrix = New Double(TotalRows, SectionCount) {}
        _factorWeights = New Double(TotalRows) {}
        _factorMeans = New Double(TotalRows) {}
        MatrixC = New Double(TotalRows, SectionCount) {}

        ' The record loop runs from 1 to the count from CellWriter.GetCount, and _dataRecords is
        ' sized for that many kept records before being trimmed.
        _sortKey = CellWriter.GetCount()
        _spacing = 1
        _padding = _sortKey
        _valueObjects = New Object(ReportSettings.SheetColumnCount) {}
        _rowCount = 0
        _dataRecords = New PrintRecords.RowInfo(_padding) {}

        For _criticalSection = _spacing To _padding

            ' Every 1000 records the UI gets to pump events and the notes show the current record
            ' number.
            If (_criticalSection Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_criticalSection))
            End If

            If FilterEngine.IsRowAllowed(_criticalSection) Then
                ResolveStatus()

                ' Records flagged 1 or -1 are dropped entirely; any other flag is kept for the
                ' second pass, but only flag 0 adds to counts and sums.
                If Math.Abs(_recordFlag) <> 1 Then
                    _rowCount = _rowCount + 1
                    _dataRecords(_rowCount)._currentRow = _criticalSection
                    _dataRecords(_rowCount)._recordFlag = _recordFlag
                    _dataRecords(_rowCount)._recordGroup = _recordGroup

                    If _recordFlag = 0 Then
                        RowVector(_recordGroup) = RowVector(_recordGroup) + 1
                        RowVector(0) = RowVector(0) + 1

                        For _innerIndex = 1 To SectionCount
                            _factorError = _valueObjects(_factors(_innerIndex).Var.VarNo)
                            LeftMatrix(_recordGroup, _innerIndex) = LeftMatrix(_recordGroup, _innerIndex) + _factorError
                            LeftMatrix(0, _innerIndex) = LeftMatrix(0, _innerIndex) + _factorError
                        Next

                    End If

                End If

            End If

        Next

        ' Stopping with Labels(31) in _chartTitle when fewer records were kept than there are
        ' groups leaves all later matrices unset.
        If _rowCount < TotalRows Then
            _chartTitle = Labels(31)
            Return
        End If

        ReDim Preserve _dataRecords(_rowCount)

        ' Sums become means; a group with no cases keeps zeros rather than dividing by zero.
        For _sectionIndex = 0 To TotalRows

            If RowVector(_sectionIndex) > 0 Then

                For _innerIndex = 1 To SectionCount
                    LeftMatrix(_sectionIndex, _innerIndex) = LeftMatrix(_sectionIndex, _innerIndex) / RowVector(_sectionIndex)
                Next

            End If

        Next

        ' The loop bound is fixed at the starting group count, so the guard on TotalRows stops it
        ' once groups are removed, and decrementing _criticalSection rechecks the slot that just
        ' received the next group. For example, with groups 1 to 4 and group 2 empty, groups 3 and
        ' 4 become 2 and 3, TotalRows becomes 3, and slot 2 is tested again.
        Dim groupLimit As Short = CShort(TotalRows)

        For _criticalSection = 1 To groupLimit

            If _criticalSection <= TotalRows AndAlso RowVector(_criticalSection) = 0 Then

                For _currentRow2 = 1 To _rowCount

                    If _dataRecords(_currentRow2)._recordGroup > _criticalSection Then
                        _dataRecords(_currentRow2)._recordGroup = _dataRecords(_currentRow2)._recordGroup - 1
                    End If

                Next

                For _innerIndex = _criticalSection + 1 To TotalRows
                    _rightMargin = _innerIndex - 1
                    AltLabels(_rightMargin) = AltLabels(_innerIndex)
                    _legendObjects(1, _rightMargin) = _legendObjects(1, _innerIndex)
                    RowVector(_rightMargin) = RowVector(_innerIndex)

                    For _currentCol = 1 To SectionCount
                        LeftMatrix(_rightMargin, _currentCol) = LeftMatrix(_innerIndex, _currentCol)
                    Next

                Next

                TotalRows = TotalRows - 1
                _criticalSection = _criticalSection - 1
            End If

        Next

        ' Each cross-product matrix uses the storage size returned for SectionCount variables and
        ' is written only through MapToBlockIndex with the first index not below the second, so
        ' one triangle is stored.
        MatrixPrinter.MapToBlockIndexChecked(SectionCount, (SectionCount), _pageCount, _visibleCount)
        _barValues = New Double(SectionCount) {}
        _barSums = New Double(SectionCount) {}
        _capacityMatrix = New Double(_pageCount, _visibleCount) {}
        _matrixB = New Double(_pageCount, _visibleCount) {}
        _inputMatrix = New Double(_pageCount, _visibleCount) {}

        For _currentRow2 = 1 To _rowCount

            If _dataRecords(_currentRow2)._recordFlag = 0 Then
                ' Values are reread here because the first pass stored only record numbers, flags
                ' and groups.
                CellWriter.ReadRecord(_dataRecords(_currentRow2)._currentRow, _dataSetIndex, _valueTypes, _valueObjects, _recordFlag)

                For _sectionIndex = 1 To SectionCount
                    ' _barValues are deviations from the grand mean and _barSums deviations from
                    ' the record's own group mean.
                    _barValues(_sectionIndex) = CDbl(_valueObjects(_factors(_sectionIndex).Var.VarNo) - LeftMatrix(0, _sectionIndex))
                    _barSums(_sectionIndex) = CDbl(_valueObjects(_factors(_sectionIndex).Var.VarNo) - LeftMatrix(_dataRecords(_currentRow2)._recordGroup, _sectionIndex))
                Next

                For _sectionIndex = 1 To SectionCount
                    _meanWeight = _barValues(_sectionIndex)

                    For _topMargin = _sectionIndex To SectionCount
                        MatrixPrinter.MapToBlockIndex(_topMargin, _sectionIndex, _dstRow, _dstColumn)
                        ' Cross-products of grand-mean deviations build the total
                        ' sums-of-squares-and-products matrix.
                        _capacityMatrix(_dstRow, _dstColumn) = _capacityMatrix(_dstRow, _dstColumn) + _meanWeight * _barValues(_topMargin)
                    Next

                Next

                For _innerIndex = 1 To SectionCount
                    _cellValue = _barSums(_innerIndex) * _barSums(_innerIndex)
                    ' Group rows collect squared within-group deviations, while row 0 collects
                    ' squared deviations from the grand mean.
                    MatrixC(_dataRecords(_currentRow2)._recordGroup, _innerIndex) = MatrixC(_dataRecords(_currentRow2)._recordGroup, _innerIndex) + _cellValue
                    MatrixC(0, _innerIndex) = MatrixC(0, _innerIndex) + _barValues(_innerIndex) * _barValues(_innerIndex)
                Next

            End If

        Next

        For _sectionIndex = 0 To TotalRows
            ' Each sum of squares becomes a standard deviation with an n - 1 divisor; for example
            ' n = 5 and a sum of 16 give 2, and an n of 0 or 1 gives 0.
            _printScale = RowVector(_sectionIndex) - 1.0R

            If _printScale > 0.0R Then

                For _innerIndex = 1 To SectionCount
                    MatrixC(_sectionIndex, _innerIndex) = Math.Sqrt(MatrixC(_sectionIndex, _innerIndex) / _printScale)
                Next

            Else

                For _innerIndex = 1 To SectionCount
                    MatrixC(_sectionIndex, _innerIndex) = 0.0R
                Next

            End If

        Next

        _groupDf = TotalRows - 1
        ' Removing empty groups above leaves the last group with a nonzero count, as long as one
        ' group remains.
        _lastGroupReciprocal = 1.0R / RowVector(TotalRows)
        _rotatedMatrix = New Double(TotalRows, SectionCount) {}

        For _sectionIndex = 1 To _groupDf

            For _innerIndex = 1 To SectionCount
                ' Each of the first TotalRows - 1 groups gets n times its mean deviation; the last
                ' group's term is minus their sum because all groups' terms add to zero, which is
                ' why it enters only through 1 / n of the last group.
                _rotatedMatrix(_sectionIndex, _innerIndex) = RowVector(_sectionIndex) * (LeftMatrix(_sectionIndex, _innerIndex) - LeftMatrix(0, _innerIndex))
            Next

        Next

        _demands = New Double(SectionCount) {}
        ' ErrorDf is N minus the number of groups; for example, N = 30 with 3 groups gives 27.
        CaseCount = RowVector(0)
        HypothesisDf = _groupDf
        ErrorDf = CaseCount - HypothesisDf - 1.0R

        For _sectionIndex = 1 To SectionCount
            MatrixPrinter.MapToBlockIndex(_sectionIndex, (_sectionIndex), _rowIndex, _columnIndex)
            _demands(_sectionIndex) = _capacityMatrix(_rowIndex, _columnIndex)

            For _currentCol = 1 To SectionCount

                If _currentCol >= _sectionIndex Then
                    SecondNorm = 0.0R

                    For _innerIndex = 1 To _groupDf

                        For _criticalSection = 1 To _groupDf
                            _factorBias = _lastGroupReciprocal

                            If _innerIndex = _criticalSection Then
                                _factorBias = _factorBias + 1.0R / RowVector(_innerIndex)
                            End If

                            ' SecondNorm sums d_i times d_k times (1/n_last, plus 1/n_i when i =
                            ' k), which equals the sum over all groups of n times products of
                            ' group-mean deviations, the between-group cross-product.
                            SecondNorm = SecondNorm + _rotatedMatrix(_innerIndex, _sectionIndex) * _rotatedMatrix(_criticalSection, _currentCol) * _factorBias
                        Next

                    Next

                    MatrixPrinter.MapToBlockIndex(_sectionIndex, _currentCol, _fillCount, _lineCount)
                    ' Total minus between leaves the within-group (error) cross-product matrix.
                    _matrixB(_fillCount, _lineCount) = _capacityMatrix(_fillCount, _lineCount) - SecondNorm

                    ' N greater than the group count keeps ErrorDf positive before dividing,
                    ' giving the error covariance.
                    If RowVector(0) > TotalRows Then
                        _inputMatrix(_fillCount, _lineCount) = _matrixB(_fillCount, _lineCount) / ErrorDf
                    End If

                End If

            Next

        Next

        ReportSettings.Epsilon = ReportSettings.Epsilon
        ' Grid receives the total cross-products and GridCounts the within-group ones, both in the
        ' same packed layout with index 0 left at zero.
        Grid = New Double(_pageCount, _visibleCount) {}
        GridCounts = New Double(_pageCount, _visibleCount) {}

        For _sectionIndex = 1 To _pageCount

            For _innerIndex = 1 To _visibleCount
                Grid(_sectionIndex, _innerIndex) = _capacityMatrix(_sectionIndex, _innerIndex)
                GridCounts(_sectionIndex, _innerIndex) = _matrixB(_sectionIndex, _innerIndex)
            Next

        Next

    End Sub

End Class

End Namespace
