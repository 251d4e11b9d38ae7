' Writes a curve-fit report through ReportPrinter in three parts: a table with one row per
' observation, a parameter heading block, and one summary row per call. WriteHeader walks every
' observation. It calls ProcessObservation before each row and reprints the title and column
' headings whenever SampleCount is zero, which happens at the start and again after a page reaches
' PageLimit. WriteParameters and WriteSummary act only when VerboseLevel is 1. WriteSummary's
' seven cells line up under the seven headings that WriteParameters writes.
Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter2

        Private Sub WriteHeader()
            ' A zero page width skips the whole table, including the section entry.
            If (PageWidth = 0) Then Return
            ReportPrinter.AddSectionEntry(144, 15,
                                          SectionTotal, Sections)
            SectionCount = 0
            Report.FirstSectionTitle = 1
            For ColumnPrint = 1 To FitType.FPT.NumObs
                ' SampleCount is a flag: zero means headings must print before the next row. It is
                ' set to 1 at once so they print only once per page.
                If SampleCount = 0 Then
                    SampleCount = 1
                    ' Output width grows with the observation count, e.g. 12 + 30 = 42 for 30
                    ' observations.
                    PageLayout.OutputWidth = 12 + FitType.FPT.NumObs
                    ReportPrinter.WriteBlankLine(Report)
                    Report.TitleRuler = Rulers(1)
                    ReportPrinter.WriteTitleBlock(Report)
                    ReportPrinter.ApplyTabStops(Rulers(1), Report)
                    ReportPrinter.ApplyFormatting(Report, 1, 1)
                    ReportPrinter.WriteSectionTitle(Messages(15), 0, Report)
                    ReportPrinter.WriteBlankLine(Report)
                    ReportPrinter.ApplyFormatting(Report, 0, 0)
                    ReportPrinter.ApplyTabStops(Rulers(2), Report)
                    ReportPrinter.ApplyFormatting(Report, 1, 1)
                    ' Confidence level as a percentage: an Alpha of 0.05 gives 100 × 0.95 = 95
                    ' before formatting. The text is appended to two column headings.
                    TitleText = Format(100.0# * (1.0# - FitType.FPT.Alpha), StringTable.GetString(896481)) + StringTable.GetString(29085)
                    ReportPrinter.WriteRow(Messages(27), 0, "", 0, "", 0, Messages(26), 0, (Messages(29) + StringTable.GetString(50054) + TitleText), 0, (Messages(35) + StringTable.GetString(50054) + TitleText), 0, Report)
                    ReportPrinter.WriteRow(Messages(28), 0, Columns(ParamLow), 0, Columns(LabelIndex), 0, Messages(34), 0, Messages(34), 0, Messages(34), 0, Messages(33), 0, Report)
                    ReportPrinter.ApplyFormatting(Report, 0, 0)
                End If
                ' Runs before the row is written, so the row shows Alpha2, InitialDamping,
                ' ErrorTerm and Weight as that call leaves them.
                ProcessObservation()
                ReportPrinter.WriteRow(ColumnPrint, 0, BetaCopy(ColumnPrint), FormatMode, Offsets(ColumnPrint), FormatMode, Alpha2, FormatMode, InitialDamping, FormatMode, ErrorTerm, FormatMode, Weight, FormatMode, Report)
                ' Reaching PageLimit clears the flag, so the next observation starts with a fresh
                ' title and headings.
                If PageLayout.CurrentPage >= PageLayout.PageLimit Then
                    SampleCount = 0
                End If
            Next
            ReportPrinter.WriteBlankLine(Report)
        End Sub

        Private Sub WriteParameters()
            Dim labels() As String
            If VerboseLevel <> 1 Then Return
            PageLayout.OutputWidth = 20
            ProgressReporter.DoEvents()
            Report.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(Report)
            ReportPrinter.ApplyTabStops(Rulers(1), Report)
            ReportPrinter.ApplyFormatting(Report, 1, 1)
            ReportPrinter.WriteSectionTitle(Messages(13), 0, Report)
            ReportPrinter.WriteBlankLine(Report)
            ' Only indexes 1 to 4 are used. Slots beyond NumParms stay Nothing, so with two
            ' parameters the last two label cells get no text.
            ReDim labels(4)
            For StepIndex = 1 To 4
                If StepIndex <= FitType.FPT.NumParms Then
                    labels(StepIndex) = RowLabels(StepIndex)
                End If
            Next
            ReportPrinter.ApplyTabStops(Rulers(4), Report)
            ReportPrinter.WriteCells(StringTable.GetString(908445), 0, Messages(30), 0, "", 0, Report)
            ReportPrinter.WriteRow(Messages(28), 0, Messages(32), 0, Messages(32), 0, labels(1), 0, labels(2), 0, labels(3), 0, labels(4), 0, Report)
            ReportPrinter.ApplyFormatting(Report, 0, 0)
            ReportPrinter.AddSectionEntry(144, 13, SectionTotal, Sections)
        End Sub

        Private Sub WriteSummary()
            ' Only the first four parameters are reported. Missing ones stay 0.
            Dim betaValues(4) As Double
            If VerboseLevel <> 1 Then Return
            For ParamIndex = 1 To FitType.FPT.NumParms
                If ParamIndex <= 4 Then
                    betaValues(ParamIndex) = FitType.FPT.Beta(ParamIndex)
                End If
            Next
            ReportPrinter.WriteRow(IterationNumber, FormatMode,
                                   FitType.FPT.SumSquares, FormatMode,
                                   DampingFactor, FormatMode,
                                   betaValues(1), FormatMode,
                                   betaValues(2), FormatMode,
                                   betaValues(3), FormatMode,
                                   betaValues(4), FormatMode,
                                   Report)
        End Sub

    End Class
End Namespace
