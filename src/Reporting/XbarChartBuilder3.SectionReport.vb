' Writes one section of an X-bar chart report through ReportPrinter, with all layout and style
' state carried in the shared HeInfo object. It first chooses range or standard-deviation limits
' from _chartParams.RangeChart, then writes three titled blocks: statistics, control limits and
' estimates. Each block loads its own tab ruler from _rulers and registers itself with
' AddSectionEntry. Rows follow a fixed pattern where ApplyFormatting(HeInfo, 1, 1) comes before
' heading rows and ApplyFormatting(HeInfo, 0, 0) before value rows. FirstSection selects the row
' in every per-section array, and StartIndex is passed with each numeric cell.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder3

    Private Sub BuildReport() 'Output one section
        ' A RangeChart of 0 takes the rbar limits, and any other value takes the sbar limits. The
        ' chosen subtitle and limit pair are held until the limits table writes them.
        If (_chartParams.RangeChart = 0) Then
            SubtitleText = StringTable.GetString(373436)
            FirstPosition = _chartParams.rbarLow(FirstSection)
            SecondPosition = _chartParams.rbarUp(FirstSection)
        Else
            SubtitleText = StringTable.GetString(352839)
            FirstPosition = _chartParams.sbarLow(FirstSection)
            SecondPosition = _chartParams.sbarUp(FirstSection)
        End If
        ' Only the lower limit is clamped, so a computed lower limit of -0.4 prints as 0 while the
        ' upper limit is written unchanged.
        If FirstPosition < 0 Then FirstPosition = 0
        ReportSettings.PageLayout.OutputWidth = 25
        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, LabelTexts(20))
        End With
        ' The title ruler is set before WriteTitleBlock so that the title block is laid out with
        ' it.
        HeInfo.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(HeInfo)
        ReportPrinter.ApplyTabStops(_rulers(1), HeInfo)
        ' DoEvents is called between blocks, here and after the limits table.
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
        ' FirstSectionTitle is set to 1 before every WriteSection call in this method.
        HeInfo.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(1083066) & FirstLabel, StringTable.GetString(1083066) & FirstLabel, 0, HeInfo)
        ' The first two blocks register with 124, 20, and the estimates block uses 125, 25.
        ReportPrinter.AddSectionEntry(124, 20, SectionCount, SectionList)
        ReportPrinter.ApplyTabStops(_rulers(2), HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(987847), 0, ItemCodes(FirstSection), StartIndex, HeInfo)
        ReportPrinter.WriteBlankLine(HeInfo)
        ReportPrinter.ApplyTabStops(_rulers(10), HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1337213), 0, SecondTable(FirstSection, 1), StartIndex, HeInfo)
        ' The extra row from column 0 of SecondTable is written only when FixedMeanInt is exactly
        ' 1.
        If _chartParams.FixedMeanInt = 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(920975), 0, SecondTable(FirstSection, 0), StartIndex, HeInfo)
        End If
        ' CenterCount 0 lets ColumnCursor choose: 2 writes CenterTable column 1, and anything else
        ' writes MeanTable column 3. CenterCount 1 lets the chart type choose between those
        ' tables. Any other count writes FirstMatrix column 0 and then column 0 of the center or
        ' mean table.
        Select Case CenterCount
            Case 0
                If ColumnCursor = 2 Then
                    ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterTable(FirstSection, 1), StartIndex, HeInfo)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(988185), 0, MeanTable(FirstSection, 3), StartIndex, HeInfo)
                End If
            Case 1
                If (_chartParams.RangeChart = 0) Then 'range
                    ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterTable(FirstSection, 1), StartIndex, HeInfo)
                Else  'sbar
                    ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, MeanTable(FirstSection, 1), StartIndex, HeInfo)
                End If
            Case Else
                ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, FirstMatrix(FirstSection, 0), StartIndex, HeInfo)
                If (_chartParams.RangeChart = 0) Then 'range
                    ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, CenterTable(FirstSection, 0), StartIndex, HeInfo)
                Else 'sbar
                    ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, MeanTable(FirstSection, 0), StartIndex, HeInfo)
                End If
        End Select
        ReportPrinter.WriteBlankLine(HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
        HeInfo.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(1083357) & FirstLabel, StringTable.GetString(1083357) & FirstLabel, 0, HeInfo)
        ReportPrinter.AddSectionEntry(124, 20, SectionCount, SectionList)
        ReportPrinter.ApplyTabStops(_rulers(9), HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
        ' The value from ScatterIndexes is placed between two strings to form one line with no
        ' separate value cell.
        ReportPrinter.WriteCells(StringTable.GetString(1241140) & CStr(ScatterIndexes(FirstSection)) & StringTable.GetString(198807), 0, HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
        ReportPrinter.WriteBlankLine(HeInfo)
        ' Underline is switched on before the two heading rows of the limits table.
        HeInfo.Underline = True
        ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, HeInfo)
        ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
        ' The X-bar limits row always comes first, followed by the range or sbar row chosen at the
        ' top of the method.
        ReportPrinter.WriteCells(StringTable.GetString(372550), 0, _chartParams.xbarLow(FirstSection), StartIndex, _chartParams.xbarUp(FirstSection), StartIndex, HeInfo)
        ReportPrinter.WriteCells(SubtitleText, 0, FirstPosition, StartIndex, SecondPosition, StartIndex, HeInfo)
        ReportPrinter.WriteBlankLine(HeInfo)
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyTabStops(_rulers(11), HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
        HeInfo.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(921032) & FirstLabel, StringTable.GetString(921032) & FirstLabel, 0, HeInfo)
        ReportPrinter.AddSectionEntry(125, 25, SectionCount, SectionList)
        ReportPrinter.WriteBlankLine(HeInfo)
        HeInfo.Underline = True
        ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, HeInfo)
        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, HeInfo)
        ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
        ' ColumnCursor marks which estimate row gets the extra suffix: 2 marks the first row, 3
        ' the second and 1 the third. Any other value marks none.
        If ColumnCursor = 2 Then
            TitleText = StringTable.GetString(193246)
        Else
            TitleText = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921081) & TitleText, 0, CenterTable(FirstSection, 2), StartIndex, FirstMatrix(FirstSection, 2), StartIndex, HeInfo)
        If ColumnCursor = 3 Then
            TitleText = StringTable.GetString(193246)
        Else
            TitleText = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921110) & TitleText, 0, MeanTable(FirstSection, 3), StartIndex, FirstMatrix(FirstSection, 3), StartIndex, HeInfo)
        If ColumnCursor = 1 Then
            TitleText = StringTable.GetString(193246)
        Else
            TitleText = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921165) & TitleText, 0, MeanTable(FirstSection, 1), StartIndex, FirstMatrix(FirstSection, 1), StartIndex, HeInfo)
        ReportPrinter.WriteBlankLine(HeInfo)
        ' TitleText still holds the value set for the third row, so both headings get the suffix
        ' only when ColumnCursor is 1.
        If (CenterCount = 2 Or CenterCount = 3) Then
            ReportPrinter.ApplyFormatting(HeInfo, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, HeInfo)
            ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & TitleText, 0, StringTable.GetString(988185) & TitleText, 0, HeInfo)
            ReportPrinter.ApplyFormatting(HeInfo, 0, 0)
            ' This row has no label cell, and it starts directly with the column 0 values of the
            ' three tables.
            ReportPrinter.WriteCells(FirstMatrix(FirstSection, 0), StartIndex, CenterTable(FirstSection, 0), StartIndex, MeanTable(FirstSection, 0), StartIndex, HeInfo)
            ReportPrinter.WriteBlankLine(HeInfo)
        End If
        ' The closing text line is followed by two blank lines, which separate this section from
        ' the output that follows.
        ReportPrinter.WriteCells(StringTable.GetString(921247), 0, HeInfo)
        ReportPrinter.WriteBlankLine(HeInfo)
        ReportPrinter.WriteBlankLine(HeInfo)
    End Sub

End Class
End Namespace
