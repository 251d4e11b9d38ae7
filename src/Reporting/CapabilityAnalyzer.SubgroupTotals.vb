' Builds per-subgroup records and per-segment sums for an X-bar style chart, then derives several
' sigma and mean estimates for each segment before calling ComputeControlLimits and
' ComputeCapability. Rows come either from a subgroup grid (InputType 0, one row per subgroup) or
' from filtered data rows whose columns are mapped through Values. Both paths fill XBars with each
' kept subgroup's values, mean, range and SD, and add into per-segment accumulators indexed by
' segment number. Each segment then gets four estimates in every 2-D array: column 0 from fixed or
' supplied values, 1 from pooled deviations or individual values, 2 from the average range and 3
' from the average SD. All of this lives in class-level fields, so the filled arrays remain after
' the method returns.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer


    ''' <summary>
    ''' Has two early exits, each storing a Headers entry in FileName: one when the combined row
    ''' span is empty, and one when no subgroup could be accepted.
    ''' </summary>
    Private Sub BuildXbarChart()

        ' Both row ranges are set from the same RowStop before their bounds and segment lists are
        ' read below.
        Call ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
        Call ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)

        ' First and Last become the union of the calculation and chart ranges. For example, calc
        ' rows 10..50 and chart rows 5..40 give First = 5 and Last = 50.
        _chartParams.First = _chartParams.CalcRows.First
        _chartParams.Last = _chartParams.CalcRows.Last
        If _chartParams.ChartRows.Last > _chartParams.Last Then
            _chartParams.Last = _chartParams.ChartRows.Last
        End If
        If _chartParams.ChartRows.First < _chartParams.First Then
            _chartParams.First = _chartParams.ChartRows.First
        End If
        ' A span of zero or one row (Last <= First) stops here, before any array is allocated.
        If _chartParams.Last <= _chartParams.First Then

            FileName = Headers(116)

            Exit Sub
        End If


        ' In the grid path, NumVars must equal SubgroupSize before Moments is sized below, because
        ' the value loops run from 1 to NumVars.
        If _chartParams.InputType = 0 Then
            Call ComputeSubgroupSizes()
            Call BuildGrid()
            _chartParams.NumVars = _chartParams.SubgroupSize

        End If

        'allocate arrays

        Attempt = _chartParams.CalcRows.NumSegments

        ' Per-segment arrays are sized by the segment count in Attempt and indexed 1..Attempt by
        ' segment number. Index 0 is unused in the 1-D accumulators.
        ReDim CenterValues(Attempt)
        ReDim LeftValues(Attempt)
        ReDim RightValues(Attempt)
        ReDim Ids(Attempt)
        ReDim Timeline(Attempt)
        ' The (segment, 0..3) arrays keep one estimate per column. Column 0 comes from fixed or
        ' supplied settings, 1 from pooled or individual deviations, 2 from the average range and
        ' 3 from the average subgroup SD.
        ReDim Matrix(Attempt, 3)
        ReDim Covariance(Attempt, 3)
        ReDim Jacobian(Attempt, 3)
        ReDim Profile(Attempt)
        ReDim InfluenceLine(Attempt, 3)
        ReDim Weighting(Attempt, 3)
        ReDim Flexibility(Attempt, 3)
        ReDim _decimals(Attempt, 3)
        ReDim Rigidity(Attempt, 3)
        ReDim Readings(Attempt)
        ReDim Angles(Attempt)
        ReDim Phases(Attempt)
        ' Compliance and Factors2D are reallocated only when ItemCount = 1; otherwise they keep
        ' whatever contents they already hold.
        If ItemCount = 1 Then
            ReDim Compliance(Attempt, 3)
            ReDim Factors2D(Attempt, 3)
        End If
        ReDim Periods(Attempt)
        ReDim Amplitudes(Attempt)
        ReDim Transfer(Attempt, 3)
        ReDim Projection(Attempt, 3)
        ReDim Buckets(Attempt)
        ReDim Counts(Attempt)
        ' Moments holds the current subgroup's values by column position and is reused for every
        ' row, so it only needs NumVars slots.
        ReDim Moments(_chartParams.NumVars)
        ReDim Marks(Attempt)
        ReDim Signals(Attempt)
        ReDim _chartParams.mincount(Attempt)
        ReDim _chartParams.XCenter(Attempt)
        ReDim _chartParams.XSigma(Attempt)


        ReDim _chartParams.arbar(Attempt)
        ReDim _chartParams.axbar(Attempt)
        ReDim _chartParams.brbar(Attempt)
        ReDim _chartParams.bxbar(Attempt)
        ReDim _chartParams.rcenter(Attempt)
        ReDim _chartParams.rsigma(Attempt)

        ReDim _chartParams.Mean(Attempt)
        ReDim _chartParams.Sigma(Attempt)
        ReDim _chartParams.capcount(Attempt)

        ReDim _chartParams.cl3Lower(Attempt)
        ReDim _chartParams.cl3upper(Attempt)
        ReDim _chartParams.cl4lower(Attempt)
        ReDim _chartParams.cl4upper(Attempt)
        ReDim _chartParams.PrcntUs(Attempt)
        ReDim _chartParams.PrcntLs(Attempt)

        ReDim _chartParams.bin(Attempt, 7)
        ReDim _chartParams.bincount(Attempt, 7)

        ReDim _chartParams.cpk1(Attempt)
        ReDim _chartParams.cpk2(Attempt)
        ReDim _chartParams.cpk(Attempt)
        ReDim _chartParams.CP(Attempt)
        ReDim _chartParams.ztarget(Attempt)
        ReDim _chartParams.zlower(Attempt)
        ReDim _chartParams.zupper(Attempt)
        ReDim _chartParams.cpLower(Attempt)
        ReDim _chartParams.cpUpper(Attempt)
        ReDim _chartParams.cpkLower(Attempt)
        ReDim _chartParams.cpkUpper(Attempt)

        ReDim _chartParams.Freq(Attempt, 10)
        ReDim _chartParams.xbarLow(Attempt)
        ReDim _chartParams.xbarUp(Attempt)
        ReDim _chartParams.sbarLow(Attempt)
        ReDim _chartParams.sbarUp(Attempt)
        ReDim _chartParams.rbarLow(Attempt)
        ReDim _chartParams.rbarUp(Attempt)
        ReDim _chartParams.Count(Attempt)

        ReDim Indexes(Attempt)
        ReDim Sequence(Attempt)
        ReDim Ranks(Attempt)

        'initialize variables
        Remainder = 1000
        Pass = 0
        ReDim Reactions(Remainder)
        ' These pairs start at opposite extremes and are passed to WidenRange as (value, low,
        ' high). Gain/Bias follow subgroup ranges, Reserve/Demand subgroup means and
        ' Relaxation/Creep subgroup SDs.
        Gain = 1.7E+308
        Bias = -1.7E+308
        Reserve = Gain
        Demand = Bias
        Relaxation = 1.7E+308
        Creep = -1.7E+308

        Dim curSeg, k, lastRow, i As Integer

        For Columns = 1 To Attempt
            ' Each segment's minimum subgroup size starts at the full column count and is only
            ' lowered when a subgroup with fewer kept values arrives.
            _chartParams.mincount(Columns) = _chartParams.NumVars
        Next

        _chartParams.MaxCount = 0
        ' Frequency and Velocity follow the largest and smallest individual values across every
        ' kept subgroup, including subgroups outside any segment.
        Frequency = -1.7E+308
        Velocity = 1.7E+308

        Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Headers(34))

        If _chartParams.InputType = 0 Then

            ReDim Extras(_chartParams.SubgroupSize)

            _chartParams.obscount = 0
            ' XBars, Titles and Captions are indexed by accepted-subgroup number (obscount), not
            ' by row. They are sized for the worst case and trimmed after reading.
            ReDim XBars(Records)
            ReDim Titles(Records)
            ReDim Captions(Records)

            For i = 1 To Records
                ' Flags is re-created for each row so that missing flags from the previous row do
                ' not carry over; ReDim without Preserve clears it to False.
                ReDim Flags(_chartParams.SubgroupSize)
                ' Every 1000 rows the UI gets a DoEvents pass and a progress note with the current
                ' row number.
                If i Mod 1000 = 0 Then

                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Comment & StringTable.GetString(476397) & CStr(i))

                End If

                ''accept row input
                Call CellWriter.ReadSubgroup(i, _chartParams.SubgroupSize, Grid, Flags, Extras, Index)

                'ensure labels are notmissing
                If Index <> 0 Then
                    ' When a label variable is in use and the Values entry at Passes is flagged
                    ' missing, one is taken off the missing count Index, so that entry is not
                    ' weighed in the test below.
                    If _chartParams.LabelVar > 0 Then
                        If Values(Passes).IsMissing Then
                            Index = Index - 1
                        End If
                    End If
                End If
                ' A subgroup is kept only if at least one value is present. With SubgroupSize 5, a
                ' row with 5 missing values is skipped entirely, while a row with 4 missing is
                ' kept with one value.
                If Index < _chartParams.SubgroupSize Then
                    _chartParams.obscount += 1
                    TableColumns = _chartParams.obscount

                    'enter subgroup into small record
                    XBars(_chartParams.obscount).Row = i

                    ' -1 means the row precedes every segment. The loop visits every segment, and
                    ' a later one overwrites an earlier one. For segments 1..20 and 21..40, row 25
                    ' gets -1 and then 2, and row 45 ends at -2.
                    XBars(_chartParams.obscount).Segment = -1
                    For ColumnNumber = 1 To _chartParams.CalcRows.NumSegments
                        If _chartParams.CalcRows.rFirst(ColumnNumber) <= i Then
                            If i <= _chartParams.CalcRows.RLast(ColumnNumber) Then
                                'this observation is in segment seg
                                XBars(_chartParams.obscount).Segment = ColumnNumber
                            Else
                                'negative indicates this subgroup is over
                                XBars(_chartParams.obscount).Segment = -ColumnNumber
                            End If
                        End If
                    Next

                    ' Columns holds this subgroup's segment. Only a positive segment feeds the
                    ' per-segment sums below; negative ones still get a record and still count
                    ' toward the overall extremes and MaxCount.
                    Columns = XBars(_chartParams.obscount).Segment
                    XBars(_chartParams.obscount).Missing = Index

                    If _chartParams.LabelVar > 0 Then
                        ' The label comes from the grid column just after the values, and the
                        ' point label from the column after that. An empty label falls back to the
                        ' row number.
                        ReportTitle = CStr(Grid(i, _chartParams.SubgroupSize + 1))
                        If ReportTitle > "" Then
                            Titles(_chartParams.obscount) = ReportTitle
                        Else
                            Titles(_chartParams.obscount) = Format(i)
                        End If
                    Else
                        Titles(_chartParams.obscount) = Format(i)
                    End If

                    If _chartParams.PointLabelVar > 0 Then
                        ReportTitle = CStr(Grid(i, _chartParams.SubgroupSize + 2))
                        If ReportTitle > "" Then
                            Captions(_chartParams.obscount) = ReportTitle
                        Else
                            Captions(_chartParams.obscount) = ""
                        End If
                    Else
                        Captions(_chartParams.obscount) = ""
                    End If

                    ' Per-subgroup reset: ColumnIndex counts kept values, Capacity sums them, and
                    ' Slip/Harmonic track their minimum and maximum.
                    ColumnIndex = 0
                    Capacity = 0
                    Slip = 1.7E+308
                    Harmonic = -1.7E+308

                    ' RawData is first sized for every column, then filled left-packed. With flags
                    ' F,T,F, RawData(1) gets column 1 and RawData(2) gets column 3, and the trim
                    ' below leaves no gaps.
                    ReDim Preserve XBars(TableColumns).RawData(_chartParams.NumVars)
                    For ColumnNumber = 1 To _chartParams.NumVars
                        If Flags(ColumnNumber) = False Then
                            Mass = CDbl(Extras(ColumnNumber))
                            Moments(ColumnNumber) = Mass
                            Call MathHelper.WidenRange(Mass, Velocity, Frequency)
                            Call MathHelper.WidenRange(Mass, Slip, Harmonic)
                            Capacity += Moments(ColumnNumber)
                            ColumnIndex += 1
                            XBars(TableColumns).RawData(ColumnIndex) = Mass
                        End If
                    Next

                    XBars(TableColumns).NumRawData = ColumnIndex
                    'fix memory
                    ReDim Preserve XBars(TableColumns).RawData(ColumnIndex)
                    ' Range is the maximum minus the minimum of the kept values, so a single value
                    ' gives 0.
                    XBars(TableColumns).Range = Harmonic - Slip

                    ' Per segment: Count tallies subgroups, Ids the total number of values,
                    ' Transfer(seg,1) the sum of all values, and Timeline the sum of subgroup
                    ' ranges. Together these give the grand mean and the average range later.
                    If Columns > 0 Then
                        _chartParams.Count(Columns) += 1
                        Ids(Columns) += ColumnIndex

                        Transfer(Columns, 1) += Capacity

                        'sum of ranges
                        Timeline(Columns) += XBars(TableColumns).Range
                    End If

                    XBars(TableColumns).Count = ColumnIndex
                    ' From here Capacity holds the subgroup mean rather than the sum, and the
                    ' deviation loop below measures against it.
                    Capacity /= ColumnIndex
                    XBars(TableColumns).xbar = Capacity
                    ' The -1.7E+308 sentinel marks MA and EWMA values as not yet computed. The MA
                    ' and EWMA-of-mean options write the same Ewmaxbar and ExLimits fields.
                    If _chartParams.ShowMA = 1 Then
                        XBars(TableColumns).Ewmaxbar = -1.7E+308
                        XBars(TableColumns).ExLimits.Upper = -1.7E+308
                        XBars(TableColumns).ExLimits.Lower = -1.7E+308
                    End If
                    If _chartParams.ShowEwmaXbar = 1 Then
                        XBars(TableColumns).Ewmaxbar = -1.7E+308
                        XBars(TableColumns).ExLimits.Upper = -1.7E+308
                        XBars(TableColumns).ExLimits.Lower = -1.7E+308
                    End If
                    If _chartParams.ShowEwmaR = 1 Then
                        XBars(TableColumns).EwmaRbar = -1.7E+308
                        XBars(TableColumns).ErLimits.Upper = -1.7E+308
                        XBars(TableColumns).ErLimits.Lower = -1.7E+308
                    End If

                    ' The overall range and mean extremes take every kept subgroup, whatever its
                    ' segment.
                    Call MathHelper.WidenRange(XBars(TableColumns).Range, Gain, Bias)
                    Call MathHelper.WidenRange(XBars(TableColumns).xbar, Reserve, Demand)

                    ' Only subgroups inside a segment that have at least one value can lower that
                    ' segment's minimum size.
                    If ColumnIndex > 0 And Columns > 0 Then
                        If ColumnIndex < _chartParams.mincount(Columns) Then
                            'minimum count for each segment
                            _chartParams.mincount(Columns) = ColumnIndex
                        End If
                    End If

                    ' MaxCount is the largest subgroup size over all kept subgroups. It selects
                    ' the constants and the single-value branch after reading.
                    If ColumnIndex > _chartParams.MaxCount Then
                        _chartParams.MaxCount = ColumnIndex
                    End If

                    ' Indexes keeps each segment's largest subgroup size; Counts tallies that
                    ' segment's subgroups a second time, alongside _chartParams.Count.
                    If Columns > 0 AndAlso ColumnIndex > Indexes(Columns) Then
                        Indexes(Columns) = ColumnIndex
                    End If

                    If Columns > 0 Then
                        Counts(Columns) = Counts(Columns) + 1
                    End If

                    'to avoid divide by zero for missing data
                    If ColumnIndex > 1 Then
                        If Columns > 0 Then
                            'number of subgroups to estimate a standard deviation
                            Buckets(Columns) = Buckets(Columns) + 1
                        End If

                        ' BarCount is 0 only for the first kept value, so every later value adds
                        ' one to SsTotalCount and Phases. A subgroup of 4 values adds 3, which
                        ' makes Phases the segment's total degrees of freedom.
                        BarCount = 0
                        XBars(TableColumns).SD = 0
                        For ColumnNumber = 1 To _chartParams.NumVars

                            If Flags(ColumnNumber) = False Then
                                ' Each squared deviation from the subgroup mean goes into the
                                ' record's SSTotal, the segment's Angles and the running SD sum at
                                ' once.
                                Utilization = Moments(ColumnNumber) - Capacity
                                Utilization *= Utilization
                                XBars(TableColumns).SSTotal += Utilization
                                If Columns > 0 Then
                                    Angles(Columns) += Utilization
                                End If
                                XBars(TableColumns).SD += Utilization
                                If BarCount = 1 Then
                                    'count of subgroups that can estimate sstotal
                                    XBars(TableColumns).SsTotalCount += 1
                                    If Columns > 0 Then Phases(Columns) += 1


                                End If
                                BarCount = 1
                            End If
                        Next

                        ' Periods adds n-1 per subgroup, which is the denominator of the pooled
                        ' sigma computed after reading.
                        If Columns > 0 Then Periods(Columns) += ColumnIndex - 1
                        ' A subgroup whose values are all equal leaves SD at 0, so it is kept out
                        ' of Amplitudes, the SD extremes and Profile. It still counts in
                        ' _chartParams.Count, which divides Profile later.
                        If XBars(TableColumns).SD > 0 Then

                            With XBars(TableColumns)
                                .SD = Math.Sqrt(XBars(TableColumns).SD / (ColumnIndex - 1))
                            End With
                            If Columns > 0 Then
                                ' SD squared times (n-1) restores the subgroup's sum of squares.
                                ' For values 2, 4, 6 the SD is 2 and this adds 4 * 2 = 8.
                                Amplitudes(Columns) += XBars(TableColumns).SD * XBars(TableColumns).SD * (ColumnIndex - 1)
                            End If
                            Call MathHelper.WidenRange(XBars(TableColumns).SD, Relaxation, Creep)

                            'sigma sum
                            If Columns > 0 Then
                                Profile(Columns) += XBars(TableColumns).SD
                            End If

                        End If

                    Else


                        ' For a one-value subgroup only column position 1 is used. Count, sum and
                        ' sum of squares are collected so the individuals sigma can be computed
                        ' after reading.
                        If Flags(1) = False Then
                            If Columns > 0 Then
                                LeftValues(Columns) += 1
                                CenterValues(Columns) += Moments(1)
                                RightValues(Columns) += Moments(1) * Moments(1)
                            End If
                        End If
                    End If

                End If

            Next i

        Else

            ' The row-data path mirrors the grid path, but it walks sheet rows First..Last, and
            ' Extras is sized by Total to hold a whole record.
            ReDim Extras(Total)
            _chartParams.obscount = 0

            ' These arrays are sized by Last because obscount can never exceed the number of rows
            ' visited.
            ReDim XBars(_chartParams.Last)
            ReDim Titles(_chartParams.Last)
            ReDim Captions(_chartParams.Last)

            For Seed = _chartParams.First To _chartParams.Last
                If Seed Mod 1000 = 0 Then

                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Seed))

                End If


                ' A row is read only if it passes both the filter and IsRowIncluded.
                If FilterEngine.IsRowAllowed(Seed) Then
                    IsLocked = IsRowIncluded(Seed)
                    If IsLocked Then

                        ''accept row input
                        Call CellWriter.ReadRecord(Seed, Passes, Values, Extras, Index)
                        'ensure labels are notmissing
                        If Index <> 0 Then
                            If _chartParams.LabelVar > 0 Then
                                If Values(Passes).IsMissing Then
                                    Index = Index - 1
                                End If
                            End If
                        End If
                        ' The kept-subgroup test works as in the grid path, but it compares
                        ' against NumVars.
                        If Index < _chartParams.NumVars Then
                            _chartParams.obscount = _chartParams.obscount + 1
                            TableColumns = _chartParams.obscount

                            'enter subgroup into small record
                            XBars(_chartParams.obscount).Row = Seed
                            XBars(_chartParams.obscount).Segment = -1


                            For ColumnNumber = 1 To _chartParams.CalcRows.NumSegments
                                If _chartParams.CalcRows.rFirst(ColumnNumber) <= Seed Then
                                    If Seed <= _chartParams.CalcRows.RLast(ColumnNumber) Then
                                        'this observation is in segment seg
                                        XBars(_chartParams.obscount).Segment = ColumnNumber
                                    Else
                                        'negative indicates this subgroup is over
                                        XBars(_chartParams.obscount).Segment = -ColumnNumber
                                    End If
                                End If
                            Next

                            Columns = XBars(_chartParams.obscount).Segment
                            XBars(_chartParams.obscount).Missing = Index


                            If _chartParams.LabelVar > 0 Then
                                ' Labels come from Extras at the label variable's position rather
                                ' than from grid columns.
                                ReportTitle = CStr(Extras(_chartParams.LabelVar))
                                If ReportTitle > "" Then
                                    Titles(_chartParams.obscount) = ReportTitle
                                Else
                                    Titles(_chartParams.obscount) = Format(Seed)
                                End If
                            Else
                                Titles(_chartParams.obscount) = Format(Seed)
                            End If

                            If _chartParams.PointLabelVar > 0 Then
                                ReportTitle = CStr(Extras(_chartParams.PointLabelVar))
                                If ReportTitle > "" Then
                                    Captions(_chartParams.obscount) = ReportTitle
                                Else
                                    Captions(_chartParams.obscount) = ""
                                End If
                            Else
                                Captions(_chartParams.obscount) = ""
                            End If

                            ColumnIndex = 0
                            Capacity = 0
                            Slip = 1.7E+308
                            Harmonic = -1.7E+308

                            ReDim Preserve XBars(TableColumns).RawData(_chartParams.NumVars)
                            For ColumnNumber = 1 To _chartParams.NumVars


                                If Not Values(ColumnNumber).IsMissing Then
                                    ' Values(c).VarNo maps column position c to its slot in
                                    ' Extras, and Values(c).IsMissing marks the gaps.
                                    Mass = CDbl(Extras(Values(ColumnNumber).VarNo))
                                    Moments(ColumnNumber) = Mass
                                    Call MathHelper.WidenRange(Mass, Velocity, Frequency)
                                    Call MathHelper.WidenRange(Mass, Slip, Harmonic)
                                    Capacity += Moments(ColumnNumber)
                                    ColumnIndex += 1
                                    XBars(TableColumns).RawData(ColumnIndex) = Mass
                                End If

                            Next

                            XBars(TableColumns).NumRawData = ColumnIndex
                            'fix memory
                            ReDim Preserve XBars(TableColumns).RawData(ColumnIndex)
                            XBars(TableColumns).Range = Harmonic - Slip

                            If Columns > 0 Then
                                _chartParams.Count(Columns) += 1
                                Ids(Columns) += ColumnIndex

                                Transfer(Columns, 1) += Capacity

                                'sum of ranges
                                Timeline(Columns) += XBars(TableColumns).Range
                            End If

                            XBars(TableColumns).Count = ColumnIndex
                            Capacity /= ColumnIndex
                            XBars(TableColumns).xbar = Capacity
                            If _chartParams.ShowMA = 1 Then
                                XBars(TableColumns).Ewmaxbar = -1.7E+308
                                XBars(TableColumns).ExLimits.Upper = -1.7E+308
                                XBars(TableColumns).ExLimits.Lower = -1.7E+308
                            End If
                            If _chartParams.ShowEwmaXbar = 1 Then
                                XBars(TableColumns).Ewmaxbar = -1.7E+308
                                XBars(TableColumns).ExLimits.Upper = -1.7E+308
                                XBars(TableColumns).ExLimits.Lower = -1.7E+308
                            End If
                            If _chartParams.ShowEwmaR = 1 Then
                                XBars(TableColumns).EwmaRbar = -1.7E+308
                                XBars(TableColumns).ErLimits.Upper = -1.7E+308
                                XBars(TableColumns).ErLimits.Lower = -1.7E+308
                            End If

                            Call MathHelper.WidenRange(XBars(TableColumns).Range, Gain, Bias)
                            Call MathHelper.WidenRange(XBars(TableColumns).xbar, Reserve, Demand)

                            If ColumnIndex > 0 And Columns > 0 Then
                                If ColumnIndex < _chartParams.mincount(Columns) Then
                                    'minimum count for each segment
                                    _chartParams.mincount(Columns) = ColumnIndex
                                End If
                            End If

                            If ColumnIndex > _chartParams.MaxCount Then
                                _chartParams.MaxCount = ColumnIndex
                            End If

                            If Columns > 0 AndAlso ColumnIndex > Indexes(Columns) Then
                                Indexes(Columns) = ColumnIndex
                            End If


                            If Columns > 0 Then
                                Counts(Columns) = Counts(Columns) + 1
                            End If

                            'to avoid divide by zero for missing data
                            If ColumnIndex > 1 Then
                                If Columns > 0 Then
                                    'number of subgroups to estimate a standard deviation
                                    Buckets(Columns) = Buckets(Columns) + 1
                                End If

                                BarCount = 0
                                XBars(TableColumns).SD = 0
                                For ColumnNumber = 1 To _chartParams.NumVars


                                    ' Same deviation pass as in the grid path: the squared
                                    ' deviations are accumulated and BarCount makes every value
                                    ' after the first add one to SsTotalCount and Phases.
                                    If Not Values(ColumnNumber).IsMissing Then

                                        Utilization = Moments(ColumnNumber) - Capacity
                                        Utilization *= Utilization
                                        XBars(TableColumns).SSTotal += Utilization
                                        If Columns > 0 Then
                                            Angles(Columns) += Utilization
                                        End If
                                        XBars(TableColumns).SD += Utilization

                                        If BarCount = 1 Then
                                            'count of subgroups that can estimate sstotal
                                            XBars(TableColumns).SsTotalCount += 1
                                            If Columns > 0 Then _
                                                Phases(Columns) += 1


                                        End If
                                        BarCount = 1
                                    End If

                                Next

                                If Columns > 0 Then Periods(Columns) += ColumnIndex - 1
                                If XBars(TableColumns).SD > 0 Then

                                    With XBars(TableColumns)
                                        .SD = Math.Sqrt(XBars(TableColumns).SD / (ColumnIndex - 1))
                                    End With
                                    If Columns > 0 Then
                                        Amplitudes(Columns) += XBars(TableColumns).SD * XBars(TableColumns).SD * (ColumnIndex - 1)
                                    End If
                                    Call MathHelper.WidenRange(XBars(TableColumns).SD, Relaxation, Creep)

                                    'sigma sum
                                    If Columns > 0 Then
                                        Profile(Columns) += XBars(TableColumns).SD
                                    End If

                                End If

                            Else

                                ' The single-value case again looks only at column position 1.
                                If Not Values(1).IsMissing Then

                                    If Columns > 0 Then
                                        LeftValues(Columns) += 1
                                        CenterValues(Columns) += Moments(1)
                                        RightValues(Columns) += Moments(1) * Moments(1)
                                    End If

                                End If

                            End If


                        End If

                    End If

                End If

            Next Seed

        End If

        Call ProgressReporter.DoEvents()

        ' Stops when no subgroup was kept or every kept subgroup had zero values.
        If _chartParams.MaxCount <= 0 Or _chartParams.obscount < 1 Then
            FileName = Headers(117)

            Exit Sub
        End If


        ' Trims XBars to the subgroups actually kept, so index 1..obscount is fully populated.
        ReDim Preserve XBars(_chartParams.obscount)


        For Columns = 1 To Attempt

            ' The constants depend only on the overall MaxCount, so every segment pass gets the
            ' same values. Single-value data uses size 2 for the moving range of two points.
            If _chartParams.MaxCount > 1 Then
                Slope = NormalDistribution.D2Factor(_chartParams.MaxCount, Coordinates)
                Damping = NormalDistribution.D3Factor(_chartParams.MaxCount, Forces)
                YieldStress = NormalDistribution.C4Factor(_chartParams.MaxCount)
                _chartParams.f1mc = NormalDistribution.F1Factor(_chartParams.MaxCount, YieldStress)
            Else
                Slope = NormalDistribution.D2Factor(2, Coordinates)
                Damping = NormalDistribution.D3Factor(2, Forces)
                YieldStress = NormalDistribution.C4Factor(2)
                _chartParams.f1mc = NormalDistribution.F1Factor(2, YieldStress)
            End If

            ' Readings becomes the pooled variance, the sum of squares over the total degrees of
            ' freedom. Compliance(seg,1) is its square root. For subgroups with sums of squares 2
            ' and 6 and sizes 3 and 4, that is sqrt(8 / 5) ≈ 1.265.
            If Phases(Columns) > 1.0 Then
                Readings(Columns) = Angles(Columns) / Phases(Columns)
                If ItemCount = 1 Then
                    Compliance(Columns, 1) = If(Periods(Columns) > 0, Math.Sqrt(Amplitudes(Columns) / Periods(Columns)), 0.0)
                End If
            Else
                Readings(Columns) = 0.0
                Compliance(Columns, 1) = 0.0
            End If

            ' With only one value per subgroup, the range chart is switched off and ranges are
            ' rebuilt as moving ranges between consecutive subgroup means. This runs over every
            ' observation on each segment pass.
            If _chartParams.MaxCount = 1 Then
                _chartParams.RangeChart = 0

                Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Headers(133))

                Limit = 0
                Tension = 0.0
                MaxValue = -1.7E+308

                For TableColumns = 1 To _chartParams.obscount
                    If TableColumns Mod 1000 = 0 Then

                        Call ProgressReporter.DoEvents()
                        Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(TableColumns))

                    End If

                    Skew = XBars(TableColumns).xbar

                    ' MaxValue holds the previous mean, and the first point keeps the sentinel
                    ' range. For means 10, 13, 11 the ranges are sentinel, 3 and 2, so Limit = 2,
                    ' Tension = 5 and Cost = 2.5.
                    If MaxValue <> -1.7E+308 And Skew <> -1.7E+308 Then
                        Limit = Limit + 1
                        XBars(TableColumns).Range = Math.Abs(MaxValue - Skew)

                        Call MathHelper.WidenRange(XBars(TableColumns).Range, Gain, Bias)

                        Tension = Tension + XBars(TableColumns).Range
                    Else
                        XBars(TableColumns).Range = -1.7E+308
                    End If
                    If Skew <> -1.7E+308 Then MaxValue = Skew
                Next

                Call ProgressReporter.DoEvents()
                If Limit > 0 Then
                    Cost = Tension / Limit
                Else
                    Cost = 0.0
                End If

            End If


            ' The grand mean is the sum of all values over the count of values, not the average of
            ' subgroup means, so larger subgroups weigh more. It fills columns 1 to 3.
            If Ids(Columns) > 0 Then
                Factors2D(Columns, 1) = Transfer(Columns, 1) / Ids(Columns)
                Factors2D(Columns, 2) = Factors2D(Columns, 1)
                Factors2D(Columns, 3) = Factors2D(Columns, 1)
            End If

            If _chartParams.Count(Columns) > 0 Then
                If _chartParams.MaxCount > 1 Then
                    ' For subgrouped data the average range fills every Covariance column and the
                    ' average SD fills Weighting columns 2 and 3. Weighting column 1 takes the
                    ' pooled sigma.
                    Covariance(Columns, 2) = Timeline(Columns) / _chartParams.Count(Columns)
                    Covariance(Columns, 3) = Covariance(Columns, 2)
                    Covariance(Columns, 1) = Covariance(Columns, 2)
                    Weighting(Columns, 3) = Profile(Columns) / _chartParams.Count(Columns)
                    Weighting(Columns, 2) = Weighting(Columns, 3)
                    Weighting(Columns, 1) = Compliance(Columns, 1)
                Else
                    ' For single values the average moving range stands in for the average range,
                    ' and the SD-based columns are zero.
                    Covariance(Columns, 2) = Cost
                    Covariance(Columns, 3) = Cost
                    Covariance(Columns, 1) = Cost
                    Weighting(Columns, 3) = 0.0
                    Weighting(Columns, 2) = 0.0
                    If LeftValues(Columns) > 1.0 Then
                        ' Individuals sigma from sums: for values 2, 4, 6, the count is 3, the
                        ' mean 4 and the sum of squares 56, so (56 - 48) / 2 = 4 and the square
                        ' root is 2. That result is then divided by the C4 factor for the count.
                        CenterValues(Columns) = CenterValues(Columns) / LeftValues(Columns)
                        Weighting(Columns, 1) = (RightValues(Columns) - CenterValues(Columns) * CenterValues(Columns) * LeftValues(Columns)) / (LeftValues(Columns) - 1.0)
                        ' Written as Not (>= 0) so that a small negative from rounding, and also
                        ' NaN, are both reset to 0 before the square root.
                        If Not (Weighting(Columns, 1) >= 0.0) Then
                            Weighting(Columns, 1) = 0.0
                        End If
                        Weighting(Columns, 1) = Math.Sqrt(Weighting(Columns, 1))
                        Depth = NormalDistribution.C4Factor(LeftValues(Columns))
                        Compliance(Columns, 1) = Weighting(Columns, 1) / Depth
                    End If
                End If
            End If

            ' Cells chooses which estimate column becomes the working sigma after the loop. Bins 0
            ' gives 2 or 3 depending on RangeChart, 1 gives the pooled column, and 2 or 3 give
            ' column 0. Any other Bins value leaves Cells unchanged.
            Select Case Bins
                Case 0
                    If _chartParams.RangeChart = 0 Then
                        Cells = 2
                    Else
                        Cells = 3
                    End If
                Case 1
                    Cells = 1
                Case 2, 3
                    Cells = 0
            End Select

            ' Span holds the C4 factor and Eccentricity the D2 factor, both for MaxCount (at least
            ' 2).
            Span = YieldStress
            _chartParams.d3mc = Damping
            Eccentricity = Slope

            ' A segment past MaxCount takes Weights(MaxCount). StepCount = 0 leaves the given
            ' sigma at 0.
            If ItemCount = 1 Then
                If StepCount = 0 Then
                    Compliance(Columns, 0) = 0.0
                ElseIf _chartParams.StageType = 0 Then
                    Compliance(Columns, 0) = _chartParams.FixedSigma
                ElseIf Columns <= MaxCount Then
                    Compliance(Columns, 0) = Weights(Columns)
                Else
                    Compliance(Columns, 0) = Weights(MaxCount)
                End If
            End If

            ' Column 0 of the range and SD arrays is scaled from the supplied sigma by the same
            ' factors. When EndRow = 1 the SD column takes the sigma unscaled.
            Covariance(Columns, 0) = Compliance(Columns, 0) * Eccentricity
            If EndRow = 1 Then
                Weighting(Columns, 0) = Compliance(Columns, 0)
            Else
                Weighting(Columns, 0) = Compliance(Columns, 0) * Span
            End If

            ' The supplied mean works like the supplied sigma: 0 when FixedMeanInt = 0, the fixed
            ' value when StageType = 0, otherwise Samples per segment, with segments past MinCount
            ' taking Samples(MinCount).
            If ItemCount = 1 Then
                If _chartParams.FixedMeanInt = 0 Then
                    Factors2D(Columns, 0) = 0.0
                ElseIf _chartParams.StageType = 0 Then
                    Factors2D(Columns, 0) = _chartParams.fixedxbar
                ElseIf Columns <= MinCount Then
                    Factors2D(Columns, 0) = Samples(Columns)
                Else
                    Factors2D(Columns, 0) = Samples(MinCount)
                End If
            End If

            Call ProgressReporter.DoEvents()

            ' Column 0 is copied into _decimals, Matrix, InfluenceLine and Transfer before the
            ' loop below adds columns 1 to 3.
            _decimals(Columns, 0) = Compliance(Columns, 0)
            Matrix(Columns, 0) = Covariance(Columns, 0)
            InfluenceLine(Columns, 0) = Weighting(Columns, 0)
            Transfer(Columns, 0) = Factors2D(Columns, 0)

            ' Sigma from the average range divided by D2, and from the average SD divided by C4.
            ' For example, an average range of 4.0 with a factor of 2.0 gives 2.0.
            Compliance(Columns, 2) = Covariance(Columns, 2) / Eccentricity
            Compliance(Columns, 3) = Weighting(Columns, 3) / Span
            ' Column 1 takes Weighting(seg,1) with no constant applied, except for single values,
            ' whose sigma the single-value branch already divided by the C4 factor.
            If _chartParams.MaxCount > 1 Then Compliance(Columns, 1) = Weighting(Columns, 1)

            ' The copied arrays keep every estimate, so the overwrite of Compliance(seg,0) after
            ' the loop does not lose the supplied sigma.
            For ColumnNumber = 1 To 3
                _decimals(Columns, ColumnNumber) = Compliance(Columns, ColumnNumber)
                InfluenceLine(Columns, ColumnNumber) = Weighting(Columns, ColumnNumber)
                Transfer(Columns, ColumnNumber) = Factors2D(Columns, ColumnNumber)
                Matrix(Columns, ColumnNumber) = Covariance(Columns, ColumnNumber)
            Next

        Next Columns

        ' The working sigma in column 0 becomes the estimate chosen by Cells, and the working mean
        ' becomes the grand mean unless a fixed mean is in use. With Cells = 0, the supplied sigma
        ' kept in _decimals(seg,0) comes back.
        If ItemCount = 1 Then
            For Columns = 1 To Attempt
                Compliance(Columns, 0) = _decimals(Columns, Cells)
                If _chartParams.FixedMeanInt = 0 Then
                    Factors2D(Columns, 0) = Transfer(Columns, 1)
                Else
                    Factors2D(Columns, 0) = Transfer(Columns, 0)
                End If
            Next
        End If

        ' For multiple segments, Remark collects the observation index just before each change of
        ' segment number across the kept subgroups. That index counts kept subgroups, not sheet
        ' rows.
        If ItemCount = 2 Then
            If Attempt > 1 Then
                curSeg = XBars(1).Segment
                For k = 1 To _chartParams.obscount
                    If XBars(k).Segment <> curSeg Then
                        lastRow = k - 1
                        Remark = Remark & StringTable.GetString(50054) & lastRow.ToString() & StringTable.GetString(920824)
                        curSeg = XBars(k).Segment
                    End If
                Next
            Else
                Remark = ""
            End If
        End If

        ' The MA and EWMA extremes are reset to opposite sentinels so the limit computation starts
        ' from an empty range.
        _chartParams.MAmin = 1.7E+308
        _chartParams.MAmax = -1.7E+308
        _chartParams.xewmamin = 1.7E+308
        _chartParams.xewmamax = -1.7E+308
        _chartParams.REWMAmin = 1.7E+308
        _chartParams.REWMAmax = -1.7E+308

        Anchor = 1
        _chartParams.ChartType = 1
        _chartParams.ChartType = 0

        ' Control limits are computed before capability, after every per-segment array above has
        ' been filled.
        Call ComputeControlLimits()
        Call ComputeCapability()

    End Sub


End Class
End Namespace
