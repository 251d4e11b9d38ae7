Namespace Reporting
''' <summary>
''' The hybrid valuation model of ReportBuilder25 and ScatterReportBuilder (procedures 372 and 171)
''' and its fit. The reports fix how the terms group and the ratios they judge the fit by
''' (predicted over actual value); the forms below are the plainest that fit their formula text,
''' since the names of the term types and criteria are hidden:
''' - a group's value is the product of its multiplicative terms (type 2: x ^ b; type 1, one term
'''   per category: b in rows of that category, else 1) times the sum of its additive terms
'''   (type 0: b x), a part with no terms counting as 1; the model value is group 0's value times
'''   the sum of the other groups' values;
''' - FitParameters fits the least squares of the ratios about 1 by a compass search: each sweep
'''   steps every parameter up or down by SearchWidth times its size (within its bounds) and keeps
'''   what lowers the sum; a sweep that lowers it by less than MaxPercent percent narrows the width
'''   by WidthFactor (its reciprocal when above 1), until the width is below MinWidth or
'''   MaxEvaluations sweeps are done;
''' - RunAnnealingSearch then lowers criterion CriterionType by simulated annealing from that fit:
'''   MaxRestarts runs from the best point so far, each cooling from temperature UpperValue by the
'''   factor Convergence per stage while above LowerValue, MaxCycles random steps per stage (one
'''   parameter moved by up to SearchWidth times its size), at most MaxSteps stages in all, and
'''   stopping once a positive CutValue is reached. The criteria judge the errors e = ratio - 1,
'''   as the reports' deviation column does: 1 the mean, 2 the root mean square (over n - 1) and
'''   3 the median of |e|, 4 the percent of |e| within PercentValue (raised), 5 the largest |e|,
'''   6 |mean e|, 7 the mean of |e| without the largest PercentValue share, all in percent.
''' </summary>
Module ParameterOptimizer

    Private Const Missing As Double = -1.7E+308

#Region "Categories"

    ''' <summary>
    ''' Sorts the categories of a coded (type 1) variable, C(1 To NumCs) as first seen: CIS maps the
    ''' order first seen to the sorted one, and RefIndex is the category its reference names, else
    ''' the last.
    ''' </summary>
    Sub PrepareCodes(ByRef xVar As Factors.FactorType)
        ColumnWriter.SortCategories(xVar.NumCs, xVar.C, xVar.RefFlag, xVar.Ref, xVar.CI, xVar.CIS)
        ColumnWriter.TabulateCategories(xVar.NumCs, xVar.C, xVar.CI, xVar.CIS, xVar.Var)
        xVar.RefIndex = xVar.NumCs
        If xVar.RefFlag <> 1 Then Exit Sub
        For k As Integer = 1 To xVar.NumCs
            If DataTypeComparer.ValuesEqual(xVar.Var.DataType, xVar.Ref, xVar.C(k)) Then
                xVar.RefIndex = k
                Exit For
            End If
        Next
    End Sub

    Sub PrepareFactor(ByRef xVar As Factors.FactorType)
        PrepareCodes(xVar)
    End Sub

#End Region

#Region "Model"

    ''' <summary>
    ''' The value of each group 0 to MaxGroup in row (Missing for a group without terms) with the
    ''' terms' parameters betas(1 To TermCount); False when a value the row needs is missing.
    ''' </summary>
    Private Function GroupValues(ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByVal row As Integer, ByVal betas() As Double, ByRef groups() As Double) As Boolean
        Dim additive(settings.MaxGroup), factor(settings.MaxGroup) As Double
        Dim hasAdditive(settings.MaxGroup) As Boolean
        ReDim groups(settings.MaxGroup)
        For g As Integer = 0 To settings.MaxGroup
            factor(g) = 1
            groups(g) = Missing
        Next
        For j As Integer = 1 To settings.TermCount
            With settings.Terms(j)
                Dim x As Double = matrix(.VIndex, row)
                If x = Missing Then Return False
                Select Case .Type
                    Case 0
                        additive(.Group) += betas(j) * x
                        hasAdditive(.Group) = True
                    Case 1
                        If CInt(x) = .Discrete Then factor(.Group) *= betas(j)
                    Case Else
                        Dim power As Double = Math.Pow(x, betas(j))
                        If Double.IsNaN(power) OrElse Double.IsInfinity(power) Then Return False
                        factor(.Group) *= power
                End Select
                groups(.Group) = 0
            End With
        Next
        For g As Integer = 0 To settings.MaxGroup
            If groups(g) <> Missing Then groups(g) = factor(g) * If(hasAdditive(g), additive(g), 1)
        Next
        Return True
    End Function

    ''' <summary>
    ''' The model value of row, split into the part of the first group after group 0 (lower) and
    ''' the part of the groups after it (upper), each times group 0's value; Missing when it cannot
    ''' be formed.
    ''' </summary>
    Private Function Predict(ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByVal row As Integer, ByVal betas() As Double, Optional ByRef lower As Double = 0, Optional ByRef upper As Double = 0) As Double
        Dim groups() As Double = Nothing
        lower = Missing
        upper = Missing
        If Not GroupValues(settings, matrix, row, betas, groups) Then Return Missing
        Dim first As Integer = 0
        Dim rest As Double = 0
        For g As Integer = 1 To settings.MaxGroup
            If groups(g) = Missing Then Continue For
            If first = 0 Then first = g Else rest += groups(g)
        Next
        Dim scale As Double = If(groups(0) = Missing, 1, groups(0))
        If first = 0 Then
            If groups(0) = Missing Then Return Missing
            lower = scale
            upper = 0
        Else
            lower = scale * groups(first)
            upper = scale * rest
        End If
        Return lower + upper
    End Function

    Private Function TermBetas(ByRef settings As SectionVariable.ReportData) As Double()
        Dim betas(settings.TermCount) As Double
        For j As Integer = 1 To settings.TermCount
            betas(j) = settings.Terms(j).Beta
        Next
        Return betas
    End Function

    ''' <summary>
    ''' The predicted value of row (observed) and the actual less the predicted value (expected),
    ''' Missing where the row has no actual value or no prediction.
    ''' </summary>
    Sub EvaluateRow(ByVal mode As Integer, ByVal row As Integer, ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByRef observed As Double, ByRef expected As Double)
        observed = Predict(settings, matrix, row, TermBetas(settings))
        Dim actual As Double = matrix(settings.BetaCount, row)
        If observed = Missing OrElse actual = Missing OrElse settings.RowList(row) <= 0 Then
            expected = Missing
        Else
            expected = actual - observed
        End If
    End Sub

    Sub PredictRow(ByVal mode As Integer, ByVal row As Integer, ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByRef observed As Double, ByRef expected As Double)
        EvaluateRow(mode, row, settings, matrix, observed, expected)
    End Sub

    ''' <summary>The two parts of row's predicted value (see Predict), for the stored columns.</summary>
    Sub PredictionParts(ByVal mode As Integer, ByVal row As Integer, ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByRef upper As Double, ByRef lower As Double)
        Predict(settings, matrix, row, TermBetas(settings), lower, upper)
    End Sub

#End Region

#Region "Criteria"

    ''' <summary>
    ''' Criterion kind of the errors e = predicted / actual - 1 over the rows with a nonzero actual
    ''' value, as a value to lower (criterion 4 negated); Missing without any error.
    ''' </summary>
    Private Function Criterion(ByVal kind As Integer, ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByVal betas() As Double) As Double
        Dim errors As New List(Of Double)
        For row As Integer = 1 To settings.RowCount
            Dim actual As Double = matrix(settings.BetaCount, row)
            If settings.RowList(row) <= 0 OrElse actual = Missing OrElse actual = 0 Then Continue For
            Dim predicted As Double = Predict(settings, matrix, row, betas)
            If predicted <> Missing Then errors.Add(predicted / actual - 1)
        Next
        Dim n As Integer = errors.Count
        If n = 0 Then Return Missing
        Dim percent As Double = settings.PercentValue
        Dim sizes() As Double = errors.Select(Function(e) Math.Abs(e)).OrderBy(Function(e) e).ToArray()
        Select Case kind
            Case 0
                Return errors.Sum(Function(e) e * e)
            Case 1
                Return 100 * sizes.Average()
            Case 2
                Return 100 * Math.Sqrt(errors.Sum(Function(e) e * e) / Math.Max(n - 1, 1))
            Case 3
                Return 100 * If(n Mod 2 = 1, sizes(n \ 2), (sizes(n \ 2 - 1) + sizes(n \ 2)) / 2)
            Case 4
                Return -100 * sizes.Count(Function(e) e <= percent) / n
            Case 5
                Return 100 * sizes(n - 1)
            Case 6
                Return 100 * Math.Abs(errors.Average())
            Case Else
                Return 100 * sizes.Take(Math.Max(n - CInt(Math.Floor(percent * n)), 1)).Average()
        End Select
    End Function

    ''' <summary>The criterion as the reports show it (criterion 4 positive).</summary>
    Private Function Shown(ByVal kind As Integer, ByVal value As Double) As Double
        If value = Missing OrElse kind <> 4 Then Return value
        Return -value
    End Function

    Private Function Bounded(ByRef term As SectionVariable.FBBetaType, ByVal value As Double) As Double
        Return Math.Min(Math.Max(value, term.LowerBound), term.UpperBound)
    End Function

    Private Function Size(ByVal beta As Double) As Double
        Return If(beta = 0, 1, Math.Abs(beta))
    End Function

#End Region

#Region "Fit"

    ''' <summary>
    ''' The least squares fit (see the module): values(0 To FactorCount) and labels hold the sum
    ''' after each sweep and the name of the parameter last moved in it; SelectedIndex is the last
    ''' sweep. ErrorMessage is set when the rows with an actual value are not more than the terms.
    ''' </summary>
    Sub FitParameters(ByRef settings As SectionVariable.ReportData, ByRef panel As FENBEFEN.PanelFrm, ByRef matrix(,) As Double, ByRef values() As Double, ByRef labels() As String, ByRef comment As String)
        settings.ErrorMessage = ""
        comment = ""
        Dim betas() As Double = TermBetas(settings)
        Dim current As Double = Criterion(0, settings, matrix, betas)
        Dim used As Integer = 0
        For row As Integer = 1 To settings.RowCount
            If settings.RowList(row) > 0 Then used += 1
        Next
        If current = Missing OrElse used <= settings.TermCount Then
            settings.ErrorMessage = StringTable.GetString(1077421)
            Exit Sub
        End If
        ReDim values(0)
        ReDim labels(0)
        values(0) = current
        labels(0) = ""
        Dim width As Double = settings.SearchWidth
        Dim sweep As Integer = 0
        Do While sweep < settings.MaxEvaluations AndAlso width >= settings.MinWidth
            sweep += 1
            Dim before As Double = current
            Dim moved As String = ""
            For j As Integer = 1 To settings.TermCount
                For Each direction As Integer In {1, -1}
                    Dim saved As Double = betas(j)
                    betas(j) = Bounded(settings.Terms(j), saved + direction * width * Size(saved))
                    If betas(j) = saved Then Continue For
                    Dim trial As Double = Criterion(0, settings, matrix, betas)
                    If trial <> Missing AndAlso trial < current Then
                        current = trial
                        moved = settings.Terms(j).BetaName
                        Exit For
                    End If
                    betas(j) = saved
                Next
            Next
            If before - current <= before * settings.MaxPercent / 100 Then
                width = If(settings.WidthFactor > 1, width / settings.WidthFactor, width * settings.WidthFactor)
            End If
            ReDim Preserve values(sweep)
            ReDim Preserve labels(sweep)
            values(sweep) = current
            labels(sweep) = moved
            ProgressReporter.DoEvents()
        Loop
        settings.FactorCount = sweep
        settings.SelectedIndex = sweep
        Finish(settings, matrix, betas)
    End Sub

    ''' <summary>
    ''' Simulated annealing of criterion CriterionType from the fitted parameters (see the module):
    ''' values(0 To ValueCount) hold the best criterion before the first and after each stage, and
    ''' SelectedValue the best reached.
    ''' </summary>
    Sub RunAnnealingSearch(ByRef settings As SectionVariable.ReportData, ByRef panel As FENBEFEN.PanelFrm, ByRef matrix(,) As Double, ByRef iterations() As SectionVariable.FBIterType, ByRef values() As Double)
        Dim kind As Integer = settings.CriterionType
        Dim best() As Double = TermBetas(settings)
        Dim bestValue As Double = Criterion(kind, settings, matrix, best)
        ReDim values(0)
        values(0) = Shown(kind, bestValue)
        Dim stage As Integer = 0
        If bestValue <> Missing AndAlso settings.TermCount > 0 Then
            For run As Integer = 1 To Math.Max(settings.MaxRestarts, 1)
                Dim betas() As Double = CType(best.Clone(), Double())
                Dim current As Double = bestValue
                Dim temperature As Double = settings.UpperValue
                Do While temperature > settings.LowerValue AndAlso stage < settings.MaxSteps AndAlso Not Reached(kind, settings.CutValue, bestValue)
                    For cycle As Integer = 1 To settings.MaxCycles
                        Dim j As Integer = Math.Min(1 + CInt(Int(RandomSource.NextRandom() * settings.TermCount)), settings.TermCount)
                        Dim saved As Double = betas(j)
                        betas(j) = Bounded(settings.Terms(j), saved + (2 * RandomSource.NextRandom() - 1) * settings.SearchWidth * Size(saved))
                        Dim trial As Double = Criterion(kind, settings, matrix, betas)
                        If trial <> Missing AndAlso (trial <= current OrElse RandomSource.NextRandom() < Math.Exp((current - trial) / temperature)) Then
                            current = trial
                            If trial < bestValue Then
                                bestValue = trial
                                best = CType(betas.Clone(), Double())
                            End If
                        Else
                            betas(j) = saved
                        End If
                    Next
                    stage += 1
                    ReDim Preserve values(stage)
                    values(stage) = Shown(kind, bestValue)
                    temperature *= settings.Convergence
                    ProgressReporter.DoEvents()
                Loop
            Next
        End If
        settings.ValueCount = stage
        settings.SelectedValue = Shown(kind, bestValue)
        Finish(settings, matrix, best)
    End Sub

    ''' <summary>Whether a positive cut value is reached (at or below it, at or above for 4).</summary>
    Private Function Reached(ByVal kind As Integer, ByVal cutValue As Double, ByVal value As Double) As Boolean
        If cutValue <= 0 Then Return False
        Return If(kind = 4, Shown(kind, value) >= cutValue, value <= cutValue)
    End Function

    ''' <summary>
    ''' Stores the parameters in the terms (and in the parameter each term alone stands for) and
    ''' the smallest predicted value in StandardDeviation.
    ''' </summary>
    Private Sub Finish(ByRef settings As SectionVariable.ReportData, ByRef matrix(,) As Double, ByVal betas() As Double)
        For j As Integer = 1 To settings.TermCount
            With settings.Terms(j)
                .Beta = betas(j)
                If .Type <> 1 OrElse .XVar.C_Type = 4 Then settings.Betas(.VIndex).Beta = betas(j)
            End With
        Next
        settings.StandardDeviation = Missing
        For row As Integer = 1 To settings.RowCount
            Dim predicted As Double = Predict(settings, matrix, row, betas)
            If predicted <> Missing AndAlso (settings.StandardDeviation = Missing OrElse predicted < settings.StandardDeviation) Then settings.StandardDeviation = predicted
        Next
    End Sub

#End Region

#Region "Summaries"

    ''' <summary>
    ''' Sorts data(1 To count) and gives the mean; minimum, lower quartile, median, upper quartile
    ''' and maximum; range, interquartile range, standard deviation, mean absolute deviation from
    ''' the mean and from the median; coefficient of variation and coefficient of dispersion (in
    ''' percent), at 1 to 13.
    ''' </summary>
    Private Function Describe(ByRef data() As Double, ByVal count As Integer) As Double()
        Dim result(13) As Double
        Array.Sort(data, 1, count)
        Dim values As IEnumerable(Of Double) = data.Skip(1).Take(count)
        Dim mean As Double = values.Average()
        Dim median As Double = Medians.PercentileValue(1, 0.5, count, data)
        result(1) = mean
        result(2) = data(1)
        result(3) = Medians.PercentileValue(1, 0.25, count, data)
        result(4) = median
        result(5) = Medians.PercentileValue(1, 0.75, count, data)
        result(6) = data(count)
        result(7) = data(count) - data(1)
        result(8) = result(5) - result(3)
        result(9) = Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (count - 1))
        result(10) = values.Average(Function(v) Math.Abs(v - mean))
        result(11) = values.Average(Function(v) Math.Abs(v - median))
        result(12) = If(mean = 0, Missing, 100 * result(9) / mean)
        result(13) = If(median = 0, Missing, 100 * result(11) / median)
        Return result
    End Function

    ''' <summary>The summaries of column.Data(1 To Count) (see Describe); Heading is the count.</summary>
    Sub ComputeStats(ByRef column As SectionVariable.Cell2)
        Dim s() As Double = Describe(column.Data, column.Count)
        With column
            .Heading = CStr(.Count)
            .Value1 = s(1) : .Value2 = s(2) : .Value3 = s(3) : .Value4 = s(4) : .Value5 = s(5)
            .Value6 = s(6) : .Value7 = s(7) : .Value8 = s(8) : .Value9 = s(9) : .Value10 = s(10)
            .Value11 = s(11) : .Value12 = s(12) : .Value13 = s(13)
        End With
    End Sub

    ''' <summary>The summaries of column.Values(1 To Rows) (see Describe); Label is the count.</summary>
    Sub SortValues(ByRef column As SectionVariable.Cell2)
        Dim s() As Double = Describe(column.Values, column.Rows)
        With column
            .Label = CStr(.Rows)
            .Stat1 = s(1) : .Stat2 = s(2) : .Stat3 = s(3) : .Stat4 = s(4) : .Stat5 = s(5)
            .Stat6 = s(6) : .Stat7 = s(7) : .Stat8 = s(8) : .Stat9 = s(9) : .Stat10 = s(10)
            .Stat11 = s(11) : .Stat12 = s(12) : .Stat13 = s(13)
        End With
    End Sub

    ''' <summary>
    ''' Builds the model's formula text: modes 1 to 3 add a term (name, its parameter's note) to
    ''' first: 1 a power factor name ^ note, 2 a category factor note ^ (name), 3 an additive term
    ''' note * name; mode 0 joins a group's factors (first) and additive terms (second) into third.
    ''' Texts still at the callers' unset marker count as empty.
    ''' </summary>
    Sub AddTermText(ByVal mode As Integer, ByRef first As String, ByRef second As String, ByRef third As String)
        Dim unset As String = StringTable.GetString(926959)
        Dim opening As String = StringTable.GetString(37189), closing As String = StringTable.GetString(36888)
        Select Case mode
            Case 0
                If first = unset Then
                    third = second
                ElseIf second = unset Then
                    third = first
                Else
                    third = first & " * " & opening & second & closing
                End If
            Case 1
                first = If(first = unset, "", first & " * ") & second & "^" & third
            Case 2
                first = If(first = unset, "", first & " * ") & third & "^" & opening & second & closing
            Case Else
                first = If(first = unset, "", first & " + ") & third & " * " & second
        End Select
    End Sub

    Sub AddTermLabel(ByVal mode As Integer, ByRef first As String, ByRef second As String, ByRef third As String)
        AddTermText(mode, first, second, third)
    End Sub

    Sub AppendTerm(ByVal mode As Integer, ByRef first As String, ByRef second As String, ByRef third As String)
        AddTermText(mode, first, second, third)
    End Sub

#End Region

End Module
End Namespace
