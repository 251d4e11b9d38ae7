Namespace Reporting
''' <summary>
''' The tests and report sections of the ROC curve analyses: ChartForm (curves of one or more
''' criteria), CrossTabAnalyzer (curves of independent groups) and CorrelationCalculator (paired
''' curves). Their data passes fill the same records under different member names; ComputeTests
''' (for CrossTabAnalyzer) and WriteReport(format, axes, grid) put them under ChartForm's names,
''' so one set of tests and WriteSection serve all three. Curve (b, r) is stratum b's criterion r. Group 1 holds the rows
''' with the condition, and higher values of a criterion point to it.
''' </summary>
Partial Module CrossProducts

#Region "Tests"

    ''' <summary>
    ''' Fills grid(b, r, b, r) with curve (b, r)'s area, partial area and binormal fit, and
    ''' grid(b1, r1, b2, r2) with the difference of two curves' areas. Curves of one stratum are
    ''' paired (their covariance comes in), curves of different strata independent.
    ''' CrossTabAnalyzer's results are first put under ChartForm's names, and ObsCount becomes its
    ''' number of curves, which its comparisons need two of.
    ''' </summary>
    Sub ComputeTests(ByRef format As SectionVariable.CellFormat, ByRef axes() As SectionVariable.AxisItem, ByRef grid(,,,) As SectionVariable.GridCell)
        If axes(1).Theta IsNot Nothing Then
            FromIndependentGroups(format, axes)
            format.ObsCount = format.BlockCount * format.ResponseCount
        End If
        Dim nb As Integer = format.BlockCount, nr As Integer = format.ResponseCount
        Dim b As Integer, r As Integer, c1 As Integer, c2 As Integer, k As Integer
        ReDim grid(nb, nr, nb, nr)
        For b = 1 To nb
            For r = 1 To nr
                grid(b, r, b, r) = CurveAreas(format, axes(b), r)
            Next r
        Next b
        For c1 = 1 To nb * nr
            For c2 = c1 + 1 To nb * nr
                Dim b1 As Integer = (c1 - 1) \ nr + 1, r1 As Integer = (c1 - 1) Mod nr + 1
                Dim b2 As Integer = (c2 - 1) \ nr + 1, r2 As Integer = (c2 - 1) Mod nr + 1
                Dim g1 As SectionVariable.GridCell = grid(b1, r1, b1, r1), g2 As SectionVariable.GridCell = grid(b2, r2, b2, r2)
                If g1 Is Nothing OrElse g2 Is Nothing Then Continue For
                Dim cell As New SectionVariable.GridCell
                Dim rho As Double = 0
                If b1 = b2 AndAlso axes(b1).Covariance(r1, r1) > 0 AndAlso axes(b1).Covariance(r2, r2) > 0 Then
                    rho = axes(b1).Covariance(r1, r2) / Math.Sqrt(axes(b1).Covariance(r1, r1) * axes(b1).Covariance(r2, r2))
                End If
                ' The partial areas are taken to correlate as the whole areas do.
                For k = 0 To 1
                    cell.Estimate(k) = g1.Estimate(k) - g2.Estimate(k)
                    cell.StdError(k) = Math.Sqrt(Math.Abs(g1.StdError(k) ^ 2 + g2.StdError(k) ^ 2 - 2 * rho * g1.StdError(k) * g2.StdError(k)))
                Next k
                grid(b1, r1, b2, r2) = cell
            Next c2
        Next c1
    End Sub

    ''' <summary>CrossTabAnalyzer's tables (ComputeTables) under ChartForm's names.</summary>
    Private Sub FromIndependentGroups(ByRef format As SectionVariable.CellFormat, ByRef axes() As SectionVariable.AxisItem)
        With format
            .ResponseName = .XVarName : .BlockCount = .GroupCount : .ZValue = .AlphaZ : .ConfidenceText = .ConfidenceLabel
            .LowerLimit = .LowerProb : .UpperLimit = .UpperProb : .LimitWidth = .ProbRange
            .Bounds1 = .LimitA : .Bounds2 = .LimitB : .Bounds3 = .LimitC : .Bounds4 = .LimitD : .Bounds5 = .LimitE
            .Chart.Proportion = .Plot.Scale : .Chart.FirstValue = .Plot.MeanSize : .Chart.SecondValue = .Plot.BandSize : .Chart.ThirdValue = .Plot.LineSize
            .ValueSource = .Option118 : .Limit1 = .Value126 : .Limit2 = .Value127 : .Limit3 = .Value128 : .Limit4 = .Value129 : .Weight = .Value139
            .ValueFormat = .XName : .PercentFormat = .YName : .ProportionFormat = .LName : .CountFormat = .CName
            .StatFormat = .RName : .ProbFormat = .PName : .ZFormat = .TName
        End With
        For b As Integer = 1 To format.BlockCount
            With axes(b)
                .UStat = .Theta : .N0 = .WeightX : .N1 = .WeightY : .Responses = .Records
                For r As Integer = 1 To format.ResponseCount
                    With .Responses(r)
                        .Label = .Title : .ShortLabel = .ShortTitle
                        .TotalN0 = .XSortedCount : .Sorted0 = .XSortedValues : .SortedFreqs0 = .XSortedFreqs : .Stats0 = .MomentsX
                        .TotalN1 = .YSortedCount : .Sorted1 = .YSortedValues : .SortedFreqs1 = .YSortedFreqs : .Stats1 = .MomentsY
                    End With
                Next r
            End With
        Next b
    End Sub

    ''' <summary>
    ''' CorrelationCalculator's tables (ComputeCorrelations) under ChartForm's names, then
    ''' ComputeTests. ObservationCount becomes the number of curves, which the comparisons need
    ''' two of.
    ''' </summary>
    Sub WriteReport(ByRef format As SectionVariable.CellFormat, ByRef axes() As SectionVariable.AxisItem, ByRef grid(,,,) As SectionVariable.GridCell)
        With format
            .ResponseName = .GroupName : .BlockCount = .StrataCount : .ResponseCount = .SetSize
            .ConfidenceText = .ConfLevelText : .TwoSidedLabel = .TwoSidedText : .OneSidedLabel = .OneSidedText
            .LimitWidth = .LimitRange : .LogRatio = .LogRange
            .Chart.Proportion = .TestOptions.Tolerance : .Chart.FirstValue = .TestOptions.Test1Value
            .Chart.SecondValue = .TestOptions.Test2Value : .Chart.ThirdValue = .TestOptions.Test3Value
            .ValueSource = .RangeMode : .Limit1 = .RangeLow : .Limit2 = .RangeValue2 : .Limit3 = .RangeValue3 : .Limit4 = .RangeHigh
            .ListCount = .RangeCount : .ListValues = .RangeValues : .Weight = .SmoothingValue
            ' Cells 137, 75, 13 and 69 under the names ChartForm reads them into.
            .ProportionFormat = .ProbFormat : .ProbFormat = .TestFormat : .CountFormat = .StatFormat : .StatFormat = .CorrFormat
        End With
        For b As Integer = 1 To format.BlockCount
            With axes(b)
                .UStat = .CrossMeans : .Covariance = .CombinedVariance : .N0 = .CountsA : .N1 = .CountsB : .Responses = .Cells
                For r As Integer = 1 To format.ResponseCount
                    With .Responses(r)
                        .TotalN0 = .NA : .Sorted0 = .XA : .SortedFreqs0 = .WA : .Stats0 = .StatsA : .Stats0.StdDev = .StatsA.SD
                        .TotalN1 = .NB : .Sorted1 = .XB : .SortedFreqs1 = .WB : .Stats1 = .StatsB : .Stats1.StdDev = .StatsB.SD
                    End With
                Next r
            End With
        Next b
        ComputeTests(format, axes, grid)
        format.ObservationCount = format.BlockCount * format.ResponseCount
    End Sub

    ''' <summary>
    ''' One curve: the area and its DeLong standard error as the data pass left them, the partial
    ''' area over false positive rates LowerLimit to UpperLimit with its standard error from the
    ''' same placement values, McClish's standardized partial area, and the binormal fit from the
    ''' two groups' means and standard deviations. Nothing when a group is empty.
    ''' </summary>
    Private Function CurveAreas(ByRef format As SectionVariable.CellFormat, ByRef axis As SectionVariable.AxisItem, ByVal r As Integer) As SectionVariable.GridCell
        If axis.N0(r, r) <= 0 OrElse axis.N1(r, r) <= 0 Then Return Nothing
        Dim cell As New SectionVariable.GridCell
        cell.Estimate(0) = axis.UStat(r)
        cell.StdError(0) = Math.Sqrt(Math.Abs(axis.Covariance(r, r)))
        With axis.Responses(r)
            Dim n0 As Double = axis.N0(r, r), n1 As Double = axis.N1(r, r)
            Dim i As Integer, j As Integer, p As Double, q As Double
            ' Placement of each negative value among the positives (its true positive rate) and
            ' its place on the false positive axis; ties count half.
            Dim v01(.TotalN0) As Double, inRange(.TotalN0) As Boolean
            For i = 1 To .TotalN0
                p = 0 : q = 0
                For j = 1 To .TotalN1
                    p += .SortedFreqs1(j) * ScoreDifference(0, .Sorted0(i), .Sorted1(j))
                Next j
                For j = 1 To .TotalN0
                    If .Sorted0(j) > .Sorted0(i) Then q += .SortedFreqs0(j) Else If .Sorted0(j) = .Sorted0(i) Then q += 0.5 * .SortedFreqs0(j)
                Next j
                q /= n0
                inRange(i) = q >= format.LowerLimit AndAlso q <= format.UpperLimit
                If inRange(i) Then v01(i) = p / n1
                cell.Estimate(1) += .SortedFreqs0(i) * v01(i) / n0
            Next i
            Dim s0 As Double = 0, s1 As Double = 0
            For i = 1 To .TotalN0
                s0 += .SortedFreqs0(i) * (v01(i) - cell.Estimate(1)) ^ 2
            Next i
            For j = 1 To .TotalN1
                p = 0
                For i = 1 To .TotalN0
                    If inRange(i) Then p += .SortedFreqs0(i) * ScoreDifference(0, .Sorted0(i), .Sorted1(j))
                Next i
                s1 += .SortedFreqs1(j) * (p / n0 - cell.Estimate(1)) ^ 2
            Next j
            If n0 > 1 Then s0 /= (n0 - 1) * n0
            If n1 > 1 Then s1 /= (n1 - 1) * n1
            cell.StdError(1) = Math.Sqrt(s0 + s1)
            Dim least As Double = format.LimitWidth * (format.UpperLimit + format.LowerLimit) / 2
            If format.LimitWidth > least Then cell.Standardized = (1 + (cell.Estimate(1) - least) / (format.LimitWidth - least)) / 2
            If .Stats1.StdDev > 0 Then
                cell.A = (.Stats1.Mean - .Stats0.Mean) / .Stats1.StdDev
                cell.B = .Stats0.StdDev / .Stats1.StdDev
                cell.Binormal(0) = NormalDistribution.NormalCdf(cell.A / Math.Sqrt(1 + cell.B * cell.B))
                ' The binormal curve Phi(a + b z) over z = Phi^-1(rate), by Simpson's rule.
                Dim steps As Integer = 200, h As Double = (format.UpperZ - format.LowerZ) / steps, z As Double
                For i = 0 To steps
                    z = format.LowerZ + i * h
                    cell.Binormal(1) += If(i = 0 Or i = steps, 1, If(i Mod 2 = 1, 4, 2)) * NormalDistribution.NormalCdf(cell.A + cell.B * z) * NormalDistribution.NormalDensity(z, 0, 1)
                Next i
                cell.Binormal(1) *= h / 3
            Else
                cell.A = Missing : cell.B = Missing : cell.Binormal(0) = Missing : cell.Binormal(1) = Missing
            End If
        End With
        Return cell
    End Function

    ''' <summary>
    ''' Limits of an area estimate on the scale ln((width + a) / (width - a)), as the logistic
    ''' report's ROC area is bounded (width 1 for the whole area), and the z of its test against
    ''' the chance value chance (on that scale) of that width.
    ''' </summary>
    Private Sub AreaLimits(ByVal estimate As Double, ByVal stdError As Double, ByVal width As Double, ByVal zValue As Double, ByVal chance As Double, ByRef lower As Double, ByRef upper As Double, ByRef z As Double)
        lower = Missing : upper = Missing : z = Missing
        If estimate <= -width OrElse estimate >= width OrElse stdError <= 0 Then Exit Sub
        Dim t As Double = Math.Log((width + estimate) / (width - estimate))
        Dim seScale As Double = stdError * 2 * width / (width * width - estimate * estimate)
        lower = width * Math.Tanh((t - zValue * seScale) / 2)
        upper = width * Math.Tanh((t + zValue * seScale) / 2)
        z = (t - chance) / seScale
    End Sub

    ''' <summary>The two-sided normal probability of z; missing for a missing z.</summary>
    Private Function TwoSided(ByVal z As Double) As Double
        If z = Missing Then Return Missing
        Return 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(z)))
    End Function

#End Region

#Region "Sections"

    ''' <summary>
    ''' Writes report section id of the curves ComputeTests has done: 10 and 11 the counts, 100 to
    ''' 115 a table per curve, 3 to 7 the comparisons of the areas and 17 to 21 those of the partial
    ''' areas. positiveValue is the condition variable's value that marks group 1.
    ''' </summary>
    Sub WriteSection(ByVal id As Integer, ByRef format As SectionVariable.CellFormat, ByRef axes() As SectionVariable.AxisItem, ByRef grid(,,,) As SectionVariable.GridCell, ByVal positiveValue As String, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        If rulers Is Nothing OrElse rulers.GetUpperBound(0) < 10 Then ReportPrinter.SetStandardRulers(rulers, 10)
        Dim fmt As SectionVariable.CellFormat = format, he As ReportTypes.HeType = header, data() As SectionVariable.AxisItem = axes, rl() As ReportTypes.RulerType = rulers
        Select Case id
            Case 10, 11
                he.Ptt.Line1a = fmt.SubTitle
                StartTable(fmt.ResponseName & " = " & positiveValue, {"", "N0", "N1", "N"}, he, rulers)
                ForEachCurve(fmt, data, grid, Sub(b, r, cell, rec) WriteCells(he, rec.Label, CountText(data(b).N0(r, r), fmt), CountText(data(b).N1(r, r), fmt), CountText(data(b).N0(r, r) + data(b).N1(r, r), fmt)))
            Case 100
                StartTable(fmt.ResponseName, {"", "N0", "Mean0", "SD0", "N1", "Mean1", "SD1"}, he, rulers)
                ForEachCurve(fmt, data, grid, Sub(b, r, cell, rec) WriteCells(he, rec.Label, CountText(data(b).N0(r, r), fmt), Value(rec.Stats0.Mean, fmt.ValueFormat), Value(rec.Stats0.StdDev, fmt.ValueFormat), CountText(data(b).N1(r, r), fmt), Value(rec.Stats1.Mean, fmt.ValueFormat), Value(rec.Stats1.StdDev, fmt.ValueFormat)))
            Case 101, 103
                Dim k As Integer = If(id = 101, 0, 1)
                StartTable(If(k = 0, "AUC", PartialName(fmt)), {"", "AUC", "SE", fmt.ConfidenceText & " LL", fmt.ConfidenceText & " UL", "z", "P", If(k = 0, "", "AUC*")}, he, rulers)
                ForEachCurve(fmt, data, grid,
                    Sub(b, r, cell, rec)
                        Dim lower As Double, upper As Double, z As Double
                        If k = 0 Then
                            AreaLimits(cell.Estimate(0), cell.StdError(0), 1, fmt.ZValue, Math.Log(3), lower, upper, z)
                        Else
                            AreaLimits(cell.Estimate(1), cell.StdError(1), fmt.LimitWidth, fmt.ZValue, fmt.LogRatio, lower, upper, z)
                        End If
                        WriteCells(he, rec.Label, Value(cell.Estimate(k), fmt.StatFormat), Value(cell.StdError(k), fmt.StatFormat), Value(lower, fmt.StatFormat), Value(upper, fmt.StatFormat), Value(z, fmt.ZFormat), Value(TwoSided(z), fmt.ProbFormat), If(k = 0, "", Value(cell.Standardized, fmt.StatFormat)))
                    End Sub)
            Case 102
                StartTable("Binormal", {"", "a", "b", "AUC", PartialName(fmt)}, he, rulers)
                ForEachCurve(fmt, data, grid, Sub(b, r, cell, rec) WriteCells(he, rec.Label, Value(cell.A, fmt.StatFormat), Value(cell.B, fmt.StatFormat), Value(cell.Binormal(0), fmt.StatFormat), Value(cell.Binormal(1), fmt.StatFormat)))
            Case 104 To 112
                ForEachCurve(fmt, data, grid, Sub(b, r, cell, rec) WriteCutoffTable(id, fmt, rec, he, rl))
            Case 113, 114, 115
                WriteCutoffChoice(id, fmt, data, grid, he, rulers)
            Case 3, 4, 17, 18
                WriteComparisons(id, If(id < 10, 0, 1), fmt, data, grid, he, rulers)
            Case 5, 19
                WriteEquivalence(If(id < 10, 0, 1), fmt.Bounds1, fmt, data, grid, he, rulers)
            Case 6
                WriteEquivalence(0, fmt.Bounds2, fmt, data, grid, he, rulers)
            Case 7
                WriteEquivalence(0, fmt.Bounds3, fmt, data, grid, he, rulers)
            Case 20
                WriteEquivalence(1, fmt.Bounds4, fmt, data, grid, he, rulers)
            Case 21
                WriteEquivalence(1, fmt.Bounds5, fmt, data, grid, he, rulers)
        End Select
        ReportPrinter.WriteSectionBreaks(he)
        header = he
    End Sub

    Sub WriteReport(ByVal id As Integer, ByRef format As SectionVariable.CellFormat, ByRef axes() As SectionVariable.AxisItem, ByRef grid(,,,) As SectionVariable.GridCell, ByVal positiveValue As String, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        WriteSection(id, format, axes, grid, positiveValue, header, rulers)
    End Sub

    ''' <summary>The name of the partial area: its range of false positive rates.</summary>
    Private Function PartialName(ByVal format As SectionVariable.CellFormat) As String
        Return "AUC(" & Value(format.LowerLimit, format.ProportionFormat) & " - " & Value(format.UpperLimit, format.ProportionFormat) & ")"
    End Function

    ''' <summary>Calls write for every curve that has both groups, in stratum then criterion order.</summary>
    Private Sub ForEachCurve(ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByVal write As Action(Of Integer, Integer, SectionVariable.GridCell, SectionVariable.CellRecord))
        For b As Integer = 1 To format.BlockCount
            For r As Integer = 1 To format.ResponseCount
                If grid(b, r, b, r) IsNot Nothing Then write(b, r, grid(b, r, b, r), axes(b).Responses(r))
            Next r
        Next b
    End Sub

    ''' <summary>
    ''' The criterion table of one curve, a row per distinct value c (rows at or above c count as
    ''' positive): 104 the classification counts and rates under the headings of the logistic
    ''' report's ROC table, 105 the rates' Wilson limits, 106 the likelihood ratios, 107 the
    ''' predictive values at prevalence Chart.FirstValue, 108 Youden's index, 109 the counts of each
    ''' value, 110 the diagnostic odds ratio, 111 the accuracy at prevalence Chart.SecondValue, 112
    ''' the cost slope criterion at prevalence Chart.ThirdValue for each cost ratio.
    ''' </summary>
    Private Sub WriteCutoffTable(ByVal id As Integer, ByVal format As SectionVariable.CellFormat, ByVal rec As SectionVariable.CellRecord, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Dim cut() As Double = Nothing, tp() As Double = Nothing, fp() As Double = Nothing, n0 As Double, n1 As Double
        Dim count As Integer = Cutoffs(rec, cut, tp, fp, n0, n1)
        Dim ratios() As Double = CostRatios(format)
        Dim f As String = format.ProportionFormat
        Select Case id
            Case 104
                header.TitleRuler = rulers(4)
                header.FirstSectionTitle = 1
                ReportPrinter.WriteTitleBlock(header)
                ReportPrinter.ApplyTabStops(rulers(1), header)
                ReportPrinter.ApplyFormatting(header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1109546) & rec.Label, 0, header)
                ReportPrinter.ApplyTabStops(rulers(2), header)
                ReportPrinter.WriteRow(StringTable.GetString(799954), 0, StringTable.GetString(1109589), 0, StringTable.GetString(1109602), 0, StringTable.GetString(1109615), 0, StringTable.GetString(1109628), 0, StringTable.GetString(1109641), 0, StringTable.GetString(1109664), 0, StringTable.GetString(1109641), 0, StringTable.GetString(220365), 0, (""), 0, header)
                ReportPrinter.WriteRow(StringTable.GetString(1109687), 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(1109700), 0, StringTable.GetString(1109715), 0, StringTable.GetString(1109730), 0, StringTable.GetString(836910), 0, (""), 0, header)
                ReportPrinter.ApplyFormatting(header, 0, 0)
            Case 105 : StartTable(rec.Label, {"c", "Sens", format.ConfidenceText & " LL", format.ConfidenceText & " UL", "Spec", format.ConfidenceText & " LL", format.ConfidenceText & " UL"}, header, rulers)
            Case 106 : StartTable(rec.Label, {"c", "Sens", "Spec", "LR+", "LR-"}, header, rulers)
            Case 107 : StartTable(rec.Label & ", p = " & Value(format.Chart.FirstValue, f), {"c", "Sens", "Spec", "PPV", "NPV"}, header, rulers)
            Case 108 : StartTable(rec.Label, {"c", "Sens", "Spec", "J"}, header, rulers)
            Case 109 : StartTable(rec.Label, {"c", "n0", "n1"}, header, rulers)
            Case 110 : StartTable(rec.Label, {"c", "Sens", "Spec", "DOR"}, header, rulers)
            Case 111 : StartTable(rec.Label & ", p = " & Value(format.Chart.SecondValue, f), {"c", "Sens", "Spec", "Accuracy"}, header, rulers)
            Case 112
                Dim headings As New List(Of String)({"c", "Sens", "Spec"})
                For Each r As Double In ratios
                    headings.Add("R = " & Value(r, format.StatFormat))
                Next r
                StartTable(rec.Label & ", p = " & Value(format.Chart.ThirdValue, f), headings.ToArray(), header, rulers)
        End Select
        For i As Integer = 1 To count
            Dim sens As Double = tp(i) / n1, spec As Double = (n0 - fp(i)) / n0
            Dim c As String = Value(cut(i), format.ValueFormat)
            Select Case id
                Case 104
                    WriteCells(header, c, CountText(tp(i), format), CountText(fp(i), format), CountText(n1 - tp(i), format), CountText(n0 - fp(i), format), Value(sens, f), Value(spec, f), Value(sens + spec, f), Value((tp(i) + n0 - fp(i)) / (n0 + n1), f))
                Case 105
                    Dim lo1 As Double, up1 As Double, lo0 As Double, up0 As Double
                    WilsonLimits(tp(i), n1, format.ZValue, lo1, up1)
                    WilsonLimits(n0 - fp(i), n0, format.ZValue, lo0, up0)
                    WriteCells(header, c, Value(sens, f), Value(lo1, f), Value(up1, f), Value(spec, f), Value(lo0, f), Value(up0, f))
                Case 106 : WriteCells(header, c, Value(sens, f), Value(spec, f), Value(SafeRatio(sens, 1 - spec), format.StatFormat), Value(SafeRatio(1 - sens, spec), format.StatFormat))
                Case 107
                    Dim p As Double = format.Chart.FirstValue
                    WriteCells(header, c, Value(sens, f), Value(spec, f), Value(SafeRatio(p * sens, p * sens + (1 - p) * (1 - spec)), f), Value(SafeRatio((1 - p) * spec, (1 - p) * spec + p * (1 - sens)), f))
                Case 108 : WriteCells(header, c, Value(sens, f), Value(spec, f), Value(sens + spec - 1, f))
                Case 109 : WriteCells(header, c, CountText(fp(i) - If(i < count, fp(i + 1), 0), format), CountText(tp(i) - If(i < count, tp(i + 1), 0), format))
                Case 110 : WriteCells(header, c, Value(sens, f), Value(spec, f), Value(SafeRatio(sens * spec, (1 - sens) * (1 - spec)), format.StatFormat))
                Case 111
                    Dim p As Double = format.Chart.SecondValue
                    WriteCells(header, c, Value(sens, f), Value(spec, f), Value(p * sens + (1 - p) * spec, f))
                Case 112
                    Dim cells As New List(Of String)({c, Value(sens, f), Value(spec, f)})
                    For Each r As Double In ratios
                        cells.Add(Value(CostSlope(sens, spec, format.Chart.ThirdValue, r), format.StatFormat))
                    Next r
                    WriteCells(header, cells.ToArray())
            End Select
        Next i
    End Sub

    ''' <summary>
    ''' A chosen criterion value per curve: 113 the one of the largest cost slope criterion for each
    ''' cost ratio, 114 the largest value whose sensitivity is at least Weight, 115 the smallest
    ''' value whose specificity is at least Weight.
    ''' </summary>
    Private Sub WriteCutoffChoice(ByVal id As Integer, ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Dim f As String = format.ProportionFormat, he As ReportTypes.HeType = header
        Dim ratios() As Double = CostRatios(format)
        Select Case id
            Case 113 : StartTable("p = " & Value(format.Chart.ThirdValue, f), {"", "R", "c", "Sens", "Spec"}, he, rulers)
            Case 114 : StartTable("Sens >= " & Value(format.Weight, f), {"", "c", "Sens", "Spec"}, he, rulers)
            Case 115 : StartTable("Spec >= " & Value(format.Weight, f), {"", "c", "Sens", "Spec"}, he, rulers)
        End Select
        ForEachCurve(format, axes, grid,
            Sub(b, r, cell, rec)
                Dim cut() As Double = Nothing, tp() As Double = Nothing, fp() As Double = Nothing, n0 As Double, n1 As Double
                Dim count As Integer = Cutoffs(rec, cut, tp, fp, n0, n1)
                Dim chosen As Integer, i As Integer
                If id = 113 Then
                    For Each ratio As Double In ratios
                        chosen = 1
                        For i = 2 To count
                            If CostSlope(tp(i) / n1, 1 - fp(i) / n0, format.Chart.ThirdValue, ratio) > CostSlope(tp(chosen) / n1, 1 - fp(chosen) / n0, format.Chart.ThirdValue, ratio) Then chosen = i
                        Next i
                        WriteCells(he, rec.Label, Value(ratio, format.StatFormat), Value(cut(chosen), format.ValueFormat), Value(tp(chosen) / n1, f), Value(1 - fp(chosen) / n0, f))
                    Next ratio
                    Exit Sub
                End If
                chosen = 0
                For i = 1 To count
                    If id = 114 AndAlso tp(i) / n1 >= format.Weight Then chosen = i
                    If id = 115 AndAlso chosen = 0 AndAlso 1 - fp(i) / n0 >= format.Weight Then chosen = i
                Next i
                If chosen = 0 Then
                    WriteCells(he, rec.Label)
                Else
                    WriteCells(he, rec.Label, Value(cut(chosen), format.ValueFormat), Value(tp(chosen) / n1, f), Value(1 - fp(chosen) / n0, f))
                End If
            End Sub)
        header = he
    End Sub

    ''' <summary>
    ''' Each pair of curves: the difference of their areas (k 0) or partial areas (k 1) with its
    ''' standard error, and its test against no difference (3, 17) or its confidence limits (4, 18).
    ''' </summary>
    Private Sub WriteComparisons(ByVal id As Integer, ByVal k As Integer, ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Dim s As String = format.StatFormat, he As ReportTypes.HeType = header
        Dim test As Boolean = id = 3 Or id = 17
        If test Then
            StartTable(If(k = 0, "AUC1 - AUC2", "pAUC1 - pAUC2"), {"", "", "Diff", "SE", "z", "P"}, he, rulers)
        Else
            StartTable(If(k = 0, "AUC1 - AUC2", "pAUC1 - pAUC2"), {"", "", "Diff", "SE", format.ConfidenceText & " LL", format.ConfidenceText & " UL"}, he, rulers)
        End If
        ForEachPair(format, axes, grid,
            Sub(label1, label2, cell)
                Dim d As Double = cell.Estimate(k), se As Double = cell.StdError(k)
                If test Then
                    Dim z As Double = If(se > 0, d / se, Missing)
                    WriteCells(he, label1, label2, Value(d, s), Value(se, s), Value(z, format.ZFormat), Value(TwoSided(z), format.ProbFormat))
                Else
                    WriteCells(he, label1, label2, Value(d, s), Value(se, s), Value(d - format.ZValue * se, s), Value(d + format.ZValue * se, s))
                End If
            End Sub)
        header = he
    End Sub

    ''' <summary>
    ''' Each pair of curves: the two one-sided tests of the difference of areas (k 0) or partial
    ''' areas (k 1) against the bounds' lower and upper limit at the bounds' level, and the
    ''' difference's limits at twice that level.
    ''' </summary>
    Private Sub WriteEquivalence(ByVal k As Integer, ByVal bounds As SectionVariable.BoundsType, ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        Dim s As String = format.StatFormat, he As ReportTypes.HeType = header
        StartTable(Value(bounds.LowBound, s) & " < " & If(k = 0, "AUC1 - AUC2", "pAUC1 - pAUC2") & " < " & Value(bounds.UpBound, s), {"", "", "Diff", "SE", format.TwoSidedLabel & " LL", format.TwoSidedLabel & " UL", "P(low)", "P(up)"}, he, rulers)
        ForEachPair(format, axes, grid,
            Sub(label1, label2, cell)
                Dim d As Double = cell.Estimate(k), se As Double = cell.StdError(k)
                Dim pLow As Double = Missing, pUp As Double = Missing
                If se > 0 Then
                    pLow = 1 - NormalDistribution.NormalCdf((d - bounds.LowBound) / se)
                    pUp = NormalDistribution.NormalCdf((d - bounds.UpBound) / se)
                End If
                WriteCells(he, label1, label2, Value(d, s), Value(se, s), Value(d - bounds.Z * se, s), Value(d + bounds.Z * se, s), Value(pLow, format.ProbFormat), Value(pUp, format.ProbFormat))
            End Sub)
        header = he
    End Sub

    ''' <summary>Calls write for every pair of curves the grid holds a difference of.</summary>
    Private Sub ForEachPair(ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByVal write As Action(Of String, String, SectionVariable.GridCell))
        Dim nr As Integer = format.ResponseCount
        For c1 As Integer = 1 To format.BlockCount * nr
            For c2 As Integer = c1 + 1 To format.BlockCount * nr
                Dim b1 As Integer = (c1 - 1) \ nr + 1, r1 As Integer = (c1 - 1) Mod nr + 1
                Dim b2 As Integer = (c2 - 1) \ nr + 1, r2 As Integer = (c2 - 1) Mod nr + 1
                If grid(b1, r1, b2, r2) IsNot Nothing Then write(axes(b1).Responses(r1).Label, axes(b2).Responses(r2).Label, grid(b1, r1, b2, r2))
            Next c2
        Next c1
    End Sub

    ''' <summary>
    ''' The distinct values of both groups, ascending, in cut(1 To count), with the weights of each
    ''' group at or above each (tp for group 1, fp for group 0) and the groups' totals.
    ''' </summary>
    Private Function Cutoffs(ByVal rec As SectionVariable.CellRecord, ByRef cut() As Double, ByRef tp() As Double, ByRef fp() As Double, ByRef n0 As Double, ByRef n1 As Double) As Integer
        Dim values As New SortedSet(Of Double)
        Dim i As Integer, j As Integer
        For i = 1 To rec.TotalN0
            values.Add(rec.Sorted0(i))
        Next i
        For i = 1 To rec.TotalN1
            values.Add(rec.Sorted1(i))
        Next i
        cut = (New Double() {0}).Concat(values).ToArray()
        ReDim tp(values.Count), fp(values.Count)
        n0 = 0 : n1 = 0
        For j = 1 To rec.TotalN0
            n0 += rec.SortedFreqs0(j)
        Next j
        For j = 1 To rec.TotalN1
            n1 += rec.SortedFreqs1(j)
        Next j
        For i = 1 To values.Count
            For j = 1 To rec.TotalN0
                If rec.Sorted0(j) >= cut(i) Then fp(i) += rec.SortedFreqs0(j)
            Next j
            For j = 1 To rec.TotalN1
                If rec.Sorted1(j) >= cut(i) Then tp(i) += rec.SortedFreqs1(j)
            Next j
        Next i
        Return values.Count
    End Function

    ''' <summary>
    ''' The cost ratios of sections 112 and 113: from the four costs Limit1 to Limit4 (true
    ''' positive, true negative, false positive, false negative) (C_FP - C_TN) / (C_FN - C_TP),
    ''' or the list ListValues when ValueSource is not 0.
    ''' </summary>
    Private Function CostRatios(ByVal format As SectionVariable.CellFormat) As Double()
        If format.ValueSource = 0 Then
            If format.Limit4 = format.Limit1 Then Return New Double() {}
            Return New Double() {(format.Limit3 - format.Limit2) / (format.Limit4 - format.Limit1)}
        End If
        Dim list(Math.Max(format.ListCount - 1, -1)) As Double
        For i As Integer = 1 To format.ListCount
            list(i - 1) = format.ListValues(i)
        Next i
        Return list
    End Function

    ''' <summary>
    ''' The cost slope criterion of a cutoff: sensitivity less the false positive rate weighted by
    ''' (1 - p) / p times the cost ratio; the largest marks the cheapest cutoff.
    ''' </summary>
    Private Function CostSlope(ByVal sens As Double, ByVal spec As Double, ByVal p As Double, ByVal ratio As Double) As Double
        If p <= 0 Then Return Missing
        Return sens - (1 - p) / p * ratio * (1 - spec)
    End Function

    ''' <summary>Wilson score limits of the proportion x / n at the normal quantile z.</summary>
    Private Sub WilsonLimits(ByVal x As Double, ByVal n As Double, ByVal z As Double, ByRef lower As Double, ByRef upper As Double)
        Dim p As Double = x / n, d As Double = 1 + z * z / n
        Dim centre As Double = (p + z * z / (2 * n)) / d
        Dim half As Double = z * Math.Sqrt(p * (1 - p) / n + z * z / (4 * n * n)) / d
        lower = centre - half
        upper = centre + half
    End Sub

    Private Function SafeRatio(ByVal numerator As Double, ByVal denominator As Double) As Double
        If denominator = 0 Then Return Missing
        Return numerator / denominator
    End Function

    Private Function Value(ByVal x As Double, ByVal pattern As String) As String
        Return ValueFormatter.FormatValue(x, pattern)
    End Function

    Private Function CountText(ByVal x As Double, ByVal format As SectionVariable.CellFormat) As String
        Return ValueFormatter.FormatValue(x, format.CountFormat)
    End Function

    ''' <summary>A section's title in bold and its column headings, on the procedures' standard rulers.</summary>
    Friend Sub StartTable(ByVal title As String, ByVal headings() As String, ByRef header As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType)
        header.TitleRuler = rulers(4)
        header.FirstSectionTitle = 1
        ReportPrinter.WriteTitleBlock(header)
        ReportPrinter.ApplyTabStops(rulers(1), header)
        ReportPrinter.ApplyFormatting(header, 1, 1)
        ReportPrinter.WriteSectionTitle(title, 0, header)
        ReportPrinter.ApplyTabStops(rulers(2), header)
        WriteCells(header, headings)
        ReportPrinter.ApplyFormatting(header, 0, 0)
    End Sub

    ''' <summary>One line of a table, its cells at the ruler's tab stops.</summary>
    Friend Sub WriteCells(ByVal header As ReportTypes.HeType, ByVal ParamArray cells() As String)
        Dim values(cells.Length) As Object, formats(cells.Length) As Integer
        For i As Integer = 1 To cells.Length
            values(i) = cells(i - 1)
        Next i
        ReportPrinter.WriteSummaryLine(values, formats, header)
    End Sub

#End Region

#Region "Plot"

    ''' <summary>
    ''' The ROC curves (sensitivity against 1 - specificity at each criterion value), a line per
    ''' curve, and the chance line, drawn into a new metafile named in plotNames.
    ''' </summary>
    Sub WriteCurvePlot(ByVal format As SectionVariable.CellFormat, ByVal axes() As SectionVariable.AxisItem, ByVal grid(,,,) As SectionVariable.GridCell, ByRef plotCount As Integer, ByRef plotNames() As String)
        Dim sp As ScatterPlots.SpInParmsType
        Dim points As New List(Of ScatterPlots.PlotArrayType)({New ScatterPlots.PlotArrayType})
        Dim names As New List(Of String)({""})
        ForEachCurve(format, axes, grid,
            Sub(b, r, cell, rec)
                Dim cut() As Double = Nothing, tp() As Double = Nothing, fp() As Double = Nothing, n0 As Double, n1 As Double
                Dim count As Integer = Cutoffs(rec, cut, tp, fp, n0, n1)
                names.Add(rec.Label)
                For i As Integer = 1 To count + 1
                    points.Add(CurvePoint(If(i <= count, fp(i) / n0, 0), If(i <= count, tp(i) / n1, 0), names.Count - 1))
                Next i
            End Sub)
        If names.Count = 1 Then Exit Sub
        names.Add("")
        points.Add(CurvePoint(0, 0, names.Count - 1))
        points.Add(CurvePoint(1, 1, names.Count - 1))
        sp.NumGroups = names.Count - 1
        sp.GroupName = names.ToArray()
        sp.NumRows = points.Count - 1
        sp.Labels.T = format.ResponseName
        sp.Labels.X = "1 - Spec"
        sp.Labels.Y = "Sens"
        sp.Labels.XVarDataType = DataTypes.DataKind.Number
        sp.Labels.YVarDataType = DataTypes.DataKind.Number
        PlotWriter2.AddMetaFile(sp, plotCount, plotNames, "ROC")
        PlotWriter2.DrawScatterPlot(sp, points.ToArray(), True)
    End Sub

    Private Function CurvePoint(ByVal x As Double, ByVal y As Double, ByVal group As Integer) As ScatterPlots.PlotArrayType
        Dim point As ScatterPlots.PlotArrayType
        point.X = x : point.Y = y : point.Group = group : point.F = 1 : point.W = 1
        Return point
    End Function

#End Region

End Module
End Namespace
