' Builds the tables for a two-way analysis from the filtered records. A first pass reads each
' allowed record and marks it as active, supplementary or dropped. It also totals the active cells
' into _baseTotal. The active table is then turned so that the larger of record count and variable
' count runs down the rows. A second pass fills the scores and labels and turns supplementary
' records and second-group variables into profiles and masses, and the margins and proportions are
' computed last. Every matrix keeps index 0 for sums or margins, so data starts at 1, and the
' shared counters end up matching the array shapes.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder27

#Region "Methods"

        Private Sub BuildStatistics()
            Dim panel As FENBEFEN.PanelFrm = _panel
            NoteWriter.AppendText(panel.RichTextBox_Notes, ReportTexts(34))
            ' Both counters are rebuilt by the loop below: FirstGroupCount2 counts active records
            ' and ThirdGroupCount counts supplementary ones.
            FirstGroupCount2 = 0
            ThirdGroupCount = 0
            ' Arrays are sized by upper bound, so record index 0 goes unused. _errorMatrix keeps
            ' every variable's value per record, with the variable as its first index.
            _blockSizes = New Integer(CurrentVarGroup) {}
            _errorMatrix = New Double(GroupTotal, CurrentVarGroup) {}
            _factorNames = New String(CurrentVarGroup) {}
            _baseTotal = 0.0

            ' Each record gets its role stored in _blockSizes by record number, so the second pass
            ' can revisit the records in the same order.
            For RowIndex = 1 To CurrentVarGroup
                If RowIndex Mod 4 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                ' -1 marks a record that is filtered out or not read. Neither Select treats it as
                ' active or supplementary.
                _blockSizes(RowIndex) = -1

                If FilterEngine.IsRowAllowed(RowIndex) Then
                    CellWriter.ReadRecord(RowIndex, TotalVarCount, Values, Parameters, _decimalPlaces)

                    ' Values are taken only when ReadRecord leaves _decimalPlaces at zero;
                    ' otherwise the record keeps -1 and adds nothing.
                    If _decimalPlaces = 0 Then
                        For _rowIndex = 1 To GroupTotal
                            ' Non-numeric entries stay at the array default of 0 and negative
                            ' numbers are clamped to 0, so every stored cell is non-negative.
                            If IsNumeric(Parameters(Values(_rowIndex).VarNo)) Then
                                _errorMatrix(_rowIndex, RowIndex) = MathHelper.ReadDouble(Parameters(Values(_rowIndex).VarNo))
                                If _errorMatrix(_rowIndex, RowIndex) < 0 Then
                                    _errorMatrix(_rowIndex, RowIndex) = 0.0
                                End If
                            End If
                        Next _rowIndex

                        ' With ExtraColumnFlag = 1 the name comes from the last variable
                        ' (TotalVarCount); otherwise a string-table text with the record number
                        ' appended is used.
                        If ExtraColumnFlag = 1 Then
                            _factorNames(RowIndex) = Parameters(Values(TotalVarCount).VarNo)
                        Else
                            _factorNames(RowIndex) = StringTable.GetString(148305) & RowIndex
                        End If

                        ' When ThirdGroupFlag is set, the last variable (GroupTotal) is a role
                        ' code: 2 makes the record supplementary and 0 drops it. A non-numeric or
                        ' negative code also reads as 0 and drops it. Without the flag every read
                        ' record is active.
                        If ThirdGroupFlag > 0 Then
                            Dim groupValue As Double = _errorMatrix(GroupTotal, RowIndex)

                            If groupValue = 0.0 Then
                                _blockSizes(RowIndex) = 0
                            ElseIf groupValue = 2.0 Then
                                _blockSizes(RowIndex) = 2
                            Else
                                _blockSizes(RowIndex) = 1
                            End If
                        Else
                            _blockSizes(RowIndex) = 1
                        End If

                        Select Case _blockSizes(RowIndex)
                            Case 0
                                'don't include case.
                            Case 2
                                ThirdGroupCount = ThirdGroupCount + 1
                            ' Active records add their first FirstGroupCount values to _baseTotal,
                            ' the grand total that later divisions use. For example, records 3,2
                            ' and 4,1 give 10.
                            Case Else
                                For _columnIndex = 1 To FirstGroupCount
                                    _baseTotal = _baseTotal + _errorMatrix(_columnIndex, RowIndex)
                                Next _columnIndex

                                FirstGroupCount2 = FirstGroupCount2 + 1
                        End Select

                    End If
                End If

            Next RowIndex

            ' The larger of active-record count and FirstGroupCount becomes the row count
            ' (_symbolIndex). For example, 12 records over 5 variables keep GroupOrder 0 and give
            ' a 12 by 5 table. With 3 records over 5 variables, GroupOrder is -1 and the table is
            ' 5 by 3. _frameIndex always counts supplementary rows and _sheetIndex supplementary
            ' columns.
            If FirstGroupCount2 >= FirstGroupCount Then
                GroupOrder = 0
                _frameIndex = ThirdGroupCount
                _sheetIndex = SecondGroupCount
                _symbolIndex = FirstGroupCount2
                _labelIndex = FirstGroupCount
            Else
                GroupOrder = -1
                _symbolIndex = FirstGroupCount
                _labelIndex = FirstGroupCount2
                _frameIndex = SecondGroupCount
                _sheetIndex = ThirdGroupCount
            End If

            ' The table needs at least two rows and two columns; otherwise nothing below is
            ' allocated or filled.
            If (FirstGroupCount2 > 1) And (FirstGroupCount > 1) Then
                ' Each array has one extra slot at index 0 for sums. Row 0 and column 0 of
                ' _scoreMatrix and _columnMeans hold margins, and index 0 of the supplementary
                ' matrices holds each profile's total or mass.
                _scoreMatrix = New Double(_symbolIndex, _labelIndex) {}
                _rowScales = New Double(_symbolIndex) {}
                _columnScales = New Double(_labelIndex) {}
                _columnMeans = New Double(_symbolIndex, _labelIndex) {}
                Counts = New Double(_labelIndex) {}
                TertiaryCoordinates = New Double(_labelIndex, _labelIndex) {}
                PrimaryCoordinates = New Double(_symbolIndex, _labelIndex) {}
                _coefficientMatrix = New Double(_symbolIndex, _labelIndex) {}
                _columnBounds = New Double(1, _labelIndex) {}
                _scaledBounds = New Double(1, _labelIndex) {}
                SecondaryCoordinates = New Double(_frameIndex, _labelIndex) {}
                RemainingCoordinates = New Double(_sheetIndex, _labelIndex) {}
                _columnValues = New Double(0) {}
                _permutationIndices = New Integer(0) {}
                _inverseMatrix = New Double(_frameIndex, _labelIndex) {}
                _betaMatrix = New Double(_symbolIndex, _sheetIndex) {}
                _columnWeights2 = New Double(_sheetIndex) {}
                _columnStdDevs = New Double(_frameIndex) {}
                _rowErrors = New Double(_symbolIndex) {}
                _columnWeights = New Double(_labelIndex) {}
                SecondaryLabels = New String(_frameIndex) {}
                RemainingLabels = New String(_sheetIndex) {}
                PrimaryLabels = New String(_symbolIndex) {}
                _rowLabels = New String(_labelIndex) {}

                For _rowIndex = 1 To (FirstGroupCount + SecondGroupCount)
                    _titleLabel = Labels(_rowIndex)

                    ' GroupOrder is only -1 or 0, so this branch is taken only when transposed.
                    ' Variable labels then become row labels, and otherwise they become column
                    ' labels.
                    If GroupOrder Then
                        If _rowIndex <= FirstGroupCount Then
                            PrimaryLabels(_rowIndex) = _titleLabel
                        Else
                            SecondaryLabels(_rowIndex - FirstGroupCount) = _titleLabel
                        End If
                    Else
                        If _rowIndex <= FirstGroupCount Then
                            _rowLabels(_rowIndex) = _titleLabel
                        Else
                            RemainingLabels(_rowIndex - FirstGroupCount) = _titleLabel
                        End If
                    End If

                Next _rowIndex

                ' _rowIndex counts active records and _sampleIndex supplementary ones in record
                ' order, so the n-th active record lands at position n.
                _rowIndex = 0
                _sampleIndex = 0

                For RowIndex = 1 To CurrentVarGroup
                    If RowIndex Mod 5 = 0 Then
                        ProgressReporter.DoEvents()
                    End If

                    Select Case _blockSizes(RowIndex)
                        Case 1
                            'Column is selected
                            _rowIndex = _rowIndex + 1

                            If GroupOrder Then
                                _rowLabels(_rowIndex) = Trim(_factorNames(RowIndex))
                            Else
                                PrimaryLabels(_rowIndex) = Trim(_factorNames(RowIndex))
                            End If

                            For _columnIndex = 1 To FirstGroupCount
                                If GroupOrder Then
                                    ' When transposed, the subscripts swap, so the value lands in
                                    ' column _rowIndex instead of row _rowIndex.
                                    _scoreMatrix(_columnIndex, _rowIndex) = _errorMatrix(_columnIndex, RowIndex)
                                Else
                                    _scoreMatrix(_rowIndex, _columnIndex) = _errorMatrix(_columnIndex, RowIndex)
                                End If
                            Next _columnIndex

                        Case 2
                            'row is selected
                            _sampleIndex = _sampleIndex + 1

                            If GroupOrder Then
                                RemainingLabels(_sampleIndex) = Trim(_factorNames(RowIndex))
                            Else
                                SecondaryLabels(_sampleIndex) = Trim(_factorNames(RowIndex))
                            End If

                            ' Each supplementary record's values are stored with their sum at
                            ' index 0. Each value is then divided by that sum, and the sum itself
                            ' by _baseTotal. For example, values 2 and 6 with _baseTotal 40 become
                            ' 0.25 and 0.75, with mass 0.2. A zero sum leaves the zeros as they
                            ' are.
                            For _columnIndex = 1 To FirstGroupCount
                                If GroupOrder Then
                                    _betaMatrix(0, _sampleIndex) = _betaMatrix(0, _sampleIndex) + _errorMatrix(_columnIndex, RowIndex)
                                    _betaMatrix(_columnIndex, _sampleIndex) = _errorMatrix(_columnIndex, RowIndex)
                                Else
                                    _inverseMatrix(_sampleIndex, 0) = _inverseMatrix(_sampleIndex, 0) + _errorMatrix(_columnIndex, RowIndex)
                                    _inverseMatrix(_sampleIndex, _columnIndex) = _errorMatrix(_columnIndex, RowIndex)
                                End If
                            Next _columnIndex

                            For _columnIndex = 1 To FirstGroupCount
                                If GroupOrder Then
                                    If _betaMatrix(0, _sampleIndex) > 0 Then
                                        _betaMatrix(_columnIndex, _sampleIndex) = _betaMatrix(_columnIndex, _sampleIndex) / _betaMatrix(0, _sampleIndex)
                                    End If
                                Else
                                    If _inverseMatrix(_sampleIndex, 0) > 0 Then
                                        _inverseMatrix(_sampleIndex, _columnIndex) = _inverseMatrix(_sampleIndex, _columnIndex) / _inverseMatrix(_sampleIndex, 0)
                                    End If
                                End If
                            Next _columnIndex

                            If GroupOrder Then
                                _betaMatrix(0, _sampleIndex) = _betaMatrix(0, _sampleIndex) / _baseTotal
                            Else
                                _inverseMatrix(_sampleIndex, 0) = _inverseMatrix(_sampleIndex, 0) / _baseTotal
                            End If

                    End Select

                    'get sums for group variables
                    If SecondGroupCount > 0 Then
                        ' Second-group variables are read only from active records, at the
                        ' position _rowIndex just assigned, so this must run after the Select.
                        ' Their totals build up at index 0 across records.
                        If _blockSizes(RowIndex) = 1 Then
                            For _columnIndex = 1 To SecondGroupCount
                                If GroupOrder Then
                                    _inverseMatrix(_columnIndex, 0) = _inverseMatrix(_columnIndex, 0) + _errorMatrix(_columnIndex + FirstGroupCount, RowIndex)
                                    _inverseMatrix(_columnIndex, _rowIndex) = _errorMatrix(_columnIndex + FirstGroupCount, RowIndex)
                                Else
                                    _betaMatrix(0, _columnIndex) = _betaMatrix(0, _columnIndex) + _errorMatrix(_columnIndex + FirstGroupCount, RowIndex)
                                    _betaMatrix(_rowIndex, _columnIndex) = _errorMatrix(_columnIndex + FirstGroupCount, RowIndex)
                                End If
                            Next _columnIndex
                        End If
                    End If
                Next RowIndex

                ' With every record read, each second-group variable becomes a profile over the
                ' active records and its total becomes a mass, just as supplementary records did
                ' above.
                For _columnIndex = 1 To SecondGroupCount
                    For _rowIndex = 1 To FirstGroupCount2
                        If GroupOrder Then
                            If _inverseMatrix(_columnIndex, 0) > 0 Then
                                _inverseMatrix(_columnIndex, _rowIndex) = _inverseMatrix(_columnIndex, _rowIndex) / _inverseMatrix(_columnIndex, 0)
                            End If
                        Else
                            If _betaMatrix(0, _columnIndex) > 0 Then
                                _betaMatrix(_rowIndex, _columnIndex) = _betaMatrix(_rowIndex, _columnIndex) / _betaMatrix(0, _columnIndex)
                            End If
                        End If
                    Next _rowIndex

                    If GroupOrder Then
                        _inverseMatrix(_columnIndex, 0) = _inverseMatrix(_columnIndex, 0) / _baseTotal
                    Else
                        _betaMatrix(0, _columnIndex) = _betaMatrix(0, _columnIndex) / _baseTotal
                    End If
                Next _columnIndex

                ' After the swap the counters match the array shapes in both orientations.
                ' FirstGroupCount2 and FirstGroupCount give the rows and columns of _scoreMatrix,
                ' ThirdGroupCount the supplementary rows, and SecondGroupCount the supplementary
                ' columns.
                If GroupOrder Then
                    MathHelper.Swap(FirstGroupCount2, FirstGroupCount)
                    MathHelper.Swap(ThirdGroupCount, SecondGroupCount)
                End If

            End If

            ProgressReporter.DoEvents()

            ' The swap keeps both counts above 1 in the same cases, so this check matches the
            ' allocation above.
            If (FirstGroupCount2 > 1) And (FirstGroupCount > 1) Then
            ' Row 0 and column 0 of _scoreMatrix collect column and row totals. _columnMeans holds
            ' each cell as a share of _baseTotal, plus its margins. _baseTotal is the sum of all
            ' active cells, so the shares add up to 1; for example, a cell of 5 out of 50 gives
            ' 0.1.
            For _rowIndex = 1 To FirstGroupCount2
                For _columnIndex = 1 To FirstGroupCount
                    _scoreMatrix(0, _columnIndex) = _scoreMatrix(0, _columnIndex) + _scoreMatrix(_rowIndex, _columnIndex)
                    _scoreMatrix(_rowIndex, 0) = _scoreMatrix(_rowIndex, 0) + _scoreMatrix(_rowIndex, _columnIndex)
                    _columnMeans(_rowIndex, _columnIndex) = _scoreMatrix(_rowIndex, _columnIndex) / _baseTotal
                    _columnMeans(_rowIndex, 0) = _columnMeans(_rowIndex, 0) + _columnMeans(_rowIndex, _columnIndex)
                    _columnMeans(0, _columnIndex) = _columnMeans(0, _columnIndex) + _columnMeans(_rowIndex, _columnIndex)
                Next _columnIndex
            Next _rowIndex
            End If

        End Sub

#End Region

    End Class
End Namespace
