Namespace Reporting
Partial Friend NotInheritable Class AnalysisState

    ''' <summary>The rulers the report's tables use (slots 1 to 13).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 13)
    End Sub

    ''' <summary>The report's title block: the procedure's title, the response and the group variable.</summary>
    Private Sub SetTitle()
        Heterogeneity.Ptt.Title = Notes(1)
        Heterogeneity.Ptt.Line1a = Notes(2)
        Heterogeneity.Ptt.Line1b = _suffix
        Heterogeneity.Ptt.Line2a = Notes(3)
        Heterogeneity.Ptt.Line2b = _model.GroupLabel
        Heterogeneity.Ptt.Line3a = ""
        Heterogeneity.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0
    End Sub

    ''' <summary>
    ''' The ratios of the fitted terms with their limits at the run's confidence level, as the Cox
    ''' reports write them (ReportBuilder23.BuildPage): each term other than the target variable's,
    ''' its coefficient, the limits B -/+ z SE, and exp of the three (capped at 10000).
    ''' </summary>
    Private Sub BuildReport()
        Dim z As Double = 0
        Dim capped As Double = Math.Log(10000.0#)
        Dim lower, upper As Double
        If _model.ConfidenceLimit > 0 AndAlso _model.ConfidenceLimit < 1 Then z = Math.Abs(NormalDistribution.ComputeNormalQuantile((1 - _model.ConfidenceLimit) / 2))
        ReportSettings.PageLayout.OutputWidth = 7 + _coxModel.NumActiveXs
        ReportPrinter.AddSectionEntry(7, 7, Rotation, _sectionLists)
        Heterogeneity.FirstSectionTitle = 1
        Heterogeneity.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(Heterogeneity)
        ReportPrinter.ApplyTabStops(_rulers(1), Heterogeneity)
        ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(13254), 0, Heterogeneity)
        ReportPrinter.WriteBlankLine(Heterogeneity)
        ReportPrinter.ApplyTabStops(_rulers(5), Heterogeneity)
        ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, StringTable.GetString(912713), 0, StringTable.GetString(912713), 0, Heterogeneity)
        ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
        For j As Integer = 1 To _coxModel.NumActiveXs
            Dim dataIndex As Integer = _coxModel.XDNum(j)
            Dim isTarget As Boolean = False
            For varIndex As Integer = 1 To _model.DataSet.df(dataIndex).NumVars
                If _model.DataSet.Vars(_model.DataSet.df(dataIndex).VarId(varIndex)).Var.VarNo = _targetVarNo Then isTarget = True
            Next varIndex
            If isTarget Then Continue For
            _standardError = Math.Sqrt(Math.Abs(_coxModel.Var(j, j)))
            lower = _coxModel.B(j) - z * _standardError
            upper = _coxModel.B(j) + z * _standardError
            ReportPrinter.WriteRow(_model.DataSet.df(dataIndex).Label, 0,
                ValueFormatter.FormatValue(_coxModel.B(j), _labels(1)), IterationLimit,
                ValueFormatter.FormatValue(lower, _labels(1)), IterationLimit,
                ValueFormatter.FormatValue(upper, _labels(1)), IterationLimit,
                RatioText(_coxModel.B(j), capped), IterationLimit,
                RatioText(lower, capped), IterationLimit,
                RatioText(upper, capped), IterationLimit, Heterogeneity)
        Next j
        ReportPrinter.WriteSectionBreaks(Heterogeneity)
    End Sub

    ''' <summary>exp of a log ratio, or the large-ratio text from ln 10000 on.</summary>
    Private Function RatioText(ByVal logRatio As Double, ByVal capped As Double) As String
        If logRatio >= capped Then Return StringTable.GetString(951562)
        Return ValueFormatter.FormatValue(Math.Exp(logRatio), _labels(7))
    End Function

End Class
End Namespace
