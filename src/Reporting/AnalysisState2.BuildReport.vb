' Writes a paged table of per-item statistics, one pass per sample plus one, formatting
' correlation, p-value, decision, Spearman value, score and a score label into the shared
' _rowValues array. Rows are written for every item when _showDetails is set, otherwise only for
' item 0. _rowsWritten tracks page fill and triggers WriteSecondHeader when PageLimit is passed.
' WriteResultsHeader sets tab stops and writes the section title and column-title rows.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

    Private Sub BuildReport()

        _sheet.FirstSectionTitle = 1

        ' Seven fixed columns plus one per sample, e.g. 5 samples give a width of 12.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount

        _rowsPerPage = 10
        ' Starting at _rowsPerPage counts the header block as used rows, so the first page holds
        ' fewer data rows than PageLimit.
        _rowsWritten = _rowsPerPage
        ' Twelve slots, indices 0 to 11, reused by every pass, so each row overwrites the previous
        ' values.
        _rowValues = New Object(11) {}
        Call WriteSecondHeader()
        Call LoadFactors()

        ' Runs _sampleCount + 1 times, e.g. 3 samples give 4 passes.
        For IterationCount = 1 To _sampleCount + 1

            Call ComputePeriodStats()
            _sampleSize = ColumnIndices(_itemIndex)

            _rowValues(2) = _sampleSize
            _rowValues(3) = ValueFormatter.FormatValue(FullModels(_itemIndex).Corr, AppraisalFormat.Corr)
            _rowValues(4) = ValueFormatter.FormatValue(FullModels(_itemIndex).TProb(1), AppraisalFormat.PVals)
            _rowValues(5) = FullModels(_itemIndex).Decision(1)
            _rowValues(6) = ValueFormatter.FormatValue(FullModels(_itemIndex).Spearman, AppraisalFormat.Corr)
            _rowValues(7) = ValueFormatter.FormatValue(Scores(_itemIndex), AppraisalFormat.PVals)

            ' And does not short-circuit, so both tests run. A score equal to MissingValue takes
            ' the second label even if it is below NoteValue.
            If Not Scores(_itemIndex) = MissingValue And Scores(_itemIndex) < NoteValue Then
                _rowValues(8) = StringTable.GetString(199614)
            Else
                _rowValues(8) = StringTable.GetString(199621)
            End If


            ' The blank line is counted so pagination stays in step with the printed lines.
            If _itemIndex = 0 Then
                If _showDetails Then


                    ReportPrinter.WriteBlankLine(_sheet)
                    _rowsWritten = _rowsWritten + 1


                End If
            End If

            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces,
                                       _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)

            Else

                If _itemIndex = 0 Then

                    ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces,
                                           _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)
                End If
            End If
            ' This counts only the passes that wrote a row above.
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten = _rowsWritten + 1
            ' Only passes below _sampleCount can start a new page, e.g. with 3 samples, passes 3
            ' and 4 never print a header.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit AndAlso IterationCount < _sampleCount Then
                Call WriteSecondHeader()
                _rowsWritten = _rowsPerPage
            End If

            Call TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)

        Next
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)

        ResultText = ""
        XmlTag = ""
        _footer = ""

    End Sub


    Private Sub WriteResultsHeader()

        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)

        ' Eleven stops at 0.5, then 2 to 7.4 in steps of 0.6, one per table column.
        ReportPrinter.SetRulerTenTabStops(_rulers(7), 11, 0.5, 2, 2.6, 3.2, 3.8, 4.4, 5, 5.6, 6.2, 6.8, 7.4, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ' Formatting set with 1,1 here is reset with 0,0 after the header rows.
        Call ReportPrinter.ApplyFormatting(_sheet, 1, 1)
        ReportPrinter.WriteSection(StringTable.GetString(1305755), StringTable.GetString(1305755), 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, "", 0, "", 0, StringTable.GetString(1305812) + GridStepText + StringTable.GetString(1305883), 0, _sheet)


        ' Column-title row with FooterText and ten string-table titles, one per remaining tab
        ' stop.
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, _
                               StringTable.GetString(1305964), 0, _
                               StringTable.GetString(1305973), 0, _
                               StringTable.GetString(1305982), 0, _
                               StringTable.GetString(1305989), 0, _
                               StringTable.GetString(1305996), 0, _
                               StringTable.GetString(1306003), 0, _
                               StringTable.GetString(1306010), 0, _
                               StringTable.GetString(1306017), 0, _
                               StringTable.GetString(1306024), 0, _sheet)

        ReportPrinter.ApplyFormatting(_sheet, 0, 0)


    End Sub


End Class
End Namespace
