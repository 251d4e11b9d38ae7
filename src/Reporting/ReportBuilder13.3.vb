Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    ' Setup the run.
    Private Sub FitModel2()
        ' Compute N, Sums, and Sums of Squares

        ' Initialize Sums
        Label = ""
        ReDim XValues(Data.NumContinuous + 3)
        ReDim YValues(Data.NumContinuous + 3)
        ReDim ResponseValues(Data.NumContinuous + 3)

        ' Slots 1..NumContinuous hold the predictors, NumContinuous+1 the count, +2 the weight and
        ' +3 the exposure. Minimums start at the largest double and maximums at the most negative,
        ' so the first used row sets both.
        For ColumnIndex = 1 To Data.NumContinuous + 3
            YValues(ColumnIndex) = 1.7E+308
            ResponseValues(ColumnIndex) = -1.7E+308
        Next ColumnIndex
        Data.SumW = 0
        ReDim Extras(ObservationCount)

        ReDim OrderIndices(Data.NumVariables)
        For ColumnIndex = 1 To Data.NumVariables
            OrderIndices(ColumnIndex) = Data.Model.Vars(ColumnIndex).Var.VarNo
        Next ColumnIndex


        ' Allocate categorical variable
        ReDim Data.Model.Cat(Data.NumCategorical)
        Data.Counts.Total = 0
        ReDim GridRecords(OutputWidth)


        Data.SumW = 0.0#
        Data.NumUsed = 0

        ' Cycle through all the data
        For RowIndex = 1 To OutputWidth
            ' Every 20 rows the loop yields to the UI and appends the row number to the notes.
            If (RowIndex Mod 20) = 0 Then
                ProgressReporter.DoEvents2()
                With MainPanel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(920181) & RowIndex)
                End With
            End If

            ' Process this row?
            If FilterEngine.IsRowAllowed(RowIndex) Then

                ' Put the data from this row into the X() and JResp() array
                CellWriter.ReadRecord(RowIndex, Data.NumVariables, ValueList, Extras, GridLines)

                ' Check for missing value
                Revision = 0
                If GridLines > 0 Then
                    For ColumnIndex = 1 To Data.Model.NumXVars
                        If IsNumeric(Extras(OrderIndices(ColumnIndex))) Then
                            ' A numeric value of -1.7E+308 marks a missing cell, and an empty
                            ' string marks a missing text cell. Either one drops the whole row.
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
                    Data.Counts.Total = Data.Counts.Total + 1
                    ' Total is incremented first, so kept rows are stored from index 1 with no
                    ' gaps.
                    With GridRecords(Data.Counts.Total)
                        .Index = RowIndex
                        ReDim .Values2(Data.NumContinuous + Data.Model.Intercept)
                        ReDim .Ids(Data.NumCategorical)


                        ' Intercept also serves as the column offset, so predictors start at slot
                        ' 2 when the constant occupies slot 1.
                        If Data.Model.Intercept Then .Values2(1) = 1

                        '   Put X Variables
                        If Data.NumContinuous > 0 Then
                            For ColumnIndex = 1 To Data.NumContinuous
                                ColumnWidth = ColumnIndex + Data.Model.Intercept
                                .Values2(ColumnWidth) = Extras(OrderIndices(ColumnIndex))
                            Next ColumnIndex
                        End If

                        '   Put Categorical Variables
                        If Data.NumCategorical > 0 Then
                            For SubsetSize = 1 To Data.NumCategorical
                                SelectedIndex = SubsetSize + Data.NumContinuous
                                Call LogLinearModelHelpers.AddUniqueObject(Extras(Data.Model.Vars(SelectedIndex).Var.VarNo), Data.Model.Vars(SelectedIndex).Var.DataType, Data.Model.Cat(SubsetSize).NumC, Data.Model.Cat(SubsetSize).C, GridRecords(Data.Counts.Total).Ids(SubsetSize))
                            Next SubsetSize
                        End If

                        '   Set other values to default
                        .Rank = 0
                        If Data.WeightVar > 0 Then
                            .Gamma = Extras(Data.WeightVar)
                            ' A row with a non-positive weight is still stored, but Rank=1 keeps
                            ' it out of the sums.
                            If .Gamma <= 0.0# Then .Rank = 1 : .Gamma = 0.0#
                        Else
                            .Gamma = 1.0#
                        End If

                        .Steps = 0
                        If Data.ExposureFlag > 0 Then
                            .Weight = Extras(Data.ExposureVar)
                            ' A non-positive exposure is replaced by 1, so its log is 0. Steps
                            ' does not gate the sums, so the row is still counted.
                            If .Weight <= 0.0# Then .Steps = 1 : .Weight = 1.0#
                        Else
                            .Weight = 1.0#
                        End If

                        .Scale = Extras(Data.ResponseVar)
                        ' A negative count is flagged and set to the missing marker. Otherwise
                        ' Shrinkage is ln(y!), e.g. y=3 gives LogGamma(4)=ln 6≈1.792.
                        If .Scale < 0.0# Then .Flags = 1 : .Scale = -1.7E+308 Else .Flags = 0 : .Shrinkage = MathHelper.LogGamma(.Scale + 1.0#)
                        If .Rank = 0 And .Flags = 0 Then
                            '   Add to sums
                            Data.NumUsed = Data.NumUsed + 1
                            Data.SumW = Data.SumW + .Gamma
                            Data.SumLogGammaY = Data.SumLogGammaY + .Shrinkage * .Gamma
                            ' A zero count is skipped because y·log y tends to 0 and Math.Log(0)
                            ' is not finite.
                            If .Scale > 0.0# Then Data.SumYLogY = Data.SumYLogY + .Scale * Math.Log(.Scale) * .Gamma
                            Data.SumExposure = Data.SumExposure + .Weight * .Gamma
                            Data.SumYLogExposure = Data.SumYLogExposure + .Scale * Math.Log(.Weight) * .Gamma
                            Data.SumY = Data.SumY + .Scale * .Gamma
                            For ColumnIndex = 1 To Data.NumContinuous
                                Scale = Extras(ValueList(ColumnIndex).VarNo)
                                If Scale < YValues(ColumnIndex) Then YValues(ColumnIndex) = Scale
                                If Scale > ResponseValues(ColumnIndex) Then ResponseValues(ColumnIndex) = Scale
                                XValues(ColumnIndex) = XValues(ColumnIndex) + Scale * .Gamma
                            Next ColumnIndex
                            ColumnWidth = Data.NumContinuous + 1
                            XValues(ColumnWidth) = XValues(ColumnWidth) + .Scale * .Gamma
                            If .Scale < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Scale
                            If .Scale > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Scale
                            ' The weight and exposure ranges are tracked only when those columns
                            ' are in use. Otherwise slots +2 and +3 keep their initial extremes.
                            If Data.WeightColumn > 0 Then
                                ColumnWidth = Data.NumContinuous + 2
                                XValues(ColumnWidth) = XValues(ColumnWidth) + .Gamma
                                If .Gamma < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Gamma
                                If .Gamma > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Gamma
                            End If
                            If Data.ExposureColumn > 0 Then
                                ColumnWidth = Data.NumContinuous + 3
                                XValues(ColumnWidth) = XValues(ColumnWidth) + .Weight * .Gamma
                                If .Weight < YValues(ColumnWidth) Then YValues(ColumnWidth) = .Weight
                                If .Weight > ResponseValues(ColumnWidth) Then ResponseValues(ColumnWidth) = .Weight
                            End If
                        End If
                    End With
                End If
            End If
        Next RowIndex
        ProgressReporter.DoEvents2()

        ' Check for no rows
        If Data.Counts.Total <= 0 Or Data.SumW <= 0.0# Then
            Data.ErrorMessage = StringTable.GetString(949624)
            Exit Sub
        End If

        ' Calc Final Values
        Data.Rate = Data.SumY / Data.SumExposure
        ' Sum of w·[y·ln e + y·ln λ − λ·e − ln y!] with λ = Rate.
        Data.NullLogLikelihood = Data.SumYLogExposure + Math.Log(Math.Abs(Data.Rate)) * Data.SumY - Data.Rate * Data.SumExposure - Data.SumLogGammaY
        ' In the saturated model each mean equals its own count, so the sum is w·[y·ln y − y − ln
        ' y!].
        Data.SaturatedLogLikelihood = Data.SumYLogY - Data.SumY - Data.SumLogGammaY

        ' Keep only the rows in use
        ReDim Preserve GridRecords(Data.Counts.Total)


        '   Process the categorical labeling
        If Data.NumCategorical > 0 Then
            For ColumnIndex = 1 To Data.NumCategorical
                DrawCount = ColumnIndex + Data.NumContinuous
                Call ColumnWriter.OrderCategories(Data.Model.Cat(ColumnIndex).NumC, Data.Model.Cat(ColumnIndex).C, Data.Model.Vars(DrawCount).RefFlag, Data.Model.Vars(DrawCount).Ref, Data.Model.Cat(ColumnIndex).CI, Data.Model.Cat(ColumnIndex).CIS)
                Call ColumnWriter.TabulateCategories(Data.Model.Cat(ColumnIndex).NumC, Data.Model.Cat(ColumnIndex).C, Data.Model.Cat(ColumnIndex).CI, Data.Model.Cat(ColumnIndex).CIS, Data.Model.Vars(DrawCount).Var)
                Data.Model.Vars(DrawCount).NumLevels = Data.Model.Cat(ColumnIndex).NumC
            Next ColumnIndex

            ' Add cat variables to IC
            For MaxDepth = 1 To Data.Counts.Total
                With GridRecords(MaxDepth)
                    For ColumnIndex = 1 To Data.NumCategorical
                        ' Ids hold the index assigned by AddUniqueObject. They are remapped
                        ' through CIS, which the OrderCategories loop above built, so this step
                        ' must follow that loop.
                        .Ids(ColumnIndex) = Data.Model.Cat(ColumnIndex).CIS(.Ids(ColumnIndex))
                    Next ColumnIndex
                End With
            Next MaxDepth

            ' Now please make the design matrix, and delete unwanted vars!
            Call RegressionSolver.SetCategoryLevels(1, Data.NumContinuous, Data.NumCategorical, Data.ModelOrder, _
                                                    CategoryKind, Data.Model)
        End If

        ' Get ready for regression
        If Len(Data.Model.FormError) > 0 Then
            Data.ErrorMessage = Data.Model.FormError
            Exit Sub
        End If

        ' Setup XTX and XTY
        LogLinearModelHelpers.BuildTerms(Data.Model)
        ' BuildTerms can set FormError, so the error is checked again before building the contrast
        ' matrices.
        If Len(Data.Model.FormError) > 0 Then
            Data.ErrorMessage = Data.Model.FormError
            Exit Sub
        End If
        ModelUtilities2.BuildContrastMatrices(Data.NumContinuous, Data.NumCategorical, Data.Model)

        ' Set X var info for ANOVA T table,  NumX is now number of Xvars including Intercept
        Data.NumXTotal = Data.Model.NumXs

        ' Perfect MultiCollinearity Removed in Compute subroutine
        ModelFitter.Compute(Data, GridRecords)

        '   SET ACTIVE VARIABLES TO ALL XS
        _subModel.NumActiveXs = Data.Model.NumXs
        ' The active set lists every X column 1..NumXs in order.
        ReDim _subModel.ActiveIndex(_subModel.NumActiveXs)
        For ColumnIndex = 1 To _subModel.NumActiveXs
            _subModel.ActiveIndex(ColumnIndex) = ColumnIndex
        Next ColumnIndex

        ' Check for error
        If Len(Data.ErrorMessage) > 0 Then Exit Sub
    End Sub

End Class
End Namespace
