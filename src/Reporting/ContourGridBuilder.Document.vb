' Writes one tabulated section of a report. WriteDocument loops Channel from 1 to SortMode. For
' each channel whose ZoneIndices entry is above -1, it calls ParseRowCode and then writes one row
' through WriteSectionRowWithRoot. ParseRowCode reads the row code in SeriesNames at the shared
' Channel field and leaves its results in Bank, Rank, FooterText, XLabel, YLabel and ZLabel, so it
' must only run after Channel is set. WriteDocumentHeader is called each time the row counter
' SampleEnd restarts at 1, and when Lane is set a summary line is built in Title and written after
' the table.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder
    Private Sub ParseRowCode()
        ' The code's form selects the branch. Here the rest of the string after the first
        ' character is the bank number, read with Val, so a non-numeric remainder gives Bank 0.
        ' This is the only branch that looks up labels through TickIndices; the others use
        ' CountsPerBin.
        If Left(SeriesNames(Channel), 1) = StringTable.GetString(352848) Then
            Bank = Val(Right(SeriesNames(Channel), Len(SeriesNames(Channel)) - 1))
            FooterText = TitleLines(TickIndices(Bank))
            If Lane Then
                ZLabel = SubtitleLines(TickIndices(Bank))
            End If
        ElseIf Mid(SeriesNames(Channel), 2, 3) = StringTable.GetString(5768) Then
            ' Only the first character is the bank number here, because characters two to four
            ' were matched as a whole; a non-digit first character gives Bank 0.
            Bank = Val(Mid(SeriesNames(Channel), 1, 1))
            FooterText = TitleLines(CountsPerBin(Bank))
            If Lane Then
                ZLabel = SubtitleLines(CountsPerBin(Bank))
            End If
        Else
            Dim trimChars As String
            If Mid(SeriesNames(Channel), 2, 3) = StringTable.GetString(5819) Then
                Bank = Val(Mid(SeriesNames(Channel), 1, 1))
                FooterText = TitleLines(CountsPerBin(Bank))
                ' The suffix is appended before trimming, so TrimText acts on the combined label.
                FooterText &= StringTable.GetString(1283709)
                trimChars = StringTable.GetString(50054)
                ValueFormatter.TrimText(FooterText, trimChars)
                If Lane Then
                    ZLabel = SubtitleLines(CountsPerBin(Bank))
                    ZLabel &= StringTable.GetString(1283709)
                    trimChars = StringTable.GetString(50054)
                    ValueFormatter.TrimText(ZLabel, trimChars)
                End If
            ElseIf Mid(SeriesNames(Channel), 2, 3) = StringTable.GetString(5839) Then
                Bank = Val(Mid(SeriesNames(Channel), 1, 1))
                FooterText = TitleLines(CountsPerBin(Bank))
                FooterText &= StringTable.GetString(1283714)
                trimChars = StringTable.GetString(50054)
                ValueFormatter.TrimText(FooterText, trimChars)
                If Lane Then
                    ZLabel = SubtitleLines(CountsPerBin(Bank))
                    ZLabel &= StringTable.GetString(1283714)
                    trimChars = StringTable.GetString(50054)
                    ValueFormatter.TrimText(ZLabel, trimChars)
                End If
            Else
                ' The code is read as four characters: the first and third are bank numbers for
                ' the Y and X labels, and the second and fourth are qualifiers. For example, a
                ' code whose first and third characters are 2 and 5 gives Bank 2 and Rank 5, with
                ' labels TitleLines(CountsPerBin(2)) and TitleLines(CountsPerBin(5)).
                Bank = Val(Mid(SeriesNames(Channel), 1, 1))
                Rank = Val(Mid(SeriesNames(Channel), 3, 1))
                YLabel = TitleLines(CountsPerBin(Bank))
                XLabel = TitleLines(CountsPerBin(Rank))
                ' A qualifier and its separator are appended only when it differs from the
                ' string-table value compared here.
                If (Mid(SeriesNames(Channel), 2, 1) <> StringTable.GetString(28070)) Then
                    YLabel = YLabel & StringTable.GetString(432388) & Mid(SeriesNames(Channel), 2, 1)
                End If
                If (Mid(SeriesNames(Channel), 4, 1) <> StringTable.GetString(28070)) Then
                    XLabel = XLabel & StringTable.GetString(432388) & Mid(SeriesNames(Channel), 4, 1)
                End If
                FooterText = YLabel & StringTable.GetString(193246) & XLabel
                trimChars = StringTable.GetString(50054)
                ValueFormatter.TrimText(FooterText, trimChars)
                ' With Lane set, the same Y and X label pair is rebuilt from SubtitleLines into
                ' ZLabel, while FooterText keeps the TitleLines version.
                If Lane Then
                    YLabel = SubtitleLines(CountsPerBin(Bank))
                    XLabel = SubtitleLines(CountsPerBin(Rank))
                    If (Mid(SeriesNames(Channel), 2, 1) <> StringTable.GetString(28070)) Then
                        YLabel = YLabel & StringTable.GetString(432388) & Mid(SeriesNames(Channel), 2, 1)
                    End If
                    If (Mid(SeriesNames(Channel), 4, 1) <> StringTable.GetString(28070)) Then
                        XLabel = XLabel & StringTable.GetString(432388) & Mid(SeriesNames(Channel), 4, 1)
                    End If
                    ZLabel = YLabel & StringTable.GetString(193246) & XLabel
                    trimChars = StringTable.GetString(50054)
                    ValueFormatter.TrimText(ZLabel, trimChars)
                End If
            End If
        End If
    End Sub
    Private Sub WriteDocumentHeader()
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData) '     BOLD.RST
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        '        *  DETERMINE TITLE FOR X AXIS. 
        If ColumnCount = 1 Then
            ReportPrinter.WriteSectionTitle(_messages(73), 0, HeSeriesData) '     X LABEL
        Else
            ' A second message is joined onto the X title only when ColumnCount is not 1.
            ReportPrinter.WriteSectionTitle(_messages(73) & StringTable.GetString(50054) & _messages(10), 0, HeSeriesData) '     X LABEL
        End If
        ReportPrinter.ApplyTabStops(Rulers(7), HeSeriesData) '   NONBOLD.RST
        HeSeriesData.Underline = -1
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 0)
        ' The formatting flags change from (1,0) to (1,1) between the two seven-cell heading rows
        ' and are cleared to (0,0) before the body ruler is applied.
        ReportPrinter.WriteRow("", 0, "", 0, _messages(51), 0, _messages(69), 0, "", 0, _messages(49), 0, _messages(11), 0, HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        ReportPrinter.WriteRow(_messages(77), 0, _messages(46), 0, _messages(95), 0, _messages(70), 0, _messages(71), 0, _messages(72), 0, _messages(17), 0, HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 0, 0)
        ReportPrinter.ApplyTabStops(Rulers(8), HeSeriesData) '   NORMAL.RST
    End Sub
    Private Sub WriteDocument()
        ' Nothing is written for two columns when Delta is exactly zero.
        If ColumnCount = 2 And Delta = 0# Then Exit Sub
        ' OutputWidth is 4, plus one for each selected channel, plus 2 when Lane is set; three
        ' selected channels with Lane give 4 + 3 + 2 = 9.
        ReportSettings.PageLayout.OutputWidth = 4
        '        * ** ROWS IN 1ST COLUMN OF ARRAY STATS ** 
        For Channel = 1 To SortMode
            If ZoneIndices(Channel) > -1 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        Next Channel
        If Lane Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2
        '        *  END OF ROWS TO BE PRINTED
        RowCount = -1
        SampleEnd = 0
        Title = ""
        HeSeriesData.FirstSectionTitle = 1
        For Channel = 1 To SortMode
            If ZoneIndices(Channel) > -1 Then
                SampleEnd = SampleEnd + 1
                ' The heading is written whenever SampleEnd becomes 1, which happens at the first
                ' selected channel and again after each reset below.
                If SampleEnd = 1 Then WriteDocumentHeader()                     ' PRINT HEADINGS
                '                 * GET X TITLE (FIRST ENTRY OF ARRAY)
                If RowCount = -1 Then
                    If Lane Then
                        If Attempts = 2 Then
                            ' When Attempts is 2, values are converted to Single before CStr, so
                            ' the text shows single precision; otherwise the full value is
                            ' converted.
                            Title = CStr(CSng(NormalizedValues(0)))
                        Else
                            Title = CStr(NormalizedValues(0))
                        End If
                    End If
                    ' The first-entry row passes -1.0 for both trailing statistics, where channel
                    ' rows pass Lambda and Mu or Alpha and Delta.
                    Call WriteSectionRowWithRoot(_messages(12), NormalizedValues(0), WeightFactors(0), -1.0, -1.0, MarginRight, SourceFileName, HeSeriesData, Attempts)
                    RowCount = 0
                End If
                '             *  END OF GET X TITLE. 
                '             *  PRINT DEPENDENT VARIABLE LABELS AND X AXIS VALUES 
                ParseRowCode()
                If Lane Then
                    If Len(Title) = 0 Then
                        If Attempts = 2 Then
                            Title = CStr(CSng(NormalizedValues(Channel))) & StringTable.GetString(193246) & ZLabel
                        Else
                            Title = CStr(NormalizedValues(Channel)) & StringTable.GetString(193246) & ZLabel
                        End If
                    Else
                        ' The string-table separator is added only before non-negative values.
                        If NormalizedValues(Channel) >= 0 Then
                            Title = Title & StringTable.GetString(433444)
                        End If
                        If Attempts = 2 Then
                            Title = Title & CStr(CSng(NormalizedValues(Channel))) & StringTable.GetString(193246) & ZLabel
                        Else
                            Title = Title & NormalizedValues(Channel) & StringTable.GetString(193246) & ZLabel
                        End If
                        ZLabel = ""
                    End If
                End If
                '             *  PRINT OUTPUT VALUES 
                If ColumnCount = 1 Then
                    ' One column uses Lambda and Mu as the row statistics; any other column count
                    ' uses Alpha and Delta.
                    Call WriteSectionRowWithRoot(FooterText, NormalizedValues(Channel), WeightFactors(Channel), Lambda, Mu, MarginRight, SourceFileName, HeSeriesData, Attempts)
                Else
                    Call WriteSectionRowWithRoot(FooterText, NormalizedValues(Channel), WeightFactors(Channel), Alpha, Delta, MarginRight, SourceFileName, HeSeriesData, Attempts)
                End If
                ' SampleEnd resets when it reaches PageLimit or at the last channel, so the
                ' heading repeats every PageLimit rows; with PageLimit 20, it is written before
                ' rows 1, 21 and 41.
                If SampleEnd = ReportSettings.PageLayout.PageLimit Or Channel = SortMode Then SampleEnd = 0
                '             *  END IF ROW IS TO BE PRINTED
            End If
        Next Channel
        ReportPrinter.WriteBlankLine(HeSeriesData)
        ' With Lane set, the collected Title is written after the table under a string-table
        ' caption and then cleared for the next call.
        If Lane Then
            ReportPrinter.WriteCells(StringTable.GetString(584088), 0, HeSeriesData)
            ReportPrinter.WriteCells(Title, 0, HeSeriesData)
            ReportPrinter.WriteBlankLine(HeSeriesData)
            Title = ""
        End If
    End Sub
End Class
End Namespace
