Namespace Reporting

''' <summary>
''' Beta distribution fit (procedure 101) and, through WeibullReport, gamma distribution fit
''' (100). Each group's (cell 4) times (cell 1, frequencies cell 5) are fitted: the beta on the
''' range from cell 7 to cell 9 by the moment estimates and the maximum likelihood of the digamma
''' equations (WeibullCalculator.FitWeibullParameters); the gamma, above the threshold of cell 7
''' and with right censoring (cell 3, 1 failed and 0 censored), by WeibullEstimator.EstimateThresholdFit.
''' The report holds the data summary (cell 66), the estimates (59), the distribution's mean,
''' median, mode and SD (68), its reliability at the report times (60, list in cell 11) and its
''' percentiles (62, list in cell 10, in percent); the fitted distribution function, reliability
''' and hazard are plotted (check boxes 63, 64, 65; plot cells 24, 74, 28; points cell 17).
''' Alpha is cell 8, the iterations and tolerance cells 12 and 13, the decimals cell 18.
''' </summary>
Friend NotInheritable Class WeibullReportBuilder2

    Private _data As PoissonModels.AnalysisData
    Private _rows() As PoissonModels.WeibullRowType
    Private _groups()() As PoissonModels.WeibullRowType
    Private _groupNames() As String
    Private _he As ReportTypes.HeType
    Private _rulers(5) As ReportTypes.RulerType
    Private _format As String
    Private _gamma As Boolean

    ''' <summary>
    ''' Reads the variables, options and rows from the cells, groups and fits the data, then writes
    ''' the chosen report sections and plots. It stops with a message if the time variable is
    ''' missing, the range is empty or fewer than three rows remain.
    ''' </summary>
    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim titles() As String = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Dim vars(4) As Factors.FactorType
        Dim count, numVars, missing, censorSlot, groupSlot, frequencySlot As Integer
        _gamma = procedureId = 100
        ValueTools.LoadLabels(procedureId, titles)
        ' Only the gamma reads the censor variable of cell 3. The time cell comes first, so
        ' vars(1) is always the time variable once the loop finishes.
        For Each cell As Integer In If(_gamma, {1, 3, 4, 5}, {1, 4, 5})
            CellWriter.ReadVariables(CStr(cells(cell).Values(0)), 0, 0, count, factors)
            If count = 0 Then
                ' An empty censor, group or frequency cell is optional and skipped, but an empty
                ' time cell stops the load.
                If cell > 1 Then Continue For
                MsgBox(titles(22), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            numVars += 1
            vars(numVars) = factors(1)
            If cell = 3 Then censorSlot = numVars
            ' The slot numbers remember where each optional variable landed in vars, because
            ' missing ones shift the later slots down.
            If cell = 4 Then groupSlot = numVars : vars(numVars).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            If cell = 5 Then frequencySlot = numVars
        Next
        With _data
            .Alpha = MathHelper.ReadDouble(cells(8).Values(0))
            ' An alpha outside the open interval 0 to 1 falls back to 0.05, so 0 or 1.2 both
            ' become 0.05.
            If .Alpha <= 0 Or .Alpha >= 1 Then .Alpha = 0.05
            .MaxIterations = CInt(MathHelper.ReadDouble(cells(12).Values(0)))
            If .MaxIterations <= 0 Then .MaxIterations = 100
            .Tolerance = MathHelper.ReadDouble(cells(13).Values(0))
            ' A tolerance that is not positive or exceeds 0.1 is replaced by 0.00001.
            If .Tolerance <= 0 Or .Tolerance > 0.1 Then .Tolerance = 0.00001
            .LowerBound = MathHelper.ReadDouble(cells(7).Values(0))
            ' The gamma has no upper end, so 1.7E+308 leaves only the lower threshold to filter
            ' times.
            .UpperBound = If(_gamma, 1.7E+308, MathHelper.ReadDouble(cells(9).Values(0)))
            ' Percentiles are parsed within 1.0E-300 to 100 and kept in percent.
            .NumPercentiles = StringSplitter.ParseNumberList(1, CStr(cells(10).Values(0)), .Percentiles, 1.0E-300, 100)
            ReDim .PercentileProbs(.NumPercentiles)
            ' Each percent becomes a probability, for example 90 becomes 0.9.
            For k As Integer = 1 To .NumPercentiles
                .PercentileProbs(k) = .Percentiles(k) / 100
            Next
            .PercentileCount = .NumPercentiles
            ' Arrays are reference types, so both fields now refer to the same probability array.
            .PercentileProbabilities = .PercentileProbs
            .NumReliabilityTimes = StringSplitter.ParseNumberList(0, CStr(cells(11).Values(0)), .ReliabilityTimes, -1.7E+308, 1.7E+308)
            .ReliabilityCount = .NumReliabilityTimes
        End With
        ' For the gamma this only fails when the lower end is itself at least 1.7E+308.
        If _data.LowerBound >= _data.UpperBound Then
            MsgBox("The lower end of the range must lie below the upper end.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        _format = ValueFormatter.GetFormat(cells(18).Values(0), 0)
        ' The rows, grouped; a time outside the distribution's range is left out.
        Dim values(vars.Max(Function(f) f.Var.VarNo)) As Object
        ' Group names are kept in order of first appearance, which fixes the group numbers.
        Dim rows As New List(Of PoissonModels.WeibullRowType), names As New List(Of String)
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRow(row, numVars, vars, values, missing)
            ' A row with any missing value among the read variables is dropped whole.
            If missing > 0 Then Continue For
            Dim r As PoissonModels.WeibullRowType
            r.Row = row
            r.Time = CDbl(values(vars(1).Var.VarNo))
            ' Without a frequency variable each row counts once.
            r.Count = If(frequencySlot > 0, CDbl(values(vars(frequencySlot).Var.VarNo)), 1)
            ' Only a censor value that trims to "0" marks a censored row; any other value, or no
            ' censor variable, counts as failed.
            r.Censor = If(censorSlot > 0, If(Trim(CStr(values(vars(censorSlot).Var.VarNo))) = "0", 0, 1), 1)
            ' The bounds are strict, so with a lower end of 0 a time of exactly 0 is dropped, as
            ' is a row with a count of zero or less.
            If r.Time <= _data.LowerBound Or r.Time >= _data.UpperBound Or r.Count <= 0 Then Continue For
            ' Without a group variable every row falls into a single group named by the empty
            ' string.
            Dim name As String = If(groupSlot > 0, CStr(values(vars(groupSlot).Var.VarNo)), "")
            If Not names.Contains(name) Then names.Add(name)
            ' Group numbers start at 1; names A, B, A give numbers 1, 2, 1.
            r.GroupNum = names.IndexOf(name) + 1
            rows.Add(r)
        Next
        ' The minimum of three rows applies to all groups together, not to each group.
        If rows.Count < 3 Then
            MsgBox(titles(23), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ' The leading empty entry makes _groupNames index from 1, matching GroupNum.
        _groupNames = (New String() {""}).Concat(names).ToArray()
        _data.NumGroups = names.Count
        _data.Ngroups = names.Count
        ReDim _data.Groups(names.Count)
        ReDim _groups(names.Count)
        For g As Integer = 1 To names.Count
            Dim k As Integer = g
            ' Element 0 is a placeholder and the rows are sorted by time, so index 1 holds the
            ' smallest time and the last index the largest, as WriteSummary and DrawPlots expect.
            _groups(g) = (New PoissonModels.WeibullRowType() {Nothing}).Concat(rows.Where(Function(r) r.GroupNum = k).OrderBy(Function(r) r.Time)).ToArray()
            ' Fit reads _groups(g), so the group's rows must be built before it is called.
            Fit(g)
        Next
        ' The document and rulers are set up before any section is written.
        ReportPrinter.InitializeRuler(_he.TitleRuler)
        ReportPrinter.ResetDocument(_he)
        ReportPrinter.SetStandardRulers(_rulers, 5)
        If CInt(cells(66).Values(0)) <> 0 Then WriteSummary()
        If CInt(cells(59).Values(0)) <> 0 Then WriteEstimates()
        If CInt(cells(68).Values(0)) <> 0 Then WriteMoments()
        ' The reliability and percentile tables also need at least one parsed value.
        If CInt(cells(60).Values(0)) <> 0 And _data.NumReliabilityTimes > 0 Then WriteTable("Reliability", "Time", _data.ReliabilityTimes, _data.NumReliabilityTimes, Function(p) p.Reliability)
        If CInt(cells(62).Values(0)) <> 0 And _data.NumPercentiles > 0 Then WriteTable("Percentiles", "Percent", _data.Percentiles, _data.NumPercentiles, Function(p) p.Percentile)
        ' The time variable's name labels the plots' x axis.
        DrawPlots(cells, panel, vars(1).VarName)
        panel.WriteProcSettingsReport(1, _he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>Fits group g: the beta's moment and maximum likelihood estimates, or the gamma's.</summary>
    Private Sub Fit(ByVal g As Integer)
        ' The same group number is stored in all three current-group fields before the estimators
        ' run.
        _data.CurrentGroup = g
        _data.GroupIndex = g
        _data.GroupPointer = g
        ' Both fits are reset before the group's sums are accumulated.
        WeibullEstimator.InitializeWeibullParms(_data.Groups(g).wPP)
        WeibullEstimator.InitializeWeibullParms(_data.Groups(g).wMLE)
        With _data.Groups(g)
            ' N excludes the placeholder at index 0.
            .N = _groups(g).Length - 1
            For Each r As PoissonModels.WeibullRowType In _groups(g).Skip(1)
                If r.Censor = 1 Then
                    .SumFailedCount += r.Count
                    ' Failed time is measured above the lower end and weighted by count; time 5,
                    ' count 2 and lower end 1 add 8.
                    .SumFailedTime += r.Count * (r.Time - _data.LowerBound)
                Else
                    .SumCensorCount += r.Count
                End If
            Next
            .SumTotalCount = .SumFailedCount + .SumCensorCount
            .wMLE.A = _data.LowerBound : .wPP.A = _data.LowerBound
            .wMLE.B1 = _data.UpperBound : .wPP.B1 = _data.UpperBound
            ' Only the MLE threshold is set to the lower end.
            .wMLE.Threshold.Value = _data.LowerBound
        End With
        If _gamma Then
            WeibullEstimator.EstimateThresholdFit(_data, _groups(g))
            With _data.Groups(g).wMLE
                ' Gamma moments shift by the threshold; shape 2, scale 3 and threshold 1 give mean
                ' 7, mode 4 and variance 18.
                .Mean = .Threshold.Value + .Shape.Value * .Scale.Value
                .median = .Threshold.Value + NormalDistribution.GammaQuantile(0.5, .Shape.Value) * .Scale.Value
                ' With shape at most 1 the mode sits at the threshold.
                .Mode = If(.Shape.Value > 1, .Threshold.Value + (.Shape.Value - 1) * .Scale.Value, .Threshold.Value)
                .Variance = .Shape.Value * .Scale.Value ^ 2
            End With
        Else
            ' The beta path fills statistics for both the moment and the likelihood fit, while the
            ' gamma path fills only the likelihood fit.
            WeibullCalculator.FitWeibullParameters(_data, _groups(g))
            WeibullCalculator.ComputeDistributionStats(_data.Groups(g).wPP)
            WeibullCalculator.ComputeDistributionStats(_data.Groups(g).wMLE)
        End If
    End Sub

    Private Function Title(ByVal what As String, ByVal g As Integer) As String
        ' The group suffix is added only when there is more than one group.
        Return If(_gamma, "Gamma", "Beta") & " fit: " & what & If(_data.NumGroups > 1, ", group " & _groupNames(g), "")
    End Function

    Private Function Number(ByVal value As Double) As String
        ' All report numbers share the format read from cell 18.
        Return ValueFormatter.FormatValue(value, _format)
    End Function

    Private Sub WriteSummary()
        CrossProducts.StartTable(Title("data", 1), {"Group", "Rows", "Count", "Failed", "Censored", "Smallest", "Largest"}, _he, _rulers)
        For g As Integer = 1 To _data.NumGroups
            With _data.Groups(g)
                ' Smallest and largest are the first and last rows of the sorted group, at indices
                ' 1 and N.
                CrossProducts.WriteCells(_he, _groupNames(g), CStr(.N), CStr(.SumTotalCount), CStr(.SumFailedCount), CStr(.SumCensorCount), Number(_groups(g)(1).Time), Number(_groups(g)(.N).Time))
            End With
        Next
        ReportPrinter.WriteBlankLine(_he)
    End Sub

    Private Sub WriteEstimates()
        ' An alpha of 0.05 labels the limits as "95%".
        Dim level As String = CStr(100 * (1 - _data.Alpha)) & "%"
        For g As Integer = 1 To _data.NumGroups
            ' Each group gets its own estimates table.
            CrossProducts.StartTable(Title("estimates", g), {"Parameter", "Moments", "Maximum likelihood", "SE", level & " lower", level & " upper"}, _he, _rulers)
            With _data.Groups(g)
                If _gamma Then
                    ' The gamma has no moment estimates, so that column is left blank.
                    CrossProducts.WriteCells(_he, "Shape", "", Number(.wMLE.Shape.Value), Number(.wMLE.Shape.SE), Number(.wMLE.Shape.Lower), Number(.wMLE.Shape.Upper))
                    CrossProducts.WriteCells(_he, "Scale", "", Number(.wMLE.Scale.Value), Number(.wMLE.Scale.SE), Number(.wMLE.Scale.Lower), Number(.wMLE.Scale.Upper))
                    CrossProducts.WriteCells(_he, "Threshold", "", Number(.wMLE.Threshold.Value))
                Else
                    CrossProducts.WriteCells(_he, "P", Number(.wPP.P.Value), Number(.wMLE.P.Value), Number(.wMLE.P.SE), Number(.wMLE.P.Lower), Number(.wMLE.P.Upper))
                    CrossProducts.WriteCells(_he, "Q", Number(.wPP.Q.Value), Number(.wMLE.Q.Value), Number(.wMLE.Q.SE), Number(.wMLE.Q.Lower), Number(.wMLE.Q.Upper))
                End If
                CrossProducts.WriteCells(_he, "Log likelihood", "", Number(.LogLikelihood))
            End With
            ReportPrinter.WriteBlankLine(_he)
        Next
    End Sub

    Private Sub WriteMoments()
        CrossProducts.StartTable(Title("distribution", 1), {"Group", "Mean", "Median", "Mode", "SD"}, _he, _rulers)
        For g As Integer = 1 To _data.NumGroups
            With _data.Groups(g).wMLE
                ' The SD is the square root of the absolute variance, so a negative variance does
                ' not give NaN.
                CrossProducts.WriteCells(_he, _groupNames(g), Number(.Mean), Number(.median), Number(.Mode), Number(Math.Sqrt(Math.Abs(.Variance))))
            End With
        Next
        ReportPrinter.WriteBlankLine(_he)
    End Sub

    ''' <summary>The fitted reliabilities at the report times, or the percentiles, of each group.</summary>
    Private Sub WriteTable(ByVal what As String, ByVal heading As String, ByVal points() As Double, ByVal count As Integer, ByVal column As Func(Of PoissonModels.WeibullParmsType, ConfidenceLimits.ConLimType()))
        CrossProducts.StartTable(Title(what, 1), {"Group", heading, what}, _he, _rulers)
        For g As Integer = 1 To _data.NumGroups
            For k As Integer = 1 To count
                ' The selector returns the MLE limits array, whose index k matches points(k); the
                ' points themselves are written with CStr rather than the report format.
                CrossProducts.WriteCells(_he, _groupNames(g), CStr(points(k)), Number(column(_data.Groups(g).wMLE)(k).Value))
            Next
        Next
        ReportPrinter.WriteBlankLine(_he)
    End Sub

    ''' <summary>
    ''' The fitted distribution function (check box 63, plot 24), reliability (64, plot 74) and
    ''' hazard (65, plot 28) of the groups over the range of the data, at the points of cell 17.
    ''' </summary>
    Private Sub DrawPlots(ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm, ByVal name As String)
        ' These arrays line up by index p: check box, plot cell, chart kind and title.
        Dim switches() As Integer = {63, 64, 65}, plotCells() As Integer = {24, 74, 28}
        Dim kinds() As PlotWriter.ChartState = {PlotWriter.ChartState.Reliability, PlotWriter.ChartState.Survival, PlotWriter.ChartState.Hazard}
        Dim plotTitles() As String = {"Distribution function", "Reliability", "Hazard"}
        Dim points As Integer = CInt(MathHelper.ReadDouble(cells(17).Values(0)))
        ' Fewer than two points would divide by zero in the spacing below, so 100 are used.
        If points < 2 Then points = 100
        ' The x range spans all groups, using the first and last of each sorted group.
        Dim low As Double = _groups.Skip(1).Min(Function(g) g(1).Time), high As Double = _groups.Skip(1).Max(Function(g) g(g.Length - 1).Time)
        Dim table(2, _data.NumGroups, points) As Double
        Dim plotCount, sectionCount As Integer
        Dim plotNames() As String = Nothing
        Dim sections(1) As ReportTypes.SectionListType
        For p As Integer = 0 To 2
            If CInt(cells(switches(p)).Values(0)) = 0 Then Continue For
            Dim lines(1) As ScatterPlots.LinePlotLineDataType
            lines(1).NumGroups = _data.NumGroups
            ReDim lines(1).Groups(_data.NumGroups)
            For g As Integer = 1 To _data.NumGroups
                For m As Integer = 1 To points
                    ' Points are evenly spaced; low 0, high 10 and 11 points give x = 0, 1, ...,
                    ' 10.
                    Dim x As Double = low + (high - low) * (m - 1) / (points - 1)
                    Dim cdf, density As Double
                    With _data.Groups(g).wMLE
                        If _gamma Then
                            ' This gamma distribution takes a shape and a rate, so the rate is
                            ' 1/scale, and x is shifted by the threshold.
                            Dim dist As New MathNet.Numerics.Distributions.Gamma(.Shape.Value, 1 / .Scale.Value)
                            cdf = dist.CumulativeDistribution(x - .Threshold.Value) : density = dist.Density(x - .Threshold.Value)
                        Else
                            Dim dist As New MathNet.Numerics.Distributions.Beta(.P.Value, .Q.Value)
                            Dim width As Double = _data.UpperBound - _data.LowerBound
                            ' x is mapped onto 0 to 1 and the density is divided by the width;
                            ' with range 2 to 6, x = 3 maps to 0.25.
                            cdf = dist.CumulativeDistribution((x - _data.LowerBound) / width) : density = dist.Density((x - _data.LowerBound) / width) / width
                        End If
                    End With
                    table(0, g, m) = x
                    Select Case p
                        Case 0 : table(2, g, m) = cdf
                        Case 1 : table(2, g, m) = 1 - cdf
                        ' The hazard is density over reliability, set to 0 once the distribution
                        ' function reaches 1 to avoid dividing by zero.
                        Case Else : table(2, g, m) = If(cdf < 1, density / (1 - cdf), 0)
                    End Select
                Next
                WeibullCalculator.BuildFittedLinePlot(g, points, _data, table, lines(1).Groups(g))
                lines(1).Groups(g).Label = _groupNames(g)
            Next
            Dim subst As ScatterPlots.LabelSubstitutesType
            subst.T = If(_gamma, "Gamma ", "Beta ") & plotTitles(p)
            subst.Y = plotTitles(p)
            subst.X = name
            ' plotCount and plotNames accumulate over the drawn plots, and the plot cell and the
            ' cell after it are passed.
            PlotWriter.DrawLinePlot(kinds(p), points, lines, subst, plotCells(p), plotCells(p) + 1, plotCount, plotNames, cells, panel)
        Next
        ' All drawn plots go into one picture section.
        ReportPrinter.WritePictureSection(plotCount, If(_gamma, "Gamma fit", "Beta fit"), 1, 1, 3, plotNames, sectionCount, plotNames, _rulers, sections, _he)
    End Sub

End Class

End Namespace
