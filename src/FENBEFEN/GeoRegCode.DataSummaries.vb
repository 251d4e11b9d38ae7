' Turns filtered data rows into the summaries and design rows that the regression fit works on,
' and then runs that fit. PrepareSummary reads each allowed row and drops rows with a missing X.
' For each kept row it stores the exposure, the offset and Y in the shared _observations array. It
' also adds counted rows into the weighted sums and the per-column statistics held in Totals,
' Observed and Expected. It then sets up the categorical codings and terms, and calls
' ComputeDesignRows to fill each row's Targets. RunFit passes the same _observations to
' FitNewtonRaphson, so PrepareSummary has to run before it.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

#Region " 'Private' Variables Used During Computation (not checked for scope) "

#End Region

#Region " 'Private' Methods Common to almost every module"

#Region " PrepareSummary "

    Private Sub PrepareSummary(ByRef d As GeoRegSumType, ByRef e As GeoSubModelType)

        'Computes the summaries needed for regression from the original data.
        '   Rows with missing values, a negative Y, or an exposure of zero or less are left out of the summaries.
        '   The exposures are used as weights in computing the summaries.
        '   Computes MuBar, LogLike0, LogLikeMax, and the corresponding summaries

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim CurRow As Integer
        Dim Missing As Integer
        Dim VarValue() As Integer

        '************  Initialize  ************
        ReDim Observed(d.NumNXVars + 3)
        ReDim Totals(d.NumNXVars + 3)
        ReDim Expected(d.NumNXVars + 3)
        ' Observed keeps each column's minimum and Expected its maximum, so they start at the
        ' opposite extremes and the first counted value replaces both.
        For j = 1 To d.NumNXVars + 3
            Observed(j) = 1.7E+308
            Expected(j) = -1.7E+308
        Next j
        d.SumWeights = 0.0#

        ' ReadRecord fills _extraValues indexed by column number, so it is sized by _modelDegrees
        ' rather than by the model's variable count.
        ReDim _extraValues(_modelDegrees)

        ' VarValue maps a model variable's position to its source column in _extraValues.
        ReDim VarValue(d.NumVars)
        For j = 1 To d.NumVars
            VarValue(j) = d.Model.Vars(j).Var.VarNo
        Next j

        ReDim d.Model.Cat(d.NumCXVars)
        d.NumRows.Total = 0

        ' Sized for the case where every row is kept, and trimmed to the kept count once the loop
        ' ends.
        ReDim _observations(_iterationLimit)      'Dimension for the rows of independent variables

        'Compute summaries
        d.SumWeights = 0
        d.N = 0

        For CurRow = 1 To _iterationLimit
            ' Every 20th row yields to the UI and appends the current row number to the notes box.
            If CurRow Mod 20 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(920181) & CStr(CurRow))
            End If

            If FilterEngine.IsRowAllowed(CurRow) Then

                CellWriter.ReadRecord(CurRow, d.NumVars, _valueTypes, _extraValues, j)

                Missing = 0
                ' The missing check runs only when ReadRecord returns a positive count in j. A
                ' numeric value equal to the -1.7E+308 sentinel, or an empty non-numeric value,
                ' marks the row as missing.
                If j > 0 Then
                    For i = 1 To d.Model.NumXVars
                        If IsNumeric(_extraValues(VarValue(i))) Then
                            If _extraValues(VarValue(i)) = -1.7E+308 Then
                                Missing = 1
                                Exit For
                            End If
                        ElseIf _extraValues(VarValue(i)) = "" Then
                            Missing = 1
                            Exit For
                        End If
                    Next i
                End If

                ' A kept row is stored even if its exposure or Y is unusable later on; the flags
                ' set below decide whether it counts in the sums.
                If Missing = 0 Then
                    d.NumRows.Total += 1
                    With _observations(d.NumRows.Total)
                        .Index = CurRow
                        'Load constant and active X variables from original data
                        ReDim .Values(d.NumNXVars + d.Model.Intercept)
                        ReDim .Ids(d.NumCXVars)
                        If d.Model.Intercept Then .Values(1) = 1.0#
                        If d.NumNXVars > 0 Then
                            For i = 1 To d.NumNXVars
                                ' Intercept is added as an index offset. With an offset of 1, slot
                                ' 1 holds the constant and numeric X number 2 lands in slot 3.
                                j = i + d.Model.Intercept
                                .Values(j) = _extraValues(VarValue(i))
                            Next i
                        End If
                        If d.NumCXVars > 0 Then
                            For m = 1 To d.NumCXVars
                                i = m + d.NumNXVars
                                With d.Model.Vars(i)  'select Vars for performance
                                    ' Adds the raw value to the category's list of distinct values
                                    ' and records the row's raw category id in Ids(m); that id is
                                    ' remapped after sorting.
                                    LogLinearModelHelpers.AddUniqueObject(_extraValues(.Var.VarNo), .Var.DataType, d.Model.Cat(m).NumC, d.Model.Cat(m).C, _observations(d.NumRows.Total).Ids(m))
                                End With
                            Next m
                        End If
                        .Rank = 0
                        'Exposure
                        If d.FVarNo > 0 Then
                            .Gamma = _extraValues(d.FVarNo)
                            ' Rank 1 marks an exposure of zero or less, and such a row is left out
                            ' of every sum.
                            If .Gamma <= 0 Then
                                .Rank = 1
                                .Gamma = 0.0#
                            End If
                        Else
                            .Gamma = 1.0#
                        End If
                        'OffSet t
                        .Steps = 0
                        If d.TPos > 0 Then
                            .Weight = _extraValues(d.TVarNo)
                            ' Steps 1 marks a nonpositive offset. Weight is reset to 1 so its log,
                            ' the Residual, becomes 0 instead of failing.
                            If .Weight <= 0 Then
                                .Steps = 1
                                .Weight = 1.0#
                            End If
                        Else
                            .Weight = 1.0#
                        End If
                        If .Steps = 0 Then
                            .Residual = Math.Log(.Weight)
                        Else
                            .Residual = 0.0#
                        End If
                        'Y
                        .Scale = _extraValues(d.YVarNo)
                        ' Flags 1 marks a negative Y. Deviance holds log(Y!) as LogGamma(Y+1), for
                        ' example 2 when Y is 3.
                        If .Scale < 0 Then
                            .Flags = 1
                            .Scale = -1.7E+308
                        Else
                            .Flags = 0
                            .Deviance = MathHelper.LogGamma(.Scale + 1.0#)
                        End If

                        ' Only rows with a positive exposure and a nonnegative Y add to N and the
                        ' weighted sums.
                        If .Rank = 0 And .Flags = 0 Then
                            d.N += 1
                            d.SumWeights += .Gamma
                            d.SumLogGammaY1 += .Deviance * .Gamma
                            ' Y ln Y is taken as 0 when Y is 0, which avoids the log of zero.
                            If .Scale > 0 Then d.SumYLnY += .Scale * Math.Log(.Scale) * .Gamma
                            d.SumT += .Weight * .Gamma
                            d.SumYLnT += .Scale * Math.Log(.Weight) * .Gamma
                            d.SumY += .Scale * .Gamma
                            For j = 1 To d.NumNXVars
                                Dim x As Double = CDbl(_extraValues(_valueTypes(j).VarNo))
                                If x < Observed(j) Then Observed(j) = x
                                If x > Expected(j) Then Expected(j) = x
                                Totals(j) += x * .Gamma
                            Next j
                            ' Column slots after the numeric X columns hold Y, then the exposure,
                            ' then the offset.
                            k = d.NumNXVars + 1
                            Totals(k) += .Scale * .Gamma
                            If .Scale < Observed(k) Then Observed(k) = .Scale
                            If .Scale > Expected(k) Then Expected(k) = .Scale

                            If d.NumFreqs > 0 Then
                                k = d.NumNXVars + 2
                                Totals(k) += .Gamma
                                If .Gamma < Observed(k) Then Observed(k) = .Gamma
                                If .Gamma > Expected(k) Then Expected(k) = .Gamma
                            End If

                            If d.NumTVars > 0 Then
                                k = d.NumNXVars + 3
                                Totals(k) += .Weight * .Gamma
                                If .Weight < Observed(k) Then Observed(k) = .Weight
                                If .Weight > Expected(k) Then Expected(k) = .Weight
                            End If
                        End If
                    End With
                End If
            End If
        Next CurRow

        ProgressReporter.DoEvents()

        ' Stops if no row was kept or the total exposure is not positive. Any counted row has a
        ' positive Weight, so this also keeps SumT above zero for the division below.
        If d.NumRows.Total <= 0 Or d.SumWeights <= 0 Then
            d.FormError = StringTable.GetString(949624)
            Exit Sub
        End If

        ' MuBar is the weighted rate of Y per unit of offset. For rows with Y=2, t=1 and Y=4, t=3,
        ' each with exposure 1, it is 6/4 = 1.5.
        d.MuBar = d.SumY / d.SumT
        ' LogLike0 is the Poisson log-likelihood of the intercept-only model, sum of w(y ln(MuBar
        ' t) − MuBar t − ln y!). LogLikeMax is the saturated model's, where each fitted mean
        ' equals y.
        d.LogLike0 = d.SumYLnT + Math.Log(Math.Abs(d.MuBar)) * d.SumY - d.MuBar * d.SumT - d.SumLogGammaY1
        d.LogLikeMax = d.SumYLnY - d.SumY - d.SumLogGammaY1

        ReDim Preserve _observations(d.NumRows.Total)

        'Set up the categories of the categorical variables
        If d.NumCXVars > 0 Then
            ' Sorting orders the distinct values and places the reference level. CIS then maps
            ' each raw id to its sorted position, and the loop over rows below applies that
            ' mapping.
            For m = 1 To d.NumCXVars
                i = m + d.NumNXVars
                ColumnWriter.SortCategories(d.Model.Cat(m).NumC, d.Model.Cat(m).C, d.Model.Vars(i).RefFlag, d.Model.Vars(i).Ref, d.Model.Cat(m).CI, d.Model.Cat(m).CIS)
                ColumnWriter.TabulateCategories(d.Model.Cat(m).NumC, d.Model.Cat(m).C, d.Model.Cat(m).CI, d.Model.Cat(m).CIS, d.Model.Vars(i).Var)
                d.Model.Vars(i).NumLevels = d.Model.Cat(m).NumC
            Next m
            For k = 1 To d.NumRows.Total
                With _observations(k)
                    For j = 1 To d.NumCXVars
                        .Ids(j) = d.Model.Cat(j).CIS(.Ids(j))
                    Next j
                End With
            Next k
            ModelBuilder2.SetCategoryCoding(1, d.NumNXVars, d.NumCXVars, d.YPos, _categoryType, d.Model)
        End If

        ' Category coding and term building report problems through Model.FormError, which is
        ' copied to d so that callers check a single field.
        If Len(d.Model.FormError) > 0 Then
            d.FormError = d.Model.FormError
            Exit Sub
        End If

        LogLinearModelHelpers.BuildTerms(d.Model)
        If Len(d.Model.FormError) > 0 Then
            d.FormError = d.Model.FormError
            Exit Sub
        End If

        ModelBuilder2.BuildContrasts(d.NumNXVars, d.NumCXVars, d.Model)
        d.NX = d.Model.NumXs

        ComputeDesignRows(d, _observations)

        e.NumActiveXs = d.Model.NumXs
        e.SumLogFactorialY = d.SumLogGammaY1
        ' IXD starts as the identity, so every model column begins as active.
        ReDim e.IXD(e.NumActiveXs)
        For i = 1 To e.NumActiveXs
            e.IXD(i) = i
        Next i

        If Len(d.FormError) > 0 Then Exit Sub

    End Sub

#End Region

#Region " ComputeDesignRows "

    ''' <summary>
    ''' For each kept row, computes one design value per active term in Targets and accumulates the
    ''' row count and total exposure.
    ''' </summary>
    Private Sub ComputeDesignRows(ByRef d As GeoRegSumType, ByRef e() As ObservationRow)

        ' Builds the design matrix values for each row

        If d.Model.NumXs = 0 Then Exit Sub
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim Col As Integer
        Dim u As Double
        For m = 1 To d.NumRows.Total
            With e(m)
                ReDim .Targets(d.Model.NumXs)
                d.Nrows += 1    'no missing values for Y or X's
                d.Nobs += .Gamma
                'Compute design values
                Col = 0   'column of design matrix
                ' Inactive terms are skipped, so Col numbers only the active terms and Targets may
                ' be left partly unused.
                For i = 1 To d.Model.NumXs
                    With d.Model.df(i)
                        If .Active = 1 Then
                            Col += 1
                            ' A term with no variables is the intercept column, which is always 1.
                            If .NumVars = 0 Then
                                e(m).Targets(Col) = 1.0#   'Treat intercept separately
                            Else
                                For j = 1 To .NumVars
                                    k = .VarId(j)   'This is the model variable
                                    ' A variable with at most one level is numeric and uses its
                                    ' stored value. Otherwise the value comes from the contrast
                                    ' coding for the term's level at the row's category. For
                                    ' example, numeric x=3 interacted with a contrast value of −1
                                    ' gives a Target of −3.
                                    If d.Model.Vars(k).NumLevels <= 1 Then
                                        If j = 1 Then
                                            u = e(m).Values(k + d.Model.Intercept)
                                        Else
                                            u *= e(m).Values(k + d.Model.Intercept)
                                        End If
                                    Else
                                        ' Categorical variables follow the numeric ones, so
                                        ' subtracting NumNXVars gives the index into Ids.
                                        Dim x As Double = d.Model.Vars(k).Contrast(.Lvl(j), e(m).Ids(k - d.NumNXVars))
                                        If j = 1 Then
                                            u = x
                                        Else
                                            u *= x
                                        End If
                                    End If
                                Next j
                                e(m).Targets(Col) = u
                            End If
                        End If
                    End With
                Next i
            End With
        Next m

    End Sub

#End Region

#Region " RunFit "

    ''' <summary>
    ''' Sets up the fit state and runs Newton-Raphson over _observations. The iteration count and
    ''' log-likelihood are copied back only when no error is reported.
    ''' </summary>
    Private Sub RunFit(ByRef d As GeoRegSumType, ByRef e As GeoSubModelType)

        'Initialize values
        ReDim d.Status(d.Model.NumXs)
        'Set GeoSubModelType
        e.NumActiveXs = 1

        'Fit full model
        Call FitNewtonRaphson(d, e, _observations, _panelForm)
        If Len(d.FormError) > 0 Then Exit Sub

        d.Iterations = e.Iterations
        d.LogLike = e.LogLike


    End Sub

#End Region

#End Region

End Class
End Namespace
