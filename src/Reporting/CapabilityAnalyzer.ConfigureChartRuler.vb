' Writes one report block: it picks range-based or s-based lower and upper chart limits, clamps
' the lower one at zero, then uses ReportPrinter to write a title and two sections of labelled
' value rows for the current Columns index. Every write takes HeightKind, so the ruler, formatting
' and FirstSectionTitle set just before a write shape it, and the order of ApplyTabStops,
' ApplyFormatting and WriteCells matters. ReportTitle is reused as a per-row label suffix.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityAnalyzer

    Private Sub ConfigureChartRuler()
        ' When RangeChart is 0 the rbar limits are read; any other value selects the sbar limits.
        If _chartParams.RangeChart = 0 Then
            Description = StringTable.GetString(373436)
            Tolerance = _chartParams.rbarLow(Columns)
            Margin = _chartParams.rbarUp(Columns)
        Else
            Description = StringTable.GetString(352839)
            Tolerance = _chartParams.sbarLow(Columns)
            Margin = _chartParams.sbarUp(Columns)
        End If
        ' A negative lower limit is clamped to zero, for example -0.4 becomes 0; Margin is kept
        ' exactly as read.
        If Tolerance < 0 Then
            Tolerance = 0
        End If
        ReportSettings.PageLayout.OutputWidth = 18
        NoteWriter.AppendText(_panel.RichTextBox_Notes, Headers(20))
        HeightKind.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(HeightKind)
        ReportPrinter.ApplyTabStops(_rulers(1), HeightKind)
        ' Lets pending UI messages run between writing the title block and the body.
        ProgressReporter.DoEvents()
        ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        ' This flag is set before each WriteSection call, and again before the second section.
        HeightKind.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(920829) & Name, StringTable.GetString(920829) & Name, 0, HeightKind)
        ReportPrinter.AddSectionEntry(124, 20, LimitCount, Sections)
        ReportPrinter.ApplyTabStops(_rulers(2), HeightKind)
        ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(920876) & Footer, 0, Counts(Columns), PointCount, HeightKind)
        ReportPrinter.WriteBlankLine(HeightKind)
        ReportPrinter.ApplyTabStops(_rulers(10), HeightKind)
        ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(920897), 0, StringTable.GetString(811864), 0, HeightKind)
        ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(920928), 0, Transfer(Columns, 1), PointCount, HeightKind)
        ' The row taken from Transfer column 0 appears only when FixedMeanInt is 1.
        If _chartParams.FixedMeanInt = 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(920975), 0, Transfer(Columns, 0), PointCount, HeightKind)
        End If
        ReportPrinter.WriteBlankLine(HeightKind)
        ReportPrinter.ApplyTabStops(_rulers(11), HeightKind)
        ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
        HeightKind.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(921032) & Name, StringTable.GetString(921032) & Name, 0, HeightKind)
        ReportPrinter.AddSectionEntry(125, 25, LimitCount, Sections)
        ReportPrinter.WriteBlankLine(HeightKind)
        ' The two heading rows that follow are written with Underline set to -1, before formatting
        ' returns to 0, 0 for the value rows.
        HeightKind.Underline = -1
        ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, HeightKind)
        ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, HeightKind)
        ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
        ' Only the row whose index equals Cells (2, 3 or 1) gets the marker text as a suffix, and
        ' the others get an empty one. For example, Cells = 3 marks only the InfluenceLine column
        ' 3 row.
        If Cells = 2 Then
            ReportTitle = StringTable.GetString(193246)
        Else
            ReportTitle = ""
        End If
        ReportPrinter.WriteCells(StringTable.GetString(921081) & ReportTitle, 0, Matrix(Columns, 2), PointCount, _decimals(Columns, 2), PointCount, HeightKind)
        ' The InfluenceLine column 3 row is left out entirely when Threads is 2.
        If Threads <> 2 Then
            If Cells = 3 Then
                ReportTitle = StringTable.GetString(193246)
            Else
                ReportTitle = ""
            End If
            ReportPrinter.WriteCells(StringTable.GetString(921110) & ReportTitle, 0, InfluenceLine(Columns, 3), PointCount, _decimals(Columns, 3), PointCount, HeightKind)
        End If
        If Cells = 1 Then
            ReportTitle = StringTable.GetString(193246)
        Else
            ReportTitle = ""
        End If
        ' Threads = 2 changes only the row label; the values still come from InfluenceLine column
        ' 1.
        If Threads = 2 Then
            ReportPrinter.WriteCells(StringTable.GetString(838580) & ReportTitle, 0, InfluenceLine(Columns, 1), PointCount, _decimals(Columns, 1), PointCount, HeightKind)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(921165) & ReportTitle, 0, InfluenceLine(Columns, 1), PointCount, _decimals(Columns, 1), PointCount, HeightKind)
        End If
        ' When Bins is 2 or 3, an extra row is written with an empty value cell and only the
        ' column 0 decimals.
        If Bins = 2 Or Bins = 3 Then
            ReportPrinter.WriteCells(StringTable.GetString(921216), 0, "", 0, _decimals(Columns, 0), PointCount, HeightKind)
        End If
        ReportPrinter.WriteBlankLine(HeightKind)
        ReportPrinter.WriteCells(StringTable.GetString(921247), 0, HeightKind)
        ReportPrinter.WriteBlankLine(HeightKind)
        ReportPrinter.WriteBlankLine(HeightKind)
    End Sub
End Class
End Namespace
