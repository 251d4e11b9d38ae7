' Compares two groups of rows across one or more response variables, optionally split into blocks,
' and builds the per-block statistics that CrossProducts.ComputeTests consumes. Calculate first
' filters rows and keeps each surviving row in _entries with its frequency, its group (0 or 1) and
' its block name. It then sorts and indexes the blocks and scatters response values into
' _seriesData per block and response. Pairwise counts, the U statistic, per-entry placements,
' correlations and a covariance matrix are then built in dependent passes. Each pass reads totals
' or means that an earlier pass finished, so the passes must keep their order.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
    Partial Friend NotInheritable Class ChartForm
        Private Sub Calculate()

            ' _values holds a Clone of each variable definition, indexed 1 to MaxVar with slot 0
            ' unused. Every later VarNo lookup into _rowValues goes through this table.
            ReDim _values(_format.MaxVar)
            For _loopIndex = 1 To _format.MaxVar
                _values(_loopIndex) = CType(_format.Data(_loopIndex).Var.Clone(), DataTypes.ValueType)
            Next

            ' _entries has one slot per source row, so ObsCount can never outgrow it. BlockNames
            ' is sized the same way because each row adds at most one new block.
            ReDim _entries(_format.RowCount)
            _format.ObsCount = 0
            _format.BlockCount = 0
            ReDim _format.BlockNames(_format.RowCount)

            For _rowNumber = 1 To _format.RowCount
                ' Hands control to ProgressReporter.DoEvents once every 50 rows, for example at
                ' rows 50, 100 and 150, so long files don't freeze the form.
                If _rowNumber Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If FilterEngine.IsRowAllowed(_rowNumber) Then
                    ' ReadRecord is given the row number and _values and fills _rowValues for this
                    ' row. Every check below reads that array.
                    CellWriter.ReadRecord(_rowNumber, _format.MaxVar, _values, _rowValues, _missingCount)

                    ' _rejectRow is a drop flag, where 0 keeps the row and 1 drops it. Each
                    ' later check can only set it to 1.
                    _rejectRow = 0
                    ' When a frequency variable is set, a missing frequency or a frequency below 1
                    ' drops the row, so a value of 0.5 is rejected. Without a frequency variable,
                    ' each row counts once.
                    If _format.FreqVar > 0 Then
                        If _values(_format.FreqVar).IsMissing Then
                            _rejectRow = 1
                        Else
                            _frequency = CDbl(_rowValues(_values(_format.FreqVar).VarNo))
                            If _frequency < 1 Then
                                _rejectRow = 1
                            End If
                        End If
                    Else
                        _frequency = 1
                    End If

                    ' `Or` evaluates both sides. A row already dropped for its frequency still
                    ' skips the group lookup.
                    If _values(_format.GroupVar).IsMissing Or _rejectRow = 1 Then
                        _rejectRow = 1
                    Else
                        Dim groupVarNo As Integer = _values(_format.GroupVar).VarNo
                        ' Calls a Strings member late-bound, by a name from the string table, with
                        ' the group value passed ByRef. The copyBack flag writes any changed
                        ' argument back into _rowValues.
                        Dim lateArgs As Object() = New Object() {_rowValues(groupVarNo)}
                        Dim copyBack As Boolean() = New Boolean() {True}
                        Dim groupValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
                        If copyBack(0) Then
                            _rowValues(groupVarNo) = lateArgs(0)
                        End If
                        ' Rows whose group value equals _fileName form group 1, and every other
                        ' row forms group 0.
                        If groupValue = _fileName Then
                            _rowGroup = 1
                        Else
                            _rowGroup = 0
                        End If
                    End If

                    If _rejectRow = 0 Then
                        ' _weights is reallocated for each row, so values from the previous row
                        ' can't leak into this one.
                        ReDim _weights(_format.ResponseCount)
                        _missingResponseCount = 0
                        For _loopIndex = 1 To _format.ResponseCount
                            ' Response variables are contiguous. With FirstResponseVar 5 and
                            ' ResponseCount 3, this reads variables 5, 6 and 7.
                            _labelCount = _format.FirstResponseVar + _loopIndex - 1
                            ' The value -1.7E+308 is counted in _missingResponseCount, yet it is
                            ' still copied into _weights. Later passes skip it value by value.
                            If _rowValues(_values(_labelCount).VarNo) = -1.7E+308 Then
                                _missingResponseCount = _missingResponseCount + 1
                            End If
                            _weights(_loopIndex) = CDbl(_rowValues(_values(_labelCount).VarNo))
                        Next
                        ' A row whose responses all equal that value is always dropped.
                        If _missingResponseCount = _format.ResponseCount Then
                            _rejectRow = 1
                        End If
                        ' Without a block variable and with more than one response, one such value
                        ' drops the whole row. With 3 responses and 1 of them at -1.7E+308, the
                        ' row goes, although a single-response file keeps partial rows.
                        If _format.BlockVar = 0 And _format.ResponseCount > 1 AndAlso _missingResponseCount > 0 Then
                            _rejectRow = 1
                        End If
                    End If

                    If _rejectRow = 0 And _format.BlockVar > 0 Then
                        ' A block name that is blank after trimming drops the row.
                        _blockName = Trim(CStr(_rowValues(_values(_format.BlockVar).VarNo)))
                        If Len(_blockName) = 0 Then
                            _rejectRow = 1
                        Else
                            _matchedBlock = 0
                            ' Blocks are matched without regard to case, so "North" and "NORTH"
                            ' share one block and the first spelling seen is kept. New names are
                            ' appended in first-seen order.
                            For _blockIndex = 1 To _format.BlockCount
                                If UCase(_blockName) = UCase(_format.BlockNames(_blockIndex)) Then
                                    _matchedBlock = _blockIndex
                                    Exit For
                                End If
                            Next
                            If _matchedBlock = 0 Then
                                _format.BlockCount = _format.BlockCount + 1
                                _format.BlockNames(_format.BlockCount) = _blockName
                            End If
                        End If
                    Else
                        _blockName = ""
                    End If

                    ' Only surviving rows get an entry. The Placement arrays start at zero here
                    ' and are accumulated in later passes.
                    If _rejectRow = 0 Then
                        _format.ObsCount = _format.ObsCount + 1
                        With _entries(_format.ObsCount)
                            ReDim .Values(_format.ResponseCount)
                            ReDim .Placement0(_format.ResponseCount)
                            ReDim .Placement1(_format.ResponseCount)
                            .BlockName = _blockName
                            .Freq = _frequency
                            .Group = _rowGroup
                            For _loopIndex = 1 To _format.ResponseCount
                                .Values(_loopIndex) = _weights(_loopIndex)
                            Next
                        End With
                    End If
                End If
            Next

            ' Without a block variable, BlockCount stays 0 through the loop. It is set to 1 so
            ' that every later block loop runs once over a single block.
            If _format.BlockCount = 0 Then
                _format.BlockCount = 1
            End If

            ' When no row survives, nothing is computed or passed on, and only _errorMessage is set.
            If _format.ObsCount < 1 Then
                _errorMessage = StringTable.GetString(1248901)
                Exit Sub
            End If

            ' SortGroupNames reorders BlockNames, so the block numbers found during reading no
            ' longer hold. With a block variable there is one table per block, otherwise one per
            ' response.
            If _format.BlockVar > 0 Then
                ColumnWriter.SortGroupNames(_values(_format.BlockVar).VarNo, _format.BlockCount, _format.BlockNames)
                _format.TableCount = _format.BlockCount
            Else
                _format.TableCount = _format.ResponseCount
            End If

            ' Maps each entry to its block again by a case-insensitive name match against the
            ' sorted list. Every entry's BlockIndex must be set here, because all later passes
            ' index _seriesData with it.
            For _entryIndex = 1 To _format.ObsCount
                If _format.BlockVar > 0 Then
                    With _entries(_entryIndex)
                        For _blockIndex = 1 To _format.BlockCount
                            If UCase(_format.BlockNames(_blockIndex)) = UCase(.BlockName) Then
                                .BlockIndex = _blockIndex
                                Exit For
                            End If
                        Next
                    End With
                Else
                    _entries(_entryIndex).BlockIndex = 1
                End If
            Next

            ' Every per-block matrix is ResponseCount by ResponseCount and indexed from 1. Row and
            ' column 0 are left unused.
            ReDim _seriesData(_format.BlockCount)
            For _currentBlock = 1 To _format.BlockCount
                With _seriesData(_currentBlock)
                    ReDim .UStat(_format.ResponseCount)
                    ReDim .Covariance(_format.ResponseCount, _format.ResponseCount)
                    ReDim .N0(_format.ResponseCount, _format.ResponseCount)
                    ReDim .N1(_format.ResponseCount, _format.ResponseCount)
                    ReDim .Var0(_format.ResponseCount, _format.ResponseCount)
                    ReDim .Var1(_format.ResponseCount, _format.ResponseCount)
                    ReDim .Corr0(_format.ResponseCount, _format.ResponseCount)
                    ReDim .Corr1(_format.ResponseCount, _format.ResponseCount)
                End With
            Next

            For _currentBlock = 1 To _format.BlockCount
                ReDim _seriesData(_currentBlock).Responses(_format.ResponseCount)
                For _loopIndex = 1 To _format.ResponseCount
                    With _seriesData(_currentBlock).Responses(_loopIndex)
                        ' Each response array is sized ObsCount, the most values one block could
                        ' hold for one response.
                        ReDim .AllValues(_format.ObsCount)
                        ReDim .Values0(_format.ObsCount)
                        ReDim .Values1(_format.ObsCount)
                        ReDim .Groups(_format.ObsCount)
                        ReDim .Freqs(_format.ObsCount)
                        ReDim .Freqs0(_format.ObsCount)
                        ReDim .Freqs1(_format.ObsCount)
                        ' With one block, the label is just the response name. With more blocks,
                        ' it joins the response name, the block variable name and the block name
                        ' using separators from the string table.
                        If _format.BlockCount <= 1 Then
                            .Label = _format.ResponseVars(_loopIndex).VarName
                            .ShortLabel = .Label
                        Else
                            .Label = _format.ResponseVars(_loopIndex).VarName & StringTable.GetString(926351) & _format.BlockVars(1).VarName & StringTable.GetString(567839) & _format.BlockNames(_currentBlock)
                            .ShortLabel = _format.BlockVars(1).VarName & StringTable.GetString(567839) & _format.BlockNames(_currentBlock)
                        End If
                    End With
                Next
            Next

            ' Scatters each entry's response values into its block. Values equal to -1.7E+308 are
            ' left out, so Count always equals Count0 plus Count1 and may differ between responses
            ' of one block.
            For _rowNumber = 1 To _format.ObsCount
                _currentBlock = _entries(_rowNumber).BlockIndex
                For _loopIndex = 1 To _format.ResponseCount
                    If _entries(_rowNumber).Values(_loopIndex) <> -1.7E+308 Then
                        With _seriesData(_currentBlock).Responses(_loopIndex)
                            .Count = .Count + 1
                            .AllValues(.Count) = _entries(_rowNumber).Values(_loopIndex)
                            .Groups(.Count) = _entries(_rowNumber).Group
                            .Freqs(.Count) = _entries(_rowNumber).Freq
                            If _entries(_rowNumber).Group = 0 Then
                                .Count0 = .Count0 + 1
                                .Values0(.Count0) = _entries(_rowNumber).Values(_loopIndex)
                                .Freqs0(.Count0) = _entries(_rowNumber).Freq
                            Else
                                .Count1 = .Count1 + 1
                                .Values1(.Count1) = _entries(_rowNumber).Values(_loopIndex)
                                .Freqs1(.Count1) = _entries(_rowNumber).Freq
                            End If
                        End With
                    End If
                Next
            Next

            For _currentBlock = 1 To _format.BlockCount
                For _loopIndex = 1 To _format.ResponseCount
                    With _seriesData(_currentBlock).Responses(_loopIndex)
                        ' Tabulates three times, once for all values, once for group 0 and once
                        ' for group 1. Each call passes its own totals, sorted values, sorted
                        ' frequencies and descriptives.
                        ProgressReporter.TabulateValues(.Count, .AllValues, .Freqs, .TotalN, .Sorted, .SortedFreqs, .Descriptives)
                        ProgressReporter.TabulateValues(.Count0, .Values0, .Freqs0, .TotalN0, .Sorted0, .SortedFreqs0, .Descriptives0)
                        ProgressReporter.TabulateValues(.Count1, .Values1, .Freqs1, .TotalN1, .Sorted1, .SortedFreqs1, .Descriptives1)

                        ' The mean is read from _yValues(1), and the standard deviation is the
                        ' square root of the absolute _xValues(2) divided by _maxX - 1. These are
                        ' read right after each call, so group 0 and group 1 each take their
                        ' figures from their own call.
                        RegressionMethods.ComputeMomentCoefficients(.TotalN0, _maxX, 1, .Sorted0, .SortedFreqs0, 2, _xValues, _yValues, _panelForm)
                        .Stats0.Mean = _yValues(1)
                        ' The guard keeps the division off zero. A _maxX of 1 or less leaves the
                        ' standard deviation at 0.
                        If _maxX > 1 Then
                            .Stats0.StdDev = Math.Sqrt(Math.Abs(_xValues(2)) / (_maxX - 1))
                        Else
                            .Stats0.StdDev = 0
                        End If

                        RegressionMethods.ComputeMomentCoefficients(.TotalN1, _maxX, 1, .Sorted1, .SortedFreqs1, 2, _xValues, _yValues, _panelForm)
                        .Stats1.Mean = _yValues(1)
                        If _maxX > 1 Then
                            .Stats1.StdDev = Math.Sqrt(Math.Abs(_xValues(2)) / (_maxX - 1))
                        Else
                            .Stats1.StdDev = 0
                        End If
                    End With
                Next
            Next

            ' Pairwise counts cover the upper triangle only and are mirrored at once. An entry
            ' with Freq 3 in group 0 that has responses 1 and 2 both present adds 3 to N0(1,2),
            ' which is then copied to N0(2,1). The diagonal N0(i,i) is the weighted count used
            ' below.
            For _entryIndex = 1 To _format.ObsCount
                _currentBlock = _entries(_entryIndex).BlockIndex
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        If Not (_entries(_entryIndex).Values(_rowResponse) = -1.7E+308) And Not (_entries(_entryIndex).Values(_columnResponse) = -1.7E+308) Then
                            If _entries(_entryIndex).Group = 0 Then
                                _seriesData(_currentBlock).N0(_rowResponse, _columnResponse) = _seriesData(_currentBlock).N0(_rowResponse, _columnResponse) + _entries(_entryIndex).Freq
                                If _rowResponse <> _columnResponse Then
                                    _seriesData(_currentBlock).N0(_columnResponse, _rowResponse) = _seriesData(_currentBlock).N0(_rowResponse, _columnResponse)
                                End If
                            Else
                                _seriesData(_currentBlock).N1(_rowResponse, _columnResponse) = _seriesData(_currentBlock).N1(_rowResponse, _columnResponse) + _entries(_entryIndex).Freq
                                If _rowResponse <> _columnResponse Then
                                    _seriesData(_currentBlock).N1(_columnResponse, _rowResponse) = _seriesData(_currentBlock).N1(_rowResponse, _columnResponse)
                                End If
                            End If
                        End If
                    Next
                Next

                ' For each group-1 entry, this pairs it with every group-0 entry in the same
                ' block. The weighted ScoreDifference (group-0 value first) is added to UStat, and
                ' results equal to -1.7E+308 are skipped.
                If _entries(_entryIndex).Group = 1 Then
                    For _otherEntryIndex = 1 To _format.ObsCount
                        If _entries(_otherEntryIndex).Group = 0 And _currentBlock = _entries(_otherEntryIndex).BlockIndex Then
                            For _loopIndex = 1 To _format.ResponseCount
                                _comparison = CrossProducts.ScoreDifference(_format.CompareMethod, _entries(_otherEntryIndex).Values(_loopIndex), _entries(_entryIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _seriesData(_currentBlock).UStat(_loopIndex) = _seriesData(_currentBlock).UStat(_loopIndex) + _comparison * _entries(_entryIndex).Freq * _entries(_otherEntryIndex).Freq
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            ' Divides each weighted sum by the two diagonal counts to get an average comparison.
            ' Example: a group-1 entry with Freq 2 meets group-0 entries with Freq 1 and 3, with
            ' comparisons 1 and 0.5. The sum is 1·2·1 + 0.5·2·3 = 5, and with N1 = 2 and N0 = 4,
            ' UStat = 5/8 = 0.625. If either group is empty, UStat is set to 0.
            For _currentBlock = 1 To _format.BlockCount
                For _loopIndex = 1 To _format.ResponseCount
                    With _seriesData(_currentBlock)
                        If .N0(_loopIndex, _loopIndex) > 0 And .N1(_loopIndex, _loopIndex) > 0 Then
                            .UStat(_loopIndex) = .UStat(_loopIndex) / .N0(_loopIndex, _loopIndex) / .N1(_loopIndex, _loopIndex)
                        Else
                            .UStat(_loopIndex) = 0
                        End If
                    End With
                Next
            Next

            ' Each group-0 entry's Placement0 is its frequency-weighted average comparison against
            ' the group-1 entries of its block, divided by N1. Each group-1 entry's Placement1 is
            ' the same against group 0, divided by N0. The argument order matches the UStat pass,
            ' with group 0 first.
            For _entryIndex = 1 To _format.ObsCount
                _currentBlock = _entries(_entryIndex).BlockIndex
                If _entries(_entryIndex).Group = 0 Then
                    For _otherEntryIndex = 1 To _format.ObsCount
                        If _entries(_otherEntryIndex).Group = 1 And _currentBlock = _entries(_otherEntryIndex).BlockIndex Then
                            For _loopIndex = 1 To _format.ResponseCount
                                _comparison = CrossProducts.ScoreDifference(_format.CompareMethod, _entries(_entryIndex).Values(_loopIndex), _entries(_otherEntryIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _entries(_entryIndex).Placement0(_loopIndex) = _entries(_entryIndex).Placement0(_loopIndex) + _comparison * _entries(_otherEntryIndex).Freq / _seriesData(_currentBlock).N1(_loopIndex, _loopIndex)
                                End If
                            Next
                        End If
                    Next
                Else
                    For _otherEntryIndex = 1 To _format.ObsCount
                        If _entries(_otherEntryIndex).Group = 0 And _currentBlock = _entries(_otherEntryIndex).BlockIndex Then
                            For _loopIndex = 1 To _format.ResponseCount
                                _comparison = CrossProducts.ScoreDifference(_format.CompareMethod, _entries(_otherEntryIndex).Values(_loopIndex), _entries(_entryIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _entries(_entryIndex).Placement1(_loopIndex) = _entries(_entryIndex).Placement1(_loopIndex) + _comparison * _entries(_otherEntryIndex).Freq / _seriesData(_currentBlock).N0(_loopIndex, _loopIndex)
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            ' First correlation pass. It sums frequency-weighted values into MeanX and MeanY,
            ' counts the weight in N, and only includes entries where both responses of the pair
            ' are present.
            For _entryIndex = 1 To _format.ObsCount
                _currentBlock = _entries(_entryIndex).BlockIndex
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        If Not (_entries(_entryIndex).Values(_rowResponse) = -1.7E+308) And Not (_entries(_entryIndex).Values(_columnResponse) = -1.7E+308) Then
                            With _seriesData(_currentBlock)
                                If _entries(_entryIndex).Group = 0 Then
                                    .Corr0(_rowResponse, _columnResponse).N = .Corr0(_rowResponse, _columnResponse).N + _entries(_entryIndex).Freq
                                    .Corr0(_rowResponse, _columnResponse).MeanX = .Corr0(_rowResponse, _columnResponse).MeanX + _entries(_entryIndex).Freq * _entries(_entryIndex).Values(_rowResponse)
                                    .Corr0(_rowResponse, _columnResponse).MeanY = .Corr0(_rowResponse, _columnResponse).MeanY + _entries(_entryIndex).Freq * _entries(_entryIndex).Values(_columnResponse)
                                Else
                                    .Corr1(_rowResponse, _columnResponse).N = .Corr1(_rowResponse, _columnResponse).N + _entries(_entryIndex).Freq
                                    .Corr1(_rowResponse, _columnResponse).MeanX = .Corr1(_rowResponse, _columnResponse).MeanX + _entries(_entryIndex).Freq * _entries(_entryIndex).Values(_rowResponse)
                                    .Corr1(_rowResponse, _columnResponse).MeanY = .Corr1(_rowResponse, _columnResponse).MeanY + _entries(_entryIndex).Freq * _entries(_entryIndex).Values(_columnResponse)
                                End If
                            End With
                        End If
                    Next
                Next
            Next

            ' Turns the sums into means. The deviation pass below depends on these being final,
            ' and a cell with N = 0 is left at zero.
            For _currentBlock = 1 To _format.BlockCount
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        With _seriesData(_currentBlock).Corr0(_rowResponse, _columnResponse)
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                        With _seriesData(_currentBlock).Corr1(_rowResponse, _columnResponse)
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                    Next
                Next
            Next

            ' Second pass. It adds weighted squared and cross deviations from the finished means
            ' into SDX, SDY and SXY.
            For _entryIndex = 1 To _format.ObsCount
                _currentBlock = _entries(_entryIndex).BlockIndex
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        If Not (_entries(_entryIndex).Values(_rowResponse) = -1.7E+308) And Not (_entries(_entryIndex).Values(_columnResponse) = -1.7E+308) Then
                            If _entries(_entryIndex).Group = 0 Then
                                With _seriesData(_currentBlock).Corr0(_rowResponse, _columnResponse)
                                    _xDeviation = _entries(_entryIndex).Values(_rowResponse) - .MeanX
                                    _yDeviation = _entries(_entryIndex).Values(_columnResponse) - .MeanY
                                    .SDX = .SDX + _xDeviation * _xDeviation * _entries(_entryIndex).Freq
                                    .SDY = .SDY + _yDeviation * _yDeviation * _entries(_entryIndex).Freq
                                    .SXY = .SXY + _xDeviation * _yDeviation * _entries(_entryIndex).Freq
                                End With
                            Else
                                With _seriesData(_currentBlock).Corr1(_rowResponse, _columnResponse)
                                    _xDeviation = _entries(_entryIndex).Values(_rowResponse) - .MeanX
                                    _yDeviation = _entries(_entryIndex).Values(_columnResponse) - .MeanY
                                    .SDX = .SDX + _xDeviation * _xDeviation * _entries(_entryIndex).Freq
                                    .SDY = .SDY + _yDeviation * _yDeviation * _entries(_entryIndex).Freq
                                    .SXY = .SXY + _xDeviation * _yDeviation * _entries(_entryIndex).Freq
                                End With
                            End If
                        End If
                    Next
                Next
            Next

            ' r must be computed before SDX and SDY are turned into sample standard deviations.
            ' Example: group-0 pairs (1,2) and (3,6) with Freq 1 give means 2 and 4, SDX 2, SDY 8
            ' and SXY 4. Then r = 4/√16 = 1 and SDX = √(2/1) ≈ 1.414. A zero product leaves r at
            ' 0.
            For _currentBlock = 1 To _format.BlockCount
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        With _seriesData(_currentBlock).Corr0(_rowResponse, _columnResponse)
                            .r = Math.Sqrt(Math.Abs(.SDX * .SDY))
                            If .r > 0 Then
                                .r = .SXY / .r
                            End If
                            If .N > 1 Then
                                .SDX = Math.Sqrt(Math.Abs(.SDX / (.N - 1)))
                            End If
                            If .N > 1 Then
                                .SDY = Math.Sqrt(Math.Abs(.SDY / (.N - 1)))
                            End If
                        End With
                        With _seriesData(_currentBlock).Corr1(_rowResponse, _columnResponse)
                            .r = Math.Sqrt(Math.Abs(.SDX * .SDY))
                            If .r > 0 Then
                                .r = .SXY / .r
                            End If
                            If .N > 1 Then
                                .SDX = Math.Sqrt(Math.Abs(.SDX / (.N - 1)))
                            End If
                            If .N > 1 Then
                                .SDY = Math.Sqrt(Math.Abs(.SDY / (.N - 1)))
                            End If
                        End With
                        ' Only the upper triangle is computed. The mirror cell gets a Clone of the
                        ' finished upper cell, and diagonal cells correlate a response with
                        ' itself.
                        If _rowResponse <> _columnResponse Then
                            _seriesData(_currentBlock).Corr0(_columnResponse, _rowResponse) = CType(_seriesData(_currentBlock).Corr0(_rowResponse, _columnResponse).Clone(), SectionVariable.CorrType)
                            _seriesData(_currentBlock).Corr1(_columnResponse, _rowResponse) = CType(_seriesData(_currentBlock).Corr1(_rowResponse, _columnResponse).Clone(), SectionVariable.CorrType)
                        End If
                    Next
                Next
            Next

            ' Adds up, per group, the frequency-weighted products of each entry's placement
            ' deviations from UStat for the response pair. Group 0 uses Placement0 and group 1
            ' uses Placement1.
            For _entryIndex = 1 To _format.ObsCount
                _currentBlock = _entries(_entryIndex).BlockIndex
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        With _seriesData(_currentBlock)
                            If _entries(_entryIndex).Group = 0 Then
                                .Var0(_rowResponse, _columnResponse) = .Var0(_rowResponse, _columnResponse) + (_entries(_entryIndex).Placement0(_rowResponse) - .UStat(_rowResponse)) * (_entries(_entryIndex).Placement0(_columnResponse) - .UStat(_columnResponse)) * _entries(_entryIndex).Freq
                            Else
                                .Var1(_rowResponse, _columnResponse) = .Var1(_rowResponse, _columnResponse) + (_entries(_entryIndex).Placement1(_rowResponse) - .UStat(_rowResponse)) * (_entries(_entryIndex).Placement1(_columnResponse) - .UStat(_columnResponse)) * _entries(_entryIndex).Freq
                            End If
                        End With
                    Next
                Next
            Next

            ' Each group's sum is divided by its count minus 1, and Covariance adds Var0/N0 to
            ' Var1/N1. Example: N0 = 4 with sum 0.09 gives 0.03 and then 0.0075, and N1 = 3 with
            ' sum 0.04 gives 0.02 and then about 0.00667. The covariance is then about 0.01417. A
            ' group with a count of 1 or less adds nothing.
            For _currentBlock = 1 To _format.BlockCount
                For _rowResponse = 1 To _format.ResponseCount
                    For _columnResponse = _rowResponse To _format.ResponseCount
                        With _seriesData(_currentBlock)
                            If .N0(_rowResponse, _columnResponse) > 1 Then
                                .Var0(_rowResponse, _columnResponse) = .Var0(_rowResponse, _columnResponse) / (.N0(_rowResponse, _columnResponse) - 1)
                                .Covariance(_rowResponse, _columnResponse) = .Var0(_rowResponse, _columnResponse) / .N0(_rowResponse, _columnResponse)
                                If _rowResponse <> _columnResponse Then
                                    .Covariance(_columnResponse, _rowResponse) = .Covariance(_rowResponse, _columnResponse)
                                End If
                            End If
                            If .N1(_rowResponse, _columnResponse) > 1 Then
                                .Var1(_rowResponse, _columnResponse) = .Var1(_rowResponse, _columnResponse) / (.N1(_rowResponse, _columnResponse) - 1)
                                .Covariance(_rowResponse, _columnResponse) = .Covariance(_rowResponse, _columnResponse) + .Var1(_rowResponse, _columnResponse) / .N1(_rowResponse, _columnResponse)
                                If _rowResponse <> _columnResponse Then
                                    .Covariance(_columnResponse, _rowResponse) = .Covariance(_rowResponse, _columnResponse)
                                End If
                            End If
                        End With
                    Next
                Next
            Next

            ' Final step. The tests run on the block statistics assembled above, together with
            ' _format and _gridCube.
            CrossProducts.ComputeTests(_format, _seriesData, _gridCube)

        End Sub

    End Class
End Namespace
