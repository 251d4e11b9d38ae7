Namespace Reporting
''' <summary>
''' Procedure 24: the descriptive statistics of each variable of the panel (cell 1): count, mean
''' with its limits at the level of cell 2 (HypothesisTests.ComputeMeanLimits), standard
''' deviation, variance, coefficient of variation, extremes, the skewness and kurtosis of its
''' moments (NonparametricTests), its percentiles by the method of cell 3 (Medians.FillPercentiles)
''' and, with cell 4 checked, its stem-and-leaf plot (DistributionEstimators.BuildStemAndLeafReport).
''' </summary>
Friend NotInheritable Class RunsTestReport

    Private Labels() As String
    ''' <summary>
    ''' Filled by ProcedureSteps.BeginReport and passed to every write call, so a section only
    ''' appears once BeginReport has run.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType
    ''' <summary>
    ''' Read from cell 5 before the loop; WriteValue formats every numeric value with it.
    ''' </summary>
    Private ValueFormat As String

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim values() As Double = Nothing
        Dim sums() As Double = Nothing
        Dim moments() As Double = Nothing
        Dim stemRows() As Factors.FactorRow = Nothing
        Dim norm As Grid.NormTestType
        ' Slot 0 is never printed: FillPercentiles gets a count of 9, and the printing loop reads
        ' slots 1 to 9.
        Dim fractions() As Double = {0, 0.01, 0.05, 0.1, 0.25, 0.5, 0.75, 0.9, 0.95, 0.99}
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' Cell 2 is a confidence percentage, so 95 gives alpha 0.05.
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(2).Values(0)) / 100
        Dim method As Integer = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
        ValueFormat = ValueFormatter.GetFormat(cells(5).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            Dim n As Integer = ProcedureSteps.ReadSample(variables(v).Var.VarNo, values)
            ' Sorting ascending puts the minimum in values(1) and the maximum in values(n), which
            ' the extremes and percentiles below rely on.
            ArraySorter.Sort(n, values)
            Dim sample As New Boundaries.MeanType
            sample.N = n
            sample.Alpha = alpha
            ' Each term is divided by n before it is added. With n = 0 the loop body never runs,
            ' so the mean stays 0 and nothing is divided by zero.
            For k As Integer = 1 To n
                sample.Mean += values(k) / n
            Next k
            ' The squared deviations need the finished mean, so this second pass cannot be merged
            ' into the first.
            For k As Integer = 1 To n
                sample.SumSquares += (values(k) - sample.Mean) ^ 2
            Next k
            ' SE, LCL, UCL and StdDev are read from sample after this call, which uses N, Alpha,
            ' Mean and SumSquares.
            HypothesisTests.ComputeMeanLimits(sample)
            ' norm must be initialised first, because its MaxMoments is passed to
            ' ComputeRankMoments. Release then leaves the Skewness and Kurtosis that are printed
            ' below.
            NonparametricTests.Initialize(norm)
            HypothesisTests.ComputeRankMoments(n, values, sample.Mean, norm.MaxMoments, sums, moments, panel)
            NonparametricTests.Release(n, sums, moments, norm)

            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(variables(v).Var.VarNo), "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Statistic", "Value"}, HeData)
            ProcedureSteps.WriteCells(New Object() {"N", n}, HeData)
            ' An empty variable prints only its N row and skips everything else in its section.
            If n < 1 Then Continue For
            WriteValue("Mean", sample.Mean)
            WriteValue("Standard error", sample.SE)
            WriteValue("Mean LCL", sample.LCL)
            WriteValue("Mean UCL", sample.UCL)
            WriteValue("Standard deviation", sample.StdDev)
            WriteValue("Variance", sample.StdDev ^ 2)
            ' A zero mean prints the missing value. Otherwise, for example, a standard deviation
            ' of 2 and a mean of 8 give 0.25.
            WriteValue("Coefficient of variation", If(sample.Mean <> 0, sample.StdDev / sample.Mean, CellWriter.MissingValue))
            WriteValue("Minimum", values(1))
            WriteValue("Maximum", values(n))
            WriteValue("Range", values(n) - values(1))
            WriteValue("Skewness", norm.Skewness)
            WriteValue("Kurtosis", norm.Kurtosis)
            ReportPrinter.WriteBlankLine(HeData)

            ' Because values is already sorted, the ranks are simply 1 to n.
            Dim ranks(n) As Integer
            For k As Integer = 1 To n
                ranks(k) = k
            Next k
            Dim percentiles(fractions.Length - 1) As Double
            Dim fractionCount As Integer = fractions.Length - 1
            Medians.FillPercentiles(n, values, ranks, method, fractionCount, fractions, percentiles)
            ProcedureSteps.WriteHeading(New Object() {"Percentile", "Value"}, HeData)
            For k As Integer = 1 To fractionCount
                WriteValue(CStr(100 * fractions(k)), percentiles(k))
            Next k
            ' Slots 6 and 4 hold the 75th and 25th percentiles.
            WriteValue("Interquartile range", percentiles(6) - percentiles(4))

            ' A nonzero cell 4 adds the stem-and-leaf rows, read from index 1 up to lineCount.
            If CInt(cells(4).Values(0)) <> 0 Then
                Dim lineCount As Integer
                ReportPrinter.WriteBlankLine(HeData)
                DistributionEstimators.BuildStemAndLeafReport(n, values, Labels, lineCount, stemRows)
                For k As Integer = 1 To lineCount
                    ProcedureSteps.WriteCells(New Object() {stemRows(k).Depth, stemRows(k).Stem, stemRows(k).Leaves}, HeData)
                Next k
            End If
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

' Any runtime error in the procedure ends here: the cursor is reset, the error is shown and the
' page display is refreshed.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    Private Sub WriteValue(ByVal name As String, ByVal value As Double)
        ProcedureSteps.WriteCells(New Object() {name, ValueFormatter.FormatValue(value, ValueFormat)}, HeData)
    End Sub

End Class
End Namespace
