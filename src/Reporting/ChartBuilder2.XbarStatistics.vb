' Reads the chart's rows, computes each subgroup's mean, range and standard deviation, and sums
' them by calculation segment into per-segment centre and sigma estimates before the limit
' routines run. ComputeXbarStatistics first fixes the row span, then sizes the per-segment arrays
' by the segment count. It reads rows either from the subgroup table (InputType 0) or record by
' record through the row filter. Each accepted row becomes an XBars entry, and rows inside a
' segment add to running sums for that segment. A second loop turns those sums into columns 1 to 3
' of Surface, Jacobian, Tensor and Covariance, with fixed values in column 0. It copies them to
' Plane, Matrix, Grid and _meanTable, then calls the limit and exception routines in a fixed
' order.
Namespace Reporting
    Partial Friend NotInheritable Class ChartBuilder2
        ''' <summary>
        ''' Works only through class fields and ChartParams and returns nothing. Failure is reported
        ''' by setting ErrorMessage and leaving early: Descriptions(116) for an empty row span,
        ''' Descriptions(117) when no row yields a value. Arrays sized before an early exit keep
        ''' their new, zeroed contents.
        ''' </summary>
        Private Sub ComputeXbarStatistics()
            Dim curSeg, k, kk, i As Integer

            ' SetRowRange resolves the calculation span and the chart span against the same
            ' RowStop.
            Call ControlChartRules.SetRowRange(ChartParams.RowStop, ChartParams.CalcRows)
            Call ControlChartRules.SetRowRange(ChartParams.RowStop, ChartParams.ChartRows)
            ' First and Last start as the calculation span and are widened to cover the chart span
            ' too, so reading includes rows needed by either span. For example, calc rows 1 to 50
            ' and chart rows 20 to 80 give First = 1 and Last = 80.
            ChartParams.First = ChartParams.CalcRows.First
            ChartParams.Last = ChartParams.CalcRows.Last

            If ChartParams.ChartRows.Last > ChartParams.Last Then
                ChartParams.Last = ChartParams.ChartRows.Last
            End If
            If ChartParams.ChartRows.First < ChartParams.First Then
                ChartParams.First = ChartParams.ChartRows.First
            End If
            ' A span whose Last does not exceed First, including a single row, is treated as
            ' empty.
            If ChartParams.Last <= ChartParams.First Then
                ErrorMessage = Descriptions(116)
                Exit Sub
            End If
            ' For table input, NumVars is set to SubgroupSize only after ComputeSubgroupSizes and
            ' FillOutputTable have run. Envelope and every RawData array below are sized from this
            ' value.
            If ChartParams.InputType = 0 Then
                ComputeSubgroupSizes()
                FillOutputTable()
                ChartParams.NumVars = ChartParams.SubgroupSize
            End If
            ' Anchor is the number of calculation segments. Segment numbers used as indexes run
            ' from 1 to Anchor, so index 0 of the one-dimensional sums is never added to. Column 0
            ' of the two-dimensional arrays later holds the fixed values. Each ReDim without
            ' Preserve zeroes the array, so all sums restart on every call.
            Anchor = ChartParams.CalcRows.NumSegments
            ReDim ValuesC(Anchor)
            ReDim ValuesA(Anchor)
            ReDim ValuesB(Anchor)
            ReDim Codes(Anchor)
            ReDim Knots(Anchor)
            ReDim Matrix(Anchor, 3)
            ReDim Jacobian(Anchor, 3)
            ReDim Inertia(Anchor, 3)
            ReDim Profile(Anchor)
            ReDim Grid(Anchor, 3)
            ReDim Tensor(Anchor, 3)
            ReDim Mesh(Anchor, 3)
            ReDim Plane(Anchor, 3)
            ReDim Volume(Anchor, 3)
            ReDim Harmonics(Anchor)
            ReDim Anchors(Anchor)
            ReDim Probes(Anchor)
            ' Surface and Covariance are reallocated only when Sequence is 1. For any other
            ' Sequence they keep whatever they held from an earlier call, and the code below still
            ' reads them.
            If Sequence = 1 Then
                ReDim Surface(Anchor, 3)
                ReDim Covariance(Anchor, 3)
            End If
            ReDim Outputs(Anchor)
            ReDim Targets(Anchor)
            ReDim _meanTable(Anchor, 3)
            ReDim Projection(Anchor, 3)
            ReDim Sorted(Anchor)
            ReDim Picks(Anchor)
            ' Envelope holds the current row's values by column position and is reused for every
            ' row, so values from a previous row remain in columns that are missing in the current
            ' one.
            ReDim Envelope(ChartParams.NumVars)
            ReDim ChartParams.mincount(Anchor)
            ReDim ChartParams.XCenter(Anchor)
            ReDim ChartParams.XSigma(Anchor)
            ReDim ChartParams.arbar(Anchor)
            ReDim ChartParams.axbar(Anchor)
            ReDim ChartParams.brbar(Anchor)
            ReDim ChartParams.bxbar(Anchor)
            ReDim ChartParams.rcenter(Anchor)
            ReDim ChartParams.rsigma(Anchor)
            ReDim ChartParams.Mean(Anchor)
            ReDim ChartParams.Sigma(Anchor)
            ReDim ChartParams.capcount(Anchor)
            ReDim ChartParams.cl3Lower(Anchor)
            ReDim ChartParams.cl3upper(Anchor)
            ReDim ChartParams.cl4lower(Anchor)
            ReDim ChartParams.cl4upper(Anchor)
            ReDim ChartParams.PrcntUs(Anchor)
            ReDim ChartParams.PrcntLs(Anchor)
            ' bin and bincount have columns 0 to 7, and Freq has columns 0 to 10, per segment.
            ReDim ChartParams.bin(Anchor, 7)
            ReDim ChartParams.bincount(Anchor, 7)
            ReDim ChartParams.cpk1(Anchor)
            ReDim ChartParams.cpk2(Anchor)
            ReDim ChartParams.cpk(Anchor)
            ReDim ChartParams.CP(Anchor)
            ReDim ChartParams.ztarget(Anchor)
            ReDim ChartParams.zlower(Anchor)
            ReDim ChartParams.zupper(Anchor)
            ReDim ChartParams.cpLower(Anchor)
            ReDim ChartParams.cpUpper(Anchor)
            ReDim ChartParams.cpkLower(Anchor)
            ReDim ChartParams.cpkUpper(Anchor)
            ReDim ChartParams.Freq(Anchor, 10)
            ReDim ChartParams.xbarLow(Anchor)
            ReDim ChartParams.xbarUp(Anchor)
            ReDim ChartParams.sbarLow(Anchor)
            ReDim ChartParams.sbarUp(Anchor)
            ReDim ChartParams.rbarLow(Anchor)
            ReDim ChartParams.rbarUp(Anchor)
            ReDim ChartParams.Count(Anchor)
            ReDim Buckets(Anchor)
            ReDim Sizes(Anchor)
            ReDim Counts(Anchor)
            ' Residuals gets 1001 slots regardless of the row count.
            Serial = 1000
            Lanes = 0
            ReDim Residuals(Serial)

            ' Each pair is seeded at opposite extremes and passed as the lower and upper bound to
            ' MathHelper.WidenRange. Clearance and Margin go with row ranges, Humidity and Sound
            ' with row means, Bearing and Twist with row standard deviations, and Damping and
            ' Stiffness with raw values. The value -1.7E+308 also serves throughout this method as
            ' the marker for "no value".
            Clearance = 1.7E+308
            Margin = -1.7E+308
            Humidity = Clearance
            Sound = Margin
            Bearing = 1.7E+308
            Twist = -1.7E+308
            ' mincount starts at the full column count for every segment, so only a row with fewer
            ' present values can lower it.
            For SampleIndex = 1 To Anchor
                ChartParams.mincount(SampleIndex) = ChartParams.NumVars
            Next
            ChartParams.MaxCount = 0
            Stiffness = -1.7E+308
            Damping = 1.7E+308

            NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(34))
            ' Table branch: walks every table row from 1 to Quality. The segment test below uses
            ' the table row number i.
            If ChartParams.InputType = 0 Then
                ReDim Buffer(ChartParams.SubgroupSize)
                ChartParams.obscount = 0
                ReDim XBars(Quality)
                ReDim HeaderNames(Quality)
                ReDim FooterNames(Quality)
                For i = 1 To Quality
                    ' Switches is reallocated each row so no flag from the previous row survives.
                    ' ReadTableRow sets a flag for each column, and a set flag means that column's
                    ' value is skipped below.
                    ReDim Switches(ChartParams.SubgroupSize)
                    ' Every 1000 rows the UI is allowed to process events and a progress note with
                    ' the row number is appended.
                    If i Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(987197) & CStr(i))
                    End If
                    CellWriter.ReadTableRow(i, ChartParams.SubgroupSize, Table, Switches, Buffer, Rank)

                    ' A missing label entry lowers Rank by one, so a missing label does not count
                    ' against the row.
                    If Rank <> 0 Then
                        If ChartParams.LabelVar > 0 Then
                            If Entries(LabelIndex).IsMissing Then
                                Rank = Rank - 1
                            End If
                        End If
                    End If

                    ' The row is kept only while Rank stays below SubgroupSize. obscount then
                    ' numbers the kept rows from 1, and Column is that same index.
                    If Rank < ChartParams.SubgroupSize Then
                        ChartParams.obscount = ChartParams.obscount + 1
                        Column = ChartParams.obscount
                        XBars(ChartParams.obscount).Row = i
                        XBars(ChartParams.obscount).Segment = -1
                        ' Every segment is tested and the last one whose rFirst is at or before
                        ' the row wins. The result is positive if the row lies within that
                        ' segment's end, and negative if it lies past the end; it stays -1 if the
                        ' row precedes every segment. For example, with segments over rows 1 to 10
                        ' and 21 to 30, row 25 gets 2, row 12 gets -1 and row 35 gets -2. Only
                        ' positive segments add to the sums.
                        For Index1 = 1 To ChartParams.CalcRows.NumSegments
                            If ChartParams.CalcRows.rFirst(Index1) <= i Then
                                If i <= ChartParams.CalcRows.RLast(Index1) Then
                                    XBars(ChartParams.obscount).Segment = Index1
                                Else
                                    XBars(ChartParams.obscount).Segment = -Index1
                                End If
                            End If
                        Next
                        SampleIndex = XBars(ChartParams.obscount).Segment
                        ' Missing keeps Rank after the label adjustment.
                        XBars(ChartParams.obscount).Missing = Rank

                        If ChartParams.LabelVar > 0 Then
                            ' The label is read from the column just after the subgroup values,
                            ' and the point label from the one after that. A blank label falls
                            ' back to the row number, while a blank point label stays empty.
                            Caption = CStr(Table(i, ChartParams.SubgroupSize + 1))
                            If Caption > "" Then
                                HeaderNames(ChartParams.obscount) = Caption
                            Else
                                HeaderNames(ChartParams.obscount) = Format(i)
                            End If
                        Else
                            HeaderNames(ChartParams.obscount) = Format(i)
                        End If

                        If ChartParams.PointLabelVar > 0 Then
                            Caption = CStr(Table(i, ChartParams.SubgroupSize + 2))
                            If Caption > "" Then
                                FooterNames(ChartParams.obscount) = Caption
                            Else
                                FooterNames(ChartParams.obscount) = ""
                            End If
                        Else
                            FooterNames(ChartParams.obscount) = ""
                        End If

                        ColumnIndex = 0
                        Light = 0.0#
                        Heave = 1.7E+308
                        Yaw = -1.7E+308
                        ' RawData is first sized for every column. It is then trimmed to
                        ' ColumnIndex after the loop, so RawData(1..NumRawData) holds only the
                        ' present values, packed in column order.
                        ReDim Preserve XBars(Column).RawData(ChartParams.NumVars)
                        For Index1 = 1 To ChartParams.NumVars
                            If Not Switches(Index1) Then
                                Energy = CDbl(Buffer(Index1))
                                Envelope(Index1) = Energy
                                ' Each present value widens the overall value bounds and this
                                ' row's Heave and Yaw pair, whose difference becomes the row
                                ' range. For example, values 4, 7 and 5 give Heave 4, Yaw 7, Range
                                ' 3 and a sum of 16 in Light.
                                Call MathHelper.WidenRange(Energy, Damping, Stiffness)
                                Call MathHelper.WidenRange(Energy, Heave, Yaw)

                                Light += Envelope(Index1)
                                ColumnIndex = ColumnIndex + 1
                                XBars(Column).RawData(ColumnIndex) = Energy
                            End If
                        Next
                        XBars(Column).NumRawData = ColumnIndex
                        ReDim Preserve XBars(Column).RawData(ColumnIndex)
                        XBars(Column).Range = Yaw - Heave

                        ' Only rows inside a segment add to its sums: one to Count, the number of
                        ' values to Codes, the value total to column 1 of _meanTable, and the
                        ' range to Knots.
                        If SampleIndex > 0 Then
                            ChartParams.Count(SampleIndex) += 1
                            Codes(SampleIndex) += ColumnIndex
                            _meanTable(SampleIndex, 1) += Light
                            Knots(SampleIndex) += XBars(Column).Range
                        End If

                        XBars(Column).Count = ColumnIndex
                        ' Light changes here from the row total to the row mean, so every later
                        ' use of Light in this row, including the deviations, is against the mean.
                        ' Values 4, 7 and 5 give 16 / 3, about 5.333.
                        Light = Light / ColumnIndex    'mean of x-bar
                        XBars(Column).xbar = Light
                        ' The moving-average and x-bar EWMA switches clear the same x-bar EWMA
                        ' fields. The R EWMA switch clears its own fields. Each is set to the
                        ' no-value marker.
                        If ChartParams.ShowMA = 1 Then
                            XBars(Column).Ewmaxbar = -1.7E+308
                            XBars(Column).ExLimits.Upper = -1.7E+308
                            XBars(Column).ExLimits.Lower = -1.7E+308
                        End If
                        If ChartParams.ShowEwmaXbar = 1 Then
                            XBars(Column).Ewmaxbar = -1.7E+308
                            XBars(Column).ExLimits.Upper = -1.7E+308
                            XBars(Column).ExLimits.Lower = -1.7E+308
                        End If
                        If ChartParams.ShowEwmaR = 1 Then
                            XBars(Column).EwmaRbar = -1.7E+308
                            XBars(Column).ErLimits.Upper = -1.7E+308
                            XBars(Column).ErLimits.Lower = -1.7E+308
                        End If

                        ' The overall range and mean bounds are widened by every kept row, whether
                        ' or not it lies in a segment.
                        Call MathHelper.WidenRange(XBars(Column).Range, Clearance, Margin)
                        Call MathHelper.WidenRange(XBars(Column).xbar, Humidity, Sound)

                        'minimum number to be counted
                        If ColumnIndex > 0 And SampleIndex > 0 Then
                            ' mincount ends as the smallest number of present values among a
                            ' segment's rows.
                            If ColumnIndex < ChartParams.mincount(SampleIndex) Then ChartParams.mincount(SampleIndex) = ColumnIndex
                        End If

                        ' MaxCount is the largest number of values in any kept row across all
                        ' rows. A value of 1 switches the rest of the method to individual-value
                        ' handling with moving ranges.
                        If ColumnIndex > ChartParams.MaxCount Then
                            ChartParams.MaxCount = ColumnIndex
                        End If

                        If SampleIndex > 0 Then
                            ' Buckets tracks each segment's largest row count, Picks counts its
                            ' rows, and Sorted below counts only rows with two or more values.
                            If ColumnIndex > Buckets(SampleIndex) Then
                                Buckets(SampleIndex) = ColumnIndex
                            End If
                        End If

                        If SampleIndex > 0 Then
                            Picks(SampleIndex) = Picks(SampleIndex) + 1
                        End If

                        'range & s need at least two
                        If ColumnIndex > 1 Then
                            If SampleIndex > 0 Then
                                Sorted(SampleIndex) = Sorted(SampleIndex) + 1
                            End If

                            ' StepCount skips the first present value, so SsTotalCount and Probes
                            ' grow by the number of values minus one per row, its degrees of
                            ' freedom. Three values add 2. Anchors collects the squared deviations
                            ' that are pooled later.
                            StepCount = 0
                            XBars(Column).SD = 0.0#
                            For Index1 = 1 To ChartParams.NumVars
                                If Not Switches(Index1) Then
                                    Pulse = Envelope(Index1) - Light
                                    Pulse = Pulse * Pulse
                                    XBars(Column).SSTotal += Pulse
                                    If SampleIndex > 0 Then
                                        Anchors(SampleIndex) += Pulse
                                    End If
                                    XBars(Column).SD += Pulse
                                    If StepCount = 1 Then
                                        XBars(Column).SsTotalCount += 1
                                        If SampleIndex > 0 Then
                                            Probes(SampleIndex) += 1.0#
                                        End If
                                    End If
                                    StepCount = 1
                                End If
                            Next
                            ' A row whose values are all equal adds nothing to Targets or Profile,
                            ' but it still counts in Outputs, Anchors, Probes and Count. Its zero
                            ' therefore lowers the average standard deviation.
                            If SampleIndex > 0 Then Outputs(SampleIndex) += (ColumnIndex - 1)
                            ' SD is the sample standard deviation, the square root of the summed
                            ' squares over (n - 1). For 4, 7 and 5 the squares sum to about 4.667,
                            ' divided by 2 gives 2.333, and the root is about 1.528. Targets adds
                            ' back SD squared times (n - 1), which is 4.667, and Profile adds
                            ' 1.528.
                            If XBars(Column).SD > 0 Then
                                XBars(Column).SD = Math.Sqrt(XBars(Column).SD / (ColumnIndex - 1))
                                If SampleIndex > 0 Then
                                    Targets(SampleIndex) += XBars(Column).SD * XBars(Column).SD * (ColumnIndex - 1)
                                End If
                                Call MathHelper.WidenRange(XBars(Column).SD, Bearing, Twist)
                                If SampleIndex > 0 Then
                                    Profile(SampleIndex) += XBars(Column).SD
                                End If
                            End If
                        Else        '    count =1
                            ' A row with one value feeds the individual-value sums only when
                            ' column 1 is present. ValuesA counts these rows, ValuesC sums their
                            ' values and ValuesB sums their squares, using Envelope(1).
                            If Not Switches(1) Then
                                If SampleIndex > 0 Then
                                    ValuesA(SampleIndex) += 1.0#
                                    ValuesC(SampleIndex) += Envelope(1)
                                    ValuesB(SampleIndex) += Envelope(1) * Envelope(1)
                                End If
                            End If
                        End If
                    End If
                Next

            Else

                ' Record branch: XBars is sized up to Last as an upper bound and trimmed to
                ' obscount after the read. A row must pass FilterEngine.IsRowAllowed and
                ' IsRowValid before it is read.
                ReDim Buffer(Tally)
                ChartParams.obscount = 0
                ReDim XBars(ChartParams.Last)
                ReDim HeaderNames(ChartParams.Last)
                ReDim FooterNames(ChartParams.Last)
                For Pitch = ChartParams.First To ChartParams.Last
                    If Pitch Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Pitch))
                    End If
                    If FilterEngine.IsRowAllowed(Pitch) Then
                        IsEnabled = IsRowValid(Pitch)
                        If IsEnabled Then
                            ' ReadRecord fills Buffer and the per-variable Entries, whose VarNo
                            ' points into Buffer. A missing label or point label each lower Rank
                            ' by one. The row is kept while Rank stays below NumVars, and the rest
                            ' follows the table branch with record rows in place of table rows.
                            CellWriter.ReadRecord(Pitch, LabelIndex, Entries, Buffer, Rank)
                            If Rank <> 0 Then
                                If ChartParams.LabelVar > 0 Then
                                    If Entries(Mirror).IsMissing Then
                                        Rank = Rank - 1
                                    End If
                                End If
                                If ChartParams.PointLabelVar > 0 Then
                                    If Entries(Lookup).IsMissing Then
                                        Rank = Rank - 1
                                    End If
                                End If
                            End If
                            If Rank < ChartParams.NumVars Then
                                ChartParams.obscount = ChartParams.obscount + 1
                                Column = ChartParams.obscount
                                XBars(ChartParams.obscount).Row = Pitch
                                XBars(ChartParams.obscount).Segment = -1
                                For Index1 = 1 To ChartParams.CalcRows.NumSegments
                                    If ChartParams.CalcRows.rFirst(Index1) <= Pitch Then
                                        If Pitch <= ChartParams.CalcRows.RLast(Index1) Then
                                            XBars(ChartParams.obscount).Segment = Index1
                                        Else
                                            XBars(ChartParams.obscount).Segment = -Index1
                                        End If
                                    End If
                                Next
                                SampleIndex = XBars(ChartParams.obscount).Segment
                                XBars(ChartParams.obscount).Missing = Rank

                                If ChartParams.LabelVar > 0 Then
                                    ' Labels come from Buffer at the LabelVar and PointLabelVar
                                    ' positions, with the same fallbacks as the table branch.
                                    Caption = CStr(Buffer(ChartParams.LabelVar))
                                    If Caption > "" Then
                                        HeaderNames(ChartParams.obscount) = Caption
                                    Else
                                        HeaderNames(ChartParams.obscount) = Format(Pitch)
                                    End If
                                Else
                                    HeaderNames(ChartParams.obscount) = Format(Pitch)
                                End If

                                If ChartParams.PointLabelVar > 0 Then
                                    Caption = CStr(Buffer(ChartParams.PointLabelVar))
                                    If Caption > "" Then
                                        FooterNames(ChartParams.obscount) = Caption
                                    Else
                                        FooterNames(ChartParams.obscount) = ""
                                    End If
                                Else
                                    FooterNames(ChartParams.obscount) = ""
                                End If

                                ColumnIndex = 0
                                Light = 0.0#
                                Heave = 1.7E+308
                                Yaw = -1.7E+308
                                ReDim Preserve XBars(Column).RawData(ChartParams.NumVars)
                                For Index1 = 1 To ChartParams.NumVars
                                    If Not Entries(Index1).IsMissing Then
                                        ' The value is taken through the entry's VarNo, while
                                        ' Envelope keeps it at the variable's position Index1.
                                        Energy = CDbl(Buffer(Entries(Index1).VarNo))
                                        Envelope(Index1) = Energy
                                        Call MathHelper.WidenRange(Energy, Damping, Stiffness)
                                        Call MathHelper.WidenRange(Energy, Heave, Yaw)

                                        Light += Envelope(Index1)
                                        ColumnIndex = ColumnIndex + 1
                                        XBars(Column).RawData(ColumnIndex) = Energy
                                    End If
                                Next
                                XBars(Column).NumRawData = ColumnIndex
                                ReDim Preserve XBars(Column).RawData(ColumnIndex)
                                XBars(Column).Range = Yaw - Heave
                                If SampleIndex > 0 Then
                                    ChartParams.Count(SampleIndex) += 1
                                    Codes(SampleIndex) += ColumnIndex
                                    _meanTable(SampleIndex, 1) += Light
                                    Knots(SampleIndex) += XBars(Column).Range
                                End If

                                XBars(Column).Count = ColumnIndex
                                Light = Light / ColumnIndex    'mean of x-bar
                                XBars(Column).xbar = Light

                                If ChartParams.ShowMA = 1 Then
                                    XBars(Column).Ewmaxbar = -1.7E+308
                                    XBars(Column).ExLimits.Upper = -1.7E+308
                                    XBars(Column).ExLimits.Lower = -1.7E+308
                                End If
                                If ChartParams.ShowEwmaXbar = 1 Then
                                    XBars(Column).Ewmaxbar = -1.7E+308
                                    XBars(Column).ExLimits.Upper = -1.7E+308
                                    XBars(Column).ExLimits.Lower = -1.7E+308
                                End If
                                If ChartParams.ShowEwmaR = 1 Then
                                    XBars(Column).EwmaRbar = -1.7E+308
                                    XBars(Column).ErLimits.Upper = -1.7E+308
                                    XBars(Column).ErLimits.Lower = -1.7E+308
                                End If

                                Call MathHelper.WidenRange(XBars(Column).Range, Clearance, Margin)
                                Call MathHelper.WidenRange(XBars(Column).xbar, Humidity, Sound)

                                'minimum number to be counted
                                If ColumnIndex > 0 And SampleIndex > 0 Then
                                    If ColumnIndex < ChartParams.mincount(SampleIndex) Then ChartParams.mincount(SampleIndex) = ColumnIndex
                                End If

                                If ColumnIndex > ChartParams.MaxCount Then
                                    ChartParams.MaxCount = ColumnIndex
                                End If

                                If SampleIndex > 0 Then
                                    If ColumnIndex > Buckets(SampleIndex) Then
                                        Buckets(SampleIndex) = ColumnIndex
                                    End If
                                End If

                                If SampleIndex > 0 Then
                                    Picks(SampleIndex) = Picks(SampleIndex) + 1
                                End If

                                'range & s need at least two
                                If ColumnIndex > 1 Then
                                    If SampleIndex > 0 Then
                                        Sorted(SampleIndex) = Sorted(SampleIndex) + 1
                                    End If

                                    StepCount = 0
                                    XBars(Column).SD = 0.0#
                                    For Index1 = 1 To ChartParams.NumVars
                                        If Not Entries(Index1).IsMissing Then
                                            Pulse = Envelope(Index1) - Light
                                            Pulse = Pulse * Pulse
                                            XBars(Column).SSTotal += Pulse
                                            If SampleIndex > 0 Then
                                                Anchors(SampleIndex) += Pulse
                                            End If
                                            XBars(Column).SD += Pulse
                                            If StepCount = 1 Then
                                                XBars(Column).SsTotalCount += 1
                                                If SampleIndex > 0 Then
                                                    Probes(SampleIndex) += 1.0#
                                                End If
                                            End If
                                            StepCount = 1
                                        End If
                                    Next
                                    If SampleIndex > 0 Then Outputs(SampleIndex) += (ColumnIndex - 1)
                                    If XBars(Column).SD > 0 Then
                                        XBars(Column).SD = Math.Sqrt(XBars(Column).SD / (ColumnIndex - 1))
                                        If SampleIndex > 0 Then
                                            Targets(SampleIndex) += XBars(Column).SD * XBars(Column).SD * (ColumnIndex - 1)
                                        End If
                                        Call MathHelper.WidenRange(XBars(Column).SD, Bearing, Twist)
                                        If SampleIndex > 0 Then
                                            Profile(SampleIndex) += XBars(Column).SD
                                        End If
                                    End If
                                Else        '    count =1
                                    If Not Entries(1).IsMissing Then
                                        If SampleIndex > 0 Then
                                            ValuesA(SampleIndex) += 1.0#
                                            ValuesC(SampleIndex) += Envelope(1)
                                            ValuesB(SampleIndex) += Envelope(1) * Envelope(1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' For individual values with Method 1 or 3, the row just before First is read so
                ' the first moving range below has a predecessor. A missing value there stores the
                ' no-value marker in Ceiling.
                If ChartParams.MaxCount = 1 Then
                    If ChartParams.CalcRows.Method = 1 Or ChartParams.CalcRows.Method = 3 Then
                        If ChartParams.First > 1 Then
                            ReDim Cache(1)
                            CellWriter.ReadRecord(ChartParams.First - 1, LabelIndex, Entries, Cache, Rank)
                            If Not Entries(1).IsMissing Then
                                Ceiling = CDbl(Cache(Entries(1).VarNo))
                            Else
                                Ceiling = -1.7E+308
                            End If
                        End If
                    End If
                End If
            End If

            ' When Decks is nonzero, SupportIds and ElementIds record each segment's lowest and
            ' highest kept row number. Abs counts rows past a segment's end toward it, and -1
            ' counts toward segment 1. For example, kept rows 22, 25 and 33 for segment 2 (rows 21
            ' to 30) give 22 and 33.
            If Decks <> 0 Then
                ReDim SupportIds(Anchor)
                For SampleIndex = 1 To Anchor
                    SupportIds(SampleIndex) = ChartParams.Last
                Next
                ReDim ElementIds(Anchor)
                For Column = 1 To ChartParams.obscount
                    SampleIndex = Math.Abs(XBars(Column).Segment)
                    If SampleIndex > 0 Then
                        Pitch = XBars(Column).Row
                        If Pitch > ElementIds(SampleIndex) Then
                            ElementIds(SampleIndex) = Pitch
                        End If
                        If Pitch < SupportIds(SampleIndex) Then SupportIds(SampleIndex) = Pitch
                    End If
                Next
            End If

            ProgressReporter.DoEvents()

            ' The method stops if no row was kept or no kept row had a value. Otherwise XBars is
            ' trimmed to the kept rows.
            If ChartParams.MaxCount <= 0 Or ChartParams.obscount < 1 Then
                ErrorMessage = Descriptions(117)
                Exit Sub
            End If
            ReDim Preserve XBars(ChartParams.obscount)

            ' For each segment, the factors come from NormalDistribution for size MaxCount, or for
            ' size 2 when there are single values, where moving ranges pair two points. They
            ' depend only on MaxCount, so every pass gets the same values.
            For SampleIndex = 1 To Anchor
                If ChartParams.MaxCount > 1 Then
                    Velocity = NormalDistribution.GetD2(ChartParams.MaxCount, Coordinates)
                    Resistance = NormalDistribution.GetD3(ChartParams.MaxCount, Weights)
                    Shear = NormalDistribution.GetC4(ChartParams.MaxCount)
                    ChartParams.f1mc = NormalDistribution.GetF1Factor(ChartParams.MaxCount, Shear)
                Else
                    Velocity = NormalDistribution.GetD2(2, Coordinates)
                    Resistance = NormalDistribution.GetD3(2, Weights)
                    Shear = NormalDistribution.GetC4(2)
                    ChartParams.f1mc = NormalDistribution.GetF1Factor(2, Shear)
                End If

                ' Harmonics is the pooled variance, Anchors over Probes, and needs more than one
                ' degree of freedom. Surface column 1 is the pooled standard deviation, the square
                ' root of Targets over Outputs. One row 4, 7, 5 gives 4.667 / 2 = 2.333 and a
                ' square root of about 1.528.
                If Probes(SampleIndex) > 1.0# Then
                    Harmonics(SampleIndex) = Anchors(SampleIndex) / Probes(SampleIndex)
                    If Sequence = 1 Then
                        Surface(SampleIndex, 1) = If(Outputs(SampleIndex) > 0, Math.Sqrt(Targets(SampleIndex) / Outputs(SampleIndex)), 0.0#)
                    End If
                Else
                    Harmonics(SampleIndex) = 0.0#
                    Surface(SampleIndex, 1) = 0.0#
                End If

                ' With single values the range chart is turned off, and moving ranges replace row
                ' ranges across all XBars entries, not only this segment. The work is repeated on
                ' each segment pass with the same result.
                If ChartParams.MaxCount = 1 Then
                    ChartParams.RangeChart = 0
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(133))

                    Threshold = 0
                    Yield = 0.0#
                    If ChartParams.CalcRows.Method = 1 Or ChartParams.CalcRows.Method = 3 Then
                        If ChartParams.First > 1 Then
                            Beta = Ceiling
                        Else
                            Beta = -1.7E+308
                        End If
                    Else
                        Beta = -1.7E+308
                    End If

                    ' Each range is the absolute difference from the previous real mean, and the
                    ' first entry gets the no-value marker unless Beta was seeded. Entries with no
                    ' value do not reset Beta, so the next range spans across them. Means 10, 13
                    ' and 11 with no seed give ranges of no-value, 3 and 2, so Efficiency is 5 / 2
                    ' = 2.5.
                    For Column = 1 To ChartParams.obscount
                        If Column Mod 1000 = 0 Then
                            ProgressReporter.DoEvents()
                            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Column))
                        End If
                        Viscosity = XBars(Column).xbar
                        If Not Beta = -1.7E+308 And Not Viscosity = -1.7E+308 Then
                            Threshold = Threshold + 1
                            XBars(Column).Range = Math.Abs(Beta - Viscosity)
                            Call MathHelper.WidenRange(XBars(Column).Range, Clearance, Margin)
                            Yield += XBars(Column).Range
                        Else
                            XBars(Column).Range = -1.7E+308
                        End If
                        If Viscosity <> -1.7E+308 Then
                            Beta = Viscosity
                        End If
                    Next

                    ProgressReporter.DoEvents()
                    If Threshold > 0 Then
                        Efficiency = Yield / Threshold
                    Else
                        Efficiency = 0.0#
                    End If
                End If

                ' The segment mean is the total of all its values over the number of values, so
                ' rows with more values weigh more. Rows 4, 7, 5 and 6, 8 give 30 / 5 = 6.
                If Codes(SampleIndex) > 0 Then
                    Covariance(SampleIndex, 1) = _meanTable(SampleIndex, 1) / Codes(SampleIndex)
                    Covariance(SampleIndex, 2) = Covariance(SampleIndex, 1)
                    Covariance(SampleIndex, 3) = Covariance(SampleIndex, 1)
                End If

                ' For subgroups, column 2 of Jacobian and every later column hold the average
                ' range Knots over Count. Tensor columns 2 and 3 hold the average standard
                ' deviation Profile over Count, and Tensor column 1 holds the pooled value.
                If ChartParams.Count(SampleIndex) > 0 Then
                    If ChartParams.MaxCount > 1 Then
                        Jacobian(SampleIndex, 2) = Knots(SampleIndex) / ChartParams.Count(SampleIndex)
                        Jacobian(SampleIndex, 3) = Jacobian(SampleIndex, 2)
                        Jacobian(SampleIndex, 1) = Jacobian(SampleIndex, 2)
                        Tensor(SampleIndex, 3) = Profile(SampleIndex) / ChartParams.Count(SampleIndex)
                        Tensor(SampleIndex, 2) = Tensor(SampleIndex, 3)
                        Tensor(SampleIndex, 1) = Surface(SampleIndex, 1)
                    Else
                        Jacobian(SampleIndex, 2) = Efficiency
                        Jacobian(SampleIndex, 3) = Efficiency
                        Jacobian(SampleIndex, 1) = Efficiency
                        Tensor(SampleIndex, 3) = 0.0#
                        Tensor(SampleIndex, 2) = 0.0#
                        If ValuesA(SampleIndex) > 0.0# Then
                            ValuesC(SampleIndex) = ValuesC(SampleIndex) / ValuesA(SampleIndex)
                            If ValuesA(SampleIndex) > 1.0# Then Tensor(SampleIndex, 1) = (ValuesB(SampleIndex) - ValuesC(SampleIndex) * ValuesC(SampleIndex) * ValuesA(SampleIndex)) / (ValuesA(SampleIndex) - 1.0#) Else Tensor(SampleIndex, 1) = 0.0#
                            If Tensor(SampleIndex, 1) < 0.0# Then Tensor(SampleIndex, 1) = 0.0#
                            Tensor(SampleIndex, 1) = Math.Sqrt(Tensor(SampleIndex, 1))
                            Thickness = NormalDistribution.GetC4(ValuesA(SampleIndex))
                            Surface(SampleIndex, 1) = Tensor(SampleIndex, 1) / Thickness
                        End If
                    End If
                End If

                ' Cluster selects which Surface column supplies the working sigma after this loop.
                ' Column 0 is fixed, 1 is pooled or individual, 2 is average range over the first
                ' factor and 3 is average deviation over the third. A ChartType outside 0 to 3
                ' leaves Cluster unchanged.
                Select Case ChartType
                    Case 0
                        If ChartParams.RangeChart = 0 Then
                            Cluster = 2
                        Else
                            Cluster = 3
                        End If
                    Case 1
                        Cluster = 1
                    Case 2, 3
                        Cluster = 0
                End Select

                Load = Shear
                ChartParams.d3mc = Resistance
                Density = Velocity
                If Sequence = 1 Then
                    ' A SectionCount of 0 means no fixed sigma. Segments past Remaining reuse the
                    ' entry at Remaining, the last sigma entered.
                    If SectionCount = 0 Then
                        Surface(SampleIndex, 0) = 0.0#
                    ElseIf ChartParams.StageType = 0 Then
                        Surface(SampleIndex, 0) = ChartParams.FixedSigma
                    ElseIf SampleIndex <= Remaining Then
                        Surface(SampleIndex, 0) = Readings(SampleIndex)
                    Else
                        Surface(SampleIndex, 0) = Readings(Remaining)
                    End If
                End If

                ' The fixed sigma is turned into a fixed range centre by the first factor. It is
                ' turned into a fixed deviation centre by the third factor, or used as is when
                ' Code is 1. With no fixed sigma both are 0.
                Jacobian(SampleIndex, 0) = Surface(SampleIndex, 0) * Density
                If Code = 1 Then
                    Tensor(SampleIndex, 0) = Surface(SampleIndex, 0)
                Else
                    Tensor(SampleIndex, 0) = Surface(SampleIndex, 0) * Load
                End If

                ' The fixed mean follows the same pattern as the fixed sigma: 0 when none is set,
                ' one value for every segment when StageType is 0, else each segment's own entry,
                ' and segments past Total reuse Samples(Total).
                If Sequence = 1 Then
                    If ChartParams.FixedMeanInt = 0 Then
                        Covariance(SampleIndex, 0) = 0.0#
                    ElseIf ChartParams.StageType = 0 Then
                        Covariance(SampleIndex, 0) = ChartParams.fixedxbar
                    ElseIf SampleIndex <= Total Then
                        Covariance(SampleIndex, 0) = Samples(SampleIndex)
                    Else
                        Covariance(SampleIndex, 0) = Samples(Total)
                    End If
                End If

                ProgressReporter.DoEvents()
                ' Columns 0 to 3 are copied to Plane, Matrix, Grid and _meanTable. This overwrites
                ' column 1 of _meanTable, which held the value total, with the mean, so it must
                ' follow the mean computation above.
                Plane(SampleIndex, 0) = Surface(SampleIndex, 0)
                Matrix(SampleIndex, 0) = Jacobian(SampleIndex, 0)
                Grid(SampleIndex, 0) = Tensor(SampleIndex, 0)
                _meanTable(SampleIndex, 0) = Covariance(SampleIndex, 0)

                ' Column 2 of Surface is the average range divided by the first factor, and column
                ' 3 the average deviation divided by the third. For subgroups column 1 is replaced
                ' by the pooled deviation, while single values keep the corrected value from
                ' above.
                Surface(SampleIndex, 2) = Jacobian(SampleIndex, 2) / Density
                Surface(SampleIndex, 3) = Tensor(SampleIndex, 3) / Load
                If ChartParams.MaxCount > 1 Then Surface(SampleIndex, 1) = Tensor(SampleIndex, 1)

                For Index1 = 1 To 3
                    Plane(SampleIndex, Index1) = Surface(SampleIndex, Index1)
                    Grid(SampleIndex, Index1) = Tensor(SampleIndex, Index1)
                    _meanTable(SampleIndex, Index1) = Covariance(SampleIndex, Index1)
                    Matrix(SampleIndex, Index1) = Jacobian(SampleIndex, Index1)
                Next
            Next

            ' Column 0 of Surface becomes the sigma from the column Cluster selected. Column 0 of
            ' Covariance becomes the computed mean unless a fixed mean was set. Plane and
            ' _meanTable still keep the separate columns.
            If Sequence = 1 Then
                For SampleIndex = 1 To Anchor
                    Surface(SampleIndex, 0) = Plane(SampleIndex, Cluster)
                    If ChartParams.FixedMeanInt = 0 Then
                        Covariance(SampleIndex, 0) = _meanTable(SampleIndex, 1)
                    Else
                        Covariance(SampleIndex, 0) = _meanTable(SampleIndex, 0)
                    End If
                Next
            End If

            ' With more than one segment, each change of Segment along XBars appends the index of
            ' the last entry before the change, between two table strings. Segments 1, 1, 1, 2, 2
            ' append 3. The text is added to any existing OutputText rather than replacing it.
            If Sequence = 2 Then
                If Anchor > 1 Then
                    curSeg = XBars(1).Segment
                    For k = 1 To ChartParams.obscount
                        If XBars(k).Segment <> curSeg Then
                            kk = k - 1
                            OutputText = OutputText & StringTable.GetString(50054) & kk.ToString & StringTable.GetString(920824)
                            curSeg = XBars(k).Segment
                        End If
                    Next
                Else
                    OutputText = ""
                End If
            End If

            ' The moving-average and EWMA bounds are seeded at opposite extremes for the routines
            ' called next.
            ChartParams.MAmin = 1.7E+308
            ChartParams.MAmax = -1.7E+308

            ChartParams.xewmamin = 1.7E+308
            ChartParams.xewmamax = -1.7E+308

            ChartParams.REWMAmin = 1.7E+308
            ChartParams.REWMAmax = -1.7E+308
            ' ChartParams.ChartType is set to 1 for ComputeChartLimits and its exception count,
            ' then to 0 for ComputeLimits, its exception count and ComputeControlLimits. It is
            ' left at 0, and the class field ChartType used for Cluster is not changed.
            Chapter = 1
            ChartParams.ChartType = 1
            Call ComputeChartLimits()
            Call CountExceptions()
            ChartParams.ChartType = 0
            Call ComputeLimits()
            Call CountExceptions()
            Call ComputeControlLimits()
        End Sub
    End Class
End Namespace
