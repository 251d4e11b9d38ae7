' Writes two paginated tables into a report sheet, one row per item. In each loop pass,
' ComputePeriodStats supplies the current item and TableBuilder.AdvanceCounter steps to the next.
' WriteSpearmanSection prints a five-column table headed by WriteTitleBlock and, when Attempt is
' set, two closing text lines. BuildPrimaryReport prints an eight-column table headed by
' WritePrimaryHeader. Both share _rowValues, _rowsWritten and _rowsPerPage as paging state, print
' every row only when _showDetails is on, and clear ResultText, XmlTag and _footer on exit.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

#Region "Variables Initialization"
#End Region

#Region "Vs"

    Private Sub WriteSpearmanSection()
        _sheet.FirstSectionTitle = 1
        ' The width is 9 plus one per sample, so 4 samples give 13, or 16 when Attempt adds 3.
        ReportSettings.PageLayout.OutputWidth = 9 + _sampleCount
        If Attempt Then
            ReportSettings.PageLayout.OutputWidth += 3
        End If

        _rowsPerPage = 10
        ' Starting the counter at _rowsPerPage counts the header as already used. With a PageLimit
        ' of 50, the break comes on the 41st counted row, when the counter reaches 51.
        _rowsWritten = _rowsPerPage

        ' ReDim without Preserve gives fresh slots 0 to 11, and slot 1 is passed to WriteRow but
        ' never assigned in this method.
        ReDim _rowValues(11)
        WriteTitleBlock()
        LoadFactors()

        ' The loop runs _sampleCount + 1 passes. ComputePeriodStats must run before the row is
        ' filled and AdvanceCounter last, because each pass reads _itemIndex as left by that pair.
        For IterationCount = 1 To _sampleCount + 1

            ComputePeriodStats()

            _sampleSize = ColumnIndices(_itemIndex)

            _rowValues(2) = _sampleSize
            _rowValues(3) = ValueFormatter.FormatValue(CandidateModels(_itemIndex).Spearman, AppraisalFormat.Corr)
            _rowValues(4) = ValueFormatter.FormatValue(Communalities(_itemIndex), AppraisalFormat.PVals)

            ' The non-short-circuit And evaluates both tests. A value equal to MissingValue always
            ' gets the second status string, whatever its size.
            If Communalities(_itemIndex) <> MissingValue And Communalities(_itemIndex) < MinValue Then
                _rowValues(5) = StringTable.GetString(199614)
            Else
                _rowValues(5) = StringTable.GetString(199621)
            End If
            ' With details on, a blank line precedes the item-0 row and is counted toward the
            ' page.
            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten += 1
            End If
            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), 0, _sheet)
            ElseIf _itemIndex = 0 Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), 0, _sheet)
            End If
            ' The counter advances only on passes that print a row, not when _showDetails is off
            ' and _itemIndex is not 0.
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten += 1
            If _rowsWritten > ReportSettings.PageLayout.PageLimit Then
                ' A new header is written only while a later pass remains. With _sampleCount 5,
                ' passes 5 and 6 never trigger one even past the limit.
                If IterationCount < _sampleCount Then
                    WriteTitleBlock()
                    _rowsWritten = _rowsPerPage
                End If
            End If
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)
        Next

        If Attempt Then
            ' The two closing lines need room; if the counter is within 3 of the limit, a title
            ' block is written instead of a blank line.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit - 3 Then
                ReportPrinter.WriteTitleBlock(_sheet)
            Else
                ReportPrinter.WriteBlankLine(_sheet)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(1304731), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1304941), 0, _sheet)
        End If
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)

        ' Clearing these shared fields stops their text from carrying into whatever is written
        ' next.
        ResultText = ""
        XmlTag = ""
        _footer = ""
    End Sub
#End Region

#Region "Bs"

    ''' <summary>
    ''' Writes the title block and a four-row stacked caption for BuildPrimaryReport. It is called
    ''' again at each page break, so every page repeats the same column heads.
    ''' </summary>
    Private Sub WritePrimaryHeader()
        _sheet.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_sheet)
        ReportPrinter.ApplyFormatting(_sheet, 1, 1)

        ReportPrinter.WriteSection(StringTable.GetString(1305155), StringTable.GetString(1305250), 0, _sheet)
        ' Ruler 7 is applied before the caption rows so they and the data rows below share its tab
        ' positions.
        ReportPrinter.SetRulerEightTabStops(_rulers(7), 9, 0.5, 2.0#, 2.9, 3.7, 4.5, 5.6, 6.4, 7.2, 7.4, 0, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(7), _sheet)
        ReportPrinter.WriteBlankLine(_sheet)

        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1305319), 0, StringTable.GetString(800326), 0, "", 0, StringTable.GetString(956296), 0, StringTable.GetString(800326), 0, _sheet)


        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(201047), 0, StringTable.GetString(83496), 0, "", 0, StringTable.GetString(805532), 0, StringTable.GetString(83496), 0, _sheet)
        ReportPrinter.WriteRow(HeaderText2, 0, "", 0, StringTable.GetString(803074), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, StringTable.GetString(956296), 0, StringTable.GetString(348075), 0, StringTable.GetString(1303296), 0, _sheet)
        ' Two columns append FootnoteText between the same two fixed strings, so the footnote
        ' shows under both halves of the table.
        ReportPrinter.WriteRow(FooterText, 0, StringTable.GetString(623777), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) + FootnoteText + StringTable.GetString(36888), 0, StringTable.GetString(201047), 0, StringTable.GetString(817308), 0, StringTable.GetString(1119113) + FootnoteText + StringTable.GetString(36888), 0, _sheet)

        ReportPrinter.ApplyFormatting(_sheet, 0, 0)
    End Sub
#End Region

#Region "Rs"
    Private Sub BuildPrimaryReport()
        _sheet.FirstSectionTitle = 1
        ' The width is 7 plus one per sample, with no extra columns for Attempt as in the Spearman
        ' section.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount


        _rowsPerPage = 10
        _rowsWritten = _rowsPerPage

        ReDim _rowValues(11)

        WritePrimaryHeader()
        LoadFactors()

        For IterationCount = 1 To _sampleCount + 1

            ComputePeriodStats()

            _sampleSize = ColumnIndices(_itemIndex)

            _rowValues(2) = _sampleSize

            _rowValues(3) = ValueFormatter.FormatValue(PrimaryRegressions(_itemIndex).Corr, AppraisalFormat.Corr)
            _rowValues(4) = ValueFormatter.FormatValue(PrimaryRegressions(_itemIndex).TProb(1), AppraisalFormat.PVals)
            _rowValues(5) = PrimaryRegressions(_itemIndex).Decision(1)

            _rowValues(6) = ValueFormatter.FormatValue(PrimaryRegressions(_itemIndex).Spearman, AppraisalFormat.Corr)
            _rowValues(7) = ValueFormatter.FormatValue(Loadings(_itemIndex), AppraisalFormat.PVals)
            ' The cutoff here is FootnoteValue rather than MinValue, and MissingValue again falls
            ' to the second status string.
            If Loadings(_itemIndex) <> MissingValue And Loadings(_itemIndex) < FootnoteValue Then
                _rowValues(8) = StringTable.GetString(199614)
            Else
                _rowValues(8) = StringTable.GetString(199621)
            End If


            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten += 1
            End If
            If _showDetails Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)
            ElseIf _itemIndex = 0 Then
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _decimalPlaces, _rowValues(3), _decimalPlaces, _rowValues(4), _decimalPlaces, _rowValues(5), _decimalPlaces, _rowValues(6), _decimalPlaces, _rowValues(7), _decimalPlaces, _rowValues(8), _decimalPlaces, _sheet)
            End If


            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten += 1
            If _rowsWritten > ReportSettings.PageLayout.PageLimit Then
                ' As in the Spearman section, the header is repeated only while IterationCount is
                ' below _sampleCount.
                If IterationCount < _sampleCount Then
                    WritePrimaryHeader()
                    _rowsWritten = _rowsPerPage
                End If
            End If

            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)

        Next
        ' Two blank lines close the table with no trailing text block.
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)

        ResultText = ""
        XmlTag = ""
        _footer = ""
    End Sub
#End Region

End Class
End Namespace
