' Writes three per-group parts of a Deming regression report to the shared OutputDocument, each
' selected by group index d into Analysis.Group and Analysis.GroupingLabels. The parts are a tau
' test table with its decision and note, a short group header, and a row-by-row detail listing.
' WriteGroupDetails calls WriteDetailHeader before the first row and again whenever the current
' page passes the page limit. The methods share ReportSettings.PageLayout, Rulers, TauIndent and
' the CellValues array, which each table-writing method re-dimensions before filling. The value
' -1.7E+308 marks a missing number throughout.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport3

    Private Sub WriteTauTest(ByVal d As Integer)

        ReportSettings.PageLayout.OutputWidth = 12
        OutputDocument.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
        ReportPrinter.ApplyTabStops(Rulers(4), OutputDocument)
        OutputDocument.FirstSectionTitle = 1
        Dim s As String = StringTable.GetString(1178890)
        Dim s2 As String
        ' The grouping suffix is added only when there is more than one grouping level. It joins
        ' GroupVarName with the quoted label of group d. WriteGroupHeader and WriteDetailHeader
        ' build the same suffix the same way.
        If Analysis.NumGroupingLevels <= 1 Then
            s2 = ""
        Else
            Const xsi2 As Integer = 920663
            s2 = StringTable.GetString(xsi2) & GroupVarName & StringTable.GetString(567839) & ValueFormatter.QuoteText(Analysis.GroupingLabels(d), False)
        End If

        ReportPrinter.WriteSectionTitle(s & s2, 0, OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)
        Dim TauRuler As ReportTypes.RulerType
        ' Ten column widths go into ruler preset 1 to build a local ruler for the tau table. This
        ' replaces the Rulers(4) tab stops that were set for the title.
        Dim TauWidths() As Double = {0.0#, 0.5#, 1.2#, 1.2#, 1.1#, 1.0#, 1.0#, 0.2#, 0.4#, 0.2#}
        ReportPrinter.ApplyRulerPreset(1, TauWidths, TauRuler)
        ReportPrinter.ApplyTabStops(TauRuler, OutputDocument)

        Dim DR2Alpha As String, DR2Beta As String
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 0)

        ' Both confidence-limit headings embed AlphaCIStr, so they follow the analysis confidence
        ' setting.
        DR2Alpha = StringTable.GetString(416322) & Analysis.AlphaCIStr & StringTable.GetString(1179022)
        DR2Beta = StringTable.GetString(416393) & Analysis.AlphaCIStr & StringTable.GetString(1179022)
        ReportPrinter.WriteRow(StringTable.GetString(1179027), 0, DR2Alpha, 0, DR2Beta, 0, StringTable.GetString(1179050), 0, StringTable.GetString(894855), 0, StringTable.GetString(796544), 0, OutputDocument)
        ReportPrinter.WriteRow(StringTable.GetString(1179073), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, StringTable.GetString(1179096), 0, StringTable.GetString(894855), 0, StringTable.GetString(1179119), 0, OutputDocument)
        ' The third heading row embeds AlphaTStr into the last column heading.
        ReportPrinter.WriteRow(StringTable.GetString(201047), 0, StringTable.GetString(1179140), 0, StringTable.GetString(1179140), 0, StringTable.GetString(1179163), 0, StringTable.GetString(817308), 0, StringTable.GetString(913744) & Analysis.AlphaTStr & StringTable.GetString(233983), 0, OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

        With Analysis.Group(d)
            ' ReDim without Preserve resets all eight slots. Only slots 1 to 6 are filled and
            ' written here.
            ReDim CellValues(7)
            CellValues(1) = ValueFormatter.FormatValue(.Tau, NumberFormat.Tau)
            CellValues(2) = ValueFormatter.FormatValue(.TauLCL, NumberFormat.Tau)
            CellValues(3) = ValueFormatter.FormatValue(.TauUCL, NumberFormat.Tau)
            CellValues(4) = ValueFormatter.FormatValue(.TauZ, NumberFormat.ZValue)
            CellValues(5) = ValueFormatter.FormatValue(.TauPVal, NumberFormat.Prob)
            ' The comparison is strict, so a p-value equal to Alpha_Test takes the second string.
            ' For example, with p = 0.05 and Alpha_Test = 0.05 the first string is not chosen.
            If .TauPVal < Analysis.Alpha_Test Then
                CellValues(6) = StringTable.GetString(199614)
            Else
                CellValues(6) = StringTable.GetString(199621)
            End If
            ' TauIndent is passed only for the third cell, so only that column is indented.
            ' WriteGroupDetails passes it in the same position.
            ReportPrinter.WriteRow(CellValues(1), 0, CellValues(2), 0, CellValues(3), TauIndent, CellValues(4), 0, CellValues(5), 0, CellValues(6), 0, OutputDocument)
            ReportPrinter.WriteBlankLine(OutputDocument)
            ReportPrinter.WriteCells(StringTable.GetString(1181086), 0, OutputDocument)
            ' Unlike the decision cell, this note also needs a positive tau; both compare
            ' against Alpha_Test.
            If .Tau > 0 And .TauPVal < Analysis.Alpha_Test Then
                ReportPrinter.WriteCells(StringTable.GetString(1178752), 0, OutputDocument)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1178823), 0, OutputDocument)
            End If
            ReportPrinter.WriteBlankLine(OutputDocument)
            ReportPrinter.WriteBlankLine(OutputDocument)
        End With

    End Sub

    Private Sub WriteGroupHeader(ByVal d As Integer)

        ReportSettings.PageLayout.OutputWidth = 3
        OutputDocument.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
        ReportPrinter.ApplyTabStops(Rulers(2), OutputDocument)
        OutputDocument.FirstSectionTitle = 1
        Dim s As String = StringTable.GetString(634084)
        Dim s2 As String
        If Analysis.NumGroupingLevels <= 1 Then
            s2 = ""
        Else
            Const xsi2 As Integer = 920663
            s2 = StringTable.GetString(xsi2) & GroupVarName & StringTable.GetString(567839) & ValueFormatter.QuoteText(Analysis.GroupingLabels(d), False)
        End If

        ReportPrinter.WriteSectionTitle(s & s2, 0, OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.WriteCells(StringTable.GetString(1179346), 0, OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)

    End Sub

    Private Sub WriteGroupDetails(ByVal d As Integer)

        With Analysis.Group(d)
            ' A group with more than MaxRows rows produces no output at all, not even the trailing
            ' blank lines. Exit Sub returns before the header is written.
            If .N > ReportSettings.MaxRows Then Exit Sub
            ReportSettings.PageLayout.OutputWidth = 10
            OutputDocument.FirstSectionTitle = 1
            WriteDetailHeader(d)
            ReDim CellValues(7)
            Dim i2 As Integer
            Dim Xesti As Double, Resid As Double, Yesti As Double
            For i2 = 1 To .N
                ' The page limit is checked before each row is written. When it is exceeded, the
                ' title and the three column-heading rows are repeated before the row.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then WriteDetailHeader(d)
                CellValues(1) = .Row(i2)
                CellValues(2) = ValueFormatter.FormatValue(.XData(i2), NumberFormat.Mean)
                CellValues(3) = ValueFormatter.FormatValue(.YData(i2), NumberFormat.Mean)
                ' Resid starts as the missing marker and is computed only when both X and Y are
                ' present. For example, X = 4 and Y = 12 give Resid = 8. When either value is
                ' missing, FormatValue receives the marker.
                Resid = -1.7E+308
                If .XData(i2) <> -1.7E+308 And .YData(i2) <> -1.7E+308 Then
                    Resid = .YData(i2) - .XData(i2)
                End If
                CellValues(4) = ValueFormatter.FormatValue(Resid, NumberFormat.Resid)
                Yesti = -1.7E+308
                Xesti = -1.7E+308
                ' Yesti needs both coefficients and X, but not Y. For example, Beta(0) = 2,
                ' Beta(1) = 2 and X = 4 give Yesti = 10. VB's And evaluates every operand; it does
                ' not short-circuit.
                If .Beta(0) <> -1.7E+308 And .Beta(1) <> -1.7E+308 And _
                    .XData(i2) <> -1.7E+308 Then
                    Yesti = .Beta(0) + .Beta(1) * .XData(i2)
                    If .YData(i2) <> -1.7E+308 Then
                        ' Observed minus predicted Y. With the example above and Y = 12, Xesti =
                        ' 2. It stays missing when Y is missing.
                        Xesti = .YData(i2) - Yesti
                    End If
                End If
                CellValues(5) = ValueFormatter.FormatValue(Yesti, NumberFormat.Predicted)
                CellValues(6) = ValueFormatter.FormatValue(Xesti, NumberFormat.Resid)
                ' CellValues(7) is never assigned in the loop, so the seventh cell keeps whatever
                ' value the ReDim gave it.
                ReportPrinter.WriteRow(CellValues(1), 0, CellValues(2), 0, CellValues(3), TauIndent, CellValues(4), 0, CellValues(5), 0, CellValues(6), 0, CellValues(7), 0, OutputDocument)
            Next i2
        End With
        ' These two blank lines are reached only when the row-count check at the top did not exit.
        ReportPrinter.WriteBlankLine(OutputDocument)
        ReportPrinter.WriteBlankLine(OutputDocument)

    End Sub

    Private Sub WriteDetailHeader(ByVal d As Integer)

        OutputDocument.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(OutputDocument)
        ReportPrinter.ApplyTabStops(Rulers(5), OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
        Dim s As String = StringTable.GetString(13674)
        Dim s2 As String
        If Analysis.NumGroupingLevels <= 1 Then
            s2 = ""
        Else
            Const xsi2 As Integer = 920663
            s2 = StringTable.GetString(xsi2) & GroupVarName & StringTable.GetString(567839) & ValueFormatter.QuoteText(Analysis.GroupingLabels(d), False)
        End If
        ' The section title uses the same optional grouping suffix as the other sections. The
        ' second argument is an empty string.
        ReportPrinter.WriteSectionHeader(s & s2, "", 0, OutputDocument)
        ReportPrinter.ApplyTabStops(Rulers(5), OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 1, 0)
        ' The first two heading rows reuse the same string in the first column and in columns two
        ' and three. The third row holds the distinct labels.
        ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(915714), 0, StringTable.GetString(892831), 0, StringTable.GetString(913449), 0, OutputDocument)
        ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(808044), 0, StringTable.GetString(568862), 0, StringTable.GetString(1001006), 0, OutputDocument)
        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(352848), 0, StringTable.GetString(352851), 0, StringTable.GetString(1179754), 0, StringTable.GetString(1179775), 0, StringTable.GetString(1001063), 0, OutputDocument)
        ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

    End Sub

End Class
End Namespace
