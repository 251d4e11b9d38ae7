Namespace Reporting
''' <summary>
''' Group sequential boundaries by error spending: the standardized statistics Z(k) at
''' information fractions t(k) have means drift * sqrt(t(k)) and independent increments; the
''' probabilities of leaving the continuation region at each look are found by numerical
''' integration over a grid, look after look, and each bound is the value whose crossing
''' probability spends the error the spending function allots to that look. Bounds of magnitude
''' 10 stand for no bound (a look that is skipped).
''' </summary>
Partial Module BoundsSolver

    Private Const NoBound As Double = 10
    Private Const GridPoints As Integer = 161

    ''' <summary>
    ''' Reads one boundary's specification from the panel: its spending function (FuncID, with its
    ''' parameter FuncParm from parm1 for the power family, 0, or from parm2 for the gamma family,
    ''' 6), the cumulative percentages of a user-supplied function (7) from custom, the looks it
    ''' skips (marked by a bound of 10) from skipped, whether an overlapping futility bound is kept,
    ''' and the direction of the test (0 lower, 1 upper or two-sided). The records are sized for
    ''' numStages looks.
    ''' </summary>
    Sub SetupBoundary(ByVal variantCode As Integer, ByVal sides As Integer, ByVal kind As Integer, ByVal func As ReportTypes.CellRecord, ByVal parm1 As ReportTypes.CellRecord, ByVal parm2 As ReportTypes.CellRecord, ByVal custom As ReportTypes.CellRecord, ByVal errorRate As ReportTypes.CellRecord, ByVal skipped As ReportTypes.CellRecord, ByVal binding As ReportTypes.CellRecord, ByVal keepOverlapped As ReportTypes.CellRecord, ByVal flags As ReportTypes.CellRecord, ByVal alternativeHypo As Integer, ByVal numStages As Integer, ByRef bound As Boundaries.GSBoundType, ByVal sequence As Integer, ByRef message As String)
        With bound
            .FuncID = CInt(MathHelper.ParseValue(func.ParagraphValues(0)))
            .FuncParm = 0
            If .FuncID = 0 Then .FuncParm = MathHelper.ParseValue(parm1.ParagraphValues(0))
            If .FuncID = 6 Then .FuncParm = MathHelper.ParseValue(parm2.ParagraphValues(0))
            .TestDirection = If(alternativeHypo = 1, 0, 1)
            .KeepOverlapped = CInt(MathHelper.ParseValue(keepOverlapped.ParagraphValues(0)))
            ReDim .HiBndZ(numStages) : ReDim .LoBndZ(numStages) : ReDim .NominalLevel(numStages)
            ReDim .HiSpentCum(numStages) : ReDim .HiSpentInc(numStages) : ReDim .HiSpentPctCum(numStages) : ReDim .HiSpentPctInc(numStages)
            ReDim .LoSpentCum(numStages) : ReDim .LoSpentInc(numStages) : ReDim .LoSpentPctCum(numStages) : ReDim .LoSpentPctInc(numStages)
            ReDim .TotSpentCum(numStages) : ReDim .TotSpentInc(numStages) : ReDim .TotSpentPctCum(numStages) : ReDim .TotSpentPctInc(numStages)
            Dim values() As Double = Nothing
            If .FuncID = 7 Then
                Dim count As Integer = StringSplitter.ParseValues(0, CStr(custom.ParagraphValues(0)), values, 0, 100)
                For k As Integer = 1 To Math.Min(count, numStages)
                    .TotSpentPctCum(k) = values(k)
                Next k
            End If
            .NumSkipped = 0
            Dim skips As Integer = StringSplitter.ParseValues(0, CStr(skipped.ParagraphValues(0)), values, 1, numStages)
            For k As Integer = 1 To skips
                If .HiBndZ(CInt(values(k))) <> NoBound Then .NumSkipped += 1
                .HiBndZ(CInt(values(k))) = NoBound
            Next k
        End With
    End Sub

    ''' <summary>
    ''' The error the bound's spending function has spent by information fraction t, of a total
    ''' error: 0 power family error t^FuncParm, 1 O'Brien-Fleming type, 2 Pocock type, 3 linear,
    ''' 4 error t^1.5, 5 error t^2, 6 Hwang-Shih-DeCani with gamma FuncParm, 7 the user's
    ''' cumulative percentages at look k.
    ''' </summary>
    Private Function Spent(ByRef bound As Boundaries.GSBoundType, ByVal t As Double, ByVal k As Integer, ByVal total As Double) As Double
        If t <= 0 Then Return 0
        If t >= 1 AndAlso bound.FuncID <> 7 Then Return total
        Select Case bound.FuncID
            Case 0 : Return total * t ^ If(bound.FuncParm > 0, bound.FuncParm, 1)
            Case 1 : Return 2 * (1 - NormalDistribution.NormalCdf(NormalDistribution.ComputeNormalQuantile(1 - total / 2) / Math.Sqrt(t)))
            Case 2 : Return total * Math.Log(1 + (Math.E - 1) * t)
            Case 4 : Return total * t ^ 1.5
            Case 5 : Return total * t * t
            Case 6
                If bound.FuncParm = 0 Then Return total * t
                Return total * (1 - Math.Exp(-bound.FuncParm * t)) / (1 - Math.Exp(-bound.FuncParm))
            Case 7 : Return total * Math.Min(Math.Max(bound.TotSpentPctCum(k), 0), 100) / 100
            Case Else : Return total * t
        End Select
    End Function

#Region "Exit probabilities"

    ''' <summary>The density of the continuation region at one look, on a grid of Z values.</summary>
    Private Class Stage
        Public Z() As Double
        Public Weight() As Double
        Public Density() As Double
        Public T As Double
    End Class

    Private Function Phi(ByVal x As Double) As Double
        Return Math.Exp(-x * x / 2) / Math.Sqrt(2 * Math.PI)
    End Function

    ''' <summary>
    ''' The probabilities of crossing above upper and below lower at a look at fraction t, having
    ''' continued through previous (Nothing at the first look); drift is the mean of Z at t = 1.
    ''' </summary>
    Private Sub Crossing(ByVal previous As Stage, ByVal t As Double, ByVal lower As Double, ByVal upper As Double, ByVal drift As Double, ByRef up As Double, ByRef down As Double)
        up = 0 : down = 0
        If previous Is Nothing Then
            Dim mean As Double = drift * Math.Sqrt(t)
            If upper < NoBound Then up = 1 - NormalDistribution.NormalCdf(upper - mean)
            If lower > -NoBound Then down = NormalDistribution.NormalCdf(lower - mean)
            Return
        End If
        Dim dt As Double = t - previous.T
        Dim sd As Double = Math.Sqrt(dt)
        For j As Integer = 0 To previous.Z.Length - 1
            Dim p As Double = previous.Weight(j) * previous.Density(j)
            Dim shift As Double = previous.Z(j) * Math.Sqrt(previous.T) + drift * dt
            If upper < NoBound Then up += p * (1 - NormalDistribution.NormalCdf((upper * Math.Sqrt(t) - shift) / sd))
            If lower > -NoBound Then down += p * NormalDistribution.NormalCdf((lower * Math.Sqrt(t) - shift) / sd)
        Next j
    End Sub

    ''' <summary>The density of Z over the continuation region (lower, upper) at fraction t.</summary>
    Private Function Advance(ByVal previous As Stage, ByVal t As Double, ByVal lower As Double, ByVal upper As Double, ByVal drift As Double) As Stage
        Dim s As New Stage
        Dim mean As Double = drift * Math.Sqrt(t)
        Dim a As Double = Math.Max(lower, mean - 8), b As Double = Math.Min(upper, mean + 8)
        If b < a Then b = a
        ReDim s.Z(GridPoints - 1) : ReDim s.Weight(GridPoints - 1) : ReDim s.Density(GridPoints - 1)
        s.T = t
        Dim h As Double = (b - a) / (GridPoints - 1)
        For i As Integer = 0 To GridPoints - 1
            s.Z(i) = a + i * h
            ' Simpson's weights: 1, 4, 2, 4, ..., 4, 1 times h / 3.
            s.Weight(i) = h / 3 * If(i = 0 OrElse i = GridPoints - 1, 1, If(i Mod 2 = 1, 4, 2))
            If previous Is Nothing Then
                s.Density(i) = Phi(s.Z(i) - mean)
            Else
                Dim dt As Double = t - previous.T
                Dim f As Double = 0
                For j As Integer = 0 To previous.Z.Length - 1
                    f += previous.Weight(j) * previous.Density(j) * Phi((s.Z(i) * Math.Sqrt(t) - previous.Z(j) * Math.Sqrt(previous.T) - drift * dt) / Math.Sqrt(dt))
                Next j
                s.Density(i) = f * Math.Sqrt(t / dt)
            End If
        Next i
        Return s
    End Function

    ''' <summary>
    ''' The probabilities of leaving above upper(k) (up) and below lower(k) (down) at looks 1 to
    ''' n with information fractions t, when the mean of Z at t = 1 is drift.
    ''' </summary>
    Private Sub ExitProbabilities(ByVal n As Integer, ByVal t() As Double, ByVal lower() As Double, ByVal upper() As Double, ByVal drift As Double, ByRef up() As Double, ByRef down() As Double)
        ReDim up(n) : ReDim down(n)
        Dim current As Stage = Nothing
        For k As Integer = 1 To n
            If current IsNot Nothing AndAlso t(k) <= current.T Then Continue For
            Crossing(current, t(k), lower(k), upper(k), drift, up(k), down(k))
            current = Advance(current, t(k), lower(k), upper(k), drift)
        Next k
    End Sub

    ''' <summary>The bound whose crossing probability (upper side, or both sides when two-sided) is target.</summary>
    Private Function SolveBound(ByVal previous As Stage, ByVal t As Double, ByVal target As Double, ByVal twoSided As Boolean) As Double
        If target <= 0 Then Return NoBound
        Dim lo As Double = -NoBound + 0.001, hi As Double = NoBound - 0.001
        Dim up, down As Double
        For iteration As Integer = 1 To 60
            Dim mid As Double = (lo + hi) / 2
            Crossing(previous, t, If(twoSided, -mid, -NoBound), mid, 0, up, down)
            If up + If(twoSided, down, 0) > target Then lo = mid Else hi = mid
        Next iteration
        Return (lo + hi) / 2
    End Function

#End Region

#Region "Solvers"

    ''' <summary>The look's information fractions, 0 before the first look.</summary>
    Private Function Fractions(ByRef look As Boundaries.LookType) As Double()
        Dim t(look.NumStages) As Double
        For k As Integer = 1 To look.NumStages
            If look.InfoPropsAct IsNot Nothing AndAlso k <= UBound(look.InfoPropsAct) Then t(k) = look.InfoPropsAct(k)
            If t(k) <= 0 Then t(k) = CDbl(k) / look.NumStages
        Next k
        Return t
    End Function

    ''' <summary>The drift of delta at the look's maximum information, toward the tested side.</summary>
    Private Function DriftOf(ByRef look As Boundaries.LookType, ByVal delta As Double) As Double
        Dim info As Double = 0
        If look.InfoMaxVal IsNot Nothing AndAlso look.NumStages <= UBound(look.InfoMaxVal) Then info = look.InfoMaxVal(look.NumStages)
        Return If(look.BE.TestDirection = 0, -delta, delta) * Math.Sqrt(Math.Max(info, 0))
    End Function

    ''' <summary>
    ''' Solves the efficacy bound BE of each look by spending TestAlpha (on both sides when the
    ''' look is two-sided, AlternativeHypo 0 or Sides 2), in the frame where the test is an upper
    ''' one: each delta gets the bounds (EffBndUp, and EffBndLow = -EffBndUp when two-sided, -10
    ''' otherwise), their nominal level (AlphaNom), its drift and the power spent by each look;
    ''' BE gets the error spent.
    ''' </summary>
    Sub SolveCritTable(ByRef crit() As Boundaries.LookType, ByVal panel As FENBEFEN.PanelFrm)
        Dim none As Boundaries.LookType = Nothing
        For look As Integer = 0 To UBound(crit)
            SolveLook(crit(look), none, False, Nothing, False, look)
        Next look
    End Sub

    ''' <summary>
    ''' Solves efficacy (crit's BE, spending TestAlpha under no difference) and futility (other's
    ''' BE, spending TestBeta under the design delta) together: the futility bound is EffBndLow
    ''' (Z below it, or |Z| below it when two-sided), none at the first positions(look) looks,
    ''' and it meets the efficacy bound at the last look. The efficacy bound ignores the futility
    ''' bound (it does not bind). Kind 1 pairs efficacy with futility, kind 2 harm with harm
    ''' futility.
    ''' </summary>
    Sub SolveCritPair(ByVal kind As Integer, ByRef crit() As Boundaries.LookType, ByRef other() As Boundaries.LookType, ByRef positions() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        For look As Integer = 0 To UBound(crit)
            SolveLook(crit(look), other(look), True, positions, False, look)
        Next look
    End Sub

    ''' <summary>As SolveCritPair, with the futility bound binding: the efficacy bound spends its error on the paths that continue past both bounds.</summary>
    Sub SolveCritPairBeta(ByVal kind As Integer, ByRef crit() As Boundaries.LookType, ByRef other() As Boundaries.LookType, ByRef positions() As Integer, ByVal panel As FENBEFEN.PanelFrm)
        For look As Integer = 0 To UBound(crit)
            SolveLook(crit(look), other(look), True, positions, True, look)
        Next look
    End Sub

    ''' <summary>The probability of having continued to the next look (1 before the first).</summary>
    Private Function Mass(ByVal previous As Stage) As Double
        If previous Is Nothing Then Return 1
        Dim total As Double = 0
        For j As Integer = 0 To previous.Z.Length - 1
            total += previous.Weight(j) * previous.Density(j)
        Next j
        Return total
    End Function

    ''' <summary>
    ''' The density continuing past a look: between the bounds, or in a two-sided design with a
    ''' futility bound between it and the efficacy bound on either side.
    ''' </summary>
    Private Function Pass(ByVal previous As Stage, ByVal t As Double, ByVal futility As Double, ByVal upper As Double, ByVal drift As Double, ByVal twoSided As Boolean, ByVal stopsAtFutility As Boolean) As Stage
        If Not twoSided Then Return Advance(previous, t, If(stopsAtFutility, futility, -NoBound), upper, drift)
        Dim s As Stage = Advance(previous, t, -upper, upper, drift)
        If stopsAtFutility Then
            For i As Integer = 0 To s.Z.Length - 1
                If Math.Abs(s.Z(i)) < futility Then s.Density(i) = 0
            Next i
        End If
        Return s
    End Function

    ''' <summary>
    ''' The probabilities at a look of stopping for efficacy (beyond upper, on both sides when
    ''' two-sided) and for futility (below futility, or |Z| below it when two-sided).
    ''' </summary>
    Private Sub Stopping(ByVal previous As Stage, ByVal t As Double, ByVal futility As Double, ByVal upper As Double, ByVal drift As Double, ByVal twoSided As Boolean, ByRef efficacy As Double, ByRef futile As Double)
        Dim up, down As Double
        Crossing(previous, t, If(twoSided, -upper, -NoBound), upper, drift, up, down)
        efficacy = up + down
        futile = 0
        If twoSided Then
            If futility <= 0 Then Return
            Dim innerUp, innerDown As Double
            Crossing(previous, t, -futility, futility, drift, innerUp, innerDown)
            futile = Mass(previous) - innerUp - innerDown
        ElseIf futility > -NoBound Then
            Crossing(previous, t, futility, NoBound, drift, up, futile)
        End If
    End Sub

    ''' <summary>
    ''' Solves the bounds of one look (see SolveCritTable and SolveCritPair). The alternative
    ''' paths stop at the futility bound; the nullPaths paths do so only when it binds.
    ''' </summary>
    Private Sub SolveLook(ByRef look As Boundaries.LookType, ByRef other As Boundaries.LookType, ByVal hasFutility As Boolean, ByVal positions() As Integer, ByVal binding As Boolean, ByVal index As Integer)
        Dim n As Integer = look.NumStages
        If n < 1 OrElse look.Del Is Nothing OrElse UBound(look.Del) < 1 Then Exit Sub
        ProgressReporter.DoEvents2()
        Dim twoSided As Boolean = look.AlternativeHypo = 0 OrElse look.Sides = 2
        Dim t() As Double = Fractions(look)
        Dim upper(n), lower(n) As Double
        Dim drift As Double = DriftOf(look, look.Del(1).Delta)
        Dim nullPaths As Stage = Nothing, alternative As Stage = Nothing
        Dim alphaSpent, betaSpent, efficacy, futile As Double
        Dim previousT As Double = 0
        For k As Integer = 1 To n
            lower(k) = If(twoSided AndAlso hasFutility, 0, -NoBound)
            If t(k) <= previousT Then
                upper(k) = NoBound
                Continue For
            End If
            Dim skipped As Boolean = k < n AndAlso look.BE.HiBndZ IsNot Nothing AndAlso k <= UBound(look.BE.HiBndZ) AndAlso look.BE.HiBndZ(k) = NoBound
            upper(k) = If(skipped, NoBound, SolveBound(nullPaths, t(k), Spent(look.BE, t(k), k, look.TestAlpha) - alphaSpent, twoSided))
            If hasFutility Then
                Dim deferred As Boolean = positions IsNot Nothing AndAlso index <= UBound(positions) AndAlso k <= positions(index)
                If k = n Then
                    lower(k) = upper(k)
                ElseIf Not deferred Then
                    lower(k) = SolveFutility(alternative, t(k), Spent(other.BE, t(k), k, look.TestBeta) - betaSpent, drift, twoSided, upper(k))
                End If
            ElseIf twoSided Then
                lower(k) = -upper(k)
            End If
            Stopping(nullPaths, t(k), lower(k), upper(k), 0, twoSided, efficacy, futile)
            alphaSpent += efficacy
            Stopping(alternative, t(k), lower(k), upper(k), drift, twoSided, efficacy, futile)
            betaSpent += futile
            nullPaths = Pass(nullPaths, t(k), lower(k), upper(k), 0, twoSided, binding AndAlso hasFutility)
            alternative = Pass(alternative, t(k), lower(k), upper(k), drift, twoSided, hasFutility)
            previousT = t(k)
            RecordSpending(look.BE, k, twoSided, alphaSpent, look.TestAlpha)
            If hasFutility Then RecordSpending(other.BE, k, False, betaSpent, look.TestBeta, True)
        Next k
        For d As Integer = 1 To UBound(look.Del)
            With look.Del(d)
                ReDim .EffBndUp(n) : ReDim .EffBndLow(n) : ReDim .AlphaNom(n) : ReDim .PowerSpend(n)
                .Drift = DriftOf(look, .Delta)
                Dim paths As Stage = Nothing
                Dim power As Double = 0
                previousT = 0
                For k As Integer = 1 To n
                    .EffBndUp(k) = upper(k)
                    .EffBndLow(k) = lower(k)
                    .AlphaNom(k) = If(upper(k) >= NoBound, 0, If(twoSided, 2, 1) * (1 - NormalDistribution.NormalCdf(upper(k))))
                    If t(k) > previousT Then
                        Stopping(paths, t(k), lower(k), upper(k), .Drift, twoSided, efficacy, futile)
                        power += efficacy
                        paths = Pass(paths, t(k), lower(k), upper(k), .Drift, twoSided, hasFutility)
                        previousT = t(k)
                    End If
                    .PowerSpend(k) = power
                Next k
            End With
        Next d
    End Sub

    ''' <summary>
    ''' The futility bound at fraction t whose stopping probability under drift is target: Z below
    ''' it in a one-sided design, |Z| below it in a two-sided one; never above the efficacy bound.
    ''' </summary>
    Private Function SolveFutility(ByVal previous As Stage, ByVal t As Double, ByVal target As Double, ByVal drift As Double, ByVal twoSided As Boolean, ByVal upper As Double) As Double
        If target <= 0 Then Return If(twoSided, 0, -NoBound)
        Dim lo As Double = If(twoSided, 0, -NoBound + 0.001), hi As Double = Math.Min(upper, NoBound - 0.001)
        Dim efficacy, futile As Double
        For iteration As Integer = 1 To 60
            Dim mid As Double = (lo + hi) / 2
            Stopping(previous, t, mid, NoBound - 0.001, drift, twoSided, efficacy, futile)
            If futile > target Then hi = mid Else lo = mid
        Next iteration
        Return (lo + hi) / 2
    End Function

    ''' <summary>Stores the error spent by look k (cumulative and by look, and in percent of total) on the tested side(s).</summary>
    Private Sub RecordSpending(ByRef bound As Boundaries.GSBoundType, ByVal k As Integer, ByVal twoSided As Boolean, ByVal cumulative As Double, ByVal total As Double, Optional ByVal lowerSide As Boolean = False)
        With bound
            If .TotSpentCum Is Nothing OrElse k > UBound(.TotSpentCum) Then Exit Sub
            Dim pct As Double = If(total > 0, 100 / total, 0)
            .TotSpentCum(k) = cumulative
            .TotSpentInc(k) = cumulative - If(k > 1, .TotSpentCum(k - 1), 0)
            .TotSpentPctCum(k) = .TotSpentCum(k) * pct
            .TotSpentPctInc(k) = .TotSpentInc(k) * pct
            Dim part As Double = If(twoSided, 0.5, 1)
            Dim upperSide As Boolean = twoSided OrElse (Not lowerSide AndAlso .TestDirection = 1) OrElse (lowerSide AndAlso .TestDirection = 0)
            Dim lowerSideToo As Boolean = twoSided OrElse Not upperSide
            If upperSide Then
                .HiSpentCum(k) = part * .TotSpentCum(k) : .HiSpentInc(k) = part * .TotSpentInc(k)
                .HiSpentPctCum(k) = part * .TotSpentPctCum(k) : .HiSpentPctInc(k) = part * .TotSpentPctInc(k)
            End If
            If lowerSideToo Then
                .LoSpentCum(k) = part * .TotSpentCum(k) : .LoSpentInc(k) = part * .TotSpentInc(k)
                .LoSpentPctCum(k) = part * .TotSpentPctCum(k) : .LoSpentPctInc(k) = part * .TotSpentPctInc(k)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The exit probabilities of bounds already found, for looks 1 to n at percentages pctN of
    ''' the information with drift: above(k) above upper(k), below(k) below lower(k), cumulative(k)
    ''' both through look k, and their totals.
    ''' </summary>
    Sub SeqConfidence(ByVal n As Integer, ByVal pctN() As Double, ByVal lower() As Double, ByVal upper() As Double, ByVal drift As Double, ByRef cumulative() As Double, ByRef above() As Double, ByRef below() As Double, ByRef totalAbove As Double, ByRef totalBelow As Double, ByVal panel As FENBEFEN.PanelFrm)
        Dim t(n), lo(n), hi(n) As Double
        For k As Integer = 1 To n
            t(k) = If(pctN IsNot Nothing AndAlso k <= UBound(pctN), pctN(k) / 100, CDbl(k) / n)
            lo(k) = If(lower IsNot Nothing AndAlso k <= UBound(lower), lower(k), -NoBound)
            hi(k) = If(upper IsNot Nothing AndAlso k <= UBound(upper), upper(k), NoBound)
        Next k
        ExitProbabilities(n, t, lo, hi, drift, above, below)
        ReDim cumulative(n)
        totalAbove = 0 : totalBelow = 0
        For k As Integer = 1 To n
            totalAbove += above(k)
            totalBelow += below(k)
            cumulative(k) = totalAbove + totalBelow
        Next k
    End Sub

    Sub ComputeSpending(ByVal n As Integer, ByVal pctN() As Double, ByVal lower() As Double, ByVal upper() As Double, ByVal drift As Double, ByRef cumulative() As Double, ByRef above() As Double, ByRef below() As Double, ByRef totalAbove As Double, ByRef totalBelow As Double, ByVal panel As FENBEFEN.PanelFrm)
        SeqConfidence(n, pctN, lower, upper, drift, cumulative, above, below, totalAbove, totalBelow, panel)
    End Sub

    ''' <summary>
    ''' The confidence limits of the drift after stopping at look n with statistic z (stage-wise
    ''' ordering): bounds(1) and bounds(2) are the drifts under which leaving earlier, or at look n
    ''' above z, has probability level / 2 and 1 - level / 2; found by bisection to tolerance.
    ''' </summary>
    Sub FindBounds(ByVal level As Double, ByVal z As Double, ByVal n As Integer, ByVal info() As Double, ByVal lower() As Double, ByVal upper() As Double, ByVal tolerance As Double, ByRef bounds() As Double, ByVal maxIterations As Integer, ByVal panel As FENBEFEN.PanelFrm)
        ReDim bounds(2)
        Dim hi(n) As Double
        For k As Integer = 1 To n
            hi(k) = If(k = n, z, upper(k))
        Next k
        For side As Integer = 1 To 2
            Dim target As Double = If(side = 1, level / 2, 1 - level / 2)
            Dim a As Double = z - 10, b As Double = z + 10
            For iteration As Integer = 1 To maxIterations
                Dim mid As Double = (a + b) / 2
                Dim above() As Double = Nothing, below() As Double = Nothing
                ExitProbabilities(n, info, lower, hi, mid, above, below)
                If above.Sum() > target Then b = mid Else a = mid
                If b - a < tolerance Then Exit For
            Next iteration
            bounds(side) = (a + b) / 2
        Next side
    End Sub

#End Region

End Module
End Namespace
