Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter2

        ''' <summary>The rulers the report's tables use (slots 1 to 10).</summary>
        Private Sub InitRulers()
            ReportPrinter.SetStandardRulers(Rulers, 10)
        End Sub

        ''' <summary>
        ''' The estimates of the fit with their standard errors (JacobianRow, from
        ''' ComputeStatisticsFromMatrix), t values, probabilities and limits, under the headings
        ''' the curve fit's parameter table uses.
        ''' </summary>
        Private Sub WriteReport()
            ' Residual degrees of freedom are the counted observations minus the parameters, so 10
            ' rows and 3 parameters give 7. At zero or below, every t value and probability stays
            ' missing.
            Dim degreesFree As Double = FitType.FPT.NumNmObs - FitType.FPT.NumParms
            ' The two-sided quantile is taken at Alpha/2, and Math.Abs keeps the multiplier
            ' positive whichever tail TQuantile returns. Alpha 0.05 gives the 0.025 point. Without
            ' degrees of freedom the multiplier is 0, so each limit equals its estimate.
            Dim multiplier As Double = If(degreesFree > 0, Math.Abs(NormalDistribution.TQuantile(FitType.FPT.Alpha / 2, degreesFree)), 0)
            ' The confidence level is 100 * (1 - Alpha), so Alpha 0.05 gives 95. It is appended to
            ' both limit headings.
            Dim level As String = ValueFormatter.FormatValue(100 * (1 - FitType.FPT.Alpha), StringTable.GetString(896481)) & StringTable.GetString(29085)
            Dim t, probability As Double
            ReportSettings.PageLayout.OutputWidth = 12 + FitType.FPT.NumParms
            ' Rulers(1), Rulers(2), Rulers(5) and Rulers(6) are read here and in
            ' WriteMatrixSection, so InitRulers must run before either method.
            Report.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(Report)
            ReportPrinter.ApplyTabStops(Rulers(1), Report)
            ReportPrinter.ApplyFormatting(Report, 1, 1)
            Report.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865809), 0, Report)
            ReportPrinter.WriteBlankLine(Report)
            ReportPrinter.AddSectionEntry(144, 4, SectionTotal, Sections)
            ReportPrinter.ApplyTabStops(Rulers(2), Report)
            ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(899368), 0, StringTable.GetString(553478), 0, StringTable.GetString(416322) & level, 0, StringTable.GetString(416393) & level, 0, Report)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(1073888), 0, StringTable.GetString(892861), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, Report)
            ReportPrinter.ApplyFormatting(Report, 0, 0)
            For ParamIndex = 1 To FitType.FPT.NumParms
                t = -1.7E+308
                probability = -1.7E+308
                ' A row gets a t value only when there are degrees of freedom and a positive
                ' standard error. Otherwise -1.7E+308 marks t and probability as missing, as
                ' elsewhere in the fit.
                If degreesFree > 0 AndAlso JacobianRow(ParamIndex) > 0 Then
                    t = FitType.FPT.Beta(ParamIndex) / JacobianRow(ParamIndex)
                    ' The probability is two-sided: 2 * (1 - TCdf(|t|)). A |t| whose TCdf is 0.975
                    ' gives 0.05.
                    probability = 2 * (1 - NormalDistribution.TCdf(Math.Abs(t), degreesFree))
                End If
                ' The limits are estimate ± multiplier * standard error. Beta 2, standard error
                ' 0.5 and multiplier 2 give 1 to 3.
                ReportPrinter.WriteRow(RowLabels(ParamIndex), 0, FitType.FPT.Beta(ParamIndex), FormatMode, JacobianRow(ParamIndex), FormatMode,
                    t, FormatMode, probability, FormatMode, FitType.FPT.Beta(ParamIndex) - multiplier * JacobianRow(ParamIndex), FormatMode,
                    FitType.FPT.Beta(ParamIndex) + multiplier * JacobianRow(ParamIndex), FormatMode, Report)
            Next ParamIndex
            ' The closing line reports the row count and SSError that the last EvaluateFit left.
            ReportPrinter.WriteCells(StringTable.GetString(867857), 0, FitType.FPT.NumNmObs, 0, StringTable.GetString(340974), 0, FitType.FPT.SSError, FormatMode, Report)
            ReportPrinter.WriteBlankLine(Report)
        End Sub

        ''' <summary>The correlations of the estimates, labelled by the parameters, as the curve fit prints its matrix page.</summary>
        Private Sub WriteMatrixSection()
            ReportPrinter.AddSectionEntry(156, 14, SectionTotal, Sections)
            ReportSettings.PageLayout.OutputWidth = 4 + FitType.FPT.NumParms
            MatrixPrinter.ResetPrintType(MatrixPrint)
            MatrixPrint.Page = Report.Ptt
            MatrixPrint.SectionTitle = StringTable.GetString(1074129)
            MatrixPrint.Dbl = FormatMode
            ' Six column formats are set to match MaxColumns = 6 below.
            For ParamIndex = 1 To 6
                MatrixPrint.ColFormat(ParamIndex) = StringTable.GetString(892355)
            Next ParamIndex
            MatrixPrint.NumHeaders = 1
            MatrixPrint.BoldHeaders = True
            MatrixPrint.UnderlineHeaders = True
            MatrixPrint.MatFormat = 1
            MatrixPrint.NumRows = FitType.FPT.NumParms
            MatrixPrint.NumColumns = FitType.FPT.NumParms
            MatrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            MatrixPrint.MaxColumns = 6
            MatrixPrint.LabelRuler = Rulers(5)
            MatrixPrint.DataRuler = Rulers(6)
            ' The matrix is printed square, NumParms by NumParms, and RowLabels labels both the
            ' rows and the columns.
            MatrixPrinter.PrintMatrix(0, MatrixPrint, DesignMatrix, RowLabels, RowLabels, RowLabels, Report)
            ReportPrinter.WriteBlankLine(Report)
        End Sub

    End Class
End Namespace
