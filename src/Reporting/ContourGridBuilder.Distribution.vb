' Builds the sums needed for a linear fit from a stream of records and then solves for
' coefficients and an intercept. ComputeDistribution makes one pass over the records, keeping
' running means in InterpolatedValues and a packed matrix of deviation cross-products, and copies
' that matrix into CovarianceMatrix with the target in slot DotSize. EliminateColumn pivots
' CovarianceMatrix on one column and toggles that column's FlagValues entry. SolveSystem turns
' MatrixValues into the coefficients and the intercept. Only variables whose ZoneIndices entry is
' above -1 take part in pivoting and solving.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    Private Sub ComputeDistribution()

        ' Rows and Columns locate the target's diagonal entry, which is read at the end as
        ' SmoothFactor; Priority and Selected give the bounds used to size the packed matrices.
        MatrixPrinter.MapToBlockIndex(DotSize, DotSize, Rows, Columns)
        MatrixPrinter.MapToBlockIndexChecked(DotSize, DotSize, Priority, Selected)

        ReDim StandardErrors(DotSize)
        ReDim TransformMatrix(Priority, Selected)
        ReDim InterpolatedValues(DotSize)
        ReDim FlagValues(DotSize)
        ReDim CovarianceMatrix(Priority, Selected)
        ReDim MatrixValues(Priority, Selected)
        ReDim BiasValues(Width)

        Weight = 0.0#

        For Locked = 1 To PaperHeight
            ' Every 1000 records the loop yields and writes the current record number to the notes
            ' box.
            If Locked Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(PanelForm.RichTextBox_Notes, StringTable.GetString(1283530) & CStr(Locked))
            End If

            Iteration = ShapeCodes(Locked)
            ' A target of -1.7E+308 marks a missing value, so that record is skipped and does not
            ' add to Weight.
            If TargetValues(Locked) <> -1.7E+308 Then
                CellWriter.ReadRecord(Iteration, Path, ValueEntries, RowValues, Visible)
                ' The target goes in the last slot, so it is accumulated like any other variable
                ' and sits in row and column DotSize.
                StandardErrors(DotSize) = TargetValues(Locked)
                If TargetValues(Locked) <> -1.7E+308 Then
                    LoadValues()
                    BuildCoefficients()
                    Weight = Weight + 1.0#

                    For Bank = 1 To DotSize
                        ScaleY = StandardErrors(Bank)
                        If Weight > 1.0# Then
                            ' The co-moment grows by (n-1)/n times the product of deviations from
                            ' the old means. For one variable with values 2 then 4, the second
                            ' record gives ScaleX=1 and DecayRate=1, adds 1*(4-2)=2, and the mean
                            ' becomes 3, matching (2-3)²+(4-3)²=2.
                            ScaleX = (ScaleY - InterpolatedValues(Bank)) / Weight
                            DecayRate = (Weight - 1.0#) * ScaleX
                            For FrameCount = Bank To DotSize
                                MatrixPrinter.MapToBlockIndex(FrameCount, Bank, ShowTitle, _colIndex)
                                ' The means used here are still the old ones, because
                                ' InterpolatedValues(Bank) is updated only after this inner loop;
                                ' only the triangle with FrameCount >= Bank is filled.
                                TransformMatrix(ShowTitle, _colIndex) = TransformMatrix(ShowTitle, _colIndex) + DecayRate * (StandardErrors(FrameCount) - InterpolatedValues(FrameCount))
                            Next
                        Else
                            ' On the first record the mean is still 0 from ReDim, so ScaleX equals
                            ' the value and the mean becomes that value.
                            ScaleX = (ScaleY - InterpolatedValues(Bank)) / Weight
                        End If
                        InterpolatedValues(Bank) = InterpolatedValues(Bank) + ScaleX
                    Next
                End If
            End If
        Next

        ProgressReporter.DoEvents()
        FrameIndex = CInt(Weight)

        For Justification = 1 To DotSize
            For Orientation = Justification To DotSize
                MatrixPrinter.MapToBlockIndex(Justification, Orientation, ShowTitle, _colIndex)
                If System.Math.Abs(TransformMatrix(ShowTitle, _colIndex)) < ReportSettings.Epsilon Then
                    TransformMatrix(ShowTitle, _colIndex) = 0.0#
                End If
                CovarianceMatrix(ShowTitle, _colIndex) = TransformMatrix(ShowTitle, _colIndex)
            Next
        Next

        ' SmoothFactor holds the target's total sum of squared deviations.
        SmoothFactor = CovarianceMatrix(Rows, Columns)

    End Sub


    Private Sub SolveSystem()

        NoteWriter.AppendText(PanelForm.RichTextBox_Notes, _messages(19))

        ReDim NormalizedValues(SortMode)
        ' Slot 0 holds the intercept and starts from the target mean.
        NormalizedValues(0) = InterpolatedValues(DotSize)

        ' Back-substitution runs from the last variable down; an active variable whose diagonal is
        ' at or below Epsilon gets coefficient 0, and its diagonal entry is zeroed.
        For Bank = SortMode To 1 Step -1
            If ZoneIndices(Bank) > -1 Then
                MatrixPrinter.MapToBlockIndex(Bank, Bank, ErrorCount, ReadyFlag)
                NormalizedValues(Bank) = 0.0#
                If MatrixValues(ErrorCount, ReadyFlag) <= ReportSettings.Epsilon Then
                    MatrixValues(ErrorCount, ReadyFlag) = 0.0#
                Else
                    MatrixPrinter.MapToBlockIndex(DotSize, Bank, ShowTitle, _colIndex)
                    NormalizedValues(Bank) = MatrixValues(ShowTitle, _colIndex) / MatrixValues(ErrorCount, ReadyFlag)
                    If Bank <> SortMode Then
                        Justification = Bank + 1
                        For Rank = Justification To SortMode
                            If ZoneIndices(Rank) > -1 Then
                                MatrixPrinter.MapToBlockIndex(Rank, Bank, DisplayMode, ToolMode)
                                NormalizedValues(Bank) = NormalizedValues(Bank) - NormalizedValues(Rank) * MatrixValues(DisplayMode, ToolMode) / MatrixValues(ErrorCount, ReadyFlag)
                            End If
                        Next
                    End If
                End If
            End If
        Next

        ProgressReporter.DoEvents()

        ' Each active coefficient is taken from the target row of MatrixValues, and coefficient
        ' times mean is subtracted from the intercept, giving mean(y) minus the sum of b·mean(x).
        For Bank = 1 To SortMode
            If ZoneIndices(Bank) > -1 Then
                MatrixPrinter.MapToBlockIndex(DotSize, Bank, DisplayMode, ToolMode)
                NormalizedValues(Bank) = MatrixValues(DisplayMode, ToolMode)
                NormalizedValues(0) = NormalizedValues(0) - NormalizedValues(Bank) * InterpolatedValues(Bank)
            End If
        Next

    End Sub


    Private Sub EliminateColumn()

        MatrixPrinter.MapToBlockIndex(Scheme, Scheme, MinCount, MaxIterations)
        DefaultValue = CovarianceMatrix(MinCount, MaxIterations)

        ' A pivot below Epsilon leaves the matrix unchanged and sets DataFormat to a message
        ' instead.
        If DefaultValue < ReportSettings.Epsilon Then
            DataFormat = _messages(30)
            Exit Sub
        End If

        ' The pivot entry is also divided here, but it is overwritten with 1/pivot at the end.
        For Bank = 1 To DotSize
            If ZoneIndices(Bank) > -1 Then
                MatrixPrinter.MapToBlockIndex(Bank, Scheme, Padding, Stride)
                CovarianceMatrix(Padding, Stride) = CovarianceMatrix(Padding, Stride) / DefaultValue
            End If
        Next

        For Bank = 1 To DotSize
            If ZoneIndices(Bank) > -1 AndAlso Bank <> Scheme Then
                MatrixPrinter.MapToBlockIndex(Bank, Scheme, Padding, Stride)
                WidthRatio = CovarianceMatrix(Padding, Stride)
                ' The sign depends on whether the two columns share a FlagValues state and which
                ' index is smaller, because only one triangle is stored.
                If FlagValues(Scheme) <> FlagValues(Bank) AndAlso Scheme < Bank Then
                    WidthRatio = -WidthRatio
                End If
                ' HeightRatio restores the unscaled element, so the update is a_ij -
                ' a_ik*a_kj/a_kk. With pivot 4, a_ik=2 and a_kj=6, the scaled values are 0.5 and
                ' 1.5, HeightRatio is 2, and 3 (=2*6/4) is subtracted.
                HeightRatio = DefaultValue * WidthRatio

                For Rank = Bank To DotSize
                    If ZoneIndices(Rank) > -1 Then
                        MatrixPrinter.MapToBlockIndex(Bank, Rank, ShowTitle, _colIndex)
                        If Rank <> Scheme Then
                            MatrixPrinter.MapToBlockIndex(Rank, Scheme, PageCount, PageIndex)
                            Bias = CovarianceMatrix(PageCount, PageIndex)
                            If FlagValues(Scheme) <> FlagValues(Rank) AndAlso Rank < Scheme Then
                                Bias = -Bias
                            End If
                            CovarianceMatrix(ShowTitle, _colIndex) = CovarianceMatrix(ShowTitle, _colIndex) - HeightRatio * Bias
                        End If
                    End If
                Next

                If Bank < Scheme Then
                    CovarianceMatrix(Padding, Stride) = -CovarianceMatrix(Padding, Stride)
                End If
            End If
        Next

        CovarianceMatrix(MinCount, MaxIterations) = 1.0# / DefaultValue

        ' The flag alternates on each pivot of this column, and the sign rules above read it on
        ' later calls.
        If FlagValues(Scheme) = 0 Then
            FlagValues(Scheme) = 1
        Else
            FlagValues(Scheme) = 0
        End If

    End Sub


End Class
End Namespace
