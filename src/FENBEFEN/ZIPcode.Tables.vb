' Prints two per-row tables for a zero-inflated count model into the shared report through
' ReportPrinter. BuildTable prints each row's fitted values with an interval Kappa ± ZAlpha·Eta.
' BuildExposureTable rescales each row's Theta and Kappa to RegSumInstance.Exposure and prints,
' for up to five counts taken from ECnt, a zero-inflated negative binomial probability. Both rely
' on the class fields _linesOnPage, _heading, _rowValues, _rulers and _formatStrings: whenever
' _linesOnPage is zero, a new title block and column headings are written before the next row.
' Both return without output when the row count exceeds ReportSettings.MaxRows.
Imports System.Math
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode

    ''' <summary>
    ''' Writes one line per row of Rows, from 1 through Mdl(0).NumRows.Total, starting a new page of
    ''' headings whenever the paging counter has been reset.
    ''' </summary>
    Private Sub BuildTable(ByRef RegSumInstance As ZIPRegSumType, ByRef SubModelInstance As ZIPSubModelType)

        Dim IC As Integer
        Dim HLittleRuler As ReportTypes.RulerType
        Dim YName As String
        Dim LowerLimit As Double
        Dim UpperLimit As Double

        ' Tables larger than the configured row limit are skipped entirely, so no section entry is
        ' added for them.
        If RegSumInstance.Mdl(0).NumRows.Total > ReportSettings.MaxRows Then
            Exit Sub
        End If

        ' The output width follows the row count, so it must be set before any rows are written.
        ReportSettings.PageLayout.OutputWidth = 4 + RegSumInstance.Mdl(0).NumRows.Total
        _linesOnPage = 0

        Call ReportPrinter.AddSectionEntry(9, 9, _sectionTotal, _sectionLists)
        _heading.FirstSectionTitle = 1

        'make headings
        For IC = 1 To RegSumInstance.Mdl(0).NumRows.Total

            If IC Mod 10 = 0 Then Call ProgressReporter.DoEvents()

            ' The counter is zero on the first row and after every page break, so headings repeat
            ' on each page.
            If _linesOnPage = 0 Then

                _heading.TitleRuler = _rulers(9)

                Call ProgressReporter.DoEvents()

                Call ReportPrinter.WriteTitleBlock(_heading)

                ' Builds a ruler of nine entries where slot 0 is unused, and then applies its tab
                ' stops to the heading.
                Dim HLittleArray_TextCharacterCount() As Integer = {0, 1, 1, 1, 1, 1, 1, 1, 1}

                Dim HLittleArray_PrintPositionInInches() As Double = {0, 0.5, 1.1, 1, 1, 1, 1, 1, 1}

                Call ReportPrinter.BuildRulerFromSpacing(HLittleRuler, PadWidth, HLittleArray_PrintPositionInInches, HLittleArray_TextCharacterCount)

                Call ReportPrinter.ApplyTabStops(HLittleRuler, _heading)

                Call ReportPrinter.ApplyFormatting(_heading, 1, 1)

                YName = RegSumInstance.Mdl(0).YName

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1341700), 0, _heading)

                ' Three heading lines are written. The last two column labels embed CcStr, which
                ' ties the interval columns to the same level as ZAlpha.
                Call ReportPrinter.WriteRow(StringTable.GetString(198178), 0,
                                            StringTable.GetString(198178), 0,
                                            StringTable.GetString(363113), 0,
                                            StringTable.GetString(1341760), 0,
                                            StringTable.GetString(1327717), 0,
                                            StringTable.GetString(671772), 0,
                                            StringTable.GetString(416322) & RegSumInstance.CcStr & StringTable.GetString(29085), 0,
                                            StringTable.GetString(416393) & RegSumInstance.CcStr & StringTable.GetString(29085), 0,
                                            _heading)

                Call ReportPrinter.WriteRow(StringTable.GetString(198178), 0,
                                            YName, 0,
                                            StringTable.GetString(1073951), 0,
                                            StringTable.GetString(1341779), 0,
                                            StringTable.GetString(1341794), 0,
                                            StringTable.GetString(1341817), 0,
                                            StringTable.GetString(1341842), 0,
                                            StringTable.GetString(1341842), 0,
                                            _heading)

                Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0,
                                            StringTable.GetString(1072033), 0,
                                            StringTable.GetString(1341863), 0,
                                            StringTable.GetString(1341878), 0,
                                            StringTable.GetString(1341889), 0,
                                            StringTable.GetString(1341912), 0,
                                            StringTable.GetString(1341931), 0,
                                            StringTable.GetString(1341931), 0,
                                            _heading)

                Call ReportPrinter.ApplyFormatting(_heading, 0, 0)

            End If

            _linesOnPage = _linesOnPage + 1
            ' Re-dimensioning clears the previous row's strings. Index 0 is never printed.
            ReDim _rowValues(8)

            With Rows(IC)

                _rowValues(1) = .Index

                _rowValues(2) = ValueFormatter.FormatValue(.Scale, _formatStrings(7))

                _rowValues(3) = ValueFormatter.FormatValue(.Theta, _formatStrings(9))

                _rowValues(4) = ValueFormatter.FormatValue(.Zeta, _formatStrings(9))

                _rowValues(5) = ValueFormatter.FormatValue(.Kappa, _formatStrings(9))

                _rowValues(6) = ValueFormatter.FormatValue(.Eta, _formatStrings(9))

                ' Gives a symmetric interval around Kappa. For example, Kappa = 2, ZAlpha = 1.96
                ' and Eta = 0.5 give 1.02 to 2.98.
                LowerLimit = .Kappa - RegSumInstance.ZAlpha * .Eta
                UpperLimit = .Kappa + RegSumInstance.ZAlpha * .Eta

                _rowValues(7) = ValueFormatter.FormatNumber(Spacing, LowerLimit, _formatStrings(9))

                _rowValues(8) = ValueFormatter.FormatNumber(Spacing, UpperLimit, _formatStrings(9))

            End With

            Call ReportPrinter.WriteRow(_rowValues(1), PadWidth,
                                        _rowValues(2), PadWidth,
                                        _rowValues(3), PadWidth,
                                        _rowValues(4), PadWidth,
                                        _rowValues(5), PadWidth,
                                        _rowValues(6), PadWidth,
                                        _rowValues(7), PadWidth,
                                        _rowValues(8), PadWidth,
                                        _heading)

            ' Resetting at the page limit forces headings on the next row. The reset on the last
            ' row leaves the counter at zero for the following table.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or IC = RegSumInstance.Mdl(0).NumRows.Total Then
                _linesOnPage = 0
            End If

        Next IC

        Call ReportPrinter.WriteSectionBreaks(_heading)

    End Sub


    ''' <summary>
    ''' Converts each row to the chosen exposure and prints the model probability of observing each
    ''' of the first five counts in ECnt. Beta(0) of the submodel sets the dispersion.
    ''' </summary>
    Private Sub BuildExposureTable(ByRef RegSumInstance As ZIPRegSumType, ByRef SubModelInstance As ZIPSubModelType)

        Dim I As Integer
        Dim X As Integer
        Dim x1 As Integer
        Dim IC As Integer

        Dim Eta1 As Double
        Dim P1 As Double
        Dim IBig As Double

        Dim CaseWeight As Double
        Dim Rate As Double
        Dim Lambda As Double
        Dim LogLambda As Double

        Dim TP0 As Double
        Dim EX As Double
        Dim LGF0 As Double
        Dim W0 As Double
        Dim ProbZero As Double
        Dim LGF1 As Double
        Dim W1 As Double
        Dim W2 As Double
        Dim G1 As Double

        If RegSumInstance.Mdl(0).NumRows.Total > ReportSettings.MaxRows Then
            Exit Sub
        End If

        ' Here the width is offset by 6, where the first table uses 4, again scaled by the row
        ' count.
        ReportSettings.PageLayout.OutputWidth = 6 + RegSumInstance.Mdl(0).NumRows.Total
        _linesOnPage = 0

        Call ReportPrinter.AddSectionEntry(14, 14, _sectionTotal, _sectionLists)

        ' IBig is e (about 2.718). It is used below as the upper bound a log-probability must not
        ' exceed for a value to be printed.
        IBig = Math.Exp(1)

        _heading.FirstSectionTitle = 1
        ' P1 is the reciprocal of Beta(0), with 1 used when Beta(0) is zero to avoid dividing by
        ' zero. For example, Beta(0) = 0.25 gives P1 = 4.
        Eta1 = SubModelInstance.Beta(0)
        If Eta1 = 0 Then
            P1 = 1
        Else
            P1 = 1 / Eta1
        End If
        Dim LogP1 As Double = MathHelper.LogGamma(P1)

        Dim LGF(RegSumInstance.NumECnts) As Double
        Dim CDF_Eta1_minus_X1 As Double

        ' This holds lnΓ(P1), which is shared by every count's term below.
        CDF_Eta1_minus_X1 = MathHelper.LogGamma(P1)

        'calc LGF()
        For X = 1 To RegSumInstance.NumECnts

            Dim XF As Double = RegSumInstance.ECnt(X)
            If XF = 0 Then
                LGF(X) = 0
            Else
                Dim TempLGF1 As Double = MathHelper.LogGamma(XF + 1)

                Dim TempLGF2 As Double = MathHelper.LogGamma(XF + P1)

                LGF(X) = TempLGF2 - TempLGF1 - CDF_Eta1_minus_X1
            End If
        Next X

        For IC = 1 To RegSumInstance.Mdl(0).NumRows.Total
            If IC Mod 10 = 0 Then Call ProgressReporter.DoEvents()

            If _linesOnPage = 0 Then
                _heading.TitleRuler = _rulers(9)
                Call ProgressReporter.DoEvents()

                Call ReportPrinter.WriteTitleBlock(_heading)

                Call ReportPrinter.ApplyTabStops(_rulers(9), _heading)

                Call ReportPrinter.ApplyFormatting(_heading, 1, 1)

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1072047) & ValueFormatter.FormatValue(RegSumInstance.Exposure, _formatStrings(7)), 0, _heading)

                Call ReportPrinter.WriteBlankLine(_heading)

                Call ReportPrinter.WriteRow("", 0,
                                            StringTable.GetString(180489), 0,
                                            StringTable.GetString(1072114), 0,
                                            StringTable.GetString(1072114), 0,
                                            StringTable.GetString(1072114), 0,
                                            StringTable.GetString(1072114), 0,
                                            StringTable.GetString(1072114), 0,
                                            _heading)

                Call ReportPrinter.WriteRow("", 0,
                                            StringTable.GetString(654168), 0,
                                            StringTable.GetString(1072133), 0,
                                            StringTable.GetString(1072133), 0,
                                            StringTable.GetString(1072133), 0,
                                            StringTable.GetString(1072133), 0,
                                            StringTable.GetString(1072133), 0,
                                            _heading)

                ' The third heading line lists up to the first five counts. Columns beyond
                ' NumECnts stay empty.
                ReDim _rowValues(5)
                For I = 1 To 5
                    If I <= RegSumInstance.NumECnts Then
                        _rowValues(I) = RegSumInstance.ECnt(I)
                    End If
                Next I

                Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0,
                                            StringTable.GetString(942393), 0,
                                            _rowValues(1), 0,
                                            _rowValues(2), 0,
                                            _rowValues(3), 0,
                                            _rowValues(4), 0,
                                            _rowValues(5), 0,
                                            _heading)

                Call ReportPrinter.ApplyFormatting(_heading, 0, 0)
            End If

            _linesOnPage = _linesOnPage + 1
            ' Seven columns are used: index, rate, and up to five probabilities.
            ReDim _rowValues(7)

            With Rows(IC)

                _rowValues(1) = .Index

                ' A non-positive weight is treated as 1, so the divisions below never use zero or
                ' a negative weight.
                CaseWeight = .Weight
                If CaseWeight <= 0 Then CaseWeight = 1

                ' Rescales Kappa per unit weight to the exposure. For example, Kappa = 6, weight 2
                ' and exposure 1.5 give 4.5.
                Rate = .Kappa / CaseWeight * RegSumInstance.Exposure

                _rowValues(2) = ValueFormatter.FormatNumber(Spacing, Rate, _formatStrings(9))

                Lambda = .Theta / CaseWeight * RegSumInstance.Exposure

                ' When the mean Lambda is not positive, no log is taken and all probability
                ' columns for the row stay blank.
                If Lambda > 0 Then

                    LogLambda = Math.Log(Lambda)

                    For x1 = 1 To 5
                        TP0 = -1.7E+308

                        If x1 <= RegSumInstance.NumECnts Then
                            EX = RegSumInstance.ECnt(x1)

                            ' A zero count combines the structural zero with the count part: Zeta
                            ' + (1 − Zeta)·W0^P1. For example, P1 = 4, Lambda = 4 and Zeta = 0.2
                            ' give W0 = 0.5 and 0.2 + 0.8·0.0625 = 0.25.
                            If EX = 0 Then
                                LGF0 = LGF(x1)

                                If P1 + Lambda > 0 Then
                                    W0 = P1 / (P1 + Lambda)
                                    If W0 > 0 Then

                                        ProbZero = .Zeta + (1 - .Zeta) * Math.Pow(W0, P1)

                                        _rowValues(x1 + 2) = ValueFormatter.FormatValue(ProbZero, _formatStrings(5))
                                    End If
                                End If
                            Else
                                LGF1 = LGF(x1)

                                If P1 + Lambda > 0 Then
                                    W1 = P1 / (P1 + Lambda)

                                    W2 = Lambda / (P1 + Lambda)

                                    If W1 > 0 And W2 > 0 Then
                                        ' G1 is the log of the negative binomial probability for
                                        ' count EX: P1·ln(P1/(P1+λ)) + EX·ln(λ/(P1+λ)) plus the
                                        ' precomputed log coefficient. Results go to column x1 +
                                        ' 2, because columns 1 and 2 hold the index and the rate.
                                        G1 = P1 * Math.Log(W1) + EX * Math.Log(W2)
                                        G1 += LGF(x1)

                                        If G1 <= IBig Then

                                            ' Nonzero counts arise only from the count part, so
                                            ' the probability is scaled by 1 − Zeta. When G1
                                            ' exceeds IBig, the column is left blank.
                                            TP0 = Math.Exp(G1) * (1 - .Zeta)

                                            _rowValues(x1 + 2) = ValueFormatter.FormatValue(TP0, _formatStrings(5))

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next x1
                End If

            End With

            ' Columns for counts that were skipped print as empty strings, because _rowValues was
            ' cleared when it was re-dimensioned for this row.
            Call ReportPrinter.WriteRow(_rowValues(1), PadWidth,
                                        _rowValues(2), PadWidth,
                                        _rowValues(3), PadWidth,
                                        _rowValues(4), PadWidth,
                                        _rowValues(5), PadWidth,
                                        _rowValues(6), PadWidth,
                                        _rowValues(7), PadWidth,
                                        _heading)

            ' Uses the same paging rule as BuildTable, resetting at the page limit or after the
            ' last row.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or IC = RegSumInstance.Mdl(0).NumRows.Total Then
                _linesOnPage = 0
            End If

        Next IC

        ' Closes the section once all rows have been written, covering every page.
        Call ReportPrinter.WriteSectionBreaks(_heading)

    End Sub

End Class

End Namespace
