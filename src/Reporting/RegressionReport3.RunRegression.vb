' Computes correlation matrices for a regression from the selected data rows. RunRegression reads
' every allowed, successfully read row twice. The first pass sums three groups of columns (terms,
' responses and predictor columns, picked through _variableIndexes, _responseIndexes and
' _groupIndexes) to get their means. The second pass adds up centered cross products within and
' between the groups. These sums are then turned into correlations in place, and row 0 of each
' square matrix holds the square roots of its diagonal. _stateFlag becomes -1 only when all of
' this finishes; too few rows or a near-constant column leave it at 0.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport3

#Region " Regression "

        Private Sub RunRegression()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(4))
            ' The flag is cleared first so that every early exit below leaves the results marked
            ' as not ready.
            _stateFlag = 0
            ' Every accumulator is reallocated on each call so it starts from zeros, which the
            ' running sums below rely on. Arrays are sized count+1 and used from index 1; row 0 of
            ' the square matrices is later reused for square roots.
            _xtx = New Double(_termCount, _termCount) {}
            _xty = New Double(_termCount, _varCount) {}
            _yty = New Double(_varCount, _varCount) {}
            _xRow = New Double(_termCount) {}
            _yRow = New Double(_varCount) {}
            _sumOfX = New Double(_termCount) {}
            _sumOfY = New Double(_varCount) {}
            _sumOfZ = New Double(_predictorCount) {}
            _zCross = New Double(_termCount, _predictorCount) {}
            _zVector = New Double(_predictorCount) {}
            _xyCross = New Double(_varCount, _predictorCount) {}
            _covariance = New Double(_predictorCount, _predictorCount) {}
            _scatterMatrix = New Double(_termCount, _termCount) {}
            _pivotOrder = New Integer(_termCount) {}
            _decompL = New Double(_termCount, _termCount) {}
            _decompR = New Double(_termCount, _termCount) {}
            _rowCounter = 0
            _sampleValues = New Object(_sampleCount) {}
            _validCount = 0

            'Sums of the variables over the selected rows
            For _sampleIndex = _firstSample To _lastSample
                ' On every 100th row index, pending UI events are allowed to run and the current
                ' row index is appended to the notes box as a progress trace.
                If _sampleIndex Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_sampleIndex))
                End If
                ' Rows rejected by the filter, or whose record read returns a nonzero status, are
                ' skipped here and in the second pass alike. This keeps _validCount equal to the
                ' number of rows the means are divided by.
                If FilterEngine.IsRowAllowed(_sampleIndex) Then
                    CellWriter.ReadRecord(_sampleIndex, _variableCount, _valueCells, _sampleValues, _statusCode)
                    If _statusCode = 0 Then
                        _validCount += 1
                        For _rowCursor = 1 To _termCount
                            _sumOfX(_rowCursor) = _sumOfX(_rowCursor) + _sampleValues(_variableIndexes(_rowCursor))
                        Next
                        For _rowCursor = 1 To _varCount
                            _sumOfY(_rowCursor) = _sumOfY(_rowCursor) + _sampleValues(_responseIndexes(_rowCursor))
                        Next
                        For _rowCursor = 1 To _predictorCount
                            _sumOfZ(_rowCursor) = _sumOfZ(_rowCursor) + _sampleValues(_groupIndexes(_rowCursor))
                        Next
                    End If
                End If
            Next

            ' At least five usable rows are required. With fewer, nothing more is computed, no
            ' message is shown, and _stateFlag stays 0.
            If _validCount >= 5 Then
                'Means
                For _rowCursor = 1 To _varCount
                    ' The sums become means in place, so from here on _sumOfX, _sumOfY and _sumOfZ
                    ' hold means.
                    _sumOfY(_rowCursor) = _sumOfY(_rowCursor) / _validCount
                Next
                For _rowCursor = 1 To _termCount
                    _sumOfX(_rowCursor) = _sumOfX(_rowCursor) / _validCount
                Next
                For _rowCursor = 1 To _predictorCount
                    _sumOfZ(_rowCursor) = _sumOfZ(_rowCursor) / _validCount
                Next
                ProgressReporter.DoEvents()

                'Centered cross products
                For _sampleIndex = _firstSample To _lastSample
                    If _sampleIndex Mod 100 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_sampleIndex))
                    End If
                    If FilterEngine.IsRowAllowed(_sampleIndex) Then
                        CellWriter.ReadRecord(_sampleIndex, _variableCount, _valueCells, _sampleValues, _statusCode)
                        If _statusCode = 0 Then
                            For _rowCursor = 1 To _termCount
                                _xRow(_rowCursor) = _sampleValues(_variableIndexes(_rowCursor)) - _sumOfX(_rowCursor)
                            Next
                            For _rowCursor = 1 To _varCount
                                _yRow(_rowCursor) = _sampleValues(_responseIndexes(_rowCursor)) - _sumOfY(_rowCursor)
                            Next
                            For _rowCursor = 1 To _predictorCount
                                _zVector(_rowCursor) = _sampleValues(_groupIndexes(_rowCursor)) - _sumOfZ(_rowCursor)
                            Next
                            ' For the three within-group matrices (_covariance, _xtx, _yty), only
                            ' the upper triangle (column >= row) is accumulated; the lower halves
                            ' are filled by mirroring when correlations are formed. The
                            ' between-group matrices _zCross, _xyCross and _xty are accumulated as
                            ' full rectangles.
                            For _rowCursor = 1 To _predictorCount
                                For _colIndex = _rowCursor To _predictorCount
                                    _covariance(_rowCursor, _colIndex) = _covariance(_rowCursor, _colIndex) + _zVector(_rowCursor) * _zVector(_colIndex)
                                Next
                            Next
                            For _rowCursor = 1 To _termCount
                                For _colIndex = 1 To _predictorCount
                                    _zCross(_rowCursor, _colIndex) = _zCross(_rowCursor, _colIndex) + _xRow(_rowCursor) * _zVector(_colIndex)
                                Next
                            Next
                            For _rowCursor = 1 To _varCount
                                For _colIndex = 1 To _predictorCount
                                    _xyCross(_rowCursor, _colIndex) = _xyCross(_rowCursor, _colIndex) + _yRow(_rowCursor) * _zVector(_colIndex)
                                Next
                            Next
                            For _rowCursor = 1 To _termCount
                                For _colIndex = _rowCursor To _termCount
                                    _xtx(_rowCursor, _colIndex) = _xtx(_rowCursor, _colIndex) + _xRow(_rowCursor) * _xRow(_colIndex)
                                Next
                            Next
                            For _rowCursor = 1 To _termCount
                                For _colIndex = 1 To _varCount
                                    _xty(_rowCursor, _colIndex) = _xty(_rowCursor, _colIndex) + _xRow(_rowCursor) * _yRow(_colIndex)
                                Next
                            Next
                            For _rowCursor = 1 To _varCount
                                For _colIndex = _rowCursor To _varCount
                                    _yty(_rowCursor, _colIndex) = _yty(_rowCursor, _colIndex) + _yRow(_rowCursor) * _yRow(_colIndex)
                                Next
                            Next
                        End If
                    End If
                Next
                ProgressReporter.DoEvents()

                'Standard deviations
                For _rowCursor = 1 To _predictorCount
                    ' A sum of squared deviations below ReportSettings.Epsilon means the column is
                    ' effectively constant, and dividing by its root would fail. The user sees the
                    ' column name followed by _messages(3), and the method returns with _stateFlag
                    ' still 0.
                    If _covariance(_rowCursor, _rowCursor) < ReportSettings.Epsilon Then
                        MsgBox(_variableNames(_groupIndexes(_rowCursor)) & _messages(3), MsgBoxStyle.OkOnly)
                        Return
                    End If
                    ' Row 0, which the accumulation never uses, stores the root of each diagonal
                    ' sum of squares. These roots are not divided by the row count, but that
                    ' factor cancels in the correlation ratio.
                    _covariance(0, _rowCursor) = Math.Sqrt(_covariance(_rowCursor, _rowCursor))
                Next
                For _rowCursor = 1 To _termCount
                    If _xtx(_rowCursor, _rowCursor) < ReportSettings.Epsilon Then
                        MsgBox(_variableNames(_variableIndexes(_rowCursor)) & _messages(3), MsgBoxStyle.OkOnly)
                        Return
                    End If
                    _xtx(0, _rowCursor) = Math.Sqrt(_xtx(_rowCursor, _rowCursor))
                Next
                For _rowCursor = 1 To _varCount
                    If _yty(_rowCursor, _rowCursor) < ReportSettings.Epsilon Then
                        MsgBox(_variableNames(_responseIndexes(_rowCursor)) & _messages(3), MsgBoxStyle.OkOnly)
                        Return
                    End If
                    _yty(0, _rowCursor) = Math.Sqrt(_yty(_rowCursor, _rowCursor))
                Next

                'Correlations
                For _rowCursor = 1 To _predictorCount
                    For _colIndex = _rowCursor To _predictorCount
                        ' Correlation = cross product / (root of SS for the row * root of SS for
                        ' the column). For example, sums of squares 4 and 9 with a cross product
                        ' of 3 give 3 / (2 * 3) = 0.5, and every diagonal cell becomes 1. The
                        ' value is copied to the mirrored cell so the matrix is symmetric.
                        _covariance(_rowCursor, _colIndex) = _covariance(_rowCursor, _colIndex) / (_covariance(0, _rowCursor) * _covariance(0, _colIndex))
                        _covariance(_colIndex, _rowCursor) = _covariance(_rowCursor, _colIndex)
                    Next
                Next
                For _rowCursor = 1 To _varCount
                    For _colIndex = _rowCursor To _varCount
                        _yty(_rowCursor, _colIndex) = _yty(_rowCursor, _colIndex) / (_yty(0, _rowCursor) * _yty(0, _colIndex))
                        _yty(_colIndex, _rowCursor) = _yty(_rowCursor, _colIndex)
                    Next
                Next
                For _rowCursor = 1 To _termCount
                    For _colIndex = _rowCursor To _termCount
                        _xtx(_rowCursor, _colIndex) = _xtx(_rowCursor, _colIndex) / (_xtx(0, _rowCursor) * _xtx(0, _colIndex))
                        _xtx(_colIndex, _rowCursor) = _xtx(_rowCursor, _colIndex)
                    Next
                Next
                ' The between-group products use the roots stored in row 0 of two different
                ' matrices. Those roots are still intact because the in-place loops above start at
                ' index 1.
                For _rowCursor = 1 To _termCount
                    For _colIndex = 1 To _varCount
                        _xty(_rowCursor, _colIndex) = _xty(_rowCursor, _colIndex) / (_xtx(0, _rowCursor) * _yty(0, _colIndex))
                    Next
                Next
                For _rowCursor = 1 To _termCount
                    For _colIndex = 1 To _predictorCount
                        _zCross(_rowCursor, _colIndex) = _zCross(_rowCursor, _colIndex) / (_xtx(0, _rowCursor) * _covariance(0, _colIndex))
                    Next
                Next
                For _rowCursor = 1 To _varCount
                    For _colIndex = 1 To _predictorCount
                        _xyCross(_rowCursor, _colIndex) = _xyCross(_rowCursor, _colIndex) / (_yty(0, _rowCursor) * _covariance(0, _colIndex))
                    Next
                Next
                ' This point is reached only after every diagonal has passed the Epsilon check; -1
                ' marks all six matrices as holding correlations.
                _stateFlag = -1
            End If
        End Sub

#End Region

    End Class
End Namespace
