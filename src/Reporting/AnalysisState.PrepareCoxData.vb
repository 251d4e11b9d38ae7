' Turns the filtered rows of the data set into Cox regression records and prepares the model's
' design for fitting. PrepareCoxData reads each allowed row and classifies it as failed, censored
' or unusable. It copies covariate values and first-seen factor indices into CoxRegData, and keeps
' counts, weights and time ranges on _model. After the scan it trims CoxRegData to the kept rows,
' renumbers factor levels from the tabulated categories, builds terms, contrasts and the design
' matrix, then sorts tied times. It ends by recording the level count and term number of the
' variable matching _targetVarNo, and any stage that sets an error message stops it early.
Namespace Reporting
    Friend NotInheritable Partial Class AnalysisState

        Private Sub PrepareCoxData()

            Dim ModelId As Integer
            Dim RowP As Integer
            Dim i As Integer
            Dim ix As Integer
            Dim j As Integer
            Dim i2 As Integer
            Dim VarId As Integer
            Dim CatId As Integer
            Dim CatX As Integer
            Dim m As Integer
            Dim Found As Boolean
            Dim DataCol As Integer
            Dim DataVar As Integer

            'Initialize variables

            DisplayName = ""

            ' Extras receives the raw row values indexed by column. Widths maps each model
            ' variable position to its column number, so covariate ix is later read as
            ' Extras(Widths(ix)).
            ReDim Extras(Columns)
            ReDim Widths(_model.NumVars)

            For i = 1 To _model.NumVars
                Widths(i) = _model.DataSet.Vars(i).Var.VarNo
            Next i

            ReDim _model.DataSet.Cat(_model.NumFactors)
            ' CoxRegData is sized for every row (Status) because the number of usable rows is
            ' unknown until the scan ends; it is trimmed after the loop.
            ReDim CoxRegData(Status)
            _model.UsedRows = 0
            _model.RowTotals.Total = 0
            _model.MissingRows = 0
            _model.NumFailed = 0
            _model.NumCensored = 0
            _model.CensoredWeight = 0.0#
            _model.FailedWeight = 0.0#
            _model.TotalWeight = 0.0#
            ' The minimum and maximum trackers start at ±1.7E+308 so the first recorded time
            ' replaces them; e.g. MaxTime becomes 1 on the first failed row.
            _model.MaxTime = -1.7E+308
            _model.MaxFailedTime = -1.7E+308
            _model.MaxCensoredTime = -1.7E+308
            _model.MinTime = 1.7E+308
            _model.MinFailedTime = 1.7E+308
            _model.MinCensoredTime = 1.7E+308
            _model.MaxEntryTime = -1.7E+308
            _model.MaxEntryTimeFailed = -1.7E+308
            _model.MinEntryTime = 1.7E+308
            _model.MinEntryTimeFailed = 1.7E+308


            ' Check the variables and transfer the data
            For RowP = 1 To Status
                'Display the number of rows completed
                If RowP Mod 20 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(920181) & RowP)
                End If
                If FilterEngine.IsRowAllowed(RowP) Then
                    'Get data in a row
                    CellWriter.ReadRecord(RowP, _model.NumVars, ValueDefinitions, Extras, Precedence)
                    ' Precedence is reset to 0 and set back to 1 only when a factor or covariate
                    ' position (1 to NumFactors + NumCovariates) is missing, so missing values
                    ' elsewhere in the record do not drop the row.
                    If Precedence > 0 Then
                        Precedence = 0
                        'Tells us if any of the variables are missing in the dataset
                        For i = 1 To _model.NumFactors + _model.NumCovariates
                            If ValueDefinitions(i).IsMissing <> 0 Then
                                Precedence = 1
                                Exit For
                            End If
                        Next i
                    End If
                    ' ParameterCount carries the row status: 1 failed, 0 censored, -1 unusable.
                    ' Without a censor variable every row counts as failed. Otherwise the trimmed,
                    ' upper-cased cell is matched against the labels; e.g. " f " becomes "F" and
                    ' matches a FailedLabel of "F". An unmatched value falls to DefaultCensor
                    ' unless the time variable is missing.
                    If _model.CensorVar = 0 Then
                        ParameterCount = 1
                    Else
                        Title = UCase(Trim(Extras(_model.CensorVar)))
                        If Title = "" Then
                            ParameterCount = -1
                        ElseIf Title = _model.FailedLabel Then
                            ParameterCount = 1
                        ElseIf Title = _model.CensoredLabel Then
                            ParameterCount = 0
                        ElseIf ValueDefinitions(_model.TimeVar).IsMissing <> 0 Then
                            ParameterCount = -1
                        Else
                            Select Case _model.DefaultCensor
                                Case 0
                                    ParameterCount = 0
                                Case 1
                                    ParameterCount = 1
                                Case Else
                                    ParameterCount = -1
                            End Select
                        End If
                    End If
                    If _model.WeightVar > 0 Then
                        Margin = Extras(_model.WeightVar)
                        If Margin < 0.0# Then Margin = 0.0#
                    Else
                        Margin = 0.0#
                    End If
                    ' A row is kept only if no factor or covariate is missing and its status is
                    ' not -1. UsedRows and RowTotals.Total rise together, so both index the same
                    ' CoxRegData slot.
                    If Precedence = 0 And Not ParameterCount = -1 Then
                        _model.UsedRows = _model.UsedRows + 1
                        _model.RowTotals.Total = _model.RowTotals.Total + 1
                        With CoxRegData(_model.UsedRows)
                            .Row = RowP
                            .Censor = ParameterCount
                            Select Case ParameterCount
                                ' The stored time comes from the status, 1 for failed and 2 for
                                ' censored, and the entry time Time0 is fixed at 0.
                                Case 0 : .Time = 2
                                Case 1 : .Time = 1
                            End Select
                            .Time0 = 0.0#
                            ReDim .X(_model.NumCovariates)
                            ReDim .CI(_model.NumFactors)
                            If _model.NumCovariates > 0 Then
                                For ix = 1 To _model.NumCovariates
                                    j = ix
                                    .X(j) = Extras(Widths(ix))
                                Next
                            End If
                            If _model.NumFactors > 0 Then
                                For ix = 1 To _model.NumFactors
                                    ColumnOffset = ix + _model.NumCovariates
                                    With _model.DataSet.Vars(ColumnOffset)
                                        ' AddUniqueObject adds the factor value to the category
                                        ' list for factor ix and writes its index into the row's
                                        ' CI. CoxRegData(RowTotals.Total) is the same record as
                                        ' the enclosing With block.
                                        LogLinearModelHelpers.AddUniqueObject(Extras(.Var.VarNo), .Var.DataType, _model.DataSet.Cat(ix).NumC, _model.DataSet.Cat(ix).C, CoxRegData(_model.RowTotals.Total).CI(ix))
                                    End With
                                Next
                            End If
                            ' A weight of zero or less becomes 0 and sets the row status to -1;
                            ' e.g. weight -3 counts the row under NumBadCensor and adds nothing to
                            ' TotalWeight.
                            If _model.WeightColumn > 0 Then
                                .Weight = Extras(_model.WeightColumn)
                                If .Weight <= 0.0# Then
                                    .Weight = 0
                                    .Censor = -1
                                End If
                            Else
                                .Weight = 1
                            End If
                            _model.TotalTime = _model.TotalTime + (.Time * .Weight)
                            _model.TotalTime0 = _model.TotalTime0 + (.Time0 * .Weight)
                            If _model.MaxTime < .Time Then _model.MaxTime = .Time
                            If _model.MinTime > .Time Then _model.MinTime = .Time
                            ' Only rows with status 0 or 1 add to TotalWeight and to the
                            ' per-status counts and time ranges.
                            Select Case .Censor
                                Case 0
                                    _model.NumCensored = _model.NumCensored + 1
                                    _model.CensoredWeight = _model.CensoredWeight + .Weight
                                    _model.TotalWeight = _model.TotalWeight + .Weight
                                    If _model.MaxCensoredTime < .Time Then _model.MaxCensoredTime = .Time
                                    If _model.MinCensoredTime > .Time Then _model.MinCensoredTime = .Time
                                Case 1
                                    _model.NumFailed = _model.NumFailed + 1
                                    _model.FailedWeight = _model.FailedWeight + .Weight
                                    _model.TotalWeight = _model.TotalWeight + .Weight
                                    If _model.MaxFailedTime < .Time Then _model.MaxFailedTime = .Time
                                    If _model.MinFailedTime > .Time Then _model.MinFailedTime = .Time
                                Case -1
                                    _model.NumBadCensor = _model.NumBadCensor + 1
                                Case Else
                            End Select
                        End With
                    Else
                        _model.MissingRows = _model.MissingRows + 1
                    End If
                Else
                    ' Rows rejected by the filter are counted apart from rows dropped for missing
                    ' data or a bad status.
                    _model.FilteredRows = _model.FilteredRows + 1
                End If
            Next RowP

            ProgressReporter.DoEvents()
            'Error checking
            If _model.UsedRows <= 0 Or _model.TotalWeight <= 0.0# Then
                _model.ErrorMessage = StringTable.GetString(949624)
                Exit Sub
            End If
            ' Trims CoxRegData so later steps see exactly UsedRows records.
            ReDim Preserve CoxRegData(_model.UsedRows)

            If _model.NumFactors > 0 Then
                For CatId = 1 To _model.NumFactors
                    CatX = CatId + _model.NumCovariates
                    ' TabulateCategories produces CIS, a map from the index assigned during the
                    ' scan to the final level index. The matching variable, offset by
                    ' NumCovariates, takes the level count as NumLevels.
                    ColumnWriter.TabulateCategories(_model.DataSet.Cat(CatId).NumC, _model.DataSet.Cat(CatId).C, _model.DataSet.Cat(CatId).CI, _model.DataSet.Cat(CatId).CIS, _model.DataSet.Vars(CatX).Var)
                    _model.DataSet.Vars(CatX).NumLevels = _model.DataSet.Cat(CatId).NumC
                Next CatId
                ' Each row's factor index is rewritten through CIS, so this must follow the
                ' tabulation; e.g. a value first seen third, with CIS(3) = 1, ends up as level 1.
                For Repetitions = 1 To _model.UsedRows
                    With CoxRegData(Repetitions)
                        For CatId = 1 To _model.NumFactors
                            .CI(CatId) = _model.DataSet.Cat(CatId).CIS(.CI(CatId))
                        Next CatId
                    End With
                Next
                ModelBuilder2.SetCategoryCoding(1, _model.NumCovariates, _model.NumFactors, _model.MaxLevels, CategoryModel, _model.DataSet)
            End If

            ' Category coding reports problems through FormError, which is copied into
            ' ErrorMessage to stop processing; the same check follows BuildTerms.
            If Len(_model.DataSet.FormError) > 0 Then
                _model.ErrorMessage = _model.DataSet.FormError
                Exit Sub
            End If

            LogLinearModelHelpers.BuildTerms(_model.DataSet)
            If Len(_model.DataSet.FormError) > 0 Then
                _model.ErrorMessage = _model.DataSet.FormError
                Exit Sub
            End If

            ModelBuilder2.BuildContrasts(_model.NumCovariates, _model.NumFactors, _model.DataSet)

            _model.NumXs = _model.DataSet.NumXs

            ' The design matrix is built after the contrasts, so NumXs reflects the coded columns.
            ' XDNum then lists every column, 1 to NumActiveXs, as active.
            CoxRegressionMethods.BuildDesignMatrix(_model, CoxRegData)
            _coxModel.NumActiveXs = _model.DataSet.NumXs
            ReDim _coxModel.XDNum(_coxModel.NumActiveXs)

            For i = 1 To _coxModel.NumActiveXs
                _coxModel.XDNum(i) = i
            Next i
            ' ErrorMessage is checked only after the active list is set up, so XDNum is filled
            ' even when building the design matrix reported an error.
            If Len(_model.ErrorMessage) > 0 Then Exit Sub

            ' Rows are sorted and tied times grouped before fitting, and NumUniqueTimes receives
            ' the count of distinct times.
            CoxRegressionMethods.SortAndGroupTiedTimes(_model.UsedRows, _model.NumUniqueTimes, CoxRegData)
            ' For each active column, the variables of its df entry are searched for _targetVarNo;
            ' a match sets _referenceCount to that variable's level count. A later matching column
            ' overwrites the value.
            For m = 1 To _coxModel.NumActiveXs
                ModelId = _coxModel.XDNum(m)
                Found = False
                With _model.DataSet.df(ModelId)
                    For i2 = 1 To .NumVars
                        VarId = .VarId(i2)
                        If _model.DataSet.Vars(VarId).Var.VarNo = _targetVarNo Then
                            _referenceCount = _model.DataSet.Vars(VarId).NumLevels
                            Exit For
                        End If
                    Next i2
                End With
            Next m


            'Locate the term of the target variable
            For m = 1 To _model.DataSet.NumTerms
                DataCol = _model.DataSet.Terms(m).VarId(1)
                DataVar = _model.DataSet.Vars(DataCol).Var.VarNo
                If DataVar = _targetVarNo Then GroupCount = m
            Next m

        End Sub

    End Class
End Namespace
