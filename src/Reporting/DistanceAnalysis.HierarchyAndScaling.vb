' Fits nondecreasing values to an ordered list of configuration values and minimises a stress
' ratio over point coordinates. ComputeNorms refreshes the distances, calls BuildHierarchy to fit
' _clusterHeights to _rowWeights by pooling adjacent blocks, and sums the residual and total
' squares. InitializeScaling turns those sums into a gradient in _gradientMatrix, and
' RunIterativeScaling searches along it by halving or doubling the step, rolling back through
' RestoreOriginalMatrix when it gives up. InitializeScaling needs a ComputeNorms pass for the
' current coordinates first. All state, loop counters included, lives in shared fields.
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis
#Region " Variables "

    ''' <summary>
    ''' During BuildHierarchy, a block's first cell in _clusterHeights holds the block's sum of
    ''' _rowWeights and its last cell holds the block length (when that is over 1); afterwards every
    ''' cell holds its block mean.
    ''' </summary>
    Private _clusterHeights(), _candidateHeight As Double, _currentHeight As _
            Double, _mergeHeight As Double, _minValue As Double

    Private _rowCursor As Integer, _pairRowIndices() As Integer, _convergedFlag As Integer,  _
            _columnCursor As Integer

    Private _pairColumnIndices() As Integer, _pairCounter As Integer, _previousSize As Integer,  _
            _loopRight As Integer, _newClusterIndex As Integer

    ''' <summary>
    ''' _mergeBounds stores each block's length in both its first and last cell, so a neighbour's
    ''' extent can be found from either side; SignificantDigits is the number of values fitted.
    ''' </summary>
    Private _runCount As Integer, _mergeBounds() As Integer, _mergePhase As Integer,  _
            SignificantDigits As Integer, _clusterStart As Integer, _iterationLimit As Integer

    Private _clusterEnd As Integer, _iterationCount As Integer, _neighbourStart As Integer,  _
            _neighbourEnd As Integer

    'counters    

    Private Ratio As Double, _stepSize As Double, _totalVariance As Double, _sortOrder() As _
            Integer

    ''' <summary>
    ''' JacobianMatrix keeps the coordinates saved at the start of RunIterativeScaling; every trial
    ''' step is measured from it.
    ''' </summary>
    Private EstimateA As Double, _previousStress As Double, _currentStress As Double, _nextStress As Double,  _
            _normalizer As Double, _clusterSum As Double, _dimensionCursor As Integer, _stressNumerator As Double,  _
            Specificity As Double, _rightDivisor As Double, _nextDivisor As Double, _leftDivisor As Double, _coordinates(,) As  _
            Double, JacobianMatrix(,) As Double

#End Region

#Region " Methods "
    ''' <summary>
    ''' Pools adjacent blocks until block means strictly increase, then writes each block's mean
    ''' into every cell; for example 3,1,2 pools into one block and gives 2,2,2.
    ''' </summary>
    Private Sub BuildHierarchy()

        ' The first pass sets up the starting blocks, with lengths read from _clusterMembers at
        ' each block start.
        _clusterStart = 1
        Do
            _pairCounter = _clusterMembers(_clusterStart)
            _clusterEnd = _clusterStart + _pairCounter - 1
            _mergeBounds(_clusterStart) = _pairCounter
            _mergeBounds(_clusterEnd) = _pairCounter
            _clusterSum = 0.0R
            For _rowCursor = _clusterStart To _clusterEnd
                _clusterSum += _rowWeights(_rowCursor)
            Next
            _clusterHeights(_clusterStart) = _clusterSum
            ' A one-element block has its sum and length in the same cell, so the length is left
            ' implied and the divisors fall back to 1.0.
            If _pairCounter <> 1 Then _clusterHeights(_clusterEnd) = _
                    _clusterEnd - _
                    _clusterStart + 1
            _clusterStart = _clusterStart + _pairCounter
        Loop While _clusterStart - SignificantDigits < 1

        ' Phase 2 compares a block with the next one and phase 1 with the previous one,
        ' alternating; _mergeState counts passed checks in a row, and two in a row mean the block
        ' is settled.
        _clusterStart = 1
        Do
            _mergePhase = 2
            _mergeState = 0
            Do

                _pairCounter = _mergeBounds(_clusterStart)
                _clusterEnd = _clusterStart + _pairCounter - 1
                If _pairCounter > 1 Then
                    _leftDivisor = _clusterHeights(_clusterEnd)
                Else
                    _leftDivisor = 1.0R
                End If
                _currentHeight = _clusterHeights(_clusterStart) / _leftDivisor
                If _mergePhase = 2 Then
                    If (_clusterEnd = SignificantDigits) Then

                        _mergeState += 1
                    Else
                        _neighbourStart = _clusterEnd + 1
                        _loopRight = _mergeBounds(_neighbourStart)
                        _neighbourEnd = _neighbourStart + _loopRight - 1
                        If (_loopRight > 1) Then
                            _nextDivisor = _clusterHeights(_neighbourEnd)
                        Else
                            _nextDivisor = 1.0R
                        End If
                        _candidateHeight = _clusterHeights(_neighbourStart) / _nextDivisor
                        ' Equal means also merge, so fitted means end up strictly increasing
                        ' between blocks.
                        If _currentHeight < _candidateHeight Then
                            _mergeState += 1
                        Else

                            _newClusterIndex = _pairCounter + _loopRight
                            _mergeBounds(_clusterStart) = _newClusterIndex
                            _mergeBounds(_neighbourEnd) = _newClusterIndex
                            _clusterHeights(_clusterStart) += _clusterHeights(_neighbourStart)
                            _clusterHeights(_neighbourEnd) = _leftDivisor + _nextDivisor
                            _mergeState = 0
                        End If

                    End If
                Else
                    If (_clusterStart <> 1) Then
                        _previousEnd = _clusterStart - 1
                        _previousSize = _mergeBounds(_previousEnd)
                        _previousStart = _previousEnd - _previousSize + 1
                        If (_previousSize > 1) Then
                            _rightDivisor = _clusterHeights(_previousEnd)
                        Else
                            _rightDivisor = 1.0R
                        End If
                        _mergeHeight = _clusterHeights(_previousStart) / _rightDivisor
                        If _mergeHeight >= _currentHeight Then

                            _newClusterIndex = _pairCounter + _previousSize
                            _mergeBounds(_previousStart) = _newClusterIndex
                            _mergeBounds(_clusterEnd) = _newClusterIndex
                            _clusterHeights(_previousStart) += _clusterHeights(_clusterStart)
                            _clusterHeights(_clusterEnd) = _leftDivisor + _rightDivisor
                            _mergeState = 0
                            ' The merged block is checked again from its new start; the state ends
                            ' at 0 after the increment below.
                            _clusterStart = _previousStart
                            _mergeState -= 1

                        End If
                    End If
                    _mergeState += 1
                End If
                _mergePhase = 3 - _mergePhase
            Loop While (_mergeState <= 1)
            If _clusterEnd = SignificantDigits Then

                Exit Do
            Else
                _clusterStart = _clusterEnd + 1
            End If
        Loop
        ' The third pass replaces each block's sum and length cells with the mean, so the fit is
        ' read per position.
        _clusterStart = 1
        Call ProgressReporter.DoEvents()
        Do
            _pairCounter = Me._mergeBounds(_clusterStart)
            _clusterEnd = _clusterStart + _pairCounter - 1
            If _pairCounter = 1 Then

                Me._clusterHeights(_clusterStart) = _rowWeights(_clusterStart)

            Else
                _clusterSum = _clusterHeights(_clusterStart) / _clusterHeights(_clusterEnd)
                For _rowCursor = _clusterStart To _clusterEnd
                    _clusterHeights(_rowCursor) = _clusterSum
                Next

            End If
            _clusterStart = _clusterEnd + 1
        Loop While _clusterStart - SignificantDigits < 1
    End Sub

    ''' <summary>
    ''' Builds the gradient of stress S/T, where S is _stressNumerator and T is _normalizer, by
    ''' going over each ordered value and spreading its share onto the two points of its pair.
    ''' </summary>
    Private Sub InitializeScaling()

        'get the first-order information

        ReDim _gradientMatrix(_dimensionCursor, _itemCount)
        _clusterSum = _normalizer * _normalizer
        _totalVariance = 1.0R / (_stressNumerator * _normalizer)
        Specificity = _stressNumerator / ( _
                _clusterSum * _normalizer)
        For _runCount = 1 To SignificantDigits
            ' Zero values are skipped, since the term below divides by the value.
            If _rowWeights(_runCount) <> 0.0R Then
                _minValue = Specificity * _rowWeights(_runCount) - _
                        _totalVariance * (_rowWeights(_runCount) - _
                        _clusterHeights(_runCount))
                ' After negation, _minValue is d(S/T)/dw divided by w, that is (w−h)/(S·T) −
                ' S·w/T³ over w.
                _minValue = -_minValue / _rowWeights(_runCount)
                _rowCursor = _pairRowIndices(_sortOrder(_runCount))
                _columnCursor = _pairColumnIndices(_sortOrder(_runCount))
                For _pairCounter = 1 To _dimensionCursor
                    _clusterSum = _minValue * ( _
                            Me._coordinates(_pairCounter, _rowCursor) - _
                            Me._coordinates(_pairCounter, _columnCursor))
                    ' The two points of a pair get equal and opposite shares.
                    Me._gradientMatrix(_pairCounter, _rowCursor) += _clusterSum
                    Me._gradientMatrix(_pairCounter, _columnCursor) -= _clusterSum
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Line search along the negative gradient scaled by _maxValue; exit code 7 means the halving
    ''' phase ran out, 6 means the bracketing phase did.
    ''' </summary>
    Private Sub RunIterativeScaling()

        'do the line search

        _stepSize = 1.0R
        ' Setting the previous stress to twice EstimateA keeps a positive EstimateA from passing
        ' the exit test on the first trial.
        _previousStress = 2.0R * EstimateA
        _iterationCount = 1

        For _rowCursor = 1 To _dimensionCursor 'save _coordinates
            For _columnCursor = 1 To _itemCount
                Me.JacobianMatrix(_rowCursor, _columnCursor) = _
                        Me._coordinates(_rowCursor, _columnCursor)
            Next
        Next

        Do              'take a trial step

            For _rowCursor = 1 To _dimensionCursor
                For _columnCursor = 1 To _itemCount
                    Me._coordinates(_rowCursor, _columnCursor) = _
                            Me.JacobianMatrix(_rowCursor, _columnCursor) - _
                            _stepSize * _
                            Me._gradientMatrix(_rowCursor, _columnCursor) / _
                            _maxValue
                Next
            Next
            Call ProgressReporter.DoEvents()

            Call CenterAndScale()
            Call ProgressReporter.DoEvents()

            Call ComputeNorms()   'call the function

            _currentStress = _stressNumerator / _normalizer
            ' The test uses the stress at the previous, doubled step, so the loop leaves with
            ' _previousStress at step 2s and _currentStress at step s.
            If _previousStress <= EstimateA Then Exit Do

            _iterationCount += 1
            If (_iterationCount > _iterationLimit) Then

                _exitCode = 7
                'restore original parameter
                'and objective function values             

                RestoreOriginalMatrix()
                Exit Sub
            End If

            _stepSize = _stepSize / 2.0R
            _previousStress = _currentStress
        Loop

        'reduction found


        If _currentStress <= _previousStress Then

            _scratchValue = 0.5R

        Else
            _scratchValue = 2.0R
            ' In both branches _currentStress now belongs to _stepSize and _previousStress to
            ' _stepSize divided by _scratchValue; the next trial is at _scratchValue times
            ' _stepSize.
            Call MathHelper.SwapElements(_previousStress, _
                    _currentStress)
            _stepSize *= _scratchValue

        End If
        Do             'take a trial step
            For _rowCursor = 1 To _dimensionCursor

                For _columnCursor = 1 To _itemCount
                    Me._coordinates(_rowCursor, _columnCursor) = _
                            Me.JacobianMatrix(_rowCursor, _columnCursor) - _
                            _scratchValue * _stepSize * _
                            Me._gradientMatrix(_rowCursor, _columnCursor) / _maxValue
                Next

            Next

            Call CenterAndScale()
            Call ProgressReporter.DoEvents()
            Call ComputeNorms()   'call the function

            _nextStress = _stressNumerator / _normalizer
            ' A non-positive product means stress stopped falling across the three steps, e.g.
            ' 0.5, 0.4, 0.45 gives 0.1·(−0.05) < 0, so the middle step is taken.
            Ratio = (_previousStress - _currentStress) * _
                    (_currentStress - _nextStress)

            If Ratio <= 0 Then

                For _rowCursor = 1 To _dimensionCursor
                    For _columnCursor = 1 To _itemCount
                        Me._coordinates(_rowCursor, _columnCursor) = _
                                Me.JacobianMatrix(_rowCursor, _columnCursor) - _
                                _stepSize * _
                                Me._gradientMatrix(_rowCursor, _columnCursor) / _maxValue
                    Next
                Next

                ' The stress for this step is already known. The coordinates are centred and
                ' scaled, and ComputeNorms refreshes the distances, fitted values and stress parts.
                _nextStress = _currentStress
                ' The flag set to 1 marks a line search that found a bracketed minimum;
                ' RestoreOriginalMatrix clears it.
                _convergedFlag = 1
                Call CenterAndScale()
                Call ComputeNorms()

                Exit Sub
            Else
                _stepSize *= _scratchValue
                _previousStress = _currentStress
                _currentStress = _nextStress

                _iterationCount += 1
            End If
        Loop While _iterationCount - _iterationLimit < 0

        'restore original parameters and objective function values

        RestoreOriginalMatrix()
        _exitCode = 6
    End Sub

    ''' <summary>
    ''' Copies back the coordinates saved by RunIterativeScaling, so it is only valid after that
    ''' save; distances and stress are not recomputed here.
    ''' </summary>
    Private Sub RestoreOriginalMatrix()

        'restore the original parameters


        For _rowCursor = 1 To _dimensionCursor
            For _columnCursor = 1 To _itemCount
                Me._coordinates(_rowCursor, _columnCursor) = _
                        Me.JacobianMatrix(_rowCursor, _columnCursor)
            Next
        Next
        _convergedFlag = 0
    End Sub


    ''' <summary>
    ''' For w = 3,1,2 the fit is 2,2,2, so S = √2 ≈ 1.414, T = √14 ≈ 3.742 and callers get S/T ≈
    ''' 0.378.
    ''' </summary>
    Private Sub ComputeNorms()

        ComputeConfigurationDistances()

        ' The fit reads _rowWeights, so it has to follow ComputeConfigurationDistances, and the
        ' sums below need it done.
        BuildHierarchy()

        _stressNumerator = 0.0R
        _normalizer = 0.0R
        For _rowCursor = 1 To SignificantDigits
            _stressNumerator += (_rowWeights(_rowCursor) - _
                    _clusterHeights(_rowCursor)) * (_rowWeights(_rowCursor) - _
                    _clusterHeights(_rowCursor))
            _normalizer += _rowWeights(_rowCursor) * _rowWeights(_rowCursor)
        Next
        _stressNumerator = Math.Sqrt(_stressNumerator)
        _normalizer = Math.Sqrt(_normalizer)
    End Sub

#End Region
End Class
End Namespace
