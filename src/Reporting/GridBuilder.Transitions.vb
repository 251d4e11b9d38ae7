' Assigns each data row to one of TotalRows groups by scoring it against per-group coefficient
' rows, then counts actual group against chosen group in a table with totals.
' BuildTransitionCounts walks the row records by the shared index _currentRow2; ProcessSegment
' reads that row's values into the shared _valueTypes and _valueObjects buffers and runs Decode,
' which leaves the winning group in _bestEndIndex for the caller to store and count. ResolveStatus
' reads one record and sets a status code from which of its values are missing.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    ''' <summary>
    ''' Rows index the actual group and columns the chosen group; row 0 and column 0 hold totals,
    ''' and cell (0,0) holds the grand total.
    ''' </summary>
    Private CodeTable(,) As Integer
    Private _recordGroup As Integer
    Private _currentRow2 As Integer
    Private _bestIndex As Integer
    Private _bestEndIndex As Integer
    Private _dataSetIndex As Integer
    Private _recordFlag As Integer
    Private _activeCount As Integer
    Private _dataRecords() As PrintRecords.RowInfo
    Private _rowCount As Integer
    Private _mode As Integer
    Private _pivotValues() As Double
    Private _expSum As Double
    Private _predictorIndex As Integer
    Private _currentRow As Integer
    Private _valueTypes() As DataTypes.ValueType
    Private _valueObjects() As Object
    Private _predictorMissing As Integer
    Private _predictorValue As Double
    Private _factorSource As Object
    Private _factorScore As Double
    ''' <summary>
    ''' Per-group scores from Decode, indexed 1 to TotalRows; after Decode, slot 0 holds the highest
    ''' score.
    ''' </summary>
    Private _factorWeights() As Double
    Private _factorList() As Factors.FactorType

    Private Sub BuildTransitionCounts()

        NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(90))

        ' ReDim runs before the empty-sample exit, so a stale table is cleared even when nothing
        ' is counted.
        ReDim CodeTable(TotalRows, TotalRows)

        If _sampleCount2 = 0 Then Exit Sub

        For _currentRow2 = 1 To _rowCount

            ' Only rows whose flag is not 1 or -1 are scored and get a BestGroup.
            If Math.Abs(_dataRecords(_currentRow2).RecordFlag) <> 1 Then

                ProcessSegment()

                If _dataRecords(_currentRow2).RecordFlag = 0 Then
                    _recordGroup = _dataRecords(_currentRow2).RecordGroup
                    ' A group of 0 or above TotalRows is not counted. Example: actual group 2,
                    ' chosen group 3 adds one to cells (2,3), (0,3), (2,0) and (0,0).
                    If _recordGroup <> 0 And _recordGroup <= TotalRows Then
                        CodeTable(_recordGroup, _bestEndIndex) = CodeTable(_recordGroup, _bestEndIndex) + 1
                        CodeTable(0, _bestEndIndex) = CodeTable(0, _bestEndIndex) + 1
                        CodeTable(_recordGroup, 0) = CodeTable(_recordGroup, 0) + 1
                        CodeTable(0, 0) = CodeTable(0, 0) + 1
                    End If
                End If

            End If

        Next _currentRow2

    End Sub


    Private Sub ProcessSegment()

        CellWriter.ReadRecord(_dataRecords(_currentRow2).RowNumber, _dataSetIndex, _valueTypes, _valueObjects, _recordFlag)

        Decode()

        _dataRecords(_currentRow2).BestGroup = _bestEndIndex

    End Sub


    Private Sub Decode()

        _factorWeights(0) = 0.0#

        ' In mode 1 each score is an intercept plus a weighted sum of the active factors' values,
        ' with no prior term or normalising.
        If _mode = 1 Then

            For _sectionIndex = 1 To TotalRows

                _factorWeights(_sectionIndex) = ShiftCoefficients(_sectionIndex, 0)

                For _innerIndex = 1 To SectionCount

                    If _activeFlags(_innerIndex) = 1 Then
                        _factorWeights(_sectionIndex) = _factorWeights(_sectionIndex) + _valueObjects(_factors(_innerIndex).Var.VarNo) * ShiftCoefficients(_sectionIndex, _innerIndex)
                    End If

                Next _innerIndex

            Next _sectionIndex

        Else

            _activeCount = 0

            For _sectionIndex = 1 To TotalRows

                _factorWeights(_sectionIndex) = TransposedMatrix(_sectionIndex, 0)

                For _innerIndex = 1 To SectionCount

                    If _activeFlags(_innerIndex) = 1 Then
                        _activeCount = _activeCount + 1
                        _predictorValue = _valueObjects(_factors(_innerIndex).Var.VarNo)
                        _factorWeights(_sectionIndex) = _factorWeights(_sectionIndex) + _valueObjects(_factors(_innerIndex).Var.VarNo) * TransposedMatrix(_sectionIndex, _innerIndex)
                    End If

                Next _innerIndex

            Next _sectionIndex

            _bestIndex = 1

            For _sectionIndex = 1 To TotalRows

                ' Adds the log of each group's pivot value to its score, then tracks the top score
                ' so the exponentials below stay at most 1.
                _factorWeights(_sectionIndex) = _factorWeights(_sectionIndex) + Math.Log(_pivotValues(_sectionIndex))

                If _factorWeights(_sectionIndex) > _factorWeights(_bestIndex) Then
                    _bestIndex = _sectionIndex
                End If

            Next _sectionIndex

            _factorScore = _factorWeights(_bestIndex)

            _expSum = 0.0#

            For _sectionIndex = 1 To TotalRows
                ' Subtracting the top score keeps Math.Exp from overflowing. Example: scores 1 and
                ' 3 become 0.135 and 1, sum 1.135, giving weights 0.119 and 0.881.
                _expSum += Math.Exp(_factorWeights(_sectionIndex) - _factorScore)
            Next _sectionIndex

            For _sectionIndex = 1 To TotalRows
                _factorWeights(_sectionIndex) = Math.Exp(_factorWeights(_sectionIndex) - _factorScore) / _expSum
            Next _sectionIndex

        End If

        _factorWeights(0) = _factorWeights(1)
        _bestEndIndex = 1

        ' The strict less-than keeps the lowest index on ties. Normalising does not change the
        ' order, so in the second branch this picks the same group as _bestIndex.
        For _sectionIndex = 2 To TotalRows

            If _factorWeights(0) < _factorWeights(_sectionIndex) Then
                _factorWeights(0) = _factorWeights(_sectionIndex)
                _bestEndIndex = _sectionIndex
            End If

        Next _sectionIndex

    End Sub


    Private Sub ResolveStatus()

        CellWriter.ReadRecord(_criticalSection, _dataSetIndex, _valueTypes, _valueObjects, _recordFlag)

        ' A flag of 0 is kept as read. Otherwise it becomes 0 when nothing is missing, 1 when only
        ' a predictor is missing, 2 when only the target is missing, and -1 when both are missing.
        If _recordFlag <> 0 Then

            _predictorMissing = 0

            For _predictorIndex = 1 To SectionCount

                If _valueTypes(_predictorIndex).IsMissing Then
                    _predictorMissing = 1
                    Exit For
                End If

            Next _predictorIndex

            If _valueTypes(_dataSetIndex).IsMissing = 0 Then

                If _predictorMissing = 0 Then
                    _recordFlag = 0
                Else
                    _recordFlag = 1
                End If

            ElseIf _predictorMissing = 0 Then
                _recordFlag = 2
            Else
                _recordFlag = -1
            End If

        End If

        ' The factor score is computed only when the target value is present; otherwise the group
        ' is reset to 0.
        If _valueTypes(_dataSetIndex).IsMissing = 0 Then
            _factorSource = _valueObjects(_factorList(1).Var.VarNo)
            ComputeFactorScore()
        Else
            _recordGroup = 0
        End If

    End Sub

End Class
End Namespace
