' Scans the worksheet rows once and turns each usable row into a subgroup point that holds its
' kept values, mean, range and standard deviation, tagged with the calculation segment it falls
' in. While scanning, it adds per-segment running sums to class-level arrays. A second loop turns
' those sums into one centre line and several sigma estimates per segment: a fixed value, a pooled
' SD, the average range over d2 and the average SD over c4. The results go into parallel tables
' indexed by segment and by estimate column 0 to 3. Everything is shared through fields, so the
' scan must finish before the per-segment loop. The limit, run-rule, capability and CUSUM routines
' are called last, in a fixed order, to read what is left behind.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator

    ''' <summary>
    ''' Either failure sets _errorMessage and returns before any limits are computed: message 116
    ''' for an empty row span, message 117 when no row yields a usable subgroup.
    ''' </summary>
    Private Sub BuildXbarChart()
        'find range of rows to scan for subgroup line chart and subgroup points over all segments
        ControlChartRules.SetRowRange(_parameters.RowStop, _parameters.CalcRows) 'find start and stop
        ControlChartRules.SetRowRange(_parameters.RowStop, _parameters.ChartRows)
        'get max and min rows
        _parameters.First = _parameters.CalcRows.First
        _parameters.Last = _parameters.CalcRows.Last

        If _parameters.ChartRows.Last > _parameters.Last Then
            _parameters.Last = _parameters.ChartRows.Last
        End If
        If _parameters.ChartRows.First < _parameters.First Then
            _parameters.First = _parameters.ChartRows.First
        End If
        ' A span with no rows, or only one, cannot make a chart.
        If _parameters.Last <= _parameters.First Then
            _errorMessage = _messages(116)
            Exit Sub
        End If

        If _parameters.InputType = 0 Then 'subgroup data input
            CalcSubgroupSize() 'check and find segments, get segment limits
            BuildSubgroupMatrix()
            ' For subgroup input the data width is the subgroup size, which sizes Upper and bounds
            ' every inner value loop below.
            _parameters.NumVars = _parameters.SubgroupSize
        End If

        ' Segment arrays are used from index 1 to Bins. In the (Bins, 3) tables, column 0 holds a
        ' fixed or finally chosen value and columns 1 to 3 hold the three computed estimates.
        Bins = _parameters.CalcRows.NumSegments

        ReDim SegmentSums(Bins)
        ReDim SegmentCounts(Bins)
        ReDim SegmentSumSquares(Bins)
        ReDim Codes(Bins)
        ReDim Weights(Bins)

        ReDim ControlLimitTable(Bins, 3)
        ReDim InitialUpperMatrix(Bins, 3)
        ReDim Flexibility(Bins, 3)
        ReDim Vector(Bins)
        ReDim Jacobian(Bins, 3)
        ReDim Hessian(Bins, 3)
        ReDim SdMatrix(Bins, 3)
        ReDim _sigmaTable(Bins, 3)
        ReDim Forces(Bins, 3)
        ReDim Trace(Bins)
        ReDim Abscissa(Bins)
        ReDim Ordinates(Bins)

        If Priority = 1 Then
            ReDim CenterMatrix(Bins, 3)
            ReDim Covariance(Bins, 3)
        End If
        ReDim Gradients(Bins)
        ReDim Residuals(Bins)
        ReDim Correlation(Bins, 3)
        ReDim Projection(Bins, 3)
        ReDim LoadIds(Bins)
        ReDim MaterialIds(Bins)

        ' Upper holds the current subgroup's values by column position and is overwritten for each
        ' row, so it is only valid inside one pass of the scan.
        ReDim Upper(_parameters.NumVars)
        ReDim _parameters.mincount(Bins) 'minimum count for an xbar
        ReDim _parameters.XCenter(Bins) 'xbar for each segment
        ReDim _parameters.XSigma(Bins)  'sigma for each segment
        ReDim _parameters.arbar(Bins)
        ReDim _parameters.axbar(Bins)
        ReDim _parameters.brbar(Bins)
        ReDim _parameters.bxbar(Bins)
        ReDim _parameters.rcenter(Bins)
        ReDim _parameters.rsigma(Bins)
        ReDim _parameters.Mean(Bins) 'mean of each segment
        ReDim _parameters.Sigma(Bins) ' sigma of each segment
        ReDim _parameters.capcount(Bins)
        ReDim _parameters.cl3Lower(Bins)
        ReDim _parameters.cl3upper(Bins)
        ReDim _parameters.cl4lower(Bins)
        ReDim _parameters.cl4upper(Bins)
        ReDim _parameters.PrcntUs(Bins)
        ReDim _parameters.PrcntLs(Bins)
        ReDim _parameters.bin(Bins, 7)
        ReDim _parameters.bincount(Bins, 7)
        ReDim _parameters.cpk1(Bins)
        ReDim _parameters.cpk2(Bins)
        ReDim _parameters.cpk(Bins)
        ReDim _parameters.CP(Bins)
        ReDim _parameters.ztarget(Bins)
        ReDim _parameters.zlower(Bins)
        ReDim _parameters.zupper(Bins)
        ReDim _parameters.cpLower(Bins)
        ReDim _parameters.cpUpper(Bins)
        ReDim _parameters.cpkLower(Bins)
        ReDim _parameters.cpkUpper(Bins)
        ReDim _parameters.Freq(Bins, 10)
        ReDim _parameters.xbarLow(Bins)
        ReDim _parameters.xbarUp(Bins)
        ReDim _parameters.sbarLow(Bins)
        ReDim _parameters.sbarUp(Bins)
        ReDim _parameters.rbarLow(Bins)
        ReDim _parameters.rbarUp(Bins)
        ReDim _parameters.Count(Bins)
        ReDim Orders(Bins)
        ReDim Bars(Bins)
        ReDim Tendons(Bins)

        Columns = 1000 'allow up to 1000 nc
        Style = 0
        ReDim Buffer(Columns)
        ' NC is an extreme sentinel: running minima start at +NC and maxima at -NC, so any real
        ' value lies between them. Later, -NC also marks a point that has no value, such as the
        ' first moving range.
        Const NC As Double = 1.7E+308
        Lambda = NC
        Kappa = -NC
        Amplitude = Lambda
        Frequency = Kappa
        Norm = NC
        Residual = -NC
        ' The minimum subgroup size per segment starts at the full width, so the scan can only
        ' lower it.
        For _rowIndex = 1 To Bins
            _parameters.mincount(_rowIndex) = _parameters.NumVars
        Next
        _parameters.MaxCount = 0
        Strain = -NC
        Curvature = NC

        Dim index As Integer
        Dim LastUsableRow As Integer
        Dim obsIndex As Integer

        NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(34))
        If _parameters.InputType = 0 Then
            ReDim Options(_parameters.SubgroupSize) 'holds the data for 1 subgroup
            _parameters.obscount = 0 'actual number of valid subgroups
            ReDim XbarPoints(Iteration)
            ReDim Names(Iteration)
            ReDim Units(Iteration)
            For index = 1 To Iteration
                ' ReDim clears every flag to False on each row, so exclusions from the previous
                ' subgroup cannot carry over.
                ReDim Enabled(_parameters.SubgroupSize) 'valid/invalid data point
                ' Every 1000 rows the UI gets to process events, and the notes get the current row
                ' number as a progress mark.
                If index Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(987197) & index)
                End If
                CellWriter.ReadSubgroupRow(index, _parameters.SubgroupSize, Grid, Enabled, Options, Nodes)


                'If this observation counts for subgroups
                If Nodes <> 0 Then
                    'Check for missing label
                    If _parameters.LabelVar > 0 Then
                        ' A row with a missing label has its Nodes count lowered by one before the
                        ' keep test below.
                        If Entries(_labelVarIndex).IsMissing Then
                            Nodes = Nodes - 1
                        End If
                    End If

                End If

                ' The row becomes a point only when Nodes is below the subgroup size, and Nodes is
                ' stored on the point as Missing. Points are numbered densely by obscount, so
                ' point numbers and worksheet rows differ once any row is dropped.
                If Nodes < _parameters.SubgroupSize Then ' count of number of non-missing data points
                    _parameters.obscount = _parameters.obscount + 1
                    _segmentIndex = _parameters.obscount
                    XbarPoints(_parameters.obscount).Row = index
                    XbarPoints(_parameters.obscount).Segment = -1
                    ' A later segment overwrites an earlier one, so a point ends with the last
                    ' segment starting at or before its row: positive if inside it, negative if
                    ' past its end, -1 if before every start. Example: segments at rows 1-10 and
                    ' 21-30 give row 25 the value 2, row 15 the value -1 and row 35 the value -2.
                    For _rawIndex = 1 To _parameters.CalcRows.NumSegments
                        If _parameters.CalcRows.rFirst(_rawIndex) <= index Then
                            If index <= _parameters.CalcRows.RLast(_rawIndex) Then
                                XbarPoints(_parameters.obscount).Segment = _rawIndex
                            Else
                                XbarPoints(_parameters.obscount).Segment = -_rawIndex
                            End If
                        End If
                    Next
                    ' Only positive segment numbers feed the per-segment sums below, so rows
                    ' outside or between segments still get chart points but leave the segment
                    ' statistics untouched.
                    _rowIndex = XbarPoints(_parameters.obscount).Segment
                    XbarPoints(_parameters.obscount).Missing = Nodes

                    'get label
                    If _parameters.LabelVar > 0 Then
                        ' The label sits in the grid column just after the subgroup values and the
                        ' point label in the next one. An empty label falls back to the row
                        ' number.
                        FlagText = Grid(index, _parameters.SubgroupSize + 1)
                        If FlagText > "" Then
                            Names(_parameters.obscount) = FlagText
                        Else
                            Names(_parameters.obscount) = Format(index)
                        End If
                    Else
                        Names(_parameters.obscount) = Format(index)
                    End If

                    If _parameters.PointLabelVar > 0 Then
                        FlagText = Grid(index, _parameters.SubgroupSize + 2)
                        If FlagText > "" Then
                            Units(_parameters.obscount) = FlagText
                        Else
                            Units(_parameters.obscount) = ""
                        End If
                    Else
                        Units(_parameters.obscount) = ""
                    End If

                    ' Per-row accumulators: ColumnCount counts kept values, Wavelength is their
                    ' sum (later their mean), and Rate and Decay are the low and high used for the
                    ' range.
                    ColumnCount = 0
                    Wavelength = 0.0#
                    Rate = 1.7E+308
                    Decay = -1.7E+308


                    ' RawData is first sized to the full width, then trimmed to the number of kept
                    ' values, which are packed from index 1. Example: a subgroup of 5 with column
                    ' 3 excluded ends with RawData(1 To 4).
                    ReDim Preserve XbarPoints(_segmentIndex).RawData(_parameters.NumVars)
                    For _rawIndex = 1 To _parameters.NumVars
                        ' A True flag excludes the value. Only unflagged values enter the sums,
                        ' the range and the overall value bounds Curvature and Strain.
                        If Not Enabled(_rawIndex) Then
                            CurrentValue = Options(_rawIndex)
                            Upper(_rawIndex) = CurrentValue
                            MathHelper.WidenRange(CurrentValue, Curvature, Strain)
                            MathHelper.WidenRange(CurrentValue, Rate, Decay)
                            Wavelength = Wavelength + Upper(_rawIndex)
                            ColumnCount = ColumnCount + 1
                            XbarPoints(_segmentIndex).RawData(ColumnCount) = CurrentValue
                        End If
                    Next
                    XbarPoints(_segmentIndex).NumRawData = ColumnCount
                    ReDim Preserve XbarPoints(_segmentIndex).RawData(ColumnCount)

                    XbarPoints(_segmentIndex).Range = Decay - Rate
                    ' Per segment: Count and MaterialIds count subgroups, Codes counts values,
                    ' Correlation column 1 sums values for the grand mean, and Weights sums ranges
                    ' for the average range.
                    If _rowIndex > 0 Then
                        _parameters.Count(_rowIndex) += 1
                        Codes(_rowIndex) += ColumnCount 'number of observations in segment
                        Correlation(_rowIndex, 1) += Wavelength
                        Weights(_rowIndex) += XbarPoints(_segmentIndex).Range
                    End If


                    XbarPoints(_segmentIndex).Count = ColumnCount
                    ' From here Wavelength is the subgroup mean, and the deviation loop below
                    ' depends on it being the mean rather than the sum.
                    Wavelength = Wavelength / ColumnCount
                    XbarPoints(_segmentIndex).xbar = Wavelength

                    ' The moving-average and EWMA fields are seeded with -NC, the same marker used
                    ' elsewhere for values that are absent.
                    If _parameters.ShowMA = 1 Then
                        XbarPoints(_segmentIndex).Ewmaxbar = -NC
                        XbarPoints(_segmentIndex).ExLimits.Upper = -NC
                        XbarPoints(_segmentIndex).ExLimits.Lower = -NC

                    End If
                    If _parameters.ShowEwmaXbar = 1 Then
                        XbarPoints(_segmentIndex).Ewmaxbar = -NC
                        XbarPoints(_segmentIndex).ExLimits.Upper = -NC
                        XbarPoints(_segmentIndex).ExLimits.Lower = -NC
                    End If


                    If _parameters.ShowEwmaR = 1 Then
                        XbarPoints(_segmentIndex).EwmaRbar = -NC
                        XbarPoints(_segmentIndex).ErLimits.Upper = -NC
                        XbarPoints(_segmentIndex).ErLimits.Lower = -NC
                    End If

                    MathHelper.WidenRange(XbarPoints(_segmentIndex).Range, Lambda, Kappa)
                    MathHelper.WidenRange(XbarPoints(_segmentIndex).xbar, Amplitude, Frequency)

                    ' mincount and Orders track the smallest and largest subgroup size in each
                    ' segment. MaxCount tracks the largest over all points, and it later picks the
                    ' chart constants and decides whether this is an individuals chart.
                    If ColumnCount > 0 And _rowIndex > 0 Then
                        If ColumnCount < _parameters.mincount(_rowIndex) Then
                            _parameters.mincount(_rowIndex) = ColumnCount
                        End If
                    End If
                    If ColumnCount > _parameters.MaxCount Then
                        _parameters.MaxCount = ColumnCount
                    End If
                    If _rowIndex > 0 AndAlso ColumnCount > Orders(_rowIndex) Then
                        Orders(_rowIndex) = ColumnCount
                    End If

                    If _rowIndex > 0 Then
                        MaterialIds(_rowIndex) += 1
                    End If

                    ' IterationLimit skips counting the first kept value, so SsTotalCount and
                    ' Ordinates each gain n-1 per subgroup. Example: values 2, 4 and 6 have mean 4
                    ' and squared deviations 4, 0 and 4, so they add 8 to Abscissa and 2 to
                    ' Ordinates, with SD = Sqrt(8/2) = 2.
                    If ColumnCount > 1 Then 'sigma calculation only if more than 1 data point
                        If _rowIndex > 0 Then
                            LoadIds(_rowIndex) += 1
                        End If

                        IterationLimit = 0

                        XbarPoints(_segmentIndex).SD = 0
                        For _rawIndex = 1 To _parameters.NumVars
                            If Not Enabled(_rawIndex) Then
                                Chi = Upper(_rawIndex) - Wavelength 'how far from the mean
                                Chi = Chi * Chi
                                XbarPoints(_segmentIndex).SSTotal += Chi
                                If _rowIndex > 0 Then
                                    Abscissa(_rowIndex) = Abscissa(_rowIndex) + Chi
                                End If
                                XbarPoints(_segmentIndex).SD = XbarPoints(_segmentIndex).SD + Chi
                                If IterationLimit = 1 Then
                                    XbarPoints(_segmentIndex).SsTotalCount = XbarPoints(_segmentIndex).SsTotalCount + 1
                                    If _rowIndex > 0 Then
                                        Ordinates(_rowIndex) = Ordinates(_rowIndex) + 1
                                    End If
                                End If
                                IterationLimit = 1
                            End If
                        Next
                        ' A subgroup whose values are all equal adds its degrees of freedom to
                        ' Gradients and nothing to Residuals or Vector. It is still counted in
                        ' Count, so it pulls the average SD (Vector / Count) down.
                        If _rowIndex > 0 Then Gradients(_rowIndex) += ColumnCount - 1 'sum of degrees of freedom
                        ' When SD is positive, the square root is taken and Residuals gets back
                        ' the subgroup's sum of squares, here 2*2*2 = 8. Vector gathers SDs for
                        ' the average SD.
                        If XbarPoints(_segmentIndex).SD > 0 Then
                            XbarPoints(_segmentIndex).SD = Sqrt(XbarPoints(_segmentIndex).SD / (ColumnCount - 1))
                            If _rowIndex > 0 Then Residuals(_rowIndex) += XbarPoints(_segmentIndex).SD * XbarPoints(_segmentIndex).SD * (ColumnCount - 1)

                            MathHelper.WidenRange(XbarPoints(_segmentIndex).SD, Norm, Residual)
                            If _rowIndex > 0 Then
                                Vector(_rowIndex) = Vector(_rowIndex) + XbarPoints(_segmentIndex).SD
                            End If
                        End If
                    Else 'only one data point
                        ' Subgroups with one value feed the segment's individuals sums, which
                        ' serve as the fallback sigma when every subgroup has size 1. Only
                        ' position 1 is checked here.
                        If Not Enabled(1) Then
                            If _rowIndex > 0 Then
                                SegmentCounts(_rowIndex) += 1
                                SegmentSums(_rowIndex) += Upper(1)
                                SegmentSumSquares(_rowIndex) += Upper(1) * Upper(1)
                            End If
                        End If
                    End If
                End If
            Next
        Else 'Stats input
            ReDim Options(Rows)
            _parameters.obscount = 0
            ' Sizing by Last is enough because each Tag adds at most one point and Tag never
            ' exceeds Last.
            ReDim XbarPoints(_parameters.Last)
            ReDim Names(_parameters.Last)
            ReDim Units(_parameters.Last)
            For Tag = _parameters.First To _parameters.Last

                If Tag Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & Tag)
                End If

                ' A row is read only if the row filter allows it and it passes the subgroup test.
                ' Rows failing either are skipped without a point.
                If FilterEngine.IsRowAllowed(Tag) Then
                    IsConverged = IsValidSubgroup(Tag) 'subgroup test should pass this input
                    If IsConverged Then 'A valid subgroup
                        CellWriter.ReadRecord(Tag, _labelVarIndex, Entries, Options, Nodes)
                        If Nodes <> 0 Then 'a nonmissing subgroup count
                            'check label variable
                            If _parameters.LabelVar > 0 Then
                                If Entries(_labelVarIndex).IsMissing Then
                                    Nodes = Nodes - 1
                                End If
                            End If
                        End If

                        ' This branch mirrors the subgroup branch, except that the width is
                        ' NumVars, labels come from the record's own label columns, and values are
                        ' fetched through each entry's VarNo.
                        If Nodes < _parameters.NumVars Then 'valid data
                            _parameters.obscount = _parameters.obscount + 1
                            _segmentIndex = _parameters.obscount
                            XbarPoints(_parameters.obscount).Row = Tag
                            XbarPoints(_parameters.obscount).Segment = -1
                            For _rawIndex = 1 To _parameters.CalcRows.NumSegments
                                If _parameters.CalcRows.rFirst(_rawIndex) <= Tag Then
                                    If Tag <= _parameters.CalcRows.RLast(_rawIndex) Then
                                        XbarPoints(_parameters.obscount).Segment = _rawIndex
                                    Else
                                        XbarPoints(_parameters.obscount).Segment = -_rawIndex
                                    End If
                                End If
                            Next

                            _rowIndex = XbarPoints(_parameters.obscount).Segment
                            XbarPoints(_parameters.obscount).Missing = Nodes
                            If _parameters.LabelVar > 0 Then
                                FlagText = Options(_parameters.LabelVar)
                                If FlagText > "" Then
                                    Names(_parameters.obscount) = FlagText
                                Else
                                    Names(_parameters.obscount) = Format(Tag)
                                End If
                            Else
                                Names(_parameters.obscount) = Format(Tag)
                            End If

                            If _parameters.PointLabelVar > 0 Then
                                FlagText = Options(_parameters.PointLabelVar)
                                If FlagText > "" Then
                                    Units(_parameters.obscount) = FlagText
                                Else
                                    Units(_parameters.obscount) = ""
                                End If
                            Else
                                Units(_parameters.obscount) = ""
                            End If

                            ColumnCount = 0
                            Wavelength = 0.0#

                            Rate = 1.7E+308
                            Decay = -1.7E+308
                            ReDim Preserve XbarPoints(_segmentIndex).RawData(_parameters.NumVars)
                            ' As above, only non-missing entries enter the sums, bounds and packed
                            ' RawData, and Upper is indexed by entry position so the deviation
                            ' loop can reread it.
                            For _rawIndex = 1 To _parameters.NumVars 'include nonmissing data points in stats to calculate sigma, xbar, range for limit calculations
                                If Not Entries(_rawIndex).IsMissing Then
                                    CurrentValue = Options(Entries(_rawIndex).VarNo)
                                    Upper(_rawIndex) = CurrentValue
                                    MathHelper.WidenRange(CurrentValue, Curvature, Strain)
                                    MathHelper.WidenRange(CurrentValue, Rate, Decay)
                                    Wavelength = Wavelength + Upper(_rawIndex)
                                    ColumnCount = ColumnCount + 1
                                    XbarPoints(_segmentIndex).RawData(ColumnCount) = CurrentValue
                                End If
                            Next
                            XbarPoints(_segmentIndex).NumRawData = ColumnCount
                            ReDim Preserve XbarPoints(_segmentIndex).RawData(ColumnCount)

                            XbarPoints(_segmentIndex).Range = Decay - Rate
                            If _rowIndex > 0 Then
                                _parameters.Count(_rowIndex) += 1
                                Codes(_rowIndex) += ColumnCount
                                Correlation(_rowIndex, 1) += Wavelength
                                Weights(_rowIndex) = Weights(_rowIndex) + XbarPoints(_segmentIndex).Range
                            End If


                            XbarPoints(_segmentIndex).Count = ColumnCount
                            Wavelength = Wavelength / ColumnCount
                            XbarPoints(_segmentIndex).xbar = Wavelength

                            If _parameters.ShowMA = 1 Then
                                XbarPoints(_segmentIndex).Ewmaxbar = -NC
                                XbarPoints(_segmentIndex).ExLimits.Upper = -NC
                                XbarPoints(_segmentIndex).ExLimits.Lower = -NC

                            End If
                            If _parameters.ShowEwmaXbar = 1 Then
                                XbarPoints(_segmentIndex).Ewmaxbar = -NC
                                XbarPoints(_segmentIndex).ExLimits.Upper = -NC
                                XbarPoints(_segmentIndex).ExLimits.Lower = -NC
                            End If


                            If _parameters.ShowEwmaR = 1 Then
                                XbarPoints(_segmentIndex).EwmaRbar = -NC
                                XbarPoints(_segmentIndex).ErLimits.Upper = -NC
                                XbarPoints(_segmentIndex).ErLimits.Lower = -NC
                            End If

                            MathHelper.WidenRange(XbarPoints(_segmentIndex).Range, Lambda, Kappa)
                            MathHelper.WidenRange(XbarPoints(_segmentIndex).xbar, Amplitude, Frequency)

                            If ColumnCount > 0 And _rowIndex > 0 Then
                                If ColumnCount < _parameters.mincount(_rowIndex) Then
                                    _parameters.mincount(_rowIndex) = ColumnCount
                                End If
                            End If
                            If ColumnCount > _parameters.MaxCount Then
                                _parameters.MaxCount = ColumnCount
                            End If
                            If _rowIndex > 0 AndAlso ColumnCount > Orders(_rowIndex) Then
                                Orders(_rowIndex) = ColumnCount
                            End If

                            If _rowIndex > 0 Then
                                MaterialIds(_rowIndex) += 1
                            End If

                            ' Same deviation and degrees-of-freedom bookkeeping as the subgroup
                            ' branch: n-1 per subgroup into Ordinates and Gradients, and the sum
                            ' of squares into Abscissa and Residuals.
                            If ColumnCount > 1 Then
                                If _rowIndex > 0 Then
                                    LoadIds(_rowIndex) += 1
                                End If

                                IterationLimit = 0

                                XbarPoints(_segmentIndex).SD = 0
                                For _rawIndex = 1 To _parameters.NumVars
                                    If Not Entries(_rawIndex).IsMissing Then
                                        Chi = Upper(_rawIndex) - Wavelength
                                        Chi = Chi * Chi
                                        XbarPoints(_segmentIndex).SSTotal += Chi

                                        If _rowIndex > 0 Then
                                            Abscissa(_rowIndex) = Abscissa(_rowIndex) + Chi
                                        End If
                                        XbarPoints(_segmentIndex).SD = XbarPoints(_segmentIndex).SD + Chi
                                        If IterationLimit = 1 Then
                                            XbarPoints(_segmentIndex).SsTotalCount = XbarPoints(_segmentIndex).SsTotalCount + 1
                                            If _rowIndex > 0 Then
                                                Ordinates(_rowIndex) = Ordinates(_rowIndex) + 1
                                            End If
                                        End If
                                        IterationLimit = 1
                                    End If
                                Next
                                If _rowIndex > 0 Then Gradients(_rowIndex) = Gradients(_rowIndex) + (ColumnCount - 1)
                                If XbarPoints(_segmentIndex).SD > 0 Then
                                    XbarPoints(_segmentIndex).SD = Sqrt(XbarPoints(_segmentIndex).SD / (ColumnCount - 1))
                                    If _rowIndex > 0 Then Residuals(_rowIndex) = Residuals(_rowIndex) + XbarPoints(_segmentIndex).SD * XbarPoints(_segmentIndex).SD * (ColumnCount - 1)
                                    MathHelper.WidenRange(XbarPoints(_segmentIndex).SD, Norm, Residual)
                                    If _rowIndex > 0 Then
                                        Vector(_rowIndex) = Vector(_rowIndex) + XbarPoints(_segmentIndex).SD
                                    End If
                                End If

                            Else
                                If Not Entries(1).IsMissing Then
                                    If _rowIndex > 0 Then
                                        SegmentCounts(_rowIndex) += 1
                                        SegmentSums(_rowIndex) = SegmentSums(_rowIndex) + Upper(1)
                                        SegmentSumSquares(_rowIndex) = SegmentSumSquares(_rowIndex) + Upper(1) * Upper(1)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next


        End If

        ' For each segment, SupportIds and NodeIds find the lowest and highest source row among
        ' its points. The absolute segment number is used, so points past a segment's end count
        ' toward it. A segment with no points keeps Last and 0.
        If Span <> 0 Then
            ReDim SupportIds(Bins)
            For _rowIndex = 1 To Bins
                SupportIds(_rowIndex) = _parameters.Last
            Next
            ReDim NodeIds(Bins)
            For _segmentIndex = 1 To _parameters.obscount
                _rowIndex = Abs(XbarPoints(_segmentIndex).Segment)
                If _rowIndex > 0 Then
                    Tag = XbarPoints(_segmentIndex).Row
                    If Tag > NodeIds(_rowIndex) Then
                        NodeIds(_rowIndex) = Tag
                    End If
                    If Tag < SupportIds(_rowIndex) Then
                        SupportIds(_rowIndex) = Tag
                    End If
                End If
            Next
        End If

        ProgressReporter.DoEvents()

        ' Stop if no point holds any value, or no row produced a point.
        If _parameters.MaxCount <= 0 Or _parameters.obscount < 1 Then
            _errorMessage = _messages(117)   'no valid data
            Exit Sub
        End If

        ' Trim the point array to the points actually filled, so later routines can use its upper
        ' bound.
        ReDim Preserve XbarPoints(_parameters.obscount)

        'calculate subgroup limits for each segment
        For _rowIndex = 1 To Bins

            ' The constants depend only on the overall MaxCount, so every segment gets the same
            ' d2, d3, c4 and F1. A MaxCount of 1 uses size 2 so that moving ranges of two
            ' consecutive points can be scaled.
            If _parameters.MaxCount > 1 Then
                Capacity = NormalDistribution.GetD2(_parameters.MaxCount, Coefficients)
                D3Factor = NormalDistribution.GetD3(_parameters.MaxCount, Results)
                Load = NormalDistribution.GetC4(_parameters.MaxCount)
                _parameters.f1mc = NormalDistribution.GetF1(_parameters.MaxCount, Load)
            Else
                Capacity = NormalDistribution.GetD2(2, Coefficients)
                D3Factor = NormalDistribution.GetD3(2, Results)
                Load = NormalDistribution.GetC4(2)
                _parameters.f1mc = NormalDistribution.GetF1(2, Load)
            End If


            ' Trace is the pooled variance, summed squares over summed degrees of freedom.
            ' Example: subgroups (2,4,6) and (1,3) give (8+2)/(2+1) = 3.33, and with Priority 1 a
            ' pooled SD of Sqrt(10/3) = 1.83.
            If Ordinates(_rowIndex) > 1 Then
                Trace(_rowIndex) = Abscissa(_rowIndex) / Ordinates(_rowIndex)
                If Priority = 1 Then
                    CenterMatrix(_rowIndex, 1) = If(Gradients(_rowIndex) > 0, Sqrt(Residuals(_rowIndex) / Gradients(_rowIndex)), 0.0#)
                End If
            Else
                Trace(_rowIndex) = 0.0#
                CenterMatrix(_rowIndex, 1) = 0.0#
            End If

            ' With only single-value subgroups there is no within-subgroup range, so each point's
            ' Range is replaced by the absolute change from the previous point's mean, over all
            ' points regardless of segment. Example: means 5, 8 and 6 give ranges -NC, 3 and 2, so
            ' Gain = 2.5.
            If _parameters.MaxCount = 1 Then

                _parameters.RangeChart = 0 'can only do rbar if maxcount > 1

                NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(133))
                Group = 0
                Xi = 0.0#
                Clearance = -NC 'need some large value
                For _segmentIndex = 1 To _parameters.obscount
                    If ((_segmentIndex Mod 1000) = 0) Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & _segmentIndex)
                    End If
                    CurrentXbar = XbarPoints(_segmentIndex).xbar
                    If ((Clearance <> -NC) And (CurrentXbar <> -NC)) Then
                        Group += 1
                        XbarPoints(_segmentIndex).Range = Abs(Clearance - CurrentXbar)
                        MathHelper.WidenRange(XbarPoints(_segmentIndex).Range, Lambda, Kappa)
                        Xi += XbarPoints(_segmentIndex).Range
                    Else
                        XbarPoints(_segmentIndex).Range = -NC
                    End If
                    ' A -NC mean is neither used nor remembered, so the next moving range is taken
                    ' against the last real mean.
                    If CurrentXbar <> -NC Then
                        Clearance = CurrentXbar ' previous xbar
                    End If
                Next

                ProgressReporter.DoEvents()
                If Group > 0 Then
                    Gain = Xi / Group
                Else
                    Gain = 0.0#
                End If
            End If

            ' Columns 1 to 3 of Covariance all get the segment's grand mean of all kept values,
            ' not the mean of subgroup means.
            If Codes(_rowIndex) > 0 Then
                Covariance(_rowIndex, 1) = Correlation(_rowIndex, 1) / Codes(_rowIndex)
                Covariance(_rowIndex, 2) = Covariance(_rowIndex, 1)
                Covariance(_rowIndex, 3) = Covariance(_rowIndex, 1)
            End If

            If _parameters.Count(_rowIndex) > 0 Then
                If _parameters.MaxCount > 1 Then
                    ' For real subgroups, column 1 to 3 ranges become the average range, columns 2
                    ' and 3 of Hessian the average SD, and column 1 the pooled SD.
                    InitialUpperMatrix(_rowIndex, 2) = Weights(_rowIndex) / _parameters.Count(_rowIndex)
                    InitialUpperMatrix(_rowIndex, 3) = InitialUpperMatrix(_rowIndex, 2)
                    InitialUpperMatrix(_rowIndex, 1) = InitialUpperMatrix(_rowIndex, 2)
                    Hessian(_rowIndex, 3) = Vector(_rowIndex) / _parameters.Count(_rowIndex)
                    Hessian(_rowIndex, 2) = Hessian(_rowIndex, 3)
                    Hessian(_rowIndex, 1) = CenterMatrix(_rowIndex, 1)
                Else
                    ' For individuals, every range column takes the average moving range. The SD
                    ' columns are zeroed, and column 1 comes from the segment's individual values
                    ' below.
                    InitialUpperMatrix(_rowIndex, 2) = Gain
                    InitialUpperMatrix(_rowIndex, 3) = Gain
                    InitialUpperMatrix(_rowIndex, 1) = Gain
                    Hessian(_rowIndex, 3) = 0.0#
                    Hessian(_rowIndex, 2) = 0.0#
                    If SegmentCounts(_rowIndex) > 0.0# Then
                        SegmentSums(_rowIndex) = SegmentSums(_rowIndex) / SegmentCounts(_rowIndex)
                        ' Sample variance from the sums. Example: values 2, 4 and 6 give (56 -
                        ' 4*4*3)/2 = 4, so SD 2, then 2/c4(3) in CenterMatrix. With a single value
                        ' this is 0/0, and the Not (>= 0) test also catches that NaN and sets 0.
                        Hessian(_rowIndex, 1) = (SegmentSumSquares(_rowIndex) - SegmentSums(_rowIndex) * SegmentSums(_rowIndex) * SegmentCounts(_rowIndex)) / (SegmentCounts(_rowIndex) - 1.0#)
                        If Not (Hessian(_rowIndex, 1) >= 0) Then Hessian(_rowIndex, 1) = 0.0#
                        Hessian(_rowIndex, 1) = Sqrt(Hessian(_rowIndex, 1))
                        BiasCorrectionFactor = NormalDistribution.GetC4(SegmentCounts(_rowIndex))
                        CenterMatrix(_rowIndex, 1) = Hessian(_rowIndex, 1) / BiasCorrectionFactor
                    End If
                End If
            End If
            ' Anchor picks which sigma column is used after the loop: 0 fixed, 1 pooled SD, 2
            ' average range over d2, 3 average SD over c4. Any other Generation value leaves
            ' Anchor unchanged.
            Select Case Generation
                Case 0 'snedecor
                    If _parameters.RangeChart = 0 Then
                        Anchor = 2
                    Else
                        Anchor = 3
                    End If

                Case 1 'nair
                    Anchor = 1

                Case 2, 3  'burr and owen
                    Anchor = 0
            End Select
            ' SecondStageBase is c4 and FirstStageBase is d2. They turn the average SD and average
            ' range into sigma, and the fixed sigma back into a range and an SD.
            SecondStageBase = Load
            _parameters.d3mc = D3Factor
            FirstStageBase = Capacity
            ' Column 0 is the fixed sigma. Precision 0 gives 0, StageType 0 uses one FixedSigma
            ' for all segments, and otherwise each segment takes its own Period. Segments past
            ' NodeTotal reuse Period(NodeTotal).
            If Priority = 1 Then
                If Precision = 0 Then
                    CenterMatrix(_rowIndex, 0) = 0.0#
                ElseIf _parameters.StageType = 0 Then
                    CenterMatrix(_rowIndex, 0) = _parameters.FixedSigma
                ElseIf _rowIndex <= NodeTotal Then
                    CenterMatrix(_rowIndex, 0) = Period(_rowIndex)
                Else
                    CenterMatrix(_rowIndex, 0) = Period(NodeTotal)
                End If
            End If

            ' The fixed sigma is expressed as an expected range via d2. Its SD counterpart is
            ' either the sigma itself or sigma times c4, depending on Cycles.
            InitialUpperMatrix(_rowIndex, 0) = CenterMatrix(_rowIndex, 0) * FirstStageBase
            If Cycles = 1 Then
                Hessian(_rowIndex, 0) = CenterMatrix(_rowIndex, 0)
            Else
                Hessian(_rowIndex, 0) = CenterMatrix(_rowIndex, 0) * SecondStageBase
            End If

            ' The fixed centre line follows the same scheme as the fixed sigma: 0 when disabled,
            ' one value for all segments, or a per-segment Spectrum entry with the last one
            ' reused.
            If Priority = 1 Then
                If _parameters.FixedMeanInt = 0 Then
                    Covariance(_rowIndex, 0) = 0.0#
                ElseIf _parameters.StageType = 0 Then
                    Covariance(_rowIndex, 0) = _parameters.fixedxbar
                ElseIf _rowIndex <= Iterations Then
                    Covariance(_rowIndex, 0) = Spectrum(_rowIndex)
                Else
                    Covariance(_rowIndex, 0) = Spectrum(Iterations)
                End If
            End If


            ProgressReporter.DoEvents()
            ' Columns 1 to 3 are converted and then copied into the tables the limit routines
            ' read: _sigmaTable for sigma, ControlLimitTable for ranges, Jacobian for SDs and
            ' Correlation for centre lines.
            _sigmaTable(_rowIndex, 0) = CenterMatrix(_rowIndex, 0)
            ControlLimitTable(_rowIndex, 0) = InitialUpperMatrix(_rowIndex, 0)
            Jacobian(_rowIndex, 0) = Hessian(_rowIndex, 0)
            Correlation(_rowIndex, 0) = Covariance(_rowIndex, 0)

            ' Column 2 is sigma from the average range and column 3 is sigma from the average SD.
            ' Example: an average range of 4.652 with d2 = 2.326 for n = 5 gives sigma 2.0.
            CenterMatrix(_rowIndex, 2) = InitialUpperMatrix(_rowIndex, 2) / FirstStageBase
            CenterMatrix(_rowIndex, 3) = Hessian(_rowIndex, 3) / SecondStageBase
            CenterMatrix(_rowIndex, 1) = Hessian(_rowIndex, 1)

            For _rawIndex = 1 To 3
                _sigmaTable(_rowIndex, _rawIndex) = CenterMatrix(_rowIndex, _rawIndex)
                Jacobian(_rowIndex, _rawIndex) = Hessian(_rowIndex, _rawIndex)
                Correlation(_rowIndex, _rawIndex) = Covariance(_rowIndex, _rawIndex)
                ControlLimitTable(_rowIndex, _rawIndex) = InitialUpperMatrix(_rowIndex, _rawIndex)

            Next

        Next

        'end of segment scan

        If Priority = 1 Then
            For _rowIndex = 1 To Bins
                ' Column 0 now holds the sigma chosen by Anchor. The centre is the segment grand
                ' mean, which Correlation column 1 holds after the copy above, unless a fixed mean
                ' was set.
                CenterMatrix(_rowIndex, 0) = _sigmaTable(_rowIndex, Anchor)
                If _parameters.FixedMeanInt = 0 Then
                    Covariance(_rowIndex, 0) = Correlation(_rowIndex, 1)
                Else
                    Covariance(_rowIndex, 0) = Correlation(_rowIndex, 0)
                End If
            Next
        End If

        ' Whenever the segment number changes from one point to the next, the title gets a mark
        ' with the count of points before the change. Example: segments 1, 1, 1, 2, 2 add one mark
        ' with 3. A single segment gives an empty title.
        If Priority = 2 Then
            If Bins > 1 Then
                LastUsableRow = 1
                For obsIndex = 1 To _parameters.obscount
                    If XbarPoints(obsIndex).Segment <> LastUsableRow Then
                        _chartTitle = _chartTitle & StringTable.GetString(50054) & (obsIndex - 1).ToString & StringTable.GetString(920824)
                        LastUsableRow = XbarPoints(obsIndex).Segment
                    End If
                Next
            Else
                _chartTitle = ""
            End If
        End If


        ' The moving-average and EWMA bounds are reset to the sentinel pair, so the limit routines
        ' start with empty ranges.
        _parameters.MAmin = 1.7E+308
        _parameters.MAmax = -1.7E+308
        _parameters.xewmamin = 1.7E+308
        _parameters.xewmamax = -1.7E+308
        _parameters.REWMAmin = 1.7E+308
        _parameters.REWMAmax = -1.7E+308
        Dimension = 1
        ' Each limit routine runs under its own ChartType, and the run-rule count is repeated
        ' after each, so the exceptions are counted for both chart types before the combined
        ' limits, capability and CUSUM are computed.
        _parameters.ChartType = 1
        ComputeXbarLimits()
        CountRunExceptions()
        _parameters.ChartType = 0
        ComputeControlLimits()
        CountRunExceptions()
        ComputeLimits()


        CalculateCapability()

        ComputeCusum()

    End Sub

End Class
End Namespace
