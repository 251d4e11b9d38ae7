Imports System.Math

Namespace Reporting

    Partial Friend NotInheritable Class ChartCalculator

#Region " Xbar "

        '-------------------------------------------------------------------------------
        Private Sub ComputeChart()
            Dim Row As Integer
            ' segNum, obsNum and lastObs serve only the segment-change pass near the end. Every
            ' other working value here is a class field, so its value outlives this call.
            Dim segNum As Integer, obsNum As Integer, lastObs As Integer

            '-------------------------------------------------------------------------------
            '   Get number of calculation and chart segments.
            '-------------------------------------------------------------------------------
            ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.CalcRows)
            ' Both ranges are filled from the same RowStop before First and Last are merged from
            ' them.
            ControlChartRules.SetRowRange(Parameters.RowStop, Parameters.ChartRows)
            ' First and Last become the union of the calculation and chart spans. For CalcRows 10
            ' to 50 and ChartRows 1 to 40, First is 1 and Last is 50.
            Parameters.First = Parameters.CalcRows.First
            Parameters.Last = Parameters.CalcRows.Last
            If Parameters.ChartRows.Last > Parameters.Last Then Parameters.Last = Parameters.ChartRows.Last
            If Parameters.ChartRows.First < Parameters.First Then Parameters.First = Parameters.ChartRows.First
            ' An empty or reversed span stops here, before any array is sized.
            If Parameters.Last <= Parameters.First Then
                ' The Sub returns no value, so a caller sees the failure only through
                ' ErrorMessage.
                ErrorMessage = WarningMessages(116)
                Exit Sub
            End If

            ' For InputType 0 the subgroup sizes and chart data are prepared first. NumVars is
            ' then set to SubgroupSize, so both reading branches below loop over NumVars
            ' measurement positions.
            If Parameters.InputType = 0 Then
                ComputeSubgroupSizes()
                BuildChartData()
                ' This must run before UpperBounds is sized from NumVars further down, or the
                ' value loops would index past its end.
                Parameters.NumVars = Parameters.SubgroupSize
            End If

            '------------------------------------------------------------------------
            '   Calculate sum, sum of squares, quantities needed for statistical
            '       tests for each segment.
            '------------------------------------------------------------------------
            BraceCount = Parameters.CalcRows.NumSegments
            ' The segment arrays run 1..BraceCount and index 0 is left unused. In the 2-D tables,
            ' column 0 holds the fixed or staged value and columns 1 to 3 hold estimates from the
            ' data.
            ReDim DisplacementValues(BraceCount)
            ' ReDim without Preserve resets every element to zero, which lets the segment
            ' accumulators below start each call from 0 with plain += steps.
            ReDim ForceValues(BraceCount)
            ReDim MomentValues(BraceCount)
            ReDim TableIndices(BraceCount)
            ReDim ZoneValues(BraceCount)
            ReDim CenterTable(BraceCount, 3)
            ReDim Transform(BraceCount, 3)
            ReDim DampingMatrix(BraceCount, 3)
            ReDim SectionWidths(BraceCount)
            ReDim CenterTableAlt(BraceCount, 3)
            ReDim ShearDistribution(BraceCount, 3)
            ReDim CentroidDistance(BraceCount, 3)
            ReDim SigmaFactorTable(BraceCount, 3)
            ReDim GridResults(BraceCount, 3)
            ReDim LoadHistory(BraceCount)
            ReDim PlotXValues(BraceCount)
            ReDim PlotYValues(BraceCount)
            ' GridWeights and InfluenceMatrix are re-dimensioned only when CombinationCount is 1.
            ' For any other value they keep the size and contents they already had.
            If CombinationCount = 1 Then
                ReDim GridWeights(BraceCount, 3)
                ReDim InfluenceMatrix(BraceCount, 3)
            End If
            ReDim PlotWeights(BraceCount)
            ReDim PlotZValues(BraceCount)
            ReDim StiffnessInverse(BraceCount, 3)
            ReDim FlexibilityMatrix(BraceCount, 3)
            ReDim GroupIndices(BraceCount)
            ReDim TypeIndices(BraceCount)
            ' UpperBounds holds the current subgroup's values by measurement position, so the SD
            ' pass can revisit them after the mean is known.
            ReDim UpperBounds(Parameters.NumVars)

            ReDim Parameters.mincount(BraceCount)
            ReDim Parameters.XCenter(BraceCount)
            ReDim Parameters.XSigma(BraceCount)
            ReDim Parameters.arbar(BraceCount)
            ReDim Parameters.axbar(BraceCount)
            ReDim Parameters.brbar(BraceCount)
            ReDim Parameters.bxbar(BraceCount)
            ReDim Parameters.rcenter(BraceCount)
            ReDim Parameters.rsigma(BraceCount)
            ReDim Parameters.Mean(BraceCount)
            ReDim Parameters.Sigma(BraceCount)
            ReDim Parameters.capcount(BraceCount)
            ReDim Parameters.cl3Lower(BraceCount)
            ReDim Parameters.cl3upper(BraceCount)
            ReDim Parameters.cl4lower(BraceCount)
            ReDim Parameters.cl4upper(BraceCount)
            ReDim Parameters.PrcntUs(BraceCount)
            ReDim Parameters.PrcntLs(BraceCount)
            ReDim Parameters.bin(BraceCount, 7)
            ReDim Parameters.bincount(BraceCount, 7)
            ReDim Parameters.cpk1(BraceCount)
            ReDim Parameters.cpk2(BraceCount)
            ReDim Parameters.cpk(BraceCount)
            ReDim Parameters.CP(BraceCount)
            ReDim Parameters.ztarget(BraceCount)
            ReDim Parameters.zlower(BraceCount)
            ReDim Parameters.zupper(BraceCount)
            ReDim Parameters.cpLower(BraceCount)
            ReDim Parameters.cpUpper(BraceCount)
            ReDim Parameters.cpkLower(BraceCount)
            ReDim Parameters.cpkUpper(BraceCount)
            ReDim Parameters.Freq(BraceCount, 10)
            ReDim Parameters.xbarLow(BraceCount)
            ReDim Parameters.xbarUp(BraceCount)
            ReDim Parameters.sbarLow(BraceCount)
            ReDim Parameters.sbarUp(BraceCount)
            ReDim Parameters.rbarLow(BraceCount)
            ReDim Parameters.rbarUp(BraceCount)
            ReDim Parameters.Count(BraceCount)
            ReDim PlotIndices(BraceCount)
            ReDim RebarIndices(BraceCount)
            ReDim StirrupIndices(BraceCount)

            SpacingIndex = 1000
            BoltCount = 0
            ReDim RightHandSide(SpacingIndex)

            ' The minimum seeds start at +1.7E+308 and the maximum seeds at -1.7E+308, so the
            ' first value replaces them. -1.7E+308 also marks a missing value in the bars.
            MinBoundBottom = 1.7E+308
            AngleZ = -1.7E+308
            ' Three min/max pairs are seeded: MinBoundBottom and AngleZ for subgroup ranges,
            ' CoefficientF and CoefficientE for subgroup means, and WarpingConstant and
            ' TorsionalConstant for subgroup SDs. As the seeds show, WidenRange takes the value,
            ' then the minimum, then the maximum.
            CoefficientF = MinBoundBottom
            CoefficientE = AngleZ
            WarpingConstant = 1.7E+308
            TorsionalConstant = -1.7E+308

            ' Starting at the largest possible count lets any smaller subgroup lower it.
            For LayoutRows = 1 To BraceCount
                Parameters.mincount(LayoutRows) = Parameters.NumVars
            Next

            ' MaxCount starts at 0 and is raised by each kept subgroup with values. If it is still
            ' 0 after reading, the routine stops with message 117.
            Parameters.MaxCount = 0
            ' Period and Mass track the smallest and largest single value over all subgroups,
            ' whatever their segment.
            Mass = -1.7E+308
            Period = 1.7E+308

            NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(34))

            If Parameters.InputType = 0 Then
                ' ExtraData receives one subgroup's values per row, while labels are read straight
                ' from CellGrid below.
                ReDim ExtraData(Parameters.SubgroupSize)
                Parameters.obscount = 0
                ' Bars, ColumnHeaders and Footers get one slot per row that can be read, since
                ' obscount rises at most once per row.
                ReDim Bars(IterationLimit)
                ReDim ColumnHeaders(IterationLimit)
                ReDim Footers(IterationLimit)

                ' Raw subgroups are read over 1..IterationLimit, not First..Last. Segment ranges
                ' alone decide which rows are summed.
                For Row = 1 To IterationLimit
                    ' A fresh array each row keeps one row's missing flags from carrying into the
                    ' next.
                    ReDim VisibleFlags(Parameters.SubgroupSize)
                    ' Every 1000 rows the UI gets a chance to process events, and the notes panel
                    ' gets the current row number.
                    If Row Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(987197) & Row)
                    End If

                    ' GetSubgroupData fills VisibleFlags, where True marks a position to skip,
                    ' ExtraData with the values, and CoverIndex with the count of missing entries.
                    CellWriter.GetSubgroupData(Row, Parameters.SubgroupSize, CellGrid, VisibleFlags, ExtraData, CoverIndex)
                    ' A missing label is counted in CoverIndex but is not a measurement, so it is
                    ' taken back out.
                    If CoverIndex <> 0 AndAlso Parameters.LabelVar > 0 AndAlso ValueEntries(LabelVarIndex).IsMissing Then
                        CoverIndex -= 1
                    End If

                    ' A subgroup is kept only while at least one measurement is present.
                    If CoverIndex < Parameters.SubgroupSize Then
                        ' obscount numbers kept subgroups from 1, so a Bars index and its source
                        ' Row differ once any row is skipped. CurrentIndex is the same number
                        ' under another name.
                        Parameters.obscount += 1
                        CurrentIndex = Parameters.obscount
                        Bars(Parameters.obscount).Row = Row
                        Bars(Parameters.obscount).Segment = -1

                        ' The last segment with rFirst <= Row decides: a positive number means
                        ' inside it, a negative one means past its end, and -1 means before every
                        ' segment. Only positive segments feed the segment sums below.
                        For RowCount = 1 To Parameters.CalcRows.NumSegments
                            ' For segments 1..10 and 21..30, row 15 ends as -1 from passing
                            ' segment 1's end, row 25 as 2, and row 35 as -2.
                            If Parameters.CalcRows.rFirst(RowCount) <= Row Then
                                If Row <= Parameters.CalcRows.RLast(RowCount) Then
                                    Bars(Parameters.obscount).Segment = RowCount
                                Else
                                    Bars(Parameters.obscount).Segment = -RowCount
                                End If
                            End If
                        Next

                        '       Store data for listing purposes
                        LayoutRows = Bars(Parameters.obscount).Segment
                        ' Missing keeps the count of absent measurements for the listing.
                        Bars(Parameters.obscount).Missing = CoverIndex

                        If Parameters.LabelVar > 0 Then
                            ' The label sits one column past the measurements, and the point label
                            ' two columns past.
                            ProjectTitle = CStr(CellGrid(Row, Parameters.SubgroupSize + 1))
                            ' A non-empty label becomes the column header. Otherwise the row
                            ' number is written as text.
                            If ProjectTitle > "" Then
                                ColumnHeaders(Parameters.obscount) = ProjectTitle
                            Else
                                ColumnHeaders(Parameters.obscount) = Format(Row, "")
                            End If
                        Else
                            ColumnHeaders(Parameters.obscount) = Format(Row, "")
                        End If

                        If Parameters.PointLabelVar > 0 Then
                            ProjectTitle = CStr(CellGrid(Row, Parameters.SubgroupSize + 2))
                            If ProjectTitle > "" Then
                                Footers(Parameters.obscount) = ProjectTitle
                            Else
                                Footers(Parameters.obscount) = ""
                            End If
                        Else
                            Footers(Parameters.obscount) = ""
                        End If

                        ' Per-subgroup working values are reset. ElementCount counts present
                        ' values, CoefficientD holds their sum until it becomes the mean, and
                        ' DampingCoefficient and RelaxationFactor track this subgroup's minimum
                        ' and maximum.
                        ElementCount = 0
                        CoefficientD = 0.0#
                        DampingCoefficient = 1.7E+308
                        RelaxationFactor = -1.7E+308

                        ' RawData is first grown to hold every position, then trimmed to
                        ' ElementCount after the loop. It ends up holding only present values,
                        ' packed from index 1.
                        ReDim Preserve Bars(CurrentIndex).RawData(Parameters.NumVars)
                        For RowCount = 1 To Parameters.NumVars
                            If Not VisibleFlags(RowCount) Then
                                CoefficientA = CDbl(ExtraData(RowCount))
                                ' Positions skipped as missing keep whatever an earlier row stored
                                ' in UpperBounds, but the SD pass tests the same flags and never
                                ' reads them.
                                UpperBounds(RowCount) = CoefficientA
                                MathHelper.WidenRange(CoefficientA, Period, Mass)
                                MathHelper.WidenRange(CoefficientA, DampingCoefficient, RelaxationFactor)
                                CoefficientD += UpperBounds(RowCount)
                                ElementCount += 1
                                Bars(CurrentIndex).RawData(ElementCount) = CoefficientA
                            End If
                        Next
                        Bars(CurrentIndex).NumRawData = ElementCount
                        ' After trimming, NumRawData and the upper bound of RawData agree for
                        ' later readers of the bar.
                        ReDim Preserve Bars(CurrentIndex).RawData(ElementCount)
                        ' Range is the spread of the present values. For {4, 7, 5} that is 3 and
                        ' the mean is 16/3.
                        Bars(CurrentIndex).Range = RelaxationFactor - DampingCoefficient

                        ' Segment sums are taken only for rows inside a segment: subgroup count,
                        ' number of values, sum of values and sum of ranges. CoefficientD is still
                        ' the sum at this point, which is why this block comes before the division
                        ' below.
                        If LayoutRows > 0 Then
                            Parameters.Count(LayoutRows) += 1
                            TableIndices(LayoutRows) += ElementCount
                            StiffnessInverse(LayoutRows, 1) += CoefficientD
                            ZoneValues(LayoutRows) += Bars(CurrentIndex).Range
                        End If

                        Bars(CurrentIndex).Count = ElementCount
                        ' From here CoefficientD is the subgroup mean, the base the SD pass
                        ' measures deviations from.
                        CoefficientD /= ElementCount
                        ' xbar is what the mean extremes and the later moving-range pass read for
                        ' this bar.
                        Bars(CurrentIndex).xbar = CoefficientD

                        ' -1.7E+308 marks the moving-average and EWMA fields as not yet computed.
                        If Parameters.ShowMA = 1 Then
                            Bars(CurrentIndex).Ewmaxbar = -1.7E+308
                            Bars(CurrentIndex).ExLimits.Upper = -1.7E+308
                            Bars(CurrentIndex).ExLimits.Lower = -1.7E+308
                        End If
                        If Parameters.ShowEwmaXbar = 1 Then
                            Bars(CurrentIndex).Ewmaxbar = -1.7E+308
                            Bars(CurrentIndex).ExLimits.Upper = -1.7E+308
                            Bars(CurrentIndex).ExLimits.Lower = -1.7E+308
                        End If
                        If Parameters.ShowEwmaR = 1 Then
                            Bars(CurrentIndex).EwmaRbar = -1.7E+308
                            Bars(CurrentIndex).ErLimits.Upper = -1.7E+308
                            Bars(CurrentIndex).ErLimits.Lower = -1.7E+308
                        End If

                        ' These track the smallest and largest range and mean over all bars.
                        MathHelper.WidenRange(Bars(CurrentIndex).Range, MinBoundBottom, AngleZ)
                        MathHelper.WidenRange(Bars(CurrentIndex).xbar, CoefficientF, CoefficientE)
                        ' mincount is lowered only for subgroups inside a segment. With NumVars 5,
                        ' a subgroup with 3 present values in segment 2 sets mincount(2) to 3.
                        If ElementCount > 0 And LayoutRows > 0 AndAlso ElementCount < Parameters.mincount(LayoutRows) Then
                            Parameters.mincount(LayoutRows) = ElementCount
                        End If
                        ' MaxCount spans all kept subgroups, including those outside every
                        ' segment. PlotIndices keeps the largest size per segment, and TypeIndices
                        ' counts subgroups per segment.
                        If ElementCount > Parameters.MaxCount Then Parameters.MaxCount = ElementCount
                        If LayoutRows > 0 AndAlso ElementCount > PlotIndices(LayoutRows) Then PlotIndices(LayoutRows) = ElementCount
                        If LayoutRows > 0 Then TypeIndices(LayoutRows) += 1

                        ' Subgroups with two or more values feed the SD sums. A single value goes
                        ' to the individuals sums instead, and only when the first column is
                        ' present.
                        If ElementCount > 1 Then
                            ' GroupIndices counts, per segment, the subgroups that reach the SD
                            ' pass.
                            If LayoutRows > 0 Then GroupIndices(LayoutRows) += 1
                            ' LoadCaseCount is 0 only for the first present value. As a result
                            ' SsTotalCount and PlotYValues gain n - 1 for a subgroup of n values,
                            ' its degrees of freedom.
                            LoadCaseCount = 0
                            Bars(CurrentIndex).SD = 0.0#
                            For RowCount = 1 To Parameters.NumVars
                                If Not VisibleFlags(RowCount) Then
                                    ShearArea = UpperBounds(RowCount) - CoefficientD
                                    ShearArea *= ShearArea
                                    ' SSTotal and SsTotalCount start at 0 because Bars was
                                    ' re-dimensioned at the start of this branch. For {4, 7, 5}
                                    ' with mean 16/3, the squared deviations sum to about 4.667.
                                    Bars(CurrentIndex).SSTotal += ShearArea
                                    ' PlotXValues collects the segment's total sum of squares and
                                    ' PlotYValues its degrees of freedom. Their ratio becomes the
                                    ' pooled variance in LoadHistory.
                                    If LayoutRows > 0 Then PlotXValues(LayoutRows) += ShearArea
                                    Bars(CurrentIndex).SD += ShearArea
                                    If LoadCaseCount = 1 Then
                                        Bars(CurrentIndex).SsTotalCount += 1
                                        If LayoutRows > 0 Then PlotYValues(LayoutRows) += 1.0#
                                    End If
                                    LoadCaseCount = 1
                                End If
                            Next

                            ' Pooled SD
                            If LayoutRows > 0 Then PlotWeights(LayoutRows) += ElementCount - 1
                            ' A subgroup with no spread keeps SD 0. It adds n - 1 to PlotWeights
                            ' but nothing to PlotZValues or SectionWidths, and does not touch the
                            ' SD extremes. For {4, 7, 5}, SD is sqrt(4.667 / 2), about 1.528.
                            If Bars(CurrentIndex).SD > 0.0# Then
                                Bars(CurrentIndex).SD = Sqrt(Bars(CurrentIndex).SD / (ElementCount - 1))
                                ' Squaring the SD and multiplying by n - 1 gives back the
                                ' subgroup's sum of squares, so PlotZValues over PlotWeights is
                                ' the pooled variance.
                                If LayoutRows > 0 Then PlotZValues(LayoutRows) += Bars(CurrentIndex).SD * Bars(CurrentIndex).SD * (ElementCount - 1)
                                MathHelper.WidenRange(Bars(CurrentIndex).SD, WarpingConstant, TorsionalConstant)
                                ' SectionWidths sums subgroup SDs per segment. Divided by the
                                ' segment's subgroup count, it becomes sbar.
                                If LayoutRows > 0 Then SectionWidths(LayoutRows) += Bars(CurrentIndex).SD
                            End If
                        ElseIf Not VisibleFlags(1) AndAlso LayoutRows > 0 Then
                            ' ForceValues counts single values, DisplacementValues sums them and
                            ' MomentValues sums their squares. These are the three totals the
                            ' individuals SD below is built from.
                            ForceValues(LayoutRows) += 1.0#
                            DisplacementValues(LayoutRows) += UpperBounds(1)
                            MomentValues(LayoutRows) += UpperBounds(1) * UpperBounds(1)
                        End If
                    End If
                Next

            Else
                '-------------------------------------------------------------------------------
                '		Here if not raw subgroup data
                '-------------------------------------------------------------------------------
                ReDim ExtraData(BarDiameterIndex)
                Parameters.obscount = 0
                ' Bars, ColumnHeaders and Footers are sized by Last, the end of the merged span.
                ReDim Bars(Parameters.Last)
                ReDim ColumnHeaders(Parameters.Last)
                ReDim Footers(Parameters.Last)

                ' Unlike the raw branch, only rows in the merged span First..Last are read.
                For LayerTotal = Parameters.First To Parameters.Last
                    If LayerTotal Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & LayerTotal)
                    End If

                    ' A row is read only when both the filter and CheckRowIncluded accept it.
                    ' Other rows leave no bar and no header.
                    If FilterEngine.IsRowAllowed(LayerTotal) Then
                        IncludeCurrent = CheckRowIncluded(LayerTotal)
                        If IncludeCurrent Then
                            ' ReadRecord fills ValueEntries with each position's missing flag and
                            ' column, ExtraData with the record, and CoverIndex with the count of
                            ' missing entries.
                            CellWriter.ReadRecord(LayerTotal, LabelVarIndex, ValueEntries, ExtraData, CoverIndex)
                            If CoverIndex <> 0 Then
                                ' Label and point-label columns come back with the record, and
                                ' their missing flags are not measurements.
                                If Parameters.LabelVar > 0 AndAlso ValueEntries(GroupTotal).IsMissing Then CoverIndex -= 1
                                If Parameters.PointLabelVar > 0 AndAlso ValueEntries(RecordCount).IsMissing Then CoverIndex -= 1
                            End If

                            ' The keep test compares with NumVars, the measurement count in this
                            ' layout, so a record is kept while at least one measurement is
                            ' present.
                            If CoverIndex < Parameters.NumVars Then
                                Parameters.obscount += 1
                                CurrentIndex = Parameters.obscount
                                Bars(Parameters.obscount).Row = LayerTotal
                                Bars(Parameters.obscount).Segment = -1

                                ' This segment scan is the same as in the raw branch, with
                                ' LayerTotal as the row.
                                For RowCount = 1 To Parameters.CalcRows.NumSegments
                                    If Parameters.CalcRows.rFirst(RowCount) <= LayerTotal Then
                                        If LayerTotal <= Parameters.CalcRows.RLast(RowCount) Then
                                            Bars(Parameters.obscount).Segment = RowCount
                                        Else
                                            Bars(Parameters.obscount).Segment = -RowCount
                                        End If
                                    End If
                                Next

                                '       Store data for listing purposes
                                LayoutRows = Bars(Parameters.obscount).Segment
                                Bars(Parameters.obscount).Missing = CoverIndex

                                If Parameters.LabelVar > 0 Then
                                    ' Here labels come from ExtraData at their own columns, not
                                    ' from fixed offsets past the measurements in CellGrid.
                                    ProjectTitle = CStr(ExtraData(Parameters.LabelVar))
                                    If ProjectTitle > "" Then
                                        ColumnHeaders(Parameters.obscount) = ProjectTitle
                                    Else
                                        ColumnHeaders(Parameters.obscount) = Format(LayerTotal, "")
                                    End If
                                Else
                                    ColumnHeaders(Parameters.obscount) = Format(LayerTotal, "")
                                End If

                                If Parameters.PointLabelVar > 0 Then
                                    ProjectTitle = CStr(ExtraData(Parameters.PointLabelVar))
                                    If ProjectTitle > "" Then
                                        Footers(Parameters.obscount) = ProjectTitle
                                    Else
                                        Footers(Parameters.obscount) = ""
                                    End If
                                Else
                                    Footers(Parameters.obscount) = ""
                                End If

                                ElementCount = 0
                                CoefficientD = 0.0#
                                DampingCoefficient = 1.7E+308
                                RelaxationFactor = -1.7E+308

                                ReDim Preserve Bars(CurrentIndex).RawData(Parameters.NumVars)
                                For RowCount = 1 To Parameters.NumVars
                                    ' The value pass matches the raw branch step for step, with
                                    ' ValueEntries in place of VisibleFlags. A change to one
                                    ' branch usually needs the same change in the other.
                                    If Not ValueEntries(RowCount).IsMissing Then
                                        ' VarNo maps a measurement position to its column in
                                        ' ExtraData.
                                        CoefficientA = CDbl(ExtraData(ValueEntries(RowCount).VarNo))
                                        UpperBounds(RowCount) = CoefficientA
                                        MathHelper.WidenRange(CoefficientA, Period, Mass)
                                        MathHelper.WidenRange(CoefficientA, DampingCoefficient, RelaxationFactor)
                                        CoefficientD += UpperBounds(RowCount)
                                        ElementCount += 1
                                        Bars(CurrentIndex).RawData(ElementCount) = CoefficientA
                                    End If
                                Next
                                Bars(CurrentIndex).NumRawData = ElementCount
                                ReDim Preserve Bars(CurrentIndex).RawData(ElementCount)
                                Bars(CurrentIndex).Range = RelaxationFactor - DampingCoefficient

                                ' As in the raw branch, the segment sums are taken while
                                ' CoefficientD is still the sum, before it is divided into the
                                ' mean.
                                If LayoutRows > 0 Then
                                    Parameters.Count(LayoutRows) += 1
                                    TableIndices(LayoutRows) += ElementCount
                                    StiffnessInverse(LayoutRows, 1) += CoefficientD
                                    ZoneValues(LayoutRows) += Bars(CurrentIndex).Range
                                End If

                                Bars(CurrentIndex).Count = ElementCount
                                CoefficientD /= ElementCount
                                Bars(CurrentIndex).xbar = CoefficientD

                                If Parameters.ShowMA = 1 Then
                                    Bars(CurrentIndex).Ewmaxbar = -1.7E+308
                                    Bars(CurrentIndex).ExLimits.Upper = -1.7E+308
                                    Bars(CurrentIndex).ExLimits.Lower = -1.7E+308
                                End If
                                If Parameters.ShowEwmaXbar = 1 Then
                                    Bars(CurrentIndex).Ewmaxbar = -1.7E+308
                                    Bars(CurrentIndex).ExLimits.Upper = -1.7E+308
                                    Bars(CurrentIndex).ExLimits.Lower = -1.7E+308
                                End If
                                If Parameters.ShowEwmaR = 1 Then
                                    Bars(CurrentIndex).EwmaRbar = -1.7E+308
                                    Bars(CurrentIndex).ErLimits.Upper = -1.7E+308
                                    Bars(CurrentIndex).ErLimits.Lower = -1.7E+308
                                End If

                                MathHelper.WidenRange(Bars(CurrentIndex).Range, MinBoundBottom, AngleZ)
                                MathHelper.WidenRange(Bars(CurrentIndex).xbar, CoefficientF, CoefficientE)
                                If ElementCount > 0 And LayoutRows > 0 AndAlso ElementCount < Parameters.mincount(LayoutRows) Then
                                    Parameters.mincount(LayoutRows) = ElementCount
                                End If
                                If ElementCount > Parameters.MaxCount Then Parameters.MaxCount = ElementCount
                                If LayoutRows > 0 AndAlso ElementCount > PlotIndices(LayoutRows) Then PlotIndices(LayoutRows) = ElementCount
                                If LayoutRows > 0 Then TypeIndices(LayoutRows) += 1

                                ' The SD and individuals sums follow the same rules as in the raw
                                ' branch, including the degrees-of-freedom count through
                                ' LoadCaseCount.
                                If ElementCount > 1 Then
                                    If LayoutRows > 0 Then GroupIndices(LayoutRows) += 1
                                    LoadCaseCount = 0
                                    Bars(CurrentIndex).SD = 0.0#
                                    For RowCount = 1 To Parameters.NumVars
                                        If Not ValueEntries(RowCount).IsMissing Then
                                            ShearArea = UpperBounds(RowCount) - CoefficientD
                                            ShearArea *= ShearArea
                                            Bars(CurrentIndex).SSTotal += ShearArea
                                            If LayoutRows > 0 Then PlotXValues(LayoutRows) += ShearArea
                                            Bars(CurrentIndex).SD += ShearArea
                                            If LoadCaseCount = 1 Then
                                                Bars(CurrentIndex).SsTotalCount += 1
                                                If LayoutRows > 0 Then PlotYValues(LayoutRows) += 1.0#
                                            End If
                                            LoadCaseCount = 1
                                        End If
                                    Next

                                    ' Pooled SD
                                    If LayoutRows > 0 Then PlotWeights(LayoutRows) += ElementCount - 1
                                    ' As above, a subgroup with zero spread keeps SD 0 and stays
                                    ' out of the SD extremes and the sbar sum.
                                    If Bars(CurrentIndex).SD > 0.0# Then
                                        Bars(CurrentIndex).SD = Sqrt(Bars(CurrentIndex).SD / (ElementCount - 1))
                                        If LayoutRows > 0 Then PlotZValues(LayoutRows) += Bars(CurrentIndex).SD * Bars(CurrentIndex).SD * (ElementCount - 1)
                                        MathHelper.WidenRange(Bars(CurrentIndex).SD, WarpingConstant, TorsionalConstant)
                                        If LayoutRows > 0 Then SectionWidths(LayoutRows) += Bars(CurrentIndex).SD
                                    End If
                                ElseIf Not ValueEntries(1).IsMissing AndAlso LayoutRows > 0 Then
                                    ' Single values feed the individuals sums only when the first
                                    ' measurement position is present.
                                    ForceValues(LayoutRows) += 1.0#
                                    DisplacementValues(LayoutRows) += UpperBounds(1)
                                    MomentValues(LayoutRows) += UpperBounds(1) * UpperBounds(1)
                                End If
                            End If
                        End If
                    End If
                Next

                ' With at most one value per subgroup, the row just before the span is read so the
                ' first moving range has a predecessor. A missing value gets the -1.7E+308 marker.
                If Parameters.MaxCount = 1 AndAlso (Parameters.CalcRows.Method = 1 Or Parameters.CalcRows.Method = 3) AndAlso Parameters.First > 1 Then
                    ' The predecessor row is read through ReadRecord into AuxData, and only its
                    ' first measurement position is used.
                    ReDim AuxData(1)
                    CellWriter.ReadRecord(Parameters.First - 1, LabelVarIndex, ValueEntries, AuxData, CoverIndex)
                    If Not ValueEntries(1).IsMissing Then
                        ' AngleX becomes the starting previous value for the moving-range pass
                        ' below.
                        AngleX = CDbl(AuxData(ValueEntries(1).VarNo))
                    Else
                        AngleX = -1.7E+308
                    End If
                End If
            End If

            ' This finds the first and last data row of each segment, taking rows past a segment's
            ' end by Abs. ElementIndices starts at Last and NodeIndices at 0.
            If LayoutSpacing <> 0 Then
                ReDim ElementIndices(BraceCount)
                For LayoutRows = 1 To BraceCount
                    ' For a segment whose bars sit at rows 21, 25 and 34, with 34 past its end,
                    ' ElementIndices ends at 21 and NodeIndices at 34.
                    ElementIndices(LayoutRows) = Parameters.Last
                Next
                ReDim NodeIndices(BraceCount)
                For CurrentIndex = 1 To Parameters.obscount
                    LayoutRows = Abs(Bars(CurrentIndex).Segment)
                    If LayoutRows > 0 Then
                        LayerTotal = Bars(CurrentIndex).Row
                        If LayerTotal > NodeIndices(LayoutRows) Then NodeIndices(LayoutRows) = LayerTotal
                        If LayerTotal < ElementIndices(LayoutRows) Then ElementIndices(LayoutRows) = LayerTotal
                    End If
                Next
            End If

            ' The UI gets one more chance to process events before the summary pass.
            ProgressReporter.DoEvents()
            ' With no values or no kept subgroups the routine stops before Bars is trimmed.
            If Parameters.MaxCount <= 0 Or Parameters.obscount < 1 Then
                ErrorMessage = WarningMessages(117)
                Exit Sub
            End If

            ' Bars was sized for every possible row and is cut down to the subgroups kept.
            ReDim Preserve Bars(Parameters.obscount)

            '-------------------------------------------------------------------------------
            '   Compute xbarbar, sbar, rbar for each segment.
            '-------------------------------------------------------------------------------
            For LayoutRows = 1 To BraceCount
                ' The constants use the largest subgroup size, or n = 2 when every subgroup holds
                ' one value, since a moving range spans two values. They do not depend on the
                ' segment.
                If Parameters.MaxCount > 1 Then
                    ' Clearance takes d2, Stiffness takes d3 and PlateThickness takes c4, and F1
                    ' is built from c4. These values are copied to SampleFactor, Parameters.d3mc
                    ' and PreviousSumB further down.
                    Clearance = NormalDistribution.GetD2(Parameters.MaxCount, LowerBoundCoeffs)
                    Stiffness = NormalDistribution.GetD3(Parameters.MaxCount, LowerFactorArray)
                    PlateThickness = NormalDistribution.GetC4(Parameters.MaxCount)
                    Parameters.f1mc = NormalDistribution.GetF1(Parameters.MaxCount, PlateThickness)
                Else
                    Clearance = NormalDistribution.GetD2(2, LowerBoundCoeffs)
                    Stiffness = NormalDistribution.GetD3(2, LowerFactorArray)
                    PlateThickness = NormalDistribution.GetC4(2)
                    Parameters.f1mc = NormalDistribution.GetF1(2, PlateThickness)
                End If

                ' At least two degrees of freedom are needed for a pooled variance. Otherwise it
                ' is left at 0.
                If PlotYValues(LayoutRows) > 1.0# Then
                    ' LoadHistory is the pooled variance, sum of squares over degrees of freedom.
                    ' For a segment holding only {4, 7, 5} it is 4.667 / 2, about 2.333.
                    LoadHistory(LayoutRows) = PlotXValues(LayoutRows) / PlotYValues(LayoutRows)
                    If CombinationCount = 1 Then
                        ' Column 1 sigma is the pooled SD, the root of summed squares over summed
                        ' n - 1, or 0 when no subgroup had two values.
                        GridWeights(LayoutRows, 1) = If(PlotWeights(LayoutRows) > 0, Sqrt(PlotZValues(LayoutRows) / PlotWeights(LayoutRows)), 0.0#)
                    End If
                Else
                    LoadHistory(LayoutRows) = 0.0#
                    GridWeights(LayoutRows, 1) = 0.0#
                End If

                ' With one value per subgroup the range chart is turned off and moving ranges are
                ' used.
                If Parameters.MaxCount = 1 Then
                    ' Turning RangeChart off here also steers the column choice below to column 2
                    ' when AxialCount is 0.
                    Parameters.RangeChart = 0
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(133))
                    ' ExportCount counts moving ranges and Mu sums them. Spacing becomes their
                    ' mean.
                    ExportCount = 0
                    Mu = 0.0#
                    If Parameters.CalcRows.Method = 1 Or Parameters.CalcRows.Method = 3 Then
                        If Parameters.First > 1 Then
                            ' YAxisScale is the previous value. It starts at the predecessor row's
                            ' value when one was read, so the first bar also gets a moving range.
                            ' With predecessor 4 and values 5, 8, 6, the ranges are 1, 3 and 2,
                            ' and Spacing is 2.
                            YAxisScale = AngleX
                        Else
                            YAxisScale = -1.7E+308
                        End If
                    Else
                        YAxisScale = -1.7E+308
                    End If

                    ' For individuals the range becomes the moving range |previous - current|,
                    ' running over all bars regardless of segment. A missing bar gets the marker,
                    ' and the next present value is compared with the last present one. For 5, 8,
                    ' 6 the ranges are 3 and 2, so Spacing = 2.5.
                    For CurrentIndex = 1 To Parameters.obscount
                        If CurrentIndex Mod 1000 = 0 Then
                            ProgressReporter.DoEvents()
                            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CurrentIndex)
                        End If

                        TransverseStress = Bars(CurrentIndex).xbar
                        ' A range is formed only when both the previous and the current value are
                        ' present. Each formed range also widens the range extremes.
                        If YAxisScale <> -1.7E+308 And TransverseStress <> -1.7E+308 Then
                            ExportCount += 1
                            Bars(CurrentIndex).Range = Abs(YAxisScale - TransverseStress)
                            MathHelper.WidenRange(Bars(CurrentIndex).Range, MinBoundBottom, AngleZ)
                            Mu += Bars(CurrentIndex).Range
                        Else
                            Bars(CurrentIndex).Range = -1.7E+308
                        End If

                        If TransverseStress <> -1.7E+308 Then YAxisScale = TransverseStress
                    Next
                    ProgressReporter.DoEvents()
                    ' With no formed moving range Spacing is 0, so Rbar and the column 2 sigma
                    ' built from it are 0 as well.
                    If ExportCount > 0 Then
                        Spacing = Mu / ExportCount
                    Else
                        Spacing = 0.0#
                    End If
                End If

                If TableIndices(LayoutRows) > 0 Then
                    ' The grand mean is the sum of all values over the count of values, so larger
                    ' subgroups weigh more. {4, 7, 5} and {6} give 22 / 4 = 5.5, not the mean of
                    ' means, 5.667. All three estimate columns get it.
                    InfluenceMatrix(LayoutRows, 1) = StiffnessInverse(LayoutRows, 1) / TableIndices(LayoutRows)
                    InfluenceMatrix(LayoutRows, 2) = InfluenceMatrix(LayoutRows, 1)
                    InfluenceMatrix(LayoutRows, 3) = InfluenceMatrix(LayoutRows, 1)
                End If

                ' Rbar and sbar are divided by all subgroups in the segment, including those with
                ' one value or zero spread, which add nothing to the sums.
                If Parameters.Count(LayoutRows) > 0 Then
                    If Parameters.MaxCount > 1 Then
                        ' Rbar fills all three Transform columns and sbar fills ShearDistribution
                        ' columns 2 and 3, while column 1 takes the pooled SD.
                        Transform(LayoutRows, 2) = ZoneValues(LayoutRows) / Parameters.Count(LayoutRows)
                        Transform(LayoutRows, 3) = Transform(LayoutRows, 2)
                        Transform(LayoutRows, 1) = Transform(LayoutRows, 2)
                        ShearDistribution(LayoutRows, 3) = SectionWidths(LayoutRows) / Parameters.Count(LayoutRows)
                        ShearDistribution(LayoutRows, 2) = ShearDistribution(LayoutRows, 3)
                        ShearDistribution(LayoutRows, 1) = GridWeights(LayoutRows, 1)
                    Else
                        ' For individuals, the average moving range stands in for Rbar in every
                        ' column, and the sbar columns are 0.
                        Transform(LayoutRows, 2) = Spacing
                        Transform(LayoutRows, 3) = Spacing
                        Transform(LayoutRows, 1) = Spacing
                        ShearDistribution(LayoutRows, 3) = 0.0#
                        ShearDistribution(LayoutRows, 2) = 0.0#
                        ' The individuals SD needs at least two single values in the segment.
                        ' Otherwise column 1 is left unchanged.
                        If ForceValues(LayoutRows) > 1.0# Then
                            ' DisplacementValues is overwritten here with the mean of the single
                            ' values.
                            DisplacementValues(LayoutRows) = DisplacementValues(LayoutRows) / ForceValues(LayoutRows)
                            ' SD of individuals is (sum x^2 - n*mean^2)/(n-1). It is clamped at 0
                            ' against rounding, then the root is divided by c4(n). For 5, 8, 6 the
                            ' value is (125 - 120.333)/2 = 2.333, giving a root of 1.528.
                            ShearDistribution(LayoutRows, 1) = (MomentValues(LayoutRows) - DisplacementValues(LayoutRows) * DisplacementValues(LayoutRows) * ForceValues(LayoutRows)) / (ForceValues(LayoutRows) - 1.0#)
                            If Not (ShearDistribution(LayoutRows, 1) >= 0.0#) Then ShearDistribution(LayoutRows, 1) = 0.0#
                            ShearDistribution(LayoutRows, 1) = Sqrt(ShearDistribution(LayoutRows, 1))
                            ' c4 is taken for the number of single values, not for MaxCount. For
                            ' 5, 8, 6, c4(3) is about 0.886, so GridWeights column 1 is about
                            ' 1.724.
                            FlangeThickness = NormalDistribution.GetC4(ForceValues(LayoutRows))
                            GridWeights(LayoutRows, 1) = ShearDistribution(LayoutRows, 1) / FlangeThickness
                        End If
                    End If
                End If

                ' AxialCount picks which sigma column becomes the working one. 0 takes column 2
                ' (Rbar/d2) when the range chart is off and column 3 (sbar/c4) otherwise, 1 takes
                ' the pooled column 1, and 2 or 3 take the fixed or staged column 0. Any other
                ' value leaves ColumnIndex as it was.
                Select Case AxialCount
                    Case 0
                        If Parameters.RangeChart = 0 Then
                            ColumnIndex = 2
                        Else
                            ColumnIndex = 3
                        End If
                    Case 1
                        ColumnIndex = 1
                    Case 2, 3
                        ColumnIndex = 0
                End Select

                ' The constants computed at the top of this loop are handed to the names the later
                ' formulas use: c4 to PreviousSumB, d3 to Parameters.d3mc and d2 to SampleFactor.
                PreviousSumB = PlateThickness
                Parameters.d3mc = Stiffness
                SampleFactor = Clearance

                ' Column 0 sigma is 0 when MemberIndex is 0, and Parameters.FixedSigma for
                ' StageType 0. Otherwise it comes from Ycoordinates per segment, and segments past
                ' FooterRows reuse Ycoordinates(FooterRows), the last sigma entered.
                If CombinationCount = 1 Then
                    If MemberIndex = 0 Then
                        GridWeights(LayoutRows, 0) = 0.0#
                    ElseIf Parameters.StageType = 0 Then
                        GridWeights(LayoutRows, 0) = Parameters.FixedSigma
                    ElseIf LayoutRows <= FooterRows Then
                        GridWeights(LayoutRows, 0) = Ycoordinates(LayoutRows)
                    Else
                        ' Ycoordinates is read only at indices 1 through FooterRows.
                        GridWeights(LayoutRows, 0) = Ycoordinates(FooterRows)
                    End If
                End If

                ' Column 0 turns the fixed or staged sigma into centers: range center sigma*d2,
                ' and SD center sigma*c4 unless LineCount is 1.
                Transform(LayoutRows, 0) = GridWeights(LayoutRows, 0) * SampleFactor

                If LineCount = 1 Then
                    ShearDistribution(LayoutRows, 0) = GridWeights(LayoutRows, 0)
                Else
                    ShearDistribution(LayoutRows, 0) = GridWeights(LayoutRows, 0) * PreviousSumB
                End If

                ' Column 0 mean follows the same pattern: 0, Parameters.fixedxbar, or
                ' Xcoordinates, with segments past HeaderRows reusing the last staged entry.
                If CombinationCount = 1 Then
                    If Parameters.FixedMeanInt = 0 Then
                        InfluenceMatrix(LayoutRows, 0) = 0.0#
                    ElseIf Parameters.StageType = 0 Then
                        InfluenceMatrix(LayoutRows, 0) = Parameters.fixedxbar
                    ElseIf LayoutRows <= HeaderRows Then
                        InfluenceMatrix(LayoutRows, 0) = Xcoordinates(LayoutRows)
                    Else
                        ' Xcoordinates is read only at indices 1 through HeaderRows.
                        InfluenceMatrix(LayoutRows, 0) = Xcoordinates(HeaderRows)
                    End If
                End If

                ProgressReporter.DoEvents()
                ' Column 0 of the four result tables is filled here: sigma into SigmaFactorTable,
                ' range center into CenterTable, SD center into CenterTableAlt and mean into
                ' StiffnessInverse.
                SigmaFactorTable(LayoutRows, 0) = GridWeights(LayoutRows, 0)
                CenterTable(LayoutRows, 0) = Transform(LayoutRows, 0)
                CenterTableAlt(LayoutRows, 0) = ShearDistribution(LayoutRows, 0)
                StiffnessInverse(LayoutRows, 0) = InfluenceMatrix(LayoutRows, 0)

                ' Column 2 sigma is Rbar/d2 and column 3 is sbar/c4. For Rbar 2.5 with n = 2, d2 =
                ' 1.128 and sigma is about 2.216.
                GridWeights(LayoutRows, 2) = Transform(LayoutRows, 2) / SampleFactor
                ' For sbar 1.5 with n = 5, c4 is about 0.940 and sigma is about 1.596.
                GridWeights(LayoutRows, 3) = ShearDistribution(LayoutRows, 3) / PreviousSumB
                ' With one value per subgroup, column 1 keeps the individuals sigma that was
                ' already divided by c4.
                If Parameters.MaxCount > 1 Then GridWeights(LayoutRows, 1) = ShearDistribution(LayoutRows, 1)

                For RowCount = 1 To 3
                    SigmaFactorTable(LayoutRows, RowCount) = GridWeights(LayoutRows, RowCount)
                    CenterTableAlt(LayoutRows, RowCount) = ShearDistribution(LayoutRows, RowCount)
                    ' StiffnessInverse column 1 held the segment's sum of values until this point.
                    ' From here it holds the grand mean, which the working-mean step below reads.
                    StiffnessInverse(LayoutRows, RowCount) = InfluenceMatrix(LayoutRows, RowCount)
                    CenterTable(LayoutRows, RowCount) = Transform(LayoutRows, RowCount)
                Next
            Next

            ' The working sigma comes from the chosen column. The working mean is the grand mean
            ' unless a fixed mean is set.
            If CombinationCount = 1 Then
                For LayoutRows = 1 To BraceCount
                    ' ColumnIndex is the one set in the last pass of the segment loop, and it is
                    ' the same for every segment.
                    GridWeights(LayoutRows, 0) = SigmaFactorTable(LayoutRows, ColumnIndex)
                    If Parameters.FixedMeanInt = 0 Then
                        InfluenceMatrix(LayoutRows, 0) = StiffnessInverse(LayoutRows, 1)
                    Else
                        InfluenceMatrix(LayoutRows, 0) = StiffnessInverse(LayoutRows, 0)
                    End If
                Next
            End If

            ' One entry per segment change is appended to LabelFormat, carrying the last
            ' observation number of the segment that ends.
            If CombinationCount = 2 Then
                If BraceCount > 1 Then
                    ' For bars in segments 1, 1, 2, 2, 2, 3, entries are appended after
                    ' observations 2 and 5. Entries are added to whatever LabelFormat already
                    ' holds, and it is cleared only when there is a single segment.
                    segNum = Bars(1).Segment
                    For obsNum = 1 To Parameters.obscount
                        If Bars(obsNum).Segment <> segNum Then
                            lastObs = obsNum - 1
                            LabelFormat = LabelFormat & StringTable.GetString(50054) & lastObs.ToString() & StringTable.GetString(920824)
                            segNum = Bars(obsNum).Segment
                        End If
                    Next
                Else
                    LabelFormat = ""
                End If
            End If

            ' These seeds let the EWMA and moving-average passes replace them with real extremes.
            Parameters.MAmin = 1.7E+308
            Parameters.MAmax = -1.7E+308
            Parameters.xewmamin = 1.7E+308
            Parameters.xewmamax = -1.7E+308
            Parameters.REWMAmin = 1.7E+308
            Parameters.REWMAmax = -1.7E+308
            ' RulerCount and ChartType are set before the limit routines run.
            RulerCount = 1
            Parameters.ChartType = 0

            ' Limits must exist before run tests read them, and RecalculateLimits runs after both.
            ComputeLimits()
            CalculateRunTests()
            RecalculateLimits()
        End Sub

#End Region

    End Class

End Namespace
