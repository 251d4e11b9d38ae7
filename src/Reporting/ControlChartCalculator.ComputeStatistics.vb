' Turns the collected sample into summary statistics and chart output for the report. When values
' exist, it finalizes the mean, sorts the values, and derives the median and its rank-based
' limits. The same sorted array then feeds the moment, limit and Wilcoxon tests and the optional
' histogram, probability and scatter plots, so sorting must come first. Test records are reset
' even when no values exist, so they do not keep results from an earlier run.
Namespace Reporting
  Friend NotInheritable Partial Class ControlChartCalculator
#Region " Local Variables "

#End Region
    Private Sub ComputeStatistics()


      Dim wilkStatus As Integer

      NoteWriter.AppendText(Panel.RichTextBox_Notes, Labels(80))
      HeaderText = "" : DetailText = "" : SummaryText = "" : NotesText = ""

      If MeanResults.N > 0 Then
        ' Mean must hold the running sum on entry. Dividing by N gives the average, for example a
        ' sum of 30 over 6 values gives 5.
        MeanResults.Mean /= MeanResults.N
        ' Sets the upper bound to N and keeps the data. Values are read from index 1 to N.
        ReDim Preserve SortedValues((MeanResults.N))
        ArraySorter.SortArray((MeanResults.N), SortedValues)
        MeanResults.Median = Medians.PercentileValue(1, 0.5, (MeanResults.N), SortedValues)
        NormalDistribution.MedianRanks((MeanResults.N), 0.5, MedianRank, LowerRank, UpperRank, RankSpread)
        If LowerRank > 0 And UpperRank > 0 Then
          MeanResults.LCLMedian = SortedValues(LowerRank)
          MeanResults.UCLMedian = SortedValues(UpperRank)
        Else
          ' Without usable ranks, both limits get a very large negative sentinel instead of real
          ' values.
          MeanResults.LCLMedian = -1.7E+308
          MeanResults.UCLMedian = -1.7E+308
        End If
      End If

      MeanResults.Alpha = Alpha
      MeanOptions.Sigma = Sigma
      MeanOptions.Alpha = Alpha

      ' Initialize all test variables, regardless of whether or not
      ' the report is even asked for.

      NonparametricTests.Initialize(NormTestA)
      NonparametricTests.Initialize(NormTestB)
      NonparametricTests.Initialize(NormTestC)
      Charting.InitWilcoxon(WilcoxonResult)
      WilcoxonResult.HypoProb = HypoProbValue

      If (MeanResults.N > 0) Then
        HypothesisTests.ComputeRankMoments(MeanResults.N, SortedValues, MeanResults.Mean, NormTestC.MaxMoments, SumValues, ValuesC, Panel)
        ProgressReporter.DoEvents()
        ' The second accumulated sum becomes the sum of squares used by the mean-limit step.
        MeanResults.SumSquares = SumValues(2)
        HypothesisTests.ComputeMeanLimits(MeanResults)

        Charting.ComputeMeanTests(MeanResults, MeanOptions, TotalCount, MedianRank, MeanLow, MeanHigh)
        NonparametricTests.Release(MeanResults.N, SumValues, ValuesC, NormTestC)

        ' Cleared so the status reflects only this call.
        wilkStatus = 0
        Sampler.ComputeWilkProb(MeanResults.N, SortedValues, StatA, StatB, wilkStatus)

        If Profiles(0).RunOptions.Active <> 0 Then
          Profiles(0).SampleStats = MeanResults
          ReDim Profiles(0).Values((Profiles(0).SampleStats.N))
          For LoopIndex = 1 To Profiles(0).SampleStats.N
            Profiles(0).Values(LoopIndex) = SortedValues(LoopIndex)
          Next
          HypothesisTests.RunBootstrapAlphaLimits(Profiles(0), Panel)
        End If

        Charting.WilcoxonTest((MeanResults.N), SortedValues, Sigma, WilcoxonResult, Panel)

        If EnableNormalityTest <> 0 Then
          Outputs.ComputeT2(T2Result, MeanResults.N, MeanOptions.Sigma, SortedValues, Panel)
        End If

        ' Reset so the plot calls below start from a zero code.
        ResultCode = 0

        If EnableFirstPass <> 0 Then
          PlotRenderer.CreateHistogram("", Entries(24).ParagraphValues(0), Entries(25).ParagraphValues(0), Entries(24).Precision, ResultCode, LabelsB, (MeanResults.N), SortedValues, StringTable.GetString(39112), FooterText, Panel)
        End If

        If EnableSecondPass <> 0 Then
          ValueRecordB = ValueRecordA
          SeriesIndexA = 28
          SeriesIndexB = 29
          PlotRenderer.CreateProbPlot(Entries(SeriesIndexA), Entries(SeriesIndexB), Direction, ResultCode, LabelsB, MeanResults.N, SortedValues, FooterText, Panel, 1, 0)
        End If

        If EnableCleanup <> 0 Then
          BuildScatterPlot()
        End If

      End If

    End Sub
  End Class
End Namespace
