' Prints one report section built from the outputs of RegressionMethods.ComputeKendallTau, which
' is first called with N, DataY and DataRanks. The section has a title block, a section heading, a
' description line, two header rows and one result row. IsCompact chooses the variant. When it is
' 0, a two-tailed p-value step runs. Otherwise a fixed-variance correlation difference is computed
' using Amount, which is also appended to several labels. Both variants fill _rowValues2 and
' compare Probability with Offset to pick a verdict string.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder8

        Private Sub WriteKendallTauTest()
            RegressionMethods.ComputeKendallTau(CInt(_regression.N), DataY, DataRanks, Bias, Bottom)

            'Set up for the output.
            ReportSettings.PageLayout.OutputWidth = 8
            ' [Step] is reset to 0 just before the test, so the header block below runs on every
            ' call; it becomes 1 afterwards.
            [Step] = 0
            _document.FirstSectionTitle = 1

            If [Step] = 0 Then
                _document.TitleRuler = _rulers(6)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ' ApplyFormatting with 1,1 before the section title and 0,0 after it brackets the
                ' title alone.
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(957821), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
                ' The non-compact description is fixed text, while the compact one appends Amount.
                If IsCompact = 0 Then
                    ReportPrinter.WriteCells(StringTable.GetString(957482), 0, _document)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(957501) & Amount, 0, _document)
                End If
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(30), _document)
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.WriteCells("", 0, StringTable.GetString(957728), 0, _document)
                ReportPrinter.ApplyTabStops(_rulers(28), _document)
                ' Each header row has six cells, matching the six cells of the result row. The
                ' last heading of the second row embeds Offset, the same cutoff the verdict
                ' compares against.
                ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(957390), 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(201047), 0, StringTable.GetString(623777), 0, StringTable.GetString(797137), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) & Offset & StringTable.GetString(233983), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If

            [Step] = [Step] + 1

            If IsCompact = 0 Then
                ' Probability is read after this call to fill cell 5 and to choose the verdict in
                ' cell 6.
                RegressionMethods.ComputeTwoTailedPValue(DisplayMode, Bottom, Probability)
                ' ReDim clears the array on each call. Only slots 1 to 6 are filled and printed.
                ReDim _rowValues2(8)

                ' DisplayMode 0, 1 and any other value each select a different first-cell label.
                Select Case DisplayMode
                    Case 0
                        _rowValues2(1) = StringTable.GetString(957591)
                    Case 1
                        _rowValues2(1) = StringTable.GetString(957602)
                    Case Else
                        _rowValues2(1) = StringTable.GetString(957613)
                End Select
                _rowValues2(2) = ValueFormatter.FormatValue(Bias, _regression.FmtB)
                ' N goes into the row unformatted, unlike the other numeric cells, which use the
                ' FmtB, FmtT and FmtPr formats.
                _rowValues2(3) = _regression.N
                _rowValues2(4) = ValueFormatter.FormatValue(Bottom, _regression.FmtT)
                _rowValues2(5) = ValueFormatter.FormatValue(Probability, _regression.FmtPr)
                ' A Probability equal to -1.7E+308 leaves the verdict cell blank. Otherwise, with
                ' Offset 0.05, a Probability of 0.03 picks string 199614 and 0.20 picks 199621.
                If Probability <> -1.7E+308 Then
                    If Probability <= Offset Then
                        _rowValues2(6) = StringTable.GetString(199614)
                    Else
                        _rowValues2(6) = StringTable.GetString(199621)
                    End If
                Else
                    _rowValues2(6) = ""
                End If

                ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)
            Else
                ' Amount is passed along with N, DisplayMode and Bias, and is appended to the
                ' first-cell label so the row shows the value used.
                RegressionMethods.ComputeFixedVarianceCorrelationDifference(_regression.N, DisplayMode, Bias, Amount, Bottom, Probability)
                ReDim _rowValues2(8)

                Select Case DisplayMode
                    Case 0
                        _rowValues2(1) = StringTable.GetString(957624) & Amount
                    Case 1
                        _rowValues2(1) = StringTable.GetString(957633) & Amount
                    Case Else
                        _rowValues2(1) = StringTable.GetString(957642) & Amount
                End Select
                _rowValues2(2) = ValueFormatter.FormatValue(Bias, _regression.FmtB)
                _rowValues2(3) = _regression.N
                _rowValues2(4) = ValueFormatter.FormatValue(Bottom, _regression.FmtT)
                _rowValues2(5) = ValueFormatter.FormatValue(Probability, _regression.FmtPr)
                ' The verdict rule matches the non-compact branch: the sentinel gives a blank
                ' cell, otherwise at or below Offset gives one string and above it the other.
                If Probability <> -1.7E+308 Then
                    If Probability <= Offset Then
                        _rowValues2(6) = StringTable.GetString(199614)
                    Else
                        _rowValues2(6) = StringTable.GetString(199621)
                    End If
                Else
                    _rowValues2(6) = ""
                End If

                ReportPrinter.WriteRow(_rowValues2(1), 0, _rowValues2(2), 0, _rowValues2(3), 0, _rowValues2(4), 0, _rowValues2(5), 0, _rowValues2(6), 0, _document)
            End If

            ' Two blank lines close the section after the single result row.
            ReportPrinter.WriteBlankLine(_document)
            ReportPrinter.WriteBlankLine(_document)
        End Sub

        Private Sub Initialize()
        End Sub

        Private Sub Cleanup()
        End Sub

    End Class
End Namespace
