Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8
    Private _labelValues As Object()

#Region "ComputationCode"
#Region "ComputationEngine"
    'This subroutine performs the computations.
    Private Sub AccumulateRows()
        _regression.Warning = ""

        'Dimension matrix and initialize summation arrays
        ReDim _labelValues(_regression.MaxColUsed)
        ReDim _regression.RowUsed(_regression.Nrows)
        For _rowIndex2 = 1 To _regression.NV
            ' Extreme start values let the first complete row replace both limits; only variables
            ' 1 and 2 are updated below.
            _regression.Min(_rowIndex2) = 1.7E+308
            _regression.Max(_rowIndex2) = -1.7E+308
        Next
        _regression.NRowsUsed = 0
        _regression.NPredOnly = 0
        _regression.NRowsEst = 0
        _regression.NumFMiss = 0
        _regression.NumXMiss = 0
        _regression.N = 0#
        _regression.SumWeights = 0#
        ReDim _rowValues(2)
        _centerFlag = 1
        ReDim _plotPoints(_regression.Nrows)
        ReDim _regression.RowComplete(_regression.Nrows)
        For _rowIndex = 1 To _regression.Nrows
            'Update percentage information box
            Call NoteWriter.AppendText(500, _rowIndex, _panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_rowIndex))

            'Find next row in which required values are present
            If FilterEngine.IsRowAllowed(_rowIndex) Then
                Call RegressionMethods.ReadCaseValues((_rowIndex), _regression.NInV, _regression.Vt, _labelValues, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _currentRow.Xval, _currentRow.Yval, _currentRow.Fval, _currentRow.Wval, _rowValues)


                'Check X missing value indicator, the "missing" row
                '   is not counted as an excluded row, hence this check
                '   is done here and not with the row count
                If _currentRow.Xval = -1.7E+308 Then
                    ' A row missing both X and Y is counted here but never enters RowUsed.
                    _regression.NumXMiss = _regression.NumXMiss + 1

                    'Check Y missing value indicator, when Y is present
                    '   the row is still counted as an excluded row
                    If _currentRow.Yval <> -1.7E+308 Then
                        _regression.NRowsUsed = _regression.NRowsUsed + 1
                        _regression.RowUsed(_regression.NRowsUsed) = _rowIndex
                        _regression.RowComplete(_regression.NRowsUsed) = 0
                    End If
                Else

                    'Increment number of rows and count the row
                    _regression.NRowsUsed = _regression.NRowsUsed + 1
                    _regression.RowComplete(_regression.NRowsUsed) = 0
                    _regression.RowUsed(_regression.NRowsUsed) = _rowIndex

                    'Check Y missing value indicator
                    If _currentRow.Yval = -1.7E+308 Then
                        'Yvalue was missing
                        _regression.NPredOnly = _regression.NPredOnly + 1
                    Else
                        'Check for F variable missing or less than or equal to zero
                        If _currentRow.Fval <= 0.0# Or _currentRow.Wval <= 0.0# Then
                            'Missing value for F or weight, row is not used
                            _regression.NumFMiss = _regression.NumFMiss + 1
                        Else
                            'Row is complete
                            _regression.RowComplete(_regression.NRowsUsed) = 1

                            'Count the row
                            _regression.NRowsEst = _regression.NRowsEst + 1

                            ' Plot points start at index 1, so element 0 stays unused.
                            With _plotPoints(_regression.NRowsEst)
                                .Text = _rowIndex.ToString
                                .X = _currentRow.Xval
                                .Y = _currentRow.Yval
                                .F = _currentRow.Fval
                                .W = _currentRow.Wval
                                .Row = _rowIndex
                                .Group = 1
                            End With

                            'Compute adjusted frequency WT, the adjusted frequency includes
                            '   the weight.
                            _rowWeight = _currentRow.Wval * _currentRow.Fval

                            'Accumulate summations
                            _regression.XX(0, 0) = _regression.XX(0, 0) + _rowWeight
                            _regression.XX(0, 1) = _regression.XX(0, 1) + _rowWeight * _currentRow.Xval
                            _regression.XX(0, 2) = _regression.XX(0, 2) + _rowWeight * _currentRow.Yval
                            _regression.XX(1, 1) = _regression.XX(1, 1) + _rowWeight * _currentRow.Xval * _currentRow.Xval
                            _regression.XX(1, 2) = _regression.XX(1, 2) + _rowWeight * _currentRow.Xval * _currentRow.Yval
                            _regression.XX(2, 2) = _regression.XX(2, 2) + _rowWeight * _currentRow.Yval * _currentRow.Yval
                            ' N adds only frequencies while SumWeights adds weight times
                            ' frequency, so the two differ whenever a weight is not 1.
                            _regression.N = _regression.N + _currentRow.Fval
                            _previousSumWeights = _regression.SumWeights
                            _regression.SumWeights = _regression.SumWeights + _rowWeight
                            For _rowIndex2 = 1 To 2
                                If _rowValues(_rowIndex2) < _regression.Min(_rowIndex2) Then _
                                    _regression.Min(_rowIndex2) = _rowValues(_rowIndex2)
                                If _rowValues(_rowIndex2) > _regression.Max(_rowIndex2) Then _
                                    _regression.Max(_rowIndex2) = _rowValues(_rowIndex2)
                                If _centerFlag = 0 Then
                                    'Constant independent variable for summation
                                    _meanDelta = _rowWeight * (_rowValues(_rowIndex2) - _regression.Mean(_rowIndex2)) / _regression.SumWeights
                                    ' Weighted running update of centered sums. Example with
                                    ' weights 1: values 2 then 4 give mean 3 and AX(2) +=
                                    ' 1*(4-2)*(4-2)/2... i.e. 1*1*(4-2) = 2, matching
                                    ' (2-3)^2+(4-3)^2.
                                    _weightedDelta = _previousSumWeights * _meanDelta

                                    'Square T value  starting with square of this independent variable
                                    For _crossIndex = _rowIndex2 To 2
                                        ' Index is the sum of the two variable numbers: 1+1 gives
                                        ' AX(2), 1+2 gives AX(3), 2+2 gives AX(4).
                                        _sumIndex = _rowIndex2 + _crossIndex
                                        'Square T value is added the new left side quantity
                                        _regression.AX(_sumIndex) = _regression.AX(_sumIndex) + _weightedDelta * (_rowValues(_crossIndex) - _regression.Mean(_crossIndex))
                                    Next _crossIndex
                                Else
                                    'Constant independent variable for summation
                                    _meanDelta = _rowWeight * (_rowValues(_rowIndex2) - _regression.Mean(_rowIndex2)) / _regression.SumWeights
                                End If
                                'Accumulate X means 
                                _regression.Mean(_rowIndex2) = _regression.Mean(_rowIndex2) + _meanDelta
                            Next _rowIndex2
                            _centerFlag = 0
                        End If
                    End If
                End If
            End If
        Next _rowIndex
        'Reduce size of array to info rows used
        ReDim Preserve _plotPoints(_regression.NRowsEst)

        'Compute SST2 and test that positive
        If _regression.AX(2) < ReportSettings.Epsilon Then
            _regression.FormError = StringTable.GetString(952927)
            Exit Sub
        End If
        If _regression.AX(4) < ReportSettings.Epsilon Then
            _regression.FormError = StringTable.GetString(953026)
            Exit Sub
        End If

        'Symmetric XX matrix
        _regression.XX(1, 0) = _regression.XX(0, 1)
        _regression.XX(2, 0) = _regression.XX(0, 2)
        _regression.XX(2, 1) = _regression.XX(1, 2)

        'Shrink arrays used to info rows only
        If _regression.NRowsUsed > 0 Then _
            ReDim Preserve _regression.RowUsed(_regression.NRowsUsed)

        'Some degrees of freedom numbers
        _regression.df = _regression.N + _regression.NoInt - 2
        _regression.DFT = _regression.df + 1
    End Sub
#End Region
#End Region

End Class
End Namespace
