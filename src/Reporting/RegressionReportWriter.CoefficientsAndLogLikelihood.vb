' Writes two report sections through ReportPrinter into the class-level Document: a per-term table
' of estimates with standard error, test statistic, p-value and two bounds, and a log-likelihood
' summary with degrees of freedom, deviance, AIC and a deviance ratio. Each method sets
' PageLayout.OutputWidth, resets RowsOnPage, adds a section entry, writes a title block and
' headers, then writes rows from RowValues. Each ends with WriteSectionBreaks. Both share the
' class-level RowValues, RowsOnPage, _rulers, ColumnGap and NumberFormats, so a call must finish
' before the other reuses them.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReportWriter

        Private Sub WriteCoefficientTable(ByRef Sys As FENBEFEN.NBRegSumType, ByRef SM As FENBEFEN.NBSubModelType)
            '****************************************************************************************
            'Purpose: Sub Model Statistics Output Routine
            '****************************************************************************************
            Dim StatRule As ReportTypes.RulerType
            Dim TP, T0, P2, MSE As Double
            Dim I As Integer

            ' The width grows with the number of active terms, e.g. 3 active terms give an
            ' OutputWidth of 10.
            ReportSettings.PageLayout.OutputWidth = 7 + SM.NumActiveXs
            RowsOnPage = 0

            ReportPrinter.AddSectionEntry(4, 4, SectionIndex, Sections)
            Document.FirstSectionTitle = 1

            ' The bound is inclusive, so NumActiveXs + 1 rows are written. Row 0 takes a fixed
            ' label and rows 1 and up take labels from df through IXD.
            For I = 0 To SM.NumActiveXs
                ' RowsOnPage is 0 on the first pass and after each page break below, so the title
                ' block and column headers repeat at the top of every page.
                If RowsOnPage = 0 Then
                    Document.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Document)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Document)

                    ReportPrinter.ApplyFormatting(Document, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(584027), 0, Document)
                    ReportPrinter.WriteBlankLine(Document)

                    ' Both arrays have nine entries, and BuildRulerFromSpacing combines them with
                    ' ColumnGap into StatRule, the tab stops the three header rows and the data
                    ' rows below use.
                    Dim FAC As Integer() = {0, 1, 1, 1, 1, 1, 1, 1, 1}
                    Dim PROB1 As Double() = {0.0, 0.5, 2.1, 1.2, 0.8, 0.8, 1.1, 1.1, 0.4}
                    ReportPrinter.BuildRulerFromSpacing(StatRule, ColumnGap, PROB1, FAC)
                    ReportPrinter.ApplyTabStops(StatRule, Document)

                    ' The last two header cells embed Sys.CcStr between the same pair of strings.
                    ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, StringTable.GetString(894855), 0, StringTable.GetString(1073107), 0, StringTable.GetString(416322) & Sys.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Sys.CcStr & StringTable.GetString(29085), 0, Document)
                    ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, StringTable.GetString(188752), 0, StringTable.GetString(1073122), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Document)
                    ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, StringTable.GetString(951511), 0, StringTable.GetString(951528), 0, StringTable.GetString(817308), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Document)

                    ReportPrinter.ApplyFormatting(Document, 0, 0)
                End If

                RowsOnPage += 1

                'Initalize Output Vector
                'Values are set in IF statements below
                ReDim RowValues(7)

                Select Case I
                    Case 0
                        RowValues(1) = StringTable.GetString(576102)
                    Case Else
                        RowValues(1) = Sys.Model.df(SM.IXD(I)).Label
                End Select

                RowValues(2) = ValueFormatter.FormatValue(SM.Beta(I), NumberFormats(1))
                If Sys.Model.Intercept = 1 Then
                    ' MSE holds the square root of the Hessian-inverse diagonal. A negative
                    ' diagonal gives -1.7E+308, which then fails the MSE > 0 test below.
                    MSE = SM.HessInv(I, I)
                    'Check MSE
                    If MSE >= 0 Then
                        MSE = Math.Sqrt(MSE)
                    Else
                        MSE = -1.7E+308
                    End If
                    ' With AlphaDispFlag = 1, row 0 is forced down the -1.7E+308 path even when
                    ' its diagonal is valid.
                    If Sys.AlphaDispFlag = 1 And I = 0 Then
                        MSE = -1.7E+308
                    End If
                    RowValues(3) = ValueFormatter.FormatValue(MSE, NumberFormats(4))
                    'Check MSE
                    If MSE > 0 Then
                        ' Example: Beta 0.5 and MSE 0.25 give T0 = 2 and TP = 4, and P2 is one
                        ' minus ChiSquareCdf(4, 1). The bounds are 0.5 minus and plus ZAlpha times
                        ' 0.25.
                        T0 = SM.Beta(I) / MSE
                        TP = T0 * T0

                        P2 = 1 - NormalDistribution.ChiSquareCdf(TP, 1)
                        RowValues(6) = ValueFormatter.FormatValue(SM.Beta(I) - Sys.ZAlpha * MSE, NumberFormats(1))
                        RowValues(7) = ValueFormatter.FormatValue(SM.Beta(I) + Sys.ZAlpha * MSE, NumberFormats(1))
                    Else
                        T0 = -1.7E+308
                        P2 = -1.7E+308
                        ' These two cells get the raw number rather than a formatted string.
                        RowValues(6) = -1.7E+308
                        RowValues(7) = -1.7E+308
                    End If
                    RowValues(4) = ValueFormatter.FormatValue(T0, NumberFormats(3))
                    RowValues(5) = ValueFormatter.FormatValue(P2, NumberFormats(5))
                End If

                ' A label longer than SkipChars goes on its own line, and the values follow on the
                ' next line with an empty first cell. Shorter labels share the values' line.
                If Len(RowValues(1)) > Sys.SkipChars Then
                    ReportPrinter.WriteCells(RowValues(1), 0, Document)
                    ReportPrinter.WriteRow("", 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, RowValues(7), ColumnGap, Document)
                Else
                    ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), ColumnGap, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, RowValues(7), ColumnGap, Document)
                End If

                ' The page closes when it reaches PageLimit rows or after the last term. With no
                ' intercept, an extra line is written before each break, not only the final one.
                If RowsOnPage = ReportSettings.PageLayout.PageLimit Or I = SM.NumActiveXs Then
                    RowsOnPage = 0
                    If Sys.Model.Intercept = 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(1073137), 0, Document)
                    End If
                    ReportPrinter.WriteSectionBreaks(Document)
                End If

            Next I

        End Sub

        Private Sub WriteLogLikelihoodSummary(ByRef Sys As FENBEFEN.NBRegSumType, ByRef SM As FENBEFEN.NBSubModelType)
            '****************************************************************************************
            'Purpose: Log Likelihood Summary Output Routine
            '****************************************************************************************
            Dim ChiSq As Double
            Dim ChiSq0 As Double
            Dim RSq As Double
            Dim RSqAdj As Double
            Dim RSqDev As Double
            Dim McRSq As Double

            ' The summary uses a fixed width of 14, whatever the number of terms.
            ReportSettings.PageLayout.OutputWidth = 14
            RowsOnPage = 0

            ReportPrinter.AddSectionEntry(3, 3, SectionIndex, Sections)
            Document.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(Document)
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyTabStops(_rulers(1), Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            Document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(601858), 0, Document)
            ReportPrinter.WriteBlankLine(Document)

            ' The rows below use _rulers(4), while the title used _rulers(1).
            ReportPrinter.ApplyTabStops(_rulers(4), Document)
            ReportPrinter.WriteRow("", 0, StringTable.GetString(584088), 0, StringTable.GetString(340974), 0, StringTable.GetString(843027), 0, "", 0, "", 0, StringTable.GetString(824216), 0, Document)
            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(797856), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950567), 0, StringTable.GetString(1073094), 0, StringTable.GetString(650404), 0, Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)

            ChiSq = 2 * (Sys.LogLikeMax - Sys.LogLike0)
            ChiSq0 = 2 * (Sys.LogLikeMax - Sys.LogLike)
            RSq = 0
            RSqAdj = 0
            McRSq = 1
            ' The ratio is formed only when the denominator is positive and an intercept is
            ' present. Example: LogLike0 -120, LogLike -100 and LogLikeMax -80 give 20 / 40 = 0.5.
            If SM.LogLikeMax - SM.LogLike0 > 0 And Sys.Model.Intercept = 1 Then
                RSqDev = (SM.LogLike - SM.LogLike0) / (SM.LogLikeMax - SM.LogLike0)
            Else
                RSqDev = -1.7E+308
            End If

            ' The ReDim clears all cells, so any the Select leaves unset print empty. Only indices
            ' 1 to 8 are used.
            ReDim RowValues(20)

            Select Case Sys.Model.Intercept
                Case 0

                    ' Residual degrees of freedom are SumWeights minus the active term count, e.g.
                    ' 100 - 3 = 97.
                    RowValues(1) = SM.NumActiveXs
                    RowValues(2) = Sys.SumWeights - SM.NumActiveXs
                    RowValues(3) = ValueFormatter.FormatValue(Sys.LogLike, NumberFormats(6))
                Case 1
                    ' With an intercept, a baseline line is written first, using 1 and SumWeights
                    ' - 1 degrees of freedom and SM.LogLike0.
                    ReportPrinter.WriteCells(StringTable.GetString(387269), 0, 1, ColumnGap, Sys.SumWeights - 1, 0, ValueFormatter.FormatValue(SM.LogLike0, NumberFormats(6)), ColumnGap, Document)
                    RowValues(1) = SM.NumActiveXs
                    RowValues(2) = Sys.SumWeights - SM.NumActiveXs
                    RowValues(3) = ValueFormatter.FormatValue(Sys.LogLike, NumberFormats(6))
                    RowValues(4) = ValueFormatter.FormatValue(SM.Deviance, NumberFormats(10))
                    RowValues(5) = ValueFormatter.FormatValue(SM.AIC1, NumberFormats(11))
                    RowValues(6) = ValueFormatter.FormatValue(RSqDev, NumberFormats(13))
                    RowValues(7) = Sys.SumWeights
                    RowValues(8) = ValueFormatter.FormatValue(SM.LogLikeMax, NumberFormats(6))
            End Select

            ' For an Intercept value other than 0 or 1, both rows print with empty value cells.
            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, RowValues(1), ColumnGap, RowValues(2), 0, RowValues(3), ColumnGap, RowValues(4), ColumnGap, RowValues(5), ColumnGap, RowValues(6), ColumnGap, Document)
            ' The second row carries SumWeights and SM.LogLikeMax under the first and third value
            ' columns, with blanks elsewhere.
            ReportPrinter.WriteRow(StringTable.GetString(81903), 0, RowValues(7), ColumnGap, " ", 0, RowValues(8), ColumnGap, " ", ColumnGap, " ", ColumnGap, " ", ColumnGap, Document)

            ReportPrinter.WriteSectionBreaks(Document)

        End Sub
    End Class
End Namespace
