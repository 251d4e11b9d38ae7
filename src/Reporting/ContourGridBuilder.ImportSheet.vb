' Reads a sheet's settings from the SeriesInfos table into the builder's shared fields, compacts
' the requested bin counts and builds the grid from them. It then assembles the column list (bins,
' parsed tick indices, then the pivot) with labels keyed by variable number. Errors are reported
' by putting message text in OffsetStart and returning early. Callers should check OffsetStart
' afterwards, because BuildGrid can also set it.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    Private Sub ImportSheet(ByVal input As Integer)
        ' Messages must be loaded first, because later steps use _messages entries for notes and
        ' error text.
        ValueTools.LoadMessages(input, _messages)
        NoteWriter.AppendText(PanelForm.RichTextBox_Notes, _messages(14))
        ReDim CountsPerBin(0)
        ReDim CountsPerBin(6)
        ReDim BinIndices(21)
        Pivot = SpecParser.ReadFirstValue(1, SeriesInfos(1).Values(0))
        Marker = SpecParser.ReadFirstValue(0, SeriesInfos(129).Values(0))
        Cursor = SpecParser.ReadFirstValue(0, SeriesInfos(128).Values(0))
        CountsPerBin(1) = SpecParser.ReadFirstValue(0, SeriesInfos(2).Values(0))
        CountsPerBin(2) = SpecParser.ReadFirstValue(0, SeriesInfos(3).Values(0))
        CountsPerBin(3) = SpecParser.ReadFirstValue(0, SeriesInfos(4).Values(0))
        CountsPerBin(4) = SpecParser.ReadFirstValue(0, SeriesInfos(5).Values(0))
        CountsPerBin(5) = SpecParser.ReadFirstValue(0, SeriesInfos(6).Values(0))
        CountsPerBin(6) = SpecParser.ReadFirstValue(0, SeriesInfos(7).Values(0))
        Lane = CInt(SeriesInfos(134).Values(0))
        Port = CInt(SeriesInfos(73).Values(0))
        ProgressReporter.DoEvents()

        For Bank = 1 To 21
            ' Each bank takes a three-character slice of the table string: bank 1 reads characters
            ' 1 to 3, and bank 21 reads characters 61 to 63. Val turns the slice into the series
            ' number.
            Channel = CInt(Val(Mid(StringTable.GetString(1283095), Bank * 3 - 2, 3)))
            Select Case Channel
                Case 44 To 49
                    ' For series 44 to 49 the stored value is shifted up by one before use.
                    BinIndices(Bank) = CInt(SeriesInfos(Channel).Values(0) + 1)
                Case Else
                    BinIndices(Bank) = CInt(SeriesInfos(Channel).Values(0))
            End Select
        Next
        ReDim SmoothedValues(6)
        ReDim HeaderNames(6)
        ReDim FooterLines(6)
        Slot = CInt(MathHelper.ReadDouble(SeriesInfos(10).Values(0)))
        For Bank = 0 To 6
            ' Bank 0 to 6 reads headers from series 8, 12 … 32 and footers from series 9, 13 … 33.
            HeaderNames(Bank) = CStr(SeriesInfos(Bank * 4 + 8).Values(0))
            ValueFormatter.TrimText(HeaderNames(Bank), StringTable.GetString(50054))
            FooterLines(Bank) = CStr(SeriesInfos(Bank * 4 + 9).Values(0))
            ValueFormatter.TrimText(FooterLines(Bank), StringTable.GetString(50054))
            If Bank > 0 Then
                ' Only banks 1 to 6 have a smoothing value, taken from series 11, 15 … 31. When
                ' that text is absent, -1.7E+308 is stored as a near-minimum sentinel.
                Index = CStr(SeriesInfos(Bank * 4 + 7).Values(0))
                If Index > "" Then
                    SmoothedValues(Bank) = MathHelper.ParseNumber(Index)
                Else : SmoothedValues(Bank) = -1.7E+308
                End If
            End If
        Next
        Description = CInt(SeriesInfos(67).Values(0))
        Damping = MathHelper.ReadDouble(SeriesInfos(68).Values(0))
        ' CInt of a Boolean gives -1 for True and 0 for False. So Mass becomes -1 when the value
        ' is 1, and 0 otherwise. BlockSize works the same way.
        Mass = CInt(SeriesInfos(69).Values(0) = 1)
        BlockSize = CInt(SeriesInfos(70).Values(0) = 1)
        GroupCount = CInt(SeriesInfos(71).Values(0))
        Stiffness = MathHelper.ReadDouble(SeriesInfos(72).Values(0))
        CellCount = CInt(SeriesInfos(75).Values(0))
        Density = CInt(SeriesInfos(76).Values(0))
        Generation = CInt(SeriesInfos(77).Values(0))
        Quota = CInt(SeriesInfos(78).Values(0))
        Capacity = CInt(SeriesInfos(79).Values(0))
        Limit = CInt(SeriesInfos(80).Values(0))
        AxisIndices(1) = CInt(SeriesInfos(132).Values(0))
        AxisIndices(2) = CInt(SeriesInfos(133).Values(0))
        Attempts = CInt(SeriesInfos(74).Values(0))
        ' A value of 1 selects format mode 0, and any other value selects mode 2 for both file
        ' names.
        If Attempts = 1 Then Attempts = 0 Else Attempts = 2
        TargetFileName = ValueFormatter.GetFormat(SeriesInfos(135).Values(0), Attempts)
        SourceFileName = ValueFormatter.GetFormat(SeriesInfos(136).Values(0), Attempts)
        Timeout = NextLevel(CInt(MathHelper.ReadDouble(SeriesInfos(122).Values(0))))
        Retries = NextLevel(CInt(MathHelper.ReadDouble(SeriesInfos(123).Values(0))))
        RunCount = CInt(MathHelper.ReadDouble(SeriesInfos(124).Values(0)))
        ReDim HighlightIndices(6)

        OffsetEnd = 0
        ' Keeps the positive counts up to the first non-positive one. For example, counts 5, 3, 0
        ' give OffsetEnd 2 and HighlightIndices 5, 3. Each visited slot is then zeroed.
        For Bank = 1 To 6
            If CountsPerBin(Bank) <= 0 Then Exit For
            OffsetEnd = OffsetEnd + 1
            HighlightIndices(OffsetEnd) = CountsPerBin(Bank)
            CountsPerBin(Bank) = 0
        Next
        ' When GroupCount is 1, at least two bins are required, otherwise the sheet is rejected.
        If GroupCount = 1 And OffsetEnd < 2 Then
            OffsetStart = StringTable.GetString(1283222) : Exit Sub
        End If
        If OffsetEnd > 0 Then
            ' Copies the compacted counts back so that CountsPerBin(1..OffsetEnd) holds them in
            ' order.
            For Bank = 1 To OffsetEnd : CountsPerBin(Bank) = HighlightIndices(Bank) : Next
        Else : OffsetStart = _messages(22) : Exit Sub
        End If
        BuildGrid()
        ' BuildGrid signals failure through OffsetStart, so a non-empty value stops the import
        ' here.
        If Len(OffsetStart) > 0 Then Exit Sub
        ProgressReporter.DoEvents()
        ' The column count is bins plus ticks plus one pivot slot. For example, OffsetEnd 2 and
        ' Depth 3 give Path 6: slots 1–2 hold bins, 3–5 hold ticks and slot 6 holds the pivot.
        Path = 1 + OffsetEnd
        SpecParser.ParseIndexList(0, SeriesInfos(35).Values(0), ReportSettings.SheetColumnCount, Depth, TickIndices, False, "")
        ReDim LevelIndices(0)
        SpecParser.ParseIndexList(0, SeriesInfos(130).Values(0), ReportSettings.SheetColumnCount, Height, LevelIndices, False, "")
        Path = Path + Depth
        ReDim LabelIndices(Path)
        For Bank = 1 To OffsetEnd
            LabelIndices(Bank) = CountsPerBin(Bank)
        Next
        If Depth > 0 Then
            For Bank = 1 To Depth : LabelIndices(OffsetEnd + Bank) = TickIndices(Bank) : Next
        End If
        ReDim ColumnLabels(Path)
        ReDim NormalizedValues(Path)
        ' The last slot is always the pivot, which was read at the start.
        LabelIndices(Path) = Pivot
        Width = 0
        ReDim ValueEntries(Path)
        For Bank = 1 To Path
            NormalizedValues(Bank) = RandomSource.NextRandom()
            ColumnLabels(Bank) = Trim(CellWriter.GetVariableName(Port, 0, 0, LabelIndices(Bank)))
            ValueEntries(Bank).VarNo = LabelIndices(Bank)
            ' Width tracks the largest variable number so that the arrays below can be indexed by
            ' it.
            If Width < LabelIndices(Bank) Then Width = LabelIndices(Bank)
        Next
        ReDim TitleLines(Width)
        ReDim SubtitleLines(Width)
        For Bank = 1 To Path
            ' These arrays are indexed by variable number, not by column position.
            TitleLines(LabelIndices(Bank)) = ColumnLabels(Bank)
            SubtitleLines(LabelIndices(Bank)) = Trim(CellWriter.GetVariableName(0, 0, 0, LabelIndices(Bank)))
        Next
        ReDim LowerBounds2(OffsetEnd)
        ReDim MinimaValues(OffsetEnd)
        ProgressReporter.DoEvents()
        IsHidden = CellWriter.GetCount()
        ProgressReporter.DoEvents()
        IsEnabled = 1 : IsValid = IsHidden
        ' The grid needs at least as many items from CellWriter.GetCount as there are bins,
        ' otherwise the import fails.
        If IsHidden < OffsetEnd Then OffsetStart = _messages(28) : Exit Sub
        ' The document is reset and the rulers are initialised only after every check has passed.
        ReportPrinter.ResetDocument(HeSeriesData)
        InitializeRulers()
    End Sub

End Class
End Namespace
