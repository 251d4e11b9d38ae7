' Writes a two-part regression report into _document: a table of 24 values from _dataValues, then
' a Durbin-Watson section. WriteReport reads state shared across the partial class, including
' _regression settings and results, _dataValues, _rulers and _covariance, and passes _document to
' every ReportPrinter call so output lands in call order. Each part switches ApplyFormatting to
' (1,1) for titles and headers and to (0,0) for body text, and calls ApplyTabStops with a ruler
' before each block of columns. When _regression.Notes is 1, sections 15 and 16 follow the two
' parts.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

    ''' <summary>
    ''' Needs _dataValues filled at indices 1 to 24 and _rulers at indices 6, 10, 11 and 12 before
    ''' it runs.
    ''' </summary>
    Private Sub WriteReport()

        ' Notes of 0 gives width 20 and any other value gives 36, so a Notes value of 2 still
        ' widens output even though the notes sections are written only for 1.
        If _regression.Notes = 0 Then
            ReportSettings.PageLayout.OutputWidth = 20
        Else
            ReportSettings.PageLayout.OutputWidth = 36
        End If

        ' ----- First Section -----

        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(StringTable.GetString(864206), 0, _document)

        ' ----- Rows ----

        ReportPrinter.ApplyFormatting(_document, 0, 0)

        ReportPrinter.AddSectionEntry(21, 21, _sectionCount, _sectionLists)

        ReportPrinter.ApplyTabStops(_rulers(10), _document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)

        ' Two header rows sit over three column pairs: the first labels only the value column of
        ' each pair, and the second labels both columns.
        ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _document)
        ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _document)

        ReportPrinter.ApplyFormatting(_document, 0, 0)

        ReportPrinter.ApplyTabStops(_rulers(11), _document)

        ' Row i shows entries i, i+8 and i+16, so eight rows cover indices 1 to 24 down each
        ' column; for i = 3 the cells are 3, 11 and 19.
        For _rowIndex2 = 1 To 8

            ' ReDim without Preserve clears the array on each row; slots 1 to 3 are used and slot
            ' 0 stays empty.
            ReDim _rowValues2(3)
            _rowValues2(1) = ValueFormatter.FormatValue(_dataValues(_rowIndex2), _regression.FmtR2)

            ' An entry equal to -1.7E+308 is still formatted and printed, but it is never tested
            ' and gets no marker.
            If _dataValues(_rowIndex2) <> -1.7000000000000001E+308 Then
                ' The second argument is N minus the entry's index, so with N = 50, row 3 passes
                ' 47, 39 and 31 for its three cells. An absolute statistic above 1.645 appends the
                ' marker string.
                If Math.Abs(RegressionMethods.ComputeFisherZStatistic(_dataValues(_rowIndex2), _regression.N - _rowIndex2)) > 1.645 Then
                    _rowValues2(1) = _rowValues2(1) & StringTable.GetString(193246)
                End If
            End If
            _rowValues2(2) = ValueFormatter.FormatValue(_dataValues(_rowIndex2 + 8), _regression.FmtR2)

            If _dataValues(_rowIndex2 + 8) <> -1.7000000000000001E+308 Then
                If Math.Abs(RegressionMethods.ComputeFisherZStatistic(_dataValues(_rowIndex2 + 8), _regression.N - _rowIndex2 - 8)) > 1.645 Then
                    _rowValues2(2) = _rowValues2(2) & StringTable.GetString(193246)
                End If
            End If
            _rowValues2(3) = ValueFormatter.FormatValue(_dataValues(_rowIndex2 + 16), _regression.FmtR2)
            If _dataValues(_rowIndex2 + 16) <> -1.7000000000000001E+308 Then
                If Math.Abs(RegressionMethods.ComputeFisherZStatistic(_dataValues(_rowIndex2 + 16), _regression.N - _rowIndex2 - 16)) > 1.645 Then
                    _rowValues2(3) = _rowValues2(3) & StringTable.GetString(193246)
                End If
            End If

            ' Index cells are passed as numbers with the Dbl flag, beside the text values.
            ReportPrinter.WriteRow(_rowIndex2, _regression.Dbl, _rowValues2(1), _regression.Dbl, _rowIndex2 + 8, _regression.Dbl, _rowValues2(2), _regression.Dbl, _rowIndex2 + 16, _regression.Dbl, _rowValues2(3), _regression.Dbl, _document)
        Next _rowIndex2

        ReportPrinter.WriteBlankLine(_document)

        If _regression.Notes = 1 Then
            RegressionMethods.WriteReportSection(15, _document)
        End If

        ' ----- Durbin Watson Test -----

        ReportPrinter.ApplyFormatting(_document, 1, 1)

        _document.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _document)

        ' MaxN is copied from settings on every call before the comparison, so a changed limit
        ' applies on the next report.
        _regression.DW.MaxN = ReportSettings.DurbinWatsonMaxN

        ' When N exceeds the limit, the test is skipped and only message lines are written,
        ' including the limit and the actual N.
        If _regression.DW.MaxN < _regression.N Then

            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(953873) & ReportSettings.DurbinWatsonMaxN & StringTable.GetString(953978), 0, _document)

            ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _document)

            ReportPrinter.WriteCells(StringTable.GetString(954163) & _regression.N, 0, _document)

            ReportPrinter.WriteBlankLine(_document)

        Else

            ' XType is set before CalcDurbinWatson, whose results are then read back from
            ' _regression.DW.
            _regression.DW.XType = 1
            ChartDrawer.CalcDurbinWatson(CInt(_regression.N), 1, _regression.NoInt, DataY, _covariance, _regression.DW)

            ReportPrinter.ApplyTabStops(_rulers(12), _document)

            With _regression.DW
                ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(954262), 0, _document)
                ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(954301), 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)

                ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(.DW, StringTable.GetString(894553)), _regression.Dbl, _document)

                ' Each probability gets a label: a negative value gives a blank, a value below
                ' Alpha1 the first label, and any other value the second. With Alpha1 = 0.05, 0.03
                ' takes the first label and 0.05 the second.
                If .PosProb < 0 Then
                    _rowLabel = ""
                ElseIf .PosProb < _regression.Alpha1 Then
                    _rowLabel = StringTable.GetString(199614)
                Else
                    _rowLabel = StringTable.GetString(199621)
                End If

                ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(.PosProb, _regression.FmtPr), _regression.Dbl, _rowLabel, 0, _document)

                If .NegProb < 0 Then
                    _rowLabel = ""
                ElseIf .NegProb < _regression.Alpha1 Then
                    _rowLabel = StringTable.GetString(199614)
                Else
                    _rowLabel = StringTable.GetString(199621)
                End If

                ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(.NegProb, _regression.FmtPr), _regression.Dbl, _rowLabel, 0, _document)
            End With

            ReportPrinter.WriteBlankLine(_document)

            If _regression.Notes = 1 Then
                RegressionMethods.WriteReportSection(16, _document)
            End If

        End If

    End Sub

End Class
End Namespace
