' Writes one subgroup's report block into Document through ReportPrinter, in three sections that
' each start with WriteSection and are registered with AddSectionEntry. Every array read is
' indexed by CurrentSubgroup. Parameters.RangeChart, Stage and ColumnIndex decide which limits,
' labels and rows appear. Before each table the code sets tab stops from Rulers, then calls
' ApplyFormatting (1,1 for headings and 0,0 for data) before WriteCells. The Label, LowLimit,
' UpLimit and Marker fields are set here and then read by later steps in the same method.
Namespace Reporting

    Partial Friend NotInheritable Class ControlChartBuilder

        Private Sub PrepareChart()
            ' A RangeChart of zero takes the rbar limit pair and its label, and any other value
            ' takes the sbar pair. These three fields are only written out later, in the limits
            ' row.
            If Parameters.RangeChart = 0 Then
                Label = StringTable.GetString(373436)
                LowLimit = Parameters.rbarLow(CurrentSubgroup)
                UpLimit = Parameters.rbarUp(CurrentSubgroup)
            Else
                Label = StringTable.GetString(352839)
                LowLimit = Parameters.sbarLow(CurrentSubgroup)
                UpLimit = Parameters.sbarUp(CurrentSubgroup)
            End If
            ' Only the lower limit is clamped, so a value of -0.4 becomes 0 while UpLimit keeps
            ' whatever value it had.
            If LowLimit < 0 Then
                LowLimit = 0
            End If

            ReportSettings.PageLayout.OutputWidth = 25
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Captions(20))

            'Use the title from the template
            Document.TitleRuler = Rulers(6)
            ' The title block is written after TitleRuler has been set to Rulers(6), so the title
            ' takes that ruler's layout.
            ReportPrinter.WriteTitleBlock(Document)
            ReportPrinter.ApplyTabStops(Rulers(1), Document)
            ProgressReporter.DoEvents()
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            ' FirstSectionTitle is set back to 1 before each of the three WriteSection calls, and
            ' each of those calls is followed by AddSectionEntry with SectionCount and Sections.
            Document.FirstSectionTitle = 1
            ReportPrinter.WriteSection(StringTable.GetString(1083066) & Unit, StringTable.GetString(1083066) & Unit, 0, Document)
            ReportPrinter.AddSectionEntry(124, 20, SectionCount, Sections)

            ReportPrinter.ApplyTabStops(Rulers(2), Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(987847), 0, Ids(CurrentSubgroup), Alignment, Document)
            ReportPrinter.WriteBlankLine(Document)

            ReportPrinter.ApplyTabStops(Rulers(10), Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)
            ' Stage 0 picks its row by ColumnIndex: 2 writes CenterFactors column 1 and anything
            ' else writes BottomValues column 3. Stage 1 picks by RangeChart. Any other stage
            ' writes Scales column 0 and then column 0 of CenterFactors or BottomValues, again
            ' chosen by RangeChart.
            Select Case Stage
                Case 0
                    If ColumnIndex = 2 Then
                        ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterFactors(CurrentSubgroup, 1), Alignment, Document)
                    Else
                        ReportPrinter.WriteCells(StringTable.GetString(988185), 0, BottomValues(CurrentSubgroup, 3), Alignment, Document)
                    End If
                Case 1
                    If Parameters.RangeChart = 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterFactors(CurrentSubgroup, 1), Alignment, Document)
                    Else
                        ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, BottomValues(CurrentSubgroup, 1), Alignment, Document)
                    End If
                Case Else
                    ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, Scales(CurrentSubgroup, 0), Alignment, Document)
                    If Parameters.RangeChart = 0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, CenterFactors(CurrentSubgroup, 0), Alignment, Document)
                    Else
                        ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, BottomValues(CurrentSubgroup, 0), Alignment, Document)
                    End If
            End Select
            ReportPrinter.WriteBlankLine(Document)

            ReportPrinter.ApplyFormatting(Document, 1, 1)
            Document.FirstSectionTitle = 1
            ReportPrinter.WriteSection(StringTable.GetString(1083357) & Unit, StringTable.GetString(1083357) & Unit, 0, Document)
            ReportPrinter.AddSectionEntry(124, 20, SectionCount, Sections)
            ReportPrinter.ApplyTabStops(Rulers(9), Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)
            ' CStr turns the subgroup's count into text, which sits between two table strings in a
            ' single cell.
            ReportPrinter.WriteCells(StringTable.GetString(1241140) & CStr(Numbers(CurrentSubgroup)) & StringTable.GetString(198807), 0, Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            ReportPrinter.WriteBlankLine(Document)
            ' Underline is set to -1 before the two header rows, and formatting goes back to 0,0
            ' before the data row.
            Document.Underline = -1
            ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, Document)
            ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)
            ' The limits row prints LowLimit after the clamp above, paired with UpLimit.
            ReportPrinter.WriteCells(Label, 0, LowLimit, Alignment, UpLimit, Alignment, Document)
            ReportPrinter.WriteBlankLine(Document)
            ProgressReporter.DoEvents()

            ReportPrinter.ApplyTabStops(Rulers(11), Document)
            ReportPrinter.ApplyFormatting(Document, 1, 1)
            Document.FirstSectionTitle = 1
            ReportPrinter.WriteSection(StringTable.GetString(921032) & Unit, StringTable.GetString(921032) & Unit, 0, Document)
            ReportPrinter.AddSectionEntry(125, 25, SectionCount, Sections)
            ReportPrinter.WriteBlankLine(Document)
            Document.Underline = -1
            ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, Document)
            ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, Document)
            ReportPrinter.ApplyFormatting(Document, 0, 0)

            ' Each of the three rows puts one column of CenterFactors or BottomValues beside the
            ' same column of Scales. Only the row that matches ColumnIndex gets the marker text: 2
            ' marks the first row, 3 the second and 1 the third.
            If ColumnIndex = 2 Then
                Marker = StringTable.GetString(193246)
            Else
                Marker = ""
            End If
            ReportPrinter.WriteCells(StringTable.GetString(921081) & Marker, 0, CenterFactors(CurrentSubgroup, 2), Alignment, Scales(CurrentSubgroup, 2), Alignment, Document)
            If ColumnIndex = 3 Then
                Marker = StringTable.GetString(193246)
            Else
                Marker = ""
            End If
            ReportPrinter.WriteCells(StringTable.GetString(921110) & Marker, 0, BottomValues(CurrentSubgroup, 3), Alignment, Scales(CurrentSubgroup, 3), Alignment, Document)
            If ColumnIndex = 1 Then
                Marker = StringTable.GetString(193246)
            Else
                Marker = ""
            End If
            ReportPrinter.WriteCells(StringTable.GetString(921165) & Marker, 0, BottomValues(CurrentSubgroup, 1), Alignment, Scales(CurrentSubgroup, 1), Alignment, Document)
            ReportPrinter.WriteBlankLine(Document)

            ' This block runs only for stages 2 and 3. Its header cells reuse Marker as the
            ' ColumnIndex = 1 test left it, so with ColumnIndex 1 both headers carry the marker
            ' and with ColumnIndex 2 neither does.
            If Stage = 2 Or Stage = 3 Then
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, Document)
                ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & Marker, 0, StringTable.GetString(988185) & Marker, 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
                ' Column 0 of all three arrays is written here side by side, while the Stage
                ' section above shows at most two of them.
                ReportPrinter.WriteCells(Scales(CurrentSubgroup, 0), Alignment, CenterFactors(CurrentSubgroup, 0), Alignment, BottomValues(CurrentSubgroup, 0), Alignment, Document)
                ReportPrinter.WriteBlankLine(Document)
            End If

            ' A closing text line and two blank lines end the block.
            ReportPrinter.WriteCells(StringTable.GetString(921247), 0, Document)
            ReportPrinter.WriteBlankLine(Document)
            ReportPrinter.WriteBlankLine(Document)
        End Sub

    End Class

End Namespace
