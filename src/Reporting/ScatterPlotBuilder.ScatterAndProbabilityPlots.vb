' Builds two chart sections of a two-column report: a scatter plot of group means and a normal
' probability plot of per-row values. Each method fills a ScatterPlots.SpInParmsType with labels
' and display options read from GridCells. It then builds a 1-based point array and passes both to
' a plot writer, which sets _sectionCount and fills _sectionTitles. A picture section is printed
' through ReportPrinter only when that count is above zero, and a help table follows when the data
' test passes. Both methods overwrite the shared _sectionCount and Categories, so each call
' replaces what the other left there.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

''' <summary>
''' Plots four points, the mean of each column at factor positions 1 and 2, with column 1 as group 1
''' and column 2 as group 2.
''' </summary>
Private Sub BuildScatterPlot()

    Dim InDat As ScatterPlots.SpInParmsType
    Dim ArrPt() As ScatterPlots.PlotArrayType

    'Populate the labels
    InDat.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
    InDat.VariableLabels = _variableLabels
    ' The interactive-edit flag comes from cell 35, while the subtype and display switches below
    ' come from cell 34.
    InDat.EditInteractive = CInt(GridCells(35).Values(0))
    InDat.Overlay = 0
    InDat.NumGroups = 2
    ' ReDim with upper bound NumGroups gives indices 0 to 2; slot 0 is left unused because groups
    ' are numbered from 1.
    ReDim InDat.GroupName(InDat.NumGroups)

    InDat.GroupName(1) = _columns(1).GroupName
    InDat.GroupName(2) = _columns(2).GroupName

    InDat.Labels.XVar = StringTable.GetString(826375)
    InDat.Labels.YVar = StringTable.GetString(799398)
    ' The title joins table strings around the two axis labels, and the same text is reused as
    ' OutMsg below.
    InDat.Labels.T = StringTable.GetString(909525) & InDat.Labels.XVar & StringTable.GetString(560752) & InDat.Labels.YVar & StringTable.GetString(976628)
    InDat.DataLabelVar = 0

    InDat.Labels.X = InDat.Labels.XVar
    InDat.Labels.Y = InDat.Labels.YVar
    InDat.Labels.T1 = ""
    InDat.Labels.T2 = ""
    InDat.Labels.G = StringTable.GetString(683996)

    InDat.OutMsg = InDat.Labels.T

    InDat.Labels.XVarDataType = DataTypes.DataKind.Number
    InDat.Labels.YVarDataType = DataTypes.DataKind.Number

    InDat.PlotSubType = GridCells(34).PlotSubType
    InDat.ShowRadiusPct = GridCells(34).ShowRadiusPct
    InDat.ShowAlpha = GridCells(34).ShowAlpha
    InDat.ShowNoInt = GridCells(34).ShowNoInt

    'Scatter Plot Matrix

    InDat.NumRows = 4

    ' There are four fixed points, one per column and factor pair. X is the factor position (1 or
    ' 2) and Y the matching mean.
    ReDim ArrPt(InDat.NumRows)
    ' Example: _columns(1).Values(1).Mean at X = 1 and _columns(1).Values(2).Mean at X = 2 form
    ' group 1, and points 3 and 4 repeat this for column 2.
    ArrPt(1).Text = ColumnWriter.FormatFactor(_factors(1), _variableLabels, 0)
    ArrPt(1).W = 1
    ArrPt(1).F = 1
    ArrPt(1).X = 1
    ArrPt(1).Y = _columns(1).Values(1).Mean
    ArrPt(1).Group = 1

    ArrPt(2).Text = ColumnWriter.FormatFactor(_factors(2), _variableLabels, 0)
    ArrPt(2).W = 1
    ArrPt(2).F = 1
    ArrPt(2).X = 2
    ArrPt(2).Y = _columns(1).Values(2).Mean
    ArrPt(2).Group = 1

    ArrPt(3).Text = ColumnWriter.FormatFactor(_factors(1), _variableLabels, 0)
    ArrPt(3).W = 1
    ArrPt(3).F = 1
    ArrPt(3).X = 1
    ArrPt(3).Y = _columns(2).Values(1).Mean
    ArrPt(3).Group = 2

    ArrPt(4).Text = ColumnWriter.FormatFactor(_factors(2), _variableLabels, 0)
    ArrPt(4).W = 1
    ArrPt(4).F = 1
    ArrPt(4).X = 2
    ArrPt(4).Y = _columns(2).Values(2).Mean
    ArrPt(4).Group = 2

    'Do plot section
    _sectionCount = 0

    ' WritePlot starts from the zeroed _sectionCount, and the value it leaves decides whether a
    ' picture section is printed.
    Call PlotWriter2.WritePlot(InDat, ArrPt, _sectionCount, _sectionTitles, GridCells(34).Values(0), ActivePanel)

    ' When the writer produced no section, no picture section is written.
    If _sectionCount > 0 Then
        HeData.FirstSectionTitle = 1
        Call ReportPrinter.WritePictureSection(_sectionCount, StringTable.GetString(859772), 20, 20, 9, _sectionTitles, SectionCount, RowNames, _rulers, _sectionLists, HeData)
    End If

    'Default help message

    If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Not Chi = 0 Then    'Don't print default help if no data

        ' Reached only when both columns have at least one measure and Chi is nonzero; VB's And
        ' evaluates all three tests without stopping early. The help text is built as the single
        ' entry Categories(1) from seven appended table strings and written as a one-row table.
        ReDim Categories(1)

        Categories(1) = StringTable.GetString(976655)
        Categories(1) = Categories(1) & StringTable.GetString(976849)
        Categories(1) = Categories(1) & StringTable.GetString(976968)
        Categories(1) = Categories(1) & StringTable.GetString(977144)
        Categories(1) = Categories(1) & StringTable.GetString(977334)
        Categories(1) = Categories(1) & StringTable.GetString(977514)
        Categories(1) = Categories(1) & StringTable.GetString(977692)

        Call PatternCatalog.WriteTable(0, StringTable.GetString(977757), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

        ' A blank line separates the help table from whatever follows.
        Call ReportPrinter.WriteBlankLine(HeData)

    End If

End Sub

''' <summary>
''' Splits rows by FactorsInt into two groups and sorts each group's Fitted minus Residual values
''' ascending. It then passes them in that order to the normal probability plot writer.
''' </summary>
Private Sub BuildProbabilityPlot()

    ' PlotIndex selects cell 73 for the subtype, display switches and plot value; the interactive
    ' flag still comes from cell 74.
    Dim PlotIndex As Integer = 73
    Dim InDat As ScatterPlots.SpInParmsType
    Dim ArrPt() As ScatterPlots.PlotArrayType

    InDat.Formtype = FENBEFEN.Enums._FormType.ProbPlotFrm
    InDat.VariableLabels = _variableLabels
    InDat.EditInteractive = CInt(GridCells(74).Values(0))
    InDat.Overlay = 0
    InDat.PlotSubType = GridCells(PlotIndex).PlotSubType
    InDat.ShowRadiusPct = GridCells(PlotIndex).ShowRadiusPct
    InDat.ShowNoInt = GridCells(PlotIndex).ShowNoInt
    InDat.ShowAlpha = GridCells(PlotIndex).ShowAlpha

    InDat.NumGroups = 2
    ReDim InDat.GroupName(InDat.NumGroups)

    'populate the labels
    InDat.GroupName(1) = StringTable.GetString(977850)
    InDat.GroupName(2) = StringTable.GetString(977861)

    InDat.NumRows = _rowCount
    InDat.Labels.X = StringTable.GetString(570832)
    InDat.Labels.Y = StringTable.GetString(118826)
    InDat.Labels.XVar = InDat.Labels.X
    InDat.Labels.YVar = InDat.Labels.Y
    InDat.Labels.T = StringTable.GetString(977872)
    InDat.Labels.T2 = ""
    InDat.Labels.T1 = ""
    InDat.Labels.G = StringTable.GetString(968210)

    MinCount = 0
    MaxCount = 0

    ' Both arrays are sized for every row because either group could receive all of them; MinCount
    ' and MaxCount end as their used lengths.
    ReDim ForecastValues(_rowCount)
    ReDim ResidualValues(_rowCount)

    For _pointIndex = 1 To _rowCount
        ' FactorsInt equal to 1 goes to group 1, any other value to group 2. Example: FactorsInt
        ' 1, 2, 1 with Fitted minus Residual 5, 3, 4 gives ForecastValues 5, 4 (MinCount 2) and
        ' ResidualValues 3 (MaxCount 1).
        If Buckets(_pointIndex).FactorsInt = 1 Then

            MinCount = MinCount + 1
            ForecastValues(MinCount) = Buckets(_pointIndex).Fitted - Buckets(_pointIndex).Residual

        Else
            MaxCount = MaxCount + 1
            ResidualValues(MaxCount) = Buckets(_pointIndex).Fitted - Buckets(_pointIndex).Residual

        End If
    Next

    ' Only the first MinCount and MaxCount entries are sorted, so unused trailing slots stay out;
    ' in the example, ForecastValues becomes 4, 5.
    Call ArraySorter.Sort(MinCount, ForecastValues)
    Call ArraySorter.Sort(MaxCount, ResidualValues)

    ' Median serves as a running slot in ArrPt. Group 1 fills slots 1 to MinCount and group 2
    ' follows, so its final value is MinCount plus MaxCount.
    Median = 0
    ReDim ArrPt(_rowCount)
    For _pointIndex = 1 To MinCount
        Median = Median + 1
        ArrPt(CInt(Median)).X = ForecastValues(_pointIndex)
        ArrPt(CInt(Median)).Y = ForecastValues(_pointIndex)
        ArrPt(CInt(Median)).Group = 1
        ArrPt(CInt(Median)).F = 1
        ArrPt(CInt(Median)).W = 1
        ' Row records the point's position within its sorted group, here 1 to MinCount.
        ArrPt(CInt(Median)).Row = CInt(_pointIndex.ToString)
    Next

    For _pointIndex = 1 To MaxCount
        Median = Median + 1
        ArrPt(CInt(Median)).X = ResidualValues(_pointIndex)
        ArrPt(CInt(Median)).Y = ResidualValues(_pointIndex)
        ArrPt(CInt(Median)).Group = 2
        ArrPt(CInt(Median)).F = 1
        ArrPt(CInt(Median)).W = 1
        ' Row restarts at 1 for group 2, so Row values repeat across the two groups.
        ArrPt(CInt(Median)).Row = CInt(_pointIndex.ToString)
    Next

    _sectionCount = 0

    ' The plot is skipped when there are no rows; otherwise NumRows is replaced by the number of
    ' points actually filled.
    If Median > 0 Then
        InDat.NumRows = CInt(Median)
        Call ProbPlotBuilder.PlotNormalProbabilityPlot(InDat, ArrPt, _sectionCount, _sectionTitles, GridCells(PlotIndex).Values(0), GridCells(PlotIndex).PlotSubType, ActivePanel)
    End If

    If _sectionCount > 0 Then
        HeData.FirstSectionTitle = 1
        Call ReportPrinter.WritePictureSection(_sectionCount, StringTable.GetString(599257), 23, 23, 9, _sectionTitles, SectionCount, RowNames, _rulers, _sectionLists, HeData)
    End If

    'Default help message

    If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Not Chi = 0 Then    'Don't print default help if no data

        ' Same gate and single-entry layout as the scatter plot help, here built from ten table
        ' strings.
        ReDim Categories(1)

        Categories(1) = StringTable.GetString(977943)
        Categories(1) = Categories(1) & StringTable.GetString(978135)
        Categories(1) = Categories(1) & StringTable.GetString(978323)
        Categories(1) = Categories(1) & StringTable.GetString(978459)
        Categories(1) = Categories(1) & StringTable.GetString(978637)
        Categories(1) = Categories(1) & StringTable.GetString(978817)
        Categories(1) = Categories(1) & StringTable.GetString(978870)
        Categories(1) = Categories(1) & StringTable.GetString(979064)
        Categories(1) = Categories(1) & StringTable.GetString(979246)
        Categories(1) = Categories(1) & StringTable.GetString(979440)

        Call PatternCatalog.WriteTable(0, StringTable.GetString(979561), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)

        Call ReportPrinter.WriteBlankLine(HeData)

    End If

End Sub

End Class
End Namespace
