' Reads every allowed row of the grid into two parallel model setups, Mdl(0) feeding ResultRows
' and Mdl(1) feeding _auxiliaryRecords, and builds one design record per row for each while
' accumulating weighted response, exposure and predictor statistics. A row is kept for both models
' or for neither, so the two record arrays stay index-aligned and each pair shares the same Status
' row number. After the pass, each model in turn has its categories sorted, its row category
' indices remapped, its coding set, its terms built and its contrasts built, before FillDesignRows
' receives both arrays. Any failing step writes FormError and returns at once. Model 0 alone also
' yields the constant-rate and saturated Poisson log-likelihoods and the weighted count of zero
' responses.
Namespace Reporting
    Partial Friend NotInheritable Class ZinbReportWriter


        ''' <summary>
        ''' Fills both sub-models of summary and the two class-level record arrays, then sets the
        ''' active-column list of subModel; the caller reads summary.FormError to learn whether the
        ''' later results are usable.
        ''' </summary>
        Private Sub ComputeSummary(ByRef summary As FENBEFEN.ZINBRegSumType, ByRef subModel As FENBEFEN.ZINBSubModelType)


            Dim message As String = ""
            Dim modelIndex, statIndex, varIndex, rowNo, checkModel, xIndex, modelNo, nxIndex, column, cxIndex, varPos, nxStat, statPos As Integer
            Dim value As Double
            Dim nxIndex1, column1, cxIndex1, varPos1, nxStat1, statPos1 As Integer
            Dim value1 As Double
            Dim catIndex, catVarPos, rowIndex, rowCat, catIndex1, catVarPos1, rowIndex1, rowCat1, activeIndex As Integer

            '
            '   START INITIALIZATION
            '

            For modelIndex = 0 To 1

                ' Resets the per-model state that the row pass accumulates into; a missing reset
                ' here would carry totals over from an earlier run.
                With summary.Mdl(modelIndex)

                    ' Statistic slots are used from 1: slots 1..NumNXVars hold the numeric
                    ' predictors, NumNXVars+1 the response, +2 the frequency weight and +3 the
                    ' exposure; ReDim also zeroes Mean, which collects weighted sums here rather
                    ' than averages.
                    ReDim .Mean(.NumNXVars + 3)
                    ReDim .MinHold(.NumNXVars + 3)
                    ReDim .MaxHold(.NumNXVars + 3)
                    For statIndex = 1 To .NumNXVars + 3
                        ' These sentinels sit close to the Double limits, so any real value
                        ' replaces them; a slot that no included row touches keeps them.
                        .MinHold(statIndex) = 1.7E+308
                        .MaxHold(statIndex) = -1.7E+308
                    Next statIndex
                    ' XObs is indexed by column number, so it has to reach the highest column any
                    ' variable uses.
                    ReDim .XObs(.MaxColumnUsed)

                    ' Xi maps a variable's position in Vars to its column in XObs, for example
                    ' Xi(2) = 7 means the second variable is read from XObs(7).
                    ReDim .Xi(.NumVars)
                    For varIndex = 1 To .NumVars
                        .Xi(varIndex) = .Vars(varIndex).Var.VarNo
                    Next varIndex

                    ' One category collector per categorical predictor, which AddUniqueObject
                    ' fills with the distinct levels it sees.
                    ReDim .Cat(.NumCXVars)

                    .NumRows.Total = 0
                    .N = 0
                    .SumWeights = 0.0#

                End With

            Next modelIndex

            ' Both record arrays are sized for the worst case of every row being kept and are
            ' trimmed with ReDim Preserve once the real counts are known.
            ReDim ResultRows(_groupCount)
            ReDim _auxiliaryRecords(_groupCount)
            With summary
                .PcntZero = 0.0#


                For rowNo = 1 To _groupCount

                    ' Every 20th row yields to the UI and writes the current row number to the
                    ' notes box, so a long pass stays responsive.
                    If rowNo Mod 20 = 0 Then
                        Call ProgressReporter.DoEvents()
                        Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(920181) & rowNo)
                    End If

                    ' Rows rejected by the filter are skipped completely and appear in neither
                    ' record array.
                    If FilterEngine.IsRowAllowed(rowNo) Then

                        For checkModel = 0 To 1

                            With .Mdl(checkModel)

                                .NumMissing = 0
                                .XMissing = 0
                                ' ReadRecord loads this model's variables into XObs and raises
                                ' NumMissing for each missing cell; the X check below runs only
                                ' when it reports at least one.
                                CellWriter.ReadRecord(rowNo, .NumVars, .Vt, .XObs, .NumMissing)
                                If .NumMissing > 0 Then
                                    For xIndex = 1 To .NumXVars
                                        ' Numeric cells mark missing with the -1.7E+308 sentinel
                                        ' and text cells with an empty string; only the first
                                        ' NumXVars entries of Xi are tested, and the first hit
                                        ' ends the scan.
                                        If IsNumeric(.XObs(.Xi(xIndex))) Then
                                            If .XObs(.Xi(xIndex)) = -1.7E+308 Then
                                                .XMissing = 1
                                                Exit For
                                            End If
                                        ElseIf .XObs(.Xi(xIndex)) = String.Empty Then
                                            .XMissing = 1
                                            Exit For
                                        End If
                                    Next xIndex
                                End If

                            End With

                        Next checkModel

                        ' A row missing a predictor in either model is dropped from both, which
                        ' keeps ResultRows(i) and _auxiliaryRecords(i) on the same source row.
                        If summary.Mdl(0).XMissing = 0 And summary.Mdl(1).XMissing = 0 Then

                            modelNo = 0
                            With summary.Mdl(modelNo)

                                ' NumRows.Total counts rows that passed the predictor check,
                                ' including those later excluded by weight or response; N counts
                                ' only the rows that enter the sums.
                                .NumRows.Total += 1
                                With ResultRows(.NumRows.Total)

                                    .Status = rowNo
                                    ' Coefficients holds the design values of the numeric
                                    ' predictors, shifted by one column when an intercept is
                                    ' present; with Intercept = 1 and two numeric predictors they
                                    ' go to columns 2 and 3 and column 1 holds 1.
                                    ReDim .Coefficients(summary.Mdl(modelNo).NumNXVars + summary.Mdl(modelNo).Intercept)
                                    ReDim .Indices(summary.Mdl(modelNo).NumCXVars)
                                    If summary.Mdl(modelNo).Intercept <> 0 Then
                                        .Coefficients(1) = 1.0#
                                    End If

                                    If summary.Mdl(modelNo).NumNXVars > 0 Then
                                        For nxIndex = 1 To summary.Mdl(modelNo).NumNXVars
                                            column = nxIndex + summary.Mdl(modelNo).Intercept
                                            .Coefficients(column) = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Xi(nxIndex)))
                                        Next nxIndex
                                    End If

                                    If summary.Mdl(modelNo).NumCXVars > 0 Then
                                        For cxIndex = 1 To summary.Mdl(modelNo).NumCXVars
                                            varPos = cxIndex + summary.Mdl(modelNo).NumNXVars
                                            ' AddUniqueObject adds the level to this predictor's
                                            ' collector when it is new, and its last argument
                                            ' receives the level's index, which is remapped after
                                            ' sorting.
                                            Call LogLinearModelHelpers.AddUniqueObject(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Vars(varPos).Var.VarNo), summary.Mdl(modelNo).Vars(varPos).Var.DataType, summary.Mdl(modelNo).Cat(cxIndex).NumC, summary.Mdl(modelNo).Cat(cxIndex).C, ResultRows(summary.Mdl(modelNo).NumRows.Total).Indices(cxIndex))
                                        Next cxIndex
                                    End If

                                    .Degrees = 0
                                    ' The frequency column supplies the row weight; a zero or
                                    ' negative weight marks the row as excluded through Degrees =
                                    ' 1, and without a frequency column every row weighs 1.
                                    If summary.Mdl(modelNo).FVarNo > 0 Then
                                        .Epsilon = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).FVarNo))
                                        If .Epsilon <= 0.0# Then
                                            .Degrees = 1 'Do not include, set to zero
                                            .Epsilon = 0.0#
                                        End If
                                    Else
                                        .Epsilon = 1.0#
                                    End If

                                    .Rank = 0
                                    ' A zero or negative exposure does not exclude the row: it is
                                    ' replaced by 1, which makes its log offset in Variance zero.
                                    If summary.Mdl(modelNo).TPos > 0 Then
                                        .Upper = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).TVarNo))
                                        If .Upper <= 0.0# Then
                                            .Rank = 1
                                            .Upper = 1.0#
                                        End If

                                    Else
                                        .Upper = 1.0#
                                    End If
                                    If .Rank = 0 Then
                                        .Variance = Math.Log(Math.Abs(.Upper))
                                    Else
                                        .Variance = 0.0#
                                    End If


                                    ' Tolerance holds the response value; a negative response
                                    ' marks the row as excluded through Seed = 1 and overwrites
                                    ' the value with the sentinel.
                                    .Tolerance = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).YVarNo))
                                    If .Tolerance < 0.0# Then
                                        .Seed = 1
                                        .Tolerance = -1.7E+308
                                    Else
                                        ' A zero response adds its weight to PcntZero; an excluded
                                        ' zero-weight row adds 0 because its Epsilon was set to 0.
                                        If .Tolerance = 0.0# Then
                                            summary.PcntZero += .Epsilon
                                        End If
                                        .Seed = 0
                                        ' LogGamma(y + 1) is ln(y!), for example ln(3!) = ln 6 ≈
                                        ' 1.792 for y = 3; it feeds the constant term of the
                                        ' Poisson log-likelihood.
                                        .Deviation = MathHelper.LogGamma(.Tolerance + 1.0#)
                                    End If

                                    ' Only rows with a positive weight and a non-negative response
                                    ' enter the weighted sums; every kept row still has its record
                                    ' in the array.
                                    If .Degrees = 0 And .Seed = 0 Then 'We want to accept zeros

                                        summary.Mdl(modelNo).N += 1
                                        summary.Mdl(modelNo).SumWeights += .Epsilon
                                        summary.Mdl(modelNo).SumLogGammaY1 += .Deviation * .Epsilon
                                        ' A zero response is skipped here, so y ln y counts as 0
                                        ' for y = 0 instead of evaluating Log(0).
                                        If .Tolerance > 0.0# Then
                                            summary.Mdl(modelNo).SumYLnY += .Tolerance * Math.Log(.Tolerance) * .Epsilon
                                        End If
                                        summary.Mdl(modelNo).SumT += .Upper * .Epsilon
                                        summary.Mdl(modelNo).SumYLnT += .Tolerance * Math.Log(.Upper) * .Epsilon
                                        summary.Mdl(modelNo).SumY += .Tolerance * .Epsilon

                                        ' Min and max are unweighted, while Mean collects weight
                                        ' times value; these slots read their column through Vt
                                        ' rather than Xi.
                                        For nxStat = 1 To summary.Mdl(modelNo).NumNXVars
                                            value = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Vt(nxStat).VarNo))
                                            If value < summary.Mdl(modelNo).MinHold(nxStat) Then summary.Mdl(modelNo).MinHold(nxStat) = value
                                            If value > summary.Mdl(modelNo).MaxHold(nxStat) Then summary.Mdl(modelNo).MaxHold(nxStat) = value
                                            summary.Mdl(modelNo).Mean(nxStat) += value * .Epsilon
                                        Next nxStat

                                        statPos = summary.Mdl(modelNo).NumNXVars + 1
                                        summary.Mdl(modelNo).Mean(statPos) += .Tolerance * .Epsilon
                                        If .Tolerance < summary.Mdl(modelNo).MinHold(statPos) Then summary.Mdl(modelNo).MinHold(statPos) = .Tolerance
                                        If .Tolerance > summary.Mdl(modelNo).MaxHold(statPos) Then summary.Mdl(modelNo).MaxHold(statPos) = .Tolerance

                                        ' The frequency and exposure slots are filled only when
                                        ' the model declares such variables; otherwise they keep
                                        ' their sentinels.
                                        If summary.Mdl(modelNo).NumFreqs > 0 Then

                                            statPos = summary.Mdl(modelNo).NumNXVars + 2
                                            summary.Mdl(modelNo).Mean(statPos) += .Epsilon
                                            If .Epsilon < summary.Mdl(modelNo).MinHold(statPos) Then summary.Mdl(modelNo).MinHold(statPos) = .Epsilon
                                            If .Epsilon > summary.Mdl(modelNo).MaxHold(statPos) Then summary.Mdl(modelNo).MaxHold(statPos) = .Epsilon

                                        End If

                                        If summary.Mdl(modelNo).NumTVars > 0 Then

                                            statPos = summary.Mdl(modelNo).NumNXVars + 3
                                            summary.Mdl(modelNo).Mean(statPos) += .Upper * .Epsilon
                                            If .Upper < summary.Mdl(modelNo).MinHold(statPos) Then summary.Mdl(modelNo).MinHold(statPos) = .Upper
                                            If .Upper > summary.Mdl(modelNo).MaxHold(statPos) Then summary.Mdl(modelNo).MaxHold(statPos) = .Upper

                                        End If

                                    End If
                                End With

                            End With

                            ' Builds the matching record for Mdl(1) in the same way; unlike the
                            ' block above, it does not add to PcntZero.
                            modelNo = 1
                            With summary.Mdl(modelNo)

                                .NumRows.Total += 1
                                ' Uses this model's own NumRows.Total, which always equals
                                ' Mdl(0)'s because both models increment once for each kept row.
                                With _auxiliaryRecords(.NumRows.Total)

                                    .Status = rowNo
                                    ReDim .Coefficients(summary.Mdl(modelNo).NumNXVars + summary.Mdl(modelNo).Intercept)
                                    ReDim .Indices(summary.Mdl(modelNo).NumCXVars)
                                    If summary.Mdl(modelNo).Intercept <> 0 Then
                                        .Coefficients(1) = 1.0#
                                    End If

                                    If summary.Mdl(modelNo).NumNXVars > 0 Then
                                        For nxIndex1 = 1 To summary.Mdl(modelNo).NumNXVars
                                            column1 = nxIndex1 + summary.Mdl(modelNo).Intercept
                                            .Coefficients(column1) = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Xi(nxIndex1)))
                                        Next nxIndex1
                                    End If

                                    If summary.Mdl(modelNo).NumCXVars > 0 Then
                                        For cxIndex1 = 1 To summary.Mdl(modelNo).NumCXVars
                                            varPos1 = cxIndex1 + summary.Mdl(modelNo).NumNXVars
                                            Call LogLinearModelHelpers.AddUniqueObject(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Vars(varPos1).Var.VarNo), summary.Mdl(modelNo).Vars(varPos1).Var.DataType, summary.Mdl(modelNo).Cat(cxIndex1).NumC, summary.Mdl(modelNo).Cat(cxIndex1).C, _auxiliaryRecords(summary.Mdl(modelNo).NumRows.Total).Indices(cxIndex1))
                                        Next cxIndex1
                                    End If

                                    .Degrees = 0
                                    If summary.Mdl(modelNo).FVarNo > 0 Then
                                        .Epsilon = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).FVarNo))
                                        If .Epsilon <= 0.0# Then
                                            .Degrees = 1 'Do not include, set to zero
                                            .Epsilon = 0.0#
                                        End If
                                    Else
                                        .Epsilon = 1.0#
                                    End If

                                    .Rank = 0
                                    If summary.Mdl(modelNo).TPos > 0 Then
                                        .Upper = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).TVarNo))
                                        If .Upper <= 0.0# Then
                                            .Rank = 1
                                            .Upper = 1.0#
                                        End If

                                    Else
                                        .Upper = 1.0#
                                    End If
                                    If .Rank = 0 Then
                                        .Variance = Math.Log(Math.Abs(.Upper))
                                    Else
                                        .Variance = 0.0#
                                    End If


                                    .Tolerance = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).YVarNo))
                                    If .Tolerance < 0.0# Then
                                        .Seed = 1
                                        .Tolerance = -1.7E+308
                                    Else
                                        .Seed = 0
                                        .Deviation = MathHelper.LogGamma(.Tolerance + 1.0#)
                                    End If


                                    ' Applies the same inclusion rule as model 0, so both models'
                                    ' N and SumWeights also count the same source rows.
                                    If .Degrees = 0 And .Seed = 0 Then 'We want to accept zeros

                                        summary.Mdl(modelNo).N += 1
                                        summary.Mdl(modelNo).SumWeights += .Epsilon
                                        summary.Mdl(modelNo).SumLogGammaY1 += .Deviation * .Epsilon
                                        If .Tolerance > 0.0# Then
                                            summary.Mdl(modelNo).SumYLnY += .Tolerance * Math.Log(.Tolerance) * .Epsilon
                                        End If
                                        summary.Mdl(modelNo).SumT += .Upper * .Epsilon
                                        summary.Mdl(modelNo).SumYLnT += .Tolerance * Math.Log(.Upper) * .Epsilon
                                        summary.Mdl(modelNo).SumY += .Tolerance * .Epsilon

                                        For nxStat1 = 1 To summary.Mdl(modelNo).NumNXVars
                                            value1 = CDbl(summary.Mdl(modelNo).XObs(summary.Mdl(modelNo).Vt(nxStat1).VarNo))
                                            If value1 < summary.Mdl(modelNo).MinHold(nxStat1) Then summary.Mdl(modelNo).MinHold(nxStat1) = value1
                                            If value1 > summary.Mdl(modelNo).MaxHold(nxStat1) Then summary.Mdl(modelNo).MaxHold(nxStat1) = value1
                                            summary.Mdl(modelNo).Mean(nxStat1) += value1 * .Epsilon
                                        Next nxStat1

                                        statPos1 = summary.Mdl(modelNo).NumNXVars + 1
                                        summary.Mdl(modelNo).Mean(statPos1) += .Tolerance * .Epsilon
                                        If .Tolerance < summary.Mdl(modelNo).MinHold(statPos1) Then summary.Mdl(modelNo).MinHold(statPos1) = .Tolerance
                                        If .Tolerance > summary.Mdl(modelNo).MaxHold(statPos1) Then summary.Mdl(modelNo).MaxHold(statPos1) = .Tolerance

                                        If summary.Mdl(modelNo).NumFreqs > 0 Then

                                            statPos1 = summary.Mdl(modelNo).NumNXVars + 2
                                            summary.Mdl(modelNo).Mean(statPos1) += .Epsilon
                                            If .Epsilon < summary.Mdl(modelNo).MinHold(statPos1) Then summary.Mdl(modelNo).MinHold(statPos1) = .Epsilon
                                            If .Epsilon > summary.Mdl(modelNo).MaxHold(statPos1) Then summary.Mdl(modelNo).MaxHold(statPos1) = .Epsilon

                                        End If

                                        If summary.Mdl(modelNo).NumTVars > 0 Then
                                            statPos1 = summary.Mdl(modelNo).NumNXVars + 3
                                            summary.Mdl(modelNo).Mean(statPos1) += .Upper * .Epsilon
                                            If .Upper < summary.Mdl(modelNo).MinHold(statPos1) Then summary.Mdl(modelNo).MinHold(statPos1) = .Upper
                                            If .Upper > summary.Mdl(modelNo).MaxHold(statPos1) Then summary.Mdl(modelNo).MaxHold(statPos1) = .Upper

                                        End If

                                    End If

                                End With

                            End With

                        End If

                    End If

                Next rowNo

                ' Yields once more before the summary checks, since the loop yields only every
                ' 20th row.
                Call ProgressReporter.DoEvents()

                ' An empty or zero-weight model stops the run. Passing this test also makes SumT
                ' positive, because every included row has a positive weight and an exposure of at
                ' least a positive value.
                If .Mdl(0).NumRows.Total <= 0 Or .Mdl(0).SumWeights <= 0.0# Then
                    .FormError = StringTable.GetString(1341317)
                    Exit Sub
                End If
                If .Mdl(1).NumRows.Total <= 0 Or .Mdl(1).SumWeights <= 0.0# Then
                    .FormError = StringTable.GetString(1341477)
                    Exit Sub
                End If

                ' MuBar is the weighted mean rate, total response over total exposure; for y = 2
                ' and 0 with exposure 1 each, it is 2 / 2 = 1.
                .Mdl(0).MuBar = .Mdl(0).SumY / .Mdl(0).SumT
                .Mdl(1).MuBar = .Mdl(1).SumY / .Mdl(1).SumT


                ' Poisson log-likelihood with one common rate: the sum of w(y ln(MuBar t) - MuBar
                ' t - ln y!). For the rows above, this gives 0 + 0 - 2 - ln 2 ≈ -2.693.
                .LogLike0 = .Mdl(0).SumYLnT + Math.Log(Math.Abs(.Mdl(0).MuBar)) * .Mdl(0).SumY - .Mdl(0).MuBar * .Mdl(0).SumT - .Mdl(0).SumLogGammaY1

                ' Saturated Poisson log-likelihood with each fitted mean equal to its own y: the
                ' sum of w(y ln y - y - ln y!). For the same rows it is 2 ln 2 - 2 - ln 2 ≈
                ' -1.307.
                .LogLikeMax = .Mdl(0).SumYLnY - .Mdl(0).SumY - .Mdl(0).SumLogGammaY1


                ' Trims the array to the kept rows; later loops and FillDesignRows rely on its
                ' upper bound matching NumRows.Total.
                ReDim Preserve ResultRows(.Mdl(0).NumRows.Total)


                If .Mdl(0).NumCXVars > 0 Then
                    With .Mdl(0)

                        For catIndex = 1 To .NumCXVars
                            catVarPos = catIndex + .NumNXVars
                            ' SortCategories orders the collected levels, taking the variable's
                            ' reference setting into account, and returns the CI and CIS maps;
                            ' NumLevels then records how many distinct levels were seen.
                            Call ColumnWriter.SortCategories(.Cat(catIndex).NumC, .Cat(catIndex).C, .Vars(catVarPos).RefFlag, .Vars(catVarPos).Ref, .Cat(catIndex).CI, .Cat(catIndex).CIS)
                            Call ColumnWriter.TabulateCategories(.Cat(catIndex).NumC, .Cat(catIndex).C, .Cat(catIndex).CI, .Cat(catIndex).CIS, .Vars(catVarPos).Var)
                            .Vars(catVarPos).NumLevels = .Cat(catIndex).NumC
                        Next catIndex

                    End With
                    ' Row indices were stored while collecting and are translated through CIS only
                    ' after sorting, so they match the ordering that SortCategories produced; this
                    ' must precede the coding and design steps.
                    For rowIndex = 1 To summary.Mdl(0).NumRows.Total
                        With ResultRows(rowIndex)
                            For rowCat = 1 To summary.Mdl(0).NumCXVars
                                .Indices(rowCat) = summary.Mdl(0).Cat(rowCat).CIS(.Indices(rowCat))
                            Next rowCat
                        End With
                    Next rowIndex


                    ' Sets up the categorical coding for model 0 using the class-wide
                    ' _categoryType; problems come back through this model's FormError, which is
                    ' copied to summary just below.
                    Call ModelBuilder2.SetCategoryCoding(1, summary.Mdl(0).NumNXVars, summary.Mdl(0).NumCXVars, summary.Mdl(0).YPos, _categoryType, summary.Mdl(0))

                End If
                If Len(summary.Mdl(0).FormError) > 0 Then
                    .FormError = summary.Mdl(0).FormError
                    Exit Sub
                End If

                ' The same trimming, sorting, remapping and coding steps are repeated for model 1
                ' on its own record array.
                ReDim Preserve _auxiliaryRecords(summary.Mdl(1).NumRows.Total)
                If summary.Mdl(1).NumCXVars > 0 Then
                    With .Mdl(1)

                        For catIndex1 = 1 To .NumCXVars
                            catVarPos1 = catIndex1 + .NumNXVars
                            Call ColumnWriter.SortCategories(.Cat(catIndex1).NumC, .Cat(catIndex1).C, .Vars(catVarPos1).RefFlag, .Vars(catVarPos1).Ref, .Cat(catIndex1).CI, .Cat(catIndex1).CIS)
                            Call ColumnWriter.TabulateCategories(.Cat(catIndex1).NumC, .Cat(catIndex1).C, .Cat(catIndex1).CI, .Cat(catIndex1).CIS, .Vars(catVarPos1).Var)
                            .Vars(catVarPos1).NumLevels = .Cat(catIndex1).NumC
                        Next catIndex1

                    End With
                    For rowIndex1 = 1 To summary.Mdl(1).NumRows.Total
                        With _auxiliaryRecords(rowIndex1)
                            For rowCat1 = 1 To summary.Mdl(1).NumCXVars
                                .Indices(rowCat1) = summary.Mdl(1).Cat(rowCat1).CIS(.Indices(rowCat1))
                            Next rowCat1
                        End With
                    Next rowIndex1


                    Call ModelBuilder2.SetCategoryCoding(1, summary.Mdl(1).NumNXVars, summary.Mdl(1).NumCXVars, summary.Mdl(1).YPos, _categoryType, summary.Mdl(1))

                End If
                If Len(summary.Mdl(1).FormError) > 0 Then
                    .FormError = summary.Mdl(1).FormError
                    Exit Sub
                End If


                ' Terms are built for each model only after both have been coded; model 0's error
                ' check comes before model 1's terms are built.
                Call LogLinearModelHelpers.BuildTerms(summary.Mdl(0))
                If Len(summary.Mdl(0).FormError) > 0 Then
                    .FormError = summary.Mdl(0).FormError
                    Exit Sub
                End If
                Call ModelBuilder2.BuildContrasts(summary.Mdl(0).NumNXVars, summary.Mdl(0).NumCXVars, summary.Mdl(0))


                Call LogLinearModelHelpers.BuildTerms(summary.Mdl(1))
                If Len(summary.Mdl(1).FormError) > 0 Then
                    .FormError = summary.Mdl(1).FormError
                    Exit Sub
                End If

                Call ModelBuilder2.BuildContrasts(summary.Mdl(1).NumNXVars, summary.Mdl(1).NumCXVars, summary.Mdl(1))
            End With

            ' The combined design width is the sum of both models' column counts.
            summary.NX = summary.Mdl(0).NumXs + summary.Mdl(1).NumXs

            ' Receives both trimmed record arrays together with the summary so that it can place
            ' model 0's columns and model 1's columns into the design rows.
            Call FillDesignRows(summary, ResultRows, _auxiliaryRecords)


            With subModel

                .NumActiveXs = summary.Mdl(0).NumXs + summary.Mdl(1).NumXs
                ' Only model 0's ln(y!) total is handed on, since both models read the same rows
                ' and the same response column through their own YVarNo.
                .SumLogFactorialY = summary.Mdl(0).SumLogGammaY1
                ' IXD lists the active design columns; it starts as the identity 1..NumActiveXs,
                ' so every column begins active.
                ReDim .IXD(.NumActiveXs)
                For activeIndex = 1 To .NumActiveXs
                    .IXD(activeIndex) = activeIndex
                Next activeIndex

            End With


            ' Checks FormError again after FillDesignRows and the subModel setup, because those
            ' steps can also write to it.
            If Len(summary.FormError) > 0 Then Exit Sub 'If error then exit

        End Sub

    End Class
End Namespace
