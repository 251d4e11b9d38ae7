' Writes a table of predicted cumulative probabilities, with confidence bounds, for each data row
' at each requested time. After the title and two heading rows, each row's linear predictor is
' built from the coefficients B and that row's column of Matrix. Each positive time is transformed
' and standardized by the scale S, and a CDF chosen by the distribution code turns it into a
' probability. Bounds use a delta-method standard error from the gradient of that probability with
' respect to the coefficients and S, weighted by the covariance Vc and applied on the logit scale.
' All inputs come from class state and CensorSettings filled in beforehand.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder2
#Region "Variables"
#End Region
#Region "Reports"
    Private Sub WriteResults()
        ' Width grows by FontIndex for each requested time; for example, 3 times with FontIndex 2
        ' gives 4 + 6 = 10.
        ReportSettings.PageLayout.OutputWidth = 4 + (CensorSettings.NumRelTimes * FontIndex)
        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, Labels2(85))
        End With

        _reportTable.TitleRuler = Rulers(5)
        ReportPrinter.WriteTitleBlock(_reportTable)
        ReportPrinter.ApplyTabStops(Rulers(1), _reportTable)


        ' Headings are written with formatting (1, 1), and the body rows below use (0, 0).
        ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
        _reportTable.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(Labels2(85), 0, _reportTable)

        '--Output comparisons
        ReportPrinter.ApplyTabStops(Rulers(9), _reportTable)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _reportTable)

        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _variableNames(2), 0, _variableNames(1), 0, StringTable.GetString(1019260), 0, NoteText & StringTable.GetString(912713), 0, NoteText & StringTable.GetString(912713), 0, _reportTable)

        ReportPrinter.ApplyFormatting(_reportTable, 0, 0)

        ' 6.28318530717958 is 2π, so this is the 1/sqrt(2π) factor of the standard normal density
        ' used further down.
        InvSqrt2Pi = 1 / Math.Sqrt(6.28318530717958)
        ' Critical value for a two-sided interval: the quantile at half of CLAlpha, made positive
        ' so the interval width below is positive.
        Gamma = Math.Abs(NormalDistribution.ComputeNormalQuantile(CensorSettings.CLAlpha / 2))
        ' Slots 1..Nx1 receive the coefficient derivatives and slot CaseCount the scale
        ' derivative; slot 0 is not used.
        ReDim Gradient(CaseCount)

        For _pointIndex = 1 To EndRow
            ' ColorIndex works as a skip flag: 0 reports the row and 1 skips it. Only in
            ' ComputeMode 1 are rows whose prediction equals the sentinel -1.7E+308 skipped.
            If ComputeMode = 1 Then
                If Predictions(_pointIndex) = -1.7E+308 Then
                    ColorIndex = 0
                Else
                    ColorIndex = 1
                End If
            Else
                ColorIndex = 0
            End If
            If ColorIndex = 0 Then
                ' mu is the sum of B(j) * Matrix(j, row), so Matrix holds one column per data row
                ' and one row per predictor.
                LinearPredictor = 0
                For ColumnCount = 1 To CensorSettings.Nx1
                    LinearPredictor += CensorSettings.B(ColumnCount) * Matrix(ColumnCount, _pointIndex)
                Next
                For LastIndex = 1 To CensorSettings.NumRelTimes
                    ' A non-positive time or scale produces no output row at all, which also keeps
                    ' the logs and the division by S defined.
                    If CensorSettings.RelTimes(LastIndex) > 0 And CensorSettings.S > 0 Then
                        ' The code picks a time transform (natural log for 2, 4, 6, 8; base-10 log
                        ' for 1; none for 3, 5, 7) and a standardized CDF (extreme value, normal
                        ' or logistic). Delta is z = (transformed time - mu) / S; for example, a
                        ' time of e with mu 0.5, S 0.5 and code 2 gives z = 1 and about 84.1%.
                        Select Case CensorSettings.distribution
                            Case 4, 8
                                TickLength = Math.Log(CensorSettings.RelTimes(LastIndex))
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.ExtremeValueCdf(Delta)
                            Case 1
                                If CensorSettings.RelTimes(LastIndex) > 0 Then
                                    TickLength = MathHelper.CommonLog(CensorSettings.RelTimes(LastIndex))
                                Else
                                    TickLength = -99
                                End If
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.NormalCdf(Delta)
                            Case 2
                                If CensorSettings.RelTimes(LastIndex) > 0 Then
                                    TickLength = Math.Log(CensorSettings.RelTimes(LastIndex))
                                Else
                                    TickLength = -99
                                End If
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.NormalCdf(Delta)
                            Case 3
                                TickLength = CensorSettings.RelTimes(LastIndex)
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.NormalCdf(Delta)
                            Case 5
                                TickLength = CensorSettings.RelTimes(LastIndex)
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.ExtremeValueCdf(Delta)
                            Case 6
                                If CensorSettings.RelTimes(LastIndex) > 0 Then
                                    TickLength = Math.Log(CensorSettings.RelTimes(LastIndex))
                                Else
                                    TickLength = -99
                                End If
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.LogisticCdf(Delta)
                            Case 7
                                TickLength = CensorSettings.RelTimes(LastIndex)
                                Delta = (TickLength - LinearPredictor) / CensorSettings.S
                                MarginBottom = NormalDistribution.LogisticCdf(Delta)
                        End Select
                        ' Index 0 is unused. Cells 5 and 6 stay Nothing, which prints as blank
                        ' bounds, when the probability is exactly 0 or 1 or an overflow guard
                        ' below fails.
                        _rowValues = New Object(7) {}
                        _rowValues(1) = Entries(_pointIndex).Label
                        _rowValues(2) = ValueFormatter.FormatValue(Coefficients(_pointIndex), FilePath)
                        _rowValues(3) = ValueFormatter.FormatValue(CensorSettings.RelTimes(LastIndex), DataName)
                        _rowValues(4) = ValueFormatter.FormatValue(MarginBottom * 100, PercentFormat)
                        ' Bounds are computed only strictly inside (0, 1), because ErrorTerm
                        ' divides by F(1-F).
                        If MarginBottom < 1 And MarginBottom > 0 Then
                            ' Density f(z) matches the CDF chosen above. Above z = 300 the
                            ' extreme-value density has already underflowed to 0, and below z =
                            ' 150 the logistic (1+e^z)^2 stays within Double range.
                            Select Case CensorSettings.distribution
                                Case 4, 5, 8
                                    If Delta < 300 Then
                                        Density = Math.Exp(Delta - Math.Exp(Delta))
                                    Else
                                        Density = 0
                                    End If
                                Case 6, 7
                                    If Delta < 150 Then
                                        ExpZ = Math.Exp(Delta)
                                        Density = ExpZ / (1 + ExpZ) ^ 2
                                    Else
                                        Density = 0
                                    End If
                                Case 1, 2, 3
                                    Density = InvSqrt2Pi * Math.Exp(-Delta * Delta / 2)
                            End Select
                            ' By the chain rule, dF/dB_j = -x_j f / S and dF/dS = -z f / S; their
                            ' order must match the rows and columns of Vc.
                            For ColumnCount = 1 To CensorSettings.Nx1
                                Gradient(ColumnCount) = -Matrix(ColumnCount, _pointIndex) * Density / CensorSettings.S
                            Next
                            Gradient(CaseCount) = -Delta / CensorSettings.S * Density
                            ' Alpha becomes the delta-method standard error sqrt(g' Vc g); Abs
                            ' keeps Sqrt defined if the quadratic form comes out negative.
                            Alpha = 0
                            For ColumnCount = 1 To CaseCount
                                For ColIndex = 1 To CaseCount
                                    Alpha += Gradient(ColumnCount) * Gradient(ColIndex) * CensorSettings.Vc(ColumnCount, ColIndex)
                                Next
                            Next
                            Alpha = Math.Sqrt(Math.Abs(Alpha))
                            ' Logit-scale interval: w = Gamma*se/(F(1-F)), and the bounds
                            ' F/(F+(1-F)e^(±w)) stay inside (0, 1). For F 0.5, se 0.05 and Gamma
                            ' 1.96, w is 0.392, giving 40.3% in column 5 and 59.7% in column 6.
                            FailureProbability = 1 - MarginBottom
                            ErrorTerm = Gamma * Alpha / (MarginBottom * FailureProbability)
                            ' Skips a bound whose exponent would overflow Math.Exp.
                            If ErrorTerm < 300 Then
                                _rowValues(5) = ValueFormatter.FormatValue(MarginBottom / (MarginBottom + FailureProbability * Math.Exp(ErrorTerm)) * 100, PercentFormat)
                            End If
                            If -ErrorTerm < 300 Then
                                _rowValues(6) = ValueFormatter.FormatValue(MarginBottom / (MarginBottom + FailureProbability * Math.Exp(-ErrorTerm)) * 100, PercentFormat)
                            End If
                        End If
                        ' One line per data row and time: label, coefficient, time, then
                        ' probability, lower and upper bound as percentages.
                        ReportPrinter.WriteRow(_rowValues(1), ColumnWidth, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _reportTable)
                    End If
                Next
            End If
        Next
        ' A blank line ends the table.
        ReportPrinter.WriteBlankLine(_reportTable)
    End Sub
#End Region
End Class
End Namespace
