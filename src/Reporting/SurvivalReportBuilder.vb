Namespace Reporting

''' <summary>
''' Kaplan-Meier survival (procedure 150). Reads the panel into a ChartTypes.KMType and runs the
''' ReportWriter3 pipeline: LoadData (rows, groups, product-limit estimates, log-rank family
''' tests and hazard ratios), the randomization test, the kernel hazard rates, the report
''' sections (WriteReport 0 to 11) and the survival, cumulative hazard and hazard rate plots.
''' </summary>
Friend NotInheritable Class SurvivalReportBuilder

    Private _km As ChartTypes.KMType
    Private _rows() As ChartTypes.KMRowType
    Private _cells() As ReportTypes.CellRecord
    Private _panel As FENBEFEN.PanelFrm
    Private _he As ReportTypes.HeType
    Private _rulers(14) As ReportTypes.RulerType
    Private _titles() As String
    Private _plotCount As Integer
    Private _plotNames() As String
    Private _sectionCount As Integer
    Private _sectionList(1) As ReportTypes.SectionListType
    Private _nameOption As Integer

    ''' <summary>The report section WriteReport writes for each of the panel's report check boxes.</summary>
    Private Shared ReadOnly SectionCells() As Integer = {66, 60, 87, 90, 59, 68, 61, 33, 62, 152, 153, 155}
    ''' <summary>The titles of the survival, cumulative hazard and hazard rate plots.</summary>
    Private Shared ReadOnly PlotTitles() As String = {"Survival", "Cumulative hazard", "Hazard rate"}

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim message As String = ""
        _cells = cells
        _panel = panel
        ValueTools.LoadLabels(procedureId, _titles)
        Cursor.Current = Cursors.WaitCursor
        On Error GoTo L1
        ReportPrinter.InitializeRuler(_he.TitleRuler)
        _nameOption = CInt(cells(16).Values(0))
        ' The time variable is required: without one the run stops with the program's message.
        If Not ReadPanel(_km, cells) Then
            message = _titles(22)
            GoTo L2
        End If
        ReportPrinter.ResetDocument(_he)
        ReportPrinter.SetStandardRulers(_rulers, 14)
        ProgressReporter.DoEvents()
        ReportWriter3.LoadData(_km, _rows, panel)
        If _km.FormError <> "" Then
            message = _km.FormError
            GoTo L2
        End If
        ReadTimes(_km, cells, _km.TMax)
        If _km.NMC > 0 Then LifeTableCalculator.ComputeRandomizationProbabilities(_km, _rows, panel)
        If CInt(cells(62).Values(0)) <> 0 Or CInt(cells(21).Values(0)) <> 0 Then
            ReportWriter3.BuildHazardTables(_km, _rows, Nothing)
        End If
        ReportSettings.PageLayout.PageBreakFlag = 0
        For section As Integer = 0 To 11
            If CInt(cells(SectionCells(section)).Values(0)) <> 0 Then
                ReportPrinter.AddSectionEntry(section, section, _sectionCount, _sectionList)
                ' The survival and hazard tables (1 and 7) are written for each group in turn.
                If section = 1 Or section = 7 Then
                    For groupPos As Integer = 1 To _km.NumGroups
                        _km.G = _km.GOrder(groupPos)
                        ReportWriter3.WriteReport(section, _km, _rows, _titles, _rulers, _he, panel)
                    Next
                Else
                    ReportWriter3.WriteReport(section, _km, _rows, _titles, _rulers, _he, panel)
                End If
            End If
        Next
        DrawPlots(_km, _rows, cells, panel, 45, 49, 53)
        ReportPrinter.WritePictureSection(_plotCount, _titles(36), 36, 84, 3, _plotNames, _sectionCount, _titles, _rulers, _sectionList, _he)
        ReportPrinter.ReserveSectionSlots(0, _sectionCount, _sectionList, _titles)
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
    ''' The variables and options the Kaplan-Meier panel and its siblings share: time (cell 1),
    ''' entry time (2), censor variable (3) with its failure and censoring codes (4, 5) and the
    ''' handling of other codes (6), group (7) and frequency (8) variables, the smallest time kept
    ''' (10), the randomization test (63, 32), the limit and variance forms (69, 70), the kernel,
    ''' its bandwidth and bandwidth kind (36, 37, 40), alpha (84), precision (19), value labels
    ''' (20), the formats of times, probabilities, tests and ratios (18, 35, 85, 79) and the
    ''' number of points of the hazard-rate curve (17). False when no time variable is given.
    ''' </summary>
    Friend Shared Function ReadPanel(ByRef km As ChartTypes.KMType, ByRef cells() As ReportTypes.CellRecord) As Boolean
        Dim alpha As Double
        km = New ChartTypes.KMType
        ReDim km.Vars(5)
        km.TimeVar = AddVariable(km, cells(1).Values(0))
        If km.TimeVar = 0 Then Return False
        km.Time0Var = AddVariable(km, cells(2).Values(0))
        km.CensorVar = AddVariable(km, cells(3).Values(0))
        km.GroupVar = AddVariable(km, cells(7).Values(0))
        If km.GroupVar > 0 Then km.GroupPos = CInt(km.NumVars)
        km.FreqVar = AddVariable(km, cells(8).Values(0))
        ReDim km.Vt(CInt(km.NumVars))
        For k As Integer = 1 To CInt(km.NumVars)
            km.Vt(k) = km.Vars(k).Var
            If km.MaxColUsed < km.Vars(k).Var.VarNo Then km.MaxColUsed = km.Vars(k).Var.VarNo
        Next
        If km.GroupPos > 0 Then km.GroupName = ColumnWriter.FormatFactor(km.Vars(km.GroupPos), CInt(cells(16).Values(0)), 0)
        km.CFail = Trim(CStr(cells(4).Values(0)))
        km.CCensor = Trim(CStr(cells(5).Values(0)))
        km.UnKnownType = CInt(cells(6).Values(0))
        km.Time0Min = MathHelper.ReadDouble(cells(10).Values(0))
        If CInt(cells(63).Values(0)) <> 0 Then km.NMC = CInt(MathHelper.ReadDouble(cells(32).Values(0)))
        ' The confidence-limit list runs in the order ComputeSurvivalLimits takes its forms: 1
        ' plain, 2 log, 3 arcsine square root.
        km.CL_Type = CInt(cells(69).Values(0)) + 1
        km.HazardVarType = CInt(cells(70).Values(0))
        km.Kernel = CInt(cells(36).Values(0))
        km.BandWidthAmt = MathHelper.ReadDouble(cells(37).Values(0))
        km.BandWidthType = CInt(cells(40).Values(0))
        alpha = MathHelper.ReadDouble(cells(84).Values(0))
        If alpha <= 0 Or alpha >= 1 Then alpha = 0.05
        km.ZAlpha = NormalDistribution.ComputeNormalQuantile(1 - alpha / 2)
        km.CLAlpha = CStr(alpha)
        km.CLAlphaStr = CStr(100 * (1 - alpha)) & "%"
        km.Dbl = If(CInt(cells(19).Values(0)) = 1, 0, 2)
        km.ValueLabels = CInt(cells(20).Values(0))
        km.FmtTime = ValueFormatter.GetFormat(cells(18).Values(0), 0)
        km.FmtPct = ValueFormatter.GetFormat(cells(35).Values(0), 0)
        km.FmtChi2 = ValueFormatter.GetFormat(cells(85).Values(0), 0)
        km.FmtRatio = ValueFormatter.GetFormat(cells(79).Values(0), 0)
        km.LPP.NumSurvivors = CInt(MathHelper.ReadDouble(cells(17).Values(0))) - 1
        If km.LPP.NumSurvivors < 2 Then km.LPP.NumSurvivors = 100
        ' The running extremes the estimates widen (MathHelper.WidenRange).
        km.HazardMin = 1.7E+308 : km.HazardMax = -1.7E+308
        km.HazardCLMin = 1.7E+308 : km.HazardCLMax = -1.7E+308
        km.MinHazardRate = 0 : km.MaxHazardRate = 0
        km.MinHazardRateCL = 0 : km.MaxHazardRateCL = 0
        Return True
    End Function

    ''' <summary>Adds the variable named in a cell to km.Vars and returns its column, 0 when the cell names none.</summary>
    Private Shared Function AddVariable(ByRef km As ChartTypes.KMType, ByVal spec As Object) As Integer
        Dim count As Integer
        Dim found() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(spec), 0, 0, count, found)
        If count = 0 Then Return 0
        km.NumVars += 1
        km.Vars(CInt(km.NumVars)) = found(1)
        Return found(1).Var.VarNo
    End Function

    ''' <summary>
    ''' The percentiles (cell 34, in percent) and report times (cell 11: a list, or a count of
    ''' even steps up to span, the largest time) once the data are loaded.
    ''' </summary>
    Friend Shared Sub ReadTimes(ByRef km As ChartTypes.KMType, ByRef cells() As ReportTypes.CellRecord, ByVal span As Double)
        km.NumPercentiles = StringSplitter.ParseNumberList(1, CStr(cells(34).Values(0)), km.Percentiles, 1.0E-300, 100)
        For k As Integer = 1 To km.NumPercentiles
            km.Percentiles(k) = km.Percentiles(k) / 100
        Next
        SpecParser.ParseRangeSpec(CStr(cells(11).Values(0)), span, km.NumRelTimes, km.RelTimes)
    End Sub

    ''' <summary>
    ''' The survival, cumulative hazard and hazard rate plots (plot cells survivalCell,
    ''' hazardCell and rateCell), each drawn when its check box is on (64, 65, 21).
    ''' </summary>
    Private Sub DrawPlots(ByRef km As ChartTypes.KMType, ByRef rows() As ChartTypes.KMRowType, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm, ByVal survivalCell As Integer, ByVal hazardCell As Integer, ByVal rateCell As Integer)
        Dim kinds() As PlotWriter.ChartState = {PlotWriter.ChartState.Survival, PlotWriter.ChartState.Hazard, PlotWriter.ChartState.HazardRatio}
        Dim plotCells() As Integer = {survivalCell, hazardCell, rateCell}
        Dim switches() As Integer = {64, 65, 21}
        For p As Integer = 0 To 2
            If CInt(cells(switches(p)).Values(0)) = 0 Then Continue For
            Dim groups(km.NumGroups) As ScatterPlots.LinePlotDataType
            For groupPos As Integer = 1 To km.NumGroups
                If p = 2 Then
                    ReportWriter3.BuildHazardPlotData(km.GOrder(groupPos), km, rows, groups(groupPos))
                Else
                    ReportWriter3.BuildSurvivalPlotData(kinds(p), km.GOrder(groupPos), km, rows, groups(groupPos))
                End If
            Next
            DrawGroupLines(kinds(p), PlotTitles(p), groups, plotCells(p), km, cells, panel, _plotCount, _plotNames)
        Next
    End Sub

    ''' <summary>
    ''' Draws the groups' lines of one plot (its settings in plotCell, its edit switch in the
    ''' next cell): all groups in one plot (check box 24) and each group alone (25).
    ''' </summary>
    Friend Shared Sub DrawGroupLines(ByVal kind As PlotWriter.ChartState, ByVal title As String, ByRef groups() As ScatterPlots.LinePlotDataType, ByVal plotCell As Integer, ByRef km As ChartTypes.KMType, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm, ByRef plotCount As Integer, ByRef plotNames() As String)
        Dim subst As ScatterPlots.LabelSubstitutesType
        Dim all(1) As ScatterPlots.LinePlotLineDataType
        Dim apart(km.NumGroups) As ScatterPlots.LinePlotLineDataType
        all(1).NumGroups = km.NumGroups
        all(1).Groups = groups
        For g As Integer = 1 To km.NumGroups
            apart(g).NumGroups = 1
            apart(g).Groups = {groups(0), groups(g)}
        Next
        subst.T = title
        subst.Y = title
        subst.X = ColumnWriter.FormatFactor(km.Vars(1), CInt(cells(16).Values(0)), 0)
        subst.G = km.GroupName
        If CInt(cells(24).Values(0)) <> 0 Then
            PlotWriter.DrawLinePlot(kind, km.N, all, subst, plotCell, plotCell + 1, plotCount, plotNames, cells, panel)
        End If
        If CInt(cells(25).Values(0)) <> 0 And km.NumGroups > 1 Then
            PlotWriter.DrawLinePlot(kind, km.N, apart, subst, plotCell, plotCell + 1, plotCount, plotNames, cells, panel)
        End If
    End Sub

End Class

End Namespace
