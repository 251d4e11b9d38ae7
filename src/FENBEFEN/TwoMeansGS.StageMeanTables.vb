' Renders two per-stage tables for a two-sample comparison: one with sample sizes, means, the
' difference in means and standard deviations, and one with confidence limits for each mean and
' for the difference. Both read _looks, where element 0 holds the stage count and the per-stage
' sizes N1In and N2In, and elements 1 to NumStages hold each stage's results. Each routine
' registers a section entry, then loops over the stages and writes a title block and column
' headings whenever the line counter S is zero. Both share _report and _rowValues and finish with
' section breaks.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " Members "

#End Region

    Private Sub RenderPrimaryTable()

        Const TotalHeight As Integer = 71
        Const TotalWidth As Integer = 65
        Reporting.ReportPrinter.AddSectionEntry(TotalHeight, TotalWidth, TitleRow, _sectionLists)

        ' S counts lines used on the current page; starting at zero makes the first stage write
        ' the headings.
        Dim S As Integer = 0
        ' The output width is 7 plus the stage count, so three stages give 10.
        Reporting.ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages

        ' These totals carry over from stage to stage, so a stage without observations still shows
        ' a running size.
        Dim M1nObs As Double = 0
        Dim M2nObs As Double = 0

        For i As Integer = 1 To _looks(0).NumStages
            ' Runs for the first stage and again after each page reset, so every page repeats the
            ' headings.
            If S = 0 Then
                ' The break note lines are set only when breaks exist; otherwise _report keeps
                ' whatever they already held.
                If _breakParams.NumBreaks > 0 Then
                    _report.Ptt.Line1a = Reporting.StringTable.GetString(340341)
                    _report.Ptt.Line1b = _breakNote
                End If
                _report.TitleRuler = _rulers(1)
                Reporting.ReportPrinter.WriteTitleBlock(_report)
                Dim Adj As Double = 0.85
                ' There is one weight per column position; the first is zero and the seven data
                ' columns after the stage column share Adj.
                Dim Weights() As Double = {0, 0.5, 1.2, Adj, Adj, Adj, Adj, Adj, Adj, Adj}
                Dim Ruler0 As Reporting.ReportTypes.RulerType
                Reporting.ReportPrinter.ApplyRulerPreset(0, Weights, Ruler0)
                Reporting.ReportPrinter.ApplyTabStops(Ruler0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(201097), 0, _report)
                Reporting.ReportPrinter.WriteBlankLine(_report)
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(893770), 0, Reporting.StringTable.GetString(1320503), 0, Reporting.StringTable.GetString(1320510), 0, Reporting.StringTable.GetString(1320519), 0, Reporting.StringTable.GetString(1320510), 0, Reporting.StringTable.GetString(915714), 0, Reporting.StringTable.GetString(1320519), 0, Reporting.StringTable.GetString(1320510), 0, _report)
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(339539), 0, Reporting.StringTable.GetString(1320528), 0, Reporting.StringTable.GetString(1320535), 0, Reporting.StringTable.GetString(204463), 0, Reporting.StringTable.GetString(204463), 0, Reporting.StringTable.GetString(808044), 0, Reporting.StringTable.GetString(670495), 0, Reporting.StringTable.GetString(670495), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The heading block is counted as seven lines toward the page limit.
                S = S + 7
            End If

            ' A fresh array with indices 0 to 10 is built for each row so cells from the previous
            ' stage never carry over; index 0 is not used.
            _rowValues = New Object(10) {}
            _rowValues(1) = i.ToString

            With _looks(i)
                Dim M1N As Double = _looks(0).N1In(i)
                Dim M2N As Double = _looks(0).N2In(i)
                ' A stage with observed M1 data shows its own N; otherwise that stage's planned
                ' N1In is added to the running total. For example, 20 observed at stage 1 and no
                ' data at stage 2 with N1In(2) = 15 gives 35.
                If .M1.N > 0 Then
                    M1nObs = .M1.N
                Else
                    M1nObs = M1nObs + M1N
                End If
                If .M2.N > 0 Then
                    M2nObs = .M2.N
                Else
                    M2nObs = M2nObs + M2N
                End If
                _rowValues(2) = Reporting.ValueFormatter.FormatValue(M1nObs, Reporting.StringTable.GetString(5586))
                _rowValues(3) = Reporting.ValueFormatter.FormatValue(M2nObs, Reporting.StringTable.GetString(5586))
                ' Means need at least one observation and the difference needs both samples; unmet
                ' cells stay empty and print blank.
                If .M1.N > 0 Then _rowValues(4) = Reporting.ValueFormatter.FormatValue(.M1.Mean, _meanFormat)
                If .M2.N > 0 Then _rowValues(5) = Reporting.ValueFormatter.FormatValue(.M2.Mean, _meanFormat)
                If .M1.N > 0 And .M2.N > 0 Then _rowValues(6) = Reporting.ValueFormatter.FormatValue(.Diff, _meanFormat)
                ' Standard deviations are shown only with two or more observations in that sample.
                If .M1.N > 1 Then _rowValues(7) = Reporting.ValueFormatter.FormatValue(.M1.StdDev, _stdDevFormat)
                If .M2.N > 1 Then _rowValues(8) = Reporting.ValueFormatter.FormatValue(.M2.StdDev, _stdDevFormat)
            End With

            S = S + 1
            Reporting.ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
            ' S is reset only while stages remain, so the next iteration starts a new page with
            ' fresh headings.
            If S >= Reporting.ReportSettings.PageLayout.PageLimit And i < _looks(0).NumStages Then S = 0

        Next
        ' Closes the section once every stage row has been written.
        Reporting.ReportPrinter.WriteSectionBreaks(_report)
    End Sub

    Private Sub RenderAlternateTable()
        Const TotalHeight As Integer = 71
        Const TotalWidth As Integer = 65
        Reporting.ReportPrinter.AddSectionEntry(TotalHeight, TotalWidth, TitleRow, _sectionLists)

        Dim S As Integer = 0
        Reporting.ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages
        For i As Integer = 1 To _looks(0).NumStages
            If S = 0 Then
                ' Unlike the primary table, this table sets FirstSectionTitle before each title
                ' block.
                _report.FirstSectionTitle = 1
                If _breakParams.NumBreaks > 0 Then
                    _report.Ptt.Line1a = Reporting.StringTable.GetString(340341)
                    _report.Ptt.Line1b = _breakNote
                End If
                _report.TitleRuler = _rulers(1)
                Reporting.ReportPrinter.WriteTitleBlock(_report)
                Dim Adj As Double = 0.99
                Dim Weights() As Double = {0, 0.5, 1.4, Adj, Adj, Adj, Adj, Adj, Adj, Adj}
                Dim Ruler0 As Reporting.ReportTypes.RulerType
                Reporting.ReportPrinter.ApplyRulerPreset(0, Weights, Ruler0)
                Reporting.ReportPrinter.ApplyTabStops(Ruler0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(1320544), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)

                ' ExtraLabel is appended to this caption line, which is written without formatting
                ' between the section title and the headings.
                Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1320623) + ExtraLabel, 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteBlankLine(_report)
                ' Four heading rows are written here, and the same seven lines are added to S as
                ' in the primary table.
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(893770), 0, Reporting.StringTable.GetString(1320664), 0, Reporting.StringTable.GetString(1320681), 0, Reporting.StringTable.GetString(1320664), 0, Reporting.StringTable.GetString(1320681), 0, Reporting.StringTable.GetString(84070), 0, Reporting.StringTable.GetString(84133), 0, _report)
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(893770), 0, Reporting.StringTable.GetString(1320698), 0, Reporting.StringTable.GetString(1320698), 0, Reporting.StringTable.GetString(1320698), 0, Reporting.StringTable.GetString(1320698), 0, Reporting.StringTable.GetString(1320698), 0, Reporting.StringTable.GetString(1320698), 0, _report)
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(893770), 0, Reporting.StringTable.GetString(1320715), 0, Reporting.StringTable.GetString(1320715), 0, Reporting.StringTable.GetString(1320732), 0, Reporting.StringTable.GetString(1320732), 0, Reporting.StringTable.GetString(352763), 0, Reporting.StringTable.GetString(352763), 0, _report)
                Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(339539), 0, Reporting.StringTable.GetString(1320749), 0, Reporting.StringTable.GetString(1320749), 0, Reporting.StringTable.GetString(1320749), 0, Reporting.StringTable.GetString(1320749), 0, Reporting.StringTable.GetString(808044), 0, Reporting.StringTable.GetString(808044), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                S = S + 7
            End If
            _rowValues = New Object(10) {}
            _rowValues(1) = i.ToString

            With _looks(i)
                ' Limits for a sample appear only when that sample has observations, and the lower
                ' and upper limits are shown as a pair.
                If .M1.N > 0 Then
                    _rowValues(2) = Reporting.ValueFormatter.FormatValue(.M1.LCL, _meanFormat)
                    _rowValues(3) = Reporting.ValueFormatter.FormatValue(.M1.UCL, _meanFormat)
                End If
                If .M2.N > 0 Then
                    _rowValues(4) = Reporting.ValueFormatter.FormatValue(.M2.LCL, _meanFormat)
                    _rowValues(5) = Reporting.ValueFormatter.FormatValue(.M2.UCL, _meanFormat)
                End If
                ' Limits for the difference come from TT.Unequal and need both samples non-empty
                ' with more than two observations in total. For example, 1 and 1 gives 2 and stays
                ' blank, while 1 and 2 gives 3 and is shown.
                If .M1.N > 0 And .M2.N > 0 And .M1.N + .M2.N > 2 Then
                    _rowValues(6) = Reporting.ValueFormatter.FormatValue(.TT.Unequal.LCL, _meanFormat)
                    _rowValues(7) = Reporting.ValueFormatter.FormatValue(.TT.Unequal.UCL, _meanFormat)
                End If
            End With

            S = S + 1
            ' This row has seven cells, one fewer than the primary table.
            Reporting.ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
            If S >= Reporting.ReportSettings.PageLayout.PageLimit And i < _looks(0).NumStages Then S = 0
        Next
        Reporting.ReportPrinter.WriteSectionBreaks(_report)
    End Sub

End Class
End Namespace
