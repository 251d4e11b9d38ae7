Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder

    ''' <summary>The report's title; the title lines are cleared so none carries over from an earlier report.</summary>
    Private Sub SetPlotTitles()
        _heSection.Ptt.Title = _labels(1)
        _heSection.Ptt.Line1a = ""
        _heSection.Ptt.Line1b = ""
        _heSection.Ptt.Line2a = ""
        _heSection.Ptt.Line2b = ""
        _heSection.Ptt.Line3a = ""
        _heSection.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0
    End Sub

    ''' <summary>
    ''' The fitted reliability of the current group at each of its survival points: the point, the
    ''' estimate and its lower and upper confidence limits, one row each.
    ''' </summary>
    Private Sub BuildSurvivalTable()
        Dim group As Integer = _dataSet.GroupIndex
        ReportSettings.PageLayout.OutputWidth = 6 + _linePlotParms.NumSurvivors
        _heSection.FirstSectionTitle = 1
        _heSection.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_heSection)
        ReportPrinter.ApplyTabStops(_rulers(2), _heSection)
        ReportPrinter.ApplyFormatting(_heSection, 1, 1)
        ReportPrinter.WriteSectionTitle(_labels(68) & StringTable.GetString(50054) & _groupLabels(group), 0, _heSection)
        ReportPrinter.ApplyFormatting(_heSection, 0, 0)
        For point As Integer = 1 To _linePlotParms.NumSurvivors
            ReportPrinter.WriteCells(ValueFormatter.FormatValue(_survivalCurveTable(0, group, point), _dataSet.ValueFormat), 0, _
                ValueFormatter.FormatValue(_survivalCurveTable(1, group, point), _dataSet.ValueFormat), 0, _
                ValueFormatter.FormatValue(_survivalCurveTable(2, group, point), _dataSet.ValueFormat), 0, _
                ValueFormatter.FormatValue(_survivalCurveTable(3, group, point), _dataSet.ValueFormat), 0, _heSection)
        Next point
        ReportPrinter.WriteSectionBreaks(_heSection)
    End Sub

End Class
End Namespace
