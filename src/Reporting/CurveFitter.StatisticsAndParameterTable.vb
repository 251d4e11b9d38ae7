' Writes two report sections for a curve fit: a summary of fit statistics and a table of parameter
' estimates with t statistics and confidence limits. Both methods follow the same sequence: set
' the output width, write the title block, start a section, load a tab ruler, write a bold header
' and then plain rows through ReportPrinter. Results come from FitSettings.FPT and from fields
' this class shares, such as TotalSsResid, ScaledVector and IterationCounter. DegreesFree,
' SsRegression and SsResidualRem are shared fields that these methods overwrite.
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars


Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter

        Private Sub WriteFitStatistics()
            ' The fixed width of 12 contrasts with WriteParameterTable, which adds one unit for
            ' each parameter.
            ReportSettings.PageLayout.OutputWidth = 12
            TableFormat.TitleRuler = RulerTypes(1)
            ReportPrinter.WriteTitleBlock(TableFormat)
            ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)
            Dim TS As Double
            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            TableFormat.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            ReportPrinter.AddSectionEntry(144, 4, SectionRowCount, SectionList)
            ' The selected column's name is stored and then trimmed, so TitleLines(0) holds it
            ' without surrounding spaces.
            TitleLines(0) = ReportSettings.Columns(SelectedIndex)

            TitleLines(0) = Trim(TitleLines(0))
            ' Seven tab stops are set for RulerTypes(3), which arranges this section as two label
            ' and value pairs per row.
            ReportPrinter.SetRulerSixTabStops(RulerTypes(3), 7, 0.5, 2.1, 3.8, 5.7, 6, 6.6, 7.7, 0, 0, 0, 0, 0, 1, 1)
            ReportPrinter.ApplyTabStops(RulerTypes(3), TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, FitSettings.FPT.LabTranY, 0, StringTable.GetString(1073867), 0, FitSettings.FPT.NumObs, 0, TableFormat)
            ' The fourth cell holds NumObs minus NumNmObs, the observations not counted in
            ' NumNmObs.
            ReportPrinter.WriteCells(StringTable.GetString(626458), 0, FitSettings.FPT.LabTranX, 0, StringTable.GetString(999625), 0, FitSettings.FPT.NumObs - FitSettings.FPT.NumNmObs, 0, TableFormat)

            ' Residual degrees of freedom, for example 20 counted observations and 3 parameters
            ' give 17.
            DegreesFree = FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms
            SsRegression = TotalSsResid - FitSettings.FPT.CtotalSS
            ' Substituting SsRegression reduces this to CtotalSS minus SSError, so TotalSsResid
            ' cancels out.
            SsResidualRem = TotalSsResid - FitSettings.FPT.SSError - SsRegression
            ' TS works out to 1 - SSError / CtotalSS, for example CtotalSS 200 and SSError 50 give
            ' 0.75.
            TS = SsResidualRem / FitSettings.FPT.CtotalSS
            ' A fit whose error exceeds CtotalSS would give a negative ratio, for example SSError
            ' 250 gives -0.25, so the value is clamped to 0 before printing.
            If (TS < 0) Then TS = 0
            ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(TS, RsqFormat), PrintMode, StringTable.GetString(867857), 0, FitSettings.FPT.NumNmObs, 0, TableFormat)
            ReportPrinter.WriteCells(StringTable.GetString(959193), 0, MaxIterations, 0, TableFormat)
            ReportPrinter.WriteCells(StringTable.GetString(950293), 0, IterationCounter.ToString(), 0, TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)

            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(924942), 0, TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            ' FinalReport is printed as a single plain cell under the bold heading.
            ReportPrinter.WriteCells(FinalReport, 0, TableFormat)

            ReportPrinter.WriteBlankLine(TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)
        End Sub
        Private Sub WriteParameterTable()
            ' One extra width unit is allowed for each parameter row in the table.
            ReportSettings.PageLayout.OutputWidth = 12 + FitSettings.FPT.NumParms
            TableFormat.TitleRuler = RulerTypes(1)
            ReportPrinter.WriteTitleBlock(TableFormat)
            ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)
            Dim LowerLabel, UpperLabel As String
            Dim PrValue, Pvalue As Double
            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            TableFormat.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865809), 0, TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            ReportPrinter.AddSectionEntry(144, 4, SectionRowCount, SectionList)
            TitleLines(0) = ReportSettings.Columns(SelectedIndex)
            TitleLines(0) = Trim(TitleLines(0))
            ReportPrinter.SetRulerSixTabStops(RulerTypes(7), 7, 0.5, 2.7, 3.8, 4.7, 5.5, 6.6, 7.7, 0, 1, 1, 1, 1, 1, 1)
            ReportPrinter.ApplyTabStops(RulerTypes(7), TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            ' Both interval labels embed the confidence level as a percentage, for example an
            ' Alpha of 0.05 prints 95.
            UpperLabel = StringTable.GetString(416393) & ValueFormatter.FormatValue(100 * (1 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)
            LowerLabel = StringTable.GetString(416322) & ValueFormatter.FormatValue(100 * (1 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)

            ' Three header rows each supply seven cells, one for each of the seven tab stops set
            ' on RulerTypes(7).
            ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(899368), 0, StringTable.GetString(553478), 0, LowerLabel, 0, UpperLabel, 0, TableFormat)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(1073888), 0, StringTable.GetString(892861), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, TableFormat)
            ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, StringTable.GetString(1073911), 0, StringTable.GetString(1073928), 0, StringTable.GetString(799963), 0, StringTable.GetString(1000005), 0, StringTable.GetString(1000005), 0, TableFormat)

            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)
            DegreesFree = FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms
            If DegreesFree > 0 Then
                ' The two-sided critical t value is taken as the absolute quantile at Alpha/2 and
                ' is left at 0 when no degrees of freedom remain.
                EstimatedError = System.Math.Abs(NormalDistribution.TQuantile(FitSettings.FPT.Alpha / 2, DegreesFree))
            Else
                EstimatedError = 0
            End If
            For ParamLoop = 1 To FitSettings.FPT.NumParms
                ' Index 0 is unused; indices 1 and 2 hold the lower and upper confidence limits
                ' and stay empty when DegreesFree is not positive.
                ScratchObject = New Object(2) {}
                ' -1.7E+308 serves as the value for a t statistic or probability that could not be
                ' computed.
                Pvalue = -1.7E+308
                PrValue = -1.7E+308
                If DegreesFree > 0 Then
                    ' Each limit is the estimate plus or minus the critical value times its
                    ' standard error from ScaledVector.
                    ScratchObject(1) = FitSettings.FPT.Beta(ParamLoop) - EstimatedError * ScaledVector(ParamLoop)
                    ScratchObject(2) = FitSettings.FPT.Beta(ParamLoop) + EstimatedError * ScaledVector(ParamLoop)
                    If ScaledVector(ParamLoop) > 0 Then
                        ' The t statistic is computed only for a positive standard error, which
                        ' keeps the division defined.
                        Pvalue = FitSettings.FPT.Beta(ParamLoop) / ScaledVector(ParamLoop)
                        ' PrValue is the upper tail area of the t distribution beyond the
                        ' statistic.
                        PrValue = 1 - NormalDistribution.TCdf(Pvalue, DegreesFree)
                    End If
                End If
                ReportPrinter.WriteRow(ParamLabels(ParamLoop), 0, ValueFormatter.FormatValue(FitSettings.FPT.Beta(ParamLoop), FormatHigh), PrintMode, ValueFormatter.FormatValue(ScaledVector(ParamLoop), FormatValueB), PrintMode, ValueFormatter.FormatValue(Pvalue, FormatDiff), PrintMode, ValueFormatter.FormatValue(PrValue, FormatSpan), PrintMode, ValueFormatter.FormatValue(ScratchObject(1), FormatHigh), PrintMode, ValueFormatter.FormatValue(ScratchObject(2), FormatHigh), PrintMode, TableFormat)

            Next
            ReportPrinter.WriteBlankLine(TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)
            ' Restores RulerTypes(3), the ruler used for the statistics rows, so later output uses
            ' that layout.
            ReportPrinter.ApplyTabStops(RulerTypes(3), TableFormat)
        End Sub
    End Class
End Namespace
