' Writes a multi-section printed report: PrintReport resets the page and title state through
' ResetFields, then runs each section writer only when its controlling field is nonzero. The
' section writers share HeSeriesData, which carries title, ruler and formatting state, and
' ReportSettings.PageLayout, whose OutputWidth each one sets to its own width. Each section
' follows the same order: register an entry with AddSectionEntry, write a title block, then set
' tab stops and formatting before writing cells. ApplyFormatting is called with (1,1) or (1,0)
' before titles and header lines and with (0,0) before data rows.
Imports RENLEVO1


Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    ''' <summary>
    ''' Returns page numbering, the page-break flag and the header lines to a known state before any
    ''' section is written. The width is 7 plus Path; for example, Path = 3 gives 10.
    ''' </summary>
    Private Sub ResetFields()

        ReportSettings.PageLayout.CurrentPage = 0
        ReportSettings.PageLayout.OutputWidth = 7 + Path
        HeSeriesData.Ptt.Title = _messages(1)
        HeSeriesData.Ptt.Line1a = _messages(75)
        HeSeriesData.Ptt.Line1b = ColumnLabels(Path)

        HeSeriesData.Ptt.Line3a = ""
        HeSeriesData.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0

    End Sub
    ''' <summary>
    ''' The order of the If blocks fixes the order of sections in the output. Every block except the
    ''' last runs when its field is nonzero, so negative values also enable a section.
    ''' </summary>
    Private Sub PrintReport()
        Dim Num1, Num2 As Integer
        ResetFields()
        If CellCount <> 0 Then BuildSections()
        If Density <> 0 Then BuildReport()
        If Generation <> 0 Then
            Num1 = 90
            Num2 = 65
            ' The second number matches the _messages index used as the section title in
            ' PrintSummary (93, 74) and BuildReport (94, 31).
            ReportPrinter.AddSectionEntry(Num1, Num2, SecondaryOffset, Sections)
            ' Each writer is called twice, with its selector field set to 1 and then to 2 just
            ' before the call, so pass 1 always prints before pass 2.
            PointCount = 1 : WriteSummary()
            PointCount = 2 : WriteSummary()
            SeriesCount = 1 : WriteBody()
            SeriesCount = 2 : WriteBody()
        End If
        If Quota <> 0 Then
            Num2 = 92
            Num1 = 73
            ReportPrinter.AddSectionEntry(Num2, Num1, SecondaryOffset, Sections)
            ColumnCount = 1 : WriteDocument()
            ColumnCount = 2 : WriteDocument()
        End If
        If Capacity <> 0 Then PrintSummary()
        If Limit <> 0 Then WriteRows()
        ' This section is skipped when Shift is zero or negative, unlike the sections above.
        If Shift > 0 Then
            HeSeriesData.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(Shift, _messages(86), 86, 87, 10, AxisNames, SecondaryOffset, _messages, Rulers, Sections, HeSeriesData)
        End If
    End Sub
    Private Sub PrintSummary()
        ' Returns before AddSectionEntry, so Description = 2 leaves this section out of the
        ' section list entirely.
        If Description = 2 Then Exit Sub
        Dim Num1, Num2 As Integer
        Num1 = 93 : Num2 = 74
        ReportPrinter.AddSectionEntry(Num1, Num2, SecondaryOffset, Sections)
        ReportSettings.PageLayout.OutputWidth = 7 + OffsetEnd
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        ' The first header line below is written with (1,0), the second with (1,1), and the data
        ' rows after that with (0,0).
        Num2 = 1 : Num1 = 1
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        HeSeriesData.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(_messages(74), 0, HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(11), HeSeriesData)
        Num2 = 1 : Num1 = 0
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        ReportPrinter.WriteCells("", 0, _messages(3), 0, _messages(93), 0, HeSeriesData)
        Num2 = 1 : Num1 = 1
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        ReportPrinter.WriteCells(_messages(77), 0, _messages(76), 0, _messages(78), 0, HeSeriesData)
        Num2 = 0 : Num1 = 0
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        ' One row is written per rank from 1 to OffsetEnd. CountsPerBin(Rank) picks the row label
        ' from TitleLines.
        For Rank = 1 To OffsetEnd
            ' Values up to 1 are formatted and then have two fixed strings appended. Larger values
            ' are passed through as they are.
            If RankValues(Rank) <= 1 Then
                ReportPrinter.WriteCells(TitleLines(CountsPerBin(Rank)), 0, CStr(Format(RankValues(Rank), "") + StringTable.GetString(50054) + _messages(13)), 0, LowerBounds2(Rank), Attempts, HeSeriesData)
            Else
                ReportPrinter.WriteCells(TitleLines(CountsPerBin(Rank)), 0, RankValues(Rank), 0, LowerBounds2(Rank), Attempts, HeSeriesData)
            End If
        Next
        ReportPrinter.WriteBlankLine(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(12), HeSeriesData)
        ReportPrinter.WriteCells(_messages(79), 0, PanY, Attempts, HeSeriesData)
        ReportPrinter.WriteCells(_messages(80), 0, BinOffset, Attempts, HeSeriesData)
        ReportPrinter.WriteCells(_messages(81), 0, Damping, Attempts, HeSeriesData)
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub
    Private Sub BuildReport()
        ParseCodeTable()
        ReportSettings.PageLayout.OutputWidth = 23
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        Dim num1 As Integer = 1
        Dim num2 As Integer = 1
        ReportPrinter.ApplyFormatting(HeSeriesData, num1, num2)
        HeSeriesData.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(_messages(31), 0, HeSeriesData)
        Dim j, i As Integer
        j = 94 : i = 31
        ReportPrinter.AddSectionEntry(j, i, SecondaryOffset, Sections)
        num2 = 0 : num1 = 0
        ReportPrinter.ApplyFormatting(HeSeriesData, num2, num1)

        ReportPrinter.ApplyTabStops(Rulers(3), HeSeriesData)
        ' The first value is SortMode minus TickSpacing, and the second is TickSpacing itself.
        ReportPrinter.WriteCells(_messages(32), 0, CStr(SortMode - TickSpacing), Attempts, HeSeriesData)
        ReportPrinter.WriteCells(_messages(33), 0, CStr(TickSpacing), Attempts, HeSeriesData)
        ReportPrinter.WriteCells(_messages(34), 0, ValueFormatter.FormatValue(Stiffness, StringTable.GetString(892355)), Attempts, HeSeriesData)
        ReportPrinter.WriteCells(_messages(35), 0, ValueFormatter.FormatValue(MarginLeft, StringTable.GetString(892355)), Attempts, HeSeriesData)
        ReportPrinter.WriteBlankLine(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(4), HeSeriesData)
        Num2 = 1 : Num1 = 1
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        HeSeriesData.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(_messages(36), 0, HeSeriesData)

        ' Writes one header cell per column, with OffsetEnd columns capped at six. Counts up to 3
        ' use WriteCells, and 4 or more use WriteRow.
        Select Case OffsetEnd
            Case 1 : ReportPrinter.WriteCells("", 0, StringTable.GetString(2626), 0, HeSeriesData)
            Case 2 : ReportPrinter.WriteCells("", 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, HeSeriesData)
            Case 3 : ReportPrinter.WriteCells("", 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, HeSeriesData)
            Case 4 : ReportPrinter.WriteRow("", 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, HeSeriesData)
            Case 5 : ReportPrinter.WriteRow("", 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(473779), 0, HeSeriesData)
            Case Else : ReportPrinter.WriteRow("", 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(473779), 0, StringTable.GetString(352827), 0, HeSeriesData)
        End Select
        Num2 = 0 : Num1 = 0
        ReportPrinter.ApplyFormatting(HeSeriesData, Num2, Num1)
        Anchor = 0

        ' Splits a settings value into ColumnNames, which the loop below indexes by channel value
        ' + 1.
        PlotWidth = StringSplitter.Split(ReportSettings.Values(199), StringTable.GetString(76846), ColumnNames)

        ' Builds a triangular table in which row Justification covers Orientation from
        ' Justification to 6. Anchor counts cells across rows: row 1 uses 1 to 6 and row 2 uses 7
        ' to 11, giving 21 cells for all six rows. Cells left of the diagonal stay Nothing because
        ' the array is new for each row.
        For Justification = 1 To OffsetEnd
            CellPayloads = New Object(7) {}
            ' The row label is a letter, so row 1 is "A" and row 2 is "B".
            CellPayloads(1) = Chr(64 + Justification)
            If Justification <= OffsetEnd Then CellPayloads(1) = CellPayloads(1) + StringTable.GetString(50054) & ColumnLabels(Justification)
            For Orientation = Justification To 6
                Anchor = Anchor + 1
                If Justification <= OffsetEnd And Orientation <= OffsetEnd Then
                    ' Anchor selects a 3-character field of the lookup string. For example, Anchor
                    ' = 2 reads characters 4 to 6, and Val turns that field into the channel
                    ' number.
                    Channel = CInt(Val(Mid(StringTable.GetString(1283095), (Anchor * 3) - 2, 3)))
                    Select Case Channel
                        ' Channels 44 to 49 print their stored value plus one as a number. Any
                        ' other channel prints the column name at that position instead.
                        Case 44 To 49
                            CellPayloads(Orientation + 1) = CStr(SeriesInfos(Channel).Values(0) + 1)
                        Case Else
                            CellPayloads(Orientation + 1) = ColumnNames(CInt(SeriesInfos(Channel).Values(0) + 1))
                    End Select
                Else
                    ' Columns past OffsetEnd are blanked so the seven-cell row stays aligned.
                    CellPayloads(Orientation + 1) = ""
                End If
            Next
            ReportPrinter.WriteRow(CellPayloads(1), 0, CellPayloads(2), 0, CellPayloads(3), 0, CellPayloads(4), 0, CellPayloads(5), 0, CellPayloads(6), 0, CellPayloads(7), 0, HeSeriesData)
        Next
        ' Writes a fixed block of note lines after the table, each built from message text and a
        ' prefix string.
        ReportPrinter.ApplyTabStops(Rulers(5), HeSeriesData)
        ReportPrinter.WriteBlankLine(HeSeriesData)
        ReportPrinter.WriteCells(_messages(37), 0, HeSeriesData)
        ReportPrinter.WriteCells(StringTable.GetString(198178) + _messages(38), 0, HeSeriesData)
        ReportPrinter.WriteCells(StringTable.GetString(556896) + _messages(39) + _messages(40), 0, HeSeriesData)
        ReportPrinter.WriteCells(StringTable.GetString(198178) + _messages(41), 0, HeSeriesData)
        ReportPrinter.WriteCells(StringTable.GetString(556896) + _messages(42), 0, HeSeriesData)
        ReportPrinter.WriteCells(StringTable.GetString(198178) + _messages(43), 0, HeSeriesData)
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub
    Private Sub Finish()
    End Sub
End Class
End Namespace
