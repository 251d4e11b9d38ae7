Namespace Reporting
''' <summary>
''' Procedure 173: a binary diagnostic test in two independent samples, each typed as its counts
''' (cells 1 to 4 and 5 to 8: true positives, false negatives, false positives, true negatives).
''' Each sample's sensitivity and specificity with their score limits at the level of cell 9
''' (OddsRatioCalculator.ComputeContingencyStats), then the differences of the two samples'
''' sensitivities and specificities with their limits by the method of cell 11 (ErrorMetrics:
''' 0 Wald, 8 score, 19 Newcombe's hybrid score) and their tests against the margin of cell 10
''' (OddsRatioCalculator.EvaluateEquivalence: the non-inferiority p-value of the lower bound, that
''' of the upper bound, and equivalence, judged on limits at 1 - 2 alpha).
''' </summary>
Friend NotInheritable Class FrontierReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType
    Private ValueFormat As String

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim samples(1) As ConfidenceLimits.SampleStatistics
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(9).Values(0)) / 100
        Dim margin As Double = Math.Abs(MathHelper.ReadDouble(cells(10).Values(0)))
        Dim method As Integer = CInt(MathHelper.ReadDouble(cells(11).Values(0)))
        ValueFormat = ValueFormatter.GetFormat(cells(12).Values(0), 0)
        Dim z As Double = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha / 2))
        For s As Integer = 0 To 1
            samples(s).Freq11 = MathHelper.ReadDouble(cells(4 * s + 1).Values(0))
            samples(s).Freq12 = MathHelper.ReadDouble(cells(4 * s + 2).Values(0))
            samples(s).Freq21 = MathHelper.ReadDouble(cells(4 * s + 3).Values(0))
            samples(s).Freq22 = MathHelper.ReadDouble(cells(4 * s + 4).Values(0))
            If samples(s).Freq11 + samples(s).Freq12 + samples(s).Freq21 + samples(s).Freq22 < 1 Then
                MsgBox(StringTable.GetString(1005657))
                Exit Sub
            End If
            ' The routine's level argument is the normal multiplier its limits take.
            OddsRatioCalculator.ComputeContingencyStats(z, samples(s))
        Next s

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"", "TP", "FN", "FP", "TN", "Sensitivity", "LCL", "UCL"}, HeData)
        For s As Integer = 0 To 1
            With samples(s)
                ProcedureSteps.WriteCells(New Object() {"Sample " & (s + 1), .N11, .N12, .N21, .N22, Shown(.P11Row), Shown(.P11RowLimits.Lower), Shown(.P11RowLimits.Upper)}, HeData)
            End With
        Next s
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"", "Specificity", "LCL", "UCL"}, HeData)
        For s As Integer = 0 To 1
            With samples(s)
                ProcedureSteps.WriteCells(New Object() {"Sample " & (s + 1), Shown(.P22Row), Shown(.P22RowLimits.Lower), Shown(.P22RowLimits.Upper)}, HeData)
            End With
        Next s

        ReportPrinter.WriteBlankLine(HeData)
        ReportPrinter.WriteCells("Margin", 0, Shown(margin), 0, "Alpha", 0, alpha, 0, HeData)
        ProcedureSteps.WriteHeading(New Object() {"Difference", "Estimate", "LCL", "UCL", "Prob lower", "Prob upper", "Prob", "Decision"}, HeData)
        WriteDifference("Sensitivity", method, samples(0).N11, samples(0).N12, samples(1).N11, samples(1).N12, margin, alpha)
        WriteDifference("Specificity", method, samples(0).N22, samples(0).N21, samples(1).N22, samples(1).N21, margin, alpha)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The difference of two proportions, successes1 of successes1 + failures1 less successes2 of
    ''' successes2 + failures2, tested against -margin and margin with limits at 1 - 2 alpha.
    ''' </summary>
    Private Sub WriteDifference(ByVal name As String, ByVal method As Integer, ByVal successes1 As Double, ByVal failures1 As Double, ByVal successes2 As Double, ByVal failures2 As Double, ByVal margin As Double, ByVal alpha As Double)
        Dim test As ConfidenceLimits.EquivTestType
        test.LowBound = -margin
        test.UpBound = margin
        test.Z = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha))
        OddsRatioCalculator.EvaluateEquivalence(method, successes1, failures1, successes2, failures2, test)
        ProcedureSteps.WriteCells(New Object() {name, Shown(test.CI.Value), Shown(test.CI.Lower), Shown(test.CI.Upper),
            Shown(test.PValue1), Shown(test.PValue2), Shown(test.PValue), test.Decision}, HeData)
    End Sub

    Private Function Shown(ByVal value As Double) As String
        Return ValueFormatter.FormatValue(value, ValueFormat)
    End Function

End Class
End Namespace
