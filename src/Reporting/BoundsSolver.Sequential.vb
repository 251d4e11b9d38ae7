Namespace Reporting
''' <summary>
''' The group sequential engine of the two-means designs. Z at a look with information fraction t
''' has mean theta * sqrt(t) (theta the drift, 0 under the null hypothesis); the probabilities of
''' crossing the bounds come from the recursive numerical integration of Armitage, McPherson and
''' Rowe on the grid of Jennison and Turnbull. A bound of magnitude 10 or more is no bound (the
''' callers show it as missing). The solver gives the bounds in the efficacy direction: EffBndUp
''' is the efficacy bound, EffBndLow the futility bound, the mirrored efficacy bound of a two-sided
''' design, or -10; the callers turn them for a lower-sided test. Only a one-sided design without
''' futility solved on one side (Sides 1) gets its lower bound in place.
''' The codes of a bound (FuncID): 0 the Wang-Tsiatis boundary c * t^(FuncParm - 1/2), 1 the
''' O'Brien-Fleming boundary c / sqrt(t), 2 the Pocock boundary c (c found for the whole error
''' rate), 3 O'Brien-Fleming type spending 2 - 2 * Phi(z(1 - a/2) / sqrt(t)), 4 Pocock type
''' spending a * ln(1 + (e - 1) * t), 5 linear spending a * t, 6 the power family a * t^FuncParm,
''' 7 the cumulative spending entered look by look. A spending function spends the error rate over
''' the sides (a = rate / 2 on each side of a two-sided design or of a design solved with Sides 2),
''' an entered spending is each side's own. Futility bounds spend beta under the design's drift
''' (the first delta), with the efficacy bounds solved under the null hypothesis as if there were
''' no futility bound (non-binding).
''' In a bound's specification HiBndZ(k) = 10 marks a look without that bound, another value other
''' than 0 a bound entered for look k, and HiSpentCum(1 to K) holds an entered spending (code 7).
''' </summary>
Partial Module BoundsSolver

    Private Const NoBound As Double = 10.0#
    ''' <summary>r of the Jennison and Turnbull grid (6r - 1 points before the midpoints).</summary>
    Private Const GridSize As Integer = 16

    ''' <summary>
    ''' Where the trial can be after a look it went on at: points over the region where it goes on,
    ''' each with its probability mass (density times the Simpson weight), at information fraction T.
    ''' </summary>
    Private Structure Walk
        Dim T As Double
        Dim Z() As Double
        Dim M() As Double
    End Structure

    Private Function PointWalk(ByVal t As Double, ByVal z As Double) As Walk
        Dim w As Walk
        w.T = t
        w.Z = New Double() {z}
        w.M = New Double() {1.0#}
        Return w
    End Function

    ''' <summary>P(the trial reaches information t from w and Z there is above c), drift theta.</summary>
    Private Function Above(ByRef w As Walk, ByVal t As Double, ByVal theta As Double, ByVal c As Double) As Double
        If c >= NoBound Then Return 0
        Dim d As Double = t - w.T, sd As Double = Math.Sqrt(t - w.T), st As Double = Math.Sqrt(t), root As Double = Math.Sqrt(w.T)
        Dim p As Double = 0
        For i As Integer = 0 To w.Z.Length - 1
            p += w.M(i) * NormalDistribution.NormalCdf((w.Z(i) * root + theta * d - c * st) / sd)
        Next
        Return p
    End Function

    ''' <summary>P(the trial reaches information t from w and Z there is below c), drift theta.</summary>
    Private Function Below(ByRef w As Walk, ByVal t As Double, ByVal theta As Double, ByVal c As Double) As Double
        If c <= -NoBound Then Return 0
        Dim d As Double = t - w.T, sd As Double = Math.Sqrt(t - w.T), st As Double = Math.Sqrt(t), root As Double = Math.Sqrt(w.T)
        Dim p As Double = 0
        For i As Integer = 0 To w.Z.Length - 1
            p += w.M(i) * NormalDistribution.NormalCdf((c * st - w.Z(i) * root - theta * d) / sd)
        Next
        Return p
    End Function

    ''' <summary>
    ''' The walk on to information t, where the trial goes on over region (pairs of ends, lowest
    ''' first; an end of magnitude 10 is open).
    ''' </summary>
    Private Function Advance(ByRef w As Walk, ByVal t As Double, ByVal theta As Double, ByVal region() As Double) As Walk
        Dim d As Double = t - w.T, st As Double = Math.Sqrt(t), root As Double = Math.Sqrt(w.T), sd As Double = Math.Sqrt(t - w.T)
        Dim mass As Double = 0, mean As Double = 0, square As Double = 0
        For i As Integer = 0 To w.Z.Length - 1
            Dim mu As Double = (w.Z(i) * root + theta * d) / st
            mass += w.M(i) : mean += w.M(i) * mu : square += w.M(i) * mu * mu
        Next
        Dim result As Walk
        result.T = t
        Dim zs As New List(Of Double), ws As New List(Of Double)
        If mass > 0 Then
            mean /= mass
            Dim spread As Double = Math.Sqrt(Math.Max(0, square / mass - mean * mean) + d / t)
            Dim n As Integer = 6 * GridSize - 1
            Dim points(n - 1) As Double
            For i As Integer = 1 To n
                Dim c As Double
                If i < GridSize Then
                    c = -3 - 4 * Math.Log(GridSize / i)
                ElseIf i <= 5 * GridSize Then
                    c = -3 + 3 * (i - GridSize) / (2 * GridSize)
                Else
                    c = 3 + 4 * Math.Log(GridSize / (6 * GridSize - i))
                End If
                points(i - 1) = mean + spread * c
            Next
            For j As Integer = 0 To region.Length - 2 Step 2
                Dim lo As Double = If(region(j) <= -NoBound, points(0), Math.Max(region(j), points(0)))
                Dim hi As Double = If(region(j + 1) >= NoBound, points(n - 1), Math.Min(region(j + 1), points(n - 1)))
                If hi <= lo Then Continue For
                Dim xs As New List(Of Double) From {lo}
                For Each p As Double In points
                    If p > lo AndAlso p < hi Then xs.Add(p)
                Next
                xs.Add(hi)
                For m As Integer = 0 To xs.Count - 2
                    Dim h As Double = xs(m + 1) - xs(m)
                    If m = 0 Then
                        zs.Add(xs(m)) : ws.Add(h / 6)
                    Else
                        ws(ws.Count - 1) += h / 6
                    End If
                    zs.Add((xs(m) + xs(m + 1)) / 2) : ws.Add(4 * h / 6)
                    zs.Add(xs(m + 1)) : ws.Add(h / 6)
                Next
            Next
        End If
        result.Z = zs.ToArray()
        ReDim result.M(zs.Count - 1)
        Dim scale As Double = Math.Sqrt(t / d) / Math.Sqrt(2 * Math.PI)
        For k As Integer = 0 To zs.Count - 1
            Dim f As Double = 0
            For i As Integer = 0 To w.Z.Length - 1
                Dim x As Double = (zs(k) * st - w.Z(i) * root - theta * d) / sd
                f += w.M(i) * Math.Exp(-x * x / 2)
            Next
            result.M(k) = ws(k) * scale * f
        Next
        Return result
    End Function

    ''' <summary>The region where the trial goes on between a lower bound lo and an upper bound hi.</summary>
    Private Function Between(ByVal lo As Double, ByVal hi As Double, ByVal symmetric As Boolean) As Double()
        If symmetric Then
            ' Efficacy at |Z| >= hi; a futility bound lo above 0 stops the trial for |Z| < lo too.
            If lo > 0 AndAlso lo < hi Then Return New Double() {-hi, -lo, lo, hi}
            Return New Double() {-hi, hi}
        End If
        Return New Double() {lo, hi}
    End Function

    ''' <summary>x in [lo, hi] where the monotone f(x) meets target, by bisection to tolerance.</summary>
    Private Function Bisect(ByVal f As Func(Of Double, Double), ByVal target As Double, ByVal lo As Double, ByVal hi As Double, ByVal rising As Boolean, ByVal tolerance As Double, ByVal maxIter As Integer) As Double
        For i As Integer = 1 To maxIter
            Dim mid As Double = (lo + hi) / 2
            If (f(mid) < target) = rising Then lo = mid Else hi = mid
            If hi - lo < tolerance Then Exit For
        Next
        Return (lo + hi) / 2
    End Function

    ''' <summary>
    ''' Information fractions of looks 1 to K, rising; an entry that is missing or does not rise
    ''' is put 1/K above the one before.
    ''' </summary>
    Private Function Fractions(ByVal info() As Double, ByVal K As Integer, ByVal scale As Double) As Double()
        Dim t(K) As Double
        For i As Integer = 1 To K
            Dim v As Double = 0
            If info IsNot Nothing AndAlso i <= UBound(info) Then v = info(i) / scale
            If Double.IsNaN(v) OrElse v <= t(i - 1) Then v = t(i - 1) + 1.0# / K
            t(i) = v
        Next
        Return t
    End Function

    ''' <summary>A bound's mark at look i (see the module summary); 0 when there is none.</summary>
    Private Function MarkAt(ByRef spec As Boundaries.GSBoundType, ByVal i As Integer) As Double
        If spec.HiBndZ Is Nothing OrElse i > UBound(spec.HiBndZ) Then Return 0
        Return spec.HiBndZ(i)
    End Function

    ''' <summary>Cumulative spending on one side by look i at fraction t (side is that side's total).</summary>
    Private Function Spend(ByRef spec As Boundaries.GSBoundType, ByVal entered() As Double, ByVal side As Double, ByVal t As Double, ByVal i As Integer) As Double
        t = Math.Min(Math.Max(t, 0), 1)
        Select Case spec.FuncID
            Case 3
                Return 2 * (1 - NormalDistribution.NormalCdf(NormalDistribution.ComputeNormalQuantile(1 - side / 2) / Math.Sqrt(t)))
            Case 4
                Return side * Math.Log(1 + (Math.E - 1) * t)
            Case 6
                Return side * Math.Pow(t, If(spec.FuncParm > 0, spec.FuncParm, 1))
            Case 7
                Return If(entered IsNot Nothing AndAlso i <= UBound(entered), entered(i), side)
            Case Else
                Return side * t
        End Select
    End Function

    ''' <summary>Exponent of a boundary shape (codes 0, 1, 2); -1 for a spending function.</summary>
    Private Function ShapeExponent(ByRef spec As Boundaries.GSBoundType) As Double
        Select Case spec.FuncID
            Case 0 : Return spec.FuncParm - 0.5
            Case 1 : Return -0.5
            Case 2 : Return 0
        End Select
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Efficacy bounds under the null hypothesis, spending side on each side; spent(i) is what one
    ''' side spends at look i.
    ''' </summary>
    Private Function EfficacyBounds(ByVal spec As Boundaries.GSBoundType, ByVal entered() As Double, ByVal t() As Double, ByVal K As Integer, ByVal side As Double, ByVal symmetric As Boolean, ByVal lastOnly As Boolean, ByRef spent() As Double) As Double()
        Dim b(K) As Double, exits(K) As Double
        spent = exits
        Dim total As Double = If(spec.FuncID = 7, Spend(spec, entered, side, 1, K), side)
        Dim shape As Double = ShapeExponent(spec)
        If Not Double.IsNaN(shape) AndAlso Not lastOnly Then
            Dim run As Func(Of Double, Double) =
                Function(c As Double) As Double
                    Dim w As Walk = PointWalk(0, 0), sum As Double = 0
                    For i As Integer = 1 To K
                        b(i) = FixedOr(MarkAt(spec, i), c * Math.Pow(t(i), shape))
                        exits(i) = Above(w, t(i), 0, b(i))
                        sum += exits(i)
                        If i < K Then w = Advance(w, t(i), 0, Between(-NoBound, b(i), symmetric))
                    Next
                    Return sum
                End Function
            run(Bisect(run, total, 0, 3 * NoBound, False, 0.000000001, 100))
            Return b
        End If
        Dim walk As Walk = PointWalk(0, 0), sofar As Double = 0
        For i As Integer = 1 To K
            Dim mark As Double = MarkAt(spec, i)
            If mark <> 0 OrElse (lastOnly AndAlso i < K) Then
                b(i) = FixedOr(If(mark = 0, NoBound, mark), 0)
            Else
                Dim target As Double = If(i = K, total, Spend(spec, entered, side, t(i), i)) - sofar
                If target <= 0 Then
                    b(i) = NoBound
                Else
                    Dim w As Walk = walk, ti As Double = t(i)
                    b(i) = Bisect(Function(c) Above(w, ti, 0, c), target, -NoBound, NoBound, False, 0.000000001, 100)
                End If
            End If
            spent(i) = Above(walk, t(i), 0, b(i))
            sofar += spent(i)
            If i < K Then walk = Advance(walk, t(i), 0, Between(-NoBound, b(i), symmetric))
        Next
        Return b
    End Function

    ''' <summary>A mark's bound: none for 10 or more, an entered one as its size, else value.</summary>
    Private Function FixedOr(ByVal mark As Double, ByVal value As Double) As Double
        If Math.Abs(mark) >= NoBound Then Return NoBound
        If mark <> 0 Then Return Math.Abs(mark)
        Return Math.Min(value, NoBound)
    End Function

    ''' <summary>
    ''' Futility bounds a(i) &lt;= b(i) spending side times the sides that stop the trial under
    ''' drift theta: the trial stops for futility when Z is below a(i) (in a two-sided design the
    ''' mass between -b(i) and a(i) counts). Looks up to skip, and marked looks, have none; spent(i)
    ''' is one side's share of what look i spends.
    ''' </summary>
    Private Function FutilityBounds(ByVal spec As Boundaries.GSBoundType, ByVal entered() As Double, ByVal t() As Double, ByVal K As Integer, ByVal side As Double, ByVal symmetric As Boolean, ByVal b() As Double, ByVal theta As Double, ByVal skip As Integer, ByRef spent() As Double) As Double()
        Dim a(K) As Double, exits(K) As Double
        spent = exits
        Dim sides As Integer = If(symmetric, 2, 1)
        Dim total As Double = sides * If(spec.FuncID = 7, Spend(spec, entered, side, 1, K), side)
        Dim shape As Double = ShapeExponent(spec)
        ' The mass that stops for futility at look i with bound c, reaching it from w.
        Dim stop1 As Func(Of Walk, Integer, Double, Double) =
            Function(w As Walk, i As Integer, c As Double) As Double
                Return Below(w, t(i), theta, c) - If(symmetric, Below(w, t(i), theta, -b(i)), 0)
            End Function
        Dim fixedAt As Func(Of Integer, Boolean) =
            Function(i As Integer) As Boolean
                Return i <= skip OrElse MarkAt(spec, i) <> 0
            End Function
        Dim fixedValue As Func(Of Integer, Double) =
            Function(i As Integer) As Double
                Dim mark As Double = MarkAt(spec, i)
                If i <= skip OrElse Math.Abs(mark) >= NoBound Then Return -NoBound
                Return Math.Min(mark, b(i))
            End Function
        If Not Double.IsNaN(shape) Then
            Dim run As Func(Of Double, Double) =
                Function(c As Double) As Double
                    Dim w As Walk = PointWalk(0, 0), sum As Double = 0
                    For i As Integer = 1 To K
                        a(i) = If(fixedAt(i), fixedValue(i), Math.Min(theta * Math.Sqrt(t(i)) - c * Math.Pow(t(i), shape), b(i)))
                        exits(i) = If(a(i) <= -NoBound, 0, stop1(w, i, a(i)))
                        sum += exits(i)
                        If i < K Then w = Advance(w, t(i), theta, Between(a(i), b(i), symmetric))
                    Next
                    Return sum
                End Function
            run(Bisect(run, total, -3 * NoBound, 3 * NoBound, False, 0.000000001, 100))
        Else
            Dim walk As Walk = PointWalk(0, 0), sofar As Double = 0
            For i As Integer = 1 To K
                If fixedAt(i) Then
                    a(i) = fixedValue(i)
                Else
                    Dim target As Double = If(i = K, total, sides * Spend(spec, entered, side, t(i), i)) - sofar
                    Dim w As Walk = walk, look As Integer = i
                    If target <= 0 Then
                        a(i) = -NoBound
                    ElseIf stop1(w, i, b(i)) <= target Then
                        a(i) = b(i)
                    Else
                        a(i) = Bisect(Function(c) stop1(w, look, c), target, -NoBound, b(i), True, 0.000000001, 100)
                    End If
                End If
                spent(i) = If(a(i) <= -NoBound, 0, stop1(walk, i, a(i)))
                sofar += spent(i)
                If i < K Then walk = Advance(walk, t(i), theta, Between(a(i), b(i), symmetric))
            Next
        End If
        For i As Integer = 1 To K
            spent(i) /= sides
        Next
        Return a
    End Function

    ''' <summary>
    ''' Probability of crossing the upper bound at each look (cumulative when cumulative), drift
    ''' theta, starting from walk start at look first.
    ''' </summary>
    Private Function UpperCrossings(ByVal start As Walk, ByVal first As Integer, ByVal t() As Double, ByVal K As Integer, ByVal a() As Double, ByVal b() As Double, ByVal symmetric As Boolean, ByVal theta As Double) As Double()
        Dim up(K) As Double
        Dim w As Walk = start
        For i As Integer = first To K
            up(i) = up(i - 1) + Above(w, t(i), theta, b(i))
            If i < K Then w = Advance(w, t(i), theta, Between(a(i), b(i), symmetric))
        Next
        Return up
    End Function

    ''' <summary>Gives a bound's arrays room for looks 0 to K, keeping what they hold.</summary>
    Private Sub Allocate(ByRef bound As Boundaries.GSBoundType, ByVal K As Integer)
        Fit(bound.HiBndZ, K) : Fit(bound.LoBndZ, K) : Fit(bound.NominalLevel, K)
        Fit(bound.HiSpentCum, K) : Fit(bound.HiSpentInc, K) : Fit(bound.HiSpentPctCum, K) : Fit(bound.HiSpentPctInc, K)
        Fit(bound.LoSpentCum, K) : Fit(bound.LoSpentInc, K) : Fit(bound.LoSpentPctCum, K) : Fit(bound.LoSpentPctInc, K)
        Fit(bound.TotSpentCum, K) : Fit(bound.TotSpentInc, K) : Fit(bound.TotSpentPctCum, K) : Fit(bound.TotSpentPctInc, K)
    End Sub

    Private Sub Fit(ByRef values() As Double, ByVal K As Integer)
        If values Is Nothing Then
            ReDim values(K)
        ElseIf UBound(values) < K Then
            ReDim Preserve values(K)
        End If
    End Sub

    ''' <summary>Writes what one side spends at each look (spent) into both sides, and sides times it as the total.</summary>
    Private Sub Record(ByRef bound As Boundaries.GSBoundType, ByVal spent() As Double, ByVal K As Integer, ByVal sides As Integer)
        Dim cum As Double = 0
        For i As Integer = 1 To K
            cum += spent(i)
        Next
        Dim running As Double = 0
        bound.HiSpentCum(0) = 0 : bound.LoSpentCum(0) = 0 : bound.TotSpentCum(0) = 0
        For i As Integer = 1 To K
            running += spent(i)
            Dim inc As Double = spent(i), pctInc As Double = If(cum > 0, 100 * spent(i) / cum, 0), pctCum As Double = If(cum > 0, 100 * running / cum, 0)
            bound.HiSpentInc(i) = inc : bound.HiSpentCum(i) = running : bound.HiSpentPctInc(i) = pctInc : bound.HiSpentPctCum(i) = pctCum
            bound.LoSpentInc(i) = inc : bound.LoSpentCum(i) = running : bound.LoSpentPctInc(i) = pctInc : bound.LoSpentPctCum(i) = pctCum
            bound.TotSpentInc(i) = sides * inc : bound.TotSpentCum(i) = sides * running : bound.TotSpentPctInc(i) = pctInc : bound.TotSpentPctCum(i) = pctCum
        Next
    End Sub

    ''' <summary>
    ''' Solves one look's design: its efficacy bounds (BE), and its futility bounds from futility
    ''' when hasFutility; the first skip looks go without a futility bound, and lastOnly leaves
    ''' efficacy to the last look. Fills each delta's bounds, nominal levels, drift and power spent,
    ''' the conditional power at look stage from its Z and the power of the reported delta.
    ''' </summary>
    Private Sub SolveLook(ByRef look As Boundaries.LookType, ByVal stage As Integer, ByRef futility As Boundaries.GSBoundType, ByVal hasFutility As Boolean, ByVal skip As Integer, ByVal lastOnly As Boolean)
        Dim K As Integer = look.NumStages
        Allocate(look.BE, K) : Allocate(look.BH, K) : Allocate(look.BFE, K) : Allocate(look.BFH, K)
        If hasFutility Then Allocate(futility, K)
        If look.Del Is Nothing Then ReDim look.Del(Math.Max(1, look.NumDels))
        Dim t() As Double = Fractions(look.InfoPropsAct, K, 1)
        Dim symmetric As Boolean = (look.AlternativeHypo = 0)
        Dim sides As Integer = If(symmetric OrElse look.Sides >= 2, 2, 1)
        Dim imax As Double = 0
        If look.InfoMaxVal IsNot Nothing AndAlso K <= UBound(look.InfoMaxVal) Then imax = Math.Max(0, look.InfoMaxVal(K))
        Dim design As Double = Math.Abs(look.Del(Math.Min(1, UBound(look.Del))).Delta) * Math.Sqrt(imax)

        Dim effSpent() As Double = Nothing, futSpent() As Double = Nothing
        Dim b() As Double = EfficacyBounds(look.BE, CType(look.BE.HiSpentCum.Clone(), Double()), t, K, look.TestAlpha / sides, symmetric, lastOnly, effSpent)
        Dim a(K) As Double
        If hasFutility Then
            a = FutilityBounds(futility, CType(futility.HiSpentCum.Clone(), Double()), t, K, look.TestBeta / sides, symmetric, b, design, skip, futSpent)
            Record(futility, futSpent, K, sides)
        Else
            For i As Integer = 1 To K
                a(i) = If(symmetric, -b(i), -NoBound)
            Next
        End If
        Record(look.BE, effSpent, K, sides)

        Dim lower As Boolean = Not hasFutility AndAlso Not symmetric AndAlso look.Sides < 2 AndAlso look.AlternativeHypo = 1
        Dim observed As Boolean = stage >= 1 AndAlso stage <= K AndAlso look.M1.N > 0 AndAlso look.M2.N > 0 AndAlso look.Z <> -1.7E+308
        ReDim look.CPwr(UBound(look.Del))
        For d As Integer = 0 To UBound(look.Del)
            With look.Del(d)
                .Drift = Math.Abs(.Delta) * Math.Sqrt(imax)
                ReDim .EffBndUp(K) : ReDim .EffBndLow(K) : ReDim .AlphaNom(K)
                For i As Integer = 1 To K
                    .EffBndUp(i) = If(lower, NoBound, b(i))
                    .EffBndLow(i) = If(lower, -b(i), a(i))
                    .AlphaNom(i) = If(symmetric, 2, 1) * (1 - NormalDistribution.NormalCdf(b(i)))
                Next
                .PowerSpend = UpperCrossings(PointWalk(0, 0), 1, t, K, a, b, symmetric, .Drift)
                look.CPwr(d) = -1.7E+308
                If observed Then
                    Dim z As Double = If(look.AlternativeHypo = 1, -look.Z, look.Z)
                    If stage = K Then
                        look.CPwr(d) = If(z >= b(K), 1.0#, 0.0#)
                    Else
                        look.CPwr(d) = UpperCrossings(PointWalk(t(stage), z), stage + 1, t, K, a, b, symmetric, .Drift)(K)
                    End If
                End If
            End With
        Next
        If look.iDelRptId >= 0 AndAlso look.iDelRptId <= UBound(look.Del) Then look.PPwr = look.Del(look.iDelRptId).PowerSpend(K)
    End Sub

    ''' <summary>Solves every look of eff, with the futility table fut when it is given.</summary>
    Private Sub SolveTables(ByRef eff() As Boundaries.LookType, ByRef fut() As Boundaries.LookType, ByRef positions() As Integer, ByVal lastOnly As Boolean)
        Dim none As Boundaries.GSBoundType = Nothing
        For k As Integer = 0 To UBound(eff)
            If eff(k).NumStages < 1 Then Continue For
            Dim skip As Integer = 0
            If positions IsNot Nothing AndAlso k <= UBound(positions) Then skip = positions(k)
            If fut IsNot Nothing AndAlso k <= UBound(fut) Then
                SolveLook(eff(k), k, fut(k).BE, True, skip, lastOnly)
            Else
                SolveLook(eff(k), k, none, False, 0, lastOnly)
            End If
            ProgressReporter.DoEvents()
        Next
    End Sub

    ''' <summary>Efficacy bounds alone (designs 1 to 3).</summary>
    Sub SolveCritTable(ByRef crit() As Boundaries.LookType, ByRef panel As FENBEFEN.PanelFrm)
        SolveTables(crit, Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Efficacy bounds (eff) with the futility bounds of fut (pair 1 efficacy, 2 harm); look k's
    ''' first positions(k) interim looks have no futility bound.
    ''' </summary>
    Sub SolveCritPair(ByVal pair As Integer, ByRef eff() As Boundaries.LookType, ByRef fut() As Boundaries.LookType, ByRef positions() As Integer, ByRef panel As FENBEFEN.PanelFrm)
        SolveTables(eff, fut, positions, False)
    End Sub

    ''' <summary>As SolveCritPair, the efficacy bound tested at the last look only (futility monitoring).</summary>
    Sub SolveCritPairBeta(ByVal pair As Integer, ByRef eff() As Boundaries.LookType, ByRef fut() As Boundaries.LookType, ByRef positions() As Integer, ByRef panel As FENBEFEN.PanelFrm)
        SolveTables(eff, fut, positions, True)
    End Sub

    ''' <summary>
    ''' Reads a bound's settings from its panel cells: its function (cell funcs, parameter from
    ''' parm0 for code 0 and parm6 for code 6) and name, its direction (efficacy and harm futility
    ''' on the side of alternative, 1 upper and 0 lower; harm and efficacy futility on the other),
    ''' KeepOverlapped, the looks listed in skipped (marked as without this bound), an entered
    ''' cumulative spending (code 7, each at most the error rate of cell rate) and, when variant
    ''' is not 0, the bounds entered in cell entered. A list that cannot be read leaves its
    ''' quoted entry in message. Cell other and sequence are not read.
    ''' </summary>
    Sub SetupBoundary(ByVal [variant] As Integer, ByVal spendKind As Integer, ByVal kind As Integer, ByRef funcs As ReportTypes.CellRecord, ByRef parm0 As ReportTypes.CellRecord, ByRef parm6 As ReportTypes.CellRecord, ByRef custom As ReportTypes.CellRecord, ByRef rate As ReportTypes.CellRecord, ByRef skipped As ReportTypes.CellRecord, ByRef other As ReportTypes.CellRecord, ByRef keep As ReportTypes.CellRecord, ByRef entered As ReportTypes.CellRecord, ByVal alternative As Integer, ByVal numStages As Integer, ByRef bound As Boundaries.GSBoundType, ByVal sequence As Integer, ByRef message As String)
        Dim separator As String = StringTable.GetString(558023)
        Dim count As Integer, values() As Double = Nothing, errorText As String = ""
        bound = New Boundaries.GSBoundType
        bound.FuncID = CInt(MathHelper.ParseValue(CStr(funcs.ParagraphValues(0))))
        Select Case bound.FuncID
            Case 0 : bound.FuncParm = MathHelper.ParseValue(CStr(parm0.ParagraphValues(0)))
            Case 6 : bound.FuncParm = MathHelper.ParseValue(CStr(parm6.ParagraphValues(0)))
        End Select
        Select Case bound.FuncID
            Case 3 : bound.Name = StringTable.GetString(1308071)
            Case 4 : bound.Name = StringTable.GetString(1308096)
            Case 5 : bound.Name = StringTable.GetString(1308131)
            Case 6 : bound.Name = StringTable.GetString(1308162) & bound.FuncParm.ToString() & StringTable.GetString(36888)
            Case 0 : bound.Name = StringTable.GetString(1308189) & bound.FuncParm.ToString() & StringTable.GetString(36888)
            Case 1 : bound.Name = StringTable.GetString(1308236)
            Case 2 : bound.Name = StringTable.GetString(1308281)
        End Select
        Dim efficacySide As Integer = If(alternative = 1, 0, 1)
        bound.TestDirection = If(kind = 0 OrElse kind = 3, efficacySide, 1 - efficacySide)
        bound.KeepOverlapped = CInt(MathHelper.ParseValue(CStr(keep.ParagraphValues?(0))))
        Allocate(bound, numStages)

        StringSplitter.SplitNumbers(Trim(CStr(skipped.ParagraphValues(0))), separator, 1, numStages - 1, count, values, errorText)
        If errorText <> "" Then message = errorText : Return
        bound.NumSkipped = count
        For i As Integer = 1 To count
            bound.HiBndZ(CInt(values(i))) = NoBound
        Next
        If bound.FuncID = 7 Then
            Dim total As Double = MathHelper.ParseValue(CStr(rate.ParagraphValues(0)))
            StringSplitter.SplitNumbers(Trim(CStr(custom.ParagraphValues(0))), separator, 0, total, count, values, errorText)
            If errorText <> "" Then message = errorText : Return
            For i As Integer = 1 To numStages
                bound.HiSpentCum(i) = If(count = 0, total, values(Math.Min(i, count)))
            Next
        End If
        If [variant] <> 0 Then
            StringSplitter.SplitNumbers(Trim(CStr(entered.ParagraphValues(0))), separator, Double.MinValue, Double.MaxValue, count, values, errorText)
            If errorText <> "" Then message = errorText : Return
            For i As Integer = 1 To Math.Min(count, numStages)
                If bound.HiBndZ(i) = 0 Then bound.HiBndZ(i) = values(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Exit probabilities of the bounds lower(i), upper(i) at looks 1 to K with information
    ''' pct(i) percent, drift drift: up(i) and down(i) at each look, exits(i) cumulative,
    ''' totalUp and totalDown over the looks.
    ''' </summary>
    Sub ComputeSpending(ByVal K As Integer, ByRef pct() As Double, ByRef lower() As Double, ByRef upper() As Double, ByVal drift As Double, ByRef exits() As Double, ByRef up() As Double, ByRef down() As Double, ByRef totalUp As Double, ByRef totalDown As Double, ByRef panel As FENBEFEN.PanelFrm)
        ReDim exits(K) : ReDim up(K) : ReDim down(K)
        totalUp = 0 : totalDown = 0
        If K < 1 Then Return
        Dim t() As Double = Fractions(pct, K, 100)
        Dim w As Walk = PointWalk(0, 0)
        For i As Integer = 1 To K
            Dim lo As Double = If(lower IsNot Nothing AndAlso i <= UBound(lower), lower(i), -NoBound)
            Dim hi As Double = If(upper IsNot Nothing AndAlso i <= UBound(upper), upper(i), NoBound)
            up(i) = Above(w, t(i), drift, hi)
            down(i) = Below(w, t(i), drift, lo)
            totalUp += up(i) : totalDown += down(i)
            exits(i) = exits(i - 1) + up(i) + down(i)
            If i < K Then w = Advance(w, t(i), drift, New Double() {lo, hi})
        Next
    End Sub

    Sub SeqConfidence(ByVal K As Integer, ByRef pct() As Double, ByRef lower() As Double, ByRef upper() As Double, ByVal drift As Double, ByRef exits() As Double, ByRef up() As Double, ByRef down() As Double, ByRef totalUp As Double, ByRef totalDown As Double, ByRef panel As FENBEFEN.PanelFrm)
        ComputeSpending(K, pct, lower, upper, drift, exits, up, down, totalUp, totalDown, panel)
    End Sub

    ''' <summary>
    ''' Stage-wise ordered confidence limits at level for the mean of Z at look K (z observed
    ''' there, bounds lower and upper at the looks before, information fractions info): bounds(1)
    ''' and bounds(2) are the means at which a result as high as the one seen has probability
    ''' (1 - level) / 2 and (1 + level) / 2. A limit not found within maxIter steps is -1.7E+308.
    ''' </summary>
    Sub FindBounds(ByVal level As Double, ByVal z As Double, ByVal K As Integer, ByRef info() As Double, ByRef lower() As Double, ByRef upper() As Double, ByVal tolerance As Double, ByRef bounds() As Double, ByVal maxIter As Integer, ByRef panel As FENBEFEN.PanelFrm)
        ReDim bounds(2)
        If K < 1 Then
            bounds(1) = -1.7E+308 : bounds(2) = -1.7E+308
            Return
        End If
        Dim t() As Double = Fractions(info, K, 1)
        Dim lo(K) As Double, hi(K) As Double
        For i As Integer = 1 To K
            lo(i) = If(lower IsNot Nothing AndAlso i <= UBound(lower), lower(i), -NoBound)
            hi(i) = If(upper IsNot Nothing AndAlso i <= UBound(upper), upper(i), NoBound)
        Next
        ' P(a result at least as high as the one seen) when the mean at look K is mu.
        Dim higher As Func(Of Double, Double) =
            Function(mu As Double) As Double
                Dim theta As Double = mu / Math.Sqrt(t(K)), w As Walk = PointWalk(0, 0), p As Double = 0
                For i As Integer = 1 To K - 1
                    p += Above(w, t(i), theta, hi(i))
                    w = Advance(w, t(i), theta, New Double() {lo(i), hi(i)})
                Next
                Return p + Above(w, t(K), theta, z)
            End Function
        Dim targets() As Double = {0, (1 - level) / 2, (1 + level) / 2}
        For j As Integer = 1 To 2
            Dim a As Double = z - 4 * NoBound, b As Double = z + 4 * NoBound
            If higher(a) > targets(j) OrElse higher(b) < targets(j) Then
                bounds(j) = -1.7E+308
                Continue For
            End If
            Dim steps As Integer = 0
            Do While b - a >= tolerance
                steps += 1
                If steps > maxIter Then Exit Do
                Dim mid As Double = (a + b) / 2
                If higher(mid) < targets(j) Then a = mid Else b = mid
            Loop
            bounds(j) = If(steps > maxIter, -1.7E+308, (a + b) / 2)
        Next
    End Sub

End Module
End Namespace
