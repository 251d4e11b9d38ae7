' Fits a linear model to the selected records. Each record becomes a row of covariate values,
' coded columns for each active term and the response value, and the code accumulates column means
' and centered cross-products in packed triangular storage. Sweeping those cross-products gives a
' residual sum of squares in the response diagonal element. Covariates go first, then each term's
' block of columns, and each item's contribution is the change in that element when it is removed
' again from the full fit. When Iterations exceeds 1, terms flagged by the marker string are
' instead scored from cell means and reduced by every earlier term whose letters they contain,
' ending with error degrees of freedom and Fraction. All state lives in shared class fields, and
' the second record pass needs the means produced by the first.
Namespace Reporting
    Partial Friend NotInheritable Class ChartLayout

        Private Sub RunAnalysis()
            Dim cellCounts() As Integer
            Dim multipliers() As Integer
            Dim levelSizes() As Integer

            ' Writes a start note to the notes panel, using text from the string table.
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(895840))
            Increment = 0
            ' Partners keeps each term's activity flag as it stood before marker-labelled terms
            ' are switched off below, so the later block can find those terms again; index Repeats
            ' is the residual slot.
            ReDim Partners(Repeats)
            For [End] = 1 To _options.TermCount
                Partners([End]) = IsActive([End])
                If IsActive([End]) = 1 Then
                    ' A term whose letter label contains the marker string is left out of the
                    ' sweep but stays flagged in Partners; only terms still active add their
                    ' column count to Increment.
                    If InStr(LabelTable([End], 0), StringTable.GetString(37189)) > 0 Then
                        IsActive([End]) = 0
                    Else
                        Increment = Increment + SizeByFactor([End])
                    End If
                End If
            Next
            ProgressReporter.DoEvents()
            ' The Repeats slot is never swept but counts as present, so the later block processes
            ' it.
            IsActive(Repeats) = 0
            Partners(Repeats) = 1
            ' Columns are one per covariate, one per coded column of each active term, and a final
            ' one for the response; e.g. 2 covariates and terms with 2 and 1 columns give Row = 1
            ' + 3 + 2 = 6.
            Row = 1 + Increment + _options.CovariateCount
            ApplySegmentLabels()
            ProgressReporter.DoEvents()
            ReDim Basis(Row)
            ' Above 2000 columns the sub stores a message and returns with no results, so the
            ' caller must check _errorMessage.
            If Row > 2000 Then
                _errorMessage = Names(66)
                Exit Sub
            End If
            ' Total and Baseline locate the (Row, Row) element, the response's own cross-product,
            ' from which every later sum of squares is read; Stride and Order size the packed
            ' arrays.
            MatrixPrinter.MapToBlockIndex(Row, Row, Total, Baseline)
            MatrixPrinter.MapToBlockIndexChecked(Row, Row, Stride, Order)
            ReDim Thresholds(Row)
            ReDim Offsets(Row)
            ReDim Correlations(Stride, Order)
            ReDim Covariance(Stride, Order)
            ReDim Loadings(Stride, Order)
            ' Label counts the records used in the first pass and later becomes RowCount.
            Label = 0

            ' First pass: builds each record's row and sums every column into Thresholds, which
            ' become means after the loop.
            For Axis = Grid To Tick
                ' Every 50th record writes a progress note and yields to the UI.
                If Axis Mod 50 = 0 Then
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(895913) & CStr(Axis))
                    ProgressReporter.DoEvents()
                End If
                ' Only records with a positive code take part; the code is then replaced by the
                ' cell number Hatch computed from the record's factor levels.
                If LevelCodes(Axis) > 0 Then
                    CellWriter.ReadRecord(Axis, Spacing, Values, Entries, Highlight)
                    For LetterCode = 1 To _options.FactorCount
                        Ends(LetterCode) = TableBuilder.FindValue(Entries(_factors(LetterCode).Var.VarNo), LevelCounts(LetterCode), LetterCode, _factors(LetterCode).Var.DataType, Cells)
                    Next
                    TableBuilder.ComputeWeightedSumOfModel(_options, Ends, IndexMap, Border)
                    TableBuilder.ComputeWeightedSumWithFirst(_options.FactorCount, Ends, Keys, Hatch)
                    LevelCodes(Axis) = Hatch
                    ' Marks counts records per model cell, indexed by Border.
                    Marks(Border) = Marks(Border) + 1
                    For LetterCode = 1 To _options.FactorCount
                        ' Only factors with Fixed > -1 refresh CurrentLevels, the levels used for
                        ' coding below.
                        If _factors(LetterCode).Fixed > -1 Then
                            CurrentLevels(LetterCode) = TableBuilder.FindValue(Entries(_factors(LetterCode).Var.VarNo), LevelCounts(LetterCode), LetterCode, _factors(LetterCode).Var.DataType, Cells)
                        End If
                    Next
                    ' Covariates fill the first columns in order, taken straight from the record.
                    ColumnCount = 0
                    For _rowIndex = 1 To _options.CovariateCount
                        ColumnCount = ColumnCount + 1
                        Basis(ColumnCount) = CDbl(Entries(Factors(_rowIndex).Var.VarNo))
                    Next
                    For [End] = 1 To _options.TermCount
                        If IsActive([End]) = 1 Then
                            ' Each letter in a term's label names a factor: Asc - 64 maps "A" to
                            ' factor 1, "B" to 2 and so on.
                            NameLength = Len(LabelTable([End], 0))
                            GroupSize = SizeByFactor([End])
                            For _rowIndex = 1 To GroupSize
                                ColumnCount = ColumnCount + 1
                                Bandwidth = 1.0
                                ' Column number minus one is read as a mixed-radix number with one
                                ' digit per letter, each from 0 to that factor's level count minus
                                ' 2. A factor gives -1 at its last level, +1 if its level equals
                                ' digit + 1, else 0, and the column value is the product. Example:
                                ' term "AB", A with 3 levels, B with 2; column 2 gives Code 1, so
                                ' A's digit is 1 and B's is 0; A level 2, B level 1 scores 1,
                                ' while A level 3 scores -1.
                                Code = _rowIndex - 1
                                For TermIndex = 1 To NameLength
                                    Color = Asc(Mid(LabelTable([End], 0), TermIndex, 1)) - 64
                                    Divisor = LevelCounts(Color) - 1
                                    Marker = Code Mod Divisor
                                    If CurrentLevels(Color) = LevelCounts(Color) Then
                                        Maximum = -1.0
                                    ElseIf CurrentLevels(Color) = Marker + 1 Then
                                        Maximum = 1.0
                                    Else
                                        Maximum = 0.0
                                    End If
                                    Bandwidth *= Maximum
                                    ' Drops the digit just used so the next letter reads the next
                                    ' place.
                                    Code = (Code - Marker) \ Divisor
                                Next
                                Basis(ColumnCount) = Bandwidth
                            Next
                        End If
                    Next
                    ColumnCount = ColumnCount + 1
                    ' The last column is the response; its value is also kept in Means(Axis) for
                    ' the cell-mean calculation in the later block.
                    Basis(ColumnCount) = CDbl(Entries(Effects(Tally).Var.VarNo))
                    Means(Axis) = Basis(ColumnCount)
                    Label = Label + 1
                    For _rowIndex = 1 To Row
                        Thresholds(_rowIndex) = Thresholds(_rowIndex) + Basis(_rowIndex)
                    Next
                End If
            Next

            ' With no usable record, no means or cross-products are formed and Correlations stays
            ' zero.
            If Label > 0 Then
                For _rowIndex = 1 To Row
                    Thresholds(_rowIndex) = Thresholds(_rowIndex) / Label
                Next
                ' Second pass rebuilds each row the same way so every column lines up with its
                ' mean, then adds centered cross-products.
                For Axis = Grid To Tick
                    If Axis Mod 50 = 0 Then
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(895938) & CStr(Axis))
                        ProgressReporter.DoEvents()
                    End If
                    If LevelCodes(Axis) > 0 Then
                        CellWriter.ReadRecord(Axis, Spacing, Values, Entries, Highlight)
                        For LetterCode = 1 To _options.FactorCount
                            Ends(LetterCode) = TableBuilder.FindValue(Entries(_factors(LetterCode).Var.VarNo), LevelCounts(LetterCode), LetterCode, _factors(LetterCode).Var.DataType, Cells)
                        Next
                        TableBuilder.ComputeWeightedSumOfModel(_options, Ends, IndexMap, Border)
                        TableBuilder.ComputeWeightedSumWithFirst(_options.FactorCount, Ends, Keys, Hatch)
                        LevelCodes(Axis) = Hatch
                        For LetterCode = 1 To _options.FactorCount
                            If _factors(LetterCode).Fixed > -1 Then
                                CurrentLevels(LetterCode) = TableBuilder.FindValue(Entries(_factors(LetterCode).Var.VarNo), LevelCounts(LetterCode), LetterCode, _factors(LetterCode).Var.DataType, Cells)
                            End If
                        Next
                        ColumnCount = 0
                        For _rowIndex = 1 To _options.CovariateCount
                            ColumnCount = ColumnCount + 1
                            Basis(ColumnCount) = CDbl(Entries(Factors(_rowIndex).Var.VarNo))
                        Next
                        For [End] = 1 To _options.TermCount
                            If IsActive([End]) = 1 Then
                                NameLength = Len(LabelTable([End], 0))
                                GroupSize = SizeByFactor([End])
                                For _rowIndex = 1 To GroupSize
                                    ColumnCount = ColumnCount + 1
                                    Bandwidth = 1.0
                                    Code = _rowIndex - 1
                                    For TermIndex = 1 To NameLength
                                        Color = Asc(Mid(LabelTable([End], 0), TermIndex, 1)) - 64
                                        Divisor = LevelCounts(Color) - 1
                                        Marker = Code Mod Divisor
                                        If CurrentLevels(Color) = LevelCounts(Color) Then
                                            Maximum = -1.0
                                        ElseIf CurrentLevels(Color) = Marker + 1 Then
                                            Maximum = 1.0
                                        Else
                                            Maximum = 0.0
                                        End If
                                        Bandwidth *= Maximum
                                        Code = (Code - Marker) \ Divisor
                                    Next
                                    Basis(ColumnCount) = Bandwidth
                                Next
                            End If
                        Next
                        ColumnCount = ColumnCount + 1
                        Basis(ColumnCount) = CDbl(Entries(Effects(Tally).Var.VarNo))
                        Means(Axis) = Basis(ColumnCount)
                        For _rowIndex = 1 To Row
                            ' MathHelper.Sum with the negated mean centers the value; only pairs
                            ' with Dimension2 >= _rowIndex are stored, since the packed matrix
                            ' holds one triangle.
                            Minimum = MathHelper.Sum(Basis(_rowIndex), -Thresholds(_rowIndex))
                            For Dimension2 = _rowIndex To Row
                                MatrixPrinter.MapToBlockIndex(Dimension2, _rowIndex, Row2, Column)
                                Correlations(Row2, Column) = Correlations(Row2, Column) + Minimum * MathHelper.Sum(Basis(Dimension2), -Thresholds(Dimension2))
                            Next
                        Next
                    End If
                Next
            End If

            ' The number of records used becomes RowCount, from which total degrees of freedom are
            ' later taken.
            _options.RowCount = Label
            Dimension = Row - 1
            ' Covariance gets a working copy, while Correlations keeps the raw centered
            ' cross-products for later restarts and for the total sum of squares.
            MatrixPrinter.CopyMatrixWithThreshold(1, Stride, 1, Order, Correlations, Covariance, 1)
            Phase = 0
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(895981))
            ProgressReporter.DoEvents()
            ' Columns are swept in the order the rows were built, covariates then each active
            ' term's block; Phase tracks the last column swept.
            For Cursor = 1 To _options.CovariateCount
                Phase = Phase + 1
                MatrixInversion.SignedPivotInverse(Cursor, Row, Covariance, Offsets)
            Next
            For [End] = 1 To _options.TermCount
                If IsActive([End]) = 1 Then
                    Bucket = Phase + 1
                    Phase = Phase + SizeByFactor([End])
                    For Segment = Bucket To Phase
                        MatrixInversion.SignedPivotInverse(Segment, Row, Covariance, Offsets)
                    Next
                End If
            Next
            ' Loadings keeps the fully swept matrix so each covariate and term can be removed from
            ' the same starting point.
            MatrixPrinter.CopyMatrixWithThreshold(1, Stride, 1, Order, Covariance, Loadings, 1)
            ReDim Estimates(Repeats)
            ReDim Samples(_options.CovariateCount)
            ' After the full sweep the response diagonal holds the residual sum of squares of the
            ' complete model.
            Estimates(Coordinate) = Covariance(Total, Baseline)
            Phase = 0
            Radius = 0
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896054))
            ProgressReporter.DoEvents()
            ' For each covariate, then each active term, the loop restores the full fit, sweeps
            ' that item's columns again and records the change in the response diagonal as its
            ' contribution.
            For Cursor = 1 To _options.CovariateCount
                ProgressReporter.DoEvents()
                Radius = Radius + 1
                ' The first item starts from Covariance, which already equals Loadings; later
                ' items restore it and set every Offsets entry back to 1.
                If Radius > 1 Then
                    MatrixPrinter.CopyMatrixWithThreshold(1, Stride, 1, Order, Loadings, Covariance, 0)
                    For _rowIndex = 1 To Row
                        Offsets(_rowIndex) = 1
                    Next
                End If
                Bucket = Phase + 1
                ' A covariate owns exactly one column, so Bucket and Phase are equal.
                Phase = Bucket
                For Segment = Bucket To Phase
                    MatrixInversion.SignedPivotInverse(Segment, Row, Covariance, Offsets)
                Next
                Samples(Cursor) = Math.Abs(Covariance(Total, Baseline) - Loadings(Total, Baseline))
            Next
            For Cursor = 1 To _options.TermCount
                If IsActive(Cursor) = 1 Then
                    ProgressReporter.DoEvents()
                    Radius = Radius + 1
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896125) & CStr(Radius))
                    ProgressReporter.DoEvents()
                    If Radius > 1 Then
                        MatrixPrinter.CopyMatrixWithThreshold(1, Stride, 1, Order, Loadings, Covariance, 0)
                        For _rowIndex = 1 To Row
                            Offsets(_rowIndex) = 1
                        Next
                    End If
                    Bucket = Phase + 1
                    Phase = Bucket + SizeByFactor(Cursor) - 1
                    For Segment = Bucket To Phase
                        MatrixInversion.SignedPivotInverse(Segment, Row, Covariance, Offsets)
                    Next
                    Estimates(Cursor) = Math.Abs(Covariance(Total, Baseline) - Loadings(Total, Baseline))
                    ' Values under ReportSettings.Epsilon are treated as zero so rounding noise
                    ' does not show as an effect.
                    If Estimates(Cursor) < ReportSettings.Epsilon Then
                        Estimates(Cursor) = 0.0
                    End If
                End If
            Next

            ' Handles each slot flagged in Partners but not active, which means marker-labelled
            ' terms and the Repeats slot.
            If Iterations > 1 Then
                For Cursor = 1 To Repeats
                    If Partners(Cursor) = 1 Then
                        If IsActive(Cursor) <> 1 Then
                            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896174) & CStr(Cursor))
                            If Cursor <= _options.TermCount Then
                                ProgressReporter.DoEvents()
                                ' Only the letters before the marker define the cells, and
                                ' Sampling counts them.
                                Sampling = InStr(LabelTable(Cursor, 0), StringTable.GetString(37189)) - 1
                                ReDim Frequencies(Sampling)
                                ReDim levelSizes(Sampling)
                                Angle = 1.0
                                For LetterCode = 1 To Sampling
                                    Frequencies(LetterCode) = Asc(Mid(LabelTable(Cursor, 0), LetterCode, 1)) - 64
                                    ' Angle becomes the number of cells, the product of those
                                    ' factors' level counts.
                                    Angle *= LevelCounts(Frequencies(LetterCode))
                                    levelSizes(LetterCode) = LevelCounts(Frequencies(LetterCode))
                                Next
                                ReDim cellCounts(CInt(Angle))
                                ReDim CellInfo.Sums(CInt(Angle))
                                ReDim multipliers(_options.FactorCount)
                                ' For k >= 2, multipliers(k) is the product of the level counts of
                                ' letters 1 to k-1, and multipliers(1) collects their negated sum.
                                ' Letters with 3 and 2 levels give multipliers(2) = 3,
                                ' multipliers(1) = -3 and 6 cells. ComputeWeightedSumWithFirst
                                ' uses these to turn a record's levels into its cell number.
                                For Alignment = 2 To Sampling
                                    multipliers(Alignment) = 1
                                    For Enabled = 1 To Alignment - 1
                                        multipliers(Alignment) = multipliers(Alignment) * levelSizes(Enabled)
                                    Next
                                    multipliers(1) = multipliers(1) - multipliers(Alignment)
                                Next
                                For Axis = Grid To Tick
                                    If Axis Mod 50 = 0 Then
                                        ProgressReporter.DoEvents()
                                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896221) & CStr(Axis))
                                    End If
                                    If LevelCodes(Axis) > 0 Then
                                        Visible = LevelCodes(Axis)
                                        ' The stored cell number is split back into per-factor
                                        ' levels, and the selected letters' levels are picked from
                                        ' them.
                                        TableBuilder.DecomposeValueByRadix(Visible, _options, LevelCounts, Ends)
                                        For LetterCode = 1 To Sampling
                                            CurrentLevels(LetterCode) = Ends(Frequencies(LetterCode))
                                        Next
                                        TableBuilder.ComputeWeightedSumWithFirst(Sampling, CurrentLevels, multipliers, Hatch)
                                        cellCounts(Hatch) = cellCounts(Hatch) + 1
                                        CellInfo.Sums(Hatch) = CellInfo.Sums(Hatch) + Means(Axis)
                                    End If
                                Next
                                ' Starting at -1 makes the count of nonempty cells come out as
                                ' cells minus one, the degrees of freedom.
                                SizeByFactor(Cursor) = -1
                                Slope = 0.0
                                Anchor = 0
                                Spread = 0.0
                                For Sign = 1 To CInt(Angle)
                                    If cellCounts(Sign) > 0 Then
                                        Anchor = Anchor + cellCounts(Sign)
                                        Slope += CellInfo.Sums(Sign)
                                        SizeByFactor(Cursor) = SizeByFactor(Cursor) + 1
                                    End If
                                Next
                                If Anchor > 0 Then
                                    Center = Slope / Anchor
                                End If
                                ' Upper is the between-cell sum of squares: each nonempty cell's
                                ' count times the squared distance of its mean from Center, the
                                ' mean over all used records. Cells of 2 records averaging 4 and 2
                                ' averaging 6 give Center 5 and Upper 2 + 2 = 4.
                                Upper = 0.0
                                For Sign = 1 To CInt(Angle)
                                    If cellCounts(Sign) > 0 Then
                                        Upper = Upper + cellCounts(Sign) * MathHelper.Sum(CellInfo.Sums(Sign) / cellCounts(Sign), -Center) ^ 2
                                    End If
                                Next
                                Estimates(Cursor) = 0.0
                                If SizeByFactor(Cursor) > 0 Then
                                    Estimates(Cursor) = Upper
                                End If
                            Else
                                ' The Repeats slot starts from the total centered sum of squares
                                ' of the response.
                                Estimates(Cursor) = Correlations(Total, Baseline)
                            End If
                            ' Restarts the sweep from the raw cross-products with fresh signs;
                            ' Lower holds the response diagonal before each step.
                            ReDim Offsets(Row)
                            Lower = Correlations(Total, Baseline)
                            MatrixPrinter.CopyMatrixWithThreshold(1, Stride, 1, Order, Correlations, Covariance, 0)
                            Phase = 0
                            ' Each earlier present term whose letters all occur in this slot's
                            ' label is taken out of its sum of squares and degrees of freedom.
                            For [End] = 1 To Cursor - 1
                                If Partners([End]) > 0 Then
                                    Capacity = 1
                                    Seed = Len(LabelTable([End], 0))
                                    For _rowIndex = 1 To Seed
                                        If InStr(LabelTable(Cursor, 0), Mid(LabelTable([End], 0), _rowIndex, 1)) = 0 Then
                                            ' Setting the loop variable to Seed ends the letter
                                            ' scan at the first letter not found.
                                            _rowIndex = Seed
                                            Capacity = 0
                                        End If
                                    Next
                                    If Capacity = 1 Then
                                        If IsActive([End]) = 1 Then
                                            Bucket = Phase + 1
                                            Phase = Bucket + SizeByFactor([End]) - 1
                                            For Segment = Bucket To Phase
                                                MatrixInversion.SignedPivotInverse(Segment, Row, Covariance, Offsets)
                                            Next
                                            ' For a swept term, the drop in the residual is its
                                            ' sequential sum of squares; an inactive contained
                                            ' term contributes its already computed estimate
                                            ' instead.
                                            Ratio = Lower - Covariance(Total, Baseline)
                                            Lower = Covariance(Total, Baseline)
                                            If Ratio < ReportSettings.Epsilon Then
                                                Ratio = 0.0
                                            End If
                                        Else
                                            Ratio = Estimates([End])
                                        End If
                                        SizeByFactor(Cursor) = SizeByFactor(Cursor) - SizeByFactor([End])
                                        Estimates(Cursor) = Estimates(Cursor) - Ratio
                                        If Estimates(Cursor) < ReportSettings.Epsilon Then
                                            Estimates(Cursor) = 0.0
                                        End If
                                    Else
                                        ' A term that is not contained is not swept, but Phase
                                        ' still moves past its columns before the next term is
                                        ' considered.
                                        Ratio = 0.0
                                        If IsActive([End]) = 1 Then
                                            Bucket = Phase + 1
                                            Phase = Bucket + SizeByFactor([End]) - 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' Degrees of freedom that fall below zero after subtraction are held at
                        ' zero.
                        If SizeByFactor(Cursor) < 0 Then
                            SizeByFactor(Cursor) = 0
                        End If
                    End If
                Next
            End If

            ' Amplitude is the total centered sum of squares of the response.
            Amplitude = Correlations(Total, Baseline)
            ' Residual degrees of freedom start at records minus one, less the degrees of freedom
            ' of every term flagged in Partners.
            SizeByFactor(Repeats) = _options.RowCount - 1
            For [End] = 1 To _options.TermCount
                If Partners([End]) > 0 Then
                    SizeByFactor(Repeats) = SizeByFactor(Repeats) - SizeByFactor([End])
                End If
            Next
            ProgressReporter.DoEvents()
            If Estimates(Repeats) < 0.0 Then
                Estimates(Repeats) = 0.0
            End If
            For [End] = 1 To Repeats
                ' A slot with no degrees of freedom shows no sum of squares; a negative count
                ' aborts with a stored message before ErrorDF is set.
                If SizeByFactor([End]) = 0 Then
                    Estimates([End]) = 0.0
                ElseIf SizeByFactor([End]) < 0 Then
                    _errorMessage = Names(67)
                    Exit Sub
                End If
            Next
            ' Each covariate takes one degree of freedom from the residual.
            SizeByFactor(Repeats) = SizeByFactor(Repeats) - _options.CovariateCount
            _options.ErrorDF = SizeByFactor(Repeats)
            ' Fraction is the residual sum of squares: the Repeats estimate from the later block
            ' when it ran, otherwise the full-model value kept in Loadings.
            If Iterations > 1 Then
                Fraction = Estimates(Repeats)
            Else
                Fraction = Loadings(Total, Baseline)
            End If
        End Sub

    End Class
End Namespace
