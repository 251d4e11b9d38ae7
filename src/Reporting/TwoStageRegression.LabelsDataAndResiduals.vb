' Builds the lookup of note labels, gathers summary statistics from the data rows that pass the
' filter and have no missing values, and then computes predicted values and residuals for those
' same rows. ReadData must run before ComputeResiduals, because it fills RowsNoMissing and
' NumRowsNoMissing, which ComputeResiduals walks row by row. ComputeResiduals also reads the
' model's Beta coefficients, so they must already be set. ReadData accumulates sums, minimums,
' maximums and the cross-product matrix AX over the model's variables, and signals failure through
' _errorMessage rather than an exception. Both row loops periodically yield to the UI and append
' progress text to the notes panel.
Namespace Reporting
    Partial Friend NotInheritable Class TwoStageRegression

        Private Sub LoadLabels()
            ' Valid indexes run from 0 to 170. Slot 0 and every index not assigned below stay
            ' Nothing, so readers may only rely on the slots set here. Slots 22 and 26 hold empty
            ' strings, and the pairs 23/45 and 24/46 load the same string ids.
            ReDim _labelTable(170)

            _labelTable(1) = StringTable.GetString(1334182)
            _labelTable(2) = StringTable.GetString(847101)
            _labelTable(3) = StringTable.GetString(810489)
            _labelTable(4) = StringTable.GetString(809229)
            _labelTable(5) = StringTable.GetString(586844)
            _labelTable(6) = StringTable.GetString(817323)
            _labelTable(7) = StringTable.GetString(340341)
            _labelTable(8) = StringTable.GetString(838617)
            _labelTable(9) = StringTable.GetString(623777)
            _labelTable(10) = StringTable.GetString(799228)
            _labelTable(11) = StringTable.GetString(830266)
            _labelTable(12) = StringTable.GetString(850848)
            _labelTable(13) = StringTable.GetString(850901)
            _labelTable(14) = StringTable.GetString(838505)
            _labelTable(15) = StringTable.GetString(671772)
            _labelTable(16) = StringTable.GetString(850986)
            _labelTable(17) = StringTable.GetString(797856)
            _labelTable(18) = StringTable.GetString(204463)
            _labelTable(19) = StringTable.GetString(584088)
            _labelTable(20) = StringTable.GetString(811639)
            _labelTable(21) = StringTable.GetString(812119)
            _labelTable(22) = ""
            _labelTable(23) = StringTable.GetString(128886)
            _labelTable(24) = StringTable.GetString(340974)
            _labelTable(25) = StringTable.GetString(800643)
            _labelTable(26) = ""
            _labelTable(27) = StringTable.GetString(559306)
            _labelTable(28) = StringTable.GetString(799963)
            _labelTable(29) = StringTable.GetString(851167)
            _labelTable(30) = StringTable.GetString(647241)
            _labelTable(31) = StringTable.GetString(143841)
            _labelTable(32) = StringTable.GetString(387269)
            _labelTable(33) = StringTable.GetString(799438)
            _labelTable(34) = StringTable.GetString(851204)
            _labelTable(35) = StringTable.GetString(823008)
            _labelTable(36) = StringTable.GetString(851263)
            _labelTable(37) = StringTable.GetString(851282)
            _labelTable(38) = StringTable.GetString(851313)
            _labelTable(39) = StringTable.GetString(851358)
            _labelTable(40) = StringTable.GetString(851393)
            _labelTable(41) = StringTable.GetString(851442)
            _labelTable(42) = StringTable.GetString(201726)
            _labelTable(43) = StringTable.GetString(821983)
            _labelTable(44) = StringTable.GetString(851453)
            _labelTable(45) = StringTable.GetString(128886)
            _labelTable(46) = StringTable.GetString(340974)
            _labelTable(47) = StringTable.GetString(851468)
            _labelTable(48) = StringTable.GetString(851608)
            _labelTable(49) = StringTable.GetString(821283)
            _labelTable(50) = StringTable.GetString(812042)
            _labelTable(51) = StringTable.GetString(802546)
            _labelTable(52) = StringTable.GetString(851748)
            _labelTable(55) = StringTable.GetString(463147)
            _labelTable(56) = StringTable.GetString(851827)
            _labelTable(58) = StringTable.GetString(851846)
            _labelTable(59) = StringTable.GetString(851871)
            _labelTable(63) = StringTable.GetString(851890)
            _labelTable(73) = StringTable.GetString(851957)
            _labelTable(74) = StringTable.GetString(808514)
            _labelTable(75) = StringTable.GetString(852012)
            _labelTable(76) = StringTable.GetString(131302)
            _labelTable(77) = StringTable.GetString(805030)
            _labelTable(78) = StringTable.GetString(804509)
            _labelTable(79) = StringTable.GetString(852031)
            _labelTable(81) = StringTable.GetString(852086)
            _labelTable(82) = StringTable.GetString(852232)
            _labelTable(83) = StringTable.GetString(852388)
            _labelTable(97) = StringTable.GetString(804620)
            _labelTable(98) = StringTable.GetString(568862)
            _labelTable(101) = StringTable.GetString(553675)
            _labelTable(105) = StringTable.GetString(57007)
            _labelTable(115) = StringTable.GetString(852550)
            _labelTable(132) = StringTable.GetString(812556)
            _labelTable(134) = StringTable.GetString(13674)
            _labelTable(137) = StringTable.GetString(852651)
            _labelTable(138) = StringTable.GetString(852690)
            _labelTable(139) = StringTable.GetString(352901)
            _labelTable(140) = StringTable.GetString(809094)
            _labelTable(141) = StringTable.GetString(852735)
            _labelTable(143) = StringTable.GetString(852774)
            _labelTable(161) = StringTable.GetString(799954)
            _labelTable(163) = StringTable.GetString(799926)
            _labelTable(164) = StringTable.GetString(799939)
            _labelTable(165) = StringTable.GetString(800021)
            _labelTable(168) = StringTable.GetString(81888)
            _labelTable(169) = StringTable.GetString(81903)
            _labelTable(170) = StringTable.GetString(202358)

        End Sub

        '**************************************************************************************************************************************************************
        Private Sub ReadData()

            '*************************************************************************************************************************
            '                               GET DATA OUT OF THE VARIABLE SPACE
            '
            Dim varIndex, missingFlag, column As Integer
            Dim value As Double
            Dim otherColumn As Integer

            ' Both values are reset at the start of each read, so a previous run's state never
            ' leaks into this one.
            _filterState = 0 										    'NO MISSING VALUES
            _warningMessage = ""										    'MISSING VALUE MESSAGE

            ' AX is a NumVars by NumVars matrix of summed cross-products. ReDim without Preserve
            ' zeroes it and the other accumulators, so repeated calls start from empty totals.
            ReDim _model.AX(_model.NumVars, _model.NumVars)
            ReDim _model.Mean(_model.NumVars)
            ReDim _model.Sum(_model.NumVars)
            ReDim _model.MinHold(_model.NumVars)
            ReDim _model.MaxHold(_model.NumVars)
            _model.N = 0
            _weightSum = 0.0#
            ReDim _rowData(_columnCount)
            ' Both row lists are sized for the case where every row qualifies. They are filled
            ' from index 1 and hold data row numbers, not positions.
            ReDim _model.RowsAfterFilter(_totalRows)  '1Jun03
            ReDim _model.RowsNoMissing(_totalRows)   '1Jun03
            _filteredRowCount = 0
            _lastValidRow = 0
            For varIndex = 1 To _model.NumVars
                ' These sentinels ensure that the first observed value replaces both the minimum
                ' and the maximum.
                _model.MinHold(varIndex) = 1.7E+308             'QUESTION FORCE RESET
                _model.MaxHold(varIndex) = -1.7E+308
                _model.Sum(varIndex) = 0.0#
            Next
            _model.NumRowsTotal = 0
            _model.NumRowsAfterFilter = 0
            _model.NumRowsNoMissing = 0
            For _rowIndex = 1 To _totalRows
                _model.NumRowsTotal += 1    '12Jan02
                ' Yields to the UI and appends a progress note every 100 data rows, for example at
                ' rows 100, 200 and 300.
                If (_rowIndex Mod 100 = 0) Then
                    Call ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_parentPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_rowIndex))
                End If
                '...NEED ITEM TO GET NEXT ROW WHEN MISSING
                If (FilterEngine.IsRowAllowed(_rowIndex)) Then '15MAR2004
                    _model.NumRowsAfterFilter += 1
                    _filteredRowCount += 1
                    ' The count is incremented before the store, so the list starts at index 1 and
                    ' its count always equals its highest used index.
                    _model.RowsAfterFilter(_model.NumRowsAfterFilter) = _rowIndex
                    'COMPUTE VALUES
                    missingFlag = 0
                    CellWriter.ReadRowValues(_rowIndex, _model.NumVars, _model.VT, _rowData, missingFlag)
                    ' Only rows with every model variable present feed the statistics. Rows with a
                    ' missing value still count toward NumRowsAfterFilter.
                    If (missingFlag = 0) Then
                        _model.NumRowsNoMissing += 1
                        _model.RowsNoMissing(_model.NumRowsNoMissing) = _rowIndex
                        _lastValidRow = _rowIndex
                        ' Each row weighs 1, so _weightSum ends equal to N.
                        _rowWeight = 1.0#
                        _model.N += 1
                        _weightSum += _rowWeight
                        For column = 1 To _model.NumVars
                            ' MinHold, MaxHold, Sum and AX are indexed by the variable's position
                            ' in the model, while the row buffer is indexed by that variable's
                            ' VarNo.
                            value = CDbl(_rowData(_model.Vars(column).Var.VarNo))
                            If (value < _model.MinHold(column)) Then _model.MinHold(column) = value
                            If (value > _model.MaxHold(column)) Then _model.MaxHold(column) = value
                            _model.Sum(column) += value
                            For otherColumn = 1 To _model.NumVars
                                ' Adds the product of every pair of values in the row. For
                                ' example, a row with values 2 and 3 adds 4 to AX(1,1), 6 to both
                                ' AX(1,2) and AX(2,1), and 9 to AX(2,2), so the matrix stays
                                ' symmetric.
                                _model.AX(column, otherColumn) += value * _rowData(_model.Vars(otherColumn).Var.VarNo)
                            Next
                        Next
                    End If
                End If
            Next

            ' Final yield, so the UI catches up after the last progress note.
            Call ProgressReporter.DoEvents()
            '******************************************************************************************************
            _observationCount = _model.N

            '***********************************************************************************
            If _observationCount > 0 And _weightSum > 0.0# Then
                ' -1 marks a successful read for later stages.
                _filterState = -1
                ' The count gathered during the loop is replaced here by the data row number of
                ' the last complete row.
                _filteredRowCount = _lastValidRow
                ' Keeps entries up to the number of rows that passed the filter.
                ReDim Preserve _model.RowsAfterFilter(_model.NumRowsAfterFilter)    '1Jun03
            Else
                ' This branch is reached when no row was complete. The early return skips the
                ' trim, so RowsAfterFilter keeps its full size.
                _errorMessage = StringTable.GetString(1334229)
                Return
            End If

        End Sub

        '**************************************************************************************************************************************************************
        Private Sub ComputeResiduals()
            Dim columnLimit, row, rowNo, missingFlag As Integer
            Dim predicted As Double
            Dim xIndex, betaIndex As Integer
            Dim xValue As Double

            ' Writes label slot 141, which LoadLabels must already have filled.
            NoteWriter.AppendText(_parentPanel.RichTextBox_Notes, _labelTable(141))

            '************************************************************************
            '                       COMPUTE ACTUAL, PREDICTED, RESIDUAL, LOW, HIGH  
            '
            '...NEED THESE BECAUSE SOME OBSERVATIONS WON'T HAVE VALUES BECAUSE OF
            '...MISSING VALUES.   ARRAY SIZE = NRowsNoMissing

            ReDim _yValues(_model.NumRowsNoMissing)
            ' All four arrays are indexed by rowNo, the position in RowsNoMissing, from 1 to
            ' NumRowsNoMissing.
            ReDim _xValues(_model.NumRowsNoMissing)
            ReDim _rawValues(_model.NumRowsNoMissing)
            ReDim _residualSums(_model.NumRowsNoMissing)

            _sectionCount = 0 'Number OF PREDICTED VALUES
            ' This is the number of leading variables read per row. For example, 1 response, an
            ' intercept of 1, 2 exogenous and 1 endogenous variable give 5.
            columnLimit = _responseCount + _model.Intercept + _
                             _model.NumXexVars + _model.NumVenVars

            For rowNo = 1 To _model.NumRowsNoMissing
                If (rowNo Mod 30 = 0) Then Call ProgressReporter.DoEvents()
                ' rowNo counts complete rows, while row is the actual data row number used for
                ' reading and storing values.
                row = _model.RowsNoMissing(rowNo)
                If (rowNo Mod 1000 = 0) Then
                    ' Logged every 1000 complete rows, and the note shows the data row number
                    ' rather than rowNo.
                    NoteWriter.AppendText(_parentPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(row))
                End If
                missingFlag = 0
                CellWriter.ReadRowValues(row, columnLimit, _model.VT, _rowData, missingFlag)

                'STORE ACTUAL, PREDICTED, AND RESIDUAL 
                _rawValues(rowNo) = _rowData(_model.Vars(1).Var.VarNo)
                ' The response read from Vars(1) is the actual value, and predicted starts from
                ' zero for each row.
                predicted = 0.0#

                ' In both branches Beta(1) pairs with Vars(2). With an intercept the loop runs one
                ' step further; with 1 exogenous and 1 endogenous variable it covers Beta(1..3)
                ' against Vars(2..4) instead of Beta(1..2) against Vars(2..3).
                If (_model.Intercept = 0) Then
                    For xIndex = 1 To _model.NumXexVars + _model.NumVenVars
                        predicted += _rowData(_model.Vars(xIndex + 1).Var.VarNo) * _model.Beta(xIndex)
                    Next
                Else
                    For betaIndex = 1 To 1 + (_model.NumXexVars + _model.NumVenVars)
                        xValue = CDbl(_rowData(_model.Vars(betaIndex + 1).Var.VarNo))
                        predicted += xValue * _model.Beta(betaIndex)
                    Next
                End If

                ' The residual is actual minus predicted. For example, an actual value of 10 with
                ' a prediction of 8.5 gives 1.5.
                _yValues(rowNo) = _rawValues(rowNo) - _
                                                              predicted
                _xValues(rowNo) = predicted
                ' Starts as a copy of the residual, so later code that changes one array leaves
                ' the other untouched.
                _residualSums(rowNo) = _yValues(rowNo)

                ' Values are written back to storage only when _groupCount is -1. Otherwise they
                ' stay in the arrays above.
                If (_groupCount = -1) Then
                    '...COMPUTE LOW UP
                    CellWriter.WriteStorageValue(predicted, 1, _responseIndex, row, _rowKeys, _crossTab)
                    ' Slot 1 receives the predicted value and slot 2 the residual, both keyed by
                    ' the data row number, not by rowNo.
                    CellWriter.WriteStorageValue(_yValues(rowNo), 2, _responseIndex, row, _rowKeys, _crossTab)
                End If
            Next

            '********************SUBROUTINE Exit EXIT**********************************************************
            Call ProgressReporter.DoEvents()
            '******************************************************************************************************
        End Sub

    End Class
End Namespace
