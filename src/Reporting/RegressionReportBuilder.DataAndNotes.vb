' Fits a weighted regression over filtered rows and reports the results. PrepareRegressionData
' scans the rows once, keeping running means, minimums, maximums and packed cross-product sums,
' and records which row numbers are usable. AppendProcessingNotes re-reads only those rows,
' computes each prediction and residual from Results(CurrentGroup).Coefficients, and can write
' them back to storage. WriteReport then prints one line per kept row from the arrays the previous
' step filled. The three steps share class fields (SelectedCount, RowIndexList, VariableCount, the
' value arrays) and must run in that order.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

    '=======================================================================================================
    ' Listwise Data and Estimation
    '=======================================================================================================
    Private Sub PrepareRegressionData()

        ' Status stays 0 unless at least one complete row with positive total weight is found; -1
        ' marks success.
        Status = 0
        TitleSuffix = ""

        Global.Reporting.MatrixPrinter.MapToBlockIndexChecked(VariableCount, (VariableCount), NumRowsDimension, MaxRowsIndex)
        ReDim CorrelationMatrix(NumRowsDimension, MaxRowsIndex)

        ReDim ColumnMeans(VariableCount)
        ReDim VariableMap(VariableCount)
        ReDim LowerBounds(VariableCount)
        ReDim UpperBounds(VariableCount)

        ColumnNumber = 0
        WeightTotal = 0.0#
        ReDim ValueBuffer(ObjectSlotCount)
        ReDim RowIndexList(RowsLimit)
        SelectedCount = 0
        ValidRowTotal = 0

        REM Initialize column minimums and maximums.

        For RowCursor = 1 To VariableCount
            ' Extreme sentinels, so the first real value always replaces both bounds.
            LowerBounds(RowCursor) = 1.7E+308
            UpperBounds(RowCursor) = -1.7E+308
        Next RowCursor

        For RowCounter = 1 To RowsLimit
            ' Every 100th row yields to the UI and appends the current row number to the notes.
            If RowCounter Mod 100 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(570922) & RowCounter)
            End If

            If FilterEngine.IsRowAllowed(RowCounter) Then
                SelectedCount = SelectedCount + 1
                RowIndexList(SelectedCount) = RowCounter

                CellWriter.ReadRecord(RowCounter, VarCount, ValueList, ValueBuffer, SkipFlag)

                ' SkipFlag 0 means the record is complete; only such rows feed the means and cross
                ' products.
                If SkipFlag = 0 Then
                    ValidRowTotal = ValidRowTotal + 1
                    RowIndexList(ValidRowTotal) = RowCounter

                    If WeightColumn > 0 Then
                        GroupWeight = CDbl(ValueBuffer(WeightColumn))
                    Else
                        GroupWeight = 1.0
                    End If

                    ColumnNumber = ColumnNumber + 1
                    WeightTotal = WeightTotal + GroupWeight
                    For RowCursor = 1 To VariableCount
                        CurrentValue = CDbl(ValueBuffer(Factors(RowCursor).Var.VarNo))
                        If CurrentValue < LowerBounds(RowCursor) Then
                            LowerBounds(RowCursor) = CurrentValue
                        End If
                        If CurrentValue > UpperBounds(RowCursor) Then
                            UpperBounds(RowCursor) = CurrentValue
                        End If
                        ' Weighted one-pass update. With weights 1 and values 2 then 4: the first
                        ' row sets the mean to 2; the second gives UpdateStep (4-2)/2 = 1 and
                        ' DeltaTerm (2-1)*1 = 1, adds 1*(4-2) = 2 to the diagonal (the sum of
                        ' squared deviations), and moves the mean to 3.
                        If ColumnNumber > 1 Then
                            'Compute a running MEAN for each variable.
                            UpdateStep = GroupWeight * (CurrentValue - ColumnMeans(RowCursor)) / WeightTotal

                            'Compute the incremental element of the sums of cross products.
                            DeltaTerm = (WeightTotal - GroupWeight) * UpdateStep
                            ' Only the lower triangle is accumulated, in the packed layout
                            ' MapToBlockIndex addresses. Each ColumnMeans used here still holds
                            ' its value from before this row, because the means are updated after
                            ' this loop. Moving that update earlier would corrupt the sums.
                            For InnerIndex = RowCursor To VariableCount
                                Global.Reporting.MatrixPrinter.MapToBlockIndex(InnerIndex, RowCursor, RowInner, ColumnInner)
                                CorrelationMatrix(RowInner, ColumnInner) = CorrelationMatrix(RowInner, ColumnInner) + DeltaTerm * (ValueBuffer(Factors(InnerIndex).Var.VarNo) - ColumnMeans(InnerIndex))
                            Next InnerIndex
                        Else
                            UpdateStep = GroupWeight * (CurrentValue - ColumnMeans(RowCursor)) / WeightTotal
                        End If
                        'Save the running averages in the ColumnMeans array
                        ColumnMeans(RowCursor) = ColumnMeans(RowCursor) + UpdateStep
                    Next RowCursor
                Else
                    ' A skipped record is still kept for the later residual pass if none of its
                    ' first MaxIndex factors is DBNull or the -1.7E+308 missing marker. It still
                    ' adds nothing to the statistics.
                    MissingFlag = 0
                    For RowCursor = 1 To MaxIndex
                        ' DBNull is tested first so the numeric comparison never sees a null
                        ' value.
                        If Not IsDBNull(ValueBuffer(Factors(RowCursor).Var.VarNo)) AndAlso ValueBuffer(Factors(RowCursor).Var.VarNo) = -1.7E+308 Then
                            MissingFlag = -1
                        End If
                        If IsDBNull(ValueBuffer(Factors(RowCursor).Var.VarNo)) Then
                            MissingFlag = -1
                        End If
                    Next RowCursor

                    If MissingFlag = 0 Then
                        ValidRowTotal = ValidRowTotal + 1
                        RowIndexList(ValidRowTotal) = RowCounter
                    End If
                End If
            End If
        Next RowCounter

        ProgressReporter.DoEvents()

        ValidGroupCount = ColumnNumber
        ' From here on, SelectedCount means the number of rows kept for residuals, not the number
        ' that passed the filter.
        If ValidGroupCount > 0 And WeightTotal > 0 Then
            Status = -1
            SelectedCount = ValidRowTotal
            ReDim Preserve RowIndexList(SelectedCount)
        Else
            ErrorMessage = Messages(34)
            Exit Sub
        End If
    End Sub


    Private Sub AppendProcessingNotes()
        'Compute the predicted values and residuals for each row used.

        NoteWriter.AppendText(MainPanel.RichTextBox_Notes, Messages(141))

        ' All arrays are indexed 1..SelectedCount, matching RowIndexList.
        ReDim Residuals(SelectedCount)
        ReDim XValues(SelectedCount)
        ReDim YValues(SelectedCount)
        ReDim ResidualCopy(SelectedCount)
        FiniteCount = 0

        For CurrentRow = 1 To SelectedCount
            If CurrentRow Mod 30 = 0 Then ProgressReporter.DoEvents()
            If CurrentRow Mod 1000 = 0 Then NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(570922) & CurrentRow)
            ReportRow = RowIndexList(CurrentRow)

            CellWriter.ReadRecord(ReportRow, VarCount, ValueList, ValueBuffer, SkipFlag)

            MissingFlag = 0
            ' Reassigns the shared VariableCount to MaxIndex + 1. The factor at that position is
            ' read as the dependent value, while MapIndex selects the predictor factors.
            VariableCount = MaxIndex + 1
            For RowCursor = 1 To MaxIndex
                If Not IsDBNull(ValueBuffer(Factors(MapIndex(RowCursor)).Var.VarNo)) AndAlso ValueBuffer(Factors(MapIndex(RowCursor)).Var.VarNo) = -1.7E+308 Then MissingFlag = -1
                If IsDBNull(ValueBuffer(Factors(MapIndex(RowCursor)).Var.VarNo)) Then MissingFlag = -1
            Next RowCursor

            YValues(CurrentRow) = ValueBuffer(Factors(VariableCount).Var.VarNo)
            ' The missing marker stays in place unless both the predictors and the dependent value
            ' are present.
            Residuals(CurrentRow) = -1.7E+308

            If MissingFlag = 0 Then
                ' Prediction is intercept plus the sum of value times coefficient. With intercept
                ' 1, one coefficient 2 and x = 3, WeightedSum = 7. An observed y of 10 then gives
                ' a residual of 3.
                WeightedSum = Results(CurrentGroup).Coefficients(0)
                For InnerIndex = 1 To MaxIndex
                    ItemIndex = MapIndex(InnerIndex)
                    WeightedSum = WeightedSum + ValueBuffer(Factors(ItemIndex).Var.VarNo) * Results(CurrentGroup).Coefficients(InnerIndex)
                Next InnerIndex
                ' When a predictor is missing, XValues for that row is left unassigned.
                XValues(CurrentRow) = WeightedSum
                If Not IsDBNull(YValues(CurrentRow)) AndAlso YValues(CurrentRow) <> -1.7E+308 Then
                    Residuals(CurrentRow) = YValues(CurrentRow) - WeightedSum
                    FiniteCount = FiniteCount + 1
                    ' ResidualCopy packs only the finite residuals into 1..FiniteCount.
                    ResidualCopy(FiniteCount) = Residuals(CurrentRow)
                End If

                ' With ResidualFlag -1, the prediction and residual go back to storage as outputs
                ' 1 and 2 for the same source row.
                If ResidualFlag = -1 Then
                    CellWriter.WriteStorageValue(WeightedSum, 1, OutputDecimals, ReportRow, ExtraIndexes, IndexGrid)
                    CellWriter.WriteStorageValue(Residuals(CurrentRow), 2, OutputDecimals, ReportRow, ExtraIndexes, IndexGrid)
                End If
            End If
        Next CurrentRow

        ProgressReporter.DoEvents()

    End Sub


    Private Sub WriteReport()
        ' No listing is produced when there are more kept rows than ReportSettings.MaxRows.
        If SelectedCount > ReportSettings.MaxRows Then
            Exit Sub
        End If

        ReportSettings.PageLayout.OutputWidth = 4 + SelectedCount
        LineCounter = 0
        ReportPrinter.AddSectionEntry(50, 50, TableNumber, SectionList)
        ReportHeader.FirstSectionTitle = 1

        For CurrentRow = 1 To SelectedCount
            If CurrentRow Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
            End If

            ' LineCounter 0 marks the start of a page, so the title block and column headings
            ' print before the first row and after each PageLimit rows.
            If LineCounter = 0 Then
                ReportHeader.TitleRuler = RulerList(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(ReportHeader)
                ReportPrinter.ApplyTabStops(RulerList(9), ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(50) & ReportTitle, 0, ReportHeader)
                ReportPrinter.WriteCells(Messages(101), 0, Messages(97), 0, Messages(98), 0, Messages(105), 0, ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 0, 0)
            End If

            LineCounter = LineCounter + 1
            ReDim CellBuffer(4)
            ' Cells are ordered as source row number, observed value, predicted value, residual.
            ' Slots 2 and 3 are filled crosswise from YValues and XValues.
            CellBuffer(1) = RowIndexList(CurrentRow)
            CellBuffer(3) = XValues(CurrentRow)
            CellBuffer(2) = YValues(CurrentRow)
            CellBuffer(4) = Residuals(CurrentRow)
            ReportPrinter.WriteCells(CellBuffer(1), ZeroValue, CellBuffer(2), ZeroValue, CellBuffer(3), ZeroValue, CellBuffer(4), ZeroValue, ReportHeader)

            ' Resetting at the last row as well leaves the counter at 0 when the loop ends.
            If LineCounter = ReportSettings.PageLayout.PageLimit Or CurrentRow = SelectedCount Then
                LineCounter = 0
            End If
        Next CurrentRow

        ReportPrinter.WriteBlankLine(ReportHeader)
    End Sub

End Class
End Namespace
