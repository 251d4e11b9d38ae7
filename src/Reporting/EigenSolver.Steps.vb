Namespace Reporting
Partial Module EigenSolver

    ''' <summary>
    ''' Resets the shared cell before one output: the texts of its heading (dependent variable,
    ''' term and term label), the number of groups, the output's position, its rulers and the
    ''' significance level the tests compare against.
    ''' </summary>
    Public Sub ApplyHeader(ByRef Size As Integer, ByRef Index As Integer, ByRef Mode1 As String, ByRef Variable As String, ByRef Variable2 As String, ByRef TStat As LayoutModel.LayoutCell)
        With TStat
            .Subtitle = Mode1
            .ComponentName = Variable
            .ComponentLabel = Variable2
            .GroupCount = Size
            .VariantIndex = Index
            ' The level cell the panel reads into Level is the significance level that WriteEntry
            ' prints as LimitValue and compares the probabilities against.
            .Alpha = .Level
            .LimitValue = .Level
            .ShowHeader = 1
            If .LabelWidth = 0 Then .LabelWidth = 16
            If .NameWidth = 0 Then .NameWidth = 16
            If .MeanFormat = "" Then .MeanFormat = .LevelText
            If .StatFormat = "" Then .StatFormat = .LevelText
            If .PairFormat = "" Then .PairFormat = .LevelText
            If .ProbFormat = "" Then .ProbFormat = StringTable.GetString(562018)
            ReportPrinter.SetStandardRulers(.Rulers, 5)
        End With
    End Sub

    ''' <summary>
    ''' Runs the output whose code AppendThresholdNotes leaves in Param: the pairwise tests (1 to
    ''' 7, 20 to 22), the contrasts (8 to 16) or the comparison tables with limits (23 to 26).
    ''' Each step reads the code under its own name, so all of them are given it here.
    ''' </summary>
    Public Sub ComputeStatistics(ByRef TStat As LayoutModel.LayoutCell, ByRef HeType As ReportTypes.HeType)
        Dim i As Integer, j As Integer, k As Integer
        With TStat
            .TestType = .Param
            .TestMethod = .Param
            .ReportType = .Param
            .Norm = .Param
            .RecOrd = .Param
            ' The contrasts and critical values read the groups as Means and Counts, the
            ' comparison tables as GroupMeans and GroupCounts: one set serves both.
            If .Means Is Nothing Then .Means = .GroupMeans
            If .GroupMeans Is Nothing Then .GroupMeans = .Means
            If .Counts Is Nothing Then .Counts = .GroupCounts
            If .GroupCounts Is Nothing Then .GroupCounts = .Counts
            If .GroupMeans Is Nothing OrElse .GroupCounts Is Nothing Then Exit Sub
            ' The pairwise tests walk the groups from the smallest mean to the largest, so the
            ' span of two positions is the number of means between them.
            ReDim .GroupOrder(.GroupCount)
            For i = 1 To .GroupCount
                .GroupOrder(i) = i
            Next i
            For i = 2 To .GroupCount
                k = .GroupOrder(i)
                j = i - 1
                Do While j >= 1
                    If .GroupMeans(.GroupOrder(j)) <= .GroupMeans(k) Then Exit Do
                    .GroupOrder(j + 1) = .GroupOrder(j)
                    j -= 1
                Loop
                .GroupOrder(j + 1) = k
            Next i
            Select Case .Param
                Case 1 To 7, 20 To 22
                    ComparePairs(TStat, HeType)
                Case 8 To 16
                    Iterate(TStat, HeType)
                Case 23 To 26
                    RunReport(TStat, HeType)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Heading of a comparison table with limits (report types 23 to 26): the title, the
    ''' dependent variable and term, and the column names of the rows RunReport writes.
    ''' </summary>
    Public Sub PrintTicket(ByRef cell As LayoutModel.LayoutCell, ByRef report As ReportTypes.HeType)
        Dim s As String
        report.TitleRuler = cell.Rulers(1)
        ReportPrinter.WriteTitleBlock(report)
        ReportPrinter.ApplyTabStops(cell.Rulers(2), report)
        Select Case cell.ReportType
            Case 23
                s = StringTable.GetString(1160854)
            Case 24
                s = StringTable.GetString(1162198)
            Case Else
                s = cell.ComponentName
        End Select
        ReportPrinter.ApplyFormatting(report, 1, 1)
        ReportPrinter.WriteBlankLine(report)
        ReportPrinter.WriteSection(s, s, 0, report)
        ReportPrinter.ApplyFormatting(report, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1161441) & cell.Subtitle, 0, report)
        ReportPrinter.WriteCells(StringTable.GetString(799671) & Format(cell.LimitValue, StringTable.GetString(339757)), 0, report)
        ReportPrinter.WriteBlankLine(report)
        report.Underline = -1
        Select Case cell.ReportType
            Case 24
                ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, "Lower", 0, "min Diff", 0, "Upper", 0, "|t crit|", 0, report)
            Case 26
                ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, "Stat", 0, "Pair stat", 0, "p", 0, report)
            Case Else
                ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, "Lower", 0, "Diff", 0, "Upper", 0, IIf(cell.ReportType = 25, "p", ""), 0, report)
        End Select
        report.Underline = 0
    End Sub

End Module
End Namespace
