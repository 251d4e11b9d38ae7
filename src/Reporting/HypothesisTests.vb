' Holds the statistics behind several report sections: bootstrap distributions of a mean or of a
' difference of two means, a two-group T2 comparison, a t-based confidence interval for a mean, a
' status code for a start/end value pair, and three tests for equal group variances. The two
' bootstrap drivers and the per-sample mean routines share settings.Boot.j, which holds the
' current bootstrap sample number and picks the slot where each sample's result is written. So j
' must be set before a mean routine is called. The equal-variance tests read result.Alpha and
' write FRatio, FProb and Faccept into the same record. Data arrays run from index 1, and index 0
' of a group array holds a total or pooled value.
Namespace Reporting
Partial Module HypothesisTests

    ''' <summary>
    ''' Sums Values1 at the positions listed in indices(1..count), divides by count, and stores the
    ''' mean in Diff.X at the slot given by settings.Boot.j. Example: count 3, indices 2, 2 and 5,
    ''' Values1(2)=4 and Values1(5)=10 give total 18 and a stored mean of 6. Duplicate indices are
    ''' counted once per appearance, which is how a resample with replacement is weighted.
    ''' </summary>
    Public Sub ComputeRedoMean(ByRef count As Integer, ByRef indices() As Integer, ByRef settings As BootSettings.ChartSeries)
        ' *        ---------------------------------------------------------
        ' *            Inputs: count     -- Number of items in the bootstrap
        ' *                    indices   -- The indices of the items to analyze
        ' *                    settings  -- Control parameters
        ' *            Outputs:  Results are placed into variables in commonr

        ' *        --------------------------------------------------------
        ' *           Find the mean of the set of observations
        ' * 
        Dim sampleIndex As Integer
        Dim k As Integer
        Dim total As Double

        ' The write slot comes from the shared bootstrap counter, not from a parameter, so the
        ' caller's loop decides which element of Diff.X is filled.
        sampleIndex = settings.Boot.j
        k = 1
        total = 0.0#
        Do While k <= count
            total = total + settings.Values1(indices(k))
            k = k + 1
        Loop
        ' The sum is a Double, so the division is floating point even though count is an Integer.
        settings.Boot.T2B.Diff.X(sampleIndex) = CDbl(total) / count
    End Sub

    ''' <summary>
    ''' Builds a bootstrap distribution of the mean of Values1. It fills Diff.X(1..Nb) with one
    ''' resampled mean per sample, then hands that array to RegressionMethods.ComputeControlLimits
    ''' together with the alpha and percentile settings.
    ''' </summary>
    Public Sub RunBootstrapPercentiles(ByRef settings As BootSettings.ChartSeries, ByRef panel As FENBEFEN.PanelFrm)
        ' *        ----------------------------------------------------------
        ' *           Bootstrap one sample
        ' * 
        Dim sampleIndices() As Integer
        Dim redo As Integer
        Dim bootCount As Integer
        Dim sampleSize As Integer

        ' Summary.N is rounded to an Integer by CInt, and every bootstrap sample has that many
        ' draws.
        bootCount = settings.Boot.Nb
        sampleSize = CInt((settings.Summary.N))
        ' With no observations the method leaves before Diff.X is resized, so any earlier
        ' bootstrap results remain as they were.
        If sampleSize <= 0 Then Exit Sub
        ' ReDim makes indices 0..Nb and clears earlier values. Only 1..Nb are filled, so element 0
        ' stays 0.
        ReDim settings.Boot.T2B.Diff.X(bootCount)
        ' *           ------------ do each bootstrap sample -----------------
        settings.Boot.j = 1
        Do While settings.Boot.j <= bootCount
            ' The same sampleIndices array is passed to DrawSample on each pass and then read by
            ' ComputeRedoMean for the current sample.
            ProgressReporter.DrawSample(sampleSize, sampleIndices)
            redo = 1
            ' Every redo pass uses the same indices and writes the same slot j. If Redos is below
            ' 1, ComputeRedoMean is never called and X(j) keeps the 0 from the ReDim.
            Do While redo <= settings.Boot.Redos
                ComputeRedoMean(sampleSize, sampleIndices, settings)
                redo = redo + 1
            Loop
            ' Every 100th sample, a note made of a fixed text plus the sample number is appended
            ' to the panel, and ProgressReporter.DoEvents is called. With Nb=250 this happens at
            ' j=100 and j=200.
            If settings.Boot.j Mod 100 = 0 Then NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(935494) & CStr(settings.Boot.j)) : ProgressReporter.DoEvents()
            settings.Boot.j = settings.Boot.j + 1
        Loop
        ' Min and Max are set to about minus and plus 1.7E+308, near the Double range, so the
        ' limit routine is given no finite bound on the statistic.
        settings.Boot.T2B.Diff.Min = -1.7E+308
        settings.Boot.T2B.Diff.Max = Math.Abs(-1.7E+308)
        ' The observed sample mean is stored as Value, next to the bootstrap values in X, before
        ' the limits are computed.
        settings.Boot.T2B.Diff.Value = settings.Summary.Mean
        RegressionMethods.ComputeControlLimits(bootCount, settings.Boot.NAlphas, settings.Boot.Percentiles, settings.Boot.CL_Type, settings.Boot.Alpha, settings.Boot.T2B.Diff)
    End Sub

    ''' <summary>
    ''' Same resampling as RunBootstrapPercentiles. The only difference is the last step, where the
    ''' limits come from ComputeBootstrapLimits instead of RegressionMethods.ComputeControlLimits,
    ''' with the same arguments.
    ''' </summary>
    Public Sub RunBootstrapAlphaLimits(ByRef settings As BootSettings.ChartSeries, ByRef panel As FENBEFEN.PanelFrm)
        ' *        ----------------------------------------------------------
        ' *           Bootstrap one sample
        ' * 
        Dim sampleIndices() As Integer
        Dim redo As Integer
        Dim bootCount As Integer
        Dim sampleSize As Integer

        bootCount = settings.Boot.Nb
        sampleSize = CInt((settings.Summary.N))
        If sampleSize <= 0 Then Exit Sub
        ReDim settings.Boot.T2B.Diff.X(bootCount)
        ' *           ------------ do each bootstrap sample -----------------
        settings.Boot.j = 1
        Do While settings.Boot.j <= bootCount
            ProgressReporter.DrawSample(sampleSize, sampleIndices)
            redo = 1
            Do While redo <= settings.Boot.Redos
                ComputeRedoMean(sampleSize, sampleIndices, settings)
                redo = redo + 1
            Loop
            If settings.Boot.j Mod 100 = 0 Then NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(935494) & CStr(settings.Boot.j)) : ProgressReporter.DoEvents()
            settings.Boot.j = settings.Boot.j + 1
        Loop
        settings.Boot.T2B.Diff.Min = -1.7E+308
        settings.Boot.T2B.Diff.Max = Math.Abs(-1.7E+308)
        settings.Boot.T2B.Diff.Value = settings.Summary.Mean
        ComputeBootstrapLimits(bootCount, settings.Boot.NAlphas, settings.Boot.Percentiles, settings.Boot.CL_Type, settings.Boot.Alpha, settings.Boot.T2B.Diff)
    End Sub

    ''' <summary>
    ''' Two-sample form of ComputeRedoMean. It averages Values1 over subscripts1(1..count1) and
    ''' Values2 over subscripts2(1..count2), then stores both means and their difference at slot
    ''' settings.Boot.j. M1.X and M2.X must already be sized past j by the caller. Example: means 5
    ''' and 3 store 5, 3 and 2.
    ''' </summary>
    Public Sub ComputeGroupMeans(ByRef count1 As Integer, ByRef count2 As Integer, ByRef subscripts1() As Integer, ByRef subscripts2() As Integer, ByRef settings As BootSettings.ChartSeries)
        ' *        ---------------------------------------------------------
        ' *            Inputs:  settings       -- Control parameters
        ' *                     count1         -- N1
        ' *                     count2         -- N2
        ' *                     subscripts1()  -- Subscripts of the first sample
        ' *                     subscripts2()  -- Subscripts of the second sample
        ' *            Outputs:  Results are placed into variables in commonr

        ' *        --------------------------------------------------------
        ' *           Find the mean of the set of observations
        ' * 
        Dim sampleIndex As Integer
        Dim k As Integer
        Dim mean1 As Double
        Dim mean2 As Double

        sampleIndex = settings.Boot.j
        k = 1
        mean1 = 0.0#
        Do While k <= count1
            mean1 = mean1 + settings.Values1(subscripts1(k))
            k = k + 1
        Loop
        ' Each mean is divided by its own count, so the two samples may differ in size.
        mean1 = CDbl(mean1) / count1
        mean2 = 0.0#
        k = 1
        Do While k <= count2
            mean2 = mean2 + settings.Values2(subscripts2(k))
            k = k + 1
        Loop
        mean2 = CDbl(mean2) / count2
        settings.Boot.T2B.M1.X(sampleIndex) = mean1
        settings.Boot.T2B.M2.X(sampleIndex) = mean2
        ' The difference is always first sample minus second sample. Swapping the arguments
        ' changes its sign.
        settings.Boot.T2B.Diff.X(sampleIndex) = mean1 - mean2
    End Sub

    ''' <summary>
    ''' Runs the two-group T2 comparison with one variable. It loads both samples into an
    ''' Observation array, computes group and overall means, then sums of squares of deviations from
    ''' each group's own mean. It divides these into covariance matrices, then calls Charting to
    ''' pool, invert, compute T2 and report, in that order.
    ''' </summary>
    Public Sub ComputeT2Statistics(ByRef control As SectionVariable.T2Type, ByRef count1 As Double, ByRef count2 As Double, ByRef meanDiff As Double, ByRef values1() As Double, ByRef values2() As Double, ByRef panel As FENBEFEN.PanelFrm)
        ' *        --------------------------------------------------------------------
        ' *           Welch(1936) test for the Behrens-Fisher problem
        ' *              using Scheffe (1970).
        ' * 
        ' *           Modified to handle more than 2 groups
        ' *           Inputs:
        ' *                    control    - Control parameters
        ' *                    count1     - The number of cases in sample 1
        ' *                    count2     - The number of cases in sample 2
        ' *                    meanDiff   - The difference of the true means (under Ho)
        ' *                    values1()  - N1 data values
        ' *                    values2()  - N2 data values
        ' *        --------------------------------------------------------------------
        Dim deviations() As Double
        Dim deviation As Double
        Dim obs As Integer
        Dim grp As Integer
        Dim row As Integer
        Dim col As Integer
        Dim size1 As Integer
        Dim size2 As Integer
        Dim df As Double
        Dim product As Double
        Dim k As Integer
        Dim data() As SectionVariable.Observation

        ' ErrFlag is reset at the start, so any value found after the call was set during this
        ' run.
        control.ErrFlag = 0  '  ErrFlag allows calling program to check status
        control.NumXs = 1
        control.NG = 2
        ' The counts arrive as Double and are rounded by CInt. A count such as 4.6 becomes 5
        ' values read.
        size1 = CInt(count1)
        size2 = CInt(count2)
        ' G has three entries: G(1) and G(2) are the two samples and G(0) holds the combined
        ' values. The ReDims below also zero the Mean and Ss accumulators that the loops add into.
        ReDim control.G(2)
        ReDim control.V(control.NumXs)
        For grp = 0 To control.NG
            ReDim control.G(grp).Mean(control.NumXs)
            ReDim control.G(grp).Vc(control.NumXs, control.NumXs)
            ReDim control.G(grp).Ss(control.NumXs, control.NumXs)
        Next grp
        control.G(1).N = size1
        control.G(2).N = size2
        control.G(0).N = size1 + size2
        control.Nobs = size1 + size2
        ' data is indexed 1..Nobs: the first size1 entries are sample 1 and the rest are sample 2.
        ' Each entry records its group in Ng.
        ReDim data(control.Nobs)
        obs = 0
        For k = 1 To size1
            obs = obs + 1
            ReDim data(obs).X(1)
            data(obs).X(1) = values1(k)
            data(obs).Ng = 1
            control.G(1).Mean(1) = control.G(1).Mean(1) + values1(k)
            control.G(0).Mean(1) = control.G(0).Mean(1) + values1(k)
        Next k
        For k = 1 To size2
            obs = obs + 1
            ReDim data(obs).X(1)
            ' Sample 2 is shifted by meanDiff before anything else is computed. With meanDiff 2, a
            ' value 3 is stored as 5, so the test compares mean1 with mean2+meanDiff.
            data(obs).X(1) = values2(k) + meanDiff
            data(obs).Ng = 2
            control.G(2).Mean(1) = control.G(2).Mean(1) + data(obs).X(1)
            control.G(0).Mean(1) = control.G(0).Mean(1) + data(obs).X(1)
        Next k
        ' *           ---------------------- Get the means ----------------------------
        For grp = 0 To control.NG
            ' A group with N of 0 keeps a mean of 0 instead of dividing by zero.
            If control.G(grp).N > 0 Then
                For row = 1 To control.NumXs
                    control.G(grp).Mean(row) = control.G(grp).Mean(row) / control.G(grp).N
                Next row
            End If
        Next grp
        ' *           --------------------- Analyze each case -------------------------
        ' *           First get deviation scores, and accum. N, mean, and
        ' *           sums of squares and crossproducts of the deviations
        ReDim deviations(control.NumXs)
        obs = 1
        Do While obs <= control.Nobs
            If obs Mod 200 = 0 Then ProgressReporter.DoEvents()
            With data(obs)
                For row = 1 To control.NumXs
                    ' Each deviation is taken from the observation's own group mean, not the
                    ' overall mean.
                    deviations(row) = MathHelper.AddValues(.X(row), -control.G(.Ng).Mean(row))
                Next row
                For row = 1 To control.NumXs
                    deviation = deviations(row)
                    ' Only the upper triangle (col >= row) is accumulated here. The lower triangle
                    ' is mirrored after the loop.
                    For col = row To control.NumXs
                        product = deviation * deviations(col)
                        control.G(.Ng).Ss(row, col) = control.G(.Ng).Ss(row, col) + product
                        ' G(0).Ss gets the same within-group products, so it is the pooled
                        ' within-group sum of squares and not a total about the grand mean.
                        control.G(0).Ss(row, col) = control.G(0).Ss(row, col) + product
                    Next col
                Next row
            End With
            obs = obs + 1
        Loop
        ' *           ----------------------------------------------------------------
        ' *           All data is read in and the sums of squares and crossproducts
        ' *           calculated.  To calculate the variance-covariance matrices, we
        ' *           must divide by the DF, NOT by N-1.
        ' *           ----------------------------------------------------------------
        For grp = 0 To control.NG
            ' The pooled matrix uses N minus the number of groups. Each group uses its own N-1.
            ' Example: n1=5 and n2=7 give df 10 for G(0), 4 for G(1) and 6 for G(2).
            If grp = 0 Then
                df = control.G(0).N - control.NG
            Else
                df = control.G(grp).N - 1.0#
            End If
            For row = 1 To control.NumXs
                For col = row To control.NumXs
                    control.G(grp).Vc(row, col) = control.G(grp).Ss(row, col) / df
                    ' Vc and Ss are made symmetric here, because the accumulation loop filled only
                    ' the upper triangle.
                    control.G(grp).Vc(col, row) = control.G(grp).Vc(row, col)
                    control.G(grp).Ss(col, row) = control.G(grp).Ss(row, col)
                Next col
            Next row
        Next grp
        ProgressReporter.DoEvents()
        ' These calls work on the G matrices and control.t2 filled above, and must run in this
        ' order: pool, invert, compute T2, then report with the data array.
        Charting.PoolCovariance(control.NumXs, control.G, control.t2)
        Charting.InvertCovariance(control.NumXs, control.G, control.t2)
        Charting.ComputeT2(control.NumXs, control.G, control.t2, control.T2O)
        Charting.ReportT2(control, data, panel)
    End Sub

    ''' <summary>
    ''' Sets a status code from endValue and formats both values as text, using suffix strings taken
    ''' from StringTable. startValue affects only startText. status is 1 when endValue is empty or
    ''' null or equals Missing, 2 when it is below cutoff, and 3 otherwise. Example: with cutoff 10,
    ''' an endValue of 7 gives 2 and 12 gives 3.
    ''' </summary>
    Public Sub ClassifyCellValues(ByRef startValue As Object, ByRef endValue As Object, ByRef startText As Object, ByRef endText As Object, ByRef cutoff As Double, ByRef status As Integer)
        startText = DBNull.Value
        endText = DBNull.Value
        ' VarType above 1 excludes VariantType.Empty (0) and VariantType.Null (1, DBNull). Those
        ' values keep DBNull text.
        If VarType(startValue) > 1 Then
            startText = ValueFormatter.FormatValue(startValue, StringTable.GetString(894553))
        End If
        If VarType(endValue) > 1 Then
            endText = ValueFormatter.FormatValue(endValue, StringTable.GetString(892355))
            ' endValue is an Object, so these comparisons are late-bound. The Missing test comes
            ' before the cutoff test and takes priority over it.
            If endValue = Missing Then
                status = 1  '  not mature
            ElseIf endValue < cutoff Then
                status = 2  '  no information
            Else
                status = 3
            End If
        Else
            status = 1
        End If
    End Sub

    ''' <summary>
    ''' Same classification as the overload above, but the caller supplies the suffix text used when
    ''' formatting the start and end values.
    ''' </summary>
    Public Sub ClassifyCellValues(ByRef startValue As Object, ByRef endValue As Object, ByRef startText As Object, ByRef endText As Object, ByRef cutoff As Double, ByRef status As Integer, ByVal startSuffix As String, ByVal endSuffix As String)
        ' *        ------------------------------------------------------------
        ' *           Adjusts start and end times to show real numbers
        ' *        ------------------------------------------------------------
        startText = DBNull.Value
        endText = DBNull.Value
        If VarType(startValue) > 1 Then
            startText = ValueFormatter.FormatValue(startValue, startSuffix)
        End If
        If VarType(endValue) > 1 Then
            endText = ValueFormatter.FormatValue(endValue, endSuffix)
            If endValue = Missing Then
                status = 1  '  not mature
            ElseIf endValue < cutoff Then
                status = 2  '  no information
            Else
                status = 3
            End If
        Else
            status = 1
        End If
    End Sub

    ''' <summary>
    ''' Computes a two-sided t confidence interval around Mean from N, SumSquares and Alpha, and
    ''' also fills StdDev, SE and TAlpha.
    ''' </summary>
    Public Sub ComputeMeanLimits(ByRef meanInfo As Boundaries.MeanType)
        ' *        See IBM Scientific Subroutine Package for formula
        ' *        First, set LCL & UCL to MEAN
        meanInfo.LCL = meanInfo.Mean
        meanInfo.UCL = meanInfo.Mean
        If meanInfo.N < 2.0 Then Exit Sub
        Dim variance As Double
        Dim df As Double

        ' A zero sum of squares, as when all values are identical, keeps the zero-width interval
        ' and avoids a zero standard error.
        If meanInfo.SumSquares <= 0.0# Then Exit Sub
        variance = meanInfo.SumSquares / (meanInfo.N - 1.0#)
        meanInfo.StdDev = Math.Sqrt(variance)
        meanInfo.SE = Math.Sqrt(variance / meanInfo.N)
        df = meanInfo.N - 1.0#
        ' Degrees of freedom are capped at 500, so for larger N the t quantile is taken at 500 df.
        If df > 500.0# Then df = 500.0#
        ' The quantile is taken at Alpha/2 and its absolute value is used, so TAlpha is positive
        ' whichever tail TQuantile returns.
        meanInfo.TAlpha = Math.Abs(NormalDistribution.TQuantile(meanInfo.Alpha / 2.0#, df))
        ' Example: N=10, Mean=20, SumSquares=90 give variance 10 and SE 1. With TAlpha 2.262 the
        ' limits are 17.738 and 22.262.
        meanInfo.LCL = meanInfo.Mean - meanInfo.TAlpha * meanInfo.SE
        meanInfo.UCL = meanInfo.Mean + meanInfo.TAlpha * meanInfo.SE
    End Sub

    ''' <summary>
    ''' Bartlett test of equal variances for groupCount groups of unequal size. Values are read from
    ''' values(grp, 1..groupSizes(grp)). The statistic is placed in result.FRatio and referred to a
    ''' chi-square distribution with groupCount-1 degrees of freedom.
    ''' </summary>
    Public Sub RunEqualVarianceTest(ByRef groupCount As Integer, ByRef values(,) As Double, ByRef groupSizes() As Integer, ByRef result As Boundaries.EqualVarianceType)
        ' *        ------------------------------------------------------
        ' *           For E1 (unbalanced)
        ' *           Load mean array
        ' *           -----------------------------------------
        Dim correction As Double
        Dim logPooled As Double
        Dim sizes() As Double
        Dim means() As Double
        Dim deviation As Double
        Dim variance As Double
        Dim groups As Double

        groups = CDbl(groupCount)
        ReDim means(groupCount)
        Dim sums() As Double
        Dim sumSquares() As Double
        Dim reps() As Double
        Dim k As Integer
        Dim grp As Integer
        Dim rep As Integer
        Dim invSum As Double
        Dim pooledVariance As Double
        Dim statistic As Double

        ReDim sums(groupCount)
        ReDim sumSquares(groupCount)
        ReDim reps(groupCount)
        ReDim sizes(groupCount)
        ReDim means(groupCount)
        ReDim sizes(groupCount)
        For k = 0 To groupCount
            sums(k) = 0.0#
            sumSquares(k) = 0.0#
            reps(k) = 0.0#
        Next k
        ' *           ---------------------------------------------------------------
        ' *           For each row, find mean (means) & variance (sumSquares)
        ' *           Get mean and variance
        invSum = 0.0#
        ' sizes(0) and reps(0) build up the total count N. invSum adds 1/(n_i-1) only for groups
        ' with more than one value.
        For grp = 1 To groupCount
            sizes(grp) = CDbl(groupSizes(grp))
            sizes(0) = sizes(0) + sizes(grp)
            ' *           ------------------ Get row sums -----------------------
            For rep = 1 To sizes(grp)
                sums(grp) = sums(grp) + values(grp, rep)
                reps(grp) = reps(grp) + 1.0#
            Next rep
            reps(0) = reps(0) + reps(grp)
            If reps(grp) > 1.0# Then
                invSum = invSum + 1.0# / (reps(grp) - 1.0#)
            End If
        Next grp
        For grp = 1 To groupCount
            If reps(grp) > 0.0# Then
                means(grp) = sums(grp) / reps(grp)
            Else
                means(grp) = 0.0#
            End If
        Next grp
        ' The squared deviations are taken from each group's own mean. Their total in
        ' sumSquares(0) is the pooled within-group sum of squares.
        For grp = 1 To groupCount
            For rep = 1 To sizes(grp)
                deviation = values(grp, rep) - means(grp)
                sumSquares(grp) = sumSquares(grp) + deviation * deviation
            Next rep
            sumSquares(0) = sumSquares(0) + sumSquares(grp)
        Next grp
        ' *           ------------------------------------------------------------;
        ' *           From Bartlett & Kendall (1946)
        ' *           where Ni are the number of reps in the ith treatment
        ' * 
        ' *               sq(t-1)=[1+1/(3(t-1))](sum(1/N(i)))-1/N(0)}
        ' *           for E1
        ' *           from Graybill, p. 187
        ' *           For equal R values for each treatment S--, simplifies to look like
        ' *           an MSE/MSD F ratio design.
        Dim logVariance As Double
        Dim dfGroup As Double
        Dim dfTotal As Double
        Dim logSum As Double

        logSum = 0.0#
        ' Groups with one value, or with zero variance, add nothing to logSum, but they still
        ' count in groups and in the degrees of freedom.
        For grp = 1 To groupCount
            If reps(grp) > 1.0# Then
                variance = sumSquares(grp) / (reps(grp) - 1.0#)
                If variance > 0.0# Then
                    logVariance = Math.Log(variance)
                    dfGroup = reps(grp) - 1.0#
                    logSum = logSum + dfGroup * logVariance
                End If
            End If
        Next grp
        pooledVariance = 0.0#
        logPooled = 0.0#
        ' Pooled degrees of freedom are N minus the number of groups. Below 1, the pooled variance
        ' and its log are both left at 0.
        dfTotal = reps(0) - groups
        If dfTotal >= 1.0# Then
            pooledVariance = sumSquares(0) / dfTotal
            logPooled = Math.Log(pooledVariance)
        Else
            pooledVariance = 0.0#
            logPooled = 0.0#
        End If
        ' *           ---------------------------------------------------
        ' *           Load in Bartlett statistic
        ' * 
        statistic = (reps(0) - groups) * logPooled - logSum
        ' Example: two groups of 4 give invSum 2/3 and N-k = 6, so correction = 1 + (1/3)*(2/3 -
        ' 1/6) = 1.1667.
        correction = 1.0# + 1.0# / (3.0# * (groups - 1.0#)) * (invSum - 1.0# / (reps(0) - groups))
        ' A zero correction would make the division undefined. The else branch then reports a
        ' statistic of 0, p of 1 and Faccept 2.
        If correction <> 0.0# Then
            result.FRatio = statistic / correction
            ' FRatio here holds the corrected chi-square value, not an F ratio, and FProb is its
            ' upper-tail probability. Faccept becomes 3 when that probability is below
            ' result.Alpha and 2 otherwise.
            result.FProb = 1.0# - NormalDistribution.ChiSquareCdf(result.FRatio, groups - 1.0#)
            If result.FProb < result.Alpha Then
                result.Faccept = 3
            Else
                result.Faccept = 2
            End If
        Else
            result.FRatio = 0.0#
            result.FProb = 1.0#
            result.Faccept = 2
        End If
    End Sub

    ''' <summary>
    ''' Clears an EqualVarianceType record before it is reused.
    ''' </summary>
    Public Sub ResetEqualVarianceResult(ByRef result As Boundaries.EqualVarianceType)
        ' *        -----------------------------------------------------
        ' *           INITIALIZES RECORD
        ' *        -----------------------------------------------------
        Dim blank As Boundaries.EqualVarianceType
        ' result takes the default value of its type, so any Alpha the caller had set is lost and
        ' must be set again before a test is run.
        result = blank
    End Sub

    ''' <summary>
    ''' Equal-variance test on absolute deviations from each group mean, W = |Y - group mean|. It
    ''' compares the spread of the group means of W against the within-group spread of W with an F
    ''' ratio. result.Faccept stays 1 on every early exit or when no F can be formed.
    ''' </summary>
    Public Sub TestWeightedVariance(ByRef groupCount As Integer, ByRef values(,) As Double, ByRef groupSizes() As Integer, ByRef result As Boundaries.EqualVarianceType)
        ' *        ------------------------------------------------------
        ' *           For E1 (unbalanced)
        ' *           Load mean array
        ' *           -----------------------------------------
        Dim denominator As Double
        Dim grandMean As Double
        Dim maxSize As Integer
        Dim groupsUsed As Integer
        Dim numerator As Double
        Dim total As Double
        Dim means() As Double

        ReDim means(groupCount)
        ' 1 marks a result with no test. It is only replaced by 2 or 3 when an F ratio is actually
        ' computed.
        result.Faccept = 1
        ' The caller's groupSizes(0) is overwritten with the total number of observations.
        groupSizes(0) = 0
        means(0) = 0.0#
        Dim absDev(,) As Double
        Dim devMeans() As Double
        Dim grp As Integer
        Dim rep As Integer

        For grp = 1 To groupCount
            ' A group larger than ReportSettings.MaxGroupSize ends the test at once, with Faccept
            ' still 1.
            If groupSizes(grp) > ReportSettings.MaxGroupSize Then GoTo Done
            If groupSizes(grp) > 0 Then
                groupSizes(0) = groupSizes(0) + groupSizes(grp)
                means(grp) = 0.0#
                ' *           ---------- Get means -------------------------------------
                For rep = 1 To groupSizes(grp)
                    means(grp) = means(grp) + values(grp, rep)
                Next rep
                ' means(0) adds the raw group sums before they are divided, so after the later
                ' division by N it is the grand mean of all observations.
                means(0) = means(0) + means(grp)
                means(grp) = means(grp) / groupSizes(grp)
            End If
        Next grp
        '   Load in mean of the means of each subgroup, the assumed location param
        If groupCount < 1 Or groupSizes(0) <= 0 Then GoTo Done
        total = CDbl(groupSizes(0))
        means(0) = means(0) / groupSizes(0)
        ' *           dimension absDev for largest n in any group as before
        maxSize = groupSizes(1)
        For grp = 2 To groupCount
            If groupSizes(grp) > maxSize Then maxSize = groupSizes(grp)
        Next grp
        ' There must be more observations than groups, otherwise the method ends with Faccept 1.
        If groupCount >= total Then GoTo Done
        ReDim absDev(groupCount, maxSize)
        ReDim devMeans(groupCount)
        ' *           ----------------------------------------------------------------
        ' *           Get deviations about the group means
        For grp = 1 To groupCount
            For rep = 1 To groupSizes(grp)
                ' Example: a group with values 1, 2 and 6 has mean 3, so its W values are 2, 1 and
                ' 3 and their mean is 2.
                absDev(grp, rep) = Math.Abs(values(grp, rep) - means(grp))
                devMeans(grp) = devMeans(grp) + absDev(grp, rep)
            Next rep
        Next grp
        '   At this point the individual scores have been transformed to
        '   Wij=abs(Yij-Mean(i)) and the mean of the W values are in devMeans()
        '   Get the grand mean of the weights (grandMean), subtract, and sum to get VB
        grandMean = 0.0#
        ' grandMean adds the W sums before each devMeans entry is turned into a group mean, so
        ' after dividing by N it is the mean of all W values.
        For grp = 1 To groupCount
            grandMean = grandMean + devMeans(grp)
            devMeans(grp) = devMeans(grp) / groupSizes(grp)
        Next grp
        ' *           Get the overall mean of the weighted variables
        grandMean = grandMean / total
        ' *           ----------------------------------------------------------------
        numerator = 0.0#
        groupsUsed = 0
        ' *           NDF=N - NC
        total = 0.0#
        For grp = 1 To groupCount
            ' *           ----------------------- X(I)=Wi. - W.. -----------------------
            If groupSizes(grp) > 2 Then
                groupsUsed = groupsUsed + 1
                total = total + groupSizes(grp)
            End If
            ' The between-group sum covers every group, including groups with two or fewer values.
            numerator = numerator + groupSizes(grp) * (devMeans(grp) - grandMean) * (devMeans(grp) - grandMean)
        Next grp
        ' The numerator is divided by groupCount-1, while the F degrees of freedom below use
        ' groupsUsed-1. Example: sizes 3, 4 and 2 give a divisor of 2 but F degrees of freedom of
        ' 1 and 5.
        numerator = numerator / (groupCount - 1)
        ' *           ------------------ Now on to the denominator ----------------------
        ' *           Get A2
        denominator = 0.0#
        For grp = 1 To groupCount
            For rep = 1 To groupSizes(grp)
                denominator = denominator + (absDev(grp, rep) - devMeans(grp)) * (absDev(grp, rep) - devMeans(grp))
            Next rep
        Next grp
        ' When the restricted count does not exceed groupsUsed, the within-group sum of squares of
        ' W is left undivided.
        If total > groupsUsed Then denominator = denominator / (total - groupsUsed)
        ' *           ----------------------------------------------------------------
        If (denominator > 0.0#) And (groupsUsed > 1) Then
            result.FRatio = numerator / denominator
            ' FProb is the upper-tail F probability. Faccept becomes 3 when it is below
            ' result.Alpha and 2 otherwise.
            result.FProb = 1.0# - NormalDistribution.FCdf(result.FRatio, CDbl(groupsUsed - 1), total - groupsUsed)
            If result.FProb < result.Alpha Then
                result.Faccept = 3
            Else
                result.Faccept = 2
            End If
        End If

Done:
    End Sub

    ''' <summary>
    ''' Brown-Forsythe form of TestWeightedVariance. The absolute deviations are taken from the
    ''' per-group centre values that MatrixInversion.MidRankValues returns in medians, not from
    ''' group means. The F ratio, degrees of freedom and Faccept rules are otherwise the same.
    ''' </summary>
    Public Sub TestBrownForsytheVariance(ByRef groupCount As Integer, ByRef values(,) As Double, ByRef groupSizes() As Integer, ByRef result As Boundaries.EqualVarianceType)
        ' *        ----------------------------------------------------------------
        ' *           For E1 (unbalanced) version
        ' *           Calculate the nonparametric Brown-Forsythe Test
        ' *           for equal variance: Uses MD mean
        ' *           Load mean array
        ' *           -----------------------------------------
        Dim denominator As Double
        Dim grandMean As Double
        Dim maxSize As Integer
        Dim groupsUsed As Integer
        Dim numerator As Double
        Dim total As Double
        Dim medians() As Double
        Dim grp As Integer
        Dim rep As Integer

        ' *           ---------------------------------------------
        result.Faccept = 1
        ' All group sizes are checked against ReportSettings.MaxGroupSize before any totals are
        ' formed. Unlike TestWeightedVariance, groupSizes(0) is not written.
        For grp = 1 To groupCount
            If groupSizes(grp) > ReportSettings.MaxGroupSize Then GoTo Done
        Next grp
        If groupCount < 1 Then GoTo Done
        total = CDbl(groupSizes(1))
        maxSize = groupSizes(1)
        For grp = 2 To groupCount
            total = total + groupSizes(grp)
            If groupSizes(grp) > maxSize Then maxSize = groupSizes(grp)
        Next grp
        ' The total is taken over groups 1..groupCount. A total that does not exceed the number of
        ' groups ends the test.
        If groupCount >= total Then GoTo Done
        ' medians is filled here and must hold one entry for each group 1..groupCount before the
        ' deviations below use it.
        MatrixInversion.MidRankValues(groupCount, groupSizes, values, medians)
        '   Load in mean of the means of each subgroup, MD, the assumed location param
        Dim absDev(,) As Double
        Dim devMeans() As Double

        ReDim absDev(groupCount, maxSize)
        ReDim devMeans(groupCount)
        ' *           ----------------------------------------------------------------
        ' *           Get deviations about MD
        ' *           and the means of the weighted values, Wi.
        grandMean = 0.0#
        For grp = 1 To groupCount
            devMeans(grp) = 0.0#
            For rep = 1 To groupSizes(grp)
                ' Example: with a centre value of 2, values 1, 2 and 6 give W values 1, 0 and 4,
                ' whose mean is 5/3.
                absDev(grp, rep) = Math.Abs(values(grp, rep) - medians(grp))
                devMeans(grp) = devMeans(grp) + absDev(grp, rep)
            Next rep
            grandMean = grandMean + devMeans(grp)
            devMeans(grp) = devMeans(grp) / groupSizes(grp)
        Next grp
        ' *           Get the means of the weighted variables
        grandMean = grandMean / total
        ' *           ----------------------------------------------------------------
        numerator = 0.0#
        groupsUsed = 0
        ' *           Get A2
        total = 0.0#
        ' As in TestWeightedVariance, groupsUsed and the restricted total count only groups with
        ' more than two values, while the numerator sums over all groups.
        For grp = 1 To groupCount
            ' *           ----------------------- X(I)=Wi. - W.. -----------------------
            If groupSizes(grp) > 2 Then
                groupsUsed = groupsUsed + 1
                total = total + groupSizes(grp)
            End If
            numerator = numerator + groupSizes(grp) * (devMeans(grp) - grandMean) * (devMeans(grp) - grandMean)
        Next grp
        ' The divisor is groupCount-1 even when some groups are left out of groupsUsed.
        numerator = numerator / (groupCount - 1)
        ' *           ------------------ Now on to the denominator ----------------------
        ' *           Get A2
        denominator = 0.0#
        For grp = 1 To groupCount
            For rep = 1 To groupSizes(grp)
                denominator = denominator + (absDev(grp, rep) - devMeans(grp)) * (absDev(grp, rep) - devMeans(grp))
            Next rep
        Next grp
        If total > groupsUsed Then denominator = denominator / (total - groupsUsed)
        ' *           ----------------------------------------------------------------
        If (denominator > 0.0#) And (groupsUsed > 1) Then
            result.FRatio = numerator / denominator
            result.FProb = 1.0# - NormalDistribution.FCdf(result.FRatio, CDbl(groupsUsed - 1), total - groupsUsed)
            If result.FProb < result.Alpha Then
                result.Faccept = 3
            Else
                result.Faccept = 2
            End If
        End If
Done:
    End Sub

End Module
End Namespace
