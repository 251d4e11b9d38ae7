' Computes correlations between two groups of data variables and cuts them into the matrices used
' by the factor analysis. ComputeCorrelations makes two passes over the filtered, readable cases,
' one for means and one for deviation sums. It fills Correlations with a row per second-group
' variable and a column per first-group variable. Standardize runs it and stops if ErrorMessage is
' set. Otherwise it copies the result into InputMatrix, cuts out TransformMatrix and RawLoadings
' when more than one variable is selected, and releases Correlations; Orthonormalize then adjusts
' InputMatrix in place.
Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

#Region "Methods"

    Private Sub Standardize()

        Call ComputeCorrelations()
        ' A non-empty ErrorMessage means too few usable cases; Correlations is then kept and no
        ' matrices are built.
        If Len(ErrorMessage) > 0 Then
            Exit Sub
        End If

        ReDim InputMatrix(NumPairs, NumVariables)

        For VarIndex = 1 To NumVariables
            For ColumnIdx = 1 To NumPairs
                InputMatrix(ColumnIdx, VarIndex) = Correlations(ColumnIdx, VarIndex)
            Next ColumnIdx
        Next VarIndex

        ' With one or no selected variable, neither matrix is reallocated.
        If NumSelectedVars > 1 Then
            ReDim TransformMatrix(NumSelectedVars, NumSelectedVars)
            ReDim RawLoadings(NumSelected, NumSelectedVars)

            ProgressReporter.DoEvents()

            For RowIndex = 1 To NumSelectedVars
                ShiftedIndex = RowIndex + NumSelected
                For ItemIndex = 1 To NumSelectedVars
                    ' Takes a square block; with NumSelected 3, CountSecond 2 and NumSelectedVars
                    ' 2 this is rows 3 to 4 and columns 4 to 5 of Correlations.
                    TransformMatrix(ItemIndex, RowIndex) = Correlations(ItemIndex + CountSecond, ShiftedIndex)
                Next ItemIndex
            Next RowIndex

            ProgressReporter.DoEvents()

            For RowIndex = 1 To NumSelectedVars
                ShiftedIndex = RowIndex + NumSelected
                For ItemIndex = 1 To NumSelected
                    ' Same columns as TransformMatrix, but the first NumSelected rows.
                    RawLoadings(ItemIndex, RowIndex) = Correlations(ItemIndex, ShiftedIndex)
                Next ItemIndex
            Next RowIndex

        End If

        'Deallocate this matrix since we no longer need it.
        ReDim Correlations(0, 0)

    End Sub


    Private Sub ComputeCorrelations()

        NoteWriter.AppendText(Panel.RichTextBox_Notes, Messages(10))

        ReDim CaseValues(NumDataVars)

        'Calculate the sums. In addition, we count the valid rows at this time.
        For ColIndex = 1 To NumCases
            ' Every 1000 rows the UI is pumped and a progress note with the row number is
            ' appended.
            If ColIndex Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ColIndex))
            End If
            ' A case counts only if the filter allows it and ReadRecord returns status 0; the
            ' second pass applies the same test, so both passes see the same cases.
            If FilterEngine.IsRowAllowed(ColIndex) Then
                CellWriter.ReadRecord(ColIndex, NumDataVars, Variables, DataRows, ReadStatus)
                If ReadStatus = 0 Then
                    ' The sums add onto the existing contents of VarMeans and ColMeans, so these
                    ' must start at zero.
                    CaseCount += 1
                    For VarIndex = 1 To NumVariables
                        VarMeans(VarIndex) = VarMeans(VarIndex) + DataRows(Variables(VarIndex).VarNo)
                    Next VarIndex
                    For ColumnIdx = 1 To NumPairs
                        PairIdx = ColumnIdx + NumVariables
                        ColMeans(ColumnIdx) = ColMeans(ColumnIdx) + DataRows(Variables(PairIdx).VarNo)
                    Next ColumnIdx
                End If
            End If
        Next ColIndex

        ' Two cases are the minimum because the standard deviation below divides by CaseCount - 1.
        If CaseCount < 2 Then
            ErrorMessage = Messages(12)
            Exit Sub
        End If

        For VarIndex = 1 To NumVariables
            VarMeans(VarIndex) = VarMeans(VarIndex) / CaseCount
        Next VarIndex

        For ColumnIdx = 1 To NumPairs
            ColMeans(ColumnIdx) = ColMeans(ColumnIdx) / CaseCount
        Next ColumnIdx

        ProgressReporter.DoEvents()
        NoteWriter.AppendText(Panel.RichTextBox_Notes, Messages(11))

        'Get the sums of squares and cross products
        For ColIndex = 1 To NumCases
            If ColIndex Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(920181) & CStr(ColIndex))
            End If
            If FilterEngine.IsRowAllowed(ColIndex) Then
                CellWriter.ReadRecord(ColIndex, NumDataVars, Variables, DataRows, ReadStatus)
                If ReadStatus = 0 Then
                    For ItemIndex = 1 To NumDataVars
                        CaseValues(ItemIndex) = CDbl(DataRows(Variables(ItemIndex).VarNo))
                    Next ItemIndex
                    For VarIndex = 1 To NumVariables
                        Diff = CaseValues(VarIndex) - VarMeans(VarIndex)
                        VarianceSums(VarIndex) = VarianceSums(VarIndex) + Diff * Diff
                    Next VarIndex
                    For ColumnIdx = 1 To NumPairs
                        Diff2 = CaseValues(ColumnIdx + NumVariables) - ColMeans(ColumnIdx)
                        VarianceSumsB(ColumnIdx) = VarianceSumsB(ColumnIdx) + Diff2 * Diff2
                    Next ColumnIdx
                    For VarIndex = 1 To NumVariables
                        For ColumnIdx = 1 To NumPairs
                            Diff = CaseValues(VarIndex) - VarMeans(VarIndex)
                            Diff2 = CaseValues(ColumnIdx + NumVariables) - ColMeans(ColumnIdx)
                            ' Correlations must be zeroed and at least NumPairs by NumVariables
                            ' before these cross products are added.
                            Correlations(ColumnIdx, VarIndex) = Correlations(ColumnIdx, VarIndex) + Diff * Diff2
                        Next ColumnIdx
                    Next VarIndex
                End If
            End If
        Next ColIndex

        ReDim ColMeans(0)

        'Find the correlation matrix next.
        For VarIndex = 1 To NumVariables
            For ColumnIdx = 1 To NumPairs
                ProductA = VarianceSums(VarIndex)
                ProductB = VarianceSumsB(ColumnIdx)
                ' Dividing by the root of both sums of squares gives Pearson's r; a constant
                ' variable, whose product is at most Epsilon, gets 0 instead of a division by
                ' zero.
                If ProductA * ProductB > Epsilon Then
                    Correlations(ColumnIdx, VarIndex) = Correlations(ColumnIdx, VarIndex) / System.Math.Sqrt(ProductA * ProductB)
                Else
                    Correlations(ColumnIdx, VarIndex) = 0
                End If
            Next ColumnIdx
            ' Sums of squares 18 over 10 cases give sqrt(18/9), about 1.414; VarianceSumsB stays
            ' as raw sums.
            VarianceSums(VarIndex) = System.Math.Sqrt(VarianceSums(VarIndex) / (CaseCount - 1))
        Next VarIndex

        ProgressReporter.DoEvents()

    End Sub


    Private Sub Orthonormalize()

        ' Going backward, each step removes one more variable from values already adjusted for the
        ' later ones.
        For ColIndex = NumSelectedVars To 1 Step -1
            ProgressReporter.DoEvents()
            ' The pivot column NumSelected + ColIndex and pivot row CountSecond + ColIndex lie
            ' just outside the block, so they are not overwritten during this step.
            BlockSize = NumSelected + ColIndex - 1
            SortKey = CountSecond + ColIndex - 1
            For VarIndex = 1 To BlockSize
                For ColumnIdx = 1 To SortKey
                    RunningSum = InputMatrix(ColumnIdx, ColIndex + NumSelected)
                    MaxValue2 = InputMatrix(ColumnIdx, VarIndex)
                    StepSize = InputMatrix(ColIndex + CountSecond, VarIndex)
                    ' Partial correlation (x - r*s) / sqrt((1 - r^2)(1 - s^2)); for x 0.5, r 0.6,
                    ' s 0.8 it gives 0.02 / 0.48, about 0.042.
                    Tally = MaxValue2 - RunningSum * StepSize
                    ConfigValue = 1 - RunningSum * RunningSum
                    TotalMean = 1 - StepSize * StepSize
                    TotalMean = ConfigValue * TotalMean
                    ' If either pivot correlation is 1 or -1, the denominator falls to at most
                    ' Epsilon and the entry becomes 0.
                    If TotalMean > Epsilon Then
                        Tally /= System.Math.Sqrt(TotalMean)
                    Else
                        Tally = 0
                    End If
                    InputMatrix(ColumnIdx, VarIndex) = Tally
                Next ColumnIdx
            Next VarIndex
        Next ColIndex

    End Sub
#End Region

End Class
End Namespace
