' Writes one report section for group d and case code e. The code e picks the title pieces and the
' layout, and g supplies the values, which are formatted into a result line. On the first call for
' each group d of 0, 1 or 2, the method prints a title block, that result line and three
' column-heading rows to j. Because g is passed ByRef, the per-group printed flags in g persist,
' so later calls for the same group write nothing.
Namespace Reporting
Partial Module OddsRatioCalculator
    Public Sub WriteSection(ByVal d As Integer, ByVal e As Integer, ByRef g As CategoryModels.ReportOptions, ByRef i As BootSettings.BootType, ByRef j As ReportTypes.HeType)
        Dim resultText As String
        ' Set to 1 only when the chosen group's flag in g was still 0. It gates all output, so a d
        ' outside 0 to 2 writes nothing.
        Dim printHeader As Integer = 0
        Dim layoutKind As Integer
        Dim titleMiddle, titleEnd, titleStart, firstLabel, secondLabel, thirdLabel As String
        Dim title As String = ""
        Dim valueText, secondText As String

        ' The labels stay empty unless a header is printed, and they are read only inside the
        ' printHeader branch.
        firstLabel = ""
        secondLabel = ""
        thirdLabel = ""
        titleStart = ""
        titleEnd = ""
        ' Zero selects the seven-column layout. Only e values 19, 20 and 21 switch to the
        ' eight-column layout.
        layoutKind = 0
        ' The codes come in threes that share a title start, and each member belongs to one group.
        ' For example, 4, 6 and 8 are handled only under d = 0, 1 and 2 respectively. Likewise
        ' 16/17/18 and 19/20/21 follow the same group order.
        Select Case e
            Case 2
                titleStart = StringTable.GetString(1204732)
            Case 0
                titleStart = StringTable.GetString(1204753)
            Case 1
                titleStart = StringTable.GetString(1204786)
            Case 4, 6, 8
                titleStart = StringTable.GetString(1204819)
            Case 5, 7, 9
                titleStart = StringTable.GetString(1204864)
            Case 10, 12, 14
                titleStart = StringTable.GetString(1204909)
            Case 11, 13, 15
                titleStart = StringTable.GetString(1204946)
            Case 16, 17, 18
                titleStart = StringTable.GetString(1204732)
                ' Only codes 16 to 18 add a trailing title piece. Every other case leaves titleEnd
                ' empty, so the title ends with the group-specific piece.
                titleEnd = StringTable.GetString(1204983)
            Case 19, 20, 21
                titleStart = StringTable.GetString(1205050)
                layoutKind = 1
        End Select

        ' This piece is the same for every case and sits between titleStart and the group-specific
        ' piece.
        titleMiddle = StringTable.GetString(1205075)

        ' Group 0 formats its values with g.FirstDecimals, and groups 1 and 2 use g.OtherDecimals.
        Select Case d
            Case 0
                ' Under group 0, codes 0, 1 and 2 give fixed text. Codes 16, 4, 5, 10 and 11 show
                ' one value twice, and 19 shows two different values.
                Select Case e
                    Case 0
                        resultText = StringTable.GetString(1203311)
                    Case 1
                        resultText = StringTable.GetString(1203366)
                    Case 2
                        resultText = StringTable.GetString(1203421)
                    Case 16
                        valueText = ValueFormatter.FormatValue(g.Value16, g.FirstDecimals)
                        ' The value is formatted once and inserted twice. If FormatValue returns
                        ' "1.25", the text is prefix + "1.25" + separator + "1.25".
                        resultText = StringTable.GetString(1194525) + valueText + StringTable.GetString(1194554) + valueText
                    Case 4
                        valueText = ValueFormatter.FormatValue(g.Value4, g.FirstDecimals)
                        resultText = StringTable.GetString(1195215) + valueText + StringTable.GetString(1195244) + valueText
                    Case 5
                        valueText = ValueFormatter.FormatValue(g.Value5, g.FirstDecimals)
                        resultText = StringTable.GetString(1195618) + valueText + StringTable.GetString(1195647) + valueText
                    Case 10
                        valueText = ValueFormatter.FormatValue(g.Value10, g.FirstDecimals)
                        resultText = StringTable.GetString(1195215) + valueText + StringTable.GetString(1195244) + valueText
                    Case 11
                        valueText = ValueFormatter.FormatValue(g.Value11, g.FirstDecimals)
                        resultText = StringTable.GetString(1195618) + valueText + StringTable.GetString(1195647) + valueText
                    Case 19
                        valueText = ValueFormatter.FormatValue(g.Value19First, g.FirstDecimals)
                        secondText = ValueFormatter.FormatValue(g.Value19Second, g.FirstDecimals)
                        ' This is the two-value form: first value, a separator, second value, then
                        ' a closing piece that the group 1 and group 2 two-value cases also use.
                        resultText = StringTable.GetString(1195618) + valueText + StringTable.GetString(1195707) + secondText + StringTable.GetString(1205102)
                End Select
                ' The flag is set to 1 here, and because g is ByRef the caller sees it. A second
                ' call with d = 0 therefore leaves printHeader at 0.
                If g.FirstHeaderPrinted = 0 Then
                    ' The title is assembled as titleStart, then titleMiddle, then this group's
                    ' piece, then titleEnd (usually empty).
                    title = titleStart + titleMiddle + StringTable.GetString(1205145) + titleEnd
                    firstLabel = StringTable.GetString(1194660)
                    secondLabel = StringTable.GetString(1197361)
                    thirdLabel = StringTable.GetString(808044)
                    g.FirstHeaderPrinted = 1
                    printHeader = 1
                End If

            Case 1
                ' Group 1 mirrors group 0 with its own codes 17, 6, 7, 12, 13 and 20.
                Select Case e
                    Case 0
                        resultText = StringTable.GetString(1203476)
                    Case 1
                        resultText = StringTable.GetString(1203539)
                    Case 2
                        resultText = StringTable.GetString(1203602)
                    Case 17
                        valueText = ValueFormatter.FormatValue(g.Value17, g.OtherDecimals)
                        resultText = StringTable.GetString(1196279) + valueText + StringTable.GetString(1196304) + valueText
                    Case 6
                        valueText = ValueFormatter.FormatValue(g.Value6, g.OtherDecimals)
                        resultText = StringTable.GetString(1196751) + valueText + StringTable.GetString(1196776) + valueText
                    Case 7
                        valueText = ValueFormatter.FormatValue(g.Value7, g.OtherDecimals)
                        resultText = StringTable.GetString(1197098) + valueText + StringTable.GetString(1197123) + valueText
                    Case 12
                        valueText = ValueFormatter.FormatValue(g.Value12, g.OtherDecimals)
                        resultText = StringTable.GetString(1196751) + valueText + StringTable.GetString(1196776) + valueText
                    Case 13
                        valueText = ValueFormatter.FormatValue(g.Value13, g.OtherDecimals)
                        resultText = StringTable.GetString(1197098) + valueText + StringTable.GetString(1197123) + valueText
                    Case 20
                        valueText = ValueFormatter.FormatValue(g.Value20First, g.OtherDecimals)
                        secondText = ValueFormatter.FormatValue(g.Value20Second, g.OtherDecimals)
                        resultText = StringTable.GetString(1197098) + valueText + StringTable.GetString(1197261) + secondText + StringTable.GetString(1205102)
                End Select

                ' Each group has an independent flag, so printing group 0's header does not
                ' suppress group 1's.
                If g.SecondHeaderPrinted = 0 Then
                    title = titleStart + titleMiddle + StringTable.GetString(1205186) + titleEnd

                    firstLabel = StringTable.GetString(1195959)
                    secondLabel = StringTable.GetString(1195970)
                    thirdLabel = StringTable.GetString(824648)
                    g.SecondHeaderPrinted = 1
                    printHeader = 1
                End If

            Case 2
                ' Group 2 mirrors the others with codes 18, 8, 9, 14, 15 and 21.
                Select Case e
                    Case 0
                        resultText = StringTable.GetString(1203665)
                    Case 1
                        resultText = StringTable.GetString(1203728)
                    Case 2
                        resultText = StringTable.GetString(1203791)
                    Case 18
                        valueText = ValueFormatter.FormatValue(g.Value18, g.OtherDecimals)
                        resultText = StringTable.GetString(1204450) + valueText + StringTable.GetString(1204475) + valueText
                    Case 8
                        valueText = ValueFormatter.FormatValue(g.Value8, g.OtherDecimals)
                        resultText = StringTable.GetString(1204330) + valueText + StringTable.GetString(1204355) + valueText
                    Case 9
                        valueText = ValueFormatter.FormatValue(g.Value9, g.OtherDecimals)
                        resultText = StringTable.GetString(1204390) + valueText + StringTable.GetString(1204415) + valueText
                    Case 14
                        valueText = ValueFormatter.FormatValue(g.Value14, g.OtherDecimals)
                        resultText = StringTable.GetString(1204330) + valueText + StringTable.GetString(1204355) + valueText
                    Case 15
                        valueText = ValueFormatter.FormatValue(g.Value15, g.OtherDecimals)
                        resultText = StringTable.GetString(1204390) + valueText + StringTable.GetString(1204415) + valueText
                    Case 21
                        valueText = ValueFormatter.FormatValue(g.Value21First, g.OtherDecimals)
                        secondText = ValueFormatter.FormatValue(g.Value21Second, g.OtherDecimals)
                        resultText = StringTable.GetString(1204390) + valueText + StringTable.GetString(1205213) + secondText + StringTable.GetString(1205102)
                End Select

                ' The third flag follows the same once-per-group rule as the first two.
                If g.ThirdHeaderPrinted = 0 Then
                    title = titleStart + titleMiddle + StringTable.GetString(1205238) + titleEnd

                    firstLabel = StringTable.GetString(1197158)
                    secondLabel = StringTable.GetString(1197169)
                    thirdLabel = StringTable.GetString(237591)
                    g.ThirdHeaderPrinted = 1
                    printHeader = 1
                End If

        End Select

        ' This is the only output path. When printHeader is 0, the result text built above is
        ' discarded.
        If printHeader Then
            Select Case layoutKind
                Case 1
                    ' These are ten ruler widths that sum to 7.8, used with preset 4 for the
                    ' eight-column heading rows below.
                    ReportPrinter.ApplyRulerPreset(4, {0, 0.5, 2.05, 0.85, 0.85, 0.85, 0.85, 0.85, 0.2, 0.8}, g.Ruler)
                    ReportPrinter.ApplyTabStops(g.Ruler, j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)
                    ' The width is copied into the shared page layout before the title block is
                    ' written, so it also stays in effect for whatever prints afterwards.
                    ReportSettings.PageLayout.OutputWidth = g.OutputWidth
                    ReportPrinter.WriteTitleBlock(j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)
                    ' Formatting state (1, 1) is set around the title and heading rows, and (0, 0)
                    ' around the result text.
                    ReportPrinter.WriteSection(title, "", 0, j)
                    ReportPrinter.ApplyFormatting(j, 0, 0)
                    ReportPrinter.WriteCells(resultText, 0, j)
                    ReportPrinter.WriteBlankLine(j)
                    ' The tab stops from g.Ruler are applied again after the blank line, before
                    ' the heading rows are written.
                    ReportPrinter.ApplyTabStops(g.Ruler, j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)
                    ' There are three heading rows of eight cells, each cell followed by a 0
                    ' argument. Row two carries thirdLabel and row three carries firstLabel, both
                    ' in the second column.
                    ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(198178), 0, StringTable.GetString(951696), 0, StringTable.GetString(84070), 0, StringTable.GetString(951715), 0, StringTable.GetString(84133), 0, StringTable.GetString(1195853), 0, StringTable.GetString(800326), 0, j)
                    ReportPrinter.WriteRow(StringTable.GetString(348075), 0, thirdLabel, 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, j)
                    ' The last cell of the final heading row wraps g.NoteText between two fixed
                    ' pieces.
                    ReportPrinter.WriteRow(StringTable.GetString(437238), 0, firstLabel, 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(799963), 0, StringTable.GetString(947594) + g.NoteText + StringTable.GetString(233983), 0, j)
                    ' Formatting is reset to (0, 0) so that following output starts unformatted.
                    ReportPrinter.ApplyFormatting(j, 0, 0)

                Case 0
                    ' These are ten ruler widths that sum to 8.4, used with preset 3 for the
                    ' seven-column heading rows.
                    ReportPrinter.ApplyRulerPreset(3, {0, 0.5, 2.4, 1, 1, 0.9, 0.9, 0.3, 0.7, 0.7}, g.Ruler)
                    ReportPrinter.ApplyTabStops(g.Ruler, j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)
                    ReportSettings.PageLayout.OutputWidth = g.OutputWidth
                    ReportPrinter.WriteTitleBlock(j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)
                    ReportPrinter.WriteSection(title, "", 0, j)
                    ReportPrinter.ApplyFormatting(j, 0, 0)
                    ReportPrinter.WriteCells(resultText, 0, j)
                    ReportPrinter.WriteBlankLine(j)
                    ReportPrinter.ApplyTabStops(g.Ruler, j)
                    ReportPrinter.ApplyFormatting(j, 1, 1)

                    ReportPrinter.WriteRow(StringTable.GetString(1194593), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, j)
                    ' In this layout the group labels sit in the fourth column instead of the
                    ' second.
                    ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, thirdLabel, 0, StringTable.GetString(340278), 0, StringTable.GetString(892861), 0, StringTable.GetString(1164498), 0, j)
                    ReportPrinter.WriteRow(StringTable.GetString(1194631), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, firstLabel, 0, StringTable.GetString(1073848), 0, StringTable.GetString(799963), 0, StringTable.GetString(947594) + g.NoteText + StringTable.GetString(233983), 0, j)

                    ' Formatting is reset as in the other layout.
                    ReportPrinter.ApplyFormatting(j, 0, 0)
            End Select
        End If
    End Sub
End Module
End Namespace
