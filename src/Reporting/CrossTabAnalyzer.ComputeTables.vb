' Turns the rows that pass the filter into per-group statistics that compare two sides of the
' data. Each row is checked and stored as a cell item with its response values, its frequency
' weight, its side and its break label. Rows whose group value equals _headerText form side Y
' (Group 1); all other rows form side X (Group 0). The break labels are sorted and become report
' groups, and each later pass over the stored rows fills class fields that the next pass reads:
' summaries, moments, pair weights, Theta, placements, correlations and placement covariances. The
' finished tables go to CrossProducts.ComputeTests.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting

    Partial Friend NotInheritable Class CrossTabAnalyzer

        REM *******************************************************************************************************
        REM  Build the group tables: read the rows, sort them into break groups and accumulate the statistics.
        REM *******************************************************************************************************
        Private Sub ComputeTables()

            REM * Copy the variable definitions *
            ReDim _values(_lineStyle.VarCount)
            ' _values is filled from index 1 to VarCount, so element 0 is never used; every later
            ' lookup goes through _values(i).VarNo to find the variable's cell in _cachedObjects.
            For _loopIndex = 1 To _lineStyle.VarCount
                _values(_loopIndex) = CType(_lineStyle.Variables(_loopIndex).Var.Clone(), DataTypes.ValueType)
            Next

            ' RowCount is an upper bound for both arrays: each stored row takes one _cellItems
            ' slot and adds at most one new break label. ValidRowCount and GroupCount restart at
            ' zero and grow only as rows are stored or new labels are found.
            ReDim _cellItems(_lineStyle.RowCount)
            _lineStyle.ValidRowCount = 0
            _lineStyle.GroupCount = 0
            ReDim _lineStyle.GroupLabels(_lineStyle.RowCount)

            REM * Read the rows *
            For _rowIndex = 1 To _lineStyle.RowCount

                ' Yields to ProgressReporter.DoEvents once every 50 rows (rows 50, 100, 150, ...),
                ' not once per row.
                If _rowIndex Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                ' A row the filter refuses is skipped entirely: it does not count toward
                ' ValidRowCount and adds no break label.
                If FilterEngine.IsRowAllowed(_rowIndex) Then

                    ' Loads this row's cells into _cachedObjects, where the checks below read them
                    ' by each variable's VarNo.
                    CellWriter.ReadRecord(_rowIndex, _lineStyle.VarCount, _values, _cachedObjects, _missingCount)

                    ' _rejectRow is the reject flag for this row. It starts at 0, the checks
                    ' below only ever set it to 1, and a row is stored only if it is still 0 at
                    ' the end.
                    _rejectRow = 0

                    REM * Frequency variable *
                    If _lineStyle.FreqVarIndex > 0 Then
                        ' A missing frequency, or one below 1, rejects the row. A frequency of 2
                        ' makes the row count twice in every weighted sum below. Without a
                        ' frequency variable, every row has weight 1.
                        If _values(_lineStyle.FreqVarIndex).IsMissing Then
                            _rejectRow = 1
                        Else
                            _frequency = CDbl(_cachedObjects(_values(_lineStyle.FreqVarIndex).VarNo))
                            If _frequency < 1 Then
                                _rejectRow = 1
                            End If
                        End If
                    Else
                        _frequency = 1
                    End If

                    REM * Group variable *
                    If _values(_lineStyle.GroupVarIndex).IsMissing Or _rejectRow = 1 Then
                        ' Once a row is rejected, its group value is not read; the flag carries
                        ' through to every check that follows.
                        _rejectRow = 1
                    Else
                        Dim groupVarNo As Integer = _values(_lineStyle.GroupVarIndex).VarNo
                        ' The cell is passed by reference to a late-bound call on the Strings
                        ' module. If the call marks the argument for copy-back, the possibly
                        ' changed value replaces the cached cell, so later reads of that variable
                        ' see it.
                        Dim lateArgs As Object() = New Object() {_cachedObjects(groupVarNo)}
                        Dim copyBack As Boolean() = New Boolean() {True}
                        Dim groupValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
                        If copyBack(0) Then
                            _cachedObjects(groupVarNo) = lateArgs(0)
                        End If
                        ' Only an exact match with _headerText puts the row on side Y (1). Any
                        ' other value, including one that differs only in case, goes to side X
                        ' (0).
                        If groupValue = _headerText Then
                            _rowGroup = 1
                        Else
                            _rowGroup = 0
                        End If
                    End If

                    REM * Response variables *
                    If _rejectRow = 0 Then
                        ' _responseValues holds this row's response values, not frequencies.
                        ReDim _responseValues(_lineStyle.ResponseCount)
                        ' The responses occupy consecutive variable slots that start at
                        ' FirstResponse. For example, FirstResponse 4 with ResponseCount 3 reads
                        ' slots 4, 5 and 6.
                        _missingResponseCount = 0
                        For _loopIndex = 1 To _lineStyle.ResponseCount
                            _responseColumn = _lineStyle.FirstResponse + _loopIndex - 1
                            ' -1.7E+308 is counted as missing here, but the value is still copied,
                            ' so every later stage recognises and skips the missing cell by the
                            ' same comparison.
                            If _cachedObjects(_values(_responseColumn).VarNo) = -1.7E+308 Then
                                _missingResponseCount = _missingResponseCount + 1
                            End If
                            _responseValues(_loopIndex) = CDbl(_cachedObjects(_values(_responseColumn).VarNo))
                        Next
                        ' A row with no usable response is always rejected.
                        If _missingResponseCount = _lineStyle.ResponseCount Then
                            _rejectRow = 1
                        End If
                        ' Without a break variable and with more than one response, one missing
                        ' response rejects the whole row. For example, with 3 responses and 1
                        ' missing, the row is dropped. With a break variable, the same row is kept
                        ' and only its missing cell is skipped later.
                        If _lineStyle.BreakVarIndex = 0 And _lineStyle.ResponseCount > 1 AndAlso _missingResponseCount > 0 Then
                            _rejectRow = 1
                        End If
                    End If

                    REM * Break variable *
                    If _rejectRow = 0 And _lineStyle.BreakVarIndex > 0 Then
                        ' The break label is trimmed before use, so a label made only of blanks
                        ' counts as empty and rejects the row.
                        _breakLabel = Trim(CStr(_cachedObjects(_values(_lineStyle.BreakVarIndex).VarNo)))
                        If Len(_breakLabel) = 0 Then
                            _rejectRow = 1
                        Else
                            _matchedLabel = 0
                            ' The search is case-insensitive and the first spelling seen is the
                            ' one kept. For example, "north" followed by "North" gives the single
                            ' label "north".
                            For _labelIndex = 1 To _lineStyle.GroupCount
                                If UCase(_breakLabel) = UCase(_lineStyle.GroupLabels(_labelIndex)) Then
                                    _matchedLabel = _labelIndex
                                    Exit For
                                End If
                            Next
                            ' Only labels that belong to rows which pass every earlier check are
                            ' added. GroupCount is therefore the number of distinct labels among
                            ' the stored rows.
                            If _matchedLabel = 0 Then
                                _lineStyle.GroupCount = _lineStyle.GroupCount + 1
                                _lineStyle.GroupLabels(_lineStyle.GroupCount) = _breakLabel
                            End If
                        End If
                    Else
                        ' Without a break variable, every stored row gets an empty label and ends
                        ' up in the single group 1.
                        _breakLabel = ""
                    End If

                    REM * Store the row *
                    If _rejectRow = 0 Then
                        ' Stored rows are packed into _cellItems(1..ValidRowCount) in reading
                        ' order. The arrays are sized ResponseCount+1 for 1-based use, and
                        ' PlacementX/PlacementY stay zero until the placement pass adds to them.
                        _lineStyle.ValidRowCount = _lineStyle.ValidRowCount + 1
                        With _cellItems(_lineStyle.ValidRowCount)
                            .Values = New Double(_lineStyle.ResponseCount) {}
                            .PlacementX = New Double(_lineStyle.ResponseCount) {}
                            .PlacementY = New Double(_lineStyle.ResponseCount) {}
                            .Label = _breakLabel
                            .Frequency = _frequency
                            .Group = _rowGroup
                            For _loopIndex = 1 To _lineStyle.ResponseCount
                                .Values(_loopIndex) = _responseValues(_loopIndex)
                            Next
                        End With
                    End If

                End If

            Next

            ' Without a break variable no label is ever added, so the count is forced to 1 to give
            ' the later loops one group that covers all rows.
            If _lineStyle.GroupCount = 0 Then
                _lineStyle.GroupCount = 1
            End If

            ' With no stored row, this sets the error message and returns before any group table
            ' is built, so ComputeTests is not called.
            If _lineStyle.ValidRowCount < 1 Then
                _errorMessage = StringTable.GetString(1248901)
                Exit Sub
            End If

            ' Sorting reorders GroupLabels, which is why GroupIndex is assigned only afterward.
            ' ReportCount is the number of groups when rows are broken down, otherwise the number
            ' of responses.
            If _lineStyle.BreakVarIndex > 0 Then
                ColumnWriter.SortGroupLabels(_values(_lineStyle.BreakVarIndex).VarNo, _lineStyle.GroupCount, _lineStyle.GroupLabels)
                _lineStyle.ReportCount = _lineStyle.GroupCount
            Else
                _lineStyle.ReportCount = _lineStyle.ResponseCount
            End If

            REM * Assign each row to its group *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' Uses the same case-insensitive match as the label search above. Every stored
                ' label was added to GroupLabels, so each row finds its group's new position after
                ' sorting.
                If _lineStyle.BreakVarIndex > 0 Then
                    With _cellItems(_itemIndex)
                        For _labelIndex = 1 To _lineStyle.GroupCount
                            If UCase(_lineStyle.GroupLabels(_labelIndex)) = UCase(.Label) Then
                                .GroupIndex = _labelIndex
                                Exit For
                            End If
                        Next
                    End With
                Else
                    _cellItems(_itemIndex).GroupIndex = 1
                End If
            Next

            REM * Allocate the group tables *
            ReDim _rulerItems(_lineStyle.GroupCount)
            ' Each group gets square tables of size (ResponseCount+1)² for 1-based response pairs.
            ' The tables start at zero and are filled by the passes below.
            For _groupIndex = 1 To _lineStyle.GroupCount
                With _rulerItems(_groupIndex)
                    .Theta = New Double(_lineStyle.ResponseCount) {}
                    .Covariance = New Double(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .WeightX = New Double(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .WeightY = New Double(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .CovX = New Double(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .CovY = New Double(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .CorrX = New SectionVariable.CorrType(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                    .CorrY = New SectionVariable.CorrType(_lineStyle.ResponseCount, _lineStyle.ResponseCount) {}
                End With
            Next

            ' Each group and response gets value arrays sized for ValidRowCount, the most values
            ' one record can receive. The Count fields then say how much of each array is filled.
            For _groupIndex = 1 To _lineStyle.GroupCount
                _rulerItems(_groupIndex).Records = New SectionVariable.CellRecord(_lineStyle.ResponseCount) {}
                For _loopIndex = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_groupIndex).Records(_loopIndex)
                        .AllValues = New Double(_lineStyle.ValidRowCount) {}
                        .ValuesX = New Double(_lineStyle.ValidRowCount) {}
                        .ValuesY = New Double(_lineStyle.ValidRowCount) {}
                        .Groups = New Double(_lineStyle.ValidRowCount) {}
                        .Freqs = New Double(_lineStyle.ValidRowCount) {}
                        .FreqsX = New Double(_lineStyle.ValidRowCount) {}
                        .FreqsY = New Double(_lineStyle.ValidRowCount) {}
                        ' With one group, the title is the response name. Otherwise the title
                        ' joins the response name, the first break variable's name and the group's
                        ' label with separator strings, and the short title leaves out the
                        ' response name.
                        If _lineStyle.GroupCount <= 1 Then
                            .Title = _lineStyle.Responses(_loopIndex).VarName
                            .ShortTitle = .Title
                        Else
                            .Title = _lineStyle.Responses(_loopIndex).VarName & StringTable.GetString(926351) & _lineStyle.BreakVars(1).VarName & StringTable.GetString(567839) & _lineStyle.GroupLabels(_groupIndex)
                            .ShortTitle = _lineStyle.BreakVars(1).VarName & StringTable.GetString(567839) & _lineStyle.GroupLabels(_groupIndex)
                        End If
                    End With
                Next
            Next

            REM * Distribute the values into the groups *
            For _rowIndex = 1 To _lineStyle.ValidRowCount
                ' Count, CountX and CountY serve as running fill positions. A missing value is
                ' skipped for that response only, so the counts can differ between responses. For
                ' example, a group of 5 rows with one missing on response 2 gets Count 4 for
                ' response 2.
                _groupIndex = _cellItems(_rowIndex).GroupIndex
                For _loopIndex = 1 To _lineStyle.ResponseCount
                    If _cellItems(_rowIndex).Values(_loopIndex) <> -1.7E+308 Then
                        With _rulerItems(_groupIndex).Records(_loopIndex)
                            .Count = .Count + 1
                            .AllValues(.Count) = _cellItems(_rowIndex).Values(_loopIndex)
                            .Groups(.Count) = _cellItems(_rowIndex).Group
                            .Freqs(.Count) = _cellItems(_rowIndex).Frequency
                            ' Each present value goes into the combined arrays and also into the X
                            ' or Y arrays of its side, so Count = CountX + CountY.
                            If _cellItems(_rowIndex).Group = 0 Then
                                .CountX = .CountX + 1
                                .ValuesX(.CountX) = _cellItems(_rowIndex).Values(_loopIndex)
                                .FreqsX(.CountX) = _cellItems(_rowIndex).Frequency
                            Else
                                .CountY = .CountY + 1
                                .ValuesY(.CountY) = _cellItems(_rowIndex).Values(_loopIndex)
                                .FreqsY(.CountY) = _cellItems(_rowIndex).Frequency
                            End If
                        End With
                    End If
                Next
            Next

            REM * Summaries, means and standard deviations *
            For _groupIndex = 1 To _lineStyle.GroupCount
                For _loopIndex = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_groupIndex).Records(_loopIndex)
                        ' Each record is tabulated three times: combined, side X and side Y. Each
                        ' call fills its own sorted count, sorted values, sorted frequencies and
                        ' summary.
                        ProgressReporter.TabulateValues(.Count, .AllValues, .Freqs, .AllSortedCount, .AllSortedValues, .AllSortedFreqs, .AllSummary)
                        ProgressReporter.TabulateValues(.CountX, .ValuesX, .FreqsX, .XSortedCount, .XSortedValues, .XSortedFreqs, .XSummary)
                        ProgressReporter.TabulateValues(.CountY, .ValuesY, .FreqsY, .YSortedCount, .YSortedValues, .YSortedFreqs, .YSummary)

                        ' The mean comes from _yValues(1). The standard deviation uses _xValues(2)
                        ' and _scaleY as they stand after the call. For example, _xValues(2)=16
                        ' with _scaleY=5 gives Sqrt(16/4)=2. When _scaleY is 1 or less, it is set
                        ' to 0.
                        RegressionMethods.ComputeMomentCoefficients(.XSortedCount, _scaleY, 1, .XSortedValues, .XSortedFreqs, 2, _xValues, _yValues, _panel)
                        .MomentsX.Mean = _yValues(1)
                        If _scaleY > 1 Then
                            .MomentsX.StdDev = Math.Sqrt(Math.Abs(_xValues(2)) / (_scaleY - 1))
                        Else
                            .MomentsX.StdDev = 0
                        End If

                        RegressionMethods.ComputeMomentCoefficients(.YSortedCount, _scaleY, 1, .YSortedValues, .YSortedFreqs, 2, _xValues, _yValues, _panel)
                        .MomentsY.Mean = _yValues(1)
                        If _scaleY > 1 Then
                            .MomentsY.StdDev = Math.Sqrt(Math.Abs(_xValues(2)) / (_scaleY - 1))
                        Else
                            .MomentsY.StdDev = 0
                        End If
                    End With
                Next
            Next

            REM * Group weights and pairwise comparisons *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' For each response pair r≤c where the row has both values, the row's frequency is
                ' added to WeightX or WeightY and mirrored to (c,r). The diagonal is thus the
                ' weighted count of one side's present values. For example, X rows with
                ' frequencies 2 and 3 give WeightX(1,1)=5.
                _groupIndex = _cellItems(_itemIndex).GroupIndex
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        If Not (_cellItems(_itemIndex).Values(_rowResponse) = -1.7E+308) And Not (_cellItems(_itemIndex).Values(_columnResponse) = -1.7E+308) Then
                            If _cellItems(_itemIndex).Group = 0 Then
                                _rulerItems(_groupIndex).WeightX(_rowResponse, _columnResponse) = _rulerItems(_groupIndex).WeightX(_rowResponse, _columnResponse) + _cellItems(_itemIndex).Frequency
                                If _rowResponse <> _columnResponse Then
                                    _rulerItems(_groupIndex).WeightX(_columnResponse, _rowResponse) = _rulerItems(_groupIndex).WeightX(_rowResponse, _columnResponse)
                                End If
                            Else
                                _rulerItems(_groupIndex).WeightY(_rowResponse, _columnResponse) = _rulerItems(_groupIndex).WeightY(_rowResponse, _columnResponse) + _cellItems(_itemIndex).Frequency
                                If _rowResponse <> _columnResponse Then
                                    _rulerItems(_groupIndex).WeightY(_columnResponse, _rowResponse) = _rulerItems(_groupIndex).WeightY(_rowResponse, _columnResponse)
                                End If
                            End If
                        End If
                    Next
                Next

                ' Each Y row is paired with every X row of the same group. The comparison, with
                ' the X value as the first argument, is weighted by both frequencies and summed
                ' into Theta. Comparisons returning -1.7E+308 add nothing.
                If _cellItems(_itemIndex).Group = 1 Then
                    For _otherItemIndex = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_otherItemIndex).Group = 0 And _groupIndex = _cellItems(_otherItemIndex).GroupIndex Then
                            For _loopIndex = 1 To _lineStyle.ResponseCount
                                _comparison = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_otherItemIndex).Values(_loopIndex), _cellItems(_itemIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _rulerItems(_groupIndex).Theta(_loopIndex) = _rulerItems(_groupIndex).Theta(_loopIndex) + _comparison * _cellItems(_itemIndex).Frequency * _cellItems(_otherItemIndex).Frequency
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            ' Dividing by both diagonal weights turns the sum into a weighted mean over all X–Y
            ' pairs. For example, a sum of 6 with WeightX 3 and WeightY 4 gives 0.5. If either
            ' side has no value for the response, Theta is 0.
            For _groupIndex = 1 To _lineStyle.GroupCount
                For _loopIndex = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_groupIndex)
                        If .WeightX(_loopIndex, _loopIndex) > 0 And .WeightY(_loopIndex, _loopIndex) > 0 Then
                            .Theta(_loopIndex) = .Theta(_loopIndex) / .WeightX(_loopIndex, _loopIndex) / .WeightY(_loopIndex, _loopIndex)
                        Else
                            .Theta(_loopIndex) = 0
                        End If
                    End With
                Next
            Next

            REM * Placements of each row against the other group *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' Each row's placement is the mean of its comparisons against the other side of
                ' its group, weighted by the other row's frequency and divided by that side's
                ' diagonal weight. The X value is passed first in both branches, as for Theta.
                ' When every pair yields a comparison, the frequency-weighted mean of one side's
                ' placements equals Theta.
                _groupIndex = _cellItems(_itemIndex).GroupIndex
                If _cellItems(_itemIndex).Group = 0 Then
                    For _otherItemIndex = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_otherItemIndex).Group = 1 And _groupIndex = _cellItems(_otherItemIndex).GroupIndex Then
                            For _loopIndex = 1 To _lineStyle.ResponseCount
                                _comparison = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_itemIndex).Values(_loopIndex), _cellItems(_otherItemIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _cellItems(_itemIndex).PlacementX(_loopIndex) = _cellItems(_itemIndex).PlacementX(_loopIndex) + _comparison * _cellItems(_otherItemIndex).Frequency / _rulerItems(_groupIndex).WeightY(_loopIndex, _loopIndex)
                                End If
                            Next
                        End If
                    Next
                Else
                    For _otherItemIndex = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_otherItemIndex).Group = 0 And _groupIndex = _cellItems(_otherItemIndex).GroupIndex Then
                            For _loopIndex = 1 To _lineStyle.ResponseCount
                                _comparison = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_otherItemIndex).Values(_loopIndex), _cellItems(_itemIndex).Values(_loopIndex))
                                If _comparison <> -1.7E+308 Then
                                    _cellItems(_itemIndex).PlacementY(_loopIndex) = _cellItems(_itemIndex).PlacementY(_loopIndex) + _comparison * _cellItems(_otherItemIndex).Frequency / _rulerItems(_groupIndex).WeightX(_loopIndex, _loopIndex)
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            REM * Correlations: sums for the means *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' The correlations use two passes. This pass sums the frequency-weighted N and the
                ' value sums for each pair r≤c, using only rows that have both values, so each
                ' pair has its own means.
                _groupIndex = _cellItems(_itemIndex).GroupIndex
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        If _cellItems(_itemIndex).Values(_rowResponse) <> -1.7E+308 And _cellItems(_itemIndex).Values(_columnResponse) <> -1.7E+308 Then
                        With _rulerItems(_groupIndex)
                            If _cellItems(_itemIndex).Group = 0 Then
                                .CorrX(_rowResponse, _columnResponse).N = .CorrX(_rowResponse, _columnResponse).N + _cellItems(_itemIndex).Frequency
                                .CorrX(_rowResponse, _columnResponse).MeanX = .CorrX(_rowResponse, _columnResponse).MeanX + _cellItems(_itemIndex).Frequency * _cellItems(_itemIndex).Values(_rowResponse)
                                .CorrX(_rowResponse, _columnResponse).MeanY = .CorrX(_rowResponse, _columnResponse).MeanY + _cellItems(_itemIndex).Frequency * _cellItems(_itemIndex).Values(_columnResponse)
                            Else
                                .CorrY(_rowResponse, _columnResponse).N = .CorrY(_rowResponse, _columnResponse).N + _cellItems(_itemIndex).Frequency
                                .CorrY(_rowResponse, _columnResponse).MeanX = .CorrY(_rowResponse, _columnResponse).MeanX + _cellItems(_itemIndex).Frequency * _cellItems(_itemIndex).Values(_rowResponse)
                                .CorrY(_rowResponse, _columnResponse).MeanY = .CorrY(_rowResponse, _columnResponse).MeanY + _cellItems(_itemIndex).Frequency * _cellItems(_itemIndex).Values(_columnResponse)
                            End If
                        End With
                        End If
                    Next
                Next
            Next

            ' Turns the sums into means. Where N is 0, the sums stay zero.
            For _groupIndex = 1 To _lineStyle.GroupCount
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        With _rulerItems(_groupIndex).CorrX(_rowResponse, _columnResponse)
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                        With _rulerItems(_groupIndex).CorrY(_rowResponse, _columnResponse)
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                    Next
                Next
            Next

            REM * Correlations: sums of squares and cross products *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' Deviations are taken from the pair-specific means of the row's side, and SDX,
                ' SDY and SXY collect the weighted squares and cross products. The empty first
                ' branch skips rows missing either value.
                _groupIndex = _cellItems(_itemIndex).GroupIndex
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        If _cellItems(_itemIndex).Values(_rowResponse) = -1.7E+308 Or _cellItems(_itemIndex).Values(_columnResponse) = -1.7E+308 Then
                        ElseIf _cellItems(_itemIndex).Group = 0 Then
                            With _rulerItems(_groupIndex).CorrX(_rowResponse, _columnResponse)
                                _xDeviation = _cellItems(_itemIndex).Values(_rowResponse) - .MeanX
                                _yDeviation = _cellItems(_itemIndex).Values(_columnResponse) - .MeanY
                                .SDX = .SDX + _xDeviation * _xDeviation * _cellItems(_itemIndex).Frequency
                                .SDY = .SDY + _yDeviation * _yDeviation * _cellItems(_itemIndex).Frequency
                                .SXY = .SXY + _xDeviation * _yDeviation * _cellItems(_itemIndex).Frequency
                            End With
                        Else
                            With _rulerItems(_groupIndex).CorrY(_rowResponse, _columnResponse)
                                _xDeviation = _cellItems(_itemIndex).Values(_rowResponse) - .MeanX
                                _yDeviation = _cellItems(_itemIndex).Values(_columnResponse) - .MeanY
                                .SDX = .SDX + _xDeviation * _xDeviation * _cellItems(_itemIndex).Frequency
                                .SDY = .SDY + _yDeviation * _yDeviation * _cellItems(_itemIndex).Frequency
                                .SXY = .SXY + _xDeviation * _yDeviation * _cellItems(_itemIndex).Frequency
                            End With
                        End If
                    Next
                Next
            Next

            ' r = SXY / Sqrt(SDX·SDY), or 0 when that root is 0. For example, deviations x (−1, 1)
            ' and y (−2, 2) with weight 1 give SDX 2, SDY 8 and SXY 4, so r=1. SDX and SDY are
            ' then converted to standard deviations with N−1 when N>1, e.g. Sqrt(2/1).
            For _groupIndex = 1 To _lineStyle.GroupCount
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        With _rulerItems(_groupIndex).CorrX(_rowResponse, _columnResponse)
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
                        With _rulerItems(_groupIndex).CorrY(_rowResponse, _columnResponse)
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
                        ' Only the upper triangle was computed; the lower cell receives a clone of
                        ' it, so both triangles hold the same figures.
                        If _rowResponse <> _columnResponse Then
                            _rulerItems(_groupIndex).CorrX(_columnResponse, _rowResponse) = CType(_rulerItems(_groupIndex).CorrX(_rowResponse, _columnResponse).Clone(), SectionVariable.CorrType)
                            _rulerItems(_groupIndex).CorrY(_columnResponse, _rowResponse) = CType(_rulerItems(_groupIndex).CorrY(_rowResponse, _columnResponse).Clone(), SectionVariable.CorrType)
                        End If
                    Next
                Next
            Next

            REM * Covariances of the placements *
            For _itemIndex = 1 To _lineStyle.ValidRowCount
                ' Sums each row's frequency-weighted product of placement deviations from Theta
                ' into CovX or CovY by side, for the upper triangle only.
                _groupIndex = _cellItems(_itemIndex).GroupIndex
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        With _rulerItems(_groupIndex)
                            If _cellItems(_itemIndex).Group = 0 Then
                                .CovX(_rowResponse, _columnResponse) = .CovX(_rowResponse, _columnResponse) + (_cellItems(_itemIndex).PlacementX(_rowResponse) - .Theta(_rowResponse)) * (_cellItems(_itemIndex).PlacementX(_columnResponse) - .Theta(_columnResponse)) * _cellItems(_itemIndex).Frequency
                            Else
                                .CovY(_rowResponse, _columnResponse) = .CovY(_rowResponse, _columnResponse) + (_cellItems(_itemIndex).PlacementY(_rowResponse) - .Theta(_rowResponse)) * (_cellItems(_itemIndex).PlacementY(_columnResponse) - .Theta(_columnResponse)) * _cellItems(_itemIndex).Frequency
                            End If
                        End With
                    Next
                Next
            Next

            ' Each side's sum is divided by its pair weight minus 1, then divided by the weight
            ' again and added into Covariance. For example, an X sum of 8 with weight 5 gives 2,
            ' then 0.4; a Y sum of 9 with weight 4 gives 3, then 0.75; Covariance is 1.15. A side
            ' whose weight is 1 or less adds nothing.
            For _groupIndex = 1 To _lineStyle.GroupCount
                For _rowResponse = 1 To _lineStyle.ResponseCount
                    For _columnResponse = _rowResponse To _lineStyle.ResponseCount
                        With _rulerItems(_groupIndex)
                            If .WeightX(_rowResponse, _columnResponse) > 1 Then
                                .CovX(_rowResponse, _columnResponse) = .CovX(_rowResponse, _columnResponse) / (.WeightX(_rowResponse, _columnResponse) - 1)
                                .Covariance(_rowResponse, _columnResponse) = .CovX(_rowResponse, _columnResponse) / .WeightX(_rowResponse, _columnResponse)
                                If _rowResponse <> _columnResponse Then
                                    .Covariance(_columnResponse, _rowResponse) = .Covariance(_rowResponse, _columnResponse)
                                End If
                            End If
                            If .WeightY(_rowResponse, _columnResponse) > 1 Then
                                .CovY(_rowResponse, _columnResponse) = .CovY(_rowResponse, _columnResponse) / (.WeightY(_rowResponse, _columnResponse) - 1)
                                .Covariance(_rowResponse, _columnResponse) = .Covariance(_rowResponse, _columnResponse) + .CovY(_rowResponse, _columnResponse) / .WeightY(_rowResponse, _columnResponse)
                                If _rowResponse <> _columnResponse Then
                                    .Covariance(_columnResponse, _rowResponse) = .Covariance(_rowResponse, _columnResponse)
                                End If
                            End If
                        End With
                    Next
                Next
            Next

            ' Hands the line style, the finished group tables and _gridCells to
            ' CrossProducts.ComputeTests, which runs only after every table above is complete.
            CrossProducts.ComputeTests(_lineStyle, _rulerItems, _gridCells)

        End Sub

    End Class

End Namespace
