Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 10)
    End Sub

    ''' <summary>
    ''' Readies break group g: its title line holds the group's break values named with their
    ''' variables, and ValueCount is 1 when the group holds no row of positive frequency (such a
    ''' group is written only when the panel asks for it), 0 otherwise.
    ''' </summary>
    Private Sub SetupBreak(ByVal g As Integer)
        HeData.Ptt.Line2b = ""
        ValueCount = 0
        If BreakParms(1).NumBreakVars = 0 Then Exit Sub
        For k As Integer = 1 To BreakParms(1).NumBreakVars
            HeData.Ptt.Line2b &= If(k > 1, StringTable.GetString(50054), "") & CStr(Cells(k, g))
        Next k
        If Values(g) <= 0 Then ValueCount = 1
    End Sub

    ''' <summary>
    ''' Tables by one group axis (the factors in TertiaryFactors): for each factor, its levels by
    ''' the data variables, each cell holding the selected statistics as layers.
    ''' </summary>
    Private Sub WriteRowTableOutput(ByVal TypeBreak As Integer, ByRef Spec As ClusterModel.OutputSpec)
        Dim rows() As Integer = Nothing
        Dim names() As String = Nothing
        For f As Integer = 1 To BreakParms(2).NumYVars
            Dim levels As Integer = FindLevels(TertiaryFactors(f), TypeBreak, rows, names)
            Dim B As ClusterModel.Block = StartBlock(levels, ColumnTotal, "", TertiaryFactors(f).VarName, StringTable.GetString(340341), names)
            For C As Integer = 1 To ColumnTotal
                B.ColumnLabels(C) = ColumnWriter.FactorLabel(ColumnFactors(C), BreakParms(1).VariableNames, ColumnIndex)
                For R As Integer = 1 To levels
                    FillLayers(B, R, C, C, TypeBreak, rows, R, Nothing, 0)
                Next R
            Next C
            WriteLevels(TypeBreak, B, BuildCombinedTable(B, Spec), Spec)
        Next f
    End Sub

    ''' <summary>
    ''' Tables by two group axes (TertiaryFactors by SecondaryFactors): for each pair of factors
    ''' and each data variable a block of their levels holding the selected statistics as layers;
    ''' tables by statistic take the statistics as blocks and the variables as layers.
    ''' </summary>
    Private Sub WriteColumnTableOutput(ByVal TypeBreak As Integer, ByRef Spec As ClusterModel.OutputSpec)
        Dim rows1() As Integer = Nothing, rows2() As Integer = Nothing
        Dim names1() As String = Nothing, names2() As String = Nothing
        For f1 As Integer = 1 To BreakParms(2).NumYVars
            Dim levels1 As Integer = FindLevels(TertiaryFactors(f1), TypeBreak, rows1, names1)
            For f2 As Integer = 1 To BreakParms(1).NumYVars
                Dim levels2 As Integer = FindLevels(SecondaryFactors(f2), TypeBreak, rows2, names2)
                Dim blocks(ColumnTotal) As ClusterModel.Block
                For V As Integer = 1 To ColumnTotal
                    blocks(V) = StartBlock(levels1, levels2, ColumnWriter.FactorLabel(ColumnFactors(V), BreakParms(1).VariableNames, ColumnIndex), TertiaryFactors(f1).VarName, SecondaryFactors(f2).VarName, names1)
                    For C As Integer = 1 To levels2
                        blocks(V).ColumnLabels(C) = names2(C)
                        For R As Integer = 1 To levels1
                            FillLayers(blocks(V), R, C, V, TypeBreak, rows1, R, rows2, C)
                        Next R
                    Next C
                Next V
                Dim count As Integer = ColumnTotal
                If Spec.SummaryContents = Enums._TableContents.Stats Then ExpandCellRows(ColumnTotal, blocks, count, blocks)
                For V As Integer = 1 To count
                    WriteLevels(TypeBreak, blocks(V), BuildStatsTable(blocks(V), Spec), Spec)
                Next V
            Next f2
        Next f1
    End Sub

    ''' <summary>Prints the tables of M, each with its charts, as WriteTableOutput does.</summary>
    Private Sub WriteLevels(ByVal TypeBreak As Integer, ByRef B As ClusterModel.Block, ByVal M As ClusterModel.Options, ByRef Spec As ClusterModel.OutputSpec)
        For G As Integer = 1 To M.MaxLevel
            AnalysisHelpers.PrintHeader(StringTable.GetString(340624), TableKind, Mode, M.Levels(G), Spec, PrintExtra, PrintFlags, HeData)
            WriteTableBody(G, M.MaxLevel, B, M.Levels(G), Spec)
            WriteStatsTable(M.Levels(G), Spec)
        Next G
    End Sub

    ''' <summary>
    ''' A block of rowCount by columnCount cells with the selected statistics as layers: its
    ''' headings (the statistics are the layers' caption) and row labels.
    ''' </summary>
    Private Function StartBlock(ByVal rowCount As Integer, ByVal columnCount As Integer, ByVal title As String, ByVal rowHeading As String, ByVal columnHeading As String, ByVal rowNames() As String) As ClusterModel.Block
        Dim B As ClusterModel.Block
        B.Allocate(rowCount, columnCount, Context.Iterations)
        B.Title = title
        B.Subtitle = rowHeading
        B.Footer = columnHeading
        B.Caption = StringTable.GetString(340278)
        For R As Integer = 1 To rowCount
            B.RowLabels(R) = rowNames(R)
        Next R
        Dim I As Integer = 0
        For N As Integer = 1 To LastRow
            If Context.Assignments(Context.Sizes(N)) < 0 Then
                I += 1
                B.LayerLabels(I) = Context.Labels(Context.Sizes(N))
            End If
        Next N
        Return B
    End Function

    ''' <summary>
    ''' Fills cell (R, C) of B, one layer per selected statistic, with the statistics of data
    ''' variable V over the rows of break group TypeBreak whose first group level (rows1) is
    ''' level1 and, when rows2 is given, whose second is level2. Layers run inside the rows.
    ''' </summary>
    Private Sub FillLayers(ByRef B As ClusterModel.Block, ByVal R As Integer, ByVal C As Integer, ByVal V As Integer, ByVal TypeBreak As Integer, ByVal rows1() As Integer, ByVal level1 As Integer, ByVal rows2() As Integer, ByVal level2 As Integer)
        ReDim Sections(RowCount)
        SummaryStatistics.AllocateFlagArrays(RowCount, Sections)
        Context.ColumnCount = 0
        For G As Integer = FirstRow To MaxRow
            If ItemIds(G) <> TypeBreak Then Continue For
            If Not InLevel(rows1(G), level1, UBound(B.RowLabels)) Then Continue For
            If rows2 IsNot Nothing AndAlso Not InLevel(rows2(G), level2, UBound(B.ColumnLabels)) Then Continue For
            Context.ColumnCount += 1
            Sections(Context.ColumnCount).RowNumber = G
            Sections(Context.ColumnCount).Flags(0) = 1
        Next G
        If Context.ColumnCount = 0 Then Exit Sub
        Context.RowCount = 1
        Context.Seed = 0
        Context.MinIndex = 0
        AnalysisHelpers.ComputeDescriptiveStats(Sections, ColumnFactors(V), BreakParms(1).Freq, Context, Panel)
        Dim I As Integer = 0
        For X As Integer = 1 To LastRow
            Dim S As Integer = Context.Sizes(X)
            If Context.Assignments(S) < 0 Then
                I += 1
                B.Cells((R - 1) * B.LayerCount + I, C) = AnalysisHelpers.SelectStatistic(S, Context.Summary, Labels(S))
            End If
        Next X
    End Sub

    ''' <summary>
    ''' Whether a row of level rowLevel belongs to level of an axis of count levels: in the crossed
    ''' layout (Mode 1) the axis ends with a total level that takes every row with a level.
    ''' </summary>
    Private Function InLevel(ByVal rowLevel As Integer, ByVal level As Integer, ByVal count As Integer) As Boolean
        If rowLevel = 0 Then Return False
        Return rowLevel = level OrElse (Mode = 1 AndAlso level = count)
    End Function

    ''' <summary>
    ''' The levels of group factor F among the rows of break group TypeBreak: rows(i) is the level
    ''' of row i (0 when missing or in another group) and names(1 To count) their labels. Text
    ''' factors (inputtype 0) take their values in order; binned ones (1) the classes up to each
    ''' of their upper limits and one above the last; interval ones (2) NumIntervals intervals of
    ''' IntervalWidth from IntervalMin (the variable's range when these are missing). In the
    ''' crossed layout (Mode 1) a total level ends the list.
    ''' </summary>
    Private Function FindLevels(ByRef F As Factors.FactorType, ByVal TypeBreak As Integer, ByRef rows() As Integer, ByRef names() As String) As Integer
        Dim values(MaxRow) As Object
        Dim count As Integer = 0
        Dim limits() As Double = Nothing
        Dim low, width As Double
        ReDim rows(MaxRow)
        Select Case F.inputtype
            Case 1
                count = StringSplitter.ParseValues(1, F.UpperLimits, limits, -1.7E+308, 1.7E+308) + 1
                ReDim names(count)
                For K As Integer = 1 To count
                    names(K) = If(K < count, "<= " & CStr(limits(K)), "> " & CStr(limits(count - 1)))
                Next K
            Case 2
                low = If(F.IntervalMin = -1.7E+308, F.Var.GVS.minimum, F.IntervalMin)
                count = Math.Max(F.NumIntervals, 1)
                width = If(F.IntervalWidth = -1.7E+308, (F.Var.GVS.maximum - low) / count, F.IntervalWidth)
                If width <= 0 Then width = 1
                If F.NumIntervals < 1 Then count = Math.Max(CInt(Math.Ceiling((F.Var.GVS.maximum - low) / width)), 1)
                ReDim names(count)
                For K As Integer = 1 To count
                    names(K) = "[" & CStr(low + (K - 1) * width) & ", " & CStr(low + K * width) & ")"
                Next K
        End Select
        Dim found As New List(Of Object)
        For G As Integer = FirstRow To MaxRow
            If ItemIds(G) <> TypeBreak Then Continue For
            F.Var.Row = G
            Dim value As Object = CellWriter.GetVal(F.Var)
            If F.Var.IsMissing Then Continue For
            Select Case F.inputtype
                Case 1
                    rows(G) = count
                    For K As Integer = 1 To count - 1
                        If CDbl(value) <= limits(K) Then rows(G) = K : Exit For
                    Next K
                Case 2
                    rows(G) = Math.Min(Math.Max(CInt(Math.Floor((CDbl(value) - low) / width)) + 1, 1), count)
                Case Else
                    values(G) = value
                    If Not found.Contains(value) Then found.Add(value)
            End Select
        Next G
        If F.inputtype <> 1 AndAlso F.inputtype <> 2 Then
            Dim levelValues() As Object = found.ToArray()
            ReDim Preserve levelValues(found.Count)
            Array.Copy(levelValues, 0, levelValues, 1, found.Count)
            Dim order() As Integer = Nothing
            ColumnWriter.SortValues(found.Count, levelValues, order, F.Var)
            count = found.Count
            ReDim names(count)
            For K As Integer = 1 To count
                names(K) = CStr(levelValues(order(K)))
            Next K
            For G As Integer = FirstRow To MaxRow
                If values(G) Is Nothing Then Continue For
                For K As Integer = 1 To count
                    If Object.Equals(values(G), levelValues(order(K))) Then rows(G) = K : Exit For
                Next K
            Next G
        End If
        If Mode = 1 Then
            count += 1
            ReDim Preserve names(count)
            names(count) = StringTable.GetString(553682)
        End If
        Return count
    End Function

    ''' <summary>The charts of a table of one break group (PrepareChartData), titled as the table.</summary>
    Private Sub PrepareTableCharts(ByRef title As String, ByRef source As ClusterModel.Block, ByRef level As ClusterModel.Block, ByRef spec As ClusterModel.OutputSpec)
        PrepareChartData(level, spec)
        title = level.Title
    End Sub

    ''' <summary>The charts of table d of e of one group axis; see PrepareTableCharts.</summary>
    Private Sub PrepareChartsOneAxis(ByVal d As Integer, ByVal e As Integer, ByRef title As String, ByRef source As ClusterModel.Block, ByRef level As ClusterModel.Block, ByRef spec As ClusterModel.OutputSpec)
        PrepareTableCharts(title, source, level, spec)
    End Sub

    ''' <summary>The charts of table d of e of two group axes; see PrepareTableCharts.</summary>
    Private Sub PrepareChartsTwoAxes(ByVal d As Integer, ByVal e As Integer, ByRef title As String, ByRef source As ClusterModel.Block, ByRef level As ClusterModel.Block, ByRef spec As ClusterModel.OutputSpec)
        PrepareTableCharts(title, source, level, spec)
    End Sub

End Class
End Namespace
