' Writes a coefficient table for a fitted model into _reportTable: a title block, two header rows,
' then one row per coefficient holding the estimate, standard error, ratio, p-value and confidence
' bounds. All numbers are read from CensorSettings, and output goes through ReportPrinter.
' CensorSettings.distribution decides whether one or two extra parameter rows follow, with bounds
' taken on the log scale. The class fields XOffset, YScale, XMin and YMin hold working values, and
' the distribution 8 row reads XMin and YMin left by the row before it. Fit statistics and the
' iteration count close the table.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder2

    Private Sub BuildReport()

        ' The output width is set before any text is written.
        ReportSettings.PageLayout.OutputWidth = 6
        Call NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(2))
        _reportTable.TitleRuler = Rulers(5)
        Call ReportPrinter.WriteTitleBlock(_reportTable)
        Call ReportPrinter.ApplyTabStops(Rulers(1), _reportTable)
        ' This call and the ApplyFormatting(_reportTable, 0, 0) call after the header rows enclose
        ' the section title and the two header rows. The coefficient rows are written after the
        ' second call.
        Call ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
        _reportTable.FirstSectionTitle = 1
        Call ReportPrinter.WriteSectionTitle(Labels2(2), 0, _reportTable)
        Call ReportPrinter.ApplyTabStops(Rulers(2), _reportTable)
        Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(128886), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _reportTable)
        ' The second header line adds NoteText in front of the text of the last two columns.
        Call ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(340974), 0, StringTable.GetString(188752), 0, StringTable.GetString(799963), 0, NoteText & StringTable.GetString(912713), 0, NoteText & StringTable.GetString(912713), 0, _reportTable)
        Call ReportPrinter.ApplyFormatting(_reportTable, 0, 0)

        ' Gamma is the two-sided normal critical value. For CLAlpha = 0.05 the quantile at 0.025
        ' is about -1.96, and Math.Abs turns it into 1.96.
        Gamma = Math.Abs(NormalDistribution.ComputeNormalQuantile(CensorSettings.CLAlpha / 2.0#))

        ' Each coefficient 1..Nx1 gets one row. Row 1 takes a fixed label, and later rows take
        ' their names from _variableNames.
        For LastIndex = 1 To CensorSettings.Nx1
            ' ReDim without Preserve clears every cell for each row. A cell that is not computed
            ' therefore prints empty instead of showing the previous row's value.
            ReDim _rowValues(7)
            If LastIndex = 1 Then
                _rowValues(1) = StringTable.GetString(387269)
            Else
                _rowValues(1) = _variableNames(LastIndex)
            End If
            XOffset = CensorSettings.B(LastIndex)
            ' The standard error is the square root of the diagonal of Vc. Math.Abs keeps a
            ' slightly negative variance from making Sqrt return NaN.
            YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(LastIndex, LastIndex)))
            _rowValues(2) = XOffset
            _rowValues(3) = YScale

            ' A zero standard error leaves the ratio, p-value and bounds blank. This also avoids
            ' dividing by zero.
            If YScale > 0.0# Then
                XScale = XOffset / YScale
                _rowValues(4) = ValueFormatter.FormatValue(XScale, StringTable.GetString(894553))
                ' Two-sided p-value. Example: B = 2 and SE = 0.5 give z = 4, and the bounds 2 ±
                ' 1.96·0.5 run from 1.02 to 2.98.
                _rowValues(5) = ValueFormatter.FormatValue(2.0# * (1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale))), StringTable.GetString(892374))
                _rowValues(6) = XOffset - Gamma * YScale
                _rowValues(7) = XOffset + Gamma * YScale
            End If

            Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)
        Next LastIndex

        ' Distribution values not listed here add no extra parameter row.
        Select Case CensorSettings.distribution
            Case 5, 8
                ReDim _rowValues(7)
                _rowValues(1) = StringTable.GetString(1172369)
                XOffset = CensorSettings.S
                ' The extra parameter's variance sits at Vc(CaseCount, CaseCount).
                YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(CaseCount, CaseCount)))
                _rowValues(2) = XOffset
                _rowValues(3) = YScale
                If YScale > 0.0# Then
                    XScale = XOffset / YScale
                    _rowValues(4) = ValueFormatter.FormatValue(XScale, StringTable.GetString(894553))
                    ' This p-value is one-sided, 1 - Φ(|z|), and is not doubled as it is for the
                    ' coefficients.
                    _rowValues(5) = ValueFormatter.FormatValue(1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale)), StringTable.GetString(892374))
                    If XOffset > 0.0# Then
                        ' The interval is formed on the log scale, S·exp(∓Gamma·SE/S), so it stays
                        ' positive and is not symmetric around S. The lower bound needs no guard,
                        ' because its exponent is negative when S > 0.
                        YMax = XOffset * Math.Exp(-Gamma * YScale / XOffset)
                        _rowValues(6) = YMax
                        YMin = YMax
                        ' The upper bound is computed only when the exponent is below 300, which
                        ' keeps Exp from overflowing. When it is skipped, XMax is 0 and column 7
                        ' stays blank.
                        If Gamma * YScale / XOffset < 300.0# Then
                            XMax = XOffset * Math.Exp(Gamma * YScale / XOffset)
                            _rowValues(7) = XMax
                        Else
                            XMax = 0.0#
                        End If
                        ' XMin and YMin store the upper and lower bounds of S for the reciprocal
                        ' row below.
                        XMin = XMax
                    End If
                End If
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)

                If CensorSettings.distribution = 8 Then
                    ReDim _rowValues(7)
                    _rowValues(1) = StringTable.GetString(1172429)
                    If CensorSettings.S <> 0.0# Then
                        ' The reciprocal parameter 1/S. Its standard error follows the delta
                        ' method, SE/S². Example: S = 2 and SE = 0.4 give 0.1.
                        XOffset = 1.0# / CensorSettings.S
                        _rowValues(2) = XOffset
                        YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(CaseCount, CaseCount))) / CensorSettings.S / CensorSettings.S
                        _rowValues(3) = YScale
                        If YScale > 0.0# Then
                            XScale = XOffset / YScale
                            _rowValues(4) = ValueFormatter.FormatValue(XOffset / YScale, StringTable.GetString(894553))
                            _rowValues(5) = ValueFormatter.FormatValue(1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale)), StringTable.GetString(892374))
                            ' Taking the reciprocal reverses the order of the bounds: the lower
                            ' bound is 1/(upper bound of S) and the upper bound is 1/(lower bound
                            ' of S). Zero checks avoid division by zero, including when the upper
                            ' bound was skipped.
                            If XMin <> 0.0# Then _rowValues(6) = 1.0# / XMin
                            If YMin <> 0.0# Then _rowValues(7) = 1.0# / YMin
                        End If
                    End If
                    Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)
                End If

            Case 1, 2, 3, 6, 7
                ReDim _rowValues(7)
                _rowValues(1) = StringTable.GetString(843224)
                _rowValues(2) = CensorSettings.S
                YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(CaseCount, CaseCount)))
                _rowValues(3) = YScale
                If YScale > 0.0# Then
                    XScale = CensorSettings.S / YScale
                    _rowValues(4) = ValueFormatter.FormatValue(XScale, StringTable.GetString(894553))
                    _rowValues(5) = ValueFormatter.FormatValue(1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale)), StringTable.GetString(892374))
                    If CensorSettings.S > 0.0# Then
                        ' YMin here is the log-scale half-width Gamma·SE/S. Both bounds are
                        ' written only when it is below 300 in absolute value.
                        YMin = Gamma * YScale / CensorSettings.S
                        If Math.Abs(YMin) < 300.0# Then
                            _rowValues(6) = CensorSettings.S * Math.Exp(-YMin)
                            _rowValues(7) = CensorSettings.S * Math.Exp(YMin)
                        End If
                    End If
                End If
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)

            ' Distribution 9 writes the same S row as the cases above, then a second parameter
            ' row.
            Case 9
                ReDim _rowValues(7)
                _rowValues(1) = StringTable.GetString(843224)
                _rowValues(2) = CensorSettings.S
                YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(CaseCount, CaseCount)))
                _rowValues(3) = YScale
                If YScale > 0.0# Then
                    XScale = CensorSettings.S / YScale
                    _rowValues(4) = ValueFormatter.FormatValue(XScale, StringTable.GetString(894553))
                    _rowValues(5) = ValueFormatter.FormatValue(1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale)), StringTable.GetString(892374))
                    If CensorSettings.S > 0.0# Then
                        YMin = Gamma * YScale / CensorSettings.S
                        If Math.Abs(YMin) < 300.0# Then
                            _rowValues(6) = CensorSettings.S * Math.Exp(-YMin)
                            _rowValues(7) = CensorSettings.S * Math.Exp(YMin)
                        End If
                    End If
                End If
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)

                ReDim _rowValues(7)
                _rowValues(1) = StringTable.GetString(105128)
                ' The second parameter is taken from B(Nx1 + 2), and its variance from the next
                ' diagonal entry of Vc, at CaseCount + 1.
                XOffset = CensorSettings.B(CensorSettings.Nx1 + 2)
                _rowValues(2) = XOffset
                YScale = Math.Sqrt(Math.Abs(CensorSettings.Vc(CaseCount + 1, CaseCount + 1)))
                _rowValues(3) = YScale
                If YScale > 0.0# Then
                    XScale = XOffset / YScale
                    _rowValues(4) = ValueFormatter.FormatValue(XScale, StringTable.GetString(894553))
                    _rowValues(5) = ValueFormatter.FormatValue(1.0# - NormalDistribution.NormalCdf(Math.Abs(XScale)), StringTable.GetString(892374))
                    ' The same log-scale interval is used as for S, so it requires a positive
                    ' estimate.
                    If XOffset > 0.0# Then
                        YMin = Gamma * YScale / XOffset
                        If Math.Abs(YMin) < 300.0# Then
                            _rowValues(6) = XOffset * Math.Exp(-YMin)
                            _rowValues(7) = XOffset * Math.Exp(YMin)
                        End If
                    End If
                End If
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _rowValues(7), ColumnWidth, _reportTable)
        End Select

        Call ReportPrinter.WriteBlankLine(_reportTable)

        ' R squared is formatted with the same format string as the p-values.
        Call ReportPrinter.WriteCells(StringTable.GetString(647241), 0, ValueFormatter.FormatValue(CensorSettings.RSquared, StringTable.GetString(892374)), ColumnWidth, _reportTable)
        Call ReportPrinter.WriteCells(StringTable.GetString(912675), 0, CensorSettings.LogLikelihood, ColumnWidth, _reportTable)

        ' The iteration count is always printed. When it reached MaxIters, three more lines of
        ' fixed text follow.
        If CensorSettings.iter < CensorSettings.MaxIters Then
            Call ReportPrinter.WriteCells(StringTable.GetString(809744), 0, CensorSettings.iter, ColumnWidth, _reportTable)
        Else
            Call ReportPrinter.WriteCells(StringTable.GetString(809744), 0, CensorSettings.iter, ColumnWidth, _reportTable)
            Call ReportPrinter.WriteCells(StringTable.GetString(823748), 0, StringTable.GetString(1172487), 0, _reportTable)
            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1172606), 0, _reportTable)
            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1172736), 0, _reportTable)
        End If

        Call ReportPrinter.WriteBlankLine(_reportTable)
    End Sub

End Class
End Namespace
