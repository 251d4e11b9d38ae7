' Formats Deming regression output for one group as two plain-text tables in the shared
' _textDocument. Each routine sets the page layout, writes the title block, then a section title
' and header row in emphasized formatting. It then fills a 1-based string grid from
' _regression.Group(GroupIndex) and prints that grid row by row. When
' _regression.NumGroupingLevels exceeds 1, each title gains the group column name and that group's
' label, so callers run these once per group index.
Namespace Reporting
    Partial Friend NotInheritable Class DemingRegressionReport2

        ''' <summary>
        ''' Prints the variables and coefficients table: variable labels sit in columns 1–2 and N,
        ''' Beta(0) and Beta(1) in columns 3–4, sharing rows.
        ''' </summary>
        Private Sub WriteRegressionTable(ByVal GroupIndex As Integer)

            ' With grouping the grid needs a fourth row, so NRows is 4 and OutputWidth becomes 4 +
            ' 5 = 9; without grouping it is 3 and 8.
            Dim NRows As Integer = 3
            If (_regression.NumGroupingLevels > 1) Then
                NRows = NRows + 1
            End If

            'Style the page
            ReportSettings.PageLayout.OutputWidth = NRows + 5
            _textDocument.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_textDocument)
            ' Body columns use the same ruler as the title block, so header and value cells line
            ' up under one set of tab stops.
            ReportPrinter.ApplyTabStops(_rulers(1), _textDocument)

            Dim TempStr(,) As String
            Dim I As Integer
            Dim J As Integer
            Dim Nr As Integer
            Dim Row As Integer

            ' Formatting (1,1) covers the section title and header row; it is switched back to
            ' (0,0) before any data rows are written.
            ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
            _textDocument.FirstSectionTitle = 1

            'Title
            ReportPrinter.WriteSectionTitle(StringTable.GetString(634084) & If(_regression.NumGroupingLevels > 1, StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(GroupIndex), False), ""), 0, _textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)

            'Write the Column Headers.
            ReportPrinter.ApplyTabStops(_rulers(1), _textDocument)
            ' The header repeats the same two labels twice, one label/value pair for each half of
            ' the table.
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, _textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 0, 0)

            ' Index 0 in both dimensions is left unused; rows run 1..NRows and columns 1..4.
            ReDim TempStr(NRows, 4)

            With _regression.Group(GroupIndex)
                Nr = 1
                I = 1 : J = 2
                TempStr(Nr, I) = StringTable.GetString(713617) : TempStr(Nr, J) = ProgressReporter.MakePrintable(_xColumnName, 17)

                Nr = Nr + 1
                TempStr(Nr, I) = StringTable.GetString(713797) : TempStr(Nr, J) = ProgressReporter.MakePrintable(_yColumnName, 17)
                Nr = Nr + 1

                If (_regression.NumGroupingLevels > 1) Then
                    ' The value names the grouping column only when NumGroupingVars is positive;
                    ' otherwise a fixed string is shown.
                    TempStr(Nr, I) = StringTable.GetString(695047) : TempStr(Nr, J) = If(_regression.NumGroupingVars > 0, _groupColumnName, StringTable.GetString(165885))
                    Nr = Nr + 1
                End If

                ' Nr is reset to 1 so the statistics fill the right-hand pair beside the variable
                ' rows rather than below them.
                Nr = 1 : I = 3 : J = 4
                TempStr(Nr, I) = StringTable.GetString(867857) : TempStr(Nr, J) = CStr(.N)

                Nr = Nr + 1 : TempStr(Nr, I) = StringTable.GetString(1178240) : TempStr(Nr, J) = ValueFormatter.FormatValue(.Beta(0), _numberFormat.Beta)
                Nr = Nr + 1 : TempStr(Nr, I) = StringTable.GetString(1178267) : TempStr(Nr, J) = ValueFormatter.FormatValue(.Beta(1), _numberFormat.Beta)
            End With

            ' Each grid row becomes one four-cell line; cells never assigned above stay Nothing in
            ' the array.
            For Row = 1 To NRows
                ReportPrinter.WriteCells(TempStr(Row, 1), 0, TempStr(Row, 2), 0, TempStr(Row, 3), 0, TempStr(Row, 4), 0, _textDocument)
            Next Row

            ReportPrinter.WriteBlankLine(_textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)
        End Sub

        ''' <summary>
        ''' Prints side-by-side descriptive statistics for both variables of the group, using its
        ''' own ruler instead of _rulers(1) for the body.
        ''' </summary>
        Private Sub WriteSummaryStatistics(ByVal GroupIndex As Integer)
            Dim MyRuler As ReportTypes.RulerType
            Dim Weights() As Double
            ' Twelve rows: six moment rows, one gap row and five order statistics; OutputWidth
            ' therefore becomes 17.
            Dim NRows As Integer = 12

            'Style the page
            ReportSettings.PageLayout.OutputWidth = NRows + 5
            _textDocument.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_textDocument)
            ReportPrinter.ApplyTabStops(_rulers(1), _textDocument)

            Dim TempStr(,) As String
            Dim Nr As Integer
            Dim Row As Integer

            ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
            _textDocument.FirstSectionTitle = 1

            'Title
            ReportPrinter.WriteSectionTitle(StringTable.GetString(201097) & If(_regression.NumGroupingLevels > 1, StringTable.GetString(920663) & _groupColumnName & StringTable.GetString(567839) & ValueFormatter.FormatLabel(_regression.GroupingLabels(GroupIndex), False), ""), 0, _textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)

            'Write the Column Headers.
            Weights = New Double() {0, 0.5, 1.5, 1.5, 1.4, 0.9, 1, 1, 0.4, 0.2}
            ' Preset 1 combined with the weight array builds the local MyRuler, which supplies the
            ' tab stops for the headers and data rows.
            ReportPrinter.ApplyRulerPreset(1, Weights, MyRuler)
            ReportPrinter.ApplyTabStops(MyRuler, _textDocument)

            ' Three header cells match the three grid columns: a label and one value per variable.
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(352851), 0, StringTable.GetString(352848), 0, _textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 0, 0)

            ReDim TempStr(NRows, 3)

            With _regression.Group(GroupIndex)
                Nr = 1
                ' Row 1 holds the two column names, passed through MakePrintable with 17.
                TempStr(Nr, 1) = StringTable.GetString(340341) : TempStr(Nr, 2) = ProgressReporter.MakePrintable(_xColumnName, 17) : TempStr(Nr, 3) = ProgressReporter.MakePrintable(_yColumnName, 17)

                ' N is the same count for both variables, so it is repeated.
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(191240) : TempStr(Nr, 2) = .N.ToString() : TempStr(Nr, 3) = .N.ToString()
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(204463) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YMean, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XMean, _numberFormat.Mean)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(670495) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.SDY, _numberFormat.SD) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.SDX, _numberFormat.SD)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(671772) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.StdErrY, _numberFormat.SD) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.StdErrX, _numberFormat.SD)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(413761) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.COVY, _numberFormat.COV) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.COVX, _numberFormat.COV)

                ' Adding 2 skips row 7, leaving it unassigned as a separator between the spread
                ' rows and the minimum to maximum rows.
                Nr = Nr + 2 : TempStr(Nr, 1) = StringTable.GetString(81888) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YMin, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XMin, _numberFormat.Mean)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(1178286) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YQ1, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XQ1, _numberFormat.Mean)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(11433) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YMedian, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XMedian, _numberFormat.Mean)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(1178315) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YQ3, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XQ3, _numberFormat.Mean)
                Nr = Nr + 1 : TempStr(Nr, 1) = StringTable.GetString(81903) : TempStr(Nr, 2) = ValueFormatter.FormatValue(.YMax, _numberFormat.Mean) : TempStr(Nr, 3) = ValueFormatter.FormatValue(.XMax, _numberFormat.Mean)
            End With

            ' Rows 1 to 12 are written in order, including the skipped row 7.
            For Row = 1 To NRows
                ReportPrinter.WriteCells(TempStr(Row, 1), 0, TempStr(Row, 2), 0, TempStr(Row, 3), 0, _textDocument)
            Next Row

            ReportPrinter.WriteBlankLine(_textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)
        End Sub
    End Class
End Namespace
