' Builds the per-subgroup and per-segment statistics that the X-bar chart limit routines use. It
' merges the calculation and chart row ranges and sizes every segment-indexed array. It then walks
' the data rows (the grid from ComputeSubgroupSizes and FillOutputGrid, or filtered worksheet
' records), storing each kept subgroup's values, mean, range and SD in BarTypes and adding to
' per-segment sums. A pass per segment turns the sums into average range, average SD, pooled SD
' and grand mean, with fixed or staged values in column 0. It then picks one sigma column through
' ColumnCursor and calls the limit and runs routines for ChartType 1 and then 0.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder3

        ''' <summary>
        ''' Reads class fields that must already be set (CutoffIndex, CenterCount, SecondFlag,
        ''' ThirdSection, SecondCount, StageType and the rank and series tables) and leaves its
        ''' results in class and _chartParams arrays. The two early exits set _errorMessage and
        ''' return instead of throwing.
        ''' </summary>
        Private Sub BuildChartData()

            '******************************************
            'Subroutine to create the arrays for the calculations

            ' Find the starting and ending rows for chart and calc
            ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.CalcRows)
            ' Both row sets are resolved against the same RowStop, so calculation rows and chart
            ' rows can differ only by their own settings.
            ControlChartRules.SetRowRange(_chartParams.RowStop, _chartParams.ChartRows)
            ' Reset first and last to chart or calc row
            _chartParams.First = _chartParams.CalcRows.First
            ' First and Last become the union of both ranges. For example, calc rows 5–50 and
            ' chart rows 1–40 give First 1 and Last 50, so the reading loop covers every row
            ' either set needs.
            _chartParams.Last = _chartParams.CalcRows.Last
            ' Find first and last row for chart and calc

            If _chartParams.ChartRows.Last > _chartParams.Last Then _
                _chartParams.Last = _chartParams.ChartRows.Last
            If _chartParams.ChartRows.First < _chartParams.First Then _
                _chartParams.First = _chartParams.ChartRows.First
            ' An empty or one-row span cannot form a chart, so the method stops before any array
            ' is sized.
            If _chartParams.Last <= _chartParams.First Then
                _errorMessage = LabelTexts(116)
                Exit Sub
            End If

            If _chartParams.InputType = 0 Then
                ' For grid input the subgroup size is worked out and the grid filled first, and
                ' NumVars is then tied to that size so both reading branches can use NumVars as
                ' the per-subgroup width.
                ComputeSubgroupSizes()
                FillOutputGrid()
                _chartParams.NumVars = _chartParams.SubgroupSize
            End If

            ' Set the number of segments on the chart
            SecondStage = _chartParams.CalcRows.NumSegments
            ' Every segment array is sized to SecondStage. Segment loops run from 1, so index 0 of
            ' the one-dimensional arrays stays unused. In the (segment, 0..3) tables, column 0
            ' holds fixed or staged values and columns 1–3 hold estimates from the data.
            ReDim ThirdSeries(SecondStage)
            ReDim FirstSeries(SecondStage)
            ReDim SecondSeries(SecondStage)
            ReDim CodeIndexes(SecondStage)
            ReDim ModeValues(SecondStage)
            ReDim CenterTable(SecondStage, 3)
            ReDim GridWeights(SecondStage, 3)
            ReDim GridOffsets(SecondStage, 3)
            ReDim PeakValues(SecondStage)
            ReDim MeanTable(SecondStage, 3)
            ReDim ThirdGrid(SecondStage, 3)
            ReDim FourthGrid(SecondStage, 3)
            ReDim FirstMatrix(SecondStage, 3)
            ReDim ThirdMatrix(SecondStage, 3)
            ReDim BiasValues(SecondStage)
            ReDim FirstScatter(SecondStage)
            ReDim SecondScatter(SecondStage)
            If CutoffIndex = 1 Then
                ' These two tables are only re-created when CutoffIndex is 1. In other cases they
                ' keep whatever they held before this call.
                ReDim SecondMatrix(SecondStage, 3)
                ReDim FirstTable(SecondStage, 3)
            End If
            ReDim FourthScatter(SecondStage)
            ReDim ThirdScatter(SecondStage)
            ReDim SecondTable(SecondStage, 3)
            ReDim ThirdTable(SecondStage, 3)
            ReDim ItemOrder(SecondStage)
            ReDim ItemCodes(SecondStage)
            ReDim SecondVector(_chartParams.NumVars)
            ReDim _chartParams.mincount(SecondStage)
            ReDim _chartParams.XCenter(SecondStage)
            ReDim _chartParams.XSigma(SecondStage)
            ReDim _chartParams.arbar(SecondStage)
            ReDim _chartParams.axbar(SecondStage)
            ReDim _chartParams.brbar(SecondStage)
            ReDim _chartParams.bxbar(SecondStage)
            ReDim _chartParams.rcenter(SecondStage)
            ReDim _chartParams.rsigma(SecondStage)
            ReDim _chartParams.Mean(SecondStage)
            ReDim _chartParams.Sigma(SecondStage)
            ReDim _chartParams.capcount(SecondStage)
            ReDim _chartParams.cl3Lower(SecondStage)
            ReDim _chartParams.cl3upper(SecondStage)
            ReDim _chartParams.cl4lower(SecondStage)
            ReDim _chartParams.cl4upper(SecondStage)
            ReDim _chartParams.PrcntUs(SecondStage)
            ReDim _chartParams.PrcntLs(SecondStage)
            ' Histogram bins use 8 slots (0–7) per segment and Freq uses 11 (0–10).
            ReDim _chartParams.bin(SecondStage, 7)
            ReDim _chartParams.bincount(SecondStage, 7)
            ReDim _chartParams.cpk1(SecondStage)
            ReDim _chartParams.cpk2(SecondStage)
            ReDim _chartParams.cpk(SecondStage)
            ReDim _chartParams.CP(SecondStage)
            ReDim _chartParams.ztarget(SecondStage)
            ReDim _chartParams.zlower(SecondStage)
            ReDim _chartParams.zupper(SecondStage)
            ReDim _chartParams.cpLower(SecondStage)
            ReDim _chartParams.cpUpper(SecondStage)
            ReDim _chartParams.cpkLower(SecondStage)
            ReDim _chartParams.cpkUpper(SecondStage)
            ReDim _chartParams.Freq(SecondStage, 10)
            ReDim _chartParams.xbarLow(SecondStage)
            ReDim _chartParams.xbarUp(SecondStage)
            ReDim _chartParams.sbarLow(SecondStage)
            ReDim _chartParams.sbarUp(SecondStage)
            ReDim _chartParams.rbarLow(SecondStage)
            ReDim _chartParams.rbarUp(SecondStage)
            ReDim _chartParams.Count(SecondStage)
            ReDim ScatterIndexes(SecondStage)
            ReDim RowIndexes(SecondStage)   ' First Row
            ReDim ColumnIndexes(SecondStage)

            ' Make histogram arrays with 1000 elements.  If necessary, ReDim later.
            SecondLevel = 1000
            SecondBlock = 0
            ReDim TableValues(SecondLevel)

            ' Set MINIMUM values for the range, xbar, ewma xbar, and ewma R
            FourthAmount = 1.7E+308
            ' Each minimum starts at +1.7E+308 and each maximum at -1.7E+308, so the first value
            ' passed to MathHelper.WidenRange sets both ends of its pair.
            MaxUpperLimit = -1.7E+308
            SixthSpread = FourthAmount
            FifthSpread = MaxUpperLimit
            FifthPeak = 1.7E+308
            FourthPeak = -1.7E+308

            For FirstSection = 1 To SecondStage
                ' mincount starts at NumVars, the largest count a subgroup can have, and is
                ' lowered as smaller subgroups are read.
                _chartParams.mincount(FirstSection) = _chartParams.NumVars
            Next
            _chartParams.MaxCount = 0

            ' TotalValue and ErrorValue form the overall low/high pair for individual values
            ' across all kept rows, inverted here like the pairs above.
            ErrorValue = -1.7E+308
            TotalValue = 1.7E+308

            '********************************************

            ' Display warning message
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, LabelTexts(34))
            End With

            '*********************************************

            Dim i As Integer
            Dim segmentNumber, rowIndex, lastRow As Integer

            '***************************************************
            '*****Beginning of calculation code****************

            If (_chartParams.InputType = 0) Then

                ReDim FirstObjects(_chartParams.SubgroupSize)
                _chartParams.obscount = 0
                ' Arrays are sized to RowCount2 because the grid branch can keep at most one
                ' subgroup per grid row. ReDim without Preserve gives each element fresh default
                ' fields.
                ReDim BarTypes(RowCount2)
                ReDim FirstNames(RowCount2)
                ReDim SecondNames(RowCount2)

                For i = 1 To RowCount2

                    ' FlagValues is re-created for each row so flags from the previous row cannot
                    ' carry over.
                    ReDim FlagValues(_chartParams.SubgroupSize)
                    ' Display status of the program every 1000 rows
                    If i Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        With _panelForm
                            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(987197) & CStr(i))
                        End With
                    End If

                    ' Fills CellValues, FlagValues (False marks a usable position) and
                    ' FirstObjects for row i, and returns in ThirdLevel the count that is compared
                    ' with SubgroupSize just below.
                    Call CellWriter.PutRowInArray(i, _chartParams.SubgroupSize, CellValues, FlagValues, FirstObjects, ThirdLevel)

                    If ThirdLevel <> 0 Then
                        If (_chartParams.LabelVar > 0) AndAlso FirstValueTypes(SecondSpan).IsMissing Then
                            ThirdLevel -= 1  ' A user defined missing subgroup label variable is missing
                        End If
                    End If

                    ' A row is kept only when ThirdLevel is below SubgroupSize, that is when at
                    ' least one position is usable. obscount is then both the number of kept
                    ' subgroups and the index of this one.
                    If ThirdLevel < _chartParams.SubgroupSize Then
                        _chartParams.obscount += 1
                        _subgroupIndex = _chartParams.obscount
                        BarTypes(_chartParams.obscount).Row = i
                        BarTypes(_chartParams.obscount).Segment = -1
                        ' Segment search: each segment whose rFirst is at or before the row sets
                        ' the segment to +k if the row is within RLast and to -k if it is past it,
                        ' and later segments override earlier ones. With segments 1–10 and 21–30,
                        ' row 5 gets 1, row 15 gets -1, row 25 gets 2 and row 35 gets -2. Rows
                        ' before every segment keep -1. Only positive segments add to the
                        ' per-segment sums below.
                        For RunCount = 1 To _chartParams.CalcRows.NumSegments
                            If (_chartParams.CalcRows.rFirst(RunCount) <= i) Then
                                If i <= _chartParams.CalcRows.RLast(RunCount) Then
                                    BarTypes(_chartParams.obscount).Segment = RunCount
                                Else
                                    BarTypes(_chartParams.obscount).Segment = -RunCount
                                End If
                            End If
                        Next

                        FirstSection = BarTypes(_chartParams.obscount).Segment
                        BarTypes(_chartParams.obscount).Missing = ThirdLevel

                        ' If label variable found, put in label
                        If _chartParams.LabelVar > 0 Then
                            ' The subgroup label is in grid column SubgroupSize+1 and the point
                            ' label in SubgroupSize+2. An empty label falls back to the row number
                            ' as text.
                            TitleText = CellValues(i, _chartParams.SubgroupSize + 1)
                            If TitleText > "" Then
                                FirstNames(_chartParams.obscount) = TitleText
                            Else
                                FirstNames(_chartParams.obscount) = Format(i)
                            End If
                        Else
                            FirstNames(_chartParams.obscount) = Format(i)
                        End If

                        ' Add subgroup point label variable if used
                        If _chartParams.PointLabelVar > 0 Then
                            TitleText = CellValues(i, _chartParams.SubgroupSize + 2)
                            If (TitleText > "") Then
                                SecondNames(_chartParams.obscount) = TitleText
                            Else
                                SecondNames(_chartParams.obscount) = ""
                            End If
                        Else
                            SecondNames(_chartParams.obscount) = ""
                        End If

                        ' If a non-missing entry is found, process
                        ColumnCount = 0
                        FourthSpread = 0
                        FourthTableValue = 1.7E+308
                        ThirdTableValue = -1.7E+308
                        ' RawData is first sized for every position, then filled compactly with
                        ' usable values only, then cut to ColumnCount. With NumVars 5 and two
                        ' flagged positions, the three usable values go to RawData(1..3).
                        ReDim Preserve BarTypes(_subgroupIndex).RawData(_chartParams.NumVars)
                        For RunCount = 1 To _chartParams.NumVars
                            If FlagValues(RunCount) = False Then
                                FirstSpread = FirstObjects(RunCount)
                                ' SecondVector keeps values at their original positions for the SD
                                ' loop below. It is not cleared between rows, but that loop reads
                                ' only positions whose flag is False, so older entries are never
                                ' used.
                                SecondVector(RunCount) = FirstSpread
                                MathHelper.WidenRange(FirstSpread, TotalValue, ErrorValue)
                                MathHelper.WidenRange(FirstSpread, FourthTableValue, ThirdTableValue)
                                FourthSpread = FourthSpread + SecondVector(RunCount)
                                ColumnCount = ColumnCount + 1
                                BarTypes(_subgroupIndex).RawData(ColumnCount) = FirstSpread
                            End If
                        Next
                        BarTypes(_subgroupIndex).NumRawData = ColumnCount
                        ReDim Preserve BarTypes(_subgroupIndex).RawData(ColumnCount)

                        ' Range is high minus low among usable values. For 2, 4 and 6 the range is
                        ' 4.
                        BarTypes(_subgroupIndex).Range = (ThirdTableValue - FourthTableValue)
                        ' Per-segment sums: Count adds subgroups, CodeIndexes adds values,
                        ' SecondTable(seg, 1) adds the sum of values and ModeValues adds ranges.
                        ' These later become the grand mean and the average range.
                        If FirstSection > 0 Then
                            _chartParams.Count(FirstSection) += 1
                            CodeIndexes(FirstSection) += ColumnCount
                            SecondTable(FirstSection, 1) = SecondTable(FirstSection, 1) + FourthSpread
                            ModeValues(FirstSection) = ModeValues(FirstSection) + BarTypes(_subgroupIndex).Range
                        End If

                        BarTypes(_subgroupIndex).Count = ColumnCount
                        ' The mean divides by the usable count. A kept row always has at least one
                        ' usable position.
                        FourthSpread = FourthSpread / ColumnCount
                        BarTypes(_subgroupIndex).xbar = FourthSpread
                        ' Initialize the ewma values
                        If _chartParams.ShowMA = 1 Then
                            ' -1.7E+308 marks the moving-average and EWMA fields and their limits
                            ' as not yet computed. Code that fills them later can test for this
                            ' value.
                            BarTypes(_subgroupIndex).Ewmaxbar = -1.7E+308
                            BarTypes(_subgroupIndex).ExLimits.Upper = -1.7E+308
                            BarTypes(_subgroupIndex).ExLimits.Lower = -1.7E+308
                        End If

                        If _chartParams.ShowEwmaXbar = 1 Then
                            BarTypes(_subgroupIndex).Ewmaxbar = -1.7E+308
                            BarTypes(_subgroupIndex).ExLimits.Upper = -1.7E+308
                            BarTypes(_subgroupIndex).ExLimits.Lower = -1.7E+308
                        End If
                        ' Initialize the EwmaR values
                        If _chartParams.ShowEwmaR = 1 Then
                            BarTypes(_subgroupIndex).EwmaRbar = -1.7E+308
                            BarTypes(_subgroupIndex).ErLimits.Upper = -1.7E+308
                            BarTypes(_subgroupIndex).ErLimits.Lower = -1.7E+308
                        End If

                        '  Selects max and min
                        MathHelper.WidenRange(BarTypes(_subgroupIndex).Range, FourthAmount, MaxUpperLimit)
                        MathHelper.WidenRange(BarTypes(_subgroupIndex).xbar, SixthSpread, FifthSpread)

                        ' Check for min and max count
                        If ColumnCount > 0 And FirstSection > 0 Then
                            If ColumnCount < _chartParams.mincount(FirstSection) Then _
                                _chartParams.mincount(FirstSection) = ColumnCount
                        End If

                        If ColumnCount > _chartParams.MaxCount Then _chartParams.MaxCount = ColumnCount

                        ' Find the max
                        If FirstSection > 0 AndAlso ColumnCount > ScatterIndexes(FirstSection) Then ScatterIndexes(FirstSection) = ColumnCount
                        If FirstSection > 0 Then ItemCodes(FirstSection) += 1
                        If ColumnCount > 1 Then

                            ' Add 1 to counter of number of subgroups used for sd
                            If FirstSection > 0 Then ItemOrder(FirstSection) += 1

                            ' Calculate sd for subgroup and accumulate
                            PointCount = 0
                            ' PointCount skips the first usable value so that SsTotalCount and
                            ' SecondScatter grow by n - 1 per subgroup, the degrees of freedom of
                            ' its sum of squares. FirstScatter gets the sum of squared deviations
                            ' from the subgroup mean.
                            BarTypes(_subgroupIndex).SD = 0

                            For RunCount = 1 To _chartParams.NumVars
                                If FlagValues(RunCount) = False Then
                                    ' For 2, 4 and 6 the mean is 4, the squared deviations are 4,
                                    ' 0 and 4, the sum is 8, and SsTotalCount rises by 2.
                                    PeakValue = SecondVector(RunCount) - FourthSpread
                                    PeakValue = PeakValue * PeakValue
                                    BarTypes(_subgroupIndex).SSTotal += PeakValue

                                    ' Accumulate Total SS Within for each segment
                                    If FirstSection > 0 Then FirstScatter(FirstSection) += PeakValue

                                    BarTypes(_subgroupIndex).SD += PeakValue
                                    If PointCount = 1 Then
                                        BarTypes(_subgroupIndex).SsTotalCount += 1
                                        If FirstSection > 0 Then SecondScatter(FirstSection) += 1
                                    End If
                                    PointCount = 1
                                End If
                            Next

                            ' A subgroup whose values are all equal keeps SD 0. It then adds only
                            ' its n - 1 to FourthScatter and nothing to ThirdScatter or PeakValues,
                            ' although it was already counted in ItemOrder.
                            If FirstSection > 0 Then FourthScatter(FirstSection) += (ColumnCount - 1)
                            If BarTypes(_subgroupIndex).SD > 0 Then
                                ' SD = sqrt(SS / (n - 1)), so 8 over 2 gives SD 2. ThirdScatter
                                ' then adds SD² × (n - 1), which is the sum of squares again (8),
                                ' and FourthScatter holds the matching n - 1. Their ratio later
                                ' gives the pooled SD.
                                BarTypes(_subgroupIndex).SD = Math.Sqrt(BarTypes(_subgroupIndex).SD / (ColumnCount - 1))
                                If FirstSection > 0 Then ThirdScatter(FirstSection) += BarTypes(_subgroupIndex).SD * BarTypes(_subgroupIndex).SD * (ColumnCount - 1)

                                MathHelper.WidenRange(BarTypes(_subgroupIndex).SD, FifthPeak, FourthPeak)
                                ' PeakValues sums subgroup SDs for the average SD. The division
                                ' later is by Count, which also includes single-value and zero-SD
                                ' subgroups.
                                If FirstSection > 0 Then PeakValues(FirstSection) += BarTypes(_subgroupIndex).SD
                            End If

                        ElseIf FlagValues(1) = False Then
                            ' Get average for segment if only one value
                            If FirstSection > 0 Then

                                FirstSeries(FirstSection) += 1
                                ThirdSeries(FirstSection) += SecondVector(1)
                                SecondSeries(FirstSection) += (SecondVector(1) * SecondVector(1))

                            End If
                        End If
                    End If
                Next

            Else 'if varcol

                ' Record input is read only between First and Last, so arrays sized to Last can
                ' index any kept subgroup by obscount.
                ReDim FirstObjects(FirstLevel)
                _chartParams.obscount = 0
                ReDim BarTypes(_chartParams.Last)
                ReDim FirstNames(_chartParams.Last)
                ReDim SecondNames(_chartParams.Last)

                For RowCursor = _chartParams.First To _chartParams.Last

                    ' Display status of the program every 1000 rows
                    If RowCursor Mod 1000 = 0 Then
                        ProgressReporter.DoEvents()
                        With _panelForm
                            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(RowCursor))
                        End With
                    End If

                    ' A row must pass the filter and RowXbarLimSub before it is read. Rows that
                    ' fail neither get a subgroup nor take part in any sum.
                    If FilterEngine.IsRowAllowed(RowCursor) Then

                        IsEnabled = RowXbarLimSub(RowCursor)

                        If (IsEnabled) Then

                            ' ReadRecord fills FirstValueTypes (missing flag and VarNo per
                            ' position) and FirstObjects, and sets ThirdLevel. Missing
                            ' subgroup-label and point-label values are then taken out of
                            ' ThirdLevel, so a row is not dropped only because its labels are
                            ' missing.
                            Call CellWriter.ReadRecord(RowCursor, SecondSpan, FirstValueTypes, FirstObjects, ThirdLevel)

                            If ThirdLevel <> 0 Then
                                If (_chartParams.LabelVar > 0) AndAlso FirstValueTypes(FirstLimitCount).IsMissing Then
                                    ThirdLevel -= 1  ' A user defined missing subgroup label variable is missing
                                End If
                                If (_chartParams.PointLabelVar > 0) AndAlso FirstValueTypes(SecondLimitCount).IsMissing Then
                                    ThirdLevel -= 1  ' A user defined missing subgroup label variable is missing
                                End If
                            End If

                            ' This branch compares with NumVars rather than SubgroupSize. After
                            ' the adjustment above, a record is kept when fewer than NumVars
                            ' measurement positions are missing.
                            If ThirdLevel < _chartParams.NumVars Then

                                _chartParams.obscount += 1
                                _subgroupIndex = _chartParams.obscount
                                BarTypes(_chartParams.obscount).Row = RowCursor
                                BarTypes(_chartParams.obscount).Segment = -1
                                For RunCount = 1 To _chartParams.CalcRows.NumSegments
                                    If (_chartParams.CalcRows.rFirst(RunCount) <= RowCursor) Then
                                        If RowCursor <= _chartParams.CalcRows.RLast(RunCount) Then
                                            BarTypes(_chartParams.obscount).Segment = RunCount
                                        Else
                                            BarTypes(_chartParams.obscount).Segment = -RunCount
                                        End If
                                    End If
                                Next

                                FirstSection = BarTypes(_chartParams.obscount).Segment

                                BarTypes(_chartParams.obscount).Missing = ThirdLevel

                                ' If label variable found, put in label
                                If _chartParams.LabelVar > 0 Then
                                    ' Labels are read from FirstObjects at the label variable's
                                    ' index, not from a fixed grid column.
                                    TitleText = FirstObjects(_chartParams.LabelVar)
                                    If TitleText > "" Then
                                        FirstNames(_chartParams.obscount) = TitleText
                                    Else
                                        FirstNames(_chartParams.obscount) = Format(RowCursor)
                                    End If
                                Else
                                    FirstNames(_chartParams.obscount) = Format(RowCursor)
                                End If

                                ' Add subgroup point label variable if used
                                If _chartParams.PointLabelVar > 0 Then
                                    TitleText = FirstObjects(_chartParams.PointLabelVar)
                                    If TitleText > "" Then
                                        SecondNames(_chartParams.obscount) = TitleText
                                    Else
                                        SecondNames(_chartParams.obscount) = ""
                                    End If
                                Else
                                    SecondNames(_chartParams.obscount) = ""
                                End If

                                ' If a non-missing entry is found, process
                                ColumnCount = 0
                                FourthSpread = 0
                                FourthTableValue = 1.7E+308
                                ThirdTableValue = -1.7E+308
                                ReDim Preserve BarTypes(_subgroupIndex).RawData(_chartParams.NumVars)
                                For RunCount = 1 To _chartParams.NumVars
                                    If FirstValueTypes(RunCount).IsMissing = False Then
                                        ' VarNo maps measurement position RunCount to its slot in
                                        ' FirstObjects. From here on the steps match the grid
                                        ' branch, except that missing is tested with IsMissing
                                        ' instead of FlagValues.
                                        FirstSpread = FirstObjects(FirstValueTypes(RunCount).VarNo)
                                        SecondVector(RunCount) = FirstSpread
                                        MathHelper.WidenRange(FirstSpread, TotalValue, ErrorValue)
                                        MathHelper.WidenRange(FirstSpread, FourthTableValue, ThirdTableValue)
                                        FourthSpread = FourthSpread + SecondVector(RunCount)
                                        ColumnCount = ColumnCount + 1
                                        BarTypes(_subgroupIndex).RawData(ColumnCount) = FirstSpread
                                    End If
                                Next
                                BarTypes(_subgroupIndex).NumRawData = ColumnCount
                                ReDim Preserve BarTypes(_subgroupIndex).RawData(ColumnCount)

                                BarTypes(_subgroupIndex).Range = (ThirdTableValue - FourthTableValue)
                                If FirstSection > 0 Then
                                    _chartParams.Count(FirstSection) += 1
                                    CodeIndexes(FirstSection) += ColumnCount
                                    SecondTable(FirstSection, 1) = SecondTable(FirstSection, 1) + FourthSpread
                                    ModeValues(FirstSection) = ModeValues(FirstSection) + BarTypes(_subgroupIndex).Range
                                End If

                                BarTypes(_subgroupIndex).Count = ColumnCount
                                FourthSpread = FourthSpread / ColumnCount
                                BarTypes(_subgroupIndex).xbar = FourthSpread
                                ' Initialize the ewma values
                                If _chartParams.ShowMA = 1 Then
                                    BarTypes(_subgroupIndex).Ewmaxbar = -1.7E+308
                                    BarTypes(_subgroupIndex).ExLimits.Upper = -1.7E+308
                                    BarTypes(_subgroupIndex).ExLimits.Lower = -1.7E+308
                                End If

                                If _chartParams.ShowEwmaXbar = 1 Then
                                    BarTypes(_subgroupIndex).Ewmaxbar = -1.7E+308
                                    BarTypes(_subgroupIndex).ExLimits.Upper = -1.7E+308
                                    BarTypes(_subgroupIndex).ExLimits.Lower = -1.7E+308
                                End If
                                ' Initialize the EwmaR values
                                If _chartParams.ShowEwmaR = 1 Then
                                    BarTypes(_subgroupIndex).EwmaRbar = -1.7E+308
                                    BarTypes(_subgroupIndex).ErLimits.Upper = -1.7E+308
                                    BarTypes(_subgroupIndex).ErLimits.Lower = -1.7E+308
                                End If

                                '  Selects max and min
                                MathHelper.WidenRange(BarTypes(_subgroupIndex).Range, FourthAmount, MaxUpperLimit)
                                MathHelper.WidenRange(BarTypes(_subgroupIndex).xbar, SixthSpread, FifthSpread)

                                ' Check for min and max count
                                If ColumnCount > 0 And FirstSection > 0 Then
                                    If ColumnCount < _chartParams.mincount(FirstSection) Then _
                                        _chartParams.mincount(FirstSection) = ColumnCount
                                End If

                                If ColumnCount > _chartParams.MaxCount Then _chartParams.MaxCount = ColumnCount

                                ' Find the max
                                If FirstSection > 0 AndAlso ColumnCount > ScatterIndexes(FirstSection) Then ScatterIndexes(FirstSection) = ColumnCount
                                If FirstSection > 0 Then ItemCodes(FirstSection) += 1
                                If ColumnCount > 1 Then

                                    ' Add 1 to counter of number of subgroups used for sd
                                    If FirstSection > 0 Then ItemOrder(FirstSection) += 1

                                    ' Calculate sd for subgroup and accumulate
                                    PointCount = 0
                                    BarTypes(_subgroupIndex).SD = 0
                                    For RunCount = 1 To _chartParams.NumVars
                                        If FirstValueTypes(RunCount).IsMissing = False Then
                                            PeakValue = SecondVector(RunCount) - FourthSpread
                                            PeakValue = PeakValue * PeakValue
                                            BarTypes(_subgroupIndex).SSTotal += PeakValue

                                            ' Accumulate Total SS Within for each segment
                                            If FirstSection > 0 Then FirstScatter(FirstSection) += PeakValue

                                            BarTypes(_subgroupIndex).SD += PeakValue
                                            If PointCount = 1 Then
                                                BarTypes(_subgroupIndex).SsTotalCount += 1
                                                If FirstSection > 0 Then SecondScatter(FirstSection) += 1
                                            End If
                                            PointCount = 1
                                        End If
                                    Next

                                    If FirstSection > 0 Then FourthScatter(FirstSection) += (ColumnCount - 1)
                                    If BarTypes(_subgroupIndex).SD > 0 Then

                                        BarTypes(_subgroupIndex).SD = Math.Sqrt(BarTypes(_subgroupIndex).SD / (ColumnCount - 1))
                                        If FirstSection > 0 Then ThirdScatter(FirstSection) += BarTypes(_subgroupIndex).SD * BarTypes(_subgroupIndex).SD * (ColumnCount - 1)

                                        MathHelper.WidenRange(BarTypes(_subgroupIndex).SD, FifthPeak, FourthPeak)
                                        If FirstSection > 0 Then PeakValues(FirstSection) += BarTypes(_subgroupIndex).SD
                                    End If
                                ElseIf FirstValueTypes(1).IsMissing = False Then
                                    ' Get average for segment if only one value
                                    If FirstSection > 0 Then

                                        FirstSeries(FirstSection) += 1
                                        ThirdSeries(FirstSection) += SecondVector(1)
                                        SecondSeries(FirstSection) += (SecondVector(1) * SecondVector(1))

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' When every subgroup has one value and Method is 1 or 3, the record just before
                ' First is read. Its first value seeds the first moving range, and a missing value
                ' becomes the -1.7E+308 sentinel so that no range is formed.
                If _chartParams.MaxCount = 1 AndAlso (_chartParams.CalcRows.Method = 1 Or _chartParams.CalcRows.Method = 3) AndAlso (_chartParams.First > 1) Then
                    ReDim SecondObjects(1)
                    Call CellWriter.ReadRecord(_chartParams.First - 1, SecondSpan, FirstValueTypes, SecondObjects, ThirdLevel)
                    If FirstValueTypes(1).IsMissing = False Then
                        FirstAmount = SecondObjects(FirstValueTypes(1).VarNo)
                    Else
                        FirstAmount = -1.7E+308
                    End If
                End If

            End If

            '*********************************************
            ' Combine stored linked data
            If ThirdSection <> 0 Then
                ReDim OrderIndexes(SecondStage)
                For FirstSection = 1 To SecondStage
                    OrderIndexes(FirstSection) = _chartParams.Last
                Next
                ReDim RankIndexes(SecondStage)
                For _subgroupIndex = 1 To _chartParams.obscount
                    FirstSection = Math.Abs(BarTypes(_subgroupIndex).Segment)
                    If (FirstSection > 0) Then
                        RowCursor = BarTypes(_subgroupIndex).Row
                        If RowCursor > RankIndexes(FirstSection) Then RankIndexes(FirstSection) = RowCursor
                        If RowCursor < OrderIndexes(FirstSection) Then OrderIndexes(FirstSection) = RowCursor
                    End If
                Next
            End If

            '*********************************************

            ProgressReporter.DoEvents()
            ' No usable value (MaxCount 0) or no kept subgroup leaves nothing to chart, so the
            ' method stops before any constant or division uses these counts.
            If _chartParams.MaxCount <= 0 Or _chartParams.obscount < 1 Then
                _errorMessage = LabelTexts(117)
                Exit Sub
            End If

            ' BarTypes is cut to the kept subgroups, so later loops over 1..obscount see no empty
            ' slots.
            ReDim Preserve BarTypes(_chartParams.obscount)

            For FirstSection = 1 To SecondStage

                ' The constants are looked up for the largest subgroup size. With single values
                ' they are looked up at size 2, because each moving range spans two points. The
                ' lookup does not depend on the segment.
                If _chartParams.MaxCount > 1 Then
                    SigmaCombined = NormalDistribution.GetD2Constant(_chartParams.MaxCount, SampleValues)
                    CorrelationValue = NormalDistribution.GetD3Constant(_chartParams.MaxCount, SpreadTable)
                    CenterSpreadA = NormalDistribution.GetC4Constant(_chartParams.MaxCount)
                    _chartParams.f1mc = NormalDistribution.GetF1(_chartParams.MaxCount, CenterSpreadA)
                Else
                    SigmaCombined = NormalDistribution.GetD2Constant(2, SampleValues)
                    CorrelationValue = NormalDistribution.GetD3Constant(2, SpreadTable)
                    CenterSpreadA = NormalDistribution.GetC4Constant(2)
                    _chartParams.f1mc = NormalDistribution.GetF1(2, CenterSpreadA)
                End If

                ' BiasValues is SS within divided by its summed degrees of freedom, and only when
                ' that sum is at least 2. With CutoffIndex 1 the pooled SD is sqrt(ThirdScatter /
                ' FourthScatter), and 0 when there are no degrees of freedom.
                If SecondScatter(FirstSection) > 1.0# Then
                    BiasValues(FirstSection) = FirstScatter(FirstSection) / SecondScatter(FirstSection)

                    If CutoffIndex = 1 Then
                        SecondMatrix(FirstSection, 1) = If(FourthScatter(FirstSection) > 0, Math.Sqrt(ThirdScatter(FirstSection) / FourthScatter(FirstSection)), 0.0#)
                    End If
                Else
                    BiasValues(FirstSection) = 0.0#
                    SecondMatrix(FirstSection, 1) = 0.0#
                End If

                ' When all subgroups have one value, each subgroup Range is replaced by the
                ' absolute difference from the previous mean. This pass runs on each segment loop
                ' and always covers all subgroups, so WeightFactor comes out the same for every
                ' segment.
                If _chartParams.MaxCount = 1 Then
                    _chartParams.RangeChart = 0
                    With _panelForm
                        NoteWriter.AppendText(.RichTextBox_Notes, LabelTexts(133))
                    End With

                    PrintCount = 0
                    LabelValue = 0.0#
                    If _chartParams.CalcRows.Method = 1 Or _chartParams.CalcRows.Method = 3 Then
                        If _chartParams.First > 1 Then
                            RightMargin = FirstAmount
                        Else
                            RightMargin = -1.7E+308
                        End If
                    Else
                        RightMargin = -1.7E+308
                    End If
                    For _subgroupIndex = 1 To _chartParams.obscount

                        If _subgroupIndex Mod 1000 = 0 Then
                            ProgressReporter.DoEvents()
                            With _panelForm
                                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_subgroupIndex))
                            End With
                        End If
                        SecondCenter = BarTypes(_subgroupIndex).xbar
                        ' With means 10, 13 and 11 and no earlier value, the ranges are sentinel,
                        ' 3 and 2, PrintCount is 2 and WeightFactor is 2.5. A sentinel mean leaves
                        ' RightMargin unchanged, so the next range skips over it.
                        If (RightMargin <> -1.7E+308) And (SecondCenter <> -1.7E+308) Then

                            PrintCount += 1   'This is the number of differences used to calculate averages
                            BarTypes(_subgroupIndex).Range = Math.Abs(RightMargin - SecondCenter)
                            MathHelper.WidenRange(BarTypes(_subgroupIndex).Range, FourthAmount, MaxUpperLimit)
                            LabelValue += BarTypes(_subgroupIndex).Range
                        Else
                            BarTypes(_subgroupIndex).Range = -1.7E+308

                        End If
                        If SecondCenter <> -1.7E+308 Then RightMargin = SecondCenter
                    Next

                    ProgressReporter.DoEvents()

                    If PrintCount > 0 Then  'Nothing was added if the average was 0
                        WeightFactor = LabelValue / PrintCount
                    Else
                        WeightFactor = 0.0#
                    End If

                End If

                If CodeIndexes(FirstSection) > 0 Then
                    ' The segment grand mean is the sum of values over the count of values, copied
                    ' to columns 1–3. For example, subgroups summing to 12 and 18 over 6 values
                    ' give 5.
                    FirstTable(FirstSection, 1) = SecondTable(FirstSection, 1) / CodeIndexes(FirstSection)
                    FirstTable(FirstSection, 2) = FirstTable(FirstSection, 1)
                    FirstTable(FirstSection, 3) = FirstTable(FirstSection, 1)
                End If

                If _chartParams.Count(FirstSection) > 0 Then
                    ' For real subgroups, column 2 (copied to 1 and 3) is the average range,
                    ' column 3 of ThirdGrid is the average SD and column 1 is the pooled SD. For
                    ' single values the moving-range average fills all three range columns and the
                    ' SD columns 2–3 are 0.
                    If _chartParams.MaxCount > 1 Then
                        GridWeights(FirstSection, 2) = ModeValues(FirstSection) / _chartParams.Count(FirstSection)
                        GridWeights(FirstSection, 3) = GridWeights(FirstSection, 2)
                        GridWeights(FirstSection, 1) = GridWeights(FirstSection, 2)

                        ThirdGrid(FirstSection, 3) = PeakValues(FirstSection) / _chartParams.Count(FirstSection)
                        ThirdGrid(FirstSection, 2) = ThirdGrid(FirstSection, 3)
                        ThirdGrid(FirstSection, 1) = SecondMatrix(FirstSection, 1)
                    Else
                        GridWeights(FirstSection, 2) = WeightFactor
                        GridWeights(FirstSection, 3) = WeightFactor
                        GridWeights(FirstSection, 1) = WeightFactor
                        ThirdGrid(FirstSection, 3) = 0.0#
                        ThirdGrid(FirstSection, 2) = 0.0#
                        If FirstSeries(FirstSection) > 1.0# Then
                            ThirdSeries(FirstSection) = ThirdSeries(FirstSection) / FirstSeries(FirstSection)
                            ' Sample variance of individual values: (Σx² − mean²·n) / (n − 1). For
                            ' 2, 4 and 6, (56 − 16·3) / 2 = 4, so the SD is 2. A negative or NaN
                            ' result is clamped to 0 before the square root, and the SD is then
                            ' divided by GetC4Constant(n).
                            ThirdGrid(FirstSection, 1) = (SecondSeries(FirstSection) - ThirdSeries(FirstSection) * ThirdSeries(FirstSection) * FirstSeries(FirstSection)) / (FirstSeries(FirstSection) - 1)
                            If Not (ThirdGrid(FirstSection, 1) >= 0.0#) Then ThirdGrid(FirstSection, 1) = 0.0#
                            ThirdGrid(FirstSection, 1) = Math.Sqrt(ThirdGrid(FirstSection, 1))
                            MeanValue = NormalDistribution.GetC4Constant(FirstSeries(FirstSection))
                            SecondMatrix(FirstSection, 1) = ThirdGrid(FirstSection, 1) / MeanValue
                        End If
                    End If
                End If

                ' ColumnCursor chooses the column of FirstMatrix copied into SecondMatrix(seg, 0)
                ' after this loop: 0 for the fixed or staged value, 1 for pooled SD, 2 or 3 for
                ' the estimates from range or SD. Any other CenterCount leaves the previous
                ' ColumnCursor in place.
                Select Case CenterCount
                    Case 0
                        If _chartParams.RangeChart = 0 Then
                            ColumnCursor = 2
                        Else
                            ColumnCursor = 3
                        End If
                    Case 1
                        ColumnCursor = 1
                    Case 2, 3
                        ColumnCursor = 0
                End Select

                BaseCenter = CenterSpreadA
                _chartParams.d3mc = CorrelationValue
                SigmaBase = SigmaCombined

                If CutoffIndex = 1 Then
                    ' Column 0 sigma: 0 when SecondCount is 0, the single fixed sigma when
                    ' StageType is 0, otherwise the per-stage LowerSeries. Segments past
                    ' SecondRank reuse the last stage, so with SecondRank 2, segment 4 takes
                    ' LowerSeries(2).
                    If SecondCount = 0 Then
                        SecondMatrix(FirstSection, 0) = 0.0#
                    ElseIf _chartParams.StageType = 0 Then
                        SecondMatrix(FirstSection, 0) = _chartParams.FixedSigma
                    ElseIf FirstSection <= SecondRank Then
                        SecondMatrix(FirstSection, 0) = LowerSeries(FirstSection)
                    Else
                        SecondMatrix(FirstSection, 0) = LowerSeries(SecondRank)
                    End If
                End If
                ' From the column 0 sigma, the range center is sigma × the GetD2Constant value.
                ' The SD center is sigma × the GetC4Constant value, or sigma itself when
                ' SecondFlag is 1.
                GridWeights(FirstSection, 0) = SecondMatrix(FirstSection, 0) * SigmaBase
                If SecondFlag = 1 Then
                    ThirdGrid(FirstSection, 0) = SecondMatrix(FirstSection, 0)
                Else
                    ThirdGrid(FirstSection, 0) = SecondMatrix(FirstSection, 0) * BaseCenter
                End If

                If CutoffIndex = 1 Then
                    ' Column 0 mean follows the same rule with FixedMeanInt, fixedxbar,
                    ' UpperSeries and FirstRank. A zero here is replaced later by the segment's
                    ' grand mean.
                    If _chartParams.FixedMeanInt = 0 Then
                        FirstTable(FirstSection, 0) = 0.0#
                    ElseIf _chartParams.StageType = 0 Then
                        FirstTable(FirstSection, 0) = _chartParams.fixedxbar
                    ElseIf FirstSection <= FirstRank Then
                        FirstTable(FirstSection, 0) = UpperSeries(FirstSection)
                    Else
                        FirstTable(FirstSection, 0) = UpperSeries(FirstRank)
                    End If
                End If

                ProgressReporter.DoEvents()

                ' All four columns for this segment are copied into FirstMatrix, CenterTable,
                ' MeanTable and SecondTable. The selection step below overwrites column 0 of
                ' SecondMatrix and FirstTable and reads the copies.
                FirstMatrix(FirstSection, 0) = SecondMatrix(FirstSection, 0)
                CenterTable(FirstSection, 0) = GridWeights(FirstSection, 0)
                MeanTable(FirstSection, 0) = ThirdGrid(FirstSection, 0)
                SecondTable(FirstSection, 0) = FirstTable(FirstSection, 0)

                ' Sigma estimates: average range over the GetD2Constant value, and average SD over
                ' the GetC4Constant value. For real subgroups column 1 is the pooled SD itself.
                ' For single values it stays the c4-adjusted individual SD set above.
                SecondMatrix(FirstSection, 2) = GridWeights(FirstSection, 2) / SigmaBase
                SecondMatrix(FirstSection, 3) = ThirdGrid(FirstSection, 3) / BaseCenter
                If _chartParams.MaxCount > 1 Then SecondMatrix(FirstSection, 1) = ThirdGrid(FirstSection, 1)

                For RunCount = 1 To 3
                    FirstMatrix(FirstSection, RunCount) = SecondMatrix(FirstSection, RunCount)
                    MeanTable(FirstSection, RunCount) = ThirdGrid(FirstSection, RunCount)
                    SecondTable(FirstSection, RunCount) = FirstTable(FirstSection, RunCount)
                    CenterTable(FirstSection, RunCount) = GridWeights(FirstSection, RunCount)
                Next

            Next

            If CutoffIndex = 1 Then
                For FirstSection = 1 To SecondStage
                    ' This runs after the segment loop, so the ColumnCursor from the last pass
                    ' applies to every segment. The chosen sigma and the mean (grand mean when no
                    ' fixed mean is set) end up in column 0 for the limit routines.
                    SecondMatrix(FirstSection, 0) = FirstMatrix(FirstSection, ColumnCursor)
                    If _chartParams.FixedMeanInt = 0 Then
                        FirstTable(FirstSection, 0) = SecondTable(FirstSection, 1)
                    Else
                        FirstTable(FirstSection, 0) = SecondTable(FirstSection, 0)
                    End If
                Next
            End If

            If CutoffIndex = 2 Then
                If SecondStage > 1 Then
                    ' One LimitName piece is added for each point where the segment number changes
                    ' between consecutive subgroups, negative segments included. Segments 1, 1, 1,
                    ' 2, 2 change at subgroup 4, so lastRow is 3, a subgroup index rather than a
                    ' worksheet row.
                    segmentNumber = BarTypes(1).Segment
                    For rowIndex = 1 To _chartParams.obscount
                        If BarTypes(rowIndex).Segment <> segmentNumber Then
                            lastRow = rowIndex - 1
                            LimitName = LimitName & StringTable.GetString(50054) & lastRow.ToString() & StringTable.GetString(920824)
                            segmentNumber = BarTypes(rowIndex).Segment
                        End If
                    Next
                Else
                    LimitName = ""
                End If
            End If

            ' The moving-average and EWMA extremes start inverted so the limit routines can widen
            ' them from their first computed value.
            _chartParams.MAmin = 1.7E+308
            _chartParams.MAmax = -1.7E+308
            _chartParams.xewmamin = 1.7E+308
            _chartParams.xewmamax = -1.7E+308
            _chartParams.REWMAmin = 1.7E+308
            _chartParams.REWMAmax = -1.7E+308
            FirstRow = 1

            ' CalculateRuns is called right after each chart type's limits, once for ChartType 1
            ' and once for ChartType 0. CalculateControlLimits runs after both.
            _chartParams.ChartType = 1
            ComputeChartLimits()
            CalculateRuns()

            _chartParams.ChartType = 0
            ComputeLimits()
            CalculateRuns()

            CalculateControlLimits()
        End Sub

    End Class
End Namespace
