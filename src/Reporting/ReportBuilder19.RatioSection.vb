' Writes the report section for a ratio estimated on the log scale. It builds a title block that
' describes the comparison and hypotheses, then a header, then a results table with the
' exponentiated estimate, confidence limits, z-statistic, p-value and decision. _procedureId picks
' the layout: 421 and 422 test one null ratio against the chosen one-sided alternative, while 423
' runs one-sided tests against a lower and an upper ratio bound and adds a combined row. All
' figures come from the coefficient and variance at _rowIndex2 of _model, read together with
' _criticalZ, Alpha and _formatStrings from class state. Results go into shared fields such as
' _expValue and _rowValues.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder19

        ''' <summary>
        ''' Output order is fixed: title block, the procedure's description lines, a blank line, the
        ''' header rows, the data rows, then the closing notes and section breaks.
        ''' </summary>
        Private Sub WriteRatioSection()
            ' nullText is assigned only in the GreaterThan and LessThan branches of procedures 421
            ' and 422, and is read only in the non-423 table.
            Dim nullText As String
            Dim testLabel As String
            Dim ruler As ReportTypes.RulerType

            ReportSettings.PageLayout.OutputWidth = 17
            ' Resets the per-page line count so this section starts counting from an empty page.
            _linesOnPage = 0
            Dim alphaText As String
            Dim solvingText As String

            ReportPrinter.AddSectionEntry(7, 7, _activeSections, _sections)

            ' The cap is ln(10000), about 9.2103. Exp is called only on values below it, so every
            ' exponentiated result stays under 10000, and 10000 itself can serve as the marker for
            ' a capped value.
            _logCap = Math.Log(10000)

            _document.FirstSectionTitle = 1
            ' The single coefficient reported here is index 1 of _model.B and the diagonal entry
            ' (1, 1) of _model.Var.
            _rowIndex2 = 1

            'Setup Section Title
            _document.TitleRuler = _rulers(1)

            'Increment Report Title Level
            ReportPrinter.WriteTitleBlock(_document)

            ProgressReporter.DoEvents()

            ' Ruler 1 governs the title and description lines. The table later switches to a ruler
            ' with seven or eight tab stops.
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ' The alpha text is built once and becomes the last header cell in both table layouts.
            alphaText = StringTable.GetString(913744) & Format(_analysisData.Alpha, "") & StringTable.GetString(233983)

            ' The level check decides which category is named first. When Lvl(1) is 2, category
            ' C(2) comes before C(1); otherwise C(1) comes first. The surrounding fixed strings
            ' are the same in both branches.
            If _analysisData.DataSet.df(1).Lvl(1) = 2 Then
                solvingText = StringTable.GetString(961576) & _analysisData.DataSet.df(1).NameVars(1) & StringTable.GetString(231553) & ValueFormatter.Quote(CStr(_analysisData.DataSet.Cat(1).C(2)), False) & StringTable.GetString(961591) & _analysisData.DataSet.df(1).NameVars(1) & StringTable.GetString(231553) & ValueFormatter.Quote(CStr(_analysisData.DataSet.Cat(1).C(1)), False) & StringTable.GetString(36888)
            Else
                solvingText = StringTable.GetString(961576) & _analysisData.DataSet.df(1).NameVars(1) & StringTable.GetString(231553) & ValueFormatter.Quote(CStr(_analysisData.DataSet.Cat(1).C(1)), False) & StringTable.GetString(961591) & _analysisData.DataSet.df(1).NameVars(1) & StringTable.GetString(231553) & ValueFormatter.Quote(CStr(_analysisData.DataSet.Cat(1).C(2)), False) & StringTable.GetString(36888)
            End If

            ' Procedures 421 and 422 differ only in their title, their second hypothesis line and
            ' testLabel. Procedure 423 uses its own lead-in string and prints the equivalence
            ' bounds instead of a null ratio.
            Select Case _procedureId
                Case 421
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(662225), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(961614) & solvingText, 0, _document)
                    ' The covariate and factor lines print only when _tableColumns is nonzero.
                    ' Each one shows the first paragraph value of chart item 9 or 10, trimmed.
                    If _tableColumns <> 0 Then
                        If _analysisData.NumCovariates > 0 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961655) & Trim(CStr(_chartItems(9).ParagraphValues(0))), 0, _document)
                        End If
                        If _analysisData.NumFactors > 1 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961704) & Trim(CStr(_chartItems(10).ParagraphValues(0))), 0, _document)
                        End If
                    End If
                    ' The alternative hypothesis selects both the printed hypothesis lines and
                    ' nullText. nullText later labels the single data row, so it must be set
                    ' before the table is written.
                    Select Case _alternativeHypothesis
                        Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                            ReportPrinter.WriteCells(StringTable.GetString(961761), 0, _document)
                            ReportPrinter.WriteCells(StringTable.GetString(961812) & Format(_hypothesizedRatio, ""), 0, _document)
                            ' nullText reuses the string that later prefixes the lower-bound row
                            ' in procedure 423, followed by the null ratio.
                            nullText = StringTable.GetString(961879) & Format(_hypothesizedRatio, "")
                        Case FENBEFEN.Enums._AlternativeHypo.LessThan
                            ReportPrinter.WriteCells(StringTable.GetString(961890), 0, _document)
                            ReportPrinter.WriteCells(StringTable.GetString(961939) & Format(_hypothesizedRatio, ""), 0, _document)
                            nullText = StringTable.GetString(962006) & Format(_hypothesizedRatio, "")
                    End Select
                    ' testLabel becomes the last cell of the second header row, above the decision
                    ' column.
                    testLabel = StringTable.GetString(962017)

                Case 422
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(962048), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(961614) & solvingText, 0, _document)
                    If _tableColumns <> 0 Then
                        If _analysisData.NumCovariates > 0 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961655) & Trim(CStr(_chartItems(9).ParagraphValues(0))), 0, _document)
                        End If
                        If _analysisData.NumFactors > 1 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961704) & Trim(CStr(_chartItems(10).ParagraphValues(0))), 0, _document)
                        End If
                    End If
                    Select Case _alternativeHypothesis
                        Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                            ReportPrinter.WriteCells(StringTable.GetString(961761), 0, _document)
                            ReportPrinter.WriteCells(StringTable.GetString(962204) & Format(_hypothesizedRatio, ""), 0, _document)
                            nullText = StringTable.GetString(961879) & Format(_hypothesizedRatio, "")
                        Case FENBEFEN.Enums._AlternativeHypo.LessThan
                            ReportPrinter.WriteCells(StringTable.GetString(961890), 0, _document)
                            ReportPrinter.WriteCells(StringTable.GetString(962263) & Format(_hypothesizedRatio, ""), 0, _document)
                            nullText = StringTable.GetString(962006) & Format(_hypothesizedRatio, "")
                    End Select
                    testLabel = StringTable.GetString(962322)

                Case 423
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(962345), 0, _document)
                    ReportPrinter.ApplyFormatting(_document, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(962507) & solvingText, 0, _document)
                    If _tableColumns <> 0 Then
                        If _analysisData.NumCovariates > 0 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961655) & Trim(CStr(_chartItems(9).ParagraphValues(0))), 0, _document)
                        End If
                        If _analysisData.NumFactors > 1 Then
                            ReportPrinter.WriteCells(StringTable.GetString(961704) & Trim(CStr(_chartItems(10).ParagraphValues(0))), 0, _document)
                        End If
                    End If
                    ' Prints the interval given by _lowerRatioBound and _upperRatioBound. The same
                    ' two values drive the two one-sided tests below.
                    ReportPrinter.WriteCells(StringTable.GetString(962518) & Format(_lowerRatioBound, "") & StringTable.GetString(962567) & Format(_upperRatioBound, ""), 0, _document)
                    testLabel = StringTable.GetString(796544)
            End Select

            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)

            ' Procedure 423 uses an eight-column table with three data rows. Every other procedure
            ' uses a seven-column table with one data row.
            If _procedureId = 423 Then
                ' The eight tab positions are 0.5 through 6.7, and the flags after them apply per
                ' stop. The ruler is then applied to the document before any header row is
                ' written.
                ReportPrinter.SetRulerSevenTabStops(ruler, 8, 0.5, 1.7, 3.4, 4.2, 5, 5.8, 6.5, 6.7, 0, 0, 1, 1, 1, 1, 1, 0)
                ReportPrinter.ApplyTabStops(ruler, _document)

                ' The header spans three rows. Row one holds group captions, row two holds column
                ' names and testLabel, and row three holds units plus alphaText.
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(912726), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, StringTable.GetString(960001), 0, "", 0, _document)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, StringTable.GetString(824648), 0, _hypothesisLabel & StringTable.GetString(912713), 0, _hypothesisLabel & StringTable.GetString(912713), 0, StringTable.GetString(960001), 0, StringTable.GetString(892861), 0, testLabel, 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(962584), 0, StringTable.GetString(962591), 0, StringTable.GetString(962591), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, alphaText, 0, _document)

                ' The comparison against _logCap prevents Exp overflow and keeps oversized values
                ' out of the table. For B = 10, Exp would give about 22026, which exceeds the cap,
                ' so 10000 is stored and later printed as a fixed string rather than a number.
                If _model.B(_rowIndex2) < _logCap Then
                    _expValue = Math.Exp(_model.B(_rowIndex2))
                Else
                    _expValue = 10000
                End If
                ' Abs keeps Sqrt from returning NaN when the variance diagonal is slightly
                ' negative.
                _standardError = Math.Sqrt(Math.Abs(_model.Var(_rowIndex2, _rowIndex2)))
                ' These are the confidence limits on the log scale, B minus and plus _criticalZ
                ' standard errors, which are exponentiated next. For example, B = 0.5, SE = 0.2
                ' and theta = 1.96 give log limits 0.108 and 0.892. Those become ratio limits 1.11
                ' and 2.44 around an estimate of 1.65.
                _lowerLog = _model.B(_rowIndex2) - _criticalZ * _standardError
                _upperLog = _model.B(_rowIndex2) + _criticalZ * _standardError
                ' Each limit is capped on its own. A large upper log limit can therefore show the
                ' capped string while the estimate and the lower limit stay numeric.
                If _lowerLog < _logCap Then
                    _lowerRatio = Math.Exp(_lowerLog)
                Else
                    _lowerRatio = 10000
                End If
                If _upperLog < _logCap Then
                    _upperRatio = Math.Exp(_upperLog)
                Else
                    _upperRatio = 10000
                End If

                ' A zero standard error would divide by zero. In that case -1.7E+308 marks all
                ' four statistics as unavailable, and the matching cells are left blank.
                If _standardError > 0 Then
                    ' Each bound gets its own one-sided test. The lower test takes the upper tail
                    ' and the upper test takes the lower tail. For example, B = 0.1, SE = 0.1 and
                    ' bounds 0.8 and 1.25 give a lower z of 3.231 (p ≈ 0.0006) and an upper z of
                    ' -1.231 (p ≈ 0.109).
                    _lowerZ = (_model.B(_rowIndex2) - Math.Log(_lowerRatioBound)) / _standardError
                    _upperZ = (_model.B(_rowIndex2) - Math.Log(_upperRatioBound)) / _standardError
                    _lowerPValue = 1 - NormalDistribution.NormalCdf(_lowerZ)
                    _upperPValue = NormalDistribution.NormalCdf(_upperZ)
                Else
                    _lowerZ = -1.7E+308
                    _lowerPValue = -1.7E+308
                    _upperZ = -1.7E+308
                    _upperPValue = -1.7E+308
                End If

                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ' ReDim clears all slots from any earlier section. Index 0 is unused, and slots 1
                ' to 8 map to the eight table columns.
                ReDim _rowValues(8)

                ' Because the estimate under the cap is always below 10000, equality here can only
                ' mean the capped case, which is printed as the overflow string.
                If _expValue = 10000 Then
                    _rowValues(3) = StringTable.GetString(951562)
                Else
                    _rowValues(3) = ValueFormatter.FormatValue(_expValue, _formatStrings(7))
                End If
                If _lowerRatio = 10000 Then
                    _rowValues(4) = StringTable.GetString(951562)
                Else
                    _rowValues(4) = ValueFormatter.FormatValue(_lowerRatio, _formatStrings(7))
                End If
                If _upperRatio = 10000 Then
                    _rowValues(5) = StringTable.GetString(951562)
                Else
                    _rowValues(5) = ValueFormatter.FormatValue(_upperRatio, _formatStrings(7))
                End If

                ' The first data row reports the lower-bound test. Only slots 1, 2 and 6 to 8
                ' change between rows, so the estimate and confidence limits in slots 3 to 5
                ' repeat on all three rows.
                _rowValues(1) = StringTable.GetString(962602)
                _rowValues(2) = StringTable.GetString(961879) & Format(_lowerRatioBound, "")
                If _lowerZ <> -1.7E+308 Then
                    _rowValues(6) = ValueFormatter.FormatValue(_lowerZ, _formatStrings(3))
                Else
                    _rowValues(6) = ""
                End If
                If _lowerPValue <> -1.7E+308 Then
                    _rowValues(7) = ValueFormatter.FormatValue(_lowerPValue, _formatStrings(5))
                    ' The comparison is strict: a p-value exactly equal to Alpha takes the second
                    ' decision string.
                    If _lowerPValue < _analysisData.Alpha Then
                        _rowValues(8) = StringTable.GetString(199614)
                    Else
                        _rowValues(8) = StringTable.GetString(199621)
                    End If
                Else
                    _rowValues(7) = ""
                    _rowValues(8) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)

                ' The second row reports the upper-bound test, and its label reuses the LessThan
                ' null-text string.
                _rowValues(1) = StringTable.GetString(962631)
                _rowValues(2) = StringTable.GetString(962006) & Format(_upperRatioBound, "")
                If _upperZ <> -1.7E+308 Then
                    _rowValues(6) = ValueFormatter.FormatValue(_upperZ, _formatStrings(3))
                Else
                    _rowValues(6) = ""
                End If
                If _upperPValue <> -1.7E+308 Then
                    _rowValues(7) = ValueFormatter.FormatValue(_upperPValue, _formatStrings(5))
                    If _upperPValue < _analysisData.Alpha Then
                        _rowValues(8) = StringTable.GetString(199614)
                    Else
                        _rowValues(8) = StringTable.GetString(199621)
                    End If
                Else
                    _rowValues(7) = ""
                    _rowValues(8) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)

                ' The combined row tests the whole interval. It leaves z blank and reports the
                ' larger of the two one-sided p-values, so both tests must pass for it to fall
                ' below Alpha. In the example above, the combined p-value is max(0.0006, 0.109) =
                ' 0.109.
                _rowValues(1) = StringTable.GetString(962660)
                _rowValues(2) = Format(_lowerRatioBound, "") & StringTable.GetString(962567) & Format(_upperRatioBound, "")
                _rowValues(6) = ""
                ' Both p-values are set together in the same branch above, so this condition holds
                ' exactly when the standard error was positive.
                If Not (_lowerPValue = -1.7E+308) And Not (_upperPValue = -1.7E+308) Then
                    _rowValues(7) = ValueFormatter.FormatValue(MathHelper.Max(_lowerPValue, _upperPValue), _formatStrings(5))
                    If MathHelper.Max(_lowerPValue, _upperPValue) < _analysisData.Alpha Then
                        _rowValues(8) = StringTable.GetString(199614)
                    Else
                        _rowValues(8) = StringTable.GetString(199621)
                    End If
                Else
                    _rowValues(7) = ""
                    _rowValues(8) = ""
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)
            Else
                ' Seven tab stops match the seven columns: null text, estimate, lower limit, upper
                ' limit, z, p-value and decision.
                ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.2, 3.2, 4.2, 5, 5.8, 6, 0, 1, 1, 1, 1, 1, 0)
                ReportPrinter.ApplyTabStops(ruler, _document)

                ' The header rows for 421 and 422 are identical. The only difference is testLabel,
                ' which was chosen in the title block above.
                Select Case _procedureId
                    Case 421
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(912726), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(962683), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(824648), 0, _hypothesisLabel & StringTable.GetString(912713), 0, _hypothesisLabel & StringTable.GetString(912713), 0, StringTable.GetString(960001), 0, StringTable.GetString(892861), 0, testLabel, 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(962584), 0, StringTable.GetString(962591), 0, StringTable.GetString(962591), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, alphaText, 0, _document)
                    Case 422
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(912726), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(962683), 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(824648), 0, _hypothesisLabel & StringTable.GetString(912713), 0, _hypothesisLabel & StringTable.GetString(912713), 0, StringTable.GetString(960001), 0, StringTable.GetString(892861), 0, testLabel, 0, _document)
                        ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(962584), 0, StringTable.GetString(962591), 0, StringTable.GetString(962591), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, alphaText, 0, _document)
                End Select

                ' The estimate and limits are computed the same way as in the 423 branch, with the
                ' same 10000 cap on each value.
                If _model.B(_rowIndex2) < _logCap Then
                    _expValue = Math.Exp(_model.B(_rowIndex2))
                Else
                    _expValue = 10000
                End If
                _standardError = Math.Sqrt(Math.Abs(_model.Var(_rowIndex2, _rowIndex2)))
                _lowerLog = _model.B(_rowIndex2) - _criticalZ * _standardError
                _upperLog = _model.B(_rowIndex2) + _criticalZ * _standardError
                If _lowerLog < _logCap Then
                    _lowerRatio = Math.Exp(_lowerLog)
                Else
                    _lowerRatio = 10000
                End If
                If _upperLog < _logCap Then
                    _upperRatio = Math.Exp(_upperLog)
                Else
                    _upperRatio = 10000
                End If

                If _standardError > 0 Then
                    ' The z-statistic compares the log estimate with the log of the null ratio
                    ' _hypothesizedRatio. For example, B = 0.5, SE = 0.2 and kappa = 1 give z = 2.5.
                    ' GreaterThan then takes 1 - Φ(2.5) ≈ 0.0062, and LessThan takes Φ(2.5) ≈
                    ' 0.9938.
                    _zValue = (_model.B(_rowIndex2) - Math.Log(_hypothesizedRatio)) / _standardError
                    ' Only GreaterThan and LessThan assign _ratioTestPValue, just as only they
                    ' assign nullText in the title block above.
                    Select Case _alternativeHypothesis
                        Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                            _ratioTestPValue = 1 - NormalDistribution.NormalCdf(_zValue)
                        Case FENBEFEN.Enums._AlternativeHypo.LessThan
                            _ratioTestPValue = NormalDistribution.NormalCdf(_zValue)
                    End Select
                Else
                    _zValue = -1.7E+308
                    _ratioTestPValue = -1.7E+308
                End If

                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ReDim _rowValues(7)
                ' The row label is the null hypothesis text built in the title block, such as the
                ' GreaterThan string followed by the null ratio.
                _rowValues(1) = nullText

                If _expValue = 10000 Then
                    _rowValues(2) = StringTable.GetString(951562)
                Else
                    _rowValues(2) = ValueFormatter.FormatValue(_expValue, _formatStrings(7))
                End If
                If _lowerRatio = 10000 Then
                    _rowValues(3) = StringTable.GetString(951562)
                Else
                    _rowValues(3) = ValueFormatter.FormatValue(_lowerRatio, _formatStrings(7))
                End If
                If _upperRatio = 10000 Then
                    _rowValues(4) = StringTable.GetString(951562)
                Else
                    _rowValues(4) = ValueFormatter.FormatValue(_upperRatio, _formatStrings(7))
                End If
                If _zValue <> -1.7E+308 Then
                    _rowValues(5) = ValueFormatter.FormatValue(_zValue, _formatStrings(3))
                End If
                If _ratioTestPValue <> -1.7E+308 Then
                    _rowValues(6) = ValueFormatter.FormatValue(_ratioTestPValue, _formatStrings(5))
                    ' As in the 423 rows, a p-value equal to Alpha selects the second decision
                    ' string.
                    If _ratioTestPValue < _analysisData.Alpha Then
                        _rowValues(7) = StringTable.GetString(199614)
                    Else
                        _rowValues(7) = StringTable.GetString(199621)
                    End If
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _document)
            End If

            ' The two closing note lines and the section breaks are written for every procedure,
            ' whichever table layout was used.
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteCells(StringTable.GetString(962700), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(962918), 0, _document)
            ReportPrinter.WriteSectionBreaks(_document)
        End Sub

    End Class
End Namespace
