Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting

    Partial Friend NotInheritable Class CrossTabAnalyzer

        REM *******************************************************************************************************
        REM  Build the group tables: read the rows, sort them into break groups and accumulate the statistics.
        REM *******************************************************************************************************
        Private Sub ComputeTables()

            REM * Copy the variable definitions *
            ReDim _values(_lineStyle.VarCount)
            ' Works on clones of the variable definitions; ReadRecord refills _values for every
            ' row instead of the entries held in _lineStyle.Variables. Arrays here and below are
            ' 1-based, and index 0 is never used.
            For _precision = 1 To _lineStyle.VarCount
                _values(_precision) = CType(_lineStyle.Variables(_precision).Var.Clone(), DataTypes.ValueType)
            Next

            ' Sized for every row, but only entries 1 to ValidRowCount are filled, and only rows
            ' that pass every check below.
            ReDim _cellItems(_lineStyle.RowCount)
            _lineStyle.ValidRowCount = 0
            _lineStyle.GroupCount = 0
            ReDim _lineStyle.GroupLabels(_lineStyle.RowCount)

            REM * Read the rows *
            For _lineWidth = 1 To _lineStyle.RowCount

                If _lineWidth Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                If FilterEngine.IsRowAllowed(_lineWidth) Then

                    CellWriter.ReadRecord(_lineWidth, _lineStyle.VarCount, _values, _cachedObjects, _seriesIndex)

                    ' _initialColumn is the reject flag for this row. It starts at 0, the checks
                    ' below only ever set it to 1, and a row is stored only if it is still 0 at
                    ' the end.
                    _initialColumn = 0

                    REM * Frequency variable *
                    If _lineStyle.FreqVarIndex > 0 Then
                        ' A row whose frequency is missing or below 1 is rejected, so every stored
                        ' Frequency is at least 1.
                        If _values(_lineStyle.FreqVarIndex).IsMissing Then
                            _initialColumn = 1
                        Else
                            _maxValue = CDbl(_cachedObjects(_values(_lineStyle.FreqVarIndex).VarNo))
                            If _maxValue < 1 Then
                                _initialColumn = 1
                            End If
                        End If
                    Else
                        ' Without a frequency variable every row weighs 1.
                        _maxValue = 1
                    End If

                    REM * Group variable *
                    If _values(_lineStyle.GroupVarIndex).IsMissing Or _initialColumn = 1 Then
                        _initialColumn = 1
                    Else
                        Dim groupVarNo As Integer = _values(_lineStyle.GroupVarIndex).VarNo
                        Dim lateArgs As Object() = New Object() {_cachedObjects(groupVarNo)}
                        Dim copyBack As Boolean() = New Boolean() {True}
                        ' Late-bound call on Strings, with the member name taken from the string
                        ' table. copyBack asks for the ByRef argument to be returned, and it is
                        ' written back into the cache below.
                        Dim groupValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
                        If copyBack(0) Then
                            _cachedObjects(groupVarNo) = lateArgs(0)
                        End If
                        ' Rows whose group value equals _headerText form group 1 (the Y side).
                        ' Every other non-missing value goes to group 0 (the X side), so only two
                        ' groups ever exist.
                        If groupValue = _headerText Then
                            _minValue = 1
                        Else
                            _minValue = 0
                        End If
                    End If

                    REM * Response variables *
                    If _initialColumn = 0 Then
                        ' _weights holds this row's response values, not frequencies.
                        ReDim _weights(_lineStyle.ResponseCount)
                        _legendPosition = 0
                        For _precision = 1 To _lineStyle.ResponseCount
                            _tickCount = _lineStyle.FirstResponse + _precision - 1
                            ' Counts the responses equal to -1.7E+308. If all of them match, the
                            ' row is rejected.
                            If _cachedObjects(_values(_tickCount).VarNo) = -1.7E+308 Then
                                _legendPosition = _legendPosition + 1
                            End If
                            _weights(_precision) = CDbl(_cachedObjects(_values(_tickCount).VarNo))
                        Next
                        If _legendPosition = _lineStyle.ResponseCount Then
                            _initialColumn = 1
                        End If
                        ' Without a break variable and with several responses, any matching
                        ' response rejects the row, so all responses share the same rows. With a
                        ' break variable, partial rows are kept and pairs are screened at the
                        ' weight step.
                        If _lineStyle.BreakVarIndex = 0 And _lineStyle.ResponseCount > 1 AndAlso _legendPosition > 0 Then
                            _initialColumn = 1
                        End If
                    End If

                    REM * Break variable *
                    If _initialColumn = 0 And _lineStyle.BreakVarIndex > 0 Then
                        ' A blank break value rejects the row.
                        _fileName = Trim(CStr(_cachedObjects(_values(_lineStyle.BreakVarIndex).VarNo)))
                        If Len(_fileName) = 0 Then
                            _initialColumn = 1
                        Else
                            _labelFontSize = 0
                            For _pixelHeight = 1 To _lineStyle.GroupCount
                                ' Labels match without regard to case, and the first spelling seen
                                ' is the one kept. GroupLabels was sized by RowCount, so a new
                                ' label per row always fits.
                                If UCase(_fileName) = UCase(_lineStyle.GroupLabels(_pixelHeight)) Then
                                    _labelFontSize = _pixelHeight
                                    Exit For
                                End If
                            Next
                            If _labelFontSize = 0 Then
                                _lineStyle.GroupCount = _lineStyle.GroupCount + 1
                                _lineStyle.GroupLabels(_lineStyle.GroupCount) = _fileName
                            End If
                        End If
                    Else
                        ' Without a break variable the label is empty and every row later falls
                        ' into group 1.
                        _fileName = ""
                    End If

                    REM * Store the row *
                    If _initialColumn = 0 Then
                        _lineStyle.ValidRowCount = _lineStyle.ValidRowCount + 1
                        With _cellItems(_lineStyle.ValidRowCount)
                            ' Sized ResponseCount + 1 to match the 1-based indexing. The
                            ' placements start at zero and are summed into later.
                            .Values = New Double(_lineStyle.ResponseCount) {}
                            .PlacementX = New Double(_lineStyle.ResponseCount) {}
                            .PlacementY = New Double(_lineStyle.ResponseCount) {}
                            .Label = _fileName
                            .Frequency = _maxValue
                            .Group = _minValue
                            For _precision = 1 To _lineStyle.ResponseCount
                                .Values(_precision) = _weights(_precision)
                            Next
                        End With
                    End If

                End If

            Next

            ' No break variable means a single group.
            If _lineStyle.GroupCount = 0 Then
                _lineStyle.GroupCount = 1
            End If

            ' With no valid rows, only the footer message is set. The group tables stay
            ' unallocated and the statistics step is never reached.
            If _lineStyle.ValidRowCount < 1 Then
                _footerText = StringTable.GetString(1248901)
                Exit Sub
            End If

            If _lineStyle.BreakVarIndex > 0 Then
                ' Sorting can reorder the labels, so group indexes are assigned only after this
                ' call, by matching labels again.
                ColumnWriter.SortGroupLabels(_values(_lineStyle.BreakVarIndex).VarNo, _lineStyle.GroupCount, _lineStyle.GroupLabels)
                ' With a break variable there is one report per group; otherwise there is one per
                ' response.
                _lineStyle.ReportCount = _lineStyle.GroupCount
            Else
                _lineStyle.ReportCount = _lineStyle.ResponseCount
            End If

            REM * Assign each row to its group *
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                If _lineStyle.BreakVarIndex > 0 Then
                    With _cellItems(_pixelWidth)
                        For _pixelHeight = 1 To _lineStyle.GroupCount
                            If UCase(_lineStyle.GroupLabels(_pixelHeight)) = UCase(.Label) Then
                                .GroupIndex = _pixelHeight
                                Exit For
                            End If
                        Next
                    End With
                Else
                    _cellItems(_pixelWidth).GroupIndex = 1
                End If
            Next

            REM * Allocate the group tables *
            ReDim _rulerItems(_lineStyle.GroupCount)
            For _initialRow = 1 To _lineStyle.GroupCount
                With _rulerItems(_initialRow)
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

            For _initialRow = 1 To _lineStyle.GroupCount
                _rulerItems(_initialRow).Records = New SectionVariable.CellRecord(_lineStyle.ResponseCount) {}
                For _precision = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_initialRow).Records(_precision)
                        ' Sized by ValidRowCount so that even a group holding every row fits.
                        .AllValues = New Double(_lineStyle.ValidRowCount) {}
                        .ValuesX = New Double(_lineStyle.ValidRowCount) {}
                        .ValuesY = New Double(_lineStyle.ValidRowCount) {}
                        .Groups = New Double(_lineStyle.ValidRowCount) {}
                        .Freqs = New Double(_lineStyle.ValidRowCount) {}
                        .FreqsX = New Double(_lineStyle.ValidRowCount) {}
                        .FreqsY = New Double(_lineStyle.ValidRowCount) {}
                        If _lineStyle.GroupCount <= 1 Then
                            .Title = _lineStyle.Responses(_precision).VarName
                            .ShortTitle = .Title
                        Else
                            ' With several groups, titles carry the break variable name and the
                            ' group label to tell the groups apart.
                            .Title = _lineStyle.Responses(_precision).VarName & StringTable.GetString(926351) & _lineStyle.BreakVars(1).VarName & StringTable.GetString(567839) & _lineStyle.GroupLabels(_initialRow)
                            .ShortTitle = _lineStyle.BreakVars(1).VarName & StringTable.GetString(567839) & _lineStyle.GroupLabels(_initialRow)
                        End If
                    End With
                Next
            Next

            REM * Distribute the values into the groups *
            For _lineWidth = 1 To _lineStyle.ValidRowCount
                _initialRow = _cellItems(_lineWidth).GroupIndex
                For _precision = 1 To _lineStyle.ResponseCount
                    ' Values equal to -1.7E+308 are skipped for that response only, so Count,
                    ' CountX and CountY can differ between responses of the same group.
                    If _cellItems(_lineWidth).Values(_precision) <> -1.7E+308 Then
                        With _rulerItems(_initialRow).Records(_precision)
                            .Count = .Count + 1
                            .AllValues(.Count) = _cellItems(_lineWidth).Values(_precision)
                            .Groups(.Count) = _cellItems(_lineWidth).Group
                            .Freqs(.Count) = _cellItems(_lineWidth).Frequency
                            If _cellItems(_lineWidth).Group = 0 Then
                                .CountX = .CountX + 1
                                .ValuesX(.CountX) = _cellItems(_lineWidth).Values(_precision)
                                .FreqsX(.CountX) = _cellItems(_lineWidth).Frequency
                            Else
                                .CountY = .CountY + 1
                                .ValuesY(.CountY) = _cellItems(_lineWidth).Values(_precision)
                                .FreqsY(.CountY) = _cellItems(_lineWidth).Frequency
                            End If
                        End With
                    End If
                Next
            Next

            REM * Summaries, means and standard deviations *
            For _initialRow = 1 To _lineStyle.GroupCount
                For _precision = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_initialRow).Records(_precision)
                        ' Each summary also yields the sorted values and frequencies that the
                        ' moment calls below read, so it must run first.
                        ProgressReporter.TabulateValues(.Count, .AllValues, .Freqs, .AllSortedCount, .AllSortedValues, .AllSortedFreqs, .AllSummary)
                        ProgressReporter.TabulateValues(.CountX, .ValuesX, .FreqsX, .XSortedCount, .XSortedValues, .XSortedFreqs, .XSummary)
                        ProgressReporter.TabulateValues(.CountY, .ValuesY, .FreqsY, .YSortedCount, .YSortedValues, .YSortedFreqs, .YSummary)

                        ' StdDev divides by _scaleY - 1; for example, _xValues(2) = 8 with _scaleY
                        ' = 5 gives Sqrt(8 / 4) = 1.414. With _scaleY of 1 or less it is set to 0
                        ' to avoid dividing by zero or a negative. Abs keeps the root real if the
                        ' returned value is negative.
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
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                _initialRow = _cellItems(_pixelWidth).GroupIndex
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        ' WeightX(p, q) and WeightY(p, q) sum the frequencies of rows where both
                        ' responses p and q are present. Only the upper triangle is accumulated
                        ' and then mirrored, and the diagonal is the per-response weight used for
                        ' Theta and the placements.
                        If Not (_cellItems(_pixelWidth).Values(_printWidth) = -1.7E+308) And Not (_cellItems(_pixelWidth).Values(_dpi) = -1.7E+308) Then
                            If _cellItems(_pixelWidth).Group = 0 Then
                                _rulerItems(_initialRow).WeightX(_printWidth, _dpi) = _rulerItems(_initialRow).WeightX(_printWidth, _dpi) + _cellItems(_pixelWidth).Frequency
                                If _printWidth <> _dpi Then
                                    _rulerItems(_initialRow).WeightX(_dpi, _printWidth) = _rulerItems(_initialRow).WeightX(_printWidth, _dpi)
                                End If
                            Else
                                _rulerItems(_initialRow).WeightY(_printWidth, _dpi) = _rulerItems(_initialRow).WeightY(_printWidth, _dpi) + _cellItems(_pixelWidth).Frequency
                                If _printWidth <> _dpi Then
                                    _rulerItems(_initialRow).WeightY(_dpi, _printWidth) = _rulerItems(_initialRow).WeightY(_printWidth, _dpi)
                                End If
                            End If
                        End If
                    Next
                Next

                ' For every group-1 row, each group-0 row in the same stratum is compared. The X
                ' value is always passed first here and in the placement step, so Theta and the
                ' placements agree in direction. Each comparison is weighted by both frequencies.
                If _cellItems(_pixelWidth).Group = 1 Then
                    For _printHeight = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_printHeight).Group = 0 And _initialRow = _cellItems(_printHeight).GroupIndex Then
                            For _precision = 1 To _lineStyle.ResponseCount
                                _scaleX = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_printHeight).Values(_precision), _cellItems(_pixelWidth).Values(_precision))
                                ' Comparisons that return -1.7E+308 add nothing.
                                If _scaleX <> -1.7E+308 Then
                                    _rulerItems(_initialRow).Theta(_precision) = _rulerItems(_initialRow).Theta(_precision) + _scaleX * _cellItems(_pixelWidth).Frequency * _cellItems(_printHeight).Frequency
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            For _initialRow = 1 To _lineStyle.GroupCount
                For _precision = 1 To _lineStyle.ResponseCount
                    With _rulerItems(_initialRow)
                        If .WeightX(_precision, _precision) > 0 And .WeightY(_precision, _precision) > 0 Then
                            ' Theta becomes the weighted mean comparison over all X-Y pairs. For
                            ' example, two X rows of frequency 1 and one Y row of frequency 2 with
                            ' results 1 and 0 give (1*2*1 + 0) / 2 / 2 = 0.5. If either side has
                            ' no weight for the response, Theta is 0.
                            .Theta(_precision) = .Theta(_precision) / .WeightX(_precision, _precision) / .WeightY(_precision, _precision)
                        Else
                            .Theta(_precision) = 0
                        End If
                    End With
                Next
            Next

            REM * Placements of each row against the other group *
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                _initialRow = _cellItems(_pixelWidth).GroupIndex
                ' An X row's placement is its weighted mean comparison against the Y rows of its
                ' stratum, divided by the Y weight. Y rows are averaged over the X weight the same
                ' way.
                If _cellItems(_pixelWidth).Group = 0 Then
                    For _printHeight = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_printHeight).Group = 1 And _initialRow = _cellItems(_printHeight).GroupIndex Then
                            For _precision = 1 To _lineStyle.ResponseCount
                                _scaleX = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_pixelWidth).Values(_precision), _cellItems(_printHeight).Values(_precision))
                                If _scaleX <> -1.7E+308 Then
                                    _cellItems(_pixelWidth).PlacementX(_precision) = _cellItems(_pixelWidth).PlacementX(_precision) + _scaleX * _cellItems(_printHeight).Frequency / _rulerItems(_initialRow).WeightY(_precision, _precision)
                                End If
                            Next
                        End If
                    Next
                Else
                    For _printHeight = 1 To _lineStyle.ValidRowCount
                        If _cellItems(_printHeight).Group = 0 And _initialRow = _cellItems(_printHeight).GroupIndex Then
                            For _precision = 1 To _lineStyle.ResponseCount
                                _scaleX = CrossProducts.CompareValues(_lineStyle.DifferenceType, _cellItems(_printHeight).Values(_precision), _cellItems(_pixelWidth).Values(_precision))
                                If _scaleX <> -1.7E+308 Then
                                    _cellItems(_pixelWidth).PlacementY(_precision) = _cellItems(_pixelWidth).PlacementY(_precision) + _scaleX * _cellItems(_printHeight).Frequency / _rulerItems(_initialRow).WeightX(_precision, _precision)
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            REM * Correlations: sums for the means *
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                ' Means are summed first and divided below before any deviations are taken,
                ' because the sums of squares need the finished means.
                _initialRow = _cellItems(_pixelWidth).GroupIndex
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        If _cellItems(_pixelWidth).Values(_printWidth) <> -1.7E+308 And _cellItems(_pixelWidth).Values(_dpi) <> -1.7E+308 Then
                        With _rulerItems(_initialRow)
                            If _cellItems(_pixelWidth).Group = 0 Then
                                .CorrX(_printWidth, _dpi).N = .CorrX(_printWidth, _dpi).N + _cellItems(_pixelWidth).Frequency
                                .CorrX(_printWidth, _dpi).MeanX = .CorrX(_printWidth, _dpi).MeanX + _cellItems(_pixelWidth).Frequency * _cellItems(_pixelWidth).Values(_printWidth)
                                .CorrX(_printWidth, _dpi).MeanY = .CorrX(_printWidth, _dpi).MeanY + _cellItems(_pixelWidth).Frequency * _cellItems(_pixelWidth).Values(_dpi)
                            Else
                                .CorrY(_printWidth, _dpi).N = .CorrY(_printWidth, _dpi).N + _cellItems(_pixelWidth).Frequency
                                .CorrY(_printWidth, _dpi).MeanX = .CorrY(_printWidth, _dpi).MeanX + _cellItems(_pixelWidth).Frequency * _cellItems(_pixelWidth).Values(_printWidth)
                                .CorrY(_printWidth, _dpi).MeanY = .CorrY(_printWidth, _dpi).MeanY + _cellItems(_pixelWidth).Frequency * _cellItems(_pixelWidth).Values(_dpi)
                            End If
                        End With
                        End If
                    Next
                Next
            Next

            For _initialRow = 1 To _lineStyle.GroupCount
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        With _rulerItems(_initialRow).CorrX(_printWidth, _dpi)
                            ' N stays 0 for a side with no rows in the group; its means are then
                            ' left as 0.
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                        With _rulerItems(_initialRow).CorrY(_printWidth, _dpi)
                            If .N > 0 Then
                                .MeanX = .MeanX / .N
                                .MeanY = .MeanY / .N
                            End If
                        End With
                    Next
                Next
            Next

            REM * Correlations: sums of squares and cross products *
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                _initialRow = _cellItems(_pixelWidth).GroupIndex
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        If _cellItems(_pixelWidth).Values(_printWidth) = -1.7E+308 Or _cellItems(_pixelWidth).Values(_dpi) = -1.7E+308 Then
                        ElseIf _cellItems(_pixelWidth).Group = 0 Then
                            With _rulerItems(_initialRow).CorrX(_printWidth, _dpi)
                                _topMargin = _cellItems(_pixelWidth).Values(_printWidth) - .MeanX
                                _lineSpacing = _cellItems(_pixelWidth).Values(_dpi) - .MeanY
                                .SDX = .SDX + _topMargin * _topMargin * _cellItems(_pixelWidth).Frequency
                                .SDY = .SDY + _lineSpacing * _lineSpacing * _cellItems(_pixelWidth).Frequency
                                .SXY = .SXY + _topMargin * _lineSpacing * _cellItems(_pixelWidth).Frequency
                            End With
                        Else
                            With _rulerItems(_initialRow).CorrY(_printWidth, _dpi)
                                _topMargin = _cellItems(_pixelWidth).Values(_printWidth) - .MeanX
                                _lineSpacing = _cellItems(_pixelWidth).Values(_dpi) - .MeanY
                                .SDX = .SDX + _topMargin * _topMargin * _cellItems(_pixelWidth).Frequency
                                .SDY = .SDY + _lineSpacing * _lineSpacing * _cellItems(_pixelWidth).Frequency
                                .SXY = .SXY + _topMargin * _lineSpacing * _cellItems(_pixelWidth).Frequency
                            End With
                        End If
                    Next
                Next
            Next

            For _initialRow = 1 To _lineStyle.GroupCount
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        With _rulerItems(_initialRow).CorrX(_printWidth, _dpi)
                            ' r is taken while SDX and SDY still hold sums of squares, so this
                            ' step must come before they are turned into standard deviations. If
                            ' either sum is 0, r stays 0.
                            .r = Math.Sqrt(Math.Abs(.SDX * .SDY))
                            If .r > 0 Then
                                .r = .SXY / .r
                            End If
                            ' Sample standard deviation: for example, a sum of squares of 18 with
                            ' N = 3 gives Sqrt(18 / 2) = 3. With N of 1 or less the raw sum is
                            ' left in place.
                            If .N > 1 Then
                                .SDX = Math.Sqrt(Math.Abs(.SDX / (.N - 1)))
                            End If
                            If .N > 1 Then
                                .SDY = Math.Sqrt(Math.Abs(.SDY / (.N - 1)))
                            End If
                        End With
                        With _rulerItems(_initialRow).CorrY(_printWidth, _dpi)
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
                        If _printWidth <> _dpi Then
                            ' The lower triangle gets its own copy of the upper-triangle result.
                            _rulerItems(_initialRow).CorrX(_dpi, _printWidth) = CType(_rulerItems(_initialRow).CorrX(_printWidth, _dpi).Clone(), SectionVariable.CorrType)
                            _rulerItems(_initialRow).CorrY(_dpi, _printWidth) = CType(_rulerItems(_initialRow).CorrY(_printWidth, _dpi).Clone(), SectionVariable.CorrType)
                        End If
                    Next
                Next
            Next

            REM * Covariances of the placements *
            For _pixelWidth = 1 To _lineStyle.ValidRowCount
                _initialRow = _cellItems(_pixelWidth).GroupIndex
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        With _rulerItems(_initialRow)
                            If _cellItems(_pixelWidth).Group = 0 Then
                                ' Weighted cross products of the placements around Theta. These
                                ' use the same upper triangle and are mirrored only in the final
                                ' step.
                                .CovX(_printWidth, _dpi) = .CovX(_printWidth, _dpi) + (_cellItems(_pixelWidth).PlacementX(_printWidth) - .Theta(_printWidth)) * (_cellItems(_pixelWidth).PlacementX(_dpi) - .Theta(_dpi)) * _cellItems(_pixelWidth).Frequency
                            Else
                                .CovY(_printWidth, _dpi) = .CovY(_printWidth, _dpi) + (_cellItems(_pixelWidth).PlacementY(_printWidth) - .Theta(_printWidth)) * (_cellItems(_pixelWidth).PlacementY(_dpi) - .Theta(_dpi)) * _cellItems(_pixelWidth).Frequency
                            End If
                        End With
                    Next
                Next
            Next

            For _initialRow = 1 To _lineStyle.GroupCount
                For _printWidth = 1 To _lineStyle.ResponseCount
                    For _dpi = _printWidth To _lineStyle.ResponseCount
                        With _rulerItems(_initialRow)
                            If .WeightX(_printWidth, _dpi) > 1 Then
                                ' Each side's covariance is divided by its weight minus 1 and then
                                ' by its weight, and the two sides are added. For example, 0.04
                                ' with WeightX 10 gives 0.004, and 0.06 with WeightY 20 gives
                                ' 0.003, for a Covariance of 0.007. A side with weight 1 or less
                                ' adds nothing.
                                .CovX(_printWidth, _dpi) = .CovX(_printWidth, _dpi) / (.WeightX(_printWidth, _dpi) - 1)
                                .Covariance(_printWidth, _dpi) = .CovX(_printWidth, _dpi) / .WeightX(_printWidth, _dpi)
                                If _printWidth <> _dpi Then
                                    .Covariance(_dpi, _printWidth) = .Covariance(_printWidth, _dpi)
                                End If
                            End If
                            If .WeightY(_printWidth, _dpi) > 1 Then
                                .CovY(_printWidth, _dpi) = .CovY(_printWidth, _dpi) / (.WeightY(_printWidth, _dpi) - 1)
                                .Covariance(_printWidth, _dpi) = .Covariance(_printWidth, _dpi) + .CovY(_printWidth, _dpi) / .WeightY(_printWidth, _dpi)
                                If _printWidth <> _dpi Then
                                    .Covariance(_dpi, _printWidth) = .Covariance(_printWidth, _dpi)
                                End If
                            End If
                        End With
                    Next
                Next
            Next

            ' Uses the finished group tables; everything above must be complete before this call.
            CrossProducts.ComputeTests(_lineStyle, _rulerItems, _gridCells)

        End Sub

    End Class

End Namespace
