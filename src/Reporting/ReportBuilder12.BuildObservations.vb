' Reads every record of the data source, drops filtered rows and (when _modelOrder comes back
' nonzero) rows with a missing predictor, and turns the rest into observation records. Each record
' holds an outcome index, a weight, a validation flag, covariate values and categorical level
' indices. The kept rows get a numeric pattern key and are ranked by it, and rows with the same
' key and outcome are merged into groups that list their member records, weights and flags. The
' model helpers then code categories, build terms and contrasts and tally the groups, and lookup
' arrays let each original record find its group. Any failure stores a message in ErrorMessage and
' returns at once, so callers must test that field.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
    Friend NotInheritable Partial Class ReportBuilder12

        ''' <summary>
        ''' Class fields serve as scratch counters and cursors here. _columnWidth counts kept rows
        ''' in the first loop and is then reused as the position cursor in every later loop, so its
        ''' value between sections must not be relied on.
        ''' </summary>
        Private Sub BuildObservations()
            Dim groupKeys() As Integer
            Dim groupOrder() As Integer

            Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(798081))
            ' Every per-record array below is sized by Total, and an empty source ends the build
            ' here with an error.
            _dataSet.Summary.Total = CellWriter.GetCount()
            If _dataSet.Summary.Total < 1 Then
                _dataSet.ErrorMessage = StringTable.GetString(1108433)
                Exit Sub
            End If

            ' These become the running minimum and maximum of each covariate over the kept rows;
            ' they are sized by NumXVars but filled only for 1 to NvX.
            ReDim _expectedValues(_dataSet.ReportData.NumXVars)
            ReDim _observedValues(_dataSet.ReportData.NumXVars)

            'Set default values
            Ratio = 0
            ReDim _rawColumns(_sampleStart)
            _columnWidth = 0

            ' Slot 0 of Cat holds the outcome's distinct values; slots 1 to NumCatVar hold those
            ' of each categorical predictor.
            ReDim _primaryObservations(_dataSet.Summary.Total)
            ReDim _dataSet.ReportData.Cat(_dataSet.NumCatVar)
            _dataSet.GroupCount = 0

            'Omit missing and invalid cases.
            For _obsIndex = 1 To _dataSet.Summary.Total
                ' Every 20th record yields to the message loop and appends the record number to
                ' the notes, which keeps the form responsive on large sources.
                If (_obsIndex Mod 20) = 0 Then
                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(920181) & _obsIndex)
                End If

                If FilterEngine.IsRowAllowed(_obsIndex) Then
                    ' Fills _valueItems with missing flags and _rawColumns with this record's
                    ' values. The flags below are evaluated only when _modelOrder is nonzero;
                    ' otherwise the record counts as complete.
                    Call CellWriter.ReadRecord(_obsIndex, _dataSet.TableColumns, _valueItems, _rawColumns, _modelOrder)

                    ' _modelCount marks a missing predictor, _termCount a missing outcome and
                    ' _thinInterval a missing or unusable weight. The outcome and weight are
                    ' examined only when no predictor is missing.
                    _modelCount = 0
                    _termCount = 0
                    _thinInterval = 0
                    If _modelOrder <> 0 Then
                        For _columnIndex = 1 To _dataSet.ReportData.NumXVars
                            If _valueItems(_columnIndex).IsMissing Then
                                _modelCount = 1
                                Exit For
                            End If
                        Next _columnIndex

                        If _modelCount = 0 Then
                            If _valueItems(_dataSet.YCol).IsMissing Then
                                _termCount = 1
                            End If
                            If _dataSet.WCol > 0 AndAlso _valueItems(_dataSet.WCol).IsMissing Then
                                _thinInterval = 1
                            End If
                        End If
                    End If

                    'Deal with missing values
                    If _modelCount = 0 Then
                        ' Only rows with every predictor present get a slot. Rows with a missing
                        ' outcome or weight still get one, so their records are kept, but they
                        ' carry CI(0) = 0.
                        _columnWidth = _columnWidth + 1

                        With _primaryObservations(_columnWidth)
                            ' A row is used for fitting only when there is no validation column or
                            ' that column's raw value is exactly 1; any other value holds the row
                            ' out.
                            If _dataSet.ValidationCol = 0 Then
                                .Validate = 1
                            ElseIf _rawColumns(_dataSet.ReportData.Vars(_dataSet.ValidationCol).Var.VarNo) = 1 Then
                                .Validate = 1
                            Else
                                .Validate = 0
                            End If

                            .Row = _obsIndex
                            ' FMissing takes the weight flag as it stands now, before the weight
                            ' value is read below. A present but non-positive weight therefore
                            ' raises the summary count without setting this field.
                            .YMissing = _termCount
                            .FMissing = _thinInterval
                            ReDim .CI(_dataSet.NumCatVar)
                            ReDim .X(_dataSet.NvX)

                            If _termCount = 0 And _thinInterval = 0 Then
                                ' Adds the outcome value to the outcome's distinct-value list if
                                ' it is new and stores the value's index in CI(0).
                                Call LogLinearModelHelpers.AddUniqueObject(_rawColumns(_dataSet.ReportData.Vars(_dataSet.YCol).Var.VarNo), _dataSet.ReportData.Vars(_dataSet.YCol).Var.DataType, _dataSet.ReportData.Cat(0).NumC, _dataSet.ReportData.Cat(0).C, _primaryObservations(_columnWidth).CI(0))
                            Else
                                .CI(0) = 0
                            End If

                            'Frequency variable
                            If _dataSet.WeightVar = 0 Then
                                .Weight = 1
                            ElseIf Not _valueItems(_dataSet.WCol).IsMissing Then
                                .Weight = CDbl(_rawColumns(_dataSet.ReportData.Vars(_dataSet.WCol).Var.VarNo))

                                If .Weight <= 0 Then
                                    .Weight = 0
                                    _thinInterval = 1
                                End If
                            Else
                                'zero frequency for missing weight value
                                _thinInterval = 1
                                .Weight = 0
                            End If

                            ' Each kept row lands in exactly one summary count, tested in this
                            ' order: missing outcome, missing or bad weight, held out, used. For
                            ' example, a held-out row with a missing outcome counts only under
                            ' YMissing.
                            If _termCount = 1 Then
                                _dataSet.Summary.YMissing = _dataSet.Summary.YMissing + 1
                            ElseIf _thinInterval = 1 Then
                                _dataSet.Summary.FMissing = _dataSet.Summary.FMissing + 1
                            ElseIf .Validate = 0 Then
                                _dataSet.Summary.Validation = _dataSet.Summary.Validation + 1
                            Else
                                _dataSet.Summary.Used = _dataSet.Summary.Used + 1
                            End If

                            ' Rows held out for validation keep their place but carry no weight.
                            ' Ratio therefore sums the weights of validated rows whose outcome is
                            ' present, the rows that fall in a group.
                            If .Validate = 0 Then .Weight = 0
                            If _termCount = 0 Then Ratio = Ratio + .Weight

                            'X
                            If _dataSet.NvX > 0 Then
                                For _pageWidth = 1 To _dataSet.NvX
                                    _logLikelihood = CDbl(_rawColumns(_dataSet.ReportData.Vars(_pageWidth).Var.VarNo))
                                    .X(_pageWidth) = _logLikelihood

                                    ' The first kept row seeds both bounds, and later rows only
                                    ' widen them. After the loop, min = max means the covariate
                                    ' never varied.
                                    If _columnWidth > 1 Then
                                        If _logLikelihood < _expectedValues(_pageWidth) Then
                                            _expectedValues(_pageWidth) = _logLikelihood
                                        End If

                                        If _logLikelihood > _observedValues(_pageWidth) Then
                                            _observedValues(_pageWidth) = _logLikelihood
                                        End If
                                    Else
                                        _expectedValues(_pageWidth) = _logLikelihood
                                        _observedValues(_pageWidth) = _logLikelihood
                                    End If
                                Next _pageWidth
                            End If

                            If _dataSet.NumCatVar > 0 Then
                                For _pageWidth = 1 To _dataSet.NumCatVar
                                    ' Categorical predictors follow the covariates in Vars, so
                                    ' predictor k sits at position NvX + k.
                                    _plotHeight = _pageWidth + _dataSet.NvX
                                    Call LogLinearModelHelpers.AddUniqueObject(_rawColumns(_dataSet.ReportData.Vars(_plotHeight).Var.VarNo), _dataSet.ReportData.Vars(_plotHeight).Var.DataType, _dataSet.ReportData.Cat(_pageWidth).NumC, _dataSet.ReportData.Cat(_pageWidth).C, _primaryObservations(_columnWidth).CI(_pageWidth))
                                Next _pageWidth
                            End If
                        End With
                    Else
                        ' Rows with a missing predictor get no slot at all; they only raise
                        ' XMissing, just as filtered rows raise Filtered.
                        _dataSet.Summary.XMissing = _dataSet.Summary.XMissing + 1
                    End If
                Else
                    _dataSet.Summary.Filtered = _dataSet.Summary.Filtered + 1
                End If
            Next _obsIndex

            ' Nobs is the number of kept rows here; further down it becomes the number of groups.
            _dataSet.Nobs = _columnWidth
            If _columnWidth < 1 Then
                _dataSet.ErrorMessage = StringTable.GetString(1108460)
                Exit Sub
            End If

            ' An outcome with fewer than two distinct values is padded with a second level whose
            ' value is 0, and its Ref and RefFlag are set to 0 and 1.
            If _dataSet.ReportData.Cat(0).NumC < 2 Then
                ReDim Preserve _dataSet.ReportData.Cat(0).C(2)
                _dataSet.ReportData.Cat(0).NumC = 2
                _dataSet.ReportData.Cat(0).C(2) = 0
                _dataSet.ReportData.Vars(_dataSet.YCol).Ref = 0
                _dataSet.ReportData.Vars(_dataSet.YCol).RefFlag = 1
            End If

            _dataSet.GroupCount = _dataSet.ReportData.Cat(0).NumC
            If _dataSet.ReportData.Cat(0).NumC < 2 Then
                _dataSet.ErrorMessage = StringTable.GetString(1108545)
                Exit Sub
            End If

            'A covariate whose values are all the same is an error.
            For _precisionDigits = 1 To _dataSet.NvX
                ' Example: if a covariate reads 5 on every kept row, min and max are both 5, and
                ' the build stops with that covariate's label in the message.
                If _expectedValues(_precisionDigits) = _observedValues(_precisionDigits) Then
                    _dataSet.ErrorMessage = StringTable.GetString(1108614) & _dataSet.ReportData.VLab(_precisionDigits) & StringTable.GetString(1108691)
                    Exit Sub
                End If
            Next _precisionDigits

            For _precisionDigits = 0 To _dataSet.NumCatVar
                If _dataSet.ReportData.Cat(_precisionDigits).NumC < 2 Then
                    _dataSet.ErrorMessage = StringTable.GetString(148286) & _dataSet.ReportData.VLab(_precisionDigits + _dataSet.NvX) & StringTable.GetString(1108716)
                    Exit Sub
                End If
            Next _precisionDigits

            For _precisionDigits = 0 To _dataSet.NumCatVar
                If _precisionDigits = 0 Then
                    _chartRows = _dataSet.YCol
                Else
                    _chartRows = _precisionDigits + _dataSet.NvX
                End If

                ' Tabulates each variable's distinct values, with index 0 handled through YCol.
                ' CIS is used below to map the index stored during reading to the row's final
                ' level.
                Call ColumnWriter.TabulateCategories(_dataSet.ReportData.Cat(_precisionDigits).NumC, _dataSet.ReportData.Cat(_precisionDigits).C, _dataSet.ReportData.Cat(_precisionDigits).CI, _dataSet.ReportData.Cat(_precisionDigits).CIS, _dataSet.ReportData.Vars(_chartRows).Var)

                _dataSet.ReportData.Vars(_chartRows).NumLevels = _dataSet.ReportData.Cat(_precisionDigits).NumC
            Next _precisionDigits

            ' Gives each variable position its own random multiplier for the pattern key: 1 to NvX
            ' for covariates and NvX + k for categorical predictor k.
            ReDim _fitted(_dataSet.YCol)
            For _precisionDigits = 0 To _dataSet.YCol
                _fitted(_precisionDigits) = RandomSource.NextRandom()
            Next _precisionDigits

            ReDim _rankOrder(_dataSet.Nobs)
            ReDim _quantiles(_dataSet.Nobs)
            ' Fitted rows start their key at Nobs * 100. Held-out rows and rows lacking an outcome
            ' start at (outcome levels + 1) * Nobs * 100 plus their position. Example: Nobs = 10
            ' with 3 outcome levels gives bases of 1000 and 4000, and a held-out row at position 7
            ' starts at 4007.
            _meanValue = _dataSet.Nobs * 100

            _stdDeviation = _dataSet.ReportData.Cat(0).NumC * _meanValue + _meanValue

            'Cases sorting section
            For _columnWidth = 1 To _dataSet.Nobs
                With _primaryObservations(_columnWidth)
                    ' Outcome and predictor indices are remapped through CIS. Each predictor adds
                    ' its level scaled into 0 to 1 times its multiplier; for example, level 3 of 5
                    ' with multiplier 0.4 adds (3 - 1) / (5 - 1) * 0.4 = 0.2. Because k = 0 comes
                    ' first, the outcome only sets the base, so rows that differ only in outcome
                    ' share a key.
                    If .CI(0) > 0 Then

                        For _precisionDigits = 0 To _dataSet.NumCatVar
                            If _precisionDigits > 0 Then

                                .CI(_precisionDigits) = _dataSet.ReportData.Cat(_precisionDigits).CIS(.CI(_precisionDigits))

                                _varianceValue = (.CI(_precisionDigits) - 1.0#) / (_dataSet.ReportData.Cat(_precisionDigits).NumC - 1.0#) * _fitted(_dataSet.NvX + _precisionDigits)

                                _quantiles(_columnWidth) = _quantiles(_columnWidth) + _varianceValue

                            Else
                                .CI(0) = _dataSet.ReportData.Cat(0).CIS(.CI(0))
                                _quantiles(_columnWidth) = _meanValue
                            End If
                        Next _precisionDigits

                        ' Held-out rows keep their remapped indices, but their base is replaced by
                        ' one that differs for each position.
                        If .Validate = 0 Then
                            _quantiles(_columnWidth) = _stdDeviation + _columnWidth
                        End If
                    Else
                        ' Rows without an outcome index keep their predictor indices as read, not
                        ' mapped through CIS, and take the position-based base.
                        _quantiles(_columnWidth) = _stdDeviation + _columnWidth
                    End If

                    For _precisionDigits = 1 To _dataSet.NvX

                        ' Covariates are scaled by their observed range. For example, min 2, max
                        ' 6, value 4 and multiplier 0.5 add (4 - 2) / 4 * 0.5 = 0.25. A zero range
                        ' adds nothing.
                        _chiValue = _observedValues(_precisionDigits) - _expectedValues(_precisionDigits)
                        If _chiValue <> 0.0# Then
                            _varianceValue = (.X(_precisionDigits) - _expectedValues(_precisionDigits)) / _chiValue * _fitted(_precisionDigits)
                        Else
                            _varianceValue = 0.0#
                        End If

                        _quantiles(_columnWidth) = _quantiles(_columnWidth) + _varianceValue
                    Next _precisionDigits
                End With
            Next _columnWidth

            ' The code below reads _rankOrder(i) as the row at rank i and expects rows with equal
            ' keys to be adjacent.
            Call ArraySorter.RankIndices(_dataSet.Nobs, _quantiles, _rankOrder)

            ReDim _observations(_dataSet.Nobs)
            'Computation of Frequency Count Section
            _columnWidth = 0
            _patternWeight = 0

            ' Walks the ranked rows one run of equal keys at a time: _runEnd is the run's last
            ' rank, and _patternWeight sums its weights. Nobs is at least 1 here, so entering the
            ' body before the test is sound. Example: weights 1, 2 and 1 under one key give each
            ' of the three rows Mj = 4.
            Do
                _columnWidth = _columnWidth + 1
                _obsIndex = _rankOrder(_columnWidth)
                _patternWeight = _primaryObservations(_obsIndex).Weight
                _runEnd = _columnWidth

                For _runIndex = _columnWidth + 1 To _dataSet.Nobs
                    _runObs = _rankOrder(_runIndex)
                    If _quantiles(_obsIndex) <> _quantiles(_runObs) Then Exit For

                    'sum case frequencies
                    _patternWeight = _patternWeight + _primaryObservations(_runObs).Weight
                    'get current stop case
                    _runEnd = _runIndex
                Next _runIndex

                'Shift cases if necessary
                If _runEnd > _columnWidth Then
                    ' Within a run of several rows, outcome indices are sorted so that equal
                    ' outcomes sit together. The merge below depends on this, because it only
                    ' joins a row to the group it is currently building.
                    _runLength = _runEnd - _columnWidth + 1
                    ReDim groupKeys(_runLength)
                    ReDim groupOrder(_runLength)

                    For _rowHeight = 1 To _runLength
                        groupKeys(_rowHeight) = _primaryObservations(_rankOrder(_rowHeight + _columnWidth - 1)).CI(0)
                    Next _rowHeight

                    Call ArraySorter.SortIndices(0, _runLength, groupKeys, groupOrder)

                    ' groupKeys is reused to hold the run's rank entries, and the run is then
                    ' rewritten in the order given by groupOrder, read as positions within the
                    ' run.
                    For _rowHeight = _columnWidth To _runEnd
                        groupKeys(_rowHeight - _columnWidth + 1) = _rankOrder(_rowHeight)
                    Next _rowHeight

                    For _rowHeight = _columnWidth To _runEnd
                        _runPosition = _rowHeight - _columnWidth + 1
                        _rankOrder(_rowHeight) = groupKeys(groupOrder(_runPosition))
                    Next _rowHeight
                End If

                'Assign frequency counts for current cases
                For _runIndex = _columnWidth To _runEnd
                    _runObs = _rankOrder(_runIndex)
                    ' Mj is the total weight of the whole pattern across all outcomes, whereas the
                    ' merge below sums Weight separately per outcome.
                    _primaryObservations(_runObs).Mj = _patternWeight
                Next _runIndex

                _patternWeight = 0
                ' Jumping to _runEnd makes the next pass start at the first rank after this run.
                _columnWidth = _runEnd
            Loop While _columnWidth < _dataSet.Nobs

            'reorder cases based on rank vector
            _obsIndex = 0

            ' Consecutive ranked rows with the same key and the same outcome index become one
            ' entry of _observations. Its Rows, Weights and Vld lists record each member's record
            ' number, weight and validation flag.
            For _columnWidth = 1 To _dataSet.Nobs

                _runObs = _rankOrder(_columnWidth)

                ' The first ranked row always opens a group. _endColumn keeps the row that opened
                ' the current group so later rows are compared against it.
                If _columnWidth = 1 Then
                    _obsIndex = 1
                    _observations(_obsIndex) = _primaryObservations(_runObs)
                    With _observations(_obsIndex)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = _primaryObservations(_runObs).Row
                        .Weights(.Nrows) = _primaryObservations(_runObs).Weight
                        .Vld(.Nrows) = _primaryObservations(_runObs).Validate
                        .Mj = _primaryObservations(_runObs).Mj
                    End With
                    _endColumn = _runObs
                ElseIf _quantiles(_runObs) = _quantiles(_endColumn) And _primaryObservations(_runObs).CI(0) = _primaryObservations(_endColumn).CI(0) Then
                    'If case vector same as previous case vector
                    'increment cases and frequency
                    With _observations(_obsIndex)
                        ' Weight starts from the opening row's weight, which came with the record.
                        ' After rows of weight 1 and 2, it holds 3 and Nrows is 2.
                        .Weight = .Weight + _primaryObservations(_runObs).Weight
                        .Nrows = .Nrows + 1
                        ReDim Preserve .Rows(.Nrows)
                        ReDim Preserve .Weights(.Nrows)
                        ReDim Preserve .Vld(.Nrows)
                        .Rows(.Nrows) = _primaryObservations(_runObs).Row
                        .Weights(.Nrows) = _primaryObservations(_runObs).Weight
                        .Vld(.Nrows) = _primaryObservations(_runObs).Validate
                        .Mj = _primaryObservations(_runObs).Mj
                    End With
                Else
                    'Else case vector not same as previous case vector
                    _obsIndex = _obsIndex + 1
                    _observations(_obsIndex) = _primaryObservations(_runObs)
                    With _observations(_obsIndex)
                        .Nrows = 1
                        ReDim .Rows(.Nrows)
                        ReDim .Weights(.Nrows)
                        ReDim .Vld(.Nrows)
                        .Rows(.Nrows) = _primaryObservations(_runObs).Row
                        .Weights(.Nrows) = _primaryObservations(_runObs).Weight
                        .Vld(.Nrows) = _primaryObservations(_runObs).Validate
                        .Mj = _primaryObservations(_runObs).Mj
                    End With
                    _endColumn = _runObs
                End If

            Next _columnWidth

            ' From here on Nobs counts groups, not rows, and _observations is trimmed to that many
            ' entries.
            _dataSet.Nobs = _obsIndex
            _primaryObservations = Nothing

            ReDim Preserve _observations(_obsIndex)

            ' These helpers report trouble in ReportData.FormError, which is copied to
            ' ErrorMessage so the build stops.
            Call ModelBuilder2.SetCategoryCoding(0, _dataSet.NvX, _dataSet.NumCatVar, _dataSet.YCol, _categoryType, _dataSet.ReportData)
            If Len(_dataSet.ReportData.FormError) > 0 Then
                _dataSet.ErrorMessage = _dataSet.ReportData.FormError
                Exit Sub
            End If

            Call LogLinearModelHelpers.BuildTerms(_dataSet.ReportData)
            If Len(_dataSet.ReportData.FormError) > 0 Then
                _dataSet.ErrorMessage = _dataSet.ReportData.FormError
                Exit Sub
            End If

            Call ModelBuilder2.BuildContrasts(_dataSet.NvX, _dataSet.NumCatVar, _dataSet.ReportData)
            ' TallyObservations reports trouble directly in ErrorMessage.
            Call LogLinearModelHelpers.TallyObservations(_dataSet, _observations)
            If Len(_dataSet.ErrorMessage) > 0 Then
                Exit Sub
            End If

            ' The sub-model starts with every predictor active, in the order 1 to NumXs.
            _subModel.NumActiveXs = _dataSet.ReportData.NumXs
            ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)

            For _precisionDigits = 1 To _subModel.NumActiveXs
                _subModel.ActiveIndex(_precisionDigits) = _precisionDigits
            Next _precisionDigits

            ' These arrays are indexed by original record number, 1 to Total. Records dropped by
            ' the filter or by a missing predictor are never written and keep the values ReDim
            ' gives.
            ReDim _dataSet.frequencies(_dataSet.Summary.Total)
            ReDim _dataSet.RowWeights(_dataSet.Summary.Total)
            ReDim _dataSet.flags(_dataSet.Summary.Total)

            For _columnWidth = 1 To _dataSet.Nobs
                With _observations(_columnWidth)
                    For _obsIndex = 1 To .Nrows
                        ' frequencies maps a record to its group number; for example, a record
                        ' merged into the third group gets 3.
                        _dataSet.frequencies(.Rows(_obsIndex)) = _columnWidth
                        _dataSet.RowWeights(.Rows(_obsIndex)) = .Weights(_obsIndex)
                        _dataSet.flags(.Rows(_obsIndex)) = .Vld(_obsIndex)
                    Next _obsIndex
                End With
            Next _columnWidth

            'Get link function
            Dim linkMember As String = StringTable.GetString(488537)
            ' Calls, by name, a shared member of the Strings module on the first paragraph value
            ' of band item 53. copyBack lets a ByRef argument's new value be written back into
            ' that array.
            Dim paragraphValues As Object() = _bandItems(53).ParagraphValues
            Dim linkArgs As Object() = New Object() {paragraphValues(0)}
            Dim copyBack As Boolean() = New Boolean() {True}
            Dim linkValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), linkMember, linkArgs, Nothing, Nothing, copyBack)
            If copyBack(0) Then
                paragraphValues(0) = linkArgs(0)
            End If
            _sourceLabel = Trim(CStr(linkValue))

            ' When the trimmed result contains the string-table text, each outcome level's ratio
            ' is its entry in Weights divided by Ratio. For example, weights 30 and 70 with Ratio
            ' 100 give 0.3 and 0.7. Otherwise the label is passed to WriteRatios to fill Ratios2.
            If InStr(_sourceLabel, StringTable.GetString(191240)) > 0 Then
                _dataSet.UseRatios = 0
                ReDim _dataSet.Ratios2(_dataSet.GroupCount)

                For _precisionDigits = 1 To _dataSet.GroupCount
                    _dataSet.Ratios2(_precisionDigits) = _dataSet.Weights(_precisionDigits) / Ratio
                Next _precisionDigits
            Else
                _dataSet.UseRatios = 1
                Call ModelSolver.WriteRatios(_sourceLabel, _dataSet.GroupCount, _dataSet.Ratios2, _dataSet.ErrorMessage)
            End If
            If Len(_dataSet.ErrorMessage) > 0 Then Exit Sub
        End Sub

    End Class
End Namespace
