' Two routines gather the values for a two-group comparison and record, for each group, its
' values, the source row numbers and a running total. Values and RowLabels hold the first group,
' and Residuals and ColumnLabels hold the second. MeanKind.N and AlternativeMeanKind.N serve as
' fill counters. When either routine returns, the Mean fields hold sums rather than averages.
' LoadTwoGroupValues takes each group from its own column over the same rows, while
' LoadSingleGroupValues reads one column and splits rows by break level.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisParameters

        Private Sub LoadTwoGroupValues()
            NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(89))
            ' The two cell references are pointed at two factor columns and read as numeric. Only
            ' their Row changes inside the loop.
            MinimumValue.VarNo = AllFactors(DegreesOfFreedom).Var.VarNo
            StartValue.VarNo = AllFactors(ColIndex).Var.VarNo
            MinimumValue.InternalType = FENBEFEN.Enums._InternalType.Numeric
            StartValue.InternalType = FENBEFEN.Enums._InternalType.Numeric
            Prefix = ColumnWriter.FormatFactor(AllFactors(DegreesOfFreedom), Extent, 0)
            Suffix = ColumnWriter.FormatFactor(AllFactors(ColIndex), Extent, 0)
            DataSourceName = Prefix
            Description = Suffix

            'Calculate 2 means
            ReDim Values(ItemCount)
            ReDim Residuals(ItemCount)
            ReDim RowLabels(ItemCount)
            ReDim ColumnLabels(ItemCount)
            HypothesisTests.ResetMeanStats(MeanKind)
            HypothesisTests.ResetMeanStats(AlternativeMeanKind)
            HypothesisTests.ResetTwoMeansResult(_ttest)

            ' Rows DecimalPlaces through Offset are scanned inclusively. At every row number
            ' divisible by 1000, such as 1000 or 2000, the routine yields to pending events and
            ' writes a progress note with that row number.
            For ObservationCount = DecimalPlaces To Offset
                If ObservationCount Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ObservationCount))
                End If
                ' A row rejected by the filter contributes to neither group.
                If FilterEngine.IsRowAllowed(ObservationCount) Then
                    MinimumValue.Row = ObservationCount
                    ExtraData = CellWriter.GetValue(MinimumValue)
                    ' A missing cell skips only this group, so the two counts can differ. The row
                    ' number is stored at the same index as its value.
                    If MinimumValue.IsMissing = False Then
                        MeanKind.N = MeanKind.N + 1
                        Values(CInt(MeanKind.N)) = CDbl(ExtraData)
                        RowLabels(CInt(MeanKind.N)) = CStr(ObservationCount)
                        ' Only the sum is accumulated here, and no division happens in this
                        ' routine.
                        MeanKind.Mean = MeanKind.Mean + ExtraData
                    End If
                    ' The second column is read for the same row, independently of whether the
                    ' first cell was missing.
                    StartValue.Row = ObservationCount
                    ExtraData = CellWriter.GetValue(StartValue)
                    If StartValue.IsMissing = False Then
                        AlternativeMeanKind.N = AlternativeMeanKind.N + 1
                        Residuals(CInt(AlternativeMeanKind.N)) = CDbl(ExtraData)
                        ColumnLabels(CInt(AlternativeMeanKind.N)) = CStr(ObservationCount)
                        AlternativeMeanKind.Mean = AlternativeMeanKind.Mean + ExtraData
                    End If
                End If
            Next

        End Sub

        Private Sub LoadSingleGroupValues()
            NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(3))
            MinimumValue.VarNo = AllFactors(DegreesOfFreedom).Var.VarNo
            MinimumValue.InternalType = FENBEFEN.Enums._InternalType.Numeric
            ReportName = ColumnWriter.FormatFactor(AllFactors(DegreesOfFreedom), Extent, 0)

            'Calculate 2 means
            ReDim Values(ItemCount)
            ReDim Residuals(ItemCount)
            ReDim RowLabels(ItemCount)
            ReDim ColumnLabels(ItemCount)
            HypothesisTests.ResetMeanStats(MeanKind)
            HypothesisTests.ResetMeanStats(AlternativeMeanKind)
            HypothesisTests.ResetTwoMeansResult(_ttest)
            Caption = ColumnWriter.FormatFactor(AllFactors(DegreesOfFreedom), Extent, 0)
            ' Each group's label comes from its break level, here BreakRow and BreakCol.
            Prefix = ColumnWriter.FormatLevels(BreakRow, BreakParameter, Factors, DataGrid, Extent, ColorIndex)
            Suffix = ColumnWriter.FormatLevels(BreakCol, BreakParameter, Factors, DataGrid, Extent, ColorIndex)
            ' Each name joins the column caption, a fixed separator string and that group's level
            ' label.
            DataSourceName = Caption & StringTable.GetString(926351) & Prefix
            Description = Caption & StringTable.GetString(926351) & Suffix

            For ObservationCount = DecimalPlaces To Offset
                If ObservationCount Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ObservationCount))
                End If
                If FilterEngine.IsRowAllowed(ObservationCount) Then
                    ' The break level is computed only for rows that pass the filter. The row
                    ' joins the first group when its level equals BreakRow and the second group
                    ' when it equals BreakCol.
                    RowCount = ColumnWriter.GetBreakLevel(ObservationCount, BreakParameter, Factors, DataGrid)
                    If RowCount = BreakRow Then
                        MinimumValue.Row = ObservationCount
                        ExtraData = CellWriter.GetValue(MinimumValue)
                        If MinimumValue.IsMissing = False Then
                            MeanKind.N = MeanKind.N + 1
                            Values(CInt(MeanKind.N)) = CDbl(ExtraData)
                            RowLabels(CInt(MeanKind.N)) = CStr(ObservationCount)
                            MeanKind.Mean = MeanKind.Mean + ExtraData
                        End If
                    End If
                    ' This is a separate If rather than ElseIf, so if BreakRow equals BreakCol,
                    ' the same value is added to both groups.
                    If RowCount = BreakCol Then
                        ' The same column reference is reused, because both groups come from one
                        ' column and differ only by break level.
                        MinimumValue.Row = ObservationCount
                        ExtraData = CellWriter.GetValue(MinimumValue)
                        If MinimumValue.IsMissing = False Then
                            AlternativeMeanKind.N = AlternativeMeanKind.N + 1
                            Residuals(CInt(AlternativeMeanKind.N)) = CDbl(ExtraData)
                            ColumnLabels(CInt(AlternativeMeanKind.N)) = CStr(ObservationCount)
                            AlternativeMeanKind.Mean = AlternativeMeanKind.Mean + ExtraData
                        End If
                    End If
                End If
            Next

        End Sub

    End Class
End Namespace
