Namespace Reporting

''' <summary>
''' Life table (procedure 151): the Kaplan-Meier panel's data (SurvivalReportBuilder.ReadPanel),
''' grouped into the intervals that start at the report times (cell 11). LifeTableCalculator works
''' out the actuarial table of each group; ReportWriter3 loads the rows and writes the group
''' summary and the group comparisons; the life and hazard tables are written here.
''' </summary>
Friend NotInheritable Class ReportWriter2

    Private _km As ChartTypes.KMType
    Private _rows() As ChartTypes.KMRowType
    Private _table(,) As ChartTypes.KaplanMeierCell
    Private _he As ReportTypes.HeType
    Private _rulers(14) As ReportTypes.RulerType
    Private _titles() As String
    Private _plotCount As Integer
    Private _plotNames() As String
    Private _sectionCount As Integer
    Private _sectionList(1) As ReportTypes.SectionListType

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim message As String = ""
        ValueTools.LoadLabels(procedureId, _titles)
        Cursor.Current = Cursors.WaitCursor
        On Error GoTo L1
        ReportPrinter.InitializeRuler(_he.TitleRuler)
        If Not SurvivalReportBuilder.ReadPanel(_km, cells) Then
            message = _titles(22)
            GoTo L2
        End If
        ReportPrinter.ResetDocument(_he)
        ReportPrinter.SetStandardRulers(_rulers, 14)
        ReportWriter3.LoadData(_km, _rows, panel)
        If _km.FormError <> "" Then
            message = _km.FormError
            GoTo L2
        End If
        SurvivalReportBuilder.ReadTimes(_km, cells, _km.TMax)
        ' The table needs the starts of its intervals.
        If _km.NumRelTimes = 0 Then
            message = _titles(23)
            GoTo L2
        End If
        LifeTableCalculator.ComputeLifeTable(_km, _rows, _table)
        If _km.NMC > 0 Then LifeTableCalculator.ComputeRandomizationProbabilities(_km, _rows, panel)
        ReportSettings.PageLayout.PageBreakFlag = 0
        If CInt(cells(66).Values(0)) <> 0 Then ReportWriter3.WriteReport(0, _km, _rows, _titles, _rulers, _he, panel)
        For groupPos As Integer = 1 To _km.NumGroups
            If CInt(cells(60).Values(0)) <> 0 Then WriteLifeTable(_km.GOrder(groupPos))
            If CInt(cells(61).Values(0)) <> 0 Then WriteHazardTable(_km.GOrder(groupPos))
        Next
        ' The group comparisons: tests (87), group scores (90) and hazard ratios (152, 153, 155).
        Dim sections() As Integer = {2, 3, 9, 10, 11}
        Dim switches() As Integer = {87, 90, 152, 153, 155}
        For k As Integer = 0 To 4
            If CInt(cells(switches(k)).Values(0)) <> 0 Then ReportWriter3.WriteReport(sections(k), _km, _rows, _titles, _rulers, _he, panel)
        Next
        DrawPlots(cells, panel)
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

    ''' <summary>
    ''' One group's life table: each interval's start and end, the numbers entering, withdrawn
    ''' and dying, the effective number at risk, the proportion dying, and the
    ''' survival at the interval's start with its standard error and limits.
    ''' </summary>
    Private Sub WriteLifeTable(ByVal group As Integer)
        ReportSettings.PageLayout.OutputWidth = 5 + _km.NumRelTimes
        StartTable(group, "Life table", {"Start", "End", "Entering", "Withdrawn", "Dying", "At risk", "Proportion dying", "Survival", "SE", _km.CLAlphaStr & " lower", _km.CLAlphaStr & " upper"})
        For t As Integer = 1 To _km.NumRelTimes
            With _table(group, t)
                ReportPrinter.WriteRow(Number(.ZIJ, _km.FmtTime), 0, If(t < _km.NumRelTimes, Number(.ZIJP1, _km.FmtTime), ""), 0, .NAtRiskMid, _km.Dbl, .NCensor, _km.Dbl, .NDeaths, _km.Dbl, Number(.LambdaHat, _km.FmtTime), 0,
                    Number(.MHat, _km.FmtPct), 0, Number(.STSHat_SE.Value, _km.FmtPct), 0, Number(.STSHat_SE.SE, _km.FmtPct), 0, Number(.STSHat_SE.Lower, _km.FmtPct), 0, Number(.STSHat_SE.Upper, _km.FmtPct), 0, _he)
            End With
        Next
        ReportPrinter.WriteBlankLine(_he)
    End Sub

    ''' <summary>
    ''' One group's hazard table: each interval's hazard rate and probability density with their
    ''' standard errors, the cumulative hazard with its standard error, and the median residual
    ''' life of those surviving to the interval's start.
    ''' </summary>
    Private Sub WriteHazardTable(ByVal group As Integer)
        ReportSettings.PageLayout.OutputWidth = 5 + _km.NumRelTimes
        StartTable(group, "Hazard table", {"Start", "Hazard rate", "SE", "Density", "SE", "Cumulative hazard", "SE", "Median residual life"})
        For t As Integer = 1 To _km.NumRelTimes
            With _table(group, t)
                ReportPrinter.WriteRow(Number(.ZIJ, _km.FmtTime), 0, Number(.AHat_R_.Value, _km.FmtPct), 0, Number(.AHat_R_.SE, _km.FmtPct), 0, Number(.SHat.Value, _km.FmtPct), 0, Number(.SHat.SE, _km.FmtPct), 0,
                    Number(.LambdaHatK.Value, _km.FmtPct), 0, Number(.LambdaHatK.SE, _km.FmtPct), 0, Number(.ABar.Value, _km.FmtTime), 0, _he)
            End With
        Next
        ReportPrinter.WriteBlankLine(_he)
    End Sub

    ''' <summary>A table's title (with the group's label when there are several) and its headings.</summary>
    Private Sub StartTable(ByVal group As Integer, ByVal title As String, ByVal headings() As String)
        ReportPrinter.AddSectionEntry(1, 1, _sectionCount, _sectionList)
        CrossProducts.StartTable(title & If(_km.NumGroups > 1, ": " & _km.GroupName & " = " & _km.GroupLabels(group), ""), headings, _he, _rulers)
    End Sub

    Private Shared Function Number(ByVal value As Double, ByVal format As String) As String
        Return ValueFormatter.FormatValue(value, format)
    End Function

    ''' <summary>
    ''' The survival (plot cell 45), cumulative hazard (49) and hazard rate (53) plots of the
    ''' life table, each drawn when its check box is on (64, 65, 21).
    ''' </summary>
    Private Sub DrawPlots(ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim kinds() As PlotWriter.ChartState = {PlotWriter.ChartState.Survival, PlotWriter.ChartState.CumulativeHazard, PlotWriter.ChartState.Hazard}
        Dim titles() As String = {"Survival", "Cumulative hazard", "Hazard rate"}
        Dim plotCells() As Integer = {45, 49, 53}
        Dim switches() As Integer = {64, 65, 21}
        For p As Integer = 0 To 2
            If CInt(cells(switches(p)).Values(0)) = 0 Then Continue For
            Dim groups(_km.NumGroups) As ScatterPlots.LinePlotDataType
            For groupPos As Integer = 1 To _km.NumGroups
                If p = 2 Then
                    LifeTableCalculator.BuildFailurePlotData(_km.GOrder(groupPos), _km, _table, groups(groupPos))
                Else
                    LifeTableCalculator.BuildSurvivalPlotData(kinds(p), _km.GOrder(groupPos), _km, _table, groups(groupPos))
                End If
            Next
            SurvivalReportBuilder.DrawGroupLines(kinds(p), titles(p), groups, plotCells(p), _km, cells, panel, _plotCount, _plotNames)
        Next
    End Sub

End Class

End Namespace
