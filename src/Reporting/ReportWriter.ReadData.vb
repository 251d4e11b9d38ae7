' Reads every record that passes the filter into a compact row array, fits a model to those rows
' and records any failure as a message in _model.Model. Each kept row stores its numeric
' predictors, its category ids, a frequency (Gamma), an exposure (Weight) and a response (Scale).
' Frequency-weighted totals of the response, exposure and log terms, plus per-column sums and
' ranges, are gathered in the same pass. After the loop, categories are sorted and rows re-coded
' to the sorted order. Coding, terms and contrasts are then built in sequence, with form errors
' checked between steps, before ModelFitter.EstimateModel runs on the rows.
Namespace Reporting
    Partial Friend NotInheritable Class ReportWriter
        Private Sub ReadData()
            _titleText = ""
            ' Slots 1 to NumNumericXs hold the numeric predictors, then NumNumericXs+1 the
            ' response, +2 the frequency and +3 the exposure. _weightedSums gathers
            ' frequency-weighted sums, _minimums the running minimum and _maximums the running
            ' maximum.
            ReDim _weightedSums(_model.Rounds + 3)
            ReDim _minimums(_model.Rounds + 3)
            ReDim _maximums(_model.Rounds + 3)
            ' Starting each minimum at the largest value and each maximum at the smallest means
            ' the first accepted value replaces both.
            For ActiveIndex = 1 To _model.Rounds + 3
                _minimums(ActiveIndex) = 1.7E+308
                _maximums(ActiveIndex) = -1.7E+308
            Next ActiveIndex
            _model.SumFreq = 0
            ReDim _extraValues(_groupCount)
            ' Maps each outcome slot to the variable number used to find its value in
            ' _extraValues.
            ReDim _blockIndices(_model.Outcomes)
            For ActiveIndex = 1 To _model.Outcomes
                _blockIndices(ActiveIndex) = _model.ModelType.Vars(ActiveIndex).Var.VarNo
            Next ActiveIndex
            ' Rows is sized for every record and trimmed to the accepted count once the loop ends.
            ReDim _model.ModelType.Cat(_model.Rows)
            _model.CountType.Total = 0
            ReDim Rows(_recordCount)
            _model.SumFreq = 0
            _model.Kappa = 0
            _model.SumY = 0 : _model.SumExposure = 0 : _model.SumLnGammaY = 0 : _model.SumYLnY = 0 : _model.SumYLnExposure = 0
            For RowIndex = 1 To _recordCount
                ' Progress is shown every 20 records, for example at records 20, 40 and 60.
                If RowIndex Mod 20 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(920181) & CStr(RowIndex))
                End If
                If FilterEngine.IsRowAllowed(RowIndex) Then
                    CellWriter.ReadRecord(RowIndex, _model.Outcomes, _valueTypes, _extraValues, _cellCount)
                    ' _stageCount becomes 1 when a predictor is missing, meaning a numeric value
                    ' equal to the -1.7E+308 sentinel or a non-numeric empty string. When
                    ' _cellCount is 0 the check is skipped and the row is still kept.
                    _stageCount = 0
                    If _cellCount > 0 Then
                        For ActiveIndex = 1 To _model.ModelType.NumXVars
                            If IsNumeric(_extraValues(_blockIndices(ActiveIndex))) Then
                                If _extraValues(_blockIndices(ActiveIndex)) = -1.7E+308 Then
                                    _stageCount = 1
                                    Exit For
                                End If
                            ElseIf _extraValues(_blockIndices(ActiveIndex)) = "" Then
                                _stageCount = 1
                                Exit For
                            End If
                        Next ActiveIndex
                    End If
                    If _stageCount = 0 Then
                        _model.CountType.Total = _model.CountType.Total + 1
                        ' Accepted rows are packed from index 1 by CountType.Total, while .Index
                        ' keeps the source record number.
                        With Rows(_model.CountType.Total)
                            .Index = RowIndex
                            ' With an intercept, slot 1 holds the constant 1 and predictors shift
                            ' up by one. For example, Rounds 2 and Intercept 1 give slots 1 to 3,
                            ' with predictor 1 in slot 2.
                            ReDim .Values2(_model.Rounds + _model.ModelType.Intercept)
                            ReDim .Ids(_model.Rows)
                            If _model.ModelType.Intercept <> 0 Then .Values2(1) = 1
                            If _model.Rounds > 0 Then
                                For ActiveIndex = 1 To _model.Rounds
                                    _activeIndex = ActiveIndex + _model.ModelType.Intercept
                                    .Values2(_activeIndex) = CDbl(_extraValues(_blockIndices(ActiveIndex)))
                                Next ActiveIndex
                            End If
                            If _model.Rows > 0 Then
                                ' Categorical factors follow the numeric ones in Vars at position
                                ' Rounds+k. The row's Ids(k) is filled here and later remapped
                                ' through CIS once the categories are sorted.
                                For _startRow = 1 To _model.Rows
                                    _factorSlot = _startRow + _model.Rounds
                                    LogLinearModelHelpers.AddUniqueObject(_extraValues(_model.ModelType.Vars(_factorSlot).Var.VarNo), _model.ModelType.Vars(_factorSlot).Var.DataType, _model.ModelType.Cat(_startRow).NumC, _model.ModelType.Cat(_startRow).C, Rows(_model.CountType.Total).Ids(_startRow))
                                Next _startRow
                            End If
                            ' A non-positive frequency sets Rank to 1 and Gamma to 0, so the row
                            ' adds nothing to any weighted total. Without a frequency column every
                            ' row weighs 1.
                            .Rank = 0
                            If _model.Samples > 0 Then
                                .Gamma = CDbl(_extraValues(_model.Samples))
                                If .Gamma <= 0 Then
                                    .Rank = 1
                                    .Gamma = 0
                                End If
                            Else
                                .Gamma = 1
                            End If
                            .Steps = 0
                            ' A non-positive exposure is flagged in Steps and replaced by 1, so
                            ' Math.Log(.Weight) below always gets a positive argument.
                            If _model.Stage > 0 Then
                                .Weight = CDbl(_extraValues(_model.Cohort))
                                If .Weight <= 0 Then
                                    .Steps = 1
                                    .Weight = 1
                                End If
                            Else
                                .Weight = 1
                            End If
                            .Scale = CDbl(_extraValues(_model.Timeout))
                            ' A negative response is flagged in Flags and set to the sentinel.
                            ' Otherwise Shrinkage holds ln(y!) through LogGamma(y+1); for example,
                            ' y = 3 gives ln 6.
                            If .Scale < 0 Then
                                .Flags = 1
                                .Scale = -1.7E+308
                            Else
                                .Flags = 0
                                .Shrinkage = MathHelper.LogGamma(.Scale + 1)
                            End If
                            ' Only rows with a usable frequency and response feed the totals and
                            ' ranges, although flagged rows stay in Rows.
                            If .Rank = 0 And .Flags = 0 Then
                                _model.Kappa = _model.Kappa + 1
                                _model.SumFreq = _model.SumFreq + .Gamma
                                _model.SumLnGammaY = _model.SumLnGammaY + .Shrinkage * .Gamma
                                ' At y = 0 the y·ln y term is left out, which counts it as 0 and
                                ' avoids Math.Log(0).
                                If .Scale > 0 Then
                                    _model.SumYLnY = _model.SumYLnY + .Scale * Math.Log(.Scale) * .Gamma
                                End If
                                _model.SumExposure = _model.SumExposure + .Weight * .Gamma
                                _model.SumYLnExposure = _model.SumYLnExposure + .Scale * Math.Log(.Weight) * .Gamma
                                _model.SumY = _model.SumY + .Scale * .Gamma
                                For ActiveIndex = 1 To _model.Rounds
                                    _cellValue = CDbl(_extraValues(_valueTypes(ActiveIndex).VarNo))
                                    If _cellValue < _minimums(ActiveIndex) Then _minimums(ActiveIndex) = _cellValue
                                    If _cellValue > _maximums(ActiveIndex) Then _maximums(ActiveIndex) = _cellValue
                                    _weightedSums(ActiveIndex) += _cellValue * .Gamma
                                Next ActiveIndex
                                ' Slot Rounds+1 tracks the response, Rounds+2 the frequency and
                                ' Rounds+3 the exposure. The last two are updated only when their
                                ' columns are in use.
                                _activeIndex = _model.Rounds + 1
                                _weightedSums(_activeIndex) = _weightedSums(_activeIndex) + .Scale * .Gamma
                                If .Scale < _minimums(_activeIndex) Then _minimums(_activeIndex) = .Scale
                                If .Scale > _maximums(_activeIndex) Then _maximums(_activeIndex) = .Scale
                                If _model.Repeats > 0 Then
                                    _activeIndex = _model.Rounds + 2
                                    _weightedSums(_activeIndex) += .Gamma
                                    If .Gamma < _minimums(_activeIndex) Then _minimums(_activeIndex) = .Gamma
                                    If .Gamma > _maximums(_activeIndex) Then _maximums(_activeIndex) = .Gamma
                                End If
                                If _model.Stage > 0 Then
                                    _activeIndex = _model.Rounds + 3
                                    _weightedSums(_activeIndex) += .Weight * .Gamma
                                    If .Weight < _minimums(_activeIndex) Then _minimums(_activeIndex) = .Weight
                                    If .Weight > _maximums(_activeIndex) Then _maximums(_activeIndex) = .Weight
                                End If
                            End If
                        End With
                    End If
                End If
            Next RowIndex
            ProgressReporter.DoEvents()
            ' With no accepted row or zero total frequency, the message is stored and the method
            ' returns before dividing by SumExposure.
            If _model.CountType.Total <= 0 Or _model.SumFreq <= 0 Then
                _model.Model = StringTable.GetString(949624)
                Exit Sub
            End If
            ' Ratio is the pooled rate ΣF·y / ΣF·t; for example, SumY 10 and SumExposure 40 give
            ' 0.25. Variance then has the form of a Poisson log-likelihood at that single rate,
            ' ΣF(y·ln t + y·ln r − r·t − ln y!). Sigma has the saturated form ΣF(y·ln y − y − ln
            ' y!).
            _model.Ratio = _model.SumY / _model.SumExposure
            _model.Variance = _model.SumYLnExposure + Math.Log(Math.Abs(_model.Ratio)) * _model.SumY - _model.Ratio * _model.SumExposure - _model.SumLnGammaY
            _model.Sigma = _model.SumYLnY - _model.SumY - _model.SumLnGammaY
            ReDim Preserve Rows(_model.CountType.Total)
            If _model.Rows > 0 Then
                For ActiveIndex = 1 To _model.Rows
                    ColumnIndex = ActiveIndex + _model.Rounds
                    ' Each factor's categories are sorted, taking its reference setting into
                    ' account, and then tabulated. The factor's level count is taken from the
                    ' resulting category count.
                    ColumnWriter.SortCategories(_model.ModelType.Cat(ActiveIndex).NumC, _model.ModelType.Cat(ActiveIndex).C, _model.ModelType.Vars(ColumnIndex).RefFlag, _model.ModelType.Vars(ColumnIndex).Ref, _model.ModelType.Cat(ActiveIndex).CI, _model.ModelType.Cat(ActiveIndex).CIS)
                    ColumnWriter.TabulateCategories(_model.ModelType.Cat(ActiveIndex).NumC, _model.ModelType.Cat(ActiveIndex).C, _model.ModelType.Cat(ActiveIndex).CI, _model.ModelType.Cat(ActiveIndex).CIS, _model.ModelType.Vars(ColumnIndex).Var)
                    _model.ModelType.Vars(ColumnIndex).NumLevels = _model.ModelType.Cat(ActiveIndex).NumC
                Next ActiveIndex
                ' This must run after sorting, so that every row's Ids point into the sorted
                ' category order that coding and contrasts use.
                For _dataRowIndex = 1 To _model.CountType.Total
                    With Rows(_dataRowIndex)
                        For ActiveIndex = 1 To _model.Rows
                            .Ids(ActiveIndex) = _model.ModelType.Cat(ActiveIndex).CIS(.Ids(ActiveIndex))
                        Next ActiveIndex
                    End With
                Next _dataRowIndex
                ModelBuilder2.SetCategoryCoding(1, _model.Rounds, _model.Rows, _model.CodingType, _categoryType, _model.ModelType)
            End If
            ' Coding can set FormError, and the fit is then abandoned with that text as the
            ' result.
            If Len(_model.ModelType.FormError) > 0 Then
                _model.Model = _model.ModelType.FormError
                Exit Sub
            End If
            LogLinearModelHelpers.BuildTerms(_model.ModelType)
            ' BuildTerms can also set FormError, so the check is repeated before the contrasts are
            ' built.
            If Len(_model.ModelType.FormError) > 0 Then
                _model.Model = _model.ModelType.FormError
                Exit Sub
            End If
            ModelBuilder2.BuildContrasts(_model.Rounds, _model.Rows, _model.ModelType)
            ' NumXs is copied only after BuildContrasts has settled the design width, and the fit
            ' then uses the packed Rows.
            _model.NumXs = _model.ModelType.NumXs
            ModelFitter.EstimateModel(_model, Rows)
            ' The sub-model starts with every design column active, mapped one-to-one from 1 to
            ' NumXs.
            _subModel.NumActiveXs = _model.ModelType.NumXs
            ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)
            For ActiveIndex = 1 To _subModel.NumActiveXs
                _subModel.ActiveIndex(ActiveIndex) = ActiveIndex
            Next ActiveIndex
            ' A non-empty _model.Model after fitting carries an error message from the fit.
            If Len(_model.Model) > 0 Then
                Exit Sub
            End If
        End Sub
    End Class
End Namespace
