' Builds a report table of likelihood-ratio chi-square tests. Each row shows a label, its degrees
' of freedom, -2 times a log-likelihood, the chi-square statistic and the upper-tail p-value.
' WriteBaseTerms writes one row per term plus a final model row, then a closing note. Whenever its
' page counter Lag is zero, it calls WriteIntroduction first. Rows are built in the shared
' _rowValues array, together with the class fields Threshold, Tolerance and Ratio, and are sent to
' ReportPrinter through HeTestKind. WriteHeader writes the column headings.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport


    Private Sub WriteBaseTerms()
        Dim sectionKind As Integer = 7
        Dim sectionLevel As Integer = 7
        ReportPrinter.AddSectionEntry(sectionKind, sectionLevel, Segment, Sections)

        ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.ReportData.NumTerms
        ' Starting Lag at zero makes the first pass write the introduction before any row.
        Lag = 0
        HeTestKind.FirstSectionTitle = 1
        ' The loop runs NumTerms + 1 times, because the extra last pass writes the full-model row.
        For Margin = 1 To Parameters2.ReportData.NumTerms + 1

            If Lag = 0 Then
                WriteIntroduction()
            End If
            Lag += 1
            ' ReDim without Preserve clears every cell, so nothing is left over from the previous
            ' row. Cell 6 is never filled, so it prints empty.
            ReDim _rowValues(6)

            ' When there is an intercept, the first row tests the null model against the full
            ' model. Its degrees of freedom are NumBs - (GroupCount - 1); for example, NumBs = 10
            ' and GroupCount = 3 give 8. With NullLogLike = -120 and ModelLogLike = -100, the
            ' statistic is 2 * 20 = 40.
            If Margin = 1 And Parameters2.ReportData.Intercept = 1 Then
                Threshold = _subModel.NumBs - (Parameters2.GroupCount - 1.0#)
                _rowValues(1) = StringTable.GetString(352854)
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(-2.0# * Parameters2.NullLogLike, HeaderText)
                Tolerance = 2.0# * Math.Abs(Parameters2.NullLogLike - Parameters2.ModelLogLike)
                Ratio = 1.0# - NormalDistribution.ChiSquareCdf(Tolerance, Threshold)
                _rowValues(4) = ValueFormatter.FormatValue(Tolerance, HeaderText)
                _rowValues(5) = ValueFormatter.FormatValue(Ratio, SubtitleText)
            ElseIf Margin = Parameters2.ReportData.NumTerms + 1 Then
                _rowValues(1) = StringTable.GetString(951032)
                If Parameters2.ReportData.Intercept = 1 Then
                    Threshold = _subModel.NumBs - (Parameters2.GroupCount - 1)
                Else
                    Threshold = _subModel.NumBs
                End If
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(-2.0# * Parameters2.ModelLogLike, HeaderText)
            Else
                ' A term's degrees of freedom are NumDF * (GroupCount - 1); for example, NumDF = 2
                ' and GroupCount = 3 give 4.
                Threshold = Parameters2.ReportData.Terms(Margin).NumDF * (Parameters2.GroupCount - 1)
                _rowValues(1) = Parameters2.ReportData.Terms(Margin).NameCase
                _rowValues(2) = Threshold
                _rowValues(3) = ValueFormatter.FormatValue(-2.0# * Parameters2.ReportData.Terms(Margin).LogLike, HeaderText)
                Tolerance = 2.0# * Abs(Parameters2.ReportData.Terms(Margin).LogLike - Parameters2.ModelLogLike)
                Ratio = 1.0# - NormalDistribution.ChiSquareCdf(Tolerance, Threshold)
                _rowValues(4) = ValueFormatter.FormatValue(Tolerance, HeaderText)
                _rowValues(5) = ValueFormatter.FormatValue(Ratio, SubtitleText)

            End If
            ' A label longer than MaxNameLength is written on its own line. The numbers then
            ' follow on the next row, with an empty first cell.
            If Len(_rowValues(1)) > Parameters2.MaxNameLength Then
                ReportPrinter.WriteCells(_rowValues(1), 0, HeTestKind)
                ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), Alignment, _rowValues(6), Alignment, HeTestKind)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), Alignment, _rowValues(3), Alignment, _rowValues(4), Alignment, _rowValues(5), Alignment, _rowValues(6), Alignment, HeTestKind)
            End If
            ' When a page fills and terms remain, resetting Lag makes the next pass write the
            ' introduction again.
            If Lag = ReportSettings.PageLayout.PageLimit And Margin < Parameters2.ReportData.NumTerms Then
                Lag = 0
            End If
        Next
        ReportPrinter.WriteBlankLine(HeTestKind)   'Skip a row
        _rowValues(1) = StringTable.GetString(1113087)
        ReportPrinter.WriteCells(_rowValues(1), 0, HeTestKind)
        ReportPrinter.WriteBlankLine(HeTestKind)   'Skip a row

    End Sub


    ''' <summary>
    ''' Uses ruler 17 for both the title ruler and the tab stops. This keeps the three heading rows
    ''' aligned with the data columns.
    ''' </summary>
    Private Sub WriteHeader()
        HeTestKind.TitleRuler = _rulers(17)
        ReportPrinter.WriteTitleBlock(HeTestKind)
        ReportPrinter.ApplyTabStops(_rulers(17), HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(867673), 0, HeTestKind)
        ReportPrinter.WriteBlankLine(HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, StringTable.GetString(959441), 0, StringTable.GetString(959441), 0, HeTestKind)
        ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(1087155), 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, HeTestKind)
        ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(1111404), 0, StringTable.GetString(1113288), 0, HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
    End Sub

End Class
End Namespace
