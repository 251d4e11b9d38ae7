' FitFullModel scans the output rows and keeps each row that the filter allows and that has no
' missing predictor value, storing it packed in GridRecords with its design values, category ids,
' frequency, exposure and response. While it scans, it adds up frequency-weighted totals, and for
' each column it tracks a minimum, a maximum and a weighted total. After the scan it derives a
' rate and two summary quantities. It then recodes category ids, builds the model terms and
' contrast matrices, calls ModelFitter.Compute, and marks every X column active. A failure sets
' Data.Model to a message and returns early, so callers must check Data.Model.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    ' Setup the run.
    Private Sub FitFullModel()
        ' Compute N, Sums, and Sums of Squares

        ' Initialize Sums
        Label = ""
        ' Slots 1 to Rounds hold the X variables, Rounds+1 the response, Rounds+2 the frequency
        ' and Rounds+3 the exposure; slot 0 is unused.
        ReDim XValues(Data.Rounds + 3)
        ReDim YValues(Data.Rounds + 3)
        ReDim ResponseValues(Data.Rounds + 3)

        ' YValues starts near the largest Double as a running minimum, and ResponseValues starts
        ' at its negative as a running maximum; a column that no row updates keeps these seeds.
        For ColumnIndex = 1 To Data.Rounds + 3
            YValues(ColumnIndex) = 1.7E+308
            ResponseValues(ColumnIndex) = -1.7E+308
        Next ColumnIndex
        Data.SumFreq = 0
        ' Extras receives one row's values, indexed by variable number.
        ReDim Extras(ObservationCount)

        ' OrderIndices maps each outcome position to its variable number so the matching value can
        ' be read from Extras.
        ReDim OrderIndices(Data.Outcomes)
        For ColumnIndex = 1 To Data.Outcomes
            OrderIndices(ColumnIndex) = Data.ModelType.Vars(ColumnIndex).Var.VarNo
        Next ColumnIndex


        ' Allocate categorical variable
        ReDim Data.ModelType.Cat(Data.Rows)
        Data.CountType.Total = 0
        ' There is one slot per output row; after the scan the array is trimmed to the number of
        ' accepted rows.
        ReDim GridRecords(OutputWidth)


        Data.SumFreq = 0.0#
        Data.Kappa = 0
        Data.SumY = 0.0# : Data.SumExposure = 0.0# : Data.SumLnGammaY = 0.0# : Data.SumYLnY = 0.0# : Data.SumYLnExposure = 0.0#

        ' Cycle through all the data
        For RowIndex = 1 To OutputWidth
            ' Only every 20th row (20, 40, ...) yields to the UI and appends a progress note,
            ' which keeps the cost of the loop low.
            If (RowIndex Mod 20) = 0 Then
                ProgressReporter.DoEvents()
                With MainPanel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(920181) & RowIndex)
                End With
            End If

            ' Process this row?
            If FilterEngine.IsRowAllowed(RowIndex) Then

                ' Put the data from this row into the X() and JResp() array
                CellWriter.ReadRecord(RowIndex, Data.Outcomes, ValueList, Extras, GridLines)

                ' Check for missing value
                Revision = 0
                ' A numeric value equal to the -1.7E+308 sentinel or an empty string in any of the
                ' first NumXVars predictors sets Revision to 1, and the row is dropped.
                If GridLines > 0 Then
                    For ColumnIndex = 1 To Data.ModelType.NumXVars
                        If IsNumeric(Extras(OrderIndices(ColumnIndex))) Then
                            If Extras(OrderIndices(ColumnIndex)) = -1.7E+308 Then
                                Revision = 1 : Exit For
                            End If
                        ElseIf Extras(OrderIndices(ColumnIndex)) = "" Then
                            Revision = 1 : Exit For
                        End If
                    Next ColumnIndex
                End If
                If Revision = 0 Then
                    ' Add this row to the list
                    Data.CountType.Total = Data.CountType.Total + 1
                    ' The running count is used as the index, so accepted rows fill slots 1, 2, 3
                    ' and so on in row order.
                    With GridRecords(Data.CountType.Total)
                        .Index = RowIndex
                        ' Values2 holds the intercept column first when present; for example, with
                        ' Intercept 1 and Rounds 3, the X values land in slots 2 to 4.
                        ReDim .Values2(Data.Rounds + Data.ModelType.Intercept)
                        ReDim .Ids(Data.Rows)


                        If Data.ModelType.Intercept Then .Values2(1) = 1

                        '   Put X Variables
                        If Data.Rounds > 0 Then
                            For ColumnIndex = 1 To Data.Rounds
                                ColumnWidth = ColumnIndex + Data.ModelType.Intercept
                                .Values2(ColumnWidth) = Extras(OrderIndices(ColumnIndex))
                            Next ColumnIndex
                        End If

                        '   Put Categorical Variables
                        If Data.Rows > 0 Then
                            For SubsetSize = 1 To Data.Rows
                                SelectedIndex = SubsetSize + Data.Rounds
                                ' The Ids slot set here holds a position in the unsorted category
                                ' list C; it is translated through CIS after the scan.
                                Call LogLinearModelHelpers.AddUniqueObject(Extras(Data.ModelType.Vars(SelectedIndex).Var.VarNo), Data.ModelType.Vars(SelectedIndex).Var.DataType, Data.ModelType.Cat(SubsetSize).NumC, Data.ModelType.Cat(SubsetSize).C, GridRecords(Data.CountType.Total).Ids(SubsetSize))
                            Next SubsetSize
                        End If

                        '   Set other values to default
                        .Rank = 0
                        ' A non-positive frequency sets Rank to 1 and Gamma to 0, so the record is
                        ' kept but left out of every sum below.
                        If Data.Samples > 0 Then
                            .Gamma = Extras(Data.Samples)
                            If .Gamma <= 0.0# Then .Rank = 1 : .Gamma = 0.0#
                        Else
                            .Gamma = 1.0#
                        End If

                        .Steps = 0
                        ' A non-positive exposure sets Steps to 1 and replaces the exposure with
                        ' 1.0, so the row still counts, as if its exposure were 1.
                        If Data.Stage > 0 Then
                            .Weight = Extras(Data.Cohort)
                            If .Weight <= 0.0# Then .Steps = 1 : .Weight = 1.0#
                        Else
                            .Weight = 1.0#
                        End If

                        .Scale = Extras(Data.Timeout)
                        ' Because this is a single-line If, both assignments after Else run only
                        ' for a non-negative response; Shrinkage is then ln Γ(y+1) = ln(y!), so y
                        ' = 3 gives ln 6.
                        If .Scale < 0.0# Then .Flags = 1 : .Scale = -1.7E+308 Else .Flags = 0 : .Shrinkage = MathHelper.LogGamma(.Scale + 1.0#)
                        ' Only rows with a positive frequency and a valid response reach the sums;
                        ' Kappa counts those rows.
                        If .Rank = 0 And .Flags = 0 Then
                            '   Add to sums
                            Data.Kappa = Data.Kappa + 1
                            Data.SumFreq = Data.SumFreq + .Gamma
                            Data.SumLnGammaY = Data.SumLnGammaY + .Shrinkage * .Gamma
                            ' A response of zero is skipped: its y·ln y term is zero, and
                            ' Math.Log(0) would give negative infinity.
                            If .Scale > 0.0# Then Data.SumYLnY = Data.SumYLnY + .Scale * Math.Log(.Scale) * .Gamma
                            Data.SumExposure = Data.SumExposure + .Weight * .Gamma
                            Data.SumYLnExposure = Data.SumYLnExposure + .Scale * Math.Log(.Weight) * .Gamma
                            Data.SumY = Data.SumY + .Scale * .Gamma
                            For ColumnIndex = 1 To Data.Rounds
                                ' This unqualified Scale is a member of the class, not the
                                ' record's .Scale, and it holds the X value read through
                                ' ValueList.
                                Scale = Extras(ValueList(ColumnIndex).VarNo)
                                If Scale < YValues(ColumnIndex) Then YValues(ColumnIndex) = Scale
                                If Scale > ResponseValues(ColumnIndex) Then ResponseValues(ColumnIndex) = Scale
                                XValues(ColumnIndex) = XValues(ColumnIndex) + Scale * .Gamma
                            Next ColumnIndex
                            ColumnWidth = Data.Rounds + 1
                            XValues(ColumnWidth) = XValues(ColumnWidth) + .Scale * .Gamma
                            If .Scale < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Scale
                            If .Scale > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Scale
                            ' The frequency column gets its own statistics in slot Rounds+2 only
                            ' when Repeats is positive.
                            If Data.Repeats > 0 Then
                                ColumnWidth = Data.Rounds + 2
                                XValues(ColumnWidth) = XValues(ColumnWidth) + .Gamma
                                If .Gamma < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Gamma
                                If .Gamma > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Gamma
                            End If
                            If Data.Stage > 0 Then
                                ColumnWidth = Data.Rounds + 3
                                XValues(ColumnWidth) = XValues(ColumnWidth) + .Weight * .Gamma
                                If .Weight < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Weight
                                If .Weight > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Weight
                            End If
                        End If
                    End With
                End If
            End If
        Next RowIndex
        ProgressReporter.DoEvents()

        ' Check for no rows
        If Data.CountType.Total <= 0 Or Data.SumFreq <= 0.0# Then
            ' This runs before the divisions below, so no accepted rows or a zero total frequency
            ' yields a message instead of a division by zero.
            Data.Model = StringTable.GetString(949624)
            Exit Sub
        End If

        ' Calc Final Values
        Data.Ratio = Data.SumY / Data.SumExposure
        ' Ratio is the overall rate; for example, SumY 10 over SumExposure 5 gives 2, and this
        ' line then adds 10·ln 2 − 2·5 to SumYLnExposure − SumLnGammaY, which is the form of a
        ' Poisson log-likelihood with one constant rate.
        Data.Variance = Data.SumYLnExposure + Math.Log(Math.Abs(Data.Ratio)) * Data.SumY - Data.Ratio * Data.SumExposure - Data.SumLnGammaY
        ' This has the form of the Poisson log-likelihood when each fitted value equals its own
        ' response.
        Data.Sigma = Data.SumYLnY - Data.SumY - Data.SumLnGammaY

        ' Keep only the rows in use
        ReDim Preserve GridRecords(Data.CountType.Total)


        '   Process the categorical labeling
        If Data.Rows > 0 Then
            For ColumnIndex = 1 To Data.Rows
                ' Categorical variables follow the Rounds X variables in Vars, so category k is
                ' Vars(Rounds + k).
                DrawCount = ColumnIndex + Data.Rounds
                Call ColumnWriter.OrderCategories(Data.ModelType.Cat(ColumnIndex).NumC, Data.ModelType.Cat(ColumnIndex).C, Data.ModelType.Vars(DrawCount).RefFlag, Data.ModelType.Vars(DrawCount).Ref, Data.ModelType.Cat(ColumnIndex).CI, Data.ModelType.Cat(ColumnIndex).CIS)
                Call ColumnWriter.TabulateCategories(Data.ModelType.Cat(ColumnIndex).NumC, Data.ModelType.Cat(ColumnIndex).C, Data.ModelType.Cat(ColumnIndex).CI, Data.ModelType.Cat(ColumnIndex).CIS, Data.ModelType.Vars(DrawCount).Var)
                Data.ModelType.Vars(DrawCount).NumLevels = Data.ModelType.Cat(ColumnIndex).NumC
            Next ColumnIndex

            ' Add cat variables to IC
            For MaxDepth = 1 To Data.CountType.Total
                With GridRecords(MaxDepth)
                    For ColumnIndex = 1 To Data.Rows
                        ' This must follow OrderCategories, which fills CIS, so that each stored
                        ' id is replaced by its position in the ordered category list.
                        .Ids(ColumnIndex) = Data.ModelType.Cat(ColumnIndex).CIS(.Ids(ColumnIndex))
                    Next ColumnIndex
                End With
            Next MaxDepth

            ' Now please make the design matrix, and delete unwanted vars!
            Call RegressionSolver.SetCategoryLevels(1, Data.Rounds, Data.Rows, Data.CodingType, _
                                                    CategoryKind, Data.ModelType)
        End If

        ' Get ready for regression
        If Len(Data.ModelType.FormError) > 0 Then
            ' The category coding step can report a formula problem; stopping here keeps term
            ' building from running on a bad specification.
            Data.Model = Data.ModelType.FormError
            Exit Sub
        End If

        ' Setup XTX and XTY
        LogLinearModelHelpers.BuildTerms(Data.ModelType)
        If Len(Data.ModelType.FormError) > 0 Then
            Data.Model = Data.ModelType.FormError
            Exit Sub
        End If
        ' Contrast matrices are built only after BuildTerms has succeeded, because they use the
        ' terms it creates.
        ModelUtilities2.BuildContrastMatrices(Data.Rounds, Data.Rows, Data.ModelType)

        ' Set X var info for ANOVA T table,  NumX is now number of Xvars including Intercept
        Data.NumXs = Data.ModelType.NumXs

        ' Perfect MultiCollinearity Removed in Compute subroutine
        ModelFitter.Compute(Data, GridRecords)

        '   SET ACTIVE VARIABLES TO ALL XS
        _subModel.NumActiveXs = Data.ModelType.NumXs
        ' ActiveIndex starts as the identity map 1..NumXs, which means no column is removed from
        ' the sub-model; slot 0 is unused.
        ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)
        For ColumnIndex = 1 To _subModel.NumActiveXs
            _subModel.ActiveIndex(ColumnIndex) = ColumnIndex
        Next ColumnIndex

        ' Check for error
        If Len(Data.Model) > 0 Then Exit Sub
    End Sub

End Class
End Namespace
