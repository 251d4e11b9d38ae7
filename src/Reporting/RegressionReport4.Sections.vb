Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4

    ''' <summary>
    ''' Reads the rows into the sums of the simple regression (means, centered sums of squares and
    ''' cross products, plot points, row counts), as its twin ReportBuilder8 does (AccumulateRows).
    ''' </summary>
    Private Sub InitializeRegressionData()
        _regression.Warning = ""

        'Initialize summation arrays
        ReDim RowLabelsData(_regression.MaxColUsed)
        ReDim _regression.RowUsed(_regression.Nrows)
        For VariableIndex = 1 To _regression.NV
            ' Extreme start values let the first complete row replace both limits; only variables
            ' 1 and 2 are updated below.
            _regression.Min(VariableIndex) = 1.7E+308
            _regression.Max(VariableIndex) = -1.7E+308
        Next
        _regression.NRowsUsed = 0
        _regression.NPredOnly = 0
        _regression.NRowsEst = 0
        _regression.NumFMiss = 0
        _regression.NumXMiss = 0
        _regression.SampleSize = 0#
        _regression.SumWeights = 0#
        ReDim PredictorValues(2)
        FirstRowFlag = 1
        ReDim PlotPoints(_regression.Nrows)
        ReDim _regression.RowComplete(_regression.Nrows)
        For CurrentRowIndex = 1 To _regression.Nrows
            'Update percentage information box
            Call NoteWriter.AppendText(500, CurrentRowIndex, OwnerPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRowIndex))

            'Find next row in which required values are present
            If FilterEngine.IsRowAllowed(CurrentRowIndex) Then
                Call RegressionMethods.ReadCaseValues((CurrentRowIndex), _regression.NInV, _regression.Vt, RowLabelsData, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, CurrentRow.Xval, CurrentRow.Yval, CurrentRow.Fval, CurrentRow.Wval, PredictorValues)


                'Check X missing value indicator, the "missing" row
                '   is not counted as an excluded row, hence this check
                '   is done here and not with the row count
                If CurrentRow.Xval = -1.7E+308 Then
                    ' A row missing both X and Y is counted here but never enters RowUsed.
                    _regression.NumXMiss = _regression.NumXMiss + 1

                    'Check Y missing value indicator, when Y is present
                    '   the row is still counted as an excluded row
                    If CurrentRow.Yval <> -1.7E+308 Then
                        _regression.NRowsUsed = _regression.NRowsUsed + 1
                        _regression.RowUsed(_regression.NRowsUsed) = CurrentRowIndex
                        _regression.RowComplete(_regression.NRowsUsed) = 0
                    End If
                Else

                    'Increment number of rows and count the row
                    _regression.NRowsUsed = _regression.NRowsUsed + 1
                    _regression.RowComplete(_regression.NRowsUsed) = 0
                    _regression.RowUsed(_regression.NRowsUsed) = CurrentRowIndex

                    'Check Y missing value indicator
                    If CurrentRow.Yval = -1.7E+308 Then
                        'Yvalue was missing
                        _regression.NPredOnly = _regression.NPredOnly + 1
                    Else
                        'Check for F variable missing or less than or equal to zero
                        If CurrentRow.Fval <= 0.0# Or CurrentRow.Wval <= 0.0# Then
                            'Missing value for F or weight, row is not used
                            _regression.NumFMiss = _regression.NumFMiss + 1
                        Else
                            'Row is complete
                            _regression.RowComplete(_regression.NRowsUsed) = 1

                            'Count the row
                            _regression.NRowsEst = _regression.NRowsEst + 1

                            ' Plot points start at index 1, so element 0 stays unused.
                            With PlotPoints(_regression.NRowsEst)
                                .Text = CurrentRowIndex.ToString
                                .X = CurrentRow.Xval
                                .Y = CurrentRow.Yval
                                .F = CurrentRow.Fval
                                .W = CurrentRow.Wval
                                .Row = CurrentRowIndex
                                .Group = 1
                            End With

                            'Compute adjusted frequency WT, the adjusted frequency includes
                            '   the weight.
                            RowWeightProduct = CurrentRow.Wval * CurrentRow.Fval

                            'Accumulate summations
                            _regression.XX(0, 0) = _regression.XX(0, 0) + RowWeightProduct
                            _regression.XX(0, 1) = _regression.XX(0, 1) + RowWeightProduct * CurrentRow.Xval
                            _regression.XX(0, 2) = _regression.XX(0, 2) + RowWeightProduct * CurrentRow.Yval
                            _regression.XX(1, 1) = _regression.XX(1, 1) + RowWeightProduct * CurrentRow.Xval * CurrentRow.Xval
                            _regression.XX(1, 2) = _regression.XX(1, 2) + RowWeightProduct * CurrentRow.Xval * CurrentRow.Yval
                            _regression.XX(2, 2) = _regression.XX(2, 2) + RowWeightProduct * CurrentRow.Yval * CurrentRow.Yval
                            ' N adds only frequencies while SumWeights adds weight times
                            ' frequency, so the two differ whenever a weight is not 1.
                            _regression.SampleSize = _regression.SampleSize + CurrentRow.Fval
                            PreviousSumWeights = _regression.SumWeights
                            _regression.SumWeights = _regression.SumWeights + RowWeightProduct
                            For VariableIndex = 1 To 2
                                If PredictorValues(VariableIndex) < _regression.Min(VariableIndex) Then _
                                    _regression.Min(VariableIndex) = PredictorValues(VariableIndex)
                                If PredictorValues(VariableIndex) > _regression.Max(VariableIndex) Then _
                                    _regression.Max(VariableIndex) = PredictorValues(VariableIndex)
                                If FirstRowFlag = 0 Then
                                    'Constant independent variable for summation
                                    DeltaMean = RowWeightProduct * (PredictorValues(VariableIndex) - _regression.Mean(VariableIndex)) / _regression.SumWeights
                                    ' Weighted running update of centered sums. Example with
                                    ' weights 1: values 2 then 4 give mean 3 and AX(2) +=
                                    ' 1*(4-2)*(4-2)/2... i.e. 1*1*(4-2) = 2, matching
                                    ' (2-3)^2+(4-3)^2.
                                    ScaledDelta = PreviousSumWeights * DeltaMean

                                    'Square T value  starting with square of this independent variable
                                    For OutputLevel = VariableIndex To 2
                                        ' Index is the sum of the two variable numbers: 1+1 gives
                                        ' AX(2), 1+2 gives AX(3), 2+2 gives AX(4).
                                        PairIndex = VariableIndex + OutputLevel
                                        'Square T value is added the new left side quantity
                                        _regression.AX(PairIndex) = _regression.AX(PairIndex) + ScaledDelta * (PredictorValues(OutputLevel) - _regression.Mean(OutputLevel))
                                    Next OutputLevel
                                Else
                                    'Constant independent variable for summation
                                    DeltaMean = RowWeightProduct * (PredictorValues(VariableIndex) - _regression.Mean(VariableIndex)) / _regression.SumWeights
                                End If
                                'Accumulate X means 
                                _regression.Mean(VariableIndex) = _regression.Mean(VariableIndex) + DeltaMean
                            Next VariableIndex
                            FirstRowFlag = 0
                        End If
                    End If
                End If
            End If
        Next CurrentRowIndex
        'Reduce size of array to info rows used
        ReDim Preserve PlotPoints(_regression.NRowsEst)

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
        _regression.PureErrorDF = _regression.SampleSize + _regression.NoInt - 2
        _regression.DFT = _regression.PureErrorDF + 1
    End Sub

End Class
End Namespace
