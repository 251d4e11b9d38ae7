Namespace Reporting
''' <summary>
''' Procedure 108: repeated-measures analysis of variance of a response (cell 1) measured on each
''' subject (cell 11) at every level of a within-subject factor (cell 14), the subjects grouped
''' by a between-subject factor (cell 2, optional), one row a measurement. Subjects lacking a
''' level are left out. The response is taken to contrast space with SectionReports'
''' orthonormal contrasts: the between-subject table on the subjects' sums, the within-subject
''' terms from the contrasts' hypothesis and error matrices (the within factor's on the mean of
''' the group means), each with the lower-bound, Geisser-Greenhouse and Huynh-Feldt corrected
''' probabilities (SectionReports.ComputeDesignCriteria) and Mauchly's test
''' (ComputeCorrectedStatistic), then the multivariate tests of the within terms and the cell
''' means. The panel's further factors (cells 5, 8, 17, 20) are not read. Decimals: the
''' printer's own.
''' </summary>
Friend NotInheritable Class HotellingReport

    ''' <summary>
    ''' Labels are loaded for the procedure in BuildReport, and WriteAnalysis uses Labels(1) as the
    ''' report title.
    ''' </summary>
    Private Labels() As String
    ''' <summary>
    ''' HeData and Rulers hold the report being written; BeginReport sets them up, every later write
    ''' appends to HeData, and EndReport sends it to the panel.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Reads the four cells' variables, collects one measurement per subject and within level from
    ''' the allowed rows, drops incomplete subjects, checks the design's size, and passes plain
    ''' arrays to WriteAnalysis.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        Dim response(), subject(), within(), between() As Factors.FactorType
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, response)
            If count < 1 Then MsgBox(StringTable.GetString(1119044)) : Return
            CellWriter.ReadVariables(CStr(cells(11).Values(0)), 0, 0, count, subject)
            If count < 1 Then MsgBox(StringTable.GetString(1119044)) : Return
            CellWriter.ReadVariables(CStr(cells(14).Values(0)), 0, 0, count, within)
            If count < 1 Then MsgBox(StringTable.GetString(1119044)) : Return
            ' Cell 2 may be empty: count then stays 0, no between key is added, and every
            ' subject's group becomes the empty string.
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, count, between)
            ' The key order fixes the meaning of texts: 0 is the subject, 1 the within level, 2
            ' the group when present.
            Dim keys As New List(Of DataTypes.ValueType) From {subject(1).Var, within(1).Var}
            If count > 0 Then keys.Add(between(1).Var)
            For k As Integer = 0 To keys.Count - 1
                Dim key As DataTypes.ValueType = keys(k)
                key.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                keys(k) = key
            Next k

            ' Each subject's group and its measurement at each within level.
            Dim measures As New Dictionary(Of String, Dictionary(Of String, Double))
            Dim groupOf As New Dictionary(Of String, String)
            Dim levels As New List(Of Object)
            Dim y As DataTypes.ValueType = response(1).Var
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                y.Row = row
                Dim value As Object = CellWriter.GetValue(y)
                Dim texts(keys.Count - 1) As String
                ' A row is used only when the response and every key are present.
                Dim complete As Boolean = Not y.IsMissing
                For k As Integer = 0 To keys.Count - 1
                    Dim key As DataTypes.ValueType = keys(k)
                    key.Row = row
                    Dim level As Object = CellWriter.GetValue(key)
                    complete = complete AndAlso Not key.IsMissing
                    texts(k) = CStr(level)
                    ' Levels are gathered from any row whose within level is present, even if the
                    ' response is missing there; a subject lacking any gathered level is then
                    ' dropped by the filter on subjects.
                    If k = 1 AndAlso Not key.IsMissing AndAlso Not levels.Contains(level) Then levels.Add(level)
                Next k
                If Not complete Then Continue For
                If Not measures.ContainsKey(texts(0)) Then measures(texts(0)) = New Dictionary(Of String, Double)
                ' If a subject has two rows at the same level, the later row's value replaces the
                ' earlier one.
                measures(texts(0))(texts(1)) = CDbl(value)
                groupOf(texts(0)) = If(keys.Count > 2, texts(2), "")
            Next row
            ' Levels are sorted numerically only when every level is numeric; otherwise they keep
            ' the order they were first met.
            If levels.TrueForAll(Function(v) IsNumeric(v)) Then levels.Sort(Function(u, v) CDbl(u).CompareTo(CDbl(v)))
            Dim withinLevels As List(Of String) = levels.Select(Function(v) CStr(v)).ToList()
            Dim subjects = measures.Keys.Where(Function(s) withinLevels.All(Function(l) measures(s).ContainsKey(l))).ToList()
            Dim groups As List(Of String) = subjects.Select(Function(s) groupOf(s)).Distinct().ToList()
            Dim b As Integer = withinLevels.Count, a As Integer = groups.Count, n As Integer = subjects.Count
            ' The analysis needs at least two levels, at least one group, and error degrees of
            ' freedom n - a of at least b - 1 so the contrast error matrix can have full rank. For
            ' example, with b = 3 and a = 2 it needs n of at least 4.
            If b < 2 Or n - a < b - 1 Or a < 1 Then MsgBox(StringTable.GetString(1119044)) : Return
            WriteAnalysis(subjects.Select(Function(s) withinLevels.Select(Function(l) measures(s)(l)).ToArray()).ToList(),
                subjects.Select(Function(s) groups.IndexOf(groupOf(s))).ToList(), groups, withinLevels,
                ProcedureSteps.VariableName(response(1).Var.VarNo), ProcedureSteps.VariableName(within(1).Var.VarNo), If(a > 1, ProcedureSteps.VariableName(between(1).Var.VarNo), ""), panel)
        Catch
            ' Any failure restores the cursor, shows the fatal-error message and redraws the page.
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    Private Sub WriteAnalysis(ByVal data As List(Of Double()), ByVal groupIndex As List(Of Integer), ByVal groups As List(Of String), ByVal levels As List(Of String), ByVal responseName As String, ByVal withinName As String, ByVal betweenName As String, ByVal panel As FENBEFEN.PanelFrm)
        Dim b As Integer = levels.Count, a As Integer = groups.Count, n As Integer = data.Count
        Dim builder = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build
        Dim contrastRows, contrastColumns As Integer
        Dim contrast(,) As Double = Nothing
        SectionReports.BuildContrastMatrix(1, {0, b}, contrastRows, contrastColumns, contrast)
        ' Takes the b - 1 contrast rows by b levels from the 1-based contrast array into a
        ' zero-based matrix.
        Dim c = builder.Dense(b - 1, b, Function(i, j) contrast(i + 1, j + 1))

        ' Per group: the count, the mean of the measurements and of their contrasts, and the
        ' within-group cross-products of the measurements.
        Dim counts(a - 1) As Integer
        Dim means(a - 1)() As Double
        ' e starts as a zero b by b matrix and sums the within-group cross-products of all groups,
        ' giving the pooled error matrix on n - a degrees of freedom.
        Dim e = builder.Dense(b, b)
        For g As Integer = 0 To a - 1
            Dim group As Integer = g
            Dim members = Enumerable.Range(0, n).Where(Function(s) groupIndex(s) = group).Select(Function(s) data(s)).ToList()
            counts(g) = members.Count
            e += ProcedureSteps.CrossProducts(members, b, means(g))
        Next g
        Dim errorDf As Integer = n - a
        ' Takes the error matrix into contrast space (C E C'); its trace is the within-by-subjects
        ' sum of squares.
        Dim contrastError = c * e * c.Transpose()
        Dim groupMeans = builder.Dense(a, b, Function(g, j) means(g)(j))
        Dim meanOfMeans = groupMeans.ColumnSums() / a
        Dim z = c * meanOfMeans
        ' The variance of the unweighted mean of group means is sigma squared times the sum of
        ' 1/n_g, divided by a squared, so H is scaled by its inverse. With counts 3 and 5 that
        ' factor is 0.5333 / 4 = 0.1333, so z z' is multiplied by 7.5; with equal counts the
        ' multiplier is n.
        Dim hWithin = z.OuterProduct(z) / (counts.Sum(Function(k) 1.0# / k) / (a * a))
        ' The count-weighted mean at each level; the interaction sums each group's contrast
        ' deviations from it, weighted by the group's count.
        Dim weighted = Enumerable.Range(0, b).Select(Function(j) Enumerable.Range(0, a).Sum(Function(g) counts(g) * means(g)(j)) / n).ToArray()
        Dim hInteraction = builder.Dense(b - 1, b - 1)
        For g As Integer = 0 To a - 1
            Dim d = c * MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(b, Function(j) means(g)(j) - weighted(j))
            hInteraction += counts(g) * d.OuterProduct(d)
        Next g

        ' The between-subject terms on the subjects' sums over sqrt(b).
        Dim sums = data.Select(Function(row) row.Sum() / Math.Sqrt(b)).ToList()
        Dim grand As Double = sums.Average()
        ' Every group comes from at least one kept subject, so each Average has members.
        Dim groupSums = Enumerable.Range(0, a).Select(Function(g) Enumerable.Range(0, n).Where(Function(s) groupIndex(s) = g).Average(Function(s) sums(s))).ToArray()
        Dim betweenSS As Double = Enumerable.Range(0, a).Sum(Function(g) counts(g) * (groupSums(g) - grand) ^ 2)
        Dim subjectSS As Double = Enumerable.Range(0, n).Sum(Function(s) (sums(s) - groupSums(groupIndex(s))) ^ 2)

        ' SectionReports takes 1-based arrays whose first index is a single slot 0; the pooled
        ' covariance is e / (n - a).
        Dim cov(0, b, b) As Double
        For i As Integer = 1 To b
            For j As Integer = 1 To b
                cov(0, i, j) = e(i - 1, j - 1) / errorDf
            Next j
        Next i
        Dim lowerBound, epsGG, epsHF As Double
        SectionReports.ComputeDesignCriteria(1, b, n, a, cov, lowerBound, epsGG, epsHF)
        ' The covariance of the contrasts, from which ComputeCorrectedStatistic finds Mauchly's W
        ' and its chi-square.
        Dim contrastCov(0, b - 1, b - 1) As Double
        For i As Integer = 1 To b - 1
            For j As Integer = 1 To b - 1
                contrastCov(0, i, j) = contrastError(i - 1, j - 1) / errorDf
            Next j
        Next i
        Dim w, chiSquare, sphericityDf, sphericityProb As Double
        SectionReports.ComputeCorrectedStatistic(n, a, b - 1, b - 1, contrastCov, w, chiSquare, sphericityDf, sphericityProb)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Repeated measures analysis of variance", responseName, HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Source", "DF", "Sum of Squares", "Mean Square", "F", "Prob", "Prob (GG)", "Prob (HF)", "Prob (LB)"}, HeData)
        If a > 1 Then
            ' The between-subject F tests the group mean square against the subjects' mean square
            ' on n - a degrees of freedom.
            Dim f As Double = betweenSS / (a - 1) / (subjectSS / errorDf)
            ProcedureSteps.WriteCells(New Object() {betweenName, a - 1, betweenSS, betweenSS / (a - 1), f, 1 - NormalDistribution.FCdf(f, a - 1, errorDf)}, HeData)
        End If
        ProcedureSteps.WriteCells(New Object() {"Subjects", errorDf, subjectSS, subjectSS / errorDf}, HeData)
        ' For example, n = 10, a = 2 and b = 3 give 8 x 2 = 16 error degrees of freedom.
        Dim withinErrorDf As Integer = errorDf * (b - 1)
        Dim withinErrorMS As Double = contrastError.Trace() / withinErrorDf
        ' The same error mean square and epsilons are used for the within term and the
        ' interaction.
        WriteWithinTerm(withinName, b - 1, hWithin.Trace(), withinErrorMS, withinErrorDf, {epsGG, epsHF, lowerBound})
        If a > 1 Then WriteWithinTerm(betweenName & "*" & withinName, (a - 1) * (b - 1), hInteraction.Trace(), withinErrorMS, withinErrorDf, {epsGG, epsHF, lowerBound})
        ProcedureSteps.WriteCells(New Object() {withinName & "*Subjects", withinErrorDf, contrastError.Trace(), withinErrorMS}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"Sphericity", "Mauchly's W", "Chi-square", "DF", "Prob", "Epsilon (GG)", "Epsilon (HF)", "Lower bound"}, HeData)
        ProcedureSteps.WriteCells(New Object() {withinName, w, chiSquare, sphericityDf, sphericityProb, epsGG, epsHF, lowerBound}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"Effect", "Test", "Value", "F", "DF1", "DF2", "Prob"}, HeData)
        ' The within term has hypothesis degrees of freedom 1, since it tests the mean of the
        ' group means; the interaction has a - 1.
        ProcedureSteps.WriteMultivariateTests(withinName, hWithin, contrastError, 1, errorDf, "", HeData)
        If a > 1 Then ProcedureSteps.WriteMultivariateTests(betweenName & "*" & withinName, hInteraction, contrastError, a - 1, errorDf, "", HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ' The first heading is blank when there is a single group; the remaining columns follow
        ' the order of the within levels.
        ProcedureSteps.WriteHeading(New Object() {If(a > 1, betweenName, ""), "N"}.Concat(levels.Select(Function(l) CObj(withinName & " " & l))).ToArray(), HeData)
        For g As Integer = 0 To a - 1
            ' means(g) is printed in the same level order as the heading.
            ProcedureSteps.WriteCells(New Object() {groups(g), counts(g)}.Concat(means(g).Cast(Of Object)).ToArray(), HeData)
        Next g
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
    End Sub

    ''' <summary>A within-subject term's row: F against the term-by-subjects mean square, and its probability unadjusted and with each epsilon's degrees of freedom.</summary>
    Private Sub WriteWithinTerm(ByVal name As String, ByVal df As Integer, ByVal ss As Double, ByVal errorMS As Double, ByVal errorDf As Integer, ByVal epsilons() As Double)
        ' F is the term's mean square over the term-by-subjects mean square.
        Dim f As Double = ss / df / errorMS
        Dim row As New List(Of Object) From {name, df, ss, ss / df, f, 1 - NormalDistribution.FCdf(f, df, errorDf)}
        For Each epsilon As Double In epsilons
            ' An epsilon scales both degrees of freedom; for example, df 2 and error df 16 with
            ' epsilon 0.75 give F on 1.5 and 12. A zero or negative epsilon leaves its cell blank.
            row.Add(If(epsilon > 0, 1 - NormalDistribution.FCdf(f, df * epsilon, errorDf * epsilon), CObj("")))
        Next epsilon
        ProcedureSteps.WriteCells(row.ToArray(), HeData)
    End Sub

End Class
End Namespace
