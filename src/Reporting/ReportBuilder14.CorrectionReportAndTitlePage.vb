' Builds a table of per-row event counts with percentages, cumulative percentages and ratios, and
' also writes a title page. BuildCorrectionReport fills the shared Table settings, header arrays
' and ResultTable from the event counts in _model.Mat, then hands them all to
' MatrixPrinter.PrintMatrix. ReportKind picks both the row count and which count array is read.
' BuildTitlePage writes a title block, a section title and two header rows using ReportPrinter
' calls against _document.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder14

        Private Sub BuildCorrectionReport()
            Dim LRules As ReportTypes.RulerType

            With _panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(608804))
            End With

            ' The output width is four more than _model.NAX1.
            ReportSettings.PageLayout.OutputWidth = 4 + _model.NAX1

            MatrixPrinter.ResetPrintType(Table)
            With Table
                .Page = _document.Ptt
                ' ReportKind 1 reads CorrEv over NAX rows. Any other value reads AxxEv over NAX+1
                ' rows and uses a different section entry.
                If ReportKind = 1 Then
                    RowCount = _model.NAX
                    .SectionTitle = StringTable.GetString(862864)
                    ReportPrinter.AddSectionEntry(86, 73, _sectionIndex, _sectionLists)
                Else
                    .SectionTitle = SectionTitles(160)
                    ReportPrinter.AddSectionEntry(87, 160, _sectionIndex, _sectionLists)
                    RowCount = _model.NAX + 1
                End If
                .NumRows = RowCount
                .Dbl = DoubleSpaced
                .NumColumns = 4
                .MaxRows = ReportSettings.PageLayout.PageLimit
                .MaxColumns = 4
                .ColFormat(1) = _model.Fmt(3)
                .ColFormat(2) = _model.Fmt(7)
                .ColFormat(3) = _model.Fmt(7)
                .ColFormat(4) = _model.Fmt(7)
                .NumHeaders = 2
                .BoldHeaders = True
                .UnderlineHeaders = True
                .MatFormat = 1
                ' The same ruler is given to labels and data so that header and value columns line
                ' up.
                ReportPrinter.SetRulerSixTabStops(LRules, 7, 0.5, 1.75, 2.75, 3.75, _
                                                    4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)

                .LabelRuler = LRules
                .DataRuler = LRules
                .CornerText2 = StringTable.GetString(808514)
            End With

            ' These arrays use indices 1 to 4 and leave index 0 unused. TopHeaders(1) is never
            ' set, and the corner text fills that spot instead.
            ReDim TopHeaders(4)
            ReDim SideHeaders(4)
            TopHeaders(2) = StringTable.GetString(821283)
            TopHeaders(3) = StringTable.GetString(802546)
            TopHeaders(4) = StringTable.GetString(852012)

            SideHeaders(1) = StringTable.GetString(805030)
            SideHeaders(2) = StringTable.GetString(804509)
            SideHeaders(3) = StringTable.GetString(804509)
            SideHeaders(4) = StringTable.GetString(131302)

            ' RowCount sizes both arrays, so it must be set before this point.
            ReDim RowNumbers(RowCount)
            ReDim ResultTable(RowCount, 4)

            ' Event counts are totalled in a first pass so that the second pass can turn each row
            ' into a percentage.
            TotalEvents = 0
            For _rowIndex = 1 To RowCount
                If ReportKind = 1 Then
                    TotalEvents = TotalEvents + _model.Mat.CorrEv(_rowIndex)
                Else
                    TotalEvents = TotalEvents + _model.Mat.AxxEv(_rowIndex)
                End If
            Next _rowIndex

            CumulativePercent = 0
            ' Starting at 1 keeps MaxRatio at or above row 1's own ratio, which is always 1 when
            ' row 1 is nonzero.
            MaxRatio = 1
            For _rowIndex = 1 To RowCount
                RowNumbers(_rowIndex) = Format(_rowIndex, "")
                If ReportKind = 1 Then
                    ResultTable(_rowIndex, 1) = _model.Mat.CorrEv(_rowIndex)
                Else
                    ResultTable(_rowIndex, 1) = _model.Mat.AxxEv(_rowIndex)
                End If

                ' If the total is zero, columns 2 and 3 are left unset. For example, counts of 50,
                ' 30 and 20 give percentages of 50, 30 and 20 and cumulative values of 50, 80 and
                ' 100.
                If TotalEvents > 0 Then
                    ResultTable(_rowIndex, 2) = CDbl(ResultTable(_rowIndex, 1) / TotalEvents * 100)
                    CumulativePercent = CumulativePercent + ResultTable(_rowIndex, 2)
                    ResultTable(_rowIndex, 3) = CumulativePercent
                End If

                ' Column 4 is row 1's count divided by this row's count, so 50/20 gives 2.5. A
                ' zero count gets 9999.9999, which also pushes MaxRatio past 1000.
                If ResultTable(_rowIndex, 1) > 0 Then
                    ResultTable(_rowIndex, 4) = ResultTable(1, 1) / ResultTable(_rowIndex, 1)
                Else
                    ResultTable(_rowIndex, 4) = 9999.9999
                End If

                If ResultTable(_rowIndex, 4) > MaxRatio Then MaxRatio = ResultTable(_rowIndex, 4)
            Next _rowIndex

            ' The footer text depends on the largest ratio, with thresholds at 1000 and 100.
            If MaxRatio >= 1000 Then
                Table.Footer1 = StringTable.GetString(852388)
            ElseIf MaxRatio >= 100 Then
                Table.Footer1 = StringTable.GetString(852232)
            Else
                Table.Footer1 = StringTable.GetString(852086)
            End If

            MatrixPrinter.PrintMatrix(0, Table, ResultTable, RowNumbers, TopHeaders, SideHeaders, _document)

            ReportPrinter.WriteBlankLine(_document)
        End Sub

        Private Sub BuildTitlePage(ByVal Titl As String)
            Dim LRules As ReportTypes.RulerType

            ' LRules is used only for the header rows below. The title block itself uses
            ' _rulers(2).
            ReportPrinter.SetRulerSixTabStops(LRules, 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7, 0, 1, 0, 1, 1, 1, 1)
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)

            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ' Formatting set here stays on for the title and header rows, then is reset to 0, 0 at
            ' the end so later output is not affected.
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteSectionTitle(Titl, 0, _document)
            ReportPrinter.WriteBlankLine(_document)

            ReportPrinter.ApplyTabStops(LRules, _document)
            ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
        End Sub
    End Class
End Namespace
