Namespace Reporting
''' <summary>
''' Tests of the one-sample, paired and two-sample procedures that feed their charts: the
''' z test of a mean, the Wilcoxon signed-rank test, and the two-sample T-squared test of
''' Welch's problem (unequal covariances, Scheffe 1970) with its randomization probability.
''' </summary>
Module Charting

    Private Const Missing As Double = -1.7E+308

    ''' <summary>How control chart subgroups are formed: by a subgroup column (Variable) or fixed size.</summary>
    Public Enum QCSubgroupType
        Variable = 0
        Fixed = 1
    End Enum

#Region "Mean tests"

    ''' <summary>
    ''' The variance of a sample summary and the z test of its mean against options.Threshold,
    ''' with the known sigma of options (the standard error when sigma is not given).
    ''' </summary>
    Sub ComputeMeanTests(ByRef summary As Boundaries.MeanType, ByVal options As Boundaries.MeanOptionsType, ByVal decimals As Integer, ByVal lowValue As Double, ByVal first As Double, ByVal second As Double)
        summary.Var = If(summary.N > 1, summary.SumSquares / (summary.N - 1), Missing)
        Dim standardError As Double = If(options.Sigma > 0 AndAlso summary.N > 0, options.Sigma / Math.Sqrt(summary.N), summary.SE)
        summary.ZTest = If(standardError > 0, (summary.Mean - options.Threshold) / standardError, Missing)
    End Sub

    Sub ComputeHypothesis(ByRef summary As Boundaries.MeanType, ByVal options As Boundaries.MeanOptionsType, ByVal decimals As Integer, ByVal lowValue As Double, ByVal first As Double, ByVal second As Double)
        ComputeMeanTests(summary, options, decimals, lowValue, first, second)
    End Sub

#End Region

#Region "Wilcoxon signed-rank test"

    ''' <summary>Clears a Wilcoxon result before the hypothesized median is set.</summary>
    Sub InitWilcoxon(ByRef result As PowerModel.WilcoxonType)
        result = New PowerModel.WilcoxonType
    End Sub

    Sub ResetContext(ByRef result As PowerModel.WilcoxonType)
        InitWilcoxon(result)
    End Sub

    ''' <summary>
    ''' The signed-rank test of values 1 to n against the median result.HypoProb: the sum of the
    ''' ranks of the positive differences (zero differences dropped, ties given mean ranks), its
    ''' normal score with tie correction and two-sided probability.
    ''' </summary>
    Sub WilcoxonTest(ByVal n As Integer, ByVal values() As Double, ByVal spread As Double, ByRef result As PowerModel.WilcoxonType, ByRef panel As FENBEFEN.PanelFrm)
        Dim differences As New List(Of Double)
        For i As Integer = 1 To Math.Min(n, values.Length - 1)
            If values(i) <> Missing AndAlso values(i) <> result.HypoProb Then differences.Add(values(i) - result.HypoProb)
        Next
        Dim count As Integer = differences.Count
        result.Statistic = 0
        result.Z = Missing
        result.Prob = Missing
        If count = 0 Then Exit Sub
        Dim order() As Integer = Enumerable.Range(0, count).OrderBy(Function(i) Math.Abs(differences(i))).ToArray()
        Dim tieCorrection As Double = 0
        Dim position As Integer = 0
        Do While position < count
            Dim last As Integer = position
            Do While last + 1 < count AndAlso Math.Abs(differences(order(last + 1))) = Math.Abs(differences(order(position)))
                last += 1
            Loop
            Dim rank As Double = (position + last) / 2.0 + 1
            For k As Integer = position To last
                If differences(order(k)) > 0 Then result.Statistic += rank
            Next
            Dim ties As Double = last - position + 1
            tieCorrection += (ties * ties * ties - ties) / 48
            position = last + 1
        Loop
        Dim mean As Double = count * (count + 1) / 4.0
        Dim variance As Double = count * (count + 1) * (2 * count + 1) / 24.0 - tieCorrection
        If variance <= 0 Then Exit Sub
        result.Z = (result.Statistic - mean) / Math.Sqrt(variance)
        result.Prob = 2 * (1 - NormalDistribution.NormalCdf(Math.Abs(result.Z)))
    End Sub

    Sub RunTests(ByVal n As Integer, ByVal values() As Double, ByVal spread As Double, ByRef result As PowerModel.WilcoxonType, ByRef panel As FENBEFEN.PanelFrm)
        WilcoxonTest(n, values, spread, result, panel)
    End Sub

#End Region

#Region "Two-sample T-squared"

    ''' <summary>
    ''' The covariance of the difference of the group means 1 and 2 with unequal covariances:
    ''' Vc(1) / N(1) + Vc(2) / N(2), over variables 1 to numXs.
    ''' </summary>
    Sub PoolCovariance(ByVal numXs As Integer, ByRef groups() As SectionVariable.T2GroupType, ByRef t2(,) As Double)
        ReDim t2(numXs, numXs)
        For grp As Integer = 1 To 2
            If groups(grp).N <= 0 Then Continue For
            For row As Integer = 1 To numXs
                For col As Integer = 1 To numXs
                    t2(row, col) += groups(grp).Vc(row, col) / groups(grp).N
                Next
            Next
        Next
    End Sub

    ''' <summary>Inverts the pooled covariance in place; a singular one is left as it is.</summary>
    Sub InvertCovariance(ByVal numXs As Integer, ByRef groups() As SectionVariable.T2GroupType, ByRef t2(,) As Double)
        Dim pooled(,) As Double = t2
        Dim covariance As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(numXs, numXs, Function(r, c) pooled(r + 1, c + 1))
        If Math.Abs(covariance.Determinant()) < ReportSettings.Epsilon Then Exit Sub
        Dim inverse As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = covariance.Inverse()
        For row As Integer = 1 To numXs
            For col As Integer = 1 To numXs
                t2(row, col) = inverse(row - 1, col - 1)
            Next
        Next
    End Sub

    ''' <summary>T-squared of the mean difference d = Mean(1) - Mean(2): d' t2 d with t2 inverted.</summary>
    Sub ComputeT2(ByVal numXs As Integer, ByRef groups() As SectionVariable.T2GroupType, ByRef t2(,) As Double, ByRef statistic As Double)
        statistic = 0
        For row As Integer = 1 To numXs
            For col As Integer = 1 To numXs
                statistic += (groups(1).Mean(row) - groups(2).Mean(row)) * t2(row, col) * (groups(1).Mean(col) - groups(2).Mean(col))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The randomization probability of T-squared (MCProb): the share of MCSamples random
    ''' reassignments of the observations to the two groups, sizes kept, whose T-squared is at
    ''' least the observed T2O. With no samples it is missing.
    ''' </summary>
    Sub ReportT2(ByRef control As SectionVariable.T2Type, ByVal data() As SectionVariable.Observation, ByRef panel As FENBEFEN.PanelFrm)
        control.MCProb = Missing
        If control.MCSamples <= 0 OrElse data Is Nothing OrElse control.Nobs < 3 Then Exit Sub
        Dim labels(control.Nobs) As Integer
        For obs As Integer = 1 To control.Nobs
            labels(obs) = data(obs).Ng
        Next
        Dim atLeast As Integer = 0
        For sample As Integer = 1 To control.MCSamples
            If sample Mod 200 = 0 Then ProgressReporter.DoEvents()
            For obs As Integer = control.Nobs To 2 Step -1
                Dim other As Integer = 1 + CInt(Math.Floor(RandomSource.NextRandom() * obs))
                Dim held As Integer = labels(obs)
                labels(obs) = labels(other)
                labels(other) = held
            Next
            If ShuffledT2(control, data, labels) >= control.T2O Then atLeast += 1
        Next
        control.MCProb = atLeast / control.MCSamples
    End Sub

    ''' <summary>T-squared of the data with the observations assigned to groups 1 and 2 by labels.</summary>
    Private Function ShuffledT2(ByVal control As SectionVariable.T2Type, ByVal data() As SectionVariable.Observation, ByVal labels() As Integer) As Double
        Dim numXs As Integer = control.NumXs
        Dim groups(2) As SectionVariable.T2GroupType
        For grp As Integer = 1 To 2
            ReDim groups(grp).Mean(numXs)
            ReDim groups(grp).Vc(numXs, numXs)
        Next
        For obs As Integer = 1 To control.Nobs
            groups(labels(obs)).N += 1
            For row As Integer = 1 To numXs
                groups(labels(obs)).Mean(row) += data(obs).X(row)
            Next
        Next
        For grp As Integer = 1 To 2
            For row As Integer = 1 To numXs
                groups(grp).Mean(row) /= groups(grp).N
            Next
        Next
        For obs As Integer = 1 To control.Nobs
            Dim grp As Integer = labels(obs)
            For row As Integer = 1 To numXs
                For col As Integer = 1 To numXs
                    groups(grp).Vc(row, col) += (data(obs).X(row) - groups(grp).Mean(row)) * (data(obs).X(col) - groups(grp).Mean(col)) / Math.Max(groups(grp).N - 1, 1)
                Next
            Next
        Next
        Dim t2(,) As Double = Nothing
        Dim statistic As Double
        PoolCovariance(numXs, groups, t2)
        InvertCovariance(numXs, groups, t2)
        ComputeT2(numXs, groups, t2, statistic)
        Return statistic
    End Function

#End Region

End Module
End Namespace
