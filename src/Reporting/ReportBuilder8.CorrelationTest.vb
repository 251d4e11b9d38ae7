' Writes one section of a report that tests a regression's correlation coefficient. A header block
' is written first: a title, then column-heading rows laid out on ruler tab stops. Then one data
' row is computed and written. IsCompact picks the layout and the calculation. When it is 0, the
' section has seven columns, and a t statistic and probability come from ComputeCorrelationBounds.
' Otherwise it has eight columns built around Amount, and the values come from
' ComputeCorrelationDifferenceTest.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder8

        Private Sub WriteCorrelationTest()

            ReportSettings.PageLayout.OutputWidth = 8
            [Step] = 0

            'Report column label.
            _document.FirstSectionTitle = 1
            ' Because Step is reset to 0 just above, the header block runs on every call.
            If [Step] = 0 Then

                ' The title block uses ruler 6. The section title that follows uses the tab stops
                ' of ruler 1.
                _document.TitleRuler = _rulers(6)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.WriteTitleBlock(_document)
                Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ' ApplyFormatting with 1, 1 switches a formatting mode on for titles and headings.
                ' The 0, 0 calls switch it back off before plain text and data.
                Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(957417), 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 0, 0)

                ' With IsCompact at 0 the section tests Corr on its own. Otherwise Amount appears
                ' in both the heading and the row label.
                If IsCompact = 0 Then

                    Call ReportPrinter.WriteCells(StringTable.GetString(957482), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.ApplyTabStops(_rulers(26), _document)
                    Call ReportPrinter.WriteBlankLine(_document)
                    ' These two heading rows each have seven cells, one for each of the seven
                    ' values written further down. Offset is placed inside the last heading cell.
                    Call ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(803074), 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(821278), 0, StringTable.GetString(800643), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) + CStr(Offset) + StringTable.GetString(233983), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)

                Else

                    Call ReportPrinter.WriteCells(StringTable.GetString(957501) + CStr(Amount), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.ApplyTabStops(_rulers(29), _document)
                    ' This six-cell row sits under ruler 29 above the column headings. Ruler 27 is
                    ' then applied so that the eight-cell heading rows line up with the
                    ' eight-value data row.
                    Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(201047), 0, "", 0, StringTable.GetString(957518), 0, _document)
                    Call ReportPrinter.ApplyTabStops(_rulers(27), _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(803074), 0, "", 0, StringTable.GetString(364478), 0, StringTable.GetString(796544), 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) + CStr(Offset) + StringTable.GetString(233983), 0, StringTable.GetString(797137), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) + CStr(Offset) + StringTable.GetString(233983), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)

                End If

            End If
            [Step] = [Step] + 1


            'Calculate the output values.
            If IsCompact = 0 Then

                ' N, DisplayMode and Corr go in. TStatistic and ProbabilityValue are read back
                ' afterwards as the results of this call.
                Call RegressionMethods.ComputeCorrelationBounds(_regression.N, DisplayMode, _regression.Corr, TStatistic, ProbabilityValue)
                ' The array has indices 0 to 8. Slot 0 is never filled, and this branch fills
                ' slots 1 to 7.
                ReDim _rowValues2(8)

                ' Any DisplayMode other than 0 or 1 falls through to the third label.
                Select Case DisplayMode
                    Case 0
                        _rowValues2(1) = StringTable.GetString(957591)
                    Case 1
                        _rowValues2(1) = StringTable.GetString(957602)
                    Case Else
                        _rowValues2(1) = StringTable.GetString(957613)
                End Select

                _rowValues2(2) = ValueFormatter.FormatValue(_regression.Corr, _regression.FmtB)
                _rowValues2(3) = _regression.N
                ' This is the usual n − 2 degrees of freedom for a correlation t test. For
                ' example, N = 30 gives 28.
                _rowValues2(4) = _regression.N - 2
                _rowValues2(5) = ValueFormatter.FormatValue(TStatistic, _regression.FmtT)
                _rowValues2(6) = ValueFormatter.FormatValue(ProbabilityValue, _regression.FmtPr)
                ' The comparison is inclusive. With Offset at 0.05, a probability of exactly 0.05
                ' gets the first string and 0.0501 gets the second.
                If ProbabilityValue <= Offset Then
                    _rowValues2(7) = StringTable.GetString(199614)
                Else
                    _rowValues2(7) = StringTable.GetString(199621)
                End If

                Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _rowValues2(7), 0, _document)

            Else

                ' The tolerance 0.00001 and the final 0 are fixed here. After the call, _pValue,
                ' _intercept and _slope are read as its results.
                Call RegressionMethods.ComputeCorrelationDifferenceTest(_regression.N, DisplayMode, _regression.Corr, Amount, _pValue, _intercept, _slope, 0.00001, 0)
                ReDim _rowValues2(8)

                Select Case DisplayMode
                    Case 0
                        _rowValues2(1) = StringTable.GetString(957624) + CStr(Amount)
                    Case 1
                        _rowValues2(1) = StringTable.GetString(957633) + CStr(Amount)
                    Case Else
                        _rowValues2(1) = StringTable.GetString(957642) + CStr(Amount)
                End Select

                _rowValues2(2) = ValueFormatter.FormatValue(_regression.Corr, _regression.FmtB)
                ' There is no degrees-of-freedom column in this branch, so _pValue moves up to
                ' column 4.
                _rowValues2(3) = _regression.N
                _rowValues2(4) = ValueFormatter.FormatValue(_pValue, _regression.FmtPr)
                If _pValue <= Offset Then
                    _rowValues2(5) = StringTable.GetString(199614)
                Else
                    _rowValues2(5) = StringTable.GetString(199621)
                End If
                ' _intercept uses the T format. _slope uses the probability format and is checked
                ' against Offset with the same inclusive rule as _pValue, which fills a second
                ' decision cell in column 8.
                _rowValues2(6) = ValueFormatter.FormatValue(_intercept, _regression.FmtT)
                _rowValues2(7) = ValueFormatter.FormatValue(_slope, _regression.FmtPr)
                If _slope <= Offset Then
                    _rowValues2(8) = StringTable.GetString(199614)
                Else
                    _rowValues2(8) = StringTable.GetString(199621)
                End If

                Call ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _rowValues2(7), 0, _rowValues2(8), 0, _document)

            End If

            ' Two blank lines end the section, separating it from the next.
            Call ReportPrinter.WriteBlankLine(_document)

            Call ReportPrinter.WriteBlankLine(_document)

        End Sub

    End Class
End Namespace
