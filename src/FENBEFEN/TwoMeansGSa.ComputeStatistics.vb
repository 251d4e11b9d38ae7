' Computes two-sample mean statistics for a single look index and stores them in
' _looks(_currentIndex). A first pass over the filtered rows finds the largest covariate value
' among non-missing rows of either chosen group. A second pass collects the anchor factor values
' for each group, keeping only rows whose covariate value lies between 1 and the current index.
' Means, variances, the standard error of the difference and a z statistic are then derived from
' those values. _currentIndex, _lastRow, the two group codes and the factor lists must be set
' before the call, and each call overwrites the current look's arrays and counts.
Imports System.Math
Imports Reporting


' Purpose:  This module calculates the values of the Twomeans
'           Means Report.




Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>
    ''' Cell values passed to ColumnWriter, both to name the group levels and to assign each row to
    ''' a break group.
    ''' </summary>
    Private _cellValues As Object(,)

    Private Sub ComputeStatistics()

        Dim GrpX As Object
        Dim Diff, X, Sum, xx As Double
        Dim I As Integer

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(352901))
        End With


        ' The first covariate supplies the value compared against the look index, while the anchor
        ' factor below supplies the measurement that is averaged.
        _valueCell.VarNo = _covariateFactors(1).Var.VarNo
        _valueCell.InternalType = Enums._InternalType.Numeric

        'find the number of the grouping iD
        _factorCell1.VarNo = _allFactors(_anchorIndex).Var.VarNo
        _factorCell1.InternalType = Enums._InternalType.Numeric
        SubtitleText = ColumnWriter.GetFactorTitle(_allFactors(_anchorIndex), _factorCursor, 0)
        ' Arrays are sized to _lastRow so a group can hold every row; they are filled from index 1
        ' through the running count N, so index 0 is never written.
        ReDim _looks(_currentIndex).X1(_lastRow)
        ReDim _looks(_currentIndex).X2(_lastRow)
        ReDim _looks(_currentIndex).Look1(_lastRow)
        ReDim _looks(_currentIndex).Look2(_lastRow)
        ReDim _labels1(_lastRow)
        ReDim _labels2(_lastRow)

        ' Counts and sums must start at zero because the second pass only adds to them.
        HypothesisTests.ResetMeanStats(_looks(_currentIndex).M1)
        HypothesisTests.ResetMeanStats(_looks(_currentIndex).M2)
        HypothesisTests.ResetTwoMeansResult(_looks(_currentIndex).TT)

        _labelOne = ColumnWriter.GetFactorTitle(_allFactors(_anchorIndex), _factorCursor, 0)
        _groupOneName = ColumnWriter.FormatLevels(_groupOneCode, _breakParms, _factorList, _cellValues, _factorCursor, _flagCount)
        _groupTwoName = ColumnWriter.FormatLevels(_groupTwoCode, _breakParms, _factorList, _cellValues, _factorCursor, _flagCount)
        _dataSource = _labelOne & StringTable.GetString(926351) & _groupOneName
        _dataTag = _labelOne & StringTable.GetString(926351) & _groupTwoName

        Diff = 0
        ' First pass: Diff ends as the largest covariate value among non-missing rows of either
        ' group, and never below 0. For covariate values 2, 5 and 3, Diff is 5.
        For _currentRow = 1 To _lastRow
            ' Progress is written on rows 1, 1001, 2001 and so on, and DoEvents runs at the same
            ' points.
            If _currentRow Mod 1000 = 1 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _currentRow)
            End If
            If FilterEngine.IsRowAllowed(_currentRow) Then
                'call break subroutine here!
                _rowGroup = ColumnWriter.GetBreakGroup(_currentRow, _breakParms, _factorList, _cellValues)

                If _rowGroup = _groupOneCode Or _rowGroup = _groupTwoCode Then

                    _factorCell1.Row = _currentRow
                    _currentValue = CellWriter.GetCellValue(_factorCell1)
                    If Not _factorCell1.IsMissing Then
                        _valueCell.Row = _currentRow
                        GrpX = CellWriter.GetCellValue(_valueCell)
                        If GrpX > Diff Then Diff = CDbl(GrpX)
                    End If

                End If

            End If
        Next

        ' Second pass: a row joins its group only when its covariate value is from 1 to
        ' _currentIndex and _currentIndex does not exceed Diff. With Diff 5 and _currentIndex 3,
        ' rows with values 1, 2 or 3 are kept; with _currentIndex 6, none are.
        For _currentRow = 1 To _lastRow
            If _currentRow Mod 1000 = 1 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _currentRow)
            End If
            If FilterEngine.IsRowAllowed(_currentRow) Then
                _rowGroup = ColumnWriter.GetBreakGroup(_currentRow, _breakParms, _factorList, _cellValues)
                'this if statement looks in the first file in the database if it fits
                'in the group id the make sure its stored in the first file in the database
                If _rowGroup = _groupOneCode Then

                    _factorCell1.Row = _currentRow
                    _currentValue = CellWriter.GetCellValue(_factorCell1)

                    _valueCell.Row = _currentRow
                    GrpX = CellWriter.GetCellValue(_valueCell)

                    If 1 <= GrpX And GrpX <= _currentIndex And _currentIndex <= Diff AndAlso Not _factorCell1.IsMissing Then
                        With _looks(_currentIndex)
                            ' The measurement, source row and covariate value share one position
                            ' so the arrays stay aligned; Mean holds a running sum until it is
                            ' divided below.
                            .M1.N += 1
                            .X1(.M1.N) = _currentValue
                            _labels1(.M1.N) = _currentRow
                            .M1.Mean += _currentValue
                            .Look1(.M1.N) = GrpX
                        End With
                    End If
                End If

                If _rowGroup = _groupTwoCode Then
                    _factorCell1.Row = _currentRow
                    _currentValue = CellWriter.GetCellValue(_factorCell1)

                    _valueCell.Row = _currentRow
                    GrpX = CellWriter.GetCellValue(_valueCell)
                    If 1 <= GrpX And _currentIndex >= GrpX And _currentIndex <= Diff AndAlso Not _factorCell1.IsMissing Then
                        With _looks(_currentIndex)
                            .M2.N += 1
                            .X2(.M2.N) = _currentValue
                            _labels2(.M2.N) = _currentRow
                            .M2.Mean += _currentValue
                            .Look2(.M2.N) = GrpX
                        End With
                    End If
                End If
            End If
        Next

        With _looks(_currentIndex)

            ' The group count for each index is also kept on look 0, for use across looks.
            _looks(0).N1In(_currentIndex) = .M1.N
            ' With one value the running sum already equals the mean, so no division is made; with
            ' zero values the mean keeps its reset value.
            If .M1.N = 1 Then
                .M1.SumSquares = 0
                .M1.Var = 0
                .M1.StdDev = 0
                .M1.SE = 0
            ElseIf .M1.N >= 2 Then
                .M1.Mean = .M1.Mean / .M1.N
                Sum = 0
                ' Sum of squared deviations: for values 4 and 6 the mean is 5, Sum is 2, Var is
                ' 2/(2-1) = 2 and StdDev is about 1.414.
                For I = 1 To .M1.N
                    X = MathHelper.AddR(.X1(I), -.M1.Mean)
                    xx = X
                    Sum += X * xx
                Next I
                .M1.SumSquares = Sum
                .M1.Var = Sum / (.M1.N - 1)
                .M1.StdDev = Sqrt(.M1.Var)
            Else
                .M1.StdDev = 0
                .M1.Var = 0
            End If

            _looks(0).N2In(_currentIndex) = .M2.N
            If .M2.N = 1 Then
                .M2.SumSquares = 0
                .M2.Var = 0
                .M2.StdDev = 0
                .M2.SE = 0
            ElseIf .M2.N >= 2 Then
                .M2.Mean = .M2.Mean / .M2.N
                Sum = 0
                For I = 1 To .M2.N
                    X = MathHelper.AddR(.X2(I), -.M2.Mean)
                    xx = X
                    Sum += X * xx
                Next I
                .M2.SumSquares = Sum
                .M2.Var = Sum / (.M2.N - 1)
                .M2.StdDev = Sqrt(.M2.Var)
            Else
                ' An empty second group is marked with the -1.7E+308 sentinel, whereas an empty
                ' first group gets 0.
                .M2.StdDev = -1.7E+308
                .M2.Var = -1.7E+308
            End If

            ' The difference is set to the sentinel when either group is empty.
            If .M1.N >= 1 And .M2.N >= 1 Then
                .Dif.Mean = .M1.Mean - .M2.Mean
                .Diff = .M1.Mean - .M2.Mean
            Else
                .Dif.Mean = -1.7E+308
                .Diff = -1.7E+308
            End If

            ' Unpooled variance of the difference, s1²/n1 + s2²/n2; a group with fewer than two
            ' values adds nothing. With Var 2 and N 2 in each group, Dif.Var is 1 + 1 = 2.
            .Dif.Var = 0
            If .M1.N >= 2 Then .Dif.Var = .M1.SumSquares / (.M1.N - 1) / .M1.N
            If .M2.N >= 2 Then .Dif.Var = .Dif.Var + .M2.SumSquares / (.M2.N - 1) / .M2.N

            If .Dif.StdDev <> -1.7E+308 Then .Dif.StdDev = Sqrt(.Dif.Var)

            ' Z is the mean difference divided by its standard error. For a difference of 3 with
            ' Dif.Var 2.25, SDdiff is 1.5 and Z is 2. A zero SDdiff or a sentinel difference gives
            ' the sentinel instead.
            .SDdiff = .Dif.StdDev
            If .SDdiff > 0 AndAlso .Diff <> -1.7E+308 Then
                .Z = .Diff / (.SDdiff)
            Else
                .Z = -1.7E+308
            End If
        End With
    End Sub

End Class
End Namespace
