' Writes three pages of the curve-fit report, each to ReportPrinter through the shared
' TableFormat: an analysis-of-variance summary of the fit, a table of each wave's coefficients and
' derived amplitude and phase, and the parameter covariance matrix. Each page sets
' ReportSettings.PageLayout.OutputWidth, chooses a ruler, writes a bold title, and returns
' formatting to plain before its data rows. Counts and sums of squares come from FitSettings.FPT.
' Wave coefficients are read from FitSettings.FPT.Beta in the order given by FitSettings.T.
' ParamLoop is a class member, and the wave table resets it before use.
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter

#Region " Variable Declarations "

#End Region

    Private Sub WriteResidualSummary()

        'table

        'Degrees_of_freedom
        If (FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms) > 0 Then
            ReportSettings.PageLayout.OutputWidth = 15
            TableFormat.TitleRuler = RulerTypes(1)
            ReportPrinter.WriteTitleBlock(TableFormat)

            ' Sets the tab stops for the label column and the degrees-of-freedom, sum-of-squares
            ' and mean-square columns. The header rows follow in bold.
            ReportPrinter.SetRulerSixTabStops(RulerTypes(3), 7, 0.5, 2.3, 3.7, 5, 5.5, 6.6, 7.7, 0, 1, 1, 1, 1, 1, 1)
            ReportPrinter.ApplyTabStops(RulerTypes(3), TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
            TableFormat.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(718396), 0, TableFormat)

            ReportPrinter.WriteCells(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(894883), 0, StringTable.GetString(1073951), 0, TableFormat)
            ReportPrinter.WriteCells(StringTable.GetString(556896), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, TableFormat)
            ReportPrinter.ApplyFormatting(TableFormat, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(387269), 0, 1, PrintMode, ValueFormatter.FormatValue(SsRegression, SsFormat), PrintMode, ValueFormatter.FormatValue(SsRegression, MeanFormat), PrintMode, TableFormat)

            ' This row's sum of squares is TotalSsResid minus the error SS, and its mean square
            ' divides that by NumParms degrees of freedom.
            ReportPrinter.WriteCells(StringTable.GetString(584088), 0, FitSettings.FPT.NumParms, PrintMode, ValueFormatter.FormatValue(TotalSsResid - FitSettings.FPT.SSError, SsFormat), PrintMode, ValueFormatter.FormatValue((TotalSsResid - FitSettings.FPT.SSError) / FitSettings.FPT.NumParms, MeanFormat), PrintMode, TableFormat)

            ' The remainder row is written only when there is more than one parameter, so its mean
            ' square never divides by zero.
            If (FitSettings.FPT.NumParms - 1) > 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(812448), 0, FitSettings.FPT.NumParms - 1, PrintMode, ValueFormatter.FormatValue(SsResidualRem, SsFormat), PrintMode, ValueFormatter.FormatValue(SsResidualRem / (FitSettings.FPT.NumParms - 1), MeanFormat), PrintMode, TableFormat)
            End If

            If (FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms) > 0 Then
                ' Mean square error is SSError over (N − P). With SSError 34 and 17 degrees of
                ' freedom the mean is 2.
                ReportPrinter.WriteCells(StringTable.GetString(340974), 0, (FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms), PrintMode, ValueFormatter.FormatValue(FitSettings.FPT.SSError, SsFormat), PrintMode, ValueFormatter.FormatValue(FitSettings.FPT.SSError / (FitSettings.FPT.NumNmObs - FitSettings.FPT.NumParms), MeanFormat), PrintMode, TableFormat)
            End If

            ' The total rows show a sum of squares but no mean square, so they pass one value cell
            ' fewer.
            ReportPrinter.WriteCells(StringTable.GetString(799498), 0, (FitSettings.FPT.NumNmObs - 1), PrintMode, ValueFormatter.FormatValue(FitSettings.FPT.CtotalSS, SsFormat), PrintMode, TableFormat)
            ReportPrinter.WriteCells(StringTable.GetString(553682), 0, FitSettings.FPT.NumNmObs, PrintMode, ValueFormatter.FormatValue(TotalSsResid, SsFormat), PrintMode, TableFormat)

            ReportPrinter.WriteBlankLine(TableFormat)
            ReportPrinter.WriteBlankLine(TableFormat)
        End If

    End Sub

    Private Sub WriteWaveTable()

        'table
        ReportSettings.PageLayout.OutputWidth = (12 + FitSettings.FPT.NumParms)
        TableFormat.TitleRuler = RulerTypes(1)
        ReportPrinter.WriteTitleBlock(TableFormat)

        ReportPrinter.ApplyTabStops(RulerTypes(1), TableFormat)

        Dim upperLabel, lowerLabel As String
        Dim waveIndex As Integer
        Dim wave, amplitude, coefB, frequency, phase, coefA As Double

        ReportPrinter.ApplyFormatting(TableFormat, 1, 1)
        TableFormat.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1073966), 0, TableFormat)
        ReportPrinter.ApplyFormatting(TableFormat, 0, 0)

        ReportPrinter.AddSectionEntry(144, 4, SectionRowCount, SectionList)

        ' The title line holds the selected column's name with surrounding spaces trimmed.
        TitleLines(0) = ReportSettings.Columns(SelectedIndex)

        TitleLines(0) = Trim(TitleLines(0))

        ReportPrinter.SetRulerSixTabStops(RulerTypes(7), 7, 0.5, 2.7, 3.8, 4.9, 6, 7.1, 7.7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(RulerTypes(7), TableFormat)
        ReportPrinter.ApplyFormatting(TableFormat, 1, 1)

        ' The confidence level is 100·(1 − Alpha). For example, Alpha 0.05 formats as 95.
        lowerLabel = StringTable.GetString(416393) & ValueFormatter.FormatValue(100.0 * (1.0 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)
        upperLabel = StringTable.GetString(416322) & ValueFormatter.FormatValue(100.0 * (1.0 - FitSettings.FPT.Alpha), PctFormat) & StringTable.GetString(29085)

        ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(892831), 0, StringTable.GetString(892831), 0, StringTable.GetString(553478), 0, StringTable.GetString(1074017), 0, StringTable.GetString(1074040), 0, TableFormat)
        ReportPrinter.WriteRow(StringTable.GetString(1074063), 0, StringTable.GetString(892831), 0, StringTable.GetString(892831), 0, StringTable.GetString(553478), 0, StringTable.GetString(1074076), 0, StringTable.GetString(1074076), 0, TableFormat)
        ReportPrinter.WriteRow(StringTable.GetString(939282), 0, StringTable.GetString(569377), 0, StringTable.GetString(1074099), 0, StringTable.GetString(1074118), 0, StringTable.GetString(821983), 0, StringTable.GetString(821983), 0, TableFormat)
        ReportPrinter.ApplyFormatting(TableFormat, 0, 0)

        ' Beta coefficients for the waves start after the leading terms. They start at index 2
        ' without a trend and at index 3 with one.
        If FitSettings.T.Trend = 0 Then
            ParamLoop = 2
        Else
            ParamLoop = 3
        End If

        For waveIndex = 1 To FitSettings.T.NumWaves
            wave = FitSettings.T.Wave(waveIndex)
            ' A zero wave is skipped without advancing ParamLoop, so it uses no Beta entries. The
            ' next wave reads the pair that would otherwise have been its own.
            If wave <> 0 Then
                ' Frequency is 2π divided by the wave value. For example, a wave of 12 gives about
                ' 0.5236.
                frequency = 6.28318530717958 / FitSettings.T.Wave(waveIndex)
                coefA = FitSettings.FPT.Beta(ParamLoop)
                ParamLoop += 1
                coefB = FitSettings.FPT.Beta(ParamLoop)
                ParamLoop += 1

                ' Amplitude and phase merge the two coefficients into one sinusoid. With coefA 3
                ' and coefB 4, amplitude is 5 and phase is Atan2(−3, 4) ≈ −0.6435 radians. Atan2
                ' keeps phase within (−π, π].
                amplitude = Math.Sqrt(coefA * coefA + coefB * coefB)
                phase = Math.Atan2(-coefA, coefB)
                ReportPrinter.WriteRow(ValueFormatter.FormatValue(wave, WaveLabel), PrintMode, ValueFormatter.FormatValue(frequency, PhaseLabel), PrintMode, ValueFormatter.FormatValue(amplitude, FormatHigh), PrintMode, ValueFormatter.FormatValue(phase, FormatHigh), PrintMode, ValueFormatter.FormatValue(coefA, FormatHigh), PrintMode, ValueFormatter.FormatValue(coefB, FormatHigh), PrintMode, TableFormat)

            End If
        Next waveIndex
        ReportPrinter.WriteBlankLine(TableFormat)
        ReportPrinter.WriteBlankLine(TableFormat)

    End Sub

    Private Sub WriteMatrixPage()

        'table
        If ColsA = 0 Then Exit Sub
        ReportPrinter.AddSectionEntry(156, 14, SectionRowCount, SectionList)

        'Print covariants
        ReportSettings.PageLayout.OutputWidth = 4 + FitSettings.FPT.NumParms
        ' Resets MatrixPrintMode before the fields below are set, so no settings carry over from
        ' an earlier matrix print.
        MatrixPrinter.ResetPrintType(MatrixPrintMode)
        MatrixPrintMode.Page = TableFormat.Ptt
        MatrixPrintMode.SectionTitle = StringTable.GetString(1074129)
        MatrixPrintMode.Dbl = PrintMode

        ' All six columns of a block share one cell format, matching the MaxColumns limit of 6 set
        ' below.
        For LoopIndex = 1 To 6
            MatrixPrintMode.ColFormat(LoopIndex) = StringTable.GetString(892355)
        Next LoopIndex

        MatrixPrintMode.NumHeaders = 1
        MatrixPrintMode.BoldHeaders = True
        MatrixPrintMode.UnderlineHeaders = True
        MatrixPrintMode.MatFormat = 1
        ' The matrix is square, NumParms by NumParms. The matrix printer may split it into blocks
        ' of six columns, with rows limited to the page limit.
        MatrixPrintMode.NumRows = FitSettings.FPT.NumParms
        MatrixPrintMode.NumColumns = FitSettings.FPT.NumParms
        MatrixPrintMode.MaxRows = ReportSettings.PageLayout.PageLimit
        MatrixPrintMode.MaxColumns = 6
        MatrixPrintMode.LabelRuler = RulerTypes(5)
        MatrixPrintMode.DataRuler = RulerTypes(6)

        ' ParamLabels is passed for the headers and for both label arguments, so rows and columns
        ' are labelled by the same parameter names.
        MatrixPrinter.PrintMatrix(0, MatrixPrintMode, CovarianceMatrix, ParamLabels, ParamLabels, ParamLabels, TableFormat)

        ReportPrinter.WriteBlankLine(TableFormat)
    End Sub

End Class
End Namespace
