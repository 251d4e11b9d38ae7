Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

    ''' <summary>The rulers the report's tables use (slots 1 to 8).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 8)
    End Sub

    ''' <summary>
    ''' The alias structure of a generated two-level design (procedure 29): the generators of its
    ''' extra factors and its defining relation, found from its sign columns (signs(run, factor))
    ''' as a run of the analysis finds them (BuildEffectTable, CollectWords), and written as the
    ''' analysis writes its factor section.
    ''' </summary>
    Friend Sub WriteAliasStructure(ByVal procedureId As Integer, ByVal signs(,) As Integer, ByVal runs As Integer, ByVal factors As Integer, ByRef he As ReportTypes.HeType)
        ValueTools.LoadTitles(procedureId, Titles)
        Writer = he
        Matrix = signs
        RowCountN = runs
        Offset = factors
        Replicates = 1
        TrialCount = 1
        RandomSource.Reseed(0)
        InitializeRulers()
        ValidateParameters()
        BuildEffectTable()
        CollectWords()
        WriteFactorSection()
        he = Writer
    End Sub

    ''' <summary>
    ''' The +1/-1 contrast columns of a blocking factor with 2^bits levels: signs(level, term) for
    ''' terms 1 to 2^bits - 1, term t being the product of the level's bits that t holds, in the
    ''' order the effect codes are numbered (A, B, AB, C, ...).
    ''' </summary>
    Private Sub BuildDesignMatrix(ByVal bits As Integer, ByRef signs(,) As Integer)
        Dim levels As Integer = CInt(2 ^ bits)
        ReDim signs(levels, levels - 1)
        For level As Integer = 1 To levels
            For term As Integer = 1 To levels - 1
                signs(level, term) = 1
                For bit As Integer = 0 To bits - 1
                    If (term And (1 << bit)) <> 0 AndAlso ((level - 1) And (1 << bit)) = 0 Then
                        signs(level, term) = -signs(level, term)
                    End If
                Next bit
            Next term
        Next level
    End Sub

    ''' <summary>
    ''' The main effects plots (one for each factor, into Headers) and the two-factor interaction
    ''' plots (one for each pair of factors, into RowLabels) of the response means at the low and
    ''' high levels, drawn as PlotDataBuilder draws means and interaction plots.
    ''' </summary>
    Private Sub ComputeEffects()
        Dim settings As String = ""
        Dim responseName As String = Factors(1).VarName
        Dim means(2) As Double, counts(2) As Integer
        Dim cells(2, 2) As Double, cellCounts(2, 2) As Integer
        Dim names1(2) As String, names2(2) As String
        Dim level1, level2 As Integer
        LevelCount = 0
        SourceCount = 0
        ReDim Headers(0)
        ReDim RowLabels(0)
        For first As Integer = 1 To Offset
            ReDim means(2), counts(2)
            For RowCounter = 1 To RowCountN
                level1 = If(Matrix(RowCounter, first) = -1, 1, 2)
                means(level1) += Responses(RowCounter)
                counts(level1) += 1
            Next RowCounter
            For level1 = 1 To 2
                If counts(level1) > 0 Then means(level1) /= counts(level1)
                names1(level1) = CStr(Table(first, level1))
            Next level1
            ReportWriter4.WriteMeanPlot(2, means, names1, FactorsByIndex(first).VarName, responseName, StringTable.GetString(892546) & responseName, "", BoxPlot)
            ReportWriter4.ShowPlotForm(49, 2, 2, BoxPlot, LevelCount, Headers, settings, Anchor, Panel, True)
        Next first
        For first As Integer = 1 To Offset - 1
            For second As Integer = first + 1 To Offset
                ReDim cells(2, 2), cellCounts(2, 2)
                For RowCounter = 1 To RowCountN
                    level1 = If(Matrix(RowCounter, first) = -1, 1, 2)
                    level2 = If(Matrix(RowCounter, second) = -1, 1, 2)
                    cells(level1, level2) += Responses(RowCounter)
                    cellCounts(level1, level2) += 1
                Next RowCounter
                For level1 = 1 To 2
                    names1(level1) = CStr(Table(first, level1))
                    names2(level1) = CStr(Table(second, level1))
                    For level2 = 1 To 2
                        If cellCounts(level1, level2) > 0 Then cells(level1, level2) /= cellCounts(level1, level2)
                    Next level2
                Next level1
                ReportWriter4.WriteInteractionPlot(2, 2, cells, names1, names2, FactorsByIndex(first).VarName, responseName, FactorsByIndex(second).VarName, StringTable.GetString(892546) & responseName, "", BoxPlot)
                ReportWriter4.ShowPlotForm(50, 2, 4, BoxPlot, SourceCount, RowLabels, settings, Anchor, Panel, True)
            Next second
        Next first
    End Sub

End Class
End Namespace
