Namespace Reporting
''' <summary>
''' Procedure 3: hierarchical log-linear models of the table of counts of the factors (cell 1),
''' each row counted once or by its frequency (cell 2), on the rows the filter allows with every
''' factor present. For each order k the model of all effects below order k is fitted to the
''' table by iterative proportional fitting of its (k - 1)-way margins, and its likelihood-ratio
''' and Pearson chi-squares test the effects of order k and higher; then the model of all
''' effects up to the order in cell 3 with its observed and expected counts. Decimals cell 4.
''' </summary>
Friend NotInheritable Class AlignmentTable

    ''' <summary>
    ''' Filled by ValueTools.LoadLabels from the procedure id at the start of each run; only
    ''' Labels(1), the report title, is read here.
    ''' </summary>
    Private Labels() As String
    ''' <summary>
    ''' Page and heading state that every writer call in the report is given, from BeginReport
    ''' through EndReport.
    ''' </summary>
    Private HeData As ReportTypes.HeType
    ''' <summary>
    ''' Passed to BeginReport and then to WriteTitle, which receive the same array.
    ''' </summary>
    Private Rulers() As ReportTypes.RulerType
    ''' <summary>
    ''' The number of distinct levels of each factor, in factor order. CellIndex, CellCodes,
    ''' MarginKey, Fit and Degrees all read it, so it must be set before any of them runs, and each
    ''' run replaces it.
    ''' </summary>
    Private Sizes() As Integer

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count, frequencyCount As Integer
        Dim factors() As Factors.FactorType = Nothing
        Dim frequency() As Factors.FactorType = Nothing
        Try
            ValueTools.LoadLabels(procedureId, Labels)
            ' The factors are read from cell 1 into factors from index 1, which is why the code
            ' below uses factors(f + 1).
            CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, factors)
            ' A frequencyCount of 0 leaves every kept row with weight 1.
            CellWriter.ReadVariables(CStr(cells(2).Values(0)), 0, 0, frequencyCount, frequency)
            If count < 2 Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(4).Values(0), 0)
            ' The order is rounded by CInt and then clamped to 0..count. For example, with 3
            ' factors, 5 becomes 3, -1 becomes 0, and 2.5 rounds to even, giving 2.
            Dim order As Integer = Math.Min(Math.Max(CInt(MathHelper.ReadDouble(cells(3).Values(0))), 0), count)

            ' The table: each factor's levels in the order met, each cell's count.
            Dim levels(count - 1) As List(Of String)
            For f As Integer = 0 To count - 1
                levels(f) = New List(Of String)
                factors(f + 1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            Next f
            Dim rows As New List(Of Integer())
            Dim weights As New List(Of Double)
            For row As Integer = 1 To CellWriter.GetCount()
                ' Rows the filter rejects take no part in the levels or the counts.
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim codes(count - 1) As Integer
                Dim complete As Boolean = True
                For f As Integer = 0 To count - 1
                    factors(f + 1).Var.Row = row
                    Dim level As String = CStr(CellWriter.GetValue(factors(f + 1).Var))
                    ' A missing factor value drops the row. Levels of earlier factors in that row
                    ' are already added by then, so a level met only on dropped rows still gets
                    ' cells, with an observed count of 0.
                    If factors(f + 1).Var.IsMissing Then complete = False : Exit For
                    If Not levels(f).Contains(level) Then levels(f).Add(level)
                    ' Codes are 0-based positions in order of first appearance. For example, if
                    ' "b" is met before "a", then b is 0 and a is 1.
                    codes(f) = levels(f).IndexOf(level)
                Next f
                Dim weight As Double = 1.0#
                ' The frequency is read only for rows whose factors are all present. A missing or
                ' non-numeric frequency drops the row, and any numeric value is taken as the
                ' weight.
                If complete AndAlso frequencyCount > 0 Then
                    frequency(1).Var.Row = row
                    Dim value As Object = CellWriter.GetValue(frequency(1).Var)
                    complete = Not frequency(1).Var.IsMissing AndAlso IsNumeric(value)
                    If complete Then weight = CDbl(value)
                End If
                If complete Then
                    rows.Add(codes)
                    weights.Add(weight)
                End If
            Next row
            Sizes = levels.Select(Function(l) l.Count).ToArray()
            ' Each factor needs at least two levels, and at least one row must be kept; otherwise
            ' the same message as for too few factors is shown and nothing is written.
            If rows.Count = 0 OrElse Sizes.Any(Function(s) s < 2) Then
                MsgBox(StringTable.GetString(1119044))
                Return
            End If
            ' The number of cells is the product of the level counts. For example, sizes 2, 3 and
            ' 4 give 24 cells.
            Dim cellCount As Integer = Sizes.Aggregate(1, Function(a, s) a * s)
            Dim observed(cellCount - 1) As Double
            For r As Integer = 0 To rows.Count - 1
                ' Rows with the same codes share one cell, so their weights add up.
                observed(CellIndex(rows(r))) += weights(r)
            Next r
            ' Skip(1) passes over the unused slot 0 of factors.
            Dim names() As String = factors.Skip(1).Take(count).Select(Function(f) ProcedureSteps.VariableName(f.Var.VarNo)).ToArray()

            ProcedureSteps.BeginReport(panel, HeData, Rulers)
            ProcedureSteps.WriteTitle(Labels(1), "Log-linear models", String.Join(", ", names), HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Effects of order", "DF", "Likelihood ratio", "Prob", "Pearson", "Prob"}, HeData)
            ' Row k fits all effects below order k. Because k - 1 is always below count, the
            ' all-factor effect is always among those tested, so df is at least 1 and needs no
            ' guard here.
            For k As Integer = 1 To count
                Dim expected() As Double = Fit(observed, k - 1)
                Dim df As Integer = Degrees(k - 1)
                Dim g2 As Double = LikelihoodRatio(observed, expected), x2 As Double = Pearson(observed, expected)
                ProcedureSteps.WriteCells(New Object() {k & " and higher", df, ValueFormatter.FormatValue(g2, valueFormat), ValueFormatter.FormatValue(1 - NormalDistribution.ChiSquareCdf(g2, df), valueFormat),
                    ValueFormatter.FormatValue(x2, valueFormat), ValueFormatter.FormatValue(1 - NormalDistribution.ChiSquareCdf(x2, df), valueFormat)}, HeData)
            Next k
            ReportPrinter.WriteBlankLine(HeData)

            ' When order equals count, Fit reproduces the table itself and Degrees gives 0, so the
            ' guard below prints a probability of 1.
            Dim fitted() As Double = Fit(observed, order)
            Dim modelDf As Integer = Degrees(order)
            Dim modelG2 As Double = LikelihoodRatio(observed, fitted), modelX2 As Double = Pearson(observed, fitted)
            ProcedureSteps.WriteHeading(New Object() {"Model of order", "DF", "Likelihood ratio", "Prob", "Pearson", "Prob"}, HeData)
            ProcedureSteps.WriteCells(New Object() {order, modelDf, ValueFormatter.FormatValue(modelG2, valueFormat), ValueFormatter.FormatValue(If(modelDf > 0, 1 - NormalDistribution.ChiSquareCdf(modelG2, modelDf), 1.0#), valueFormat),
                ValueFormatter.FormatValue(modelX2, valueFormat), ValueFormatter.FormatValue(If(modelDf > 0, 1 - NormalDistribution.ChiSquareCdf(modelX2, modelDf), 1.0#), valueFormat)}, HeData)
            ReportPrinter.WriteBlankLine(HeData)
            ProcedureSteps.WriteHeading(names.Cast(Of Object).Concat({"Observed", "Expected", "Residual"}).ToArray(), HeData)
            ' Cells come out in CellIndex order, with the last factor changing fastest. Observed
            ' counts are printed unformatted.
            For c As Integer = 0 To cellCount - 1
                Dim codes() As Integer = CellCodes(c)
                ProcedureSteps.WriteCells(Enumerable.Range(0, count).Select(Function(f) CObj(levels(f)(codes(f)))).Concat({observed(c), ValueFormatter.FormatValue(fitted(c), valueFormat), ValueFormatter.FormatValue(observed(c) - fitted(c), valueFormat)}).ToArray(), HeData)
            Next c
            ReportPrinter.WriteSectionBreaks(HeData)
            ProcedureSteps.EndReport(panel, HeData)
        Catch
            ' Any exception in the run ends up here. Lines already written stay on the page, and
            ' EndReport is not reached.
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    ''' <summary>
    ''' The expected counts of the model of all effects up to the order given: iterative
    ''' proportional fitting of every margin of that many factors, from a table of ones, until no
    ''' count moves by 1E-8 (order 0: the total spread evenly; every factor: the table itself).
    ''' </summary>
    Private Function Fit(ByVal observed() As Double, ByVal order As Integer) As Double()
        ' At order 0, every cell gets the total divided by the number of cells; for example, 24
        ' over 8 cells gives 3 each. Otherwise fitting starts from all ones.
        Dim expected() As Double = Enumerable.Repeat(If(order = 0, observed.Sum() / observed.Length, 1.0#), observed.Length).ToArray()
        If order = 0 Then Return expected
        ' The margins are the factor masks with exactly `order` bits set. For example, 3 factors
        ' at order 2 give masks 3, 5 and 6. Matching these margins also matches every lower margin
        ' they contain.
        Dim margins = Enumerable.Range(0, 1 << Sizes.Length).Where(Function(m) BitCount(m) = order).ToList()
        ' If the fit has not settled after 1000 passes, the last values are returned as they
        ' stand.
        For iteration As Integer = 1 To 1000
            Dim change As Double = 0
            For Each margin As Integer In margins
                Dim observedSums As New Dictionary(Of Integer, Double), expectedSums As New Dictionary(Of Integer, Double)
                For c As Integer = 0 To observed.Length - 1
                    Dim key As Integer = MarginKey(c, margin)
                    ' The sums are keyed by MarginKey, so cells that agree on the margin's factors
                    ' pool into one entry.
                    observedSums(key) = If(observedSums.ContainsKey(key), observedSums(key), 0) + observed(c)
                    expectedSums(key) = If(expectedSums.ContainsKey(key), expectedSums(key), 0) + expected(c)
                Next c
                For c As Integer = 0 To observed.Length - 1
                    Dim key As Integer = MarginKey(c, margin)
                    ' Each cell is scaled by its margin's observed-to-expected ratio. For example,
                    ' observed 10 against expected 4 multiplies the cell by 2.5. A margin whose
                    ' expected sum is 0 sets its cells to 0.
                    Dim adjusted As Double = If(expectedSums(key) > 0, expected(c) * observedSums(key) / expectedSums(key), 0)
                    ' change holds the largest move of any cell over all margins in this pass, and
                    ' it is what the 1E-8 test checks.
                    change = Math.Max(change, Math.Abs(adjusted - expected(c)))
                    expected(c) = adjusted
                Next c
            Next margin
            If change < 0.00000001 Then Exit For
        Next iteration
        Return expected
    End Function

    ''' <summary>The degrees of freedom of the model up to the order given: the parameters of the higher effects.</summary>
    Private Function Degrees(ByVal order As Integer) As Integer
        ' The sum runs over every effect with more than `order` factors, each counting the product
        ' of (levels - 1). For example, with sizes 2 and 3, order 1 leaves only mask 3, giving 1 *
        ' 2 = 2; order 0 gives 1 + 2 + 2 = 5, which is the 6 cells minus 1.
        Return Enumerable.Range(1, (1 << Sizes.Length) - 1).Where(Function(m) BitCount(m) > order).Sum(Function(m) Enumerable.Range(0, Sizes.Length).Where(Function(f) (m And (1 << f)) <> 0).Aggregate(1, Function(a, f) a * (Sizes(f) - 1)))
    End Function

    Private Shared Function LikelihoodRatio(ByVal observed() As Double, ByVal expected() As Double) As Double
        ' G² is 2 times the sum of o ln(o / e). Cells with zero observed count are left out, and a
        ' positive count over a zero expected count gives an infinite term.
        Return 2 * Enumerable.Range(0, observed.Length).Where(Function(c) observed(c) > 0).Sum(Function(c) observed(c) * Math.Log(observed(c) / expected(c)))
    End Function

    Private Shared Function Pearson(ByVal observed() As Double, ByVal expected() As Double) As Double
        ' Cells with zero expected count are left out of the sum.
        Return Enumerable.Range(0, observed.Length).Where(Function(c) expected(c) > 0).Sum(Function(c) (observed(c) - expected(c)) ^ 2 / expected(c))
    End Function

    Private Function CellIndex(ByVal codes() As Integer) As Integer
        Dim index As Integer = 0
        For f As Integer = 0 To Sizes.Length - 1
            ' Mixed radix with the first factor most significant. For example, with sizes 2 and 3,
            ' codes (1, 2) give 1 * 3 + 2 = 5.
            index = index * Sizes(f) + codes(f)
        Next f
        Return index
    End Function

    Private Function CellCodes(ByVal index As Integer) As Integer()
        Dim codes(Sizes.Length - 1) As Integer
        ' This is the inverse of CellIndex, peeled off from the last factor. For example, 5 with
        ' sizes 2 and 3 gives codes(1) = 2, then codes(0) = 1.
        For f As Integer = Sizes.Length - 1 To 0 Step -1
            codes(f) = index Mod Sizes(f)
            index \= Sizes(f)
        Next f
        Return codes
    End Function

    ''' <summary>The cell's place in the margin of the factors whose bits are set.</summary>
    Private Function MarginKey(ByVal index As Integer, ByVal margin As Integer) As Integer
        Dim codes() As Integer = CellCodes(index)
        Dim key As Integer = 0
        For f As Integer = 0 To Sizes.Length - 1
            ' Bit f selects factor f, and the key keeps only those factors' codes in the same
            ' radix order. For example, with sizes 2, 3 and 4, margin 5 (factors 0 and 2) and
            ' codes (1, 2, 3), the key is 1 * 4 + 3 = 7.
            If (margin And (1 << f)) <> 0 Then key = key * Sizes(f) + codes(f)
        Next f
        Return key
    End Function

    Private Shared Function BitCount(ByVal mask As Integer) As Integer
        ' Counts the 1s in the binary text of the mask. For example, 6 is "110", giving 2.
        Return System.Convert.ToString(mask, 2).Count(Function(c) c = "1"c)
    End Function

End Class
End Namespace
