' Prints a per-stage table of interval bounds for two group means and for their difference, as one
' report section. BuildPlot registers the section, then walks stages 1 to NumStages of _looks,
' writing a header block whenever the running line count is zero and one row per stage. The line
' counter decides when the header repeats after a page fills.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

#Disable Warning BC42105, BC42106
#Enable Warning BC42105, BC42106

    Private Sub BuildPlot()
        Dim TT As Reporting.ReportTypes.RulerType
        Reporting.ReportPrinter.AddSectionEntry(Asc("G"), Asc("A"), SectionIndex, _sectionLists)

        Dim lines As Integer 'Variable for previous number of lines in printout 
        Dim i As Integer

        lines = 0
        ' Output width grows with the stage count, so five stages give 7 + 5 = 12.
        Reporting.ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages

        For i = 1 To _looks(0).NumStages
            'If first time check if page fits

            Dim value As Object
            ' The header block runs on the first stage and again after the counter is reset at the
            ' bottom of the loop.
            If lines = 0 Then
                _report.FirstSectionTitle = 1 'Write title 
                ' The footing lines are set only when breaks exist; otherwise Ptt keeps whatever
                ' it already held.
                If _breakParms.NumBreaks > 0 Then 'If breaks, this used as page footing
                    _report.Ptt.Line1a = Reporting.StringTable.GetString((340341))
                    _report.Ptt.Line1b = SubtitleText 'Page# 
                End If
                _report.TitleRuler = _rulers(1)
                Reporting.ReportPrinter.WriteTitleBlock(_report)
                Dim a As Double
                a = 0.99
                ' The ten ruler weights passed to ApplyRulerPreset. TT is then handed to
                ' ApplyTabStops with the same report.
                Dim Alpha() As Double = New Double() {0.0#, 0.5, 1.4, a, a, a, a, a, a, a}
                Reporting.ReportPrinter.ApplyRulerPreset(0, Alpha, TT)
                Reporting.ReportPrinter.ApplyTabStops(TT, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteSectionTitle((Reporting.StringTable.GetString((1320544))), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                Reporting.ReportPrinter.WriteCells((Reporting.StringTable.GetString((1320623)) & _group1Label), 0, _report)
                Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Reporting.ReportPrinter.WriteBlankLine(_report)
                Reporting.ReportPrinter.WriteRow(
Reporting.StringTable.GetString((893770)), 0, 
Reporting.StringTable.GetString((1320664)), 0, 
Reporting.StringTable.GetString((1320681)), 0, 
Reporting.StringTable.GetString((1320664)), 0, 
Reporting.StringTable.GetString((1320681)), 0, 
Reporting.StringTable.GetString((84070)), 0, 
Reporting.StringTable.GetString((84133)), 0, _report)

                Reporting.ReportPrinter.WriteRow(
Reporting.StringTable.GetString((893770)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
Reporting.StringTable.GetString((1320698)), 0, 
 _report)

                Reporting.ReportPrinter.WriteRow(
Reporting.StringTable.GetString((893770)), 0, 
Reporting.StringTable.GetString((1320715)), 0, 
Reporting.StringTable.GetString((1320715)), 0, 
Reporting.StringTable.GetString((1320732)), 0, 
Reporting.StringTable.GetString((1320732)), 0, 
Reporting.StringTable.GetString((352763)), 0, 
Reporting.StringTable.GetString((352763)), 0, 
 _report)

                Reporting.ReportPrinter.WriteRow(
Reporting.StringTable.GetString((339539)), 0, 
Reporting.StringTable.GetString((1320749)), 0, 
Reporting.StringTable.GetString((1320749)), 0, 
Reporting.StringTable.GetString((1320749)), 0, 
Reporting.StringTable.GetString((1320749)), 0, 
Reporting.StringTable.GetString((808044)), 0, 
Reporting.StringTable.GetString((808044)), 0, 
 _report)

                Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The header counts as seven lines toward the page limit.
                lines = lines + 7
            End If

            ' Write values across 
            ReDim _rowValues(10)
            _rowValues(1) = i.ToString


            With _looks(i)
                If .M1.N > 0 Then
                    ' Each bound is copied into value, formatted into a cell, then value is stored
                    ' back. Whatever FormatValue leaves in value becomes the stored bound.
                    value = .M1.LCL : _rowValues(2) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .M1.LCL = value
                    value = .M1.UCL : _rowValues(3) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .M1.UCL = value
                End If
                If .M2.N > 0 Then
                    value = .M2.LCL : _rowValues(4) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .M2.LCL = value
                    value = .M2.UCL : _rowValues(5) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .M2.UCL = value
                End If
                ' And evaluates every term. The difference interval needs both groups non-empty
                ' and at least three observations in total: sizes 1 and 1 skip it, while 1 and 2
                ' print it.
                If .M1.N > 0 And .M2.N > 0 And .M1.N + .M2.N > 2 Then
                    value = .TT.Unequal.LCL : _rowValues(6) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .TT.Unequal.LCL = value
                    value = .TT.Unequal.UCL : _rowValues(7) = Reporting.ValueFormatter.FormatValue(value, MeanFormat) : .TT.Unequal.UCL = value
                End If
            End With
            lines = lines + 1

            Reporting.ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)

            ' With a limit of 20, the seven header lines plus 13 rows reach 20, so the next stage
            ' reprints the header. No reset happens after the final stage.
            If lines >= Reporting.ReportSettings.PageLayout.PageLimit And i < _looks(0).NumStages Then lines = 0
        Next i

        ' Section breaks are written once, after all stage rows.
        Reporting.ReportPrinter.WriteSectionBreaks(_report)

    End Sub

End Class
End Namespace
