' Runs a two-sample comparison on the first sample (Values) and the second (Residuals) and then
' queues the report graphics. Each sample's mean and median are finalised, and so are median
' confidence bounds read from its sorted data. Test results are reset to defaults, and the method
' stops early unless both samples have data. Otherwise it runs the variance, Mann-Whitney, moment,
' t/Z and Wilk tests on a 2-row matrix built from the samples. Last come the histograms,
' probability plots and a box plot, each switched on by its own count or flag.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisParameters

    Private Sub BuildBoxPlot()
        Dim LngUCL1 As Integer
        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, Labels(88))
        End With

        'process first sample
        If MeanKind.N > 0 Then
            ' On entry Mean holds the running sum, so it becomes the average here; a sum of 30
            ' over N = 5 gives 6.
            MeanKind.Mean = MeanKind.Mean / MeanKind.N
            ' The arrays are used 1-based, so keeping elements 0..N trims any spare capacity left
            ' from loading.
            ReDim Preserve Values(MeanKind.N)
            ReDim Preserve RowLabels(MeanKind.N)
            ' The copy keeps input order before sorting, and the box plot later reads it as Y next
            ' to the unsorted RowLabels.
            Coefficients = CType(Values.Clone, Double())

            ArraySorter.Sort(CInt(MeanKind.N), Values)

            MeanKind.Median = Medians.PercentileValue(1, 0.5R, CInt(MeanKind.N), Values)
            ' ConfidenceRanks returns Ratio and Tolerance as 1-based positions in the sorted
            ' sample, and the median bounds are read directly at those positions.
            Call NormalDistribution.ConfidenceRanks((MeanKind.N), 0.5R, DiscountFactor, Ratio, Tolerance, Mean)
            If Ratio > 0 And Tolerance > 0 Then
                MeanKind.LCLMedian = Values(CInt(Ratio))
                MeanKind.UCLMedian = Values(CInt(Tolerance))
            Else
                ' If either rank is not positive, both bounds get this sentinel near the most
                ' negative Double instead of an array read.
                MeanKind.LCLMedian = -1.7E+308
                MeanKind.UCLMedian = -1.7E+308
            End If
        End If
        'Do the Second sample
        If AlternativeMeanKind.N > 0 Then
            ' The same steps as for the first sample, applied to Residuals, with ColumnLabels as
            ' its labels and Predictions as its pre-sort copy.
            AlternativeMeanKind.Mean = AlternativeMeanKind.Mean / AlternativeMeanKind.N
            ReDim Preserve Residuals(AlternativeMeanKind.N)
            ReDim Preserve ColumnLabels(AlternativeMeanKind.N)
            Predictions = CType(Residuals.Clone, Double())

            ArraySorter.Sort(CInt(AlternativeMeanKind.N), Residuals)

            AlternativeMeanKind.Median = Medians.PercentileValue(1, 0.5R, CInt(AlternativeMeanKind.N), Residuals)
            Call NormalDistribution.ConfidenceRanks((AlternativeMeanKind.N), 0.5R, DiscountFactor, Ratio, Tolerance, Mean)
            If Ratio > 0 And Tolerance > 0 Then
                AlternativeMeanKind.LCLMedian = Residuals(CInt(Ratio))
                AlternativeMeanKind.UCLMedian = Residuals(CInt(Tolerance))
            Else
                AlternativeMeanKind.LCLMedian = -1.7E+308
                AlternativeMeanKind.UCLMedian = -1.7E+308
            End If
        End If

        ' These defaults are set even when a sample is empty, so the early return below still
        ' leaves every result structure reset.
        MeanKind.Alpha = DiscountFactor
        AlternativeMeanKind.Alpha = DiscountFactor
        _ttest.Equal.HypoValue = AbsoluteValue '@default values
        _ttest.Equal.Alpha = BaseRate   '@default values
        _ttest.Unequal.HypoValue = AbsoluteValue
        _ttest.Unequal.Alpha = BaseRate
        _ttest.Z.HypoValue = AbsoluteValue
        _ttest.Z.Alpha = BaseRate
        ' Skewness and Kurtosis Tests
        NonparametricTests.Initialize(NormTestOne)
        NonparametricTests.Initialize(NormTestTwo)
        ' Many objects are used from other units. Be very careful when making changes!
        NormTestOne.MaxMoments = 4
        NormTestTwo.MaxMoments = 4
        'Skewness and Kurtosis Tests (initial values)
        NormTestOne.Sb1z = 0
        NormTestOne.B2prob = 1
        NormTestTwo.Sb1z = 0
        NormTestTwo.B2prob = 1
        ' The Mann-Whitney result is created here because the test further down only runs when
        ' CountD is nonzero.
        HypothesisTests.CreateMannWhitneyResult(MannWhitney)
        HypothesisTests.ResetEqualVarianceResult(EqualVariance)
        'Calculate exact tests and prepare the output

        If MeanKind.N <= 0 Or AlternativeMeanKind.N <= 0 Then
            ' All the tests and plots below need both samples, so one empty sample ends the method
            ' with only the defaults filled in.
            Return
        End If

        MannWhitney.VarName(1) = Prefix 'Allocate label.
        MannWhitney.VarName(2) = Suffix 'Allocate label.

        'find the maximum n in both samples

        If MeanKind.N < AlternativeMeanKind.N Then
            ' The matrix is as wide as the larger sample: with N1 = 5 and N2 = 8 it gets 8
            ' columns, and row 1 columns 6..8 stay at 0.
            PairCount = CInt(AlternativeMeanKind.N)
        Else
            PairCount = CInt(MeanKind.N)
        End If

        'Copy the individual data to a new array
        ReDim GroupIndexes(2)
        ' GroupIndexes holds each row's real length, so the tests read only filled cells and never
        ' the padding.
        GroupIndexes(1) = CInt(MeanKind.N)
        GroupIndexes(2) = CInt(AlternativeMeanKind.N)

        ReDim Matrix(2, PairCount)

        'Create a data array
        If Values(1) < Residuals(1) Then
            MaxValue = Values(1)
        Else
            MaxValue = Residuals(1)
        End If

        If Values(GroupIndexes(1)) > Residuals(GroupIndexes(2)) Then
            MinValue = Values(GroupIndexes(1))
        Else
            MinValue = Residuals(GroupIndexes(2))
        End If

        ' Row 1 takes sample one in sorted order, and row 2 takes sample two the same way below.
        For Seed = 1 To GroupIndexes(1)    'sample one
            Matrix(1, Seed) = Values(Seed)
        Next
        For Seed = 1 To GroupIndexes(2)    'sample two
            Matrix(2, Seed) = Residuals(Seed)
        Next

        ' The variance test reads its alpha from the result structure, so the alpha must be set
        ' before the call.
        EqualVariance.Alpha = BaseRate

        ' Rank sum analysis
        HypothesisTests.TestBrownForsytheVariance(2, Matrix, GroupIndexes, EqualVariance)

        'Get the exact difference
        If (CountD <> 0) Then
            ' The hypothesised difference has to be in the result before the test runs.
            MannWhitney.Diff0 = AbsoluteValue ' set difference under the null.
            HypothesisTests.RunMannWhitneyTest(1, 2, Matrix, GroupIndexes, MannWhitney)
        End If

        'Get the one sample results from sample one
        HypothesisTests.ComputeRankMoments(MeanKind.N, Values, MeanKind.Mean, NormTestOne.MaxMoments, LowerValues, SampleOne, Panel)
        ProgressReporter.DoEvents() 'Erase Message.
        'Analyze second sample
        HypothesisTests.ComputeRankMoments(AlternativeMeanKind.N, Residuals, AlternativeMeanKind.Mean, NormTestTwo.MaxMoments, UpperValues, SampleTwo, Panel)
        ProgressReporter.DoEvents() 'Erase Message.

        ' The t tests that follow read SumSquares, so this copy has to come before
        ' ComputeTTest2TwoMeans.
        MeanKind.SumSquares = LowerValues(2)
        AlternativeMeanKind.SumSquares = UpperValues(2)

        ' The Z test takes the sigmas of cells 140 and 141 (0 none), as the two-sample t test's.
        Lower = MathHelper.ReadDouble(Rows(140).Values(0)) : Upper = MathHelper.ReadDouble(Rows(141).Values(0))
        HypothesisTests.ComputeTTest2TwoMeans(MeanKind, AlternativeMeanKind, _ttest, Mode, DiscountFactor, Lower, Upper)
        ' Release runs after the t tests, using the moments computed for each sample.
        NonparametricTests.Release(MeanKind.N, LowerValues, SampleOne, NormTestOne)
        NonparametricTests.Release(AlternativeMeanKind.N, UpperValues, SampleTwo, NormTestTwo)

        ' Both calls write LngUCL1, so after the second call it holds only that call's value.
        Sampler.ComputeWilkProb(GroupIndexes(1), Values, Sigma, Beta, LngUCL1)
        Sampler.ComputeWilkProb(GroupIndexes(2), Residuals, Alpha, Gamma, LngUCL1)

        ' PageIndex starts from 0 and goes to each plot call in turn.
        PageIndex = 0
        If CountC <> 0 Then
            ' There is one histogram per sample; the titles join a table string with each sample's
            ' name.
            PlotRenderer.CreateHistogram("", Rows(24).Entries(0), CInt(Rows(25).Entries(0)), Rows(24).Position, PageIndex, Headings, GroupIndexes(1), Values, StringTable.GetString(917920) & DataSourceName, DataSourceName, Panel)
            ProgressReporter.DoEvents() 'Erase Message.
            PlotRenderer.CreateHistogram("", Rows(24).Entries(0), CInt(Rows(25).Entries(0)), Rows(24).Position, PageIndex, Headings, GroupIndexes(2), Residuals, StringTable.GetString(917920) & Description, Description, Panel)
            ProgressReporter.DoEvents() 'Erase Message.
        End If

        If Group <> 0 Then
            ProgressReporter.DoEvents() 'Erase Message.
            MaximumValue = MinimumValue
            ' Rows(3 * 11 - 5) and Rows(3 * 11 - 4) are rows 28 and 29.
            PlotRenderer.CreateProbPlot(Rows(3 * 11 - 5), Rows(3 * 11 - 4), Extent, PageIndex, Headings, GroupIndexes(1), Values, DataSourceName, Panel, 1, 0.0R)

            ProgressReporter.DoEvents() 'Erase Message.
            If StartValue.VarNo > 0 Then 'if the frequency variable is used
                EndValue = StartValue
                PlotRenderer.CreateProbPlot(Rows(3 * 11 - 5), Rows(3 * 11 - 4), Extent, PageIndex, Headings, GroupIndexes(2), Residuals, Description, Panel, 1, 0.0R)
            Else
                EndValue = StartValue
                PlotRenderer.CreateProbPlot(Rows(3 * 11 - 5), Rows(3 * 11 - 4), Extent, PageIndex, Headings, GroupIndexes(2), Residuals, Description, Panel, 1, 0.0R)
            End If
            ProgressReporter.DoEvents() 'Erase Message.
        End If

        If Not (CountB = 0) And MeanKind.N > 0 And AlternativeMeanKind.N > 0 Then
            'Boxplots or beeswarm
            BoxPlotInput.SPL.GraphicsInitType = 2
            ' The plot takes one row per observation, so N1 = 5 and N2 = 8 give 13 rows.
            BoxPlotInput.SPL.NumRows = CInt(MeanKind.N + AlternativeMeanKind.N)
            BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.BoxPlotFrm1
            BoxPlotInput.SPL.EditInteractive = CInt(Rows(36).Entries(0))
            BoxPlotInput.SPL.VariableLabels = Extent
            BoxPlotInput.SPL.NumGroups = 2
            BoxPlotInput.SPL.NumGrp1s = 2
            BoxPlotInput.SPL.NumGrp2s = 1
            ReDim BoxPlotInput.SPL.GroupName(2)
            ReDim BoxPlotInput.SPL.Grp1Name(2)
            ReDim BoxPlotInput.SPL.Grp2Name(2)
            ' With no break variables the groups are named after the data sources, and otherwise
            ' after Prefix and Suffix with a factor-formatted Y label.
            If BreakParameter.NumVars = 0 Then
                BoxPlotInput.SPL.Labels.Y = StringTable.GetString(808356)
                BoxPlotInput.SPL.Labels.X = StringTable.GetString(143841)
                BoxPlotInput.SPL.GroupName(1) = DataSourceName
                BoxPlotInput.SPL.GroupName(2) = Description
                BoxPlotInput.SPL.Grp1Name(1) = DataSourceName
                BoxPlotInput.SPL.Grp1Name(2) = Description
            Else
                BoxPlotInput.SPL.Labels.Y = ColumnWriter.FormatFactor(AllFactors(DegreesOfFreedom), Extent, 0)
                BoxPlotInput.SPL.Labels.X = StringTable.GetString(26420)
                BoxPlotInput.SPL.GroupName(1) = Prefix
                BoxPlotInput.SPL.GroupName(2) = Suffix
                BoxPlotInput.SPL.Grp1Name(1) = Prefix
                BoxPlotInput.SPL.Grp1Name(2) = Suffix
            End If

            BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
            BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
            ' The title joins the Y and X labels with a separator from the string table.
            BoxPlotInput.SPL.Labels.T = BoxPlotInput.SPL.Labels.Y & StringTable.GetString(560752) & BoxPlotInput.SPL.Labels.X
            BoxPlotInput.SPL.OutMsg = StringTable.GetString(894395)
            ' XYData is used 1-based, like the sample arrays, so index 0 stays unused.
            ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
            Dim iCount As Integer = 0
            ' iCount runs across both loops, so sample one fills positions 1..N1 and sample two
            ' fills N1+1..N1+N2.
            For I As Integer = 1 To CInt(MeanKind.N)
                iCount = iCount + 1
                ' Group and Grp1 mark the sample (1 or 2), while Grp2 is 1 for every row because
                ' NumGrp2s is 1.
                BoxPlotInput.XYData(iCount).Group = 1
                BoxPlotInput.XYData(iCount).Grp1 = 1
                BoxPlotInput.XYData(iCount).Grp2 = 1
                BoxPlotInput.XYData(iCount).F = 1
                BoxPlotInput.XYData(iCount).W = 1
                BoxPlotInput.XYData(iCount).Text = RowLabels(I)
                BoxPlotInput.XYData(iCount).Y = Coefficients(I)
                BoxPlotInput.XYData(iCount).X = Values(I)
            Next
            For I As Integer = 1 To CInt(AlternativeMeanKind.N)
                iCount = iCount + 1
                ' With N1 = 5, the first row of this sample lands at position 6.
                BoxPlotInput.XYData(iCount).Group = 2
                BoxPlotInput.XYData(iCount).Grp1 = 2
                BoxPlotInput.XYData(iCount).Grp2 = 1
                BoxPlotInput.XYData(iCount).F = 1
                BoxPlotInput.XYData(iCount).W = 1
                BoxPlotInput.XYData(iCount).Text = ColumnLabels(I)
                BoxPlotInput.XYData(iCount).Y = Predictions(I)
                BoxPlotInput.XYData(iCount).X = Residuals(I)
            Next

            ' The dialog gets everything through BoxPlotInput, with layout settings from row 35.
            BoxPlotRendering.RunBoxPlotDialog(Rows(35), BoxPlotInput, PageIndex, Headings, Panel)

            ProgressReporter.DoEvents() 'Erase Message.
        End If

    End Sub
End Class
End Namespace
