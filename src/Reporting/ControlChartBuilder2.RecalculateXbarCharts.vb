' Recomputes the per-segment statistics behind the Xbar, range and standard-deviation charts, then
' hands off to the limit routines. It merges the calculation and chart row ranges and sizes every
' per-segment array by the number of calculation segments. It then reads each kept subgroup,
' either from the subgroup table (InputType 0) or record by record from rows that pass the filter
' and the chart rules. Each kept subgroup becomes one XbarTypes entry holding its mean, range,
' standard deviation and raw values, while per-segment running sums build up in shared arrays. A
' second pass turns those sums into averages in columns 0 to 3 of the grid arrays and copies them
' to their twin grids. On either early exit the sub sets _errorMessage and returns before any
' limit routine runs.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2
    ''' <summary>
    ''' Takes no arguments and returns nothing: it reads settings from _chartParams and from fields
    ''' such as Precision, Cycles, CellIndex and Generation, and writes all results back into shared
    ''' fields.
    ''' </summary>
    Private Sub RecalculateXbarCharts()
        Dim r As Integer
        Dim curSegment As Integer
        Dim k As Integer
        Dim lastRow As Integer

        ' Both row ranges are refreshed from RowStop before they are merged, so First and Last
        ' below cover both sets of rows.
        SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
        SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)
        ' First becomes the lower of the two range starts and Last the higher of the two ends,
        ' e.g. CalcRows 10..200 and ChartRows 1..150 give First 1 and Last 200.
        _chartParams.First = _chartParams.CalcRows.First
        _chartParams.Last = _chartParams.CalcRows.Last
        If _chartParams.ChartRows.Last > _chartParams.Last Then _chartParams.Last = _chartParams.ChartRows.Last
        If _chartParams.ChartRows.First < _chartParams.First Then _chartParams.First = _chartParams.ChartRows.First

        ' An empty or single-row span is rejected with Categories(116) before any array is
        ' allocated.
        If _chartParams.Last <= _chartParams.First Then
            _errorMessage = Categories(116)
            Exit Sub
        End If

        ' In subgroup-table input the table is built first, and its width becomes NumVars, so
        ' Moments and RawData below are sized for a full subgroup.
        If _chartParams.InputType = 0 Then
            ComputeSubgroupSizes()
            FillSubgroupTable()
            _chartParams.NumVars = _chartParams.SubgroupSize
        End If

        ' Every per-segment array is indexed 1 to Capacity by segment number; the two-dimensional
        ' grids also use column 0 and columns 1 to 3, which are filled in the per-segment pass
        ' further down.
        Capacity = _chartParams.CalcRows.NumSegments
        ReDim ScatterZ(Capacity)
        ReDim ScatterX(Capacity)
        ReDim ScatterY(Capacity)
        ReDim Dimensions(Capacity)
        ReDim Values(Capacity)
        ReDim GridA(Capacity, 3)
        ReDim _correlationMatrix(Capacity, 3)
        ReDim GridC(Capacity, 3)
        ReDim Spacings(Capacity)
        ReDim GridD(Capacity, 3)
        ReDim GridE(Capacity, 3)
        ReDim GridF(Capacity, 3)
        ReDim GridG(Capacity, 3)
        ReDim GridI(Capacity, 3)
        ReDim Profile(Capacity)
        ReDim Buffer1(Capacity)
        ReDim Buffer2(Capacity)

        ' GridH and GridJ are only reallocated when Precision is 1; with any other Precision they
        ' keep their earlier size and contents.
        If Precision = 1 Then
            ReDim GridH(Capacity, 3)
            ReDim GridJ(Capacity, 3)
        End If
        ReDim Buffer4(Capacity)
        ReDim Buffer3(Capacity)
        ReDim GridK(Capacity, 3)
        ReDim GridL(Capacity, 3)
        ReDim Pattern(Capacity)
        ReDim Ranks(Capacity)
        ' Moments holds the values of the subgroup currently being read and is overwritten for
        ' every row; only the entries of non-missing columns are read back.
        ReDim Moments(_chartParams.NumVars)

        ReDim _chartParams.mincount(Capacity)
        ReDim _chartParams.XCenter(Capacity)
        ReDim _chartParams.XSigma(Capacity)
        ReDim _chartParams.arbar(Capacity)
        ReDim _chartParams.axbar(Capacity)
        ReDim _chartParams.brbar(Capacity)
        ReDim _chartParams.bxbar(Capacity)
        ReDim _chartParams.rcenter(Capacity)
        ReDim _chartParams.rsigma(Capacity)
        ReDim _chartParams.Mean(Capacity)
        ReDim _chartParams.Sigma(Capacity)
        ReDim _chartParams.capcount(Capacity)
        ReDim _chartParams.cl3Lower(Capacity)
        ReDim _chartParams.cl3upper(Capacity)
        ReDim _chartParams.cl4lower(Capacity)
        ReDim _chartParams.cl4upper(Capacity)
        ReDim _chartParams.PrcntUs(Capacity)
        ReDim _chartParams.PrcntLs(Capacity)
        ReDim _chartParams.bin(Capacity, 7)
        ReDim _chartParams.bincount(Capacity, 7)
        ReDim _chartParams.cpk1(Capacity)
        ReDim _chartParams.cpk2(Capacity)
        ReDim _chartParams.cpk(Capacity)
        ReDim _chartParams.CP(Capacity)
        ReDim _chartParams.ztarget(Capacity)
        ReDim _chartParams.zlower(Capacity)
        ReDim _chartParams.zupper(Capacity)
        ReDim _chartParams.cpLower(Capacity)
        ReDim _chartParams.cpUpper(Capacity)
        ReDim _chartParams.cpkLower(Capacity)
        ReDim _chartParams.cpkUpper(Capacity)
        ReDim _chartParams.Freq(Capacity, 10)
        ReDim _chartParams.xbarLow(Capacity)
        ReDim _chartParams.xbarUp(Capacity)
        ReDim _chartParams.sbarLow(Capacity)
        ReDim _chartParams.sbarUp(Capacity)
        ReDim _chartParams.rbarLow(Capacity)
        ReDim _chartParams.rbarUp(Capacity)
        ReDim _chartParams.Count(Capacity)
        ReDim Buckets(Capacity)
        ReDim RankOrder(Capacity)
        ReDim PermutationIndex(Capacity)

        MaxRows = 1000
        [Step] = 0
        ReDim Residuals(MaxRows)

        ' Each low/high pair starts at the opposite extreme, +1.7E+308 for the low and -1.7E+308
        ' for the high, so that the first value passed to WidenRange can set both. Shift/Scale
        ' follow subgroup ranges, Fall/Rise subgroup means, and Damping/Baseline subgroup standard
        ' deviations.
        Shift = 1.7E+308 : Scale = -1.7E+308
        Fall = Shift : Rise = Scale
        Damping = 1.7E+308 : Baseline = -1.7E+308

        ' mincount starts at the full subgroup width so any smaller count of present values can
        ' replace it; MaxCount starts at 0 so any kept subgroup raises it.
        For Phase = 1 To Capacity
            _chartParams.mincount(Phase) = _chartParams.NumVars
        Next
        _chartParams.MaxCount = 0
        ' Rho and Omega follow the lowest and highest single value across all kept subgroups,
        ' whatever their segment.
        Omega = -1.7E+308
        Rho = 1.7E+308

        NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(34))

        ' XbarTypes, Names and _pointNotes are sized to Mode, the loop bound, so obscount, which
        ' rises by at most one per loop pass, always stays within them.
        If _chartParams.InputType = 0 Then
            ReDim Results(_chartParams.SubgroupSize)
            _chartParams.obscount = 0
            ReDim XbarTypes(Mode)
            ReDim Names(Mode)
            ReDim _pointNotes(Mode)

            For r = 1 To Mode
                ' Flags is reallocated on every pass, so each row starts with every column marked
                ' present before ReadSubgroup sets its flags.
                ReDim Flags(_chartParams.SubgroupSize)
                ' Every 1000 rows the UI gets a chance to process messages, and a progress note
                ' with the current row number is appended.
                If r Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1082912) & r)
                End If
                ' MinColumns comes back as the count of missing cells. When a label column is in
                ' use, its own missing flag is subtracted so that only value columns decide
                ' whether the row is kept. For example, with SubgroupSize 5, a row with all five
                ' values missing is skipped, while a row with four missing is kept.
                CellWriter.ReadSubgroup(r, _chartParams.SubgroupSize, Matrix, Flags, Results, MinColumns)
                If MinColumns <> 0 AndAlso _chartParams.LabelVar > 0 Then
                    If ValueEntries(_labelVarIndex).IsMissing Then MinColumns = MinColumns - 1
                End If
                If MinColumns < _chartParams.SubgroupSize Then
                    _chartParams.obscount = _chartParams.obscount + 1
                    TrialCount = _chartParams.obscount
                    XbarTypes(_chartParams.obscount).Row = r
                    XbarTypes(_chartParams.obscount).Segment = -1
                    ' Segment ends as the last segment whose rFirst is at or before the row:
                    ' positive if the row also lies at or before that segment's RLast, negative if
                    ' it lies past it, and -1 if it lies before every segment. With segments 1..50
                    ' and 51..100, row 60 gets 2 and row 120 gets -2.
                    For PageNumber = 1 To _chartParams.CalcRows.NumSegments
                        If _chartParams.CalcRows.rFirst(PageNumber) <= r Then
                            If r <= _chartParams.CalcRows.RLast(PageNumber) Then
                                XbarTypes(_chartParams.obscount).Segment = PageNumber
                            Else
                                XbarTypes(_chartParams.obscount).Segment = -PageNumber
                            End If
                        End If
                    Next
                    ' Phase is this row's segment; every per-segment sum below is guarded by Phase
                    ' > 0, so rows outside the calculation segments still become points but add
                    ' nothing to the statistics.
                    Phase = XbarTypes(_chartParams.obscount).Segment
                    XbarTypes(_chartParams.obscount).Missing = MinColumns

                    If _chartParams.LabelVar > 0 Then
                        ' The label sits in the matrix column just after the subgroup values and
                        ' the point label two columns after; an empty label falls back to the row
                        ' number as text.
                        FilePath = Matrix(r, _chartParams.SubgroupSize + 1)
                        If FilePath > "" Then
                            Names(_chartParams.obscount) = FilePath
                        Else
                            Names(_chartParams.obscount) = Format(r, "")
                        End If
                    Else
                        Names(_chartParams.obscount) = Format(r, "")
                    End If

                    If _chartParams.PointLabelVar > 0 Then
                        FilePath = Matrix(r, _chartParams.SubgroupSize + 2)
                        If FilePath > "" Then
                            _pointNotes(_chartParams.obscount) = FilePath
                        Else
                            _pointNotes(_chartParams.obscount) = ""
                        End If
                    Else
                        _pointNotes(_chartParams.obscount) = ""
                    End If

                    ' Undershoot collects the sum of the present values and later becomes the
                    ' mean; Excess and Headroom start at opposite extremes and are passed to
                    ' WidenRange with every value.
                    ColumnCount = 0 : Undershoot = 0
                    Excess = 1.7E+308
                    Headroom = -1.7E+308
                    With XbarTypes(TrialCount)
                        ' RawData is widened to the full subgroup, filled with only the present
                        ' values packed from index 1, then cut back to ColumnCount, so its length
                        ' always equals NumRawData.
                        ReDim Preserve .RawData(_chartParams.NumVars)
                        For PageNumber = 1 To _chartParams.NumVars
                            If Not Flags(PageNumber) Then
                                Peak = Results(PageNumber)
                                Moments(PageNumber) = Peak
                                MathHelper.WidenRange(Peak, Rho, Omega)
                                MathHelper.WidenRange(Peak, Excess, Headroom)
                                Undershoot = Undershoot + Moments(PageNumber)
                                ColumnCount = ColumnCount + 1
                                .RawData(ColumnCount) = Peak
                            End If
                        Next
                        .NumRawData = ColumnCount
                        ReDim Preserve .RawData(ColumnCount)
                        ' The subgroup range is Headroom minus Excess; for values 4, 6 and 8 this
                        ' gives 8 - 4 = 4.
                        .Range = Headroom - Excess
                    End With
                    ' Per-segment sums: count of subgroups, count of values (Dimensions), sum of
                    ' values (GridK column 1) and sum of ranges (Values). These later yield the
                    ' grand mean and the average range.
                    If Phase > 0 Then
                        _chartParams.Count(Phase) = _chartParams.Count(Phase) + 1
                        Dimensions(Phase) = Dimensions(Phase) + ColumnCount
                        GridK(Phase, 1) = GridK(Phase, 1) + Undershoot
                        Values(Phase) = Values(Phase) + XbarTypes(TrialCount).Range
                    End If
                    XbarTypes(TrialCount).Count = ColumnCount
                    ' The mean divides the sum by the number of present values, e.g. (4 + 6 + 8) /
                    ' 3 = 6, and replaces the sum in Undershoot, which the deviation loop below
                    ' relies on.
                    Undershoot = Undershoot / ColumnCount
                    XbarTypes(TrialCount).xbar = Undershoot
                    ' The moving-average and EWMA fields are preset to -1.7E+308, which later code
                    ' treats as "no value yet" for this point.
                    If _chartParams.ShowMA = 1 Then
                        XbarTypes(TrialCount).Ewmaxbar = -1.7E+308
                        XbarTypes(TrialCount).ExLimits.Upper = -1.7E+308
                        XbarTypes(TrialCount).ExLimits.Lower = -1.7E+308
                    End If
                    If _chartParams.ShowEwmaXbar = 1 Then
                        XbarTypes(TrialCount).Ewmaxbar = -1.7E+308
                        XbarTypes(TrialCount).ExLimits.Upper = -1.7E+308
                        XbarTypes(TrialCount).ExLimits.Lower = -1.7E+308
                    End If
                    If _chartParams.ShowEwmaR = 1 Then
                        XbarTypes(TrialCount).EwmaRbar = -1.7E+308
                        XbarTypes(TrialCount).ErLimits.Upper = -1.7E+308
                        XbarTypes(TrialCount).ErLimits.Lower = -1.7E+308
                    End If
                    ' The overall bounds of subgroup ranges and subgroup means are widened with
                    ' this subgroup's values.
                    MathHelper.WidenRange(XbarTypes(TrialCount).Range, Shift, Scale)
                    MathHelper.WidenRange(XbarTypes(TrialCount).xbar, Fall, Rise)

                    If ColumnCount > 0 And Phase > 0 Then
                        If ColumnCount < _chartParams.mincount(Phase) Then _chartParams.mincount(Phase) = ColumnCount
                    End If
                    If ColumnCount > _chartParams.MaxCount Then
                        _chartParams.MaxCount = ColumnCount
                    End If
                    ' Buckets keeps the largest subgroup size per segment, and Ranks counts the
                    ' kept subgroups per segment, as Count does.
                    If Phase > 0 AndAlso ColumnCount > Buckets(Phase) Then Buckets(Phase) = ColumnCount
                    If Phase > 0 Then
                        Ranks(Phase) = Ranks(Phase) + 1
                    End If
                    ' Subgroups with two or more values get a sample standard deviation, and their
                    ' squared deviations feed the pooled sums; single-value subgroups instead feed
                    ' the individual-value sums in the Else branch.
                    If ColumnCount > 1 Then
                        If Phase > 0 Then Pattern(Phase) = Pattern(Phase) + 1
                        ' ElementCount is 0 only for the first present value, so SsTotalCount and
                        ' Buffer2 grow by one for each value after the first, i.e. by ColumnCount
                        ' - 1 per subgroup.
                        ElementCount = 0
                        XbarTypes(TrialCount).SD = 0
                        For PageNumber = 1 To _chartParams.NumVars
                            If Not Flags(PageNumber) Then
                                Spacing = Moments(PageNumber) - Undershoot
                                Spacing = Spacing * Spacing
                                XbarTypes(TrialCount).SSTotal = XbarTypes(TrialCount).SSTotal + Spacing
                                If Phase > 0 Then Buffer1(Phase) = Buffer1(Phase) + Spacing
                                XbarTypes(TrialCount).SD = XbarTypes(TrialCount).SD + Spacing
                                If ElementCount = 1 Then
                                    XbarTypes(TrialCount).SsTotalCount = XbarTypes(TrialCount).SsTotalCount + 1
                                    If Phase > 0 Then Buffer2(Phase) = Buffer2(Phase) + 1
                                End If
                                ElementCount = 1
                            End If
                        Next
                        ' For 4, 6 and 8 the squared deviations are 4, 0 and 4. Buffer1 gets 8,
                        ' Buffer2 and Buffer4 each get 2, SD becomes sqrt(8 / 2) = 2, and Buffer3
                        ' gets 2 * 2 * 2 = 8.
                        If Phase > 0 Then Buffer4(Phase) = Buffer4(Phase) + (ColumnCount - 1)
                        ' A subgroup whose values are all equal keeps SD at 0 and is left out of
                        ' the SD bounds and of the Spacings sum, though its n - 1 is still added
                        ' to Buffer4.
                        If XbarTypes(TrialCount).SD > 0 Then
                            XbarTypes(TrialCount).SD = Sqrt(XbarTypes(TrialCount).SD / (ColumnCount - 1))
                            If Phase > 0 Then
                                Buffer3(Phase) = Buffer3(Phase) + XbarTypes(TrialCount).SD * XbarTypes(TrialCount).SD * (ColumnCount - 1)
                            End If
                            MathHelper.WidenRange(XbarTypes(TrialCount).SD, Damping, Baseline)
                            If Phase > 0 Then Spacings(Phase) = Spacings(Phase) + XbarTypes(TrialCount).SD
                        End If
                    Else
                        ' Single-value subgroups add to a count (ScatterX), a sum (ScatterZ) and a
                        ' sum of squares (ScatterY), but only when the first column holds the
                        ' value, since Moments(1) is the value read.
                        If Not Flags(1) Then
                            If Phase > 0 Then ScatterX(Phase) = ScatterX(Phase) + 1
                            If Phase > 0 Then ScatterZ(Phase) = ScatterZ(Phase) + Moments(1)
                            If Phase > 0 Then ScatterY(Phase) = ScatterY(Phase) + Moments(1) * Moments(1)
                        End If
                    End If
                End If
            Next r
        Else
            ' In record input each kept record is one point. XbarTypes, Names and _pointNotes are
            ' sized to Last, because at most one point is added per row from First to Last.
            ReDim Results(MinRows)
            _chartParams.obscount = 0
            ReDim XbarTypes(_chartParams.Last)
            ReDim Names(_chartParams.Last)
            ReDim _pointNotes(_chartParams.Last)
            For [Option] = _chartParams.First To _chartParams.Last
                If [Option] Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & [Option])
                End If
                ' A record is used only if it passes both the row filter and the chart's own keep
                ' rule.
                If FilterEngine.IsRowAllowed([Option]) Then
                    IsActive = ControlChartRules.KeepsRow([Option], _chartParams)
                    If IsActive Then
                        ' ReadRecord fills ValueEntries with each chart variable's missing flag
                        ' and column number (VarNo) and fills Results with the record's values.
                        ' Missing label and point-label cells are removed from MinColumns, so only
                        ' value columns decide whether the record is kept.
                        CellWriter.ReadRecord([Option], _labelVarIndex, ValueEntries, Results, MinColumns)
                        If MinColumns <> 0 Then
                            If _chartParams.LabelVar > 0 Then
                                If ValueEntries(Ordinal).IsMissing Then MinColumns = MinColumns - 1
                            End If
                            If _chartParams.PointLabelVar > 0 Then
                                If ValueEntries(Reference).IsMissing Then MinColumns = MinColumns - 1
                            End If
                        End If
                        If MinColumns < _chartParams.NumVars Then
                            _chartParams.obscount = _chartParams.obscount + 1
                            TrialCount = _chartParams.obscount
                            XbarTypes(_chartParams.obscount).Row = [Option]
                            XbarTypes(_chartParams.obscount).Segment = -1
                            For PageNumber = 1 To _chartParams.CalcRows.NumSegments
                                If _chartParams.CalcRows.rFirst(PageNumber) <= [Option] Then
                                    If [Option] <= _chartParams.CalcRows.RLast(PageNumber) Then
                                        XbarTypes(_chartParams.obscount).Segment = PageNumber
                                    Else
                                        XbarTypes(_chartParams.obscount).Segment = -PageNumber
                                    End If
                                End If
                            Next
                            Phase = XbarTypes(_chartParams.obscount).Segment
                            XbarTypes(_chartParams.obscount).Missing = MinColumns

                            If _chartParams.LabelVar > 0 Then
                                ' Unlike the subgroup branch, labels here come from the record
                                ' itself at their variable positions, and the row number is used
                                ' when a label is empty.
                                FilePath = Results(_chartParams.LabelVar)
                                If FilePath > "" Then
                                    Names(_chartParams.obscount) = FilePath
                                Else
                                    Names(_chartParams.obscount) = Format([Option], "")
                                End If
                            Else
                                Names(_chartParams.obscount) = Format([Option], "")
                            End If

                            If _chartParams.PointLabelVar > 0 Then
                                FilePath = Results(_chartParams.PointLabelVar)
                                If FilePath > "" Then
                                    _pointNotes(_chartParams.obscount) = FilePath
                                Else
                                    _pointNotes(_chartParams.obscount) = ""
                                End If
                            Else
                                _pointNotes(_chartParams.obscount) = ""
                            End If

                            ColumnCount = 0
                            Undershoot = 0
                            Excess = 1.7E+308
                            Headroom = -1.7E+308

                            With XbarTypes(TrialCount)
                                ReDim Preserve .RawData(_chartParams.NumVars)
                                ' Values are taken through each entry's VarNo, so Moments and
                                ' RawData keep chart-variable order regardless of where the
                                ' variables sit in the record.
                                For PageNumber = 1 To _chartParams.NumVars
                                    If Not ValueEntries(PageNumber).IsMissing Then
                                        Peak = Results(ValueEntries(PageNumber).VarNo)
                                        Moments(PageNumber) = Peak
                                        MathHelper.WidenRange(Peak, Rho, Omega)
                                        MathHelper.WidenRange(Peak, Excess, Headroom)
                                        Undershoot = Undershoot + Moments(PageNumber)
                                        ColumnCount = ColumnCount + 1
                                        .RawData(ColumnCount) = Peak
                                    End If
                                Next
                                .NumRawData = ColumnCount
                                ReDim Preserve .RawData(ColumnCount)
                                .Range = Headroom - Excess
                            End With
                            ' The per-segment sums, bounds and deviation logic below match the
                            ' subgroup branch step for step, with ValueEntries flags in place of
                            ' Flags.
                            If Phase > 0 Then
                                _chartParams.Count(Phase) = _chartParams.Count(Phase) + 1
                                Dimensions(Phase) = Dimensions(Phase) + ColumnCount
                                GridK(Phase, 1) = GridK(Phase, 1) + Undershoot
                                Values(Phase) = Values(Phase) + XbarTypes(TrialCount).Range
                            End If

                            XbarTypes(TrialCount).Count = ColumnCount
                            Undershoot = Undershoot / ColumnCount
                            XbarTypes(TrialCount).xbar = Undershoot
                            If _chartParams.ShowMA = 1 Then
                                XbarTypes(TrialCount).Ewmaxbar = -1.7E+308
                                XbarTypes(TrialCount).ExLimits.Upper = -1.7E+308
                                XbarTypes(TrialCount).ExLimits.Lower = -1.7E+308
                            End If
                            If _chartParams.ShowEwmaXbar = 1 Then
                                XbarTypes(TrialCount).Ewmaxbar = -1.7E+308
                                XbarTypes(TrialCount).ExLimits.Upper = -1.7E+308
                                XbarTypes(TrialCount).ExLimits.Lower = -1.7E+308
                            End If
                            If _chartParams.ShowEwmaR = 1 Then
                                XbarTypes(TrialCount).EwmaRbar = -1.7E+308
                                XbarTypes(TrialCount).ErLimits.Upper = -1.7E+308
                                XbarTypes(TrialCount).ErLimits.Lower = -1.7E+308
                            End If

                            MathHelper.WidenRange(XbarTypes(TrialCount).Range, Shift, Scale)
                            MathHelper.WidenRange(XbarTypes(TrialCount).xbar, Fall, Rise)
                            If ColumnCount > 0 And Phase > 0 Then
                                If ColumnCount < _chartParams.mincount(Phase) Then _chartParams.mincount(Phase) = ColumnCount
                            End If
                            If ColumnCount > _chartParams.MaxCount Then
                                _chartParams.MaxCount = ColumnCount
                            End If
                            If Phase > 0 AndAlso ColumnCount > Buckets(Phase) Then Buckets(Phase) = ColumnCount
                            If Phase > 0 Then
                                Ranks(Phase) = Ranks(Phase) + 1
                            End If
                            If ColumnCount > 1 Then
                                If Phase > 0 Then Pattern(Phase) = Pattern(Phase) + 1
                                ElementCount = 0
                                XbarTypes(TrialCount).SD = 0
                                For PageNumber = 1 To _chartParams.NumVars
                                    If Not ValueEntries(PageNumber).IsMissing Then
                                        Spacing = Moments(PageNumber) - Undershoot
                                        Spacing = Spacing * Spacing
                                        XbarTypes(TrialCount).SSTotal = XbarTypes(TrialCount).SSTotal + Spacing
                                        If Phase > 0 Then Buffer1(Phase) = Buffer1(Phase) + Spacing
                                        XbarTypes(TrialCount).SD = XbarTypes(TrialCount).SD + Spacing
                                        If ElementCount = 1 Then
                                            XbarTypes(TrialCount).SsTotalCount = XbarTypes(TrialCount).SsTotalCount + 1
                                            If Phase > 0 Then Buffer2(Phase) = Buffer2(Phase) + 1
                                        End If
                                        ElementCount = 1
                                    End If
                                Next
                                If Phase > 0 Then Buffer4(Phase) = Buffer4(Phase) + (ColumnCount - 1)
                                If XbarTypes(TrialCount).SD > 0 Then
                                    XbarTypes(TrialCount).SD = Sqrt(XbarTypes(TrialCount).SD / (ColumnCount - 1))
                                    If Phase > 0 Then
                                        Buffer3(Phase) = Buffer3(Phase) + XbarTypes(TrialCount).SD * XbarTypes(TrialCount).SD * (ColumnCount - 1)
                                    End If
                                    MathHelper.WidenRange(XbarTypes(TrialCount).SD, Damping, Baseline)
                                    If Phase > 0 Then Spacings(Phase) = Spacings(Phase) + XbarTypes(TrialCount).SD
                                End If
                            Else
                                If Not ValueEntries(1).IsMissing Then
                                    If Phase > 0 Then ScatterX(Phase) = ScatterX(Phase) + 1
                                    If Phase > 0 Then ScatterZ(Phase) = ScatterZ(Phase) + Moments(1)
                                    If Phase > 0 Then ScatterY(Phase) = ScatterY(Phase) + Moments(1) * Moments(1)
                                End If
                            End If
                        End If
                    End If
                End If
            Next [Option]
            ' When every kept record has a single value and the calculation method is 1 or 3, the
            ' first variable of the record just before First is read into Confidence. It seeds the
            ' moving range so that the first point in range also gets a range; -1.7E+308 marks it
            ' as missing.
            If _chartParams.MaxCount = 1 AndAlso (_chartParams.CalcRows.Method = 1 Or _chartParams.CalcRows.Method = 3) Then
                If _chartParams.First > 1 Then
                    ReDim Outputs(1)
                    CellWriter.ReadRecord(_chartParams.First - 1, _labelVarIndex, ValueEntries, Outputs, MinColumns)
                    If Not ValueEntries(1).IsMissing Then
                        Confidence = Outputs(ValueEntries(1).VarNo)
                    Else
                        Confidence = -1.7E+308
                    End If
                End If
            End If
        End If

        ' LeftIndices ends as the highest row and RightIndices as the lowest row seen in each
        ' segment. Abs(Segment) counts rows past a segment's end toward that segment, and a
        ' segment with no rows keeps 0 and Last.
        If Generation Then
            ReDim RightIndices(Capacity)
            For Phase = 1 To Capacity
                RightIndices(Phase) = _chartParams.Last
            Next
            ReDim LeftIndices(Capacity)
            For TrialCount = 1 To _chartParams.obscount
                Phase = Abs(XbarTypes(TrialCount).Segment)
                If Phase > 0 Then
                    [Option] = XbarTypes(TrialCount).Row
                    If [Option] > LeftIndices(Phase) Then
                        LeftIndices(Phase) = [Option]
                    End If
                    If [Option] < RightIndices(Phase) Then
                        RightIndices(Phase) = [Option]
                    End If
                End If
            Next
        End If

        ProgressReporter.DoEvents()
        ' No kept point, or no point with any value, stops here with Categories(117); the limit
        ' routines are never reached.
        If _chartParams.MaxCount <= 0 Or _chartParams.obscount < 1 Then
            _errorMessage = Categories(117)
            Exit Sub
        End If

        ' XbarTypes is trimmed to the points actually kept, so later loops can run 1 to obscount
        ' over the array's full length.
        ReDim Preserve XbarTypes(_chartParams.obscount)
        For Phase = 1 To Capacity
            ' The GetD2, GetD3, GetC4 and GetF1 factors are taken for the largest subgroup size.
            ' With single values size 2 is used, matching a moving range over two consecutive
            ' points.
            If _chartParams.MaxCount > 1 Then
                Delta = NormalDistribution.GetD2(_chartParams.MaxCount, XValues)
                Lambda = NormalDistribution.GetD3(_chartParams.MaxCount, YValues)
                Moment = NormalDistribution.GetC4(_chartParams.MaxCount)
                _chartParams.f1mc = NormalDistribution.GetF1(_chartParams.MaxCount, Moment)
            Else
                Delta = NormalDistribution.GetD2(2, XValues)
                Lambda = NormalDistribution.GetD3(2, YValues)
                Moment = NormalDistribution.GetC4(2)
                _chartParams.f1mc = NormalDistribution.GetF1(2, Moment)
            End If

            ' Profile is the pooled variance, the sum of squared deviations over the sum of n - 1
            ' in the segment. For a single subgroup 4, 6, 8 this is 8 / 2 = 4, and GridH column 1
            ' gets sqrt(8 / 2) = 2.
            If Buffer2(Phase) > 1 Then
                Profile(Phase) = Buffer1(Phase) / Buffer2(Phase)
                If Precision = 1 Then
                    GridH(Phase, 1) = Sqrt(Buffer3(Phase) / Buffer4(Phase))
                End If
            Else
                Profile(Phase) = 0
                GridH(Phase, 1) = 0
            End If
            ' With only single values the range chart is switched off and each point's Range is
            ' replaced by a moving range within this segment. ScaleY holds the previous value; it
            ' starts from the Confidence seed or from -1.7E+308 when there is none.
            If _chartParams.MaxCount = 1 Then
                _chartParams.RangeChart = 0
                NoteWriter.AppendText(_panel.RichTextBox_Notes, Categories(133))
                Iterations = 0 : Residual = 0
                If _chartParams.CalcRows.Method = 1 Or _chartParams.CalcRows.Method = 3 Then
                    If _chartParams.First > 1 Then
                        ScaleY = Confidence
                    Else
                        ScaleY = -1.7E+308
                    End If
                Else
                    ScaleY = -1.7E+308
                End If

                For TrialCount = 1 To _chartParams.obscount
                    If TrialCount Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & TrialCount)
                    End If
                    ' Only points whose Segment equals this Phase join the chain, so
                    ' negative-segment points never get a moving range.
                    If XbarTypes(TrialCount).Segment = Phase Then
                        Amplitude = XbarTypes(TrialCount).xbar
                        If ScaleY <> -1.7E+308 And Amplitude <> -1.7E+308 Then
                            Iterations = Iterations + 1
                            ' Means 10, 13 and 11 with no seed give ranges missing, 3 and 2, so
                            ' Values for this segment becomes (3 + 2) / 2 = 2.5.
                            XbarTypes(TrialCount).Range = Abs(ScaleY - Amplitude)
                            MathHelper.WidenRange(XbarTypes(TrialCount).Range, Shift, Scale)
                            Residual = Residual + XbarTypes(TrialCount).Range
                        Else
                            XbarTypes(TrialCount).Range = -1.7E+308
                        End If
                        ' A missing value does not break the chain: ScaleY keeps the last present
                        ' value, and the next present point is measured against it.
                        If Amplitude <> -1.7E+308 Then ScaleY = Amplitude
                    End If
                Next
                ProgressReporter.DoEvents()
                If Iterations > 0 Then
                    Values(Phase) = Residual / Iterations
                Else
                    Values(Phase) = 0
                End If
            End If
            ' The grand mean is the sum of all values over the count of values, not the mean of
            ' subgroup means. Subgroups {4, 6, 8} and {10} give 28 / 4 = 7, not (6 + 10) / 2 = 8.
            If Dimensions(Phase) > 0 Then
                GridJ(Phase, 1) = GridK(Phase, 1) / Dimensions(Phase)
                GridJ(Phase, 2) = GridJ(Phase, 1)
                GridJ(Phase, 3) = GridJ(Phase, 1)
            End If
            ' Column 2 of _correlationMatrix holds the average range (sum of ranges over subgroup
            ' count) and column 3 of GridE the average SD. Column 1 of GridE takes the pooled SD
            ' from GridH column 1.
            If _chartParams.Count(Phase) > 0 Then
                If _chartParams.MaxCount > 1 Then
                    _correlationMatrix(Phase, 2) = Values(Phase) / _chartParams.Count(Phase)
                    _correlationMatrix(Phase, 3) = _correlationMatrix(Phase, 2)
                    _correlationMatrix(Phase, 1) = _correlationMatrix(Phase, 2)
                    GridE(Phase, 3) = Spacings(Phase) / _chartParams.Count(Phase)
                    GridE(Phase, 2) = GridE(Phase, 3)
                    GridE(Phase, 1) = GridH(Phase, 1)
                Else
                    ' For single values Values already holds the average moving range, so it is
                    ' copied without dividing by the count.
                    _correlationMatrix(Phase, 2) = Values(Phase)
                    _correlationMatrix(Phase, 3) = Values(Phase)
                    _correlationMatrix(Phase, 1) = Values(Phase)
                    GridE(Phase, 3) = 0
                    GridE(Phase, 2) = 0
                    ' The individual-value SD is sqrt((sum of squares - mean² * n) / (n - 1)). For
                    ' 2, 4 and 6 this is sqrt((56 - 16 * 3) / 2) = 2, and GridH column 1 becomes
                    ' that divided by GetC4(n). Small negatives from rounding are clamped to 0
                    ' before the square root.
                    If ScatterX(Phase) > 1 Then
                        ScatterZ(Phase) = ScatterZ(Phase) / ScatterX(Phase)
                        GridE(Phase, 1) = (ScatterY(Phase) - ScatterZ(Phase) * ScatterZ(Phase) * ScatterX(Phase)) / (ScatterX(Phase) - 1)
                        If GridE(Phase, 1) < 0 Then GridE(Phase, 1) = 0
                        GridE(Phase, 1) = Sqrt(GridE(Phase, 1))
                        Depth = NormalDistribution.GetC4(ScatterX(Phase))
                        GridH(Phase, 1) = GridE(Phase, 1) / Depth
                    End If
                End If
            End If
            ' _columnIndex selects which sigma column is copied into column 0 after this loop: 2
            ' or 3 when Cycles is 0, depending on RangeChart, 1 when Cycles is 1, and 0 (the fixed
            ' or staged sigma) for 2 or 3. Because RangeChart can be cleared inside this loop, the
            ' value left after the last segment is the one used.
            Select Case Cycles
                Case 0
                    If _chartParams.RangeChart = 0 Then
                        _columnIndex = 2
                    Else
                        _columnIndex = 3
                    End If
                Case 1
                    _columnIndex = 1
                Case 2, 3
                    _columnIndex = 0
            End Select

            ' Area is the GetC4 factor and Beta the GetD2 factor for the size chosen above; d3mc
            ' keeps the GetD3 factor for the limit routines.
            Area = Moment
            _chartParams.d3mc = Lambda
            Beta = Delta
            ' Column 0 holds the fixed or staged sigma. When EndIndex = 0 it is 0. StageType 0
            ' uses FixedSigma. Otherwise each segment takes its own UpperBounds entry, and
            ' segments after ColumnIndex reuse UpperBounds(ColumnIndex), the last sigma entered.
            If Precision = 1 Then
                If EndIndex = 0 Then
                    GridH(Phase, 0) = 0
                Else
                    Select Case _chartParams.StageType
                        Case 0
                            GridH(Phase, 0) = _chartParams.FixedSigma
                        Case Else
                            If Phase <= ColumnIndex Then
                                GridH(Phase, 0) = UpperBounds(Phase)
                            Else
                                GridH(Phase, 0) = UpperBounds(ColumnIndex)
                            End If
                    End Select
                End If
            End If

            ' From the column 0 sigma, _correlationMatrix column 0 becomes sigma * GetD2 factor,
            ' and GridE column 0 becomes sigma, or sigma * GetC4 factor unless CellIndex is 1.
            _correlationMatrix(Phase, 0) = GridH(Phase, 0) * Beta
            If CellIndex = 1 Then
                GridE(Phase, 0) = GridH(Phase, 0)
            Else
                GridE(Phase, 0) = GridH(Phase, 0) * Area
            End If
            If Precision = 1 Then
                ' Column 0 of GridJ holds the fixed or staged mean, picked in the same way as the
                ' sigma above but with RowIndex and LowerBounds, or 0 when FixedMeanInt is 0.
                If _chartParams.FixedMeanInt = 0 Then
                    GridJ(Phase, 0) = 0
                Else
                    Select Case _chartParams.StageType
                        Case 0
                            GridJ(Phase, 0) = _chartParams.fixedxbar
                        Case Else
                            If Phase <= RowIndex Then
                                GridJ(Phase, 0) = LowerBounds(Phase)
                            Else
                                GridJ(Phase, 0) = LowerBounds(RowIndex)
                            End If
                    End Select
                End If
            End If
            ProgressReporter.DoEvents()
            ' Column 0 of each computed grid is copied into its twin (GridH to GridG, GridE to
            ' GridD, GridJ to GridK, _correlationMatrix to GridA). GridK column 0 is overwritten
            ' here only after its column 1 sum has become the GridJ mean.
            GridG(Phase, 0) = GridH(Phase, 0)
            GridA(Phase, 0) = _correlationMatrix(Phase, 0)
            GridD(Phase, 0) = GridE(Phase, 0)
            GridK(Phase, 0) = GridJ(Phase, 0)
            ' Columns 2 and 3 of GridH are sigma estimates from the average range over the GetD2
            ' factor and from the average SD over the GetC4 factor. For example, an average range
            ' of 4 with a factor of 2 gives 2.
            GridH(Phase, 2) = _correlationMatrix(Phase, 2) / Beta
            GridH(Phase, 3) = GridE(Phase, 3) / Area
            ' For real subgroups GridH column 1 is reset to the pooled SD in GridE column 1; for
            ' single values it keeps the GetC4-corrected value set above.
            If _chartParams.MaxCount > 1 Then GridH(Phase, 1) = GridE(Phase, 1)
            For PageNumber = 1 To 3
                GridG(Phase, PageNumber) = GridH(Phase, PageNumber)
                GridD(Phase, PageNumber) = GridE(Phase, PageNumber)
                GridK(Phase, PageNumber) = GridJ(Phase, PageNumber)
                GridA(Phase, PageNumber) = _correlationMatrix(Phase, PageNumber)
            Next
        Next Phase

        ' After every segment is done, column 0 of GridH takes the sigma column chosen by
        ' _columnIndex from the GridG copy. Column 0 of GridJ takes the computed grand mean, or
        ' the fixed mean when one is set.
        If Precision = 1 Then
            For Phase = 1 To Capacity
                GridH(Phase, 0) = GridG(Phase, _columnIndex)
                If _chartParams.FixedMeanInt = 0 Then
                    GridJ(Phase, 0) = GridK(Phase, 1)
                Else
                    GridJ(Phase, 0) = GridK(Phase, 0)
                End If
            Next
        End If
        ' For multi-segment charts, Comment gets one entry per segment change, giving the index of
        ' the last point before the change. That index is the point's position in XbarTypes, not
        ' its sheet row.
        If Precision = 2 Then
            If Capacity > 1 Then
                curSegment = XbarTypes(1).Segment
                For k = 1 To _chartParams.obscount
                    If XbarTypes(k).Segment <> curSegment Then
                        lastRow = k - 1
                        Comment = Comment & StringTable.GetString(50054) & lastRow.ToString() & StringTable.GetString(920824)
                        curSegment = XbarTypes(k).Segment
                    End If
                Next
            Else
                Comment = ""
            End If
        End If

        'Check MA range
        _chartParams.MAmin = 1.7E+308
        _chartParams.MAmax = -1.7E+308
        _chartParams.xewmamin = 1.7E+308
        _chartParams.xewmamax = -1.7E+308
        _chartParams.REWMAmin = 1.7E+308
        _chartParams.REWMAmax = -1.7E+308
        ' ChartType must be 1 while ComputeXbarLimits and the first CountExceptions run, and 0 for
        ' ComputeControlLimits and the second CountExceptions. Each CountExceptions call sees the
        ' ChartType set just before it, so the order of these calls matters.
        [Decimal] = 1
        _chartParams.ChartType = 1
        ComputeXbarLimits()
        CountExceptions()
        _chartParams.ChartType = 0
        ComputeControlLimits()
        CountExceptions()
        ' ComputeLimits runs last, after both exception counts, with ChartType left at 0.
        ComputeLimits()

    End Sub

End Class
End Namespace
