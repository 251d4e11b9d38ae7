Namespace Reporting
Partial Friend NotInheritable Class TestReport

    ''' <summary>
    ''' Procedure 16: the two-sample t test from each group's mean, standard deviation and count
    ''' (cells 1 to 6) against the hypothesized difference (cell 7) at the level of cell 8:
    ''' HypothesisTests.ComputeTTest2TwoMeans with two-sided limits (the primary test) and with
    ''' one-sided limits (the secondary), equal and unequal variances, and the variance ratio test.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim rulers() As ReportTypes.RulerType = Nothing
        On Error GoTo Failed
        _resultEntries = cells
        _panelForm = panel
        ValueTools.LoadLabels(procedureId, _labels)

        _threshold = MathHelper.ReadDouble(cells(8).Values(0))
        _numberFormat = ValueFormatter.GetFormat(cells(9).Values(0), 0)
        _meanOne = ReadGroup(1)
        _meanTwo = ReadGroup(4)
        _ttestPrimary = ComputeTest(0)
        _ttestSecondary = ComputeTest(1)

        ProcedureSteps.BeginReport(panel, _document, rulers)
        ProcedureSteps.WriteTitle(_labels(1), "", "", _document, rulers)
        ProcedureSteps.WriteHeading(New Object() {"", "N", "Mean", "Std Dev", "Std Err", "LCL", "UCL"}, _document)
        HypothesisTests.WriteGroupRow("Group 1", _meanOne, _numberFormat, _document)
        HypothesisTests.WriteGroupRow("Group 2", _meanTwo, _numberFormat, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.WriteCells("H0 difference", 0, ValueFormatter.FormatValue(_ttestPrimary.Equal.HypoValue, _numberFormat), 0, _document)
        ProcedureSteps.WriteHeading(New Object() {"Alternative", "Diff", "Std Err", "T", "DF", "Prob", "LCL", "UCL"}, _document)
        WriteTests("equal variances", _ttestPrimary.Equal, _ttestSecondary.Equal)
        WriteTests("unequal variances", _ttestPrimary.Unequal, _ttestSecondary.Unequal)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.WriteCells("Variance ratio F", 0, ValueFormatter.FormatValue(_ttestPrimary.FRatio, _numberFormat), 0,
            "Prob", 0, ValueFormatter.FormatValue(_ttestPrimary.FProb, _numberFormat), 0, _document)
        ReportPrinter.WriteSectionBreaks(_document)
        ProcedureSteps.EndReport(panel, _document)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>A group's mean, standard deviation and count from cells first to first + 2.</summary>
    Private Function ReadGroup(ByVal first As Integer) As Boundaries.MeanType
        Dim group As Boundaries.MeanType
        group.Mean = MathHelper.ReadDouble(_resultEntries(first).Values(0))
        group.StdDev = MathHelper.ReadDouble(_resultEntries(first + 1).Values(0))
        group.N = MathHelper.ReadDouble(_resultEntries(first + 2).Values(0))
        group.SumSquares = group.StdDev * group.StdDev * (group.N - 1)
        group.Alpha = _threshold
        Return group
    End Function

    ''' <summary>The t tests of the two groups against cell 7, with limits for the given test type.</summary>
    Private Function ComputeTest(ByVal testType As Integer) As Boundaries.Ttest2TwoMeansType
        Dim test As Boundaries.Ttest2TwoMeansType
        test.Equal.HypoValue = MathHelper.ReadDouble(_resultEntries(7).Values(0))
        test.Unequal.HypoValue = test.Equal.HypoValue
        test.Equal.Alpha = _threshold
        test.Unequal.Alpha = _threshold
        HypothesisTests.ComputeTTest2TwoMeans(_meanOne, _meanTwo, test, testType, _threshold, _firstSigma, _secondSigma)
        Return test
    End Function

    ''' <summary>The two-sided test with its limits, then each one-sided test with its one limit.</summary>
    Private Sub WriteTests(ByVal name As String, ByRef both As Boundaries.Ttest1Type, ByRef one As Boundaries.Ttest1Type)
        ProcedureSteps.WriteCells(New Object() {"Diff <> H0, " & name, Formatted(both.Diff), Formatted(both.SE), Formatted(both.TValue), Formatted(both.df), Formatted(both.TprobBoth), Formatted(both.LCL), Formatted(both.UCL)}, _document)
        ProcedureSteps.WriteCells(New Object() {"Diff < H0, " & name, Formatted(one.Diff), Formatted(one.SE), Formatted(one.TValue), Formatted(one.df), Formatted(one.TprobLower), "", Formatted(one.UCL)}, _document)
        ProcedureSteps.WriteCells(New Object() {"Diff > H0, " & name, Formatted(one.Diff), Formatted(one.SE), Formatted(one.TValue), Formatted(one.df), Formatted(one.TprobUpper), Formatted(one.LCL), ""}, _document)
    End Sub

    Private Function Formatted(ByVal value As Double) As String
        Return ValueFormatter.FormatValue(value, _numberFormat)
    End Function

End Class
End Namespace
