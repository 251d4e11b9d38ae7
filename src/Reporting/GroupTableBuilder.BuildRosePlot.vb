Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder

    ''' <summary>
    ''' Procedure 261 (and 398, through CircularCorr): the circular statistics of the angles in the
    ''' panel's variables (cell 1), a group for each variable or, with a group variable (cell 2),
    ''' for each of its levels within each variable; a frequency variable (cell 3) counts each
    ''' angle that often. Cell 4 is the unit of the angles (0 degrees, 1 radians, 4 hours, 5 days
    ''' of the week, 6 months), cell 5 the hypothesized direction in that unit, cell 6 the
    ''' hypothesized concentration, cell 7 the confidence level (%), cell 8 the decimals, cell 9
    ''' the notes. RoseStatistics.ComputeRoseStatistics computes; the check boxes 10-22 choose the
    ''' tables, the plot buttons 23 and 25 (check boxes 24 and 26) the rose plot of all groups and
    ''' one of each group, cell 27 editing each plot in its window first.
    ''' </summary>
    Friend Sub BuildRosePlot(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim texts() As String = Nothing
        Dim angles(,) As Double = Nothing
        On Error GoTo Failed

        Annotations = cells
        Me.Panel = panel
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ValueTools.LoadLabels(procedureId, texts)
        LoadAngles(count, variables, cells, angles)
        RoseStatistics.ComputeRoseStatistics(_options, angles, RoseSeries, GroupRows, CellStyles)

        _numberFormat = ValueFormatter.GetFormat(cells(8).Values(0), 0)
        FormatPattern = _numberFormat
        ProcedureSteps.BeginReport(Me.Panel, _sheet, _rulers)
        _sheet.Ptt.Title = texts(1)
        _sheet.Ptt.Line1a = ""
        _sheet.Ptt.Line1b = ""
        _sheet.TitleRuler = _rulers(1)
        If Checked(10) Then WriteSummaryTable()
        If Checked(11) Then BuildReport()
        If Checked(12) Then WriteReport()
        If Checked(13) Then WriteEstimateTable()
        If Checked(14) Then WriteDirectionAndLengthLimits()
        If Checked(15) Then WriteGroupTestsTable()
        If Checked(16) Then WriteGroupTable()
        If Checked(17) Then Render()
        If Checked(18) Then WriteMeanAngleTests()
        If Checked(19) Then BuildTable()
        If Checked(20) Then WriteUniformScoresTest()
        If Checked(21) Then WriteFirstSection()
        If Checked(22) And _options.ShowCorr Then WriteSecondSection()

        ' The plots read their settings from the plot buttons and the edit switch of cell 27.
        Alignment = 27
        DisplayMode = 27
        BorderWidth = 23
        SortOrder = 25
        If Checked(24) Then ShowRosePlot()
        If Checked(26) Then BuildRoseGroups()
        If Margin + Spacing > 0 Then
            ReportPrinter.WritePictureSection(Margin, "Rose plot", 1, 1, 1, VariableNames, ItemCount, VariableNames, _rulers, SectionList, _sheet)
            ReportPrinter.WritePictureSection(Spacing, "Rose plots of the groups", 1, 1, 1, Labels, ItemCount, Labels, _rulers, SectionList, _sheet)
            ReportPrinter.WriteSectionBreaks(_sheet)
        End If
        ProcedureSteps.EndReport(Me.Panel, _sheet)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    Private Function Checked(ByVal cell As Integer) As Boolean
        Return CInt(MathHelper.ReadDouble(Annotations(cell).Values(0))) <> 0
    End Function

    ''' <summary>
    ''' Reads the angles of the rows the filter allows into RoseSeries (1 to N, one entry for each
    ''' count of the frequency variable), the angles of each variable by row in radians into
    ''' angles (missing -1.7E+308) for the correlations, each group's name into _sections and
    ''' the settings into _options. Groups without angles are left out.
    ''' </summary>
    Private Sub LoadAngles(ByVal count As Integer, ByVal variables() As Factors.FactorType, ByVal cells() As ReportTypes.CellRecord, ByRef angles(,) As Double)
        Dim groups As New PlotGroups(cells(2).Values(0))
        Dim frequency As Factors.FactorType = PlotGroups.Column(cells(3).Values(0))
        Dim levels As Integer = If(groups.Given, groups.Count, 1)
        Dim rows As Integer = CellWriter.GetCount()
        Dim unit As Integer = CInt(MathHelper.ReadDouble(cells(4).Values(0)))
        Dim theta0 As Double = RoseStatistics.ConvertAngle(MathHelper.ReadDouble(cells(5).Values(0)), "", unit)
        Dim records As New List(Of PoissonModels.RoseDataType)
        Dim numbers(count * levels) As Integer
        Dim names As String = ""
        ReDim angles(count, rows)

        For v As Integer = 1 To count
            names = names & If(v > 1, ", ", " ") & ProcedureSteps.VariableName(variables(v).Var.VarNo)
            For row As Integer = 1 To rows
                angles(v, row) = -1.7E+308
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim value As Double? = PlotGroups.ValueAt(variables(v), row)
                Dim level As Integer = If(groups.Given, groups.GroupOf(row), 1)
                Dim times As Double? = If(frequency.Var.VarNo > 0, PlotGroups.ValueAt(frequency, row), 1)
                If value Is Nothing OrElse times Is Nothing OrElse level < 1 Then Continue For
                Dim point As PoissonModels.RoseDataType
                point.Degree = RoseStatistics.ConvertAngle(value.Value, "", unit)
                point.Radian = point.Degree * Math.PI / 180
                point.Value = value.Value
                point.Count = 1
                point.Group = (v - 1) * levels + level
                RoseStatistics.ComputeSinCosPair(point.Radian, 0, 0, point.Sin, point.Cos, point.SinOff, point.CosOff)
                point.Sin0 = Math.Sin(point.Radian - theta0 * Math.PI / 180)
                point.Cos0 = Math.Cos(point.Radian - theta0 * Math.PI / 180)
                angles(v, row) = point.Radian
                numbers(point.Group) = 1
                For k As Integer = 1 To CInt(times.Value)
                    records.Add(point)
                Next
            Next
        Next

        ' Number the groups that hold angles 1, 2, ... and name them.
        Dim numGroups As Integer = 0
        ReDim _sections(count * levels)
        For key As Integer = 1 To count * levels
            If numbers(key) = 0 Then Continue For
            numGroups += 1
            numbers(key) = numGroups
            Dim v As Integer = (key - 1) \ levels + 1
            Dim name As String = ProcedureSteps.VariableName(variables(v).Var.VarNo)
            If groups.Given Then name = If(count > 1, name & " ", "") & groups.Name((key - 1) Mod levels + 1)
            ReDim _sections(numGroups).Labels(1)
            _sections(numGroups).Labels(1) = name
        Next
        ReDim Preserve _sections(numGroups)
        ReDim RoseSeries(records.Count)
        For k As Integer = 1 To records.Count
            RoseSeries(k) = records(k - 1)
            RoseSeries(k).Group = numbers(RoseSeries(k).Group)
        Next

        _options = New PoissonModels.RoseType
        With _options
            .N = records.Count
            .NumRows = .N
            .NumGroups = numGroups
            .NumYs = count
            .NRowsAll = rows
            .ShowCorr = count > 1 And Not groups.Given
            .GroupVar = If(groups.Given, PlotGroups.Column(cells(2).Values(0)).Var.VarNo, 0)
            .DataType = unit
            .Theta0 = theta0
            .Theta0R = theta0 * Math.PI / 180
            .Kappa0 = MathHelper.ReadDouble(cells(6).Values(0))
            .CAlpha = MathHelper.ReadDouble(cells(7).Values(0)) / 100
            .CAlphaStr = " " & CStr(cells(7).Values(0)) & "%"
            .Factor = 1
            .ShowNotes = CInt(MathHelper.ReadDouble(cells(9).Values(0)))
            .HeadingVar = names
            .HeadingGrp = If(groups.Given, groups.Title, "Variable")
        End With
        SectionLabel = _options.HeadingGrp

        ' The plots name their groups from _sections when a group variable is given; where the
        ' groups are the variables, the first variable stands in its place.
        ReDim ScatterPlots(1)
        ReDim ScatterPlots(1).PD.GroupVars(1)
        ScatterPlots(1).PD.NumGroups = numGroups
        ScatterPlots(1).PD.NumGroupVars = 1
        ScatterPlots(1).PD.MaxGroupVars = 1
        ScatterPlots(1).PD.GroupVars(1) = If(groups.Given, _options.GroupVar, variables(1).Var.VarNo)
        ReDim ActiveFactors(1)
        TextBlock.Cr = names
        TextBlock.VariableLabel = names
        TextBlock.BlankLine = If(groups.Given, groups.Title, "")
        TextBlock.GroupLabel = TextBlock.BlankLine
    End Sub

End Class
End Namespace
