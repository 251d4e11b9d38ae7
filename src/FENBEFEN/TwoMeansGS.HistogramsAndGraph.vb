' Writes one report section of two-sample bootstrap results for the entry selected by CurrentIndex
' in _looks. BuildGraph is the entry point: it sizes the output width, prints a heading and column
' headers, then writes three detail tables from the T2B data in the order Diff, M1, M2. After each
' table except the last it may repeat the heading and headers, then it prints a summary line. When
' ShowDetails is nonzero it calls DrawHistograms. That method fills Notes and ExtraPageCount,
' which BuildGraph then reads to decide whether to emit a picture section.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' Draws one histogram for each of the same three series as the tables (Diff, M1, M2), each
    ''' from its X values with Boot.Nb passed alongside. All three share the settings from templates
    ''' 44 and 45, the panel, Notes and ExtraPageCount.
    ''' </summary>
    Private Sub DrawHistograms()

        ' Reset before any drawing, so the ExtraPageCount > 0 check in BuildGraph reflects only
        ' this run. When Boot.Active is 0 it stays 0 and no picture section is written.
        ExtraPageCount = 0

        ' Histograms are produced only when the bootstrap entry is marked active; otherwise
        ' nothing is drawn.
        If _looks(CurrentIndex).T(0).Boot.Active <> 0 Then
            ' ExtraPageCount and Notes are handed to every call, so whatever the renderer records
            ' in them carries across all three histograms and back to BuildGraph.
            Reporting.PlotRenderer.CreateHistogram("", PlotTemplates(44).ParagraphValues(0),
                       CInt(PlotTemplates(45).ParagraphValues(0)), PlotTemplates(44).IntValue,
                       ExtraPageCount, Notes,
                       _looks(CurrentIndex).T(0).Boot.Nb,
                       _looks(CurrentIndex).T(0).Boot.T2B.Diff.X,
                       Reporting.StringTable.GetString(39112),
                       Reporting.StringTable.GetString(1121316),
                       _panel)

            Reporting.PlotRenderer.CreateHistogram("", PlotTemplates(44).ParagraphValues(0),
                       CInt(PlotTemplates(45).ParagraphValues(0)), PlotTemplates(44).IntValue,
                       ExtraPageCount, Notes,
                       _looks(CurrentIndex).T(0).Boot.Nb,
                       _looks(CurrentIndex).T(0).Boot.T2B.M1.X,
                       Reporting.StringTable.GetString(39112),
                       Reporting.StringTable.GetString(1315939),
                       _panel)

            Reporting.PlotRenderer.CreateHistogram("", PlotTemplates(44).ParagraphValues(0),
                       CInt(PlotTemplates(45).ParagraphValues(0)), PlotTemplates(44).IntValue,
                       ExtraPageCount, Notes,
                       _looks(CurrentIndex).T(0).Boot.Nb,
                       _looks(CurrentIndex).T(0).Boot.T2B.M2.X,
                       Reporting.StringTable.GetString(39112),
                       Reporting.StringTable.GetString(1315994),
                       _panel)
        End If
    End Sub

    ''' <summary>
    ''' Runs in a fixed order: width, heading, headers, three tables, summary, then optional
    ''' histograms. The page checks between tables rely on the pages already written by the tables
    ''' before them.
    ''' </summary>
    Private Sub BuildGraph()
        ' AlphaCount is floored at 6, so layout and page checks assume at least six alpha columns
        ' even when fewer are reported.
        If _looks(CurrentIndex).T(0).Boot.NAlphas >= 6 Then
            AlphaCount = _looks(CurrentIndex).T(0).Boot.NAlphas
        Else
            AlphaCount = 6
        End If

        ' Width grows by 4 per alpha column plus a margin of 4; e.g. NAlphas 4 gives AlphaCount 6
        ' and width 28, while NAlphas 9 gives width 40.
        Reporting.ReportSettings.PageLayout.OutputWidth = 4 + AlphaCount * 4

        Reporting.ReportPrinter.AddSectionEntry(57, 57, TitleRow, _sectionLists)

        ' The title ruler must be set before WriteTitleBlock, which receives the same report
        ' object.
        _report.TitleRuler = _rulers(6)
        Reporting.ProgressReporter.DoEvents()

        Reporting.ReportPrinter.WriteTitleBlock(_report)

        Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)

        Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
        _report.FirstSectionTitle = 1
        Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(584940), 0, _report)
        Reporting.ReportPrinter.WriteBlankLine(_report)

        ' Ruler 12 sets the tab stops used by the two header lines that follow; the same ruler is
        ' reapplied whenever the headers are repeated.
        Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)

        Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)

        Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)

        ' Formatting is reset to 0, 0 after the headers, so the table bodies are not printed in
        ' the heading style applied with 1, 1.
        Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)

        ' These labels are kept in fields because all three WriteDetailTable calls reuse them.
        FirstLabel = Reporting.StringTable.GetString(562005)
        SecondLabel = Reporting.StringTable.GetString(561996)
        ' The Diff table is passed the true NAlphas and Alpha, not the floored AlphaCount, so it
        ' prints only the alpha levels that exist.
        Reporting.HypothesisTests.WriteDetailTable(Reporting.StringTable.GetString(808044), FirstLabel, SecondLabel,
                                            _looks(CurrentIndex).T(0).Boot.T2B.Diff, _looks(CurrentIndex).T(0).Boot.NAlphas,
                                            _looks(CurrentIndex).T(0).Boot.Alpha, ResultCode, _report)

        ' If the next table may not fit, the heading is printed again with a different title
        ' string and the column headers are repeated. E.g. AlphaCount 6, CurrentPage 55 and
        ' PageLimit 60 give 61 > 60, so the block is repeated.
        If AlphaCount + Reporting.ReportSettings.PageLayout.CurrentPage > Reporting.ReportSettings.PageLayout.PageLimit Then
            _report.TitleRuler = _rulers(6)
            Reporting.ProgressReporter.DoEvents()

            Reporting.ReportPrinter.WriteTitleBlock(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)

            Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
            Reporting.ReportPrinter.WriteBlankLine(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)

            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)

            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)

            Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
        End If
        ' The M1 table goes under the same labels and alpha settings as the Diff table; only the
        ' title and data series change.
        Reporting.HypothesisTests.WriteDetailTable(Reporting.StringTable.GetString(1316049), FirstLabel, SecondLabel,
                                            _looks(CurrentIndex).T(0).Boot.T2B.M1, _looks(CurrentIndex).T(0).Boot.NAlphas,
                                            _looks(CurrentIndex).T(0).Boot.Alpha, ResultCode, _report)
        ' The same fit check is made before the M2 table, now against the page value as it stands
        ' after the M1 table.
        If AlphaCount + Reporting.ReportSettings.PageLayout.CurrentPage > Reporting.ReportSettings.PageLayout.PageLimit Then
            _report.TitleRuler = _rulers(6)

            Reporting.ProgressReporter.DoEvents()

            Reporting.ReportPrinter.WriteTitleBlock(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)

            Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
            Reporting.ReportPrinter.WriteBlankLine(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)

            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)

            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
            Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
        End If
        ' Last of the three tables, for the M2 series.
        Reporting.HypothesisTests.WriteDetailTable(Reporting.StringTable.GetString(1316062), FirstLabel, SecondLabel,
                                            _looks(CurrentIndex).T(0).Boot.T2B.M2, _looks(CurrentIndex).T(0).Boot.NAlphas,
                                            _looks(CurrentIndex).T(0).Boot.Alpha, ResultCode, _report)
        ' This check runs after the final table, so when it triggers, the repeated heading and
        ' headers come before the summary line rather than before another table.
        If AlphaCount + Reporting.ReportSettings.PageLayout.CurrentPage > Reporting.ReportSettings.PageLayout.PageLimit Then
            _report.TitleRuler = _rulers(6)

            Reporting.ProgressReporter.DoEvents()

            Reporting.ReportPrinter.WriteTitleBlock(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(1), _report)

            Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(858569), 0, _report)
            Reporting.ReportPrinter.WriteBlankLine(_report)

            Reporting.ReportPrinter.ApplyTabStops(_rulers(12), _report)

            Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(929116), 0, Reporting.StringTable.GetString(929187), 0, Reporting.StringTable.GetString(929212), 0, Reporting.StringTable.GetString(929305), 0, _report)

            Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(796405), 0, Reporting.StringTable.GetString(811864), 0, Reporting.StringTable.GetString(929338), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)

            Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
        End If
        Reporting.ReportPrinter.WriteBlankLine(_report)

        ' A CL_Type of 0 selects one label; any other value selects the other.
        If _looks(CurrentIndex).T(0).Boot.CL_Type = 0 Then
            TypeLabel = Reporting.StringTable.GetString(147311)
        Else
            TypeLabel = Reporting.StringTable.GetString(928832)
        End If

        ' The summary line is built by inserting the type label and the bootstrap count Nb between
        ' fixed strings.
        Summary = Reporting.StringTable.GetString(1316075) & TypeLabel & Reporting.StringTable.GetString(928943) & _looks(CurrentIndex).T(0).Boot.Nb & Reporting.StringTable.GetString(198807)
        Reporting.ReportPrinter.WriteCells(Summary, 0, _report)

        ' Both fields are cleared once the line is written, so no text is left over for later use.
        Summary = ""
        TypeLabel = ""

        Reporting.ReportPrinter.WriteBlankLine(_report)
        Reporting.ReportPrinter.WriteBlankLine(_report)

        ' The histograms and their picture section are optional and depend on ShowDetails.
        If ShowDetails <> 0 Then
            ' Notes is recreated with indexes 0 to 4 before drawing, so notes from an earlier run
            ' are not carried into this one.
            ReDim Notes(4)
            DrawHistograms()
            ' A picture section is written only if drawing left ExtraPageCount above zero; it
            ' receives the same Notes, captions, rulers and section lists.
            If ExtraPageCount > 0 Then
                _report.PictureSizeFlag = 0
                _report.FirstSectionTitle = 1
                Reporting.ReportPrinter.WritePictureSection(ExtraPageCount, Reporting.StringTable.GetString(651719), (58), (58), 6, Notes, TitleRow, Captions, _rulers, _sectionLists, _report)
            End If
        End If

    End Sub

End Class
End Namespace
