' Computes a two-sample comparison of means and writes bootstrap detail tables to a report.
' ComputeTTest2TwoMeans fills Zdata in a fixed order: the pooled-variance t test (Equal), the
' known-sigma z test (Z), the unequal-variance Welch t test (Unequal), and finally a
' variance-ratio F test that sets Faccept. Each stage runs only when its own sample-size and
' spread guards pass. HypoValue in each sub-record and Equal.Alpha are read here but never
' written, so the caller must set them first. Both table writers emit a formatted header cell,
' then one row per statistic or bootstrap level, through ReportPrinter.
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.Runtime.InteropServices
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType

Namespace Reporting
Partial Module HypothesisTests


    ''' <summary>
    ''' The early exits leave every later field of Zdata with whatever it held before. Sums of
    ''' squares are deviations from each sample mean, as the variance formulas below assume.
    ''' </summary>
    Public Sub ComputeTTest2TwoMeans(ByRef First As Boundaries.MeanType, ByRef Second As Boundaries.MeanType, ByRef Zdata As Boundaries.Ttest2TwoMeansType, ByRef TestType As Integer, ByRef Alpha As Double, ByRef FirstSigma As Double, ByRef SecondSigma As Double)

        Dim df As Double
        Dim dF1 As Double
        Dim Num1 As Double
        Dim Num2 As Double
        Dim FNum As Double
        ' FNum and FDen hold the F test's numerator and denominator degrees of freedom, matched to
        ' whichever sample has the larger standard deviation.
        Dim FDen As Double

        ' Faccept stays 1 whenever the F test is not reached: an empty sample, pooled df below 1,
        ' or either N of 1 or less.
        Zdata.Faccept = 1
        If First.N < 1.0 Or Second.N < 1.0 Then
            Exit Sub
        End If

        ' Each sample's own limits are filled before comparison, and the F test later reads
        ' First.StdDev and Second.StdDev.
        ComputeMeanLimits(First)
        ComputeMeanLimits(Second)

        Zdata.Equal.Diff = First.Mean - Second.Mean
        ' The Welch test reuses the same mean difference. The z block stores its own copy.
        Zdata.Unequal.Diff = Zdata.Equal.Diff
        ' With n1=n2=1, df is 0 and the exit below skips the z, Welch and F sections as well.
        Zdata.Equal.df = First.N + Second.N - 2.0
        If Zdata.Equal.df < 1.0 Then
            Exit Sub
        End If

        ' Pooled variance. For n1=5, n2=7, SS1=40 and SS2=60, df=10, variance=10 and StdDev≈3.162.
        ' Abs absorbs tiny negative sums from rounding.
        df = Math.Abs((First.SumSquares + Second.SumSquares) / Zdata.Equal.df)
        Zdata.Equal.StdDev = Math.Sqrt(df)
        ' Scales to the variance of the difference: 10*(1/5+1/7)≈3.429, so SE≈1.852, and a Diff of
        ' 3 against HypoValue 0 gives t≈1.62.
        df = df * ((1 / (First.N) + (1 / Second.N)))

        Zdata.Equal.SE = Math.Sqrt(df)
        ' SE is 0 when both samples have no spread. The t value, probabilities, limits and power
        ' then keep their old values.
        If Zdata.Equal.SE > 0.0 Then
            Zdata.Equal.TValue = (Zdata.Equal.Diff - Zdata.Equal.HypoValue) / Zdata.Equal.SE
            ' Two-sided probability: twice the lower tail at -|t|, so the sign of t does not
            ' matter.
            Zdata.Equal.TprobBoth = NormalDistribution.Tdist(-Math.Abs(Zdata.Equal.TValue), Zdata.Equal.df) * 2.0
            Zdata.Equal.TprobLower = NormalDistribution.Tdist(Zdata.Equal.TValue, Zdata.Equal.df)
            Zdata.Equal.TprobUpper = 1.0 - Zdata.Equal.TprobLower

            ' TestType 0 splits alpha between both tails. Any other value uses the whole alpha in
            ' one tail. Both branches still produce limits symmetric about Diff.
            Select Case TestType
                Case 0
                    Zdata.Equal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha / 2.0, Zdata.Equal.df))
                    Zdata.Equal.UCL = Zdata.Equal.Diff + (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)
                    Zdata.Equal.LCL = Zdata.Equal.Diff - (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)

                Case 1
                    Zdata.Equal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha, Zdata.Equal.df))
                    Zdata.Equal.UCL = Zdata.Equal.Diff + (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)
                    Zdata.Equal.LCL = Zdata.Equal.Diff - (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)

                Case Else
                    Zdata.Equal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha, Zdata.Equal.df))
                    Zdata.Equal.UCL = Zdata.Equal.Diff + (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)
                    Zdata.Equal.LCL = Zdata.Equal.Diff - (Zdata.Equal.TAlpha) * (Zdata.Equal.SE)

            End Select
            ' Power is always tabulated at the fixed levels 0.05 and 0.01, independent of Alpha.
            ' Codes 0, 1 and 2 fill Both, Lower and Upper.
            Zdata.Equal.Power05.Both = NormalDistribution.TprobPowerTableTwoMean(0, Zdata.Equal.TValue, Zdata.Equal.df, 0.05)
            Zdata.Equal.Power05.Lower = NormalDistribution.TprobPowerTableTwoMean(1, Zdata.Equal.TValue, Zdata.Equal.df, 0.05)
            Zdata.Equal.Power05.Upper = NormalDistribution.TprobPowerTableTwoMean(2, Zdata.Equal.TValue, Zdata.Equal.df, 0.05)

            Zdata.Equal.Power01.Both = NormalDistribution.TprobPowerTableTwoMean(0, Zdata.Equal.TValue, Zdata.Equal.df, 0.01)
            Zdata.Equal.Power01.Lower = NormalDistribution.TprobPowerTableTwoMean(1, Zdata.Equal.TValue, Zdata.Equal.df, 0.01)
            Zdata.Equal.Power01.Upper = NormalDistribution.TprobPowerTableTwoMean(2, Zdata.Equal.TValue, Zdata.Equal.df, 0.01)

        End If

        ' The z test runs only when positive population sigmas are supplied. VB's And evaluates
        ' all four conditions.
        If First.N > 1.0 And Second.N > 1.0 And FirstSigma > 0.0 And SecondSigma > 0.0 Then
            'Calculate Z statistic
            Zdata.Z.Diff = First.Mean - Second.Mean
            ' Variance of the difference from known sigmas: sigma1²/n1 + sigma2²/n2.
            df = (FirstSigma * FirstSigma) / (First.N) + (SecondSigma * SecondSigma) / (Second.N)
            Zdata.Z.SE = Math.Sqrt(df)
            If Zdata.Z.SE > 0.0 Then
                Zdata.Z.TValue = (Zdata.Z.Diff - Zdata.Z.HypoValue) / Zdata.Z.SE
                ' Normal probabilities replace the t distribution because the sigmas are treated
                ' as known.
                Zdata.Z.TprobBoth = NormalDistribution.NormalCdf(-Math.Abs(Zdata.Z.TValue)) * 2.0
                Zdata.Z.TprobLower = NormalDistribution.NormalCdf(Zdata.Z.TValue)
                Zdata.Z.TprobUpper = 1.0 - Zdata.Z.TprobLower
                Select Case TestType
                    Case 0
                        ' Same tail rule as the pooled test, using the normal quantile.
                        Zdata.Z.TAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(Alpha / 2.0))
                        Zdata.Z.UCL = Zdata.Z.Diff + (Zdata.Z.TAlpha) * (Zdata.Z.SE)
                        Zdata.Z.LCL = Zdata.Z.Diff - (Zdata.Z.TAlpha) * (Zdata.Z.SE)

                    Case 1
                        Zdata.Z.TAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(Alpha))
                        Zdata.Z.UCL = Zdata.Z.Diff + (Zdata.Z.TAlpha) * (Zdata.Z.SE)
                        Zdata.Z.LCL = Zdata.Z.Diff - (Zdata.Z.TAlpha) * (Zdata.Z.SE)

                    Case Else
                        Zdata.Z.TAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(Alpha))
                        Zdata.Z.UCL = Zdata.Z.Diff + (Zdata.Z.TAlpha) * (Zdata.Z.SE)
                        Zdata.Z.LCL = Zdata.Z.Diff - (Zdata.Z.TAlpha) * (Zdata.Z.SE)

                End Select
            End If
        End If


        ' The Welch section divides by N-1, so each sample needs at least two values.
        If First.N > 1.0 And Second.N > 1.0 Then
            'Calculate Unequal Variance Statistic
            Num1 = (First.SumSquares / (First.N * (First.N - 1.0)))
            ' SS/(n*(n-1)) equals sample variance over n. With the example above, Num1=10/5=2 and
            ' Num2=10/7≈1.429.
            Num2 = (Second.SumSquares / (Second.N * (Second.N - 1.0)))
            df = Num1 + Num2
            ' This StdDev is the root of the summed sample variances, not a pooled value.
            Zdata.Unequal.StdDev = Math.Sqrt(Math.Abs(First.SumSquares / (First.N - 1.0) + _
                                                      Second.SumSquares / (Second.N - 1.0)))
            Zdata.Unequal.SE = Math.Sqrt(df)
            dF1 = Num1 + Num2
            Num1 = Num1 * Num1 / (First.N - 1.0)
            Num2 = Num2 * Num2 / (Second.N - 1.0)
            ' If either sample has zero spread, this guard fails and the whole Unequal record, df
            ' included, keeps its prior values.
            If Num1 + Num2 > 0.0 And Zdata.Unequal.SE > 0.0 Then
                Zdata.Unequal.df = (dF1 * dF1) / (Num1 + Num2)
                Zdata.Unequal.TValue = (Zdata.Unequal.Diff - Zdata.Unequal.HypoValue) / Zdata.Unequal.SE
                Zdata.Unequal.TprobBoth = NormalDistribution.Tdist(-Math.Abs(Zdata.Unequal.TValue), Zdata.Unequal.df) * 2.0
                Zdata.Unequal.TprobLower = NormalDistribution.Tdist(Zdata.Unequal.TValue, Zdata.Unequal.df)
                Zdata.Unequal.TprobUpper = 1.0 - Zdata.Unequal.TprobLower

                Select Case TestType
                    Case 0
                        Zdata.Unequal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha / 2.0, Zdata.Unequal.df))
                        Zdata.Unequal.UCL = Zdata.Unequal.Diff + (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)
                        Zdata.Unequal.LCL = Zdata.Unequal.Diff - (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)

                    Case 1
                        Zdata.Unequal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha, Zdata.Unequal.df))
                        Zdata.Unequal.UCL = Zdata.Unequal.Diff + (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)
                        Zdata.Unequal.LCL = Zdata.Unequal.Diff - (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)

                    Case Else
                        Zdata.Unequal.TAlpha = Math.Abs(NormalDistribution.InvTDist(Alpha, Zdata.Unequal.df))
                        Zdata.Unequal.UCL = Zdata.Unequal.Diff + (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)
                        Zdata.Unequal.LCL = Zdata.Unequal.Diff - (Zdata.Unequal.TAlpha) * (Zdata.Unequal.SE)
                End Select

                Zdata.Unequal.Power05.Both = NormalDistribution.TprobPowerTableTwoMean(0, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.05)
                Zdata.Unequal.Power05.Lower = NormalDistribution.TprobPowerTableTwoMean(1, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.05)
                Zdata.Unequal.Power05.Upper = NormalDistribution.TprobPowerTableTwoMean(2, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.05)


                Zdata.Unequal.Power01.Both = NormalDistribution.TprobPowerTableTwoMean(0, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.01)
                Zdata.Unequal.Power01.Lower = NormalDistribution.TprobPowerTableTwoMean(1, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.01)
                Zdata.Unequal.Power01.Upper = NormalDistribution.TprobPowerTableTwoMean(2, Zdata.Unequal.TValue, Zdata.Unequal.df, 0.01)


            End If
        End If
        ' F test for equal variances.
        If First.N > 1.0 And Second.N > 1.0 Then
            If First.StdDev > 0.0 And Second.StdDev > 0.0 Then
                ' The larger standard deviation always goes on top, so the ratio is at least 1 and
                ' FNum follows that sample.
                If First.StdDev < Second.StdDev Then
                    Zdata.FRatio = Second.StdDev / First.StdDev
                    FNum = Second.N - 1.0
                    FDen = First.N - 1.0
                Else
                    Zdata.FRatio = First.StdDev / Second.StdDev
                    FNum = First.N - 1.0
                    FDen = Second.N - 1.0
                End If
            ElseIf First.StdDev = 0.0 And Second.StdDev > 0.0 Then
                Zdata.FRatio = 0.0
            Else
                Zdata.FRatio = 99999.0
            End If

            ' Squaring turns the SD ratio into a variance ratio. SDs of 3 and 2 give 1.5, then
            ' 2.25.
            Zdata.FRatio = Zdata.FRatio * Zdata.FRatio
            Zdata.FProb = 2.0 - (2.0 * NormalDistribution.FDist(Zdata.FRatio, FNum, FDen))
            ' The cap keeps FProb within a probability range when FDist returns less than 0.5.
            If Zdata.FProb > 1.0 Then
                Zdata.FProb = 1.0
            End If

            ' The comparison uses Zdata.Equal.Alpha, not the Alpha argument. A 3 marks unequal
            ' variances and a 2 marks variances accepted as equal.
            If Zdata.FProb < Zdata.Equal.Alpha Then
                Zdata.Faccept = 3
            Else
                Zdata.Faccept = 2
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a bootstrap summary. The first five rows carry point statistics, and rows 1 through
    ''' BootNum carry one confidence level with its lower and upper limits. Boot, LCL and UCL are
    ''' read from index 1.
    ''' </summary>
    Sub WriteDetailTable(ByRef RowHead As String, ByRef ColHead As String, ByRef Units As String, ByRef BootData As PoissonModels.BootDetailType, ByRef BootNum As Integer, ByRef Boot() As Double, ByRef rows As Integer, ByRef whichone As ReportTypes.HeType)

        Dim j, MaxNum As Integer
        Dim dummy As Double
        Dim temp() As Object


        ' The header cell is written with formatting (1,1), which is then reset to (0,0) for the
        ' body rows.
        ReportPrinter.ApplyFormatting(whichone, 1, 1)
        ReportPrinter.WriteCells(RowHead, 0, whichone)
        ReportPrinter.ApplyFormatting(whichone, 0, 0)


        ' At least five rows are always written, so every point statistic appears even when
        ' BootNum is smaller.
        If BootNum > 5 Then
            MaxNum = BootNum
        Else
            MaxNum = 5
        End If

        For j = 1 To MaxNum
            ' Reallocating each pass clears all cells to Nothing. Label columns stay empty past
            ' row 5, and level columns stay empty past BootNum.
            ReDim temp(5)

            Select Case j
                Case 1
                    temp(1) = ": Value"
                    temp(2) = ValueFormatter.FormatValue(BootData.Value, ColHead)

                Case 2
                    temp(1) = ": Mean"
                    temp(2) = ValueFormatter.FormatValue(BootData.Mean, ColHead)

                Case 3
                    temp(1) = "Bias"
                    ' Missing is a sentinel. If either input is Missing, the result is passed on
                    ' as Missing instead of subtracting it.
                    If BootData.Value <> Missing And BootData.Mean <> Missing Then
                        dummy = BootData.Mean - BootData.Value
                    Else
                        dummy = Missing
                    End If
                    temp(2) = ValueFormatter.FormatValue(dummy, ColHead)

                Case 4
                    If BootData.Value <> Missing And BootData.Mean <> Missing Then
                        ' Equals 2*Value - Mean. A Value of 10 with a Mean of 10.4 gives a bias of
                        ' 0.4 and a corrected value of 9.6.
                        dummy = BootData.Value - (BootData.Mean - BootData.Value)
                    Else
                        dummy = Missing
                    End If
                    temp(1) = "Bias Corrected Value"
                    temp(2) = ValueFormatter.FormatValue(dummy, ColHead)

                Case 5
                    temp(1) = "Bootstrap Std. Err."
                    temp(2) = ValueFormatter.FormatValue(BootData.S, ColHead)

            End Select

            If j <= BootNum Then
                ' The level label is the Boot entry formatted with Units, prefixed by "UCL (".
                temp(3) = "UCL (" & ValueFormatter.FormatValue(Boot(j), Units)
                temp(4) = ValueFormatter.FormatValue(BootData.LCL(j), ColHead)
                temp(5) = ValueFormatter.FormatValue(BootData.UCL(j), ColHead)
            End If

            ' Column 1 goes at position 0. The other four cells go at the caller's rows value.
            ReportPrinter.WriteRow(temp(1), 0, temp(2), rows, temp(3), rows, temp(4), rows, temp(5), rows, whichone)

        Next j

    End Sub


    ''' <summary>
    ''' Follows WriteDetailTable step for step, with the same row layout, Missing handling and
    ''' minimum of five rows.
    ''' </summary>
    Sub WriteDetailTableAlternate(ByRef RowHead As String, ByRef ColHead As String, ByRef Units As String, ByRef BootData As PoissonModels.BootDetailType, ByRef BootNum As Integer, ByRef Boot() As Double, ByRef rows As Integer, ByRef whichone As ReportTypes.HeType)

        Dim j, MaxNum As Integer
        Dim dummy As Double
        Dim temp() As Object
        ReportPrinter.ApplyFormatting(whichone, 1, 1)
        ReportPrinter.WriteCells(RowHead, 0, whichone)

        ReportPrinter.ApplyFormatting(whichone, 0, 0)

        ' Row count is max(BootNum, 5).
        If BootNum > 5 Then
            MaxNum = BootNum
        Else
            MaxNum = 5
        End If

        For j = 1 To MaxNum
            ReDim temp(5)

            Select Case j
                Case 1
                    temp(1) = ": Value"
                    temp(2) = ValueFormatter.FormatValue(BootData.Value, ColHead)

                Case 2
                    temp(1) = ": Mean"
                    temp(2) = ValueFormatter.FormatValue(BootData.Mean, ColHead)

                Case 3
                    temp(1) = "Bias"
                    If BootData.Value <> Missing And BootData.Mean <> Missing Then
                        dummy = BootData.Mean - BootData.Value
                    Else
                        dummy = Missing
                    End If
                    temp(2) = ValueFormatter.FormatValue(dummy, ColHead)


                Case 4
                    ' Bias-corrected value, 2*Value - Mean, or Missing if either input is Missing.
                    If BootData.Value <> Missing And BootData.Mean <> Missing Then
                        dummy = BootData.Value - (BootData.Mean - BootData.Value)
                    Else
                        dummy = Missing
                    End If
                    temp(1) = "Bias Corrected Value"
                    temp(2) = ValueFormatter.FormatValue(dummy, ColHead)

                Case 5
                    temp(1) = "Bootstrap Std. Err."
                    temp(2) = ValueFormatter.FormatValue(BootData.S, ColHead)

            End Select

            ' Level columns are filled only for j up to BootNum, using the same 1-based indexing.
            If j <= BootNum Then
                temp(3) = "UCL (" & ValueFormatter.FormatValue(Boot(j), Units)
                temp(4) = ValueFormatter.FormatValue(BootData.LCL(j), ColHead)
                temp(5) = ValueFormatter.FormatValue(BootData.UCL(j), ColHead)
            End If


            ' Cells left empty by the ReDim are passed through as Nothing.
            ReportPrinter.WriteRow(temp(1), 0, temp(2), rows, temp(3), rows, temp(4), rows, temp(5), rows, whichone)


        Next j

    End Sub

End Module
End Namespace
