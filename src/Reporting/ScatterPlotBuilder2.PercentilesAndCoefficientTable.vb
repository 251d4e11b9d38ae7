' Writes two report sections for a censored regression fit: a table of estimated percentiles with
' confidence limits for each data row, and the covariance matrix of the parameter estimates. Both
' read CensorSettings (coefficients B, scale S, covariance Vc, distribution code, percentile list)
' and write through ReportPrinter into the shared _reportTable, so those values must be filled
' before either method runs. For each row and percentile, the percentile table computes a
' location-scale estimate. It takes that estimate's standard error from a quadratic form in Vc and
' back-transforms codes fitted on a log scale. The covariance section passes Vc to MatrixPrinter
' with titles built from the variable names.
#Region "Imports"

Imports System.Math

#End Region

Namespace Reporting
    Partial Friend NotInheritable Class ScatterPlotBuilder2

#Region "13. Calculations "
        Private Sub WritePercentileTable()

            ReportSettings.PageLayout.OutputWidth = 4 + CensorSettings.NumPercentiles * FontIndex
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(86))

            _reportTable.TitleRuler = Rulers(5)
            ReportPrinter.WriteTitleBlock(_reportTable)
            ReportPrinter.ApplyTabStops(Rulers(1), _reportTable)
            ReportPrinter.ApplyFormatting(_reportTable, 1, 1)
            _reportTable.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(Labels2(86), 0, _reportTable)

            ReportPrinter.ApplyTabStops(Rulers(9), _reportTable)
            ' Two header lines: the first puts titles over the last three columns only, and the
            ' second names all six columns in the order the data rows use below.
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(844446), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _reportTable)
            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _variableNames(2), 0, StringTable.GetString(147311), 0, _variableNames(1), 0, NoteText & StringTable.GetString(912713), 0, NoteText & StringTable.GetString(912713), 0, _reportTable)

            ReportPrinter.ApplyFormatting(_reportTable, 0, 0)

            ' Gradient holds the derivative of the percentile estimate for each parameter. Slots 1
            ' to Nx1 take the row's regressor values and slot CaseCount takes the quantile, so it
            ' must reach index CaseCount.
            ReDim Gradient(CaseCount)
            ' Two-sided critical value: with CLAlpha = 0.05 the normal quantile at 0.025 is about
            ' -1.96, so Gamma is 1.96 and the limits lie 1.96 standard errors either side of the
            ' estimate.
            Gamma = Abs(NormalDistribution.ComputeNormalQuantile(CensorSettings.CLAlpha / 2))

            For _pointIndex = 1 To EndRow

                ' ColorIndex 0 marks a row to report. In AxisMode 1, only rows whose Predictions
                ' entry equals the -1.7E+308 sentinel are reported; in any other mode every row up
                ' to EndRow is reported.
                If AxisMode = 1 Then
                    If Predictions(_pointIndex) = -1.7E+308 Then
                        ColorIndex = 0
                    Else
                        ColorIndex = 1
                    End If
                Else
                    ColorIndex = 0
                End If
                If ColorIndex = 0 Then

                    ' LinearPredictor is the row's fitted location x'B, computed once and reused
                    ' for every percentile of that row.
                    LinearPredictor = 0
                    For ColumnCount = 1 To CensorSettings.Nx1
                        Gradient(ColumnCount) = Matrix(ColumnCount, _pointIndex)
                        LinearPredictor = LinearPredictor + CensorSettings.B(ColumnCount) * Gradient(ColumnCount)
                    Next ColumnCount

                    For LastIndex = 1 To CensorSettings.NumPercentiles

                        ' Picks the standard quantile of the error distribution: extreme value for
                        ' codes 4, 5, 8, logistic for 6, 7 and normal for 1, 2, 3. Any other code
                        ' leaves Beta holding its previous value.
                        Select Case CensorSettings.distribution
                            Case 4, 5, 8
                                Beta = NormalDistribution.ComputeExtremeValueQuantile(CensorSettings.Percentiles(LastIndex))
                            Case 6, 7
                                Beta = NormalDistribution.ComputeLogisticQuantile(CensorSettings.Percentiles(LastIndex))
                            Case 1, 2, 3
                                Beta = NormalDistribution.ComputeNormalQuantile(CensorSettings.Percentiles(LastIndex))
                        End Select

                        Alpha = 0

                        ' The estimate is x'B + Beta*S, so its derivative with respect to the
                        ' scale is Beta itself.
                        Gradient(CaseCount) = Beta

                        ' Accumulates g'Vc g over all CaseCount parameters. Abs keeps a slightly
                        ' negative rounded sum from giving NaN under Sqrt, and the root is the
                        ' estimate's standard error.
                        For ColumnCount = 1 To CaseCount
                            For ColIndex = 1 To CaseCount
                                Alpha = Alpha + Gradient(ColumnCount) * Gradient(ColIndex) * CensorSettings.Vc(ColumnCount, ColIndex)
                            Next ColIndex
                        Next ColumnCount
                        Alpha = Sqrt(Abs(Alpha))

                        ' Point estimate and limits before any back-transform. For example,
                        ' LinearPredictor 2, Beta 0 (the median under a normal fit), standard
                        ' error 0.1 and Gamma 1.96 give 2, 1.804 and 2.196.
                        Offset = LinearPredictor + Beta * CensorSettings.S
                        FontSize = Offset - Gamma * Alpha
                        MarkerSize = Offset + Gamma * Alpha

                        ' Codes 2, 4, 6 and 8 are back-transformed with Exp, and code 1 with base
                        ' 10. Codes 3, 5 and 7 are reported as computed. Under code 2 the example
                        ' above becomes about 7.39, 6.07 and 8.99.
                        Select Case CensorSettings.distribution
                            Case 2, 4, 6, 8
                                ' Values of 300 or more are not raised; they become the -1.7E+308
                                ' sentinel instead. For base 10 this keeps the result below the
                                ' Double limit of about 1.8E+308.
                                If Offset < 300 Then
                                    Offset = Exp(Offset)
                                Else
                                    Offset = -1.7E+308
                                End If
                                If FontSize < 300 Then
                                    FontSize = Exp(FontSize)
                                Else
                                    FontSize = -1.7E+308
                                End If
                                If MarkerSize < 300 Then
                                    MarkerSize = Exp(MarkerSize)
                                Else
                                    MarkerSize = -1.7E+308
                                End If
                            Case 1
                                If Offset < 300 Then
                                    Offset = 10 ^ Offset
                                Else
                                    Offset = -1.7E+308
                                End If
                                If FontSize < 300 Then
                                    FontSize = 10 ^ FontSize
                                Else
                                    FontSize = -1.7E+308
                                End If
                                If MarkerSize < 300 Then
                                    MarkerSize = 10 ^ MarkerSize
                                Else
                                    MarkerSize = -1.7E+308
                                End If
                        End Select

                        ' Slot 0 is left unused so that indices 1 to 6 match the six header
                        ' columns.
                        _rowValues = New Object(6) {}
                        _rowValues(1) = Entries(_pointIndex).RowLabel
                        _rowValues(2) = ValueFormatter.FormatValue(Coefficients(_pointIndex), FilePath)
                        ' Percentiles are stored as fractions, so 0.1 prints as 10.
                        _rowValues(3) = ValueFormatter.FormatValue(CensorSettings.Percentiles(LastIndex) * 100, PercentFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(Offset, DataName)
                        _rowValues(5) = ValueFormatter.FormatValue(FontSize, DataName)
                        _rowValues(6) = ValueFormatter.FormatValue(MarkerSize, DataName)
                        ReportPrinter.WriteRow(_rowValues(1), ColumnWidth, _rowValues(2), ColumnWidth, _rowValues(3), ColumnWidth, _rowValues(4), ColumnWidth, _rowValues(5), ColumnWidth, _rowValues(6), ColumnWidth, _reportTable)
                    Next LastIndex
                End If

            Next _pointIndex

            ReportPrinter.WriteBlankLine(_reportTable)

        End Sub
        'Print Covariance Matrix
        Private Sub WriteCoefficientTable()
            'HERE IS WHERE THE CENSORED Regression Covariance Matrix is output.
            ReportPrinter.AddSectionEntry(87, 87, StartRow, Sections)

            ReportSettings.PageLayout.OutputWidth = 4 + CaseCount
            MatrixPrinter.ResetPrintType(MatrixPrint)
            MatrixPrint.Page = _reportTable.Ptt
            MatrixPrint.SectionTitle = Labels2(87)
            MatrixPrint.Dbl = ColumnWidth
            For LastIndex = 1 To 6
                MatrixPrint.ColFormat(LastIndex) = ""
            Next LastIndex
            MatrixPrint.NumHeaders = 1
            MatrixPrint.BoldHeaders = -1
            MatrixPrint.UnderlineHeaders = -1
            MatrixPrint.MatFormat = 1
            ' For distribution code 4, the matrix is printed one row and one column short, so the
            ' last parameter's entries in Vc are left out.
            If CensorSettings.distribution <> 4 Then
                MatrixPrint.NumRows = CaseCount
                MatrixPrint.NumColumns = CaseCount
            Else
                MatrixPrint.NumRows = CaseCount - 1
                MatrixPrint.NumColumns = CaseCount - 1
            End If
            MatrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            MatrixPrint.MaxColumns = 6
            MatrixPrint.LabelRuler = Rulers(6)
            MatrixPrint.DataRuler = Rulers(6)
            ' Slot 1 gets a fixed label and slots 2 to Nx1 take the matching variable names. The
            ' last slot gets a label chosen by distribution family.
            ReDim Titles(CaseCount)
            For LastIndex = 1 To CensorSettings.Nx1 - 1
                Titles(LastIndex + 1) = _variableNames(LastIndex + 1)
            Next LastIndex
            Select Case CensorSettings.distribution
                Case 4, 5, 8
                    Titles(CaseCount) = StringTable.GetString(1172369)
                Case 1, 2, 3, 6, 7
                    Titles(CaseCount) = StringTable.GetString(843224)
            End Select
            Titles(1) = StringTable.GetString(387269)
            MatrixPrinter.PrintMatrix(0, MatrixPrint, CensorSettings.Vc, Titles, Titles, Titles, _reportTable)
            ReportPrinter.WriteBlankLine(_reportTable)
        End Sub

#End Region

    End Class
End Namespace
