' Writes two report sections for a finished fit onto the shared ReportWriter, both reading
' FitParameters.FPT. Each section follows the same order: set OutputWidth, set the title ruler and
' write the title block, write the bold section title, register it through AddSectionEntry, then
' load a ruler's tab stops before writing rows, because WriteCells and WriteRow place values at
' those stops. WriteResultsReport prints observation counts, a clamped fit ratio, MaxRetries,
' IterationCount and the FinalReport text. WriteMatrixSection prints, for each parameter, the
' estimate, JacobianColumn, their ratio, its two-sided t probability and confidence limits.
Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2

    ' The iteration summary and parameter estimates of the fit, as CurveFitter writes them
    ' (WriteFitStatistics, WriteParameterTable); values print unformatted, as in this class's
    ' other sections.

        Private Sub WriteResultsReport()
            ReportSettings.PageLayout.OutputWidth = 12
            ReportWriter.TitleRuler = RulerTypes(1)
            ReportPrinter.WriteTitleBlock(ReportWriter)
            ReportPrinter.ApplyTabStops(RulerTypes(1), ReportWriter)
            Dim TS, DegreesFree, SsRegression, SsResidualRem As Double
            ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)
            ReportWriter.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, ReportWriter)
            ReportPrinter.WriteBlankLine(ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
            ReportPrinter.AddSectionEntry(144, 4, SectionCount, Sections)
            ReportPrinter.SetRulerSixTabStops(RulerTypes(3), 7, 0.5, 2.1, 3.8, 5.7, 6, 6.6, 7.7, 0, 0, 0, 0, 0, 1, 1)
            ReportPrinter.ApplyTabStops(RulerTypes(3), ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, FitParameters.FPT.LabTranY, 0, StringTable.GetString(1073867), 0, FitParameters.FPT.NumObs, 0, ReportWriter)
            ' The second count is the observations left out of NumNmObs, e.g. NumObs 30 and
            ' NumNmObs 27 print 3.
            ReportPrinter.WriteCells(StringTable.GetString(626458), 0, FitParameters.FPT.LabTranX, 0, StringTable.GetString(999625), 0, FitParameters.FPT.NumObs - FitParameters.FPT.NumNmObs, 0, ReportWriter)

            DegreesFree = FitParameters.FPT.NumNmObs - FitParameters.FPT.NumParms
            ' Subtracting both sums from TotalSS makes TotalSS cancel, so TS equals 1 - SSError /
            ' CtotalSS; with CtotalSS 200 and SSError 50, TS is 0.75.
            SsRegression = TotalSS - FitParameters.FPT.CtotalSS
            SsResidualRem = TotalSS - FitParameters.FPT.SSError - SsRegression
            TS = SsResidualRem / FitParameters.FPT.CtotalSS
            ' When SSError exceeds CtotalSS the ratio goes negative, and it prints as 0 instead.
            If (TS < 0) Then TS = 0
            ReportPrinter.WriteCells(StringTable.GetString(650404), 0, TS, OutputMode, StringTable.GetString(867857), 0, FitParameters.FPT.NumNmObs, 0, ReportWriter)
            ReportPrinter.WriteCells(StringTable.GetString(959193), 0, MaxRetries, 0, ReportWriter)
            ReportPrinter.WriteCells(StringTable.GetString(950293), 0, IterationCount.ToString(), 0, ReportWriter)
            ReportPrinter.WriteBlankLine(ReportWriter)

            ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(924942), 0, ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
            ReportPrinter.WriteCells(FinalReport, 0, ReportWriter)

            ReportPrinter.WriteBlankLine(ReportWriter)
            ReportPrinter.WriteBlankLine(ReportWriter)
        End Sub
        Private Sub WriteMatrixSection()
            ' The page is widened by one unit per parameter.
            ReportSettings.PageLayout.OutputWidth = 12 + FitParameters.FPT.NumParms
            ReportWriter.TitleRuler = RulerTypes(1)
            ReportPrinter.WriteTitleBlock(ReportWriter)
            ReportPrinter.ApplyTabStops(RulerTypes(1), ReportWriter)
            Dim LowerLabel, UpperLabel As String
            Dim PrValue, Pvalue, DegreesFree, EstimatedError As Double
            Dim ScratchObject() As Object
            ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)
            ReportWriter.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865809), 0, ReportWriter)
            ReportPrinter.WriteBlankLine(ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
            ReportPrinter.AddSectionEntry(144, 4, SectionCount, Sections)
            ReportPrinter.SetRulerSixTabStops(RulerTypes(7), 7, 0.5, 2.7, 3.8, 4.7, 5.5, 6.6, 7.7, 0, 1, 1, 1, 1, 1, 1)
            ReportPrinter.ApplyTabStops(RulerTypes(7), ReportWriter)
            ReportPrinter.ApplyFormatting(ReportWriter, 1, 1)
            ' The level is 100 * (1 - Alpha), so Alpha 0.05 labels the limits at 95, formatted by
            ' the string-table pattern.
            UpperLabel = StringTable.GetString(416393) & Format(100 * (1 - FitParameters.FPT.Alpha), StringTable.GetString(896481)) & StringTable.GetString(29085)
            LowerLabel = StringTable.GetString(416322) & Format(100 * (1 - FitParameters.FPT.Alpha), StringTable.GetString(896481)) & StringTable.GetString(29085)

            ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(899368), 0, StringTable.GetString(553478), 0, LowerLabel, 0, UpperLabel, 0, ReportWriter)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(1073888), 0, StringTable.GetString(892861), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, ReportWriter)
            ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, StringTable.GetString(1073911), 0, StringTable.GetString(1073928), 0, StringTable.GetString(799963), 0, StringTable.GetString(1000005), 0, StringTable.GetString(1000005), 0, ReportWriter)

            ReportPrinter.ApplyFormatting(ReportWriter, 0, 0)
            ' With no residual degrees of freedom there is no t quantile, so the limits and test
            ' values below stay unset.
            DegreesFree = FitParameters.FPT.NumNmObs - FitParameters.FPT.NumParms
            If DegreesFree > 0 Then
                ' The absolute value of the Alpha / 2 quantile gives the positive multiplier; for
                ' Alpha 0.05 and 10 degrees of freedom it is about 2.228.
                EstimatedError = System.Math.Abs(NormalDistribution.TQuantile(FitParameters.FPT.Alpha / 2, DegreesFree))
            Else
                EstimatedError = 0
            End If
            ' Beta, JacobianColumn and TermLabels are read 1-based, so each must have an upper
            ' bound of at least NumParms.
            For ParamIndex = 1 To FitParameters.FPT.NumParms
                ' A fresh array for each parameter keeps one row's limits from carrying into the
                ' next row when DegreesFree is not positive; the limits are then printed from the
                ' unset entries.
                ScratchObject = New Object(2) {}
                ' -1.7E+308 is the missing marker, and it is printed when the ratio cannot be
                ' formed.
                Pvalue = -1.7E+308
                PrValue = -1.7E+308
                If DegreesFree > 0 Then
                    ' The limits are Beta -/+ multiplier * JacobianColumn; Beta 4, JacobianColumn
                    ' 1 and multiplier 2.228 give 1.772 and 6.228.
                    ScratchObject(1) = FitParameters.FPT.Beta(ParamIndex) - EstimatedError * JacobianColumn(ParamIndex)
                    ScratchObject(2) = FitParameters.FPT.Beta(ParamIndex) + EstimatedError * JacobianColumn(ParamIndex)
                    ' The ratio and its probability are formed only for a positive JacobianColumn,
                    ' which keeps the division away from zero.
                    If JacobianColumn(ParamIndex) > 0 Then
                        Pvalue = FitParameters.FPT.Beta(ParamIndex) / JacobianColumn(ParamIndex)
                        ' The two-sided probability is 2 * (1 - TCdf(|ratio|)), so a ratio of 0
                        ' gives 1.
                        PrValue = 2 * (1 - NormalDistribution.TCdf(System.Math.Abs(Pvalue), DegreesFree))
                    End If
                End If
                ReportPrinter.WriteRow(TermLabels(ParamIndex), 0, FitParameters.FPT.Beta(ParamIndex), OutputMode, JacobianColumn(ParamIndex), OutputMode, Pvalue, OutputMode, PrValue, OutputMode, ScratchObject(1), OutputMode, ScratchObject(2), OutputMode, ReportWriter)

            Next
            ReportPrinter.WriteBlankLine(ReportWriter)
            ReportPrinter.WriteBlankLine(ReportWriter)
            ' The RulerTypes(3) stops, the ones WriteResultsReport uses for its rows, are loaded
            ' back onto the writer after the table.
            ReportPrinter.ApplyTabStops(RulerTypes(3), ReportWriter)
        End Sub

End Class
End Namespace
