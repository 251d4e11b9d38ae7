Namespace Reporting
Partial Friend NotInheritable Class CountingHelpers

    ''' <summary>
    ''' Counts the runs of a sequence of category codes (1 to numCategories) held from index 1 to
    ''' n: the number of runs, the longest run (its length, first index and category; the first
    ''' one found among equals), the longest length, and how many runs of each length each
    ''' category has (lengthCounts(length, category)) with their sum.
    ''' </summary>
    Shared Sub CountRuns(ByVal n As Integer, ByVal numCategories As Integer, ByVal sequence() As Integer, ByRef runCount As Integer, ByRef longestRun As Integer, ByRef longestStart As Integer, ByRef longestCategory As Integer, ByRef maxLength As Integer, ByRef lengthCounts(,) As Integer, ByRef total As Integer)
        Dim starts As New List(Of Integer)
        For i As Integer = 1 To n
            If i = 1 OrElse sequence(i) <> sequence(i - 1) Then starts.Add(i)
        Next
        starts.Add(n + 1)
        runCount = starts.Count - 1
        longestRun = 0 : longestStart = 0 : longestCategory = 0
        Dim categories As Integer = numCategories
        For r As Integer = 0 To runCount - 1
            Dim length As Integer = starts(r + 1) - starts(r)
            categories = Math.Max(categories, sequence(starts(r)))
            If length > longestRun Then longestRun = length : longestStart = starts(r) : longestCategory = sequence(starts(r))
        Next
        maxLength = longestRun
        ReDim lengthCounts(maxLength, categories)
        For r As Integer = 0 To runCount - 1
            lengthCounts(starts(r + 1) - starts(r), sequence(starts(r))) += 1
        Next
        total = runCount
    End Sub

#Region "Runs tests"

    ''' <summary>
    ''' The exact runs test of two categories: with n1 and n2 values in them, the chance of r runs
    ''' is 2 C(n1-1, k-1) C(n2-1, k-1) / C(n, n1) for r = 2k and (C(n1-1, k-1) C(n2-1, k) +
    ''' C(n1-1, k) C(n2-1, k-1)) / C(n, n1) for r = 2k + 1.
    ''' </summary>
    Shared Sub ExactTwoCategoryTest(ByRef record As ChartModels.ColumnSetting)
        Dim n1 As Integer = record.CategoryCounts(1), n2 As Integer = record.CategoryCounts(2)
        Dim n As Integer = n1 + n2
        Dim chances(n) As Double
        For r As Integer = 2 To n
            Dim k As Integer = r \ 2
            If r Mod 2 = 0 Then
                chances(r) = 2 * Math.Exp(LogChoose(n1 - 1, k - 1) + LogChoose(n2 - 1, k - 1) - LogChoose(n, n1))
            Else
                chances(r) = Math.Exp(LogChoose(n1 - 1, k - 1) + LogChoose(n2 - 1, k) - LogChoose(n, n1)) + Math.Exp(LogChoose(n1 - 1, k) + LogChoose(n2 - 1, k - 1) - LogChoose(n, n1))
            End If
        Next
        If n1 = 0 OrElse n2 = 0 Then chances(1) = 1
        SetExactProbabilities(record, chances)
    End Sub

    ''' <summary>
    ''' The normal approximation of the two-category runs test: mean 2 n1 n2 / n + 1 and variance
    ''' 2 n1 n2 (2 n1 n2 - n) / (n² (n - 1)); corrected moves the runs half a run toward the mean.
    ''' </summary>
    Shared Sub NormalTwoCategoryTest(ByRef record As ChartModels.ColumnSetting, ByVal corrected As Boolean)
        Dim n1 As Double = record.CategoryCounts(1), n2 As Double = record.CategoryCounts(2)
        Dim n As Double = n1 + n2
        SetNormalProbabilities(record, 2 * n1 * n2 / n + 1, 2 * n1 * n2 * (2 * n1 * n2 - n) / (n * n * (n - 1)), corrected)
    End Sub

    ''' <summary>
    ''' The normal approximation of the runs test of several categories with counts n(i): mean
    ''' (n (n + 1) - Σn(i)²) / n and variance (Σn(i)² (Σn(i)² + n (n + 1)) - 2 n Σn(i)³ - n³) /
    ''' (n² (n - 1)).
    ''' </summary>
    Shared Sub NormalMultiCategoryTest(ByRef record As ChartModels.ColumnSetting, ByVal corrected As Boolean)
        Dim n, squares, cubes As Double
        For i As Integer = 1 To record.CategoryCount
            n += record.CategoryCounts(i)
            squares += CDbl(record.CategoryCounts(i)) ^ 2
            cubes += CDbl(record.CategoryCounts(i)) ^ 3
        Next
        SetNormalProbabilities(record, (n * (n + 1) - squares) / n, (squares * (squares + n * (n + 1)) - 2 * n * cubes - n ^ 3) / (n * n * (n - 1)), corrected)
    End Sub

    ''' <summary>
    ''' The exact test of the runs up and down of n distinct values: the chance p(m, r) of r runs
    ''' among m values follows (r p(m-1, r) + 2 p(m-1, r-1) + (m - r) p(m-1, r-2)) / m from two
    ''' values in one run.
    ''' </summary>
    Shared Sub ExactUpDownTest(ByRef record As ChartModels.ColumnSetting)
        Dim n As Integer = record.Count
        Dim chances(Math.Max(n, 2)) As Double
        chances(1) = 1
        For m As Integer = 3 To n
            Dim previous() As Double = CType(chances.Clone, Double())
            For r As Integer = 1 To m - 1
                chances(r) = (r * previous(r) + 2 * previous(r - 1) + If(r >= 2, (m - r) * previous(r - 2), 0)) / m
            Next
        Next
        SetExactProbabilities(record, chances)
    End Sub

    ''' <summary>
    ''' The normal approximation of the runs up and down test of n values: mean (2n - 1) / 3 and
    ''' variance (16n - 29) / 90.
    ''' </summary>
    Shared Sub NormalUpDownTest(ByRef record As ChartModels.ColumnSetting, ByVal corrected As Boolean)
        Dim n As Double = record.Count
        SetNormalProbabilities(record, (2 * n - 1) / 3, (16 * n - 29) / 90, corrected)
    End Sub

    ''' <summary>
    ''' The chances of the runs counted under the null distribution given: Probability1 two-sided
    ''' (twice the smaller tail, at most 1), Probability2 of as few runs or fewer, Probability3 of
    ''' as many or more.
    ''' </summary>
    Private Shared Sub SetExactProbabilities(ByRef record As ChartModels.ColumnSetting, ByVal chances() As Double)
        Dim runs As Integer = record.RunCount
        Dim lower, upper As Double
        For r As Integer = 0 To chances.GetUpperBound(0)
            If r <= runs Then lower += chances(r)
            If r >= runs Then upper += chances(r)
        Next
        SetProbabilities(record, Math.Min(lower, 1), Math.Min(upper, 1))
    End Sub

    ''' <summary>
    ''' The tail chances of the runs counted under a normal distribution of the given mean and
    ''' variance (a half-run correction toward the mean when corrected); Mean holds the mean and
    ''' Percent the z value.
    ''' </summary>
    Private Shared Sub SetNormalProbabilities(ByRef record As ChartModels.ColumnSetting, ByVal mean As Double, ByVal variance As Double, ByVal corrected As Boolean)
        Dim sd As Double = Math.Sqrt(Math.Max(variance, 0))
        Dim half As Double = If(corrected, 0.5, 0)
        record.Mean = mean
        If sd = 0 Then
            record.Percent = 0
            SetProbabilities(record, 1, 1)
            Exit Sub
        End If
        Dim difference As Double = record.RunCount - mean
        record.Percent = Math.Sign(difference) * Math.Max(Math.Abs(difference) - half, 0) / sd
        SetProbabilities(record, NormalDistribution.NormalCdf((record.RunCount + half - mean) / sd), 1 - NormalDistribution.NormalCdf((record.RunCount - half - mean) / sd))
    End Sub

    Private Shared Sub SetProbabilities(ByRef record As ChartModels.ColumnSetting, ByVal lower As Double, ByVal upper As Double)
        record.Probability1 = Math.Min(1, 2 * Math.Min(lower, upper))
        record.Probability2 = lower
        record.Probability3 = upper
    End Sub

    ''' <summary>ln C(n, k); minus infinity (a zero chance) when k is outside 0 to n.</summary>
    Private Shared Function LogChoose(ByVal n As Integer, ByVal k As Integer) As Double
        If k < 0 OrElse k > n Then Return Double.NegativeInfinity
        Return MathHelper.LogGamma(n + 1) - MathHelper.LogGamma(k + 1) - MathHelper.LogGamma(n - k + 1)
    End Function

#End Region

End Class
End Namespace
