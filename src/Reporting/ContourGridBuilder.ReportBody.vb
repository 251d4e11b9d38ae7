' Writes two report sections into HeSeriesData through ReportPrinter: a body with one row per
' channel, and a summary of per-statistic rows. Each section sets
' ReportSettings.PageLayout.OutputWidth, writes its header (WriteTitleBlock or
' WriteSecondaryTitle), then emits rows through WriteSectionRow. The header leaves Rulers(8)
' active, so every data row that follows uses those tab stops. The summary path stores the range
' in the MinX and MaxX fields before calling WriteDetailRows, which reads them for each of its
' rows.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

    ''' <summary>
    ''' Writes the title, then a section title chosen by SeriesCount. Two header rows follow on
    ''' Rulers(7): the first is written with Underline 0 and the second with Underline -1, so only
    ''' the lower row is underlined.
    ''' </summary>
    Private Sub WriteTitleBlock()
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        ReportPrinter.ApplyFormatting(HeSeriesData, 1, 1)
        HeSeriesData.FirstSectionTitle = 1
        If SeriesCount = 1 Then
            ReportPrinter.WriteSectionTitle(_messages(65), 0, HeSeriesData)
        Else
            ReportPrinter.WriteSectionTitle(_messages(91), 0, HeSeriesData)
        End If
        ReportPrinter.ApplyTabStops(Rulers(7), HeSeriesData)
        HeSeriesData.Underline = 0
        ReportPrinter.WriteRow("", 0, "", 0, _messages(67), 0, _messages(4), 0, "", 0, _messages(49), 0, _messages(68), 0, HeSeriesData)
        HeSeriesData.Underline = -1
        ReportPrinter.WriteRow(_messages(66), 0, _messages(46), 0, _messages(45), 0, _messages(47), 0, _messages(48), 0, _messages(72), 0, _messages(17), 0, HeSeriesData)
        ' Formatting goes back to 0 and Rulers(8) is applied so that the data rows written next
        ' are plain and aligned to the data tab stops.
        ReportPrinter.ApplyFormatting(HeSeriesData, 0, 0)
        ReportPrinter.ApplyTabStops(Rulers(8), HeSeriesData)
    End Sub

    Private Sub WriteBody()

        ' Writes nothing at all, not even the title, when there are two series and Delta is 0.
        If SeriesCount = 2 And Delta = 0 Then Exit Sub
        ' The width grows with the channel count, for example OffsetEnd 5 gives 12. It is set
        ' before any output of this section.
        ReportSettings.PageLayout.OutputWidth = OffsetEnd + 7
        WriteTitleBlock()
        ' This optional leading row, like the channel rows below, takes Lambda and Mu for a single
        ' series and Alpha and Delta otherwise.
        If Depth > 0 Then
            If SeriesCount = 1 Then
                WriteSectionRow(_messages(8), Phase, Average, Lambda, Mu, MarginRight, HeSeriesData, Attempts)
            Else
                WriteSectionRow(_messages(8), Phase, Average, Alpha, Delta, MarginRight, HeSeriesData, Attempts)
            End If
        End If
        ' Channels run from 1 to OffsetEnd, so the value arrays are read from index 1. An
        ' OffsetEnd below 1 writes no channel rows. Each row title is looked up through
        ' CountsPerBin(Channel).
        For Channel = 1 To OffsetEnd
            If SeriesCount = 1 Then
                WriteSectionRow(TitleLines(CountsPerBin(Channel)), ProbabilityValues(Channel), ConfidenceValues(Channel), Lambda, Mu, MarginRight, HeSeriesData, Attempts)
            Else
                WriteSectionRow(TitleLines(CountsPerBin(Channel)), ProbabilityValues(Channel), ConfidenceValues(Channel), Alpha, Delta, MarginRight, HeSeriesData, Attempts)
            End If
        Next
        ' This closing row is always written, with -1 in both range positions instead of a range.
        WriteSectionRow(_messages(61), ScaleFactor, Mu, -1, -1, MarginRight, HeSeriesData, Attempts)
        ' When Delta is positive, two extra rows are added that start with the StringTable prefix.
        ' The second passes -2 and -1 as its range.
        If Delta > 0 Then
            WriteSectionRow(StringTable.GetString(50054) + _messages(62), Epsilon, Beta, Alpha, Delta, MarginRight, HeSeriesData, Attempts)
            WriteSectionRow(StringTable.GetString(50054) + _messages(63), Zeta, Delta, -2, -1, MarginRight, HeSeriesData, Attempts)
        End If
        ' When DataFormat is not empty, it is written as its own cells line before the closing
        ' blank line.
        If DataFormat <> "" Then
            ReportPrinter.WriteCells(DataFormat, 0, HeSeriesData)
        End If
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub


    ''' <summary>
    ''' Follows the same layout as WriteTitleBlock, but sets the Bold and Underline flags directly
    ''' instead of calling ApplyFormatting, and chooses the title by PointCount. DoEvents runs right
    ''' after the title block is written.
    ''' </summary>
    Private Sub WriteSecondaryTitle()
        HeSeriesData.TitleRuler = Rulers(6)
        ReportPrinter.WriteTitleBlock(HeSeriesData)
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyTabStops(Rulers(1), HeSeriesData)
        HeSeriesData.Underline = -1
        HeSeriesData.Bold = -1
        HeSeriesData.FirstSectionTitle = 1
        If PointCount = 1 Then

            ReportPrinter.WriteSectionTitle(_messages(64), 0, HeSeriesData)
        Else
            ReportPrinter.WriteSectionTitle(_messages(64) + StringTable.GetString(50054) + _messages(10), 0, HeSeriesData)
        End If
        ReportPrinter.ApplyTabStops(Rulers(7), HeSeriesData)
        HeSeriesData.Underline = 0
        ReportPrinter.WriteRow("", 0, "", 0, _messages(44), 0, _messages(4), 0, "", 0, _messages(49), 0, _messages(50), 0, HeSeriesData)
        HeSeriesData.Underline = -1
        ReportPrinter.WriteRow(_messages(9), 0, _messages(46), 0, _messages(45), 0, _messages(47), 0, _messages(48), 0, _messages(72), 0, _messages(17), 0, HeSeriesData)
        ' Both flags are cleared so the data rows under Rulers(8) are neither bold nor underlined.
        HeSeriesData.Underline = 0
        HeSeriesData.Bold = 0
        ReportPrinter.ApplyTabStops(Rulers(8), HeSeriesData)
    End Sub

    Private Sub WriteSummary()

        ' Uses the same skip rule as WriteBody, but tests PointCount instead of SeriesCount.
        If PointCount = 2 And Delta = 0 Then Exit Sub
        ' The width starts at 8 and gains 1 for each of the nine statistics below that is
        ' positive. For example, if only Total and Median are positive, the width is 10. The width
        ' ranges from 8 to 17.
        ReportSettings.PageLayout.OutputWidth = 8
        If Total > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If Maximum > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If Minimum > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If Kurtosis > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If Skew > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If MeanValue > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If Median > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If VarianceValue > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If UpperBound > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1

        WriteSecondaryTitle()
        ' MinX and MaxX must be set before WriteDetailRows is called, because every detail row
        ' takes them as its range.
        If PointCount = 1 Then
            WriteSectionRow(_messages(51), Eta, Nu, Lambda, Mu, MarginRight, HeSeriesData, Attempts)
            MaxX = Mu
            MinX = Lambda
            WriteDetailRows()
        Else
            WriteSectionRow(_messages(51), Eta, Nu, Alpha, Delta, MarginRight, HeSeriesData, Attempts)
            MaxX = Delta
            MinX = Alpha
            WriteDetailRows()
        End If
        If Delta > 0 Then
            WriteSectionRow(StringTable.GetString(50054) + _messages(62), Epsilon, Beta, Alpha, Delta, MarginRight, HeSeriesData, Attempts)
            WriteSectionRow(StringTable.GetString(50054) + _messages(63), Zeta, Delta, -2, -1, MarginRight, HeSeriesData, Attempts)
        End If
        If DataFormat <> "" Then
            ReportPrinter.WriteCells(DataFormat, 0, HeSeriesData)

        End If
        ReportPrinter.WriteBlankLine(HeSeriesData)
    End Sub

    ''' <summary>
    ''' Writes an optional Depth row, then nine statistic rows that share the StringTable prefix and
    ''' the MinX/MaxX range. It ends with the same ScaleFactor/Mu closing row as WriteBody.
    ''' WriteSummary writes its Delta rows after this closing row.
    ''' </summary>
    Private Sub WriteDetailRows()
        If Depth > 0 Then
            WriteSectionRow(StringTable.GetString(50054) + _messages(8), Phase, Average, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        End If
        WriteSectionRow(StringTable.GetString(50054) + _messages(52), Magnitude, Total, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(53), Energy, Maximum, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(60), Gradient, Minimum, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(54), Curvature, Kurtosis, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(55), Intercept, Skew, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(57), Residual, MeanValue, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(56), Slope, Median, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(58), [Error], VarianceValue, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(StringTable.GetString(50054) + _messages(59), Deviation, UpperBound, MinX, MaxX, MarginRight, HeSeriesData, Attempts)
        WriteSectionRow(_messages(61), ScaleFactor, Mu, -1, -1, MarginRight, HeSeriesData, Attempts)
    End Sub

End Class
End Namespace
