Namespace Reporting

''' <summary>
''' Non-detects, left-censored data (procedure 262): values below a detection limit are censored
''' on the left, so SurvivalAnalysis flips them (FlipCons - x) into right-censored times and runs
''' the Kaplan-Meier estimates on the flipped scale. The panel shares the Kaplan-Meier cells
''' (SurvivalReportBuilder.ReadPanel); the report is AppendReportSection 0 to 5 and the plot of
''' the distribution curves.
''' </summary>
Friend NotInheritable Class SurvivalTableBuilder

    Private _km As ChartTypes.KMType
    Private _rows() As ChartTypes.KMRowType
    Private _he As ReportTypes.HeType
    Private _rulers(14) As ReportTypes.RulerType
    Private _titles() As String
    Private _plotCount As Integer
    Private _plotNames() As String
    Private _sectionCount As Integer
    Private _sectionList(1) As ReportTypes.SectionListType

    ''' <summary>The report section AppendReportSection writes for each report check box.</summary>
    Private Shared ReadOnly SectionCells() As Integer = {66, 60, 87, 90, 59, 68}

    Friend Sub LoadSurvivalReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim message As String = ""
        ValueTools.LoadLabels(procedureId, _titles)
        Cursor.Current = Cursors.WaitCursor
        On Error GoTo L1
        ReportPrinter.InitializeRuler(_he.TitleRuler)
        If Not SurvivalReportBuilder.ReadPanel(_km, cells) Then
            message = _titles(22)
            GoTo L2
        End If
        ' The report's three descriptive percentiles: the quartiles.
        _km.DescPercentiles = New Double() {0, 0.25, 0.5, 0.75}
        ReportPrinter.ResetDocument(_he)
        ReportPrinter.SetStandardRulers(_rulers, 14)
        SurvivalAnalysis.BuildSurvivalTable(_km, _rows, panel)
        If _km.FormError <> "" Then
            message = _km.FormError
            GoTo L2
        End If
        SurvivalReportBuilder.ReadTimes(_km, cells, _km.OverAllMax)
        SurvivalAnalysis.ComputeLogRankTests(_km, _rows)
        ReportSettings.PageLayout.PageBreakFlag = 0
        For section As Integer = 0 To 5
            If CInt(cells(SectionCells(section)).Values(0)) <> 0 Then
                ReportPrinter.AddSectionEntry(section, section, _sectionCount, _sectionList)
                ' The full table (1) is written for each group in turn.
                If section = 1 Then
                    For groupPos As Integer = 1 To _km.NumGroups
                        _km.G = _km.GOrder(groupPos)
                        SurvivalAnalysis.AppendReportSection(section, _km, _rows, _titles, _rulers, _he, panel)
                    Next
                Else
                    SurvivalAnalysis.AppendReportSection(section, _km, _rows, _titles, _rulers, _he, panel)
                End If
            End If
        Next
        If CInt(cells(64).Values(0)) <> 0 Then DrawCurves(cells, panel)
        ReportPrinter.WritePictureSection(_plotCount, _titles(36), 36, 84, 3, _plotNames, _sectionCount, _titles, _rulers, _sectionList, _he)
        panel.WriteProcSettingsReport(1, _he)
L0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
L1:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0
L2:
        Cursor.Current = Cursors.Default
        MsgBox(message, MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>The curves of the groups (plot cell 45).</summary>
    Private Sub DrawCurves(ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim groups(_km.NumGroups) As ScatterPlots.LinePlotDataType
        For groupPos As Integer = 1 To _km.NumGroups
            SurvivalAnalysis.BuildGroupPlotData(_km.GOrder(groupPos), _km, _rows, groups(groupPos))
        Next
        SurvivalReportBuilder.DrawGroupLines(PlotWriter.ChartState.Survival, "Distribution", groups, 45, _km, cells, panel, _plotCount, _plotNames)
    End Sub

End Class

End Namespace
