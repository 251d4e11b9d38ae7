Namespace Reporting
''' <summary>
''' Procedure 1: the fixed-effects factorial analysis of variance of each response (cell 1) over
''' the factors (cell 2) and all their interactions, on the rows the filter allows with the
''' response and every factor present: the model in sum-to-zero (effect) coding fitted by least
''' squares, each term's sum of squares the rise in the residual sum of squares when its columns
''' are left out (Type III), F against the residual mean square; then each factor's level means.
''' Decimals cell 3.
''' </summary>
Friend NotInheritable Class FactorialAnovaReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Reads the responses from cell 1 and the factors from cell 2. It then writes one analysis per
    ''' response, each on its own page, between BeginReport and EndReport. Any exception is caught
    ''' here, the cursor is reset and the error is shown.
    ''' </summary>
    Friend Sub RenderChart(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim responseCount, factorCount As Integer
        Dim responses() As Factors.FactorType = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, responseCount, responses)
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, factorCount, factors)
            ' With no response or no factor, the message shows and nothing is written to the
            ' report.
            If responseCount < 1 Or factorCount < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' Cell 3 gives the number format that every statistic in both tables uses.
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(3).Values(0), 0)
            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            For r As Integer = 1 To responseCount
                ProcedureSteps.NextPage(r, HeData)
                ' Slot 0 of the factor list is skipped, so factors 1 to factorCount are passed. At
                ' the first response that returns False, the message shows and the loop returns,
                ' so later responses are not written.
                If Not WriteAnalysis(responses(r).Var.VarNo, factors.Skip(1).Take(factorCount).Select(Function(f) f.Var).ToArray(), valueFormat) Then
                    MsgBox(StringTable.GetString(1119044))
                    Return
                End If
            Next r
            ReportPrinter.WriteSectionBreaks(HeData)
            ProcedureSteps.EndReport(panel, HeData)
        Catch
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    ''' <summary>One response's table of sources and its level means; False when the data leave no error degrees of freedom.</summary>
    Private Function WriteAnalysis(ByVal responseVarNo As Integer, ByVal factorCells() As DataTypes.ValueType, ByVal valueFormat As String) As Boolean
        Dim k As Integer = factorCells.Length
        ' cases and levelOf run in step: entry i holds one kept row's response and that row's
        ' level index for each factor.
        Dim cases As New List(Of Double)
        Dim levelOf As New List(Of Integer())
        Dim levels(k - 1) As List(Of String)
        For f As Integer = 0 To k - 1
            levels(f) = New List(Of String)
        Next f
        Dim cell As DataTypes.ValueType
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            cell.Row = row
            cell.VarNo = responseVarNo
            cell.InternalType = FENBEFEN.Enums._InternalType.Numeric
            Dim y As Object = CellWriter.GetValue(cell)
            ' A missing or non-numeric response drops the row before any factor is read.
            If cell.IsMissing OrElse Not IsNumeric(y) Then Continue For
            Dim codes(k - 1) As Integer
            Dim complete As Boolean = True
            For f As Integer = 0 To k - 1
                factorCells(f).Row = row
                factorCells(f).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                Dim level As Object = CellWriter.GetValue(factorCells(f))
                ' A row is kept only when every factor is present on it.
                If factorCells(f).IsMissing Then complete = False : Exit For
                ' Levels are indexed in order of first appearance and compared as text; for
                ' example, factor values B, A, B give B=0 and A=1.
                If Not levels(f).Contains(CStr(level)) Then levels(f).Add(CStr(level))
                codes(f) = levels(f).IndexOf(CStr(level))
            Next f
            If complete Then
                cases.Add(CDbl(y))
                levelOf.Add(codes)
            End If
        Next row

        ' Each term is a nonempty set of factors (bit f for factor f); its columns are the
        ' products of the factors' effect codes, level j of L coded 1 in column j, -1 in every
        ' column for the last level.
        Dim n As Integer = cases.Count
        ' Every nonempty subset of the factors is a term; with k=2 the masks are 1, 2 and 3, where
        ' 3 is the interaction.
        Dim terms As New List(Of Integer)
        For mask As Integer = 1 To (1 << k) - 1
            terms.Add(mask)
        Next mask
        ' Terms are sorted by number of factors, then by mask, so main effects come before
        ' interactions; with k=3 the order is 1, 2, 4, 3, 5, 6, 7.
        terms.Sort(Function(a, b) If(BitCount(a) <> BitCount(b), BitCount(a).CompareTo(BitCount(b)), a.CompareTo(b)))
        Dim columns As New List(Of Double())
        Dim termOfColumn As New List(Of Integer)
        ' The intercept column gets term 0, which no term mask equals, so leaving out a term never
        ' drops the intercept.
        columns.Add(Enumerable.Repeat(1.0#, n).ToArray())
        termOfColumn.Add(0)
        For Each mask As Integer In terms
            ' Each factor in the term multiplies every block so far by each of its L-1 effect
            ' columns. A term therefore has the product of its factors' L-1 counts as columns;
            ' with 2 and 3 levels the interaction has 1*2 = 2 columns.
            Dim blocks As New List(Of Double()) From {Enumerable.Repeat(1.0#, n).ToArray()}
            For f As Integer = 0 To k - 1
                If (mask And (1 << f)) = 0 Then Continue For
                ' factor and last are copied to locals for the lambdas, which ToArray and ToList
                ' evaluate at once.
                Dim factor As Integer = f, last As Integer = levels(f).Count - 1
                blocks = blocks.SelectMany(Function(b) Enumerable.Range(0, last).Select(Function(j) Enumerable.Range(0, n).Select(Function(i) b(i) * If(levelOf(i)(factor) = j, 1.0#, If(levelOf(i)(factor) = last, -1.0#, 0.0#))).ToArray())).ToList()
            Next f
            columns.AddRange(blocks)
            termOfColumn.AddRange(Enumerable.Repeat(mask, blocks.Count))
        Next mask
        ' Error degrees of freedom are the kept rows less the model's columns. For example,
        ' factors with 2 and 3 levels give 1+1+2+2 = 6 columns, so 12 rows leave 6.
        Dim errorDf As Integer = n - columns.Count
        ' A factor with a single level yields no columns; that case, or too few rows, returns
        ' False so the caller shows its message.
        If errorDf < 1 Or levels.Any(Function(l) l.Count < 2) Then Return False
        Dim yVector = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfEnumerable(cases)
        ' -1 matches no term, so this is the full model's residual sum of squares.
        Dim errorSS As Double = ResidualSS(columns, yVector, -1, termOfColumn)
        Dim mean As Double = cases.Average()
        Dim totalSS As Double = cases.Sum(Function(v) (v - mean) ^ 2)
        Dim errorMS As Double = errorSS / errorDf

        Dim names() As String = factorCells.Select(Function(v) ProcedureSteps.VariableName(v.VarNo)).ToArray()
        ProcedureSteps.WriteTitle(Labels(1), "Analysis of variance", ProcedureSteps.VariableName(responseVarNo), HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Source", "DF", "Sum of Squares", "Mean Square", "F", "Prob"}, HeData)
        For Each mask As Integer In terms
            ' A term's degrees of freedom equal its number of columns.
            Dim df As Integer = termOfColumn.LongCount(Function(t) t = mask)
            ' This is Type III: the rise in residual sum of squares when only this term's columns
            ' are dropped and every other term stays in the model.
            Dim ss As Double = ResidualSS(columns, yVector, mask, termOfColumn) - errorSS
            Dim f As Double = ss / df / errorMS
            ' The source name joins the term's factor names with * in factor order, so mask 5
            ' gives A*C. Prob is the upper tail of F on df and errorDf degrees of freedom.
            ProcedureSteps.WriteCells(New Object() {String.Join("*", Enumerable.Range(0, k).Where(Function(j) (mask And (1 << j)) <> 0).Select(Function(j) names(j))), df,
                ValueFormatter.FormatValue(ss, valueFormat), ValueFormatter.FormatValue(ss / df, valueFormat), ValueFormatter.FormatValue(f, valueFormat),
                ValueFormatter.FormatValue(1 - NormalDistribution.FCdf(f, df, errorDf), valueFormat)}, HeData)
        Next mask
        ProcedureSteps.WriteCells(New Object() {"Error", errorDf, ValueFormatter.FormatValue(errorSS, valueFormat), ValueFormatter.FormatValue(errorMS, valueFormat)}, HeData)
        ' Total sum of squares is taken about the grand mean on n-1 degrees of freedom. When cells
        ' are unequal, the term sums of squares need not add up to it.
        ProcedureSteps.WriteCells(New Object() {"Total", n - 1, ValueFormatter.FormatValue(totalSS, valueFormat)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"Factor", "Level", "Count", "Mean"}, HeData)
        For f As Integer = 0 To k - 1
            For j As Integer = 0 To levels(f).Count - 1
                Dim factor As Integer = f, level As Integer = j
                ' Each level's raw mean of the kept responses, not a model-adjusted mean.
                Dim values = Enumerable.Range(0, n).Where(Function(i) levelOf(i)(factor) = level).Select(Function(i) cases(i)).ToList()
                ProcedureSteps.WriteCells(New Object() {names(f), levels(f)(j), values.Count, ValueFormatter.FormatValue(values.Average(), valueFormat)}, HeData)
            Next j
        Next f
        ReportPrinter.WriteBlankLine(HeData)
        Return True
    End Function

    ''' <summary>The residual sum of squares of y on the columns, leaving out those of the term given.</summary>
    Private Shared Function ResidualSS(ByVal columns As List(Of Double()), ByVal y As MathNet.Numerics.LinearAlgebra.Vector(Of Double), ByVal leaveOut As Integer, ByVal termOfColumn As List(Of Integer)) As Double
        ' Keeps the columns whose term differs from leaveOut and fits them by least squares
        ' through a QR decomposition. The result is the squared length of y minus its fitted
        ' values.
        Dim kept = Enumerable.Range(0, columns.Count).Where(Function(c) termOfColumn(c) <> leaveOut).Select(Function(c) columns(c)).ToList()
        Dim x = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfColumnArrays(kept)
        Dim residual = y - x * x.QR().Solve(y)
        Return residual.DotProduct(residual)
    End Function

    Private Shared Function BitCount(ByVal mask As Integer) As Integer
        ' Counts the 1 digits of the mask's binary form, which is the number of factors in the
        ' term; for example, 5 (101) gives 2.
        Return System.Convert.ToString(mask, 2).Count(Function(c) c = "1"c)
    End Function

End Class
End Namespace
