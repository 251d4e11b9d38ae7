' Writes three report sections for one grouping level d: a coefficient test table, a group header
' and an observation listing. Each section sets the page output width, writes a title block and
' applies formatting and tab stops through ReportPrinter before writing rows into the shared
' Document. Section titles get a grouping-label suffix only when the regression has more than one
' grouping level. Rows are built in the shared RowValues array, using elements 1 through 7.
Namespace Reporting
    Partial Friend NotInheritable Class DemingRegressionReport

        Private Sub WriteCoefficientTests(ByVal d As Integer)
            Dim line As String

            ReportSettings.PageLayout.OutputWidth = 12
            Document.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            ReportPrinter.ApplyTabStops(Rulers(4), Document)

            Document.FirstSectionTitle = 1
            ' The suffix is added only when NumGroupingLevels exceeds 1. With a single level the
            ' title is just the base string followed by an empty string.
            line = StringTable.GetString(714213) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False), "")
            ReportPrinter.WriteSectionTitle(line, 0, Document)
            ReportPrinter.ApplyTabStops(Rulers(4), Document)
            ReportPrinter.ApplyFormatting(Document, 1, 0)

            ' Writes three seven-column header rows. The last cell of the third row has the
            ' current Alpha_Test value placed between two strings.
            ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(892831), 0, StringTable.GetString(714068), 0, StringTable.GetString(119935), 0, StringTable.GetString(340985), 0, StringTable.GetString(553478), 0, StringTable.GetString(892831), 0, Document)
            ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(796405), 0, StringTable.GetString(894117), 0, StringTable.GetString(119935), 0, StringTable.GetString(340985), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, Document)
            ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1000221), 0, StringTable.GetString(894136), 0, StringTable.GetString(797856), 0, StringTable.GetString(899368), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & Regression.Alpha_Test & StringTable.GetString(233983), 0, Document)

            ReportPrinter.ApplyFormatting(Document, 0, 0)

            With Regression.Group(d)
                ' ReDim without Preserve gives a fresh eight-element array with every element
                ' empty, so no values from an earlier row or group carry over. Index 0 is never
                ' used.
                ReDim RowValues(7)
                RowValues(1) = StringTable.GetString(1000240)
                RowValues(2) = ValueFormatter.FormatValue(.Beta(0), DecimalFormat.Beta)
                RowValues(3) = ValueFormatter.FormatValue(.BetaSE(0), DecimalFormat.SD)
                RowValues(4) = .DF
                RowValues(5) = ValueFormatter.FormatValue(.TStat(0), DecimalFormat.TS)
                RowValues(6) = ValueFormatter.FormatValue(.PValue(0), DecimalFormat.Prob)
                ' The comparison is strict. With Alpha_Test 0.05, a p-value of 0.03 selects the
                ' first string, while 0.05 exactly selects the second.
                RowValues(7) = If(.PValue(0) < Regression.Alpha_Test, StringTable.GetString(199614), StringTable.GetString(199621))
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)

                ' Clearing the array again makes this follow-up row print only its label in column
                ' 1. The other six cells stay empty.
                ReDim RowValues(7)
                RowValues(1) = StringTable.GetString(1000275)
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)
                ReportPrinter.WriteBlankLine(Document)

                ' No ReDim is needed here because all seven cells are overwritten before the row
                ' is written.
                RowValues(1) = StringTable.GetString(1000302)
                RowValues(2) = ValueFormatter.FormatValue(.Beta(1), DecimalFormat.Beta)
                RowValues(3) = ValueFormatter.FormatValue(.BetaSE(1), DecimalFormat.SD)
                RowValues(4) = .DF
                RowValues(5) = ValueFormatter.FormatValue(.TStat(1), DecimalFormat.TS)
                RowValues(6) = ValueFormatter.FormatValue(.PValue(1), DecimalFormat.Prob)
                RowValues(7) = If(.PValue(1) < Regression.Alpha_Test, StringTable.GetString(199614), StringTable.GetString(199621))
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)

                ' Clears the array so the row under the index 1 coefficient carries only its
                ' label, matching the row under index 0.
                ReDim RowValues(7)
                RowValues(1) = StringTable.GetString(1000357)
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)
                ReportPrinter.WriteBlankLine(Document)
                ReportPrinter.WriteBlankLine(Document)
            End With
        End Sub

        Private Sub WriteGroupHeader(ByVal d As Integer)
            Dim line As String

            ' This section uses a narrower width and ruler 2 instead of ruler 4, because it writes
            ' only a title and one line of cells.
            ReportSettings.PageLayout.OutputWidth = 3
            Document.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            ReportPrinter.ApplyTabStops(Rulers(2), Document)

            Document.FirstSectionTitle = 1
            line = StringTable.GetString(634084) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False), "")
            ReportPrinter.WriteSectionTitle(line, 0, Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)

            ReportPrinter.WriteBlankLine(Document)
            ReportPrinter.WriteCells(StringTable.GetString(1000404), 0, Document)
            ReportPrinter.WriteBlankLine(Document)
            ReportPrinter.WriteBlankLine(Document)
        End Sub

        Private Sub WriteObservations(ByVal d As Integer)
            Dim i As Integer

            With Regression.Group(d)
                ' A group larger than MaxRows produces no listing at all, including no trailing
                ' blank lines. For example, N = 500 with MaxRows = 200 exits here.
                If .N > ReportSettings.MaxRows Then Exit Sub

                ReportSettings.PageLayout.OutputWidth = 10
                Document.FirstSectionTitle = 1
                WriteObservationsHeader(d)

                ' The array is cleared once for the whole listing. When the regression kind is not
                ' Deming, element 7 is never assigned, so the last column stays blank on every
                ' row.
                ReDim RowValues(7)
                ' Rows are 1-based. With N = 0 the loop body never runs, but the header and the
                ' closing blank lines are still written.
                For i = 1 To .N
                    ' Once the current page is past PageLimit, the header is written again before
                    ' the next row.
                    If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then WriteObservationsHeader(d)
                    ' The row identifier is stored as it is, without going through ValueFormatter.
                    RowValues(1) = .Row(i)
                    RowValues(2) = ValueFormatter.FormatValue(.XData(i), DecimalFormat.Mean)
                    RowValues(3) = ValueFormatter.FormatValue(.YData(i), DecimalFormat.Mean)
                    RowValues(4) = ValueFormatter.FormatValue(.Xhat(i), DecimalFormat.Predicted)
                    RowValues(5) = ValueFormatter.FormatValue(.Yhat(i), DecimalFormat.Predicted)
                    RowValues(6) = ValueFormatter.FormatValue(.YPred_Data(i), DecimalFormat.Predicted)

                    If Regression.Reg_Type = Global.Reporting.Regression.RegressionKind.Deming Then
                        RowValues(7) = ValueFormatter.FormatValue(.Weights(i), DecimalFormat.Prop)
                    End If

                    ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)
                Next i
            End With

            ReportPrinter.WriteBlankLine(Document)
            ReportPrinter.WriteBlankLine(Document)
        End Sub

    End Class
End Namespace
