' Builds the survival records for a Cox regression from the data rows. Each row that passes the
' filter is read and classed as a death (0), censored (1) or missing (-1). Its times and weight
' are clamped, and counts, weighted totals and time ranges are gathered in _analysis. Kept rows
' fill _records in order. Categorical codes are then remapped through tabulated level tables,
' after which model terms, contrasts, the design matrix and tied-time groups are built. Any stage
' that sets an error message ends the method, and the later stages do not run.
Namespace Reporting
    Partial Friend NotInheritable Class CoxReportBuilder

        Private Sub BuildRecords()
            _dateFormat = ""
            ReDim _recordValues(_maxVarNo)

            ReDim _varNumbers(_analysis.MaxVarNo)
            For _currentIndex = 1 To _analysis.MaxVarNo
                ' Each model variable's column number is kept here so that covariate values can be
                ' taken from _recordValues by position.
                _varNumbers(_currentIndex) = _analysis.Mdl.Vars(_currentIndex).Var.VarNo
            Next
            ReDim _analysis.Mdl.Cat(_analysis.NumCatVars)
            ' Sized for every data row so no kept row can overflow it; the array is trimmed to N1
            ' once the loop ends.
            ReDim _records(_dataRowCount)
            _analysis.N1 = 0
            _analysis.RowTotals.Total = 0
            _analysis.RowsExcluded = 0
            _analysis.NumCensored = 0
            _analysis.NumDeaths = 0

            _analysis.TotalDeaths = 0.0#
            _analysis.TotalCensored = 0.0#
            _analysis.TotalWeight = 0.0#
            ' Maxima start near the lowest Double and minima near the highest, so the first kept
            ' value replaces each one.
            _analysis.MaxTime = -1.7E+308
            _analysis.MaxTimeOfCensor = -1.7E+308
            _analysis.MaxTimeOfDeath = -1.7E+308
            _analysis.MinTime = 1.7E+308
            _analysis.MinTimeOfCensor = 1.7E+308
            _analysis.MinTimeOfDeath = 1.7E+308
            _analysis.MaxValue1 = -1.7E+308
            _analysis.MaxValue2 = -1.7E+308
            _analysis.MinValue1 = 1.7E+308
            _analysis.MinValue2 = 1.7E+308
            For _rowIndex2 = 1 To _dataRowCount
                ' Every 20th row, such as rows 20 and 40, yields to the UI and appends the row
                ' number to the notes box.
                If _rowIndex2 Mod 20 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(920181) & CStr(_rowIndex2))
                End If
                If FilterEngine.IsRowAllowed(_rowIndex2) Then
                    CellWriter.ReadRecord(_rowIndex2, _analysis.MaxVarNo, _valueEntries, _recordValues, _missingCount)
                    ' A missing count from ReadRecord excludes the row only if one of the first
                    ' NumCatVars + NumXVars entries is missing; missing values elsewhere are
                    ' ignored.
                    If _missingCount > 0 Then
                        _missingCount = 0
                        For _currentIndex = 1 To _analysis.NumCatVars + _analysis.NumXVars
                            If _valueEntries(_currentIndex).IsMissing Then
                                _missingCount = 1
                                Exit For
                            End If
                        Next
                    End If
                    ' With no censor column, every row gets code 1.
                    If _analysis.CensorCol = 0 Then
                        _censorCode = 1
                    Else
                        ' Censor text is trimmed and upper-cased before it is compared with
                        ' StrCensor and StrUncensor. Blank text marks the row as missing.
                        _categoryText = UCase(Trim(CStr(_recordValues(_analysis.CensorCol))))
                        If _categoryText = "" Then
                            _censorCode = -1
                        ElseIf _categoryText = _analysis.StrCensor Then
                            _censorCode = 1
                        ElseIf _categoryText = _analysis.StrUncensor Then
                            _censorCode = 0
                        Else
                            ' Text that matches neither string is decided by the CenCol entry. If
                            ' that entry is missing the code is -1; otherwise CensorCode 0 or 1 is
                            ' used, and any other setting gives -1.
                            If _valueEntries(_analysis.CenCol).IsMissing Then
                                _censorCode = -1
                            Else
                                Select Case _analysis.CensorCode
                                    Case 0
                                        _censorCode = 0
                                    Case 1
                                        _censorCode = 1
                                    Case Else
                                        _censorCode = -1
                                End Select
                            End If
                        End If
                    End If
                    ' A negative entry time is raised to zero, so -3 becomes 0. Without an
                    ' entry-time column every record starts at zero.
                    If _analysis.EntryTimeCol > 0 Then
                        _startTime = CDbl(_recordValues(_analysis.EntryTimeCol))
                        If _startTime < 0 Then
                            _startTime = 0.0#
                        End If
                    Else
                        _startTime = 0.0#
                    End If
                    If _missingCount = 0 Then
                        _analysis.N1 = _analysis.N1 + 1
                        _analysis.RowTotals.Total = _analysis.RowTotals.Total + 1
                        With _records(_analysis.N1)
                            .Row = _rowIndex2
                            .Censor = _censorCode
                            .Time = CDbl(_recordValues(_analysis.TimeCol))
                            ' A time of zero or less is set to 0 and marks the record missing, so
                            ' it is counted in neither deaths nor censored.
                            If .Time <= 0.0# Then
                                .Time = 0.0#
                                .Censor = -1
                            End If
                            .Time0 = _startTime
                            ' An entry time later than the exit time is lowered to it, so Time 5
                            ' with Time0 8 gives Time0 5.
                            If .Time < .Time0 Then .Time0 = .Time
                            ReDim .X(_analysis.NumXVars)
                            ReDim .CI(_analysis.NumCatVars)
                            If _analysis.NumXVars > 0 Then
                                For _currentIndex = 1 To _analysis.NumXVars
                                    _covariateIndex = _currentIndex
                                    ' Continuous covariates are model variables 1 through
                                    ' NumXVars, read by their column numbers from _varNumbers.
                                    .X(_covariateIndex) = CDbl(_recordValues(_varNumbers(_currentIndex)))
                                Next
                            End If
                            If _analysis.NumCatVars > 0 Then
                                For _factorIndex = 1 To _analysis.NumCatVars
                                    ' Factors follow the covariates in Mdl.Vars. With two
                                    ' covariates, factor 1 is model variable 3.
                                    _factorVarIndex = _factorIndex + _analysis.NumXVars
                                    With _analysis.Mdl.Vars(_factorVarIndex)
                                        ' RowTotals.Total advances in step with N1, so this addresses the
                                        ' same record as the enclosing With.
                                        LogLinearModelHelpers.AddUniqueObject(_recordValues(.Var.VarNo), .Var.DataType, _analysis.Mdl.Cat(_factorIndex).NumC, _analysis.Mdl.Cat(_factorIndex).C, _records(_analysis.RowTotals.Total).CI(_factorIndex))
                                    End With
                                Next
                            End If
                            ' A weight of zero or less becomes 0 and marks the record missing,
                            ' which keeps it out of TotalWeight.
                            If _analysis.WeightCol > 0 Then
                                .Weight = CDbl(_recordValues(_analysis.WeightCol))
                                If .Weight <= 0.0# Then
                                    .Weight = 0.0#
                                    .Censor = -1
                                End If
                            Else
                                .Weight = 1.0#
                            End If
                            ' Weighted exit and entry times are summed for every kept record,
                            ' including records later counted as missing.
                            _analysis.TotalTime = _analysis.TotalTime + .Time * .Weight
                            _analysis.TotalEntryTime = _analysis.TotalEntryTime + .Time0 * .Weight
                            If _analysis.MaxTime < .Time Then _analysis.MaxTime = .Time
                            If _analysis.MinTime > .Time Then _analysis.MinTime = .Time
                            ' Only deaths and censored records add to TotalWeight and to their own
                            ' time ranges. Missing records only raise RowsMissing.
                            Select Case .Censor
                                Case 0
                                    'Deaths
                                    _analysis.NumDeaths = _analysis.NumDeaths + 1
                                    _analysis.TotalDeaths = _analysis.TotalDeaths + .Weight
                                    _analysis.TotalWeight = _analysis.TotalWeight + .Weight
                                    If _analysis.MaxTimeOfDeath < .Time Then _analysis.MaxTimeOfDeath = .Time
                                    If _analysis.MinTimeOfDeath > .Time Then _analysis.MinTimeOfDeath = .Time
                                Case 1
                                    'Censored
                                    _analysis.NumCensored = _analysis.NumCensored + 1
                                    _analysis.TotalCensored = _analysis.TotalCensored + .Weight
                                    _analysis.TotalWeight = _analysis.TotalWeight + .Weight
                                    If _analysis.MaxTimeOfCensor < .Time Then _analysis.MaxTimeOfCensor = .Time
                                    If _analysis.MinTimeOfCensor > .Time Then _analysis.MinTimeOfCensor = .Time
                                Case -1
                                    'The data is missing
                                    _analysis.RowsMissing = _analysis.RowsMissing + 1
                            End Select
                        End With
                    Else
                        ' Rows with a missing model value are not stored at all, unlike
                        ' censor-missing rows, which stay in _records.
                        _analysis.RowsExcluded = _analysis.RowsExcluded + 1
                    End If
                Else
                    ' Rows rejected by the filter are counted here and never read.
                    _analysis.RowsFiltered = _analysis.RowsFiltered + 1
                End If
            Next
            ProgressReporter.DoEvents()
            ' The run stops if no row was kept or if deaths and censored rows carry no positive
            ' weight, for example when every weight is zero.
            If _analysis.N1 <= 0 Or _analysis.TotalWeight <= 0.0# Then
                _analysis.ErrorMessage = StringTable.GetString(949624)
                Exit Sub
            End If
            ' Trims the record array to the N1 rows actually filled.
            ReDim Preserve _records(_analysis.N1)

            If _analysis.NumCatVars > 0 Then
                For _currentIndex = 1 To _analysis.NumCatVars
                    _catIndex = _currentIndex + _analysis.NumXVars
                    ' Each factor's collected values are tabulated into the CIS lookup, and its
                    ' level count is copied to the model variable.
                    ColumnWriter.TabulateCategories(_analysis.Mdl.Cat(_currentIndex).NumC, _analysis.Mdl.Cat(_currentIndex).C, _analysis.Mdl.Cat(_currentIndex).CI, _analysis.Mdl.Cat(_currentIndex).CIS, _analysis.Mdl.Vars(_catIndex).Var)
                    _analysis.Mdl.Vars(_catIndex).NumLevels = _analysis.Mdl.Cat(_currentIndex).NumC
                Next
                ' Runs after every factor is tabulated: each record's raw factor code is replaced
                ' by its entry in that factor's CIS table.
                For _labelIndex = 1 To _analysis.N1
                    With _records(_labelIndex)
                        For _currentIndex = 1 To _analysis.NumCatVars
                            .CI(_currentIndex) = _analysis.Mdl.Cat(_currentIndex).CIS(.CI(_currentIndex))
                        Next
                    End With
                Next
                ' Category levels are set only when the model has factors. Purely continuous
                ' models skip this block.
                RegressionSolver.SetCategoryLevels(1, _analysis.NumXVars, _analysis.NumCatVars, _analysis.NumParams, _categoryInfo, _analysis.Mdl)
            End If

            ' FormError is checked after each model-building step so that a bad model formula
            ' stops the run before the design matrix is built.
            If Len(_analysis.Mdl.FormError) > 0 Then
                _analysis.ErrorMessage = _analysis.Mdl.FormError
                Exit Sub
            End If
            LogLinearModelHelpers.BuildTerms(_analysis.Mdl)

            If Len(_analysis.Mdl.FormError) > 0 Then
                _analysis.ErrorMessage = _analysis.Mdl.FormError
                Exit Sub
            End If
            ModelUtilities2.BuildContrastMatrices(_analysis.NumXVars, _analysis.NumCatVars, _analysis.Mdl)
            ' The design matrix width comes from the column count left after terms and contrasts
            ' are built.
            _analysis.NumX = _analysis.Mdl.NumXs
            CoxRegressionMethods.BuildDesignMatrix(_analysis, _records)
            _model.NumActiveXs = _analysis.Mdl.NumXs
            ' All design columns start active. XDNum maps active positions to columns one to one,
            ' so four columns give 1, 2, 3, 4.
            ReDim _model.XDNum(_model.NumActiveXs)
            For _currentIndex = 1 To _model.NumActiveXs
                _model.XDNum(_currentIndex) = _currentIndex
            Next
            ' BuildDesignMatrix receives _analysis and can set ErrorMessage, which is checked here
            ' before the tied-time step.
            If Len(_analysis.ErrorMessage) > 0 Then
                Exit Sub
            End If
            ' Tied event times are sorted and grouped last, after every record holds its final
            ' codes and design values. The group count is returned in NumGroups.
            CoxRegressionMethods.SortAndGroupTiedTimes(_analysis.N1, _analysis.NumGroups, _records)

        End Sub

    End Class
End Namespace
