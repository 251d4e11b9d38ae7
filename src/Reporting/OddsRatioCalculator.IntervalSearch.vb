' Finds interval bounds for a ratio by scanning grids of candidate ratios. At each candidate, a
' Brent-style minimizer finds the largest score sum over a second parameter, and the result is
' compared against P2.Alpha. ComputeRatioSearchInterval drives the scan. It calls BrentMinimize,
' which seeds itself with GridSearchStart. Both evaluate ProportionStatistics.SumExactScores,
' which reads P2.Ratio and leaves its result in P2.RSum, so P2.Ratio must be set before every
' evaluation. PrepareBootstrapData builds bootstrap samples of a difference, a log odds ratio and
' a log ratio and computes their limits. FindPeakOnGrid maximizes
' HypothesisCalculator.ComputeScoreSum on a grid and refines interior peaks with
' BrentOptimizeDelta.
Imports FENBEFEN

Namespace Reporting
Partial Friend Module OddsRatioCalculator

    ''' <summary>
    ''' Fills P2.CI by scanning ratios in up to two stages. Stage is 1 or 2 when one bound is fixed
    ''' by a zero margin; it is 3 then 4 when both bounds are searched. ccount sets the scan
    ''' direction: 0 scans upward, 1 scans downward.
    ''' </summary>
    Public Sub ComputeRatioSearchInterval(ByRef P2 As SectionVariable.P2ScoreType, ByVal frmOutput As PanelFrm)

        Dim Tmp As Double
        Dim i As Integer
        Dim TmpLo As Double
        Dim PMax As Double
        Dim NNode As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Cnt As Integer
        Dim Stage As Integer
        Dim iBin As Integer
        Dim ccount As Integer
        Dim klo As Integer
        Dim XLo As Double
        Dim XHi As Double
        Dim XStart As Double
        Dim XEnd As Double
        Dim Xcur As Double
        Dim Step_Sz As Double
        Dim RLo As Double
        Dim RHi As Double
        Dim ALo As Double
        Dim AHi As Double
        Dim XOpt As Double
        Dim Ptail As Double
        Dim BinCDF() As Double
        Dim P2Node() As Double

        ' k grows by at most NumBins per step over NumSteps steps, so (NumBins + 4) * NumSteps
        ' leaves headroom; index 0 of each array stays unused.
        NNode = (P2.NumBins + 4) * P2.NumSteps

        P2.T.Value = 0.0#
        P2.TType = 1
        P2.NFlag = 0
        ' Must run before the checks below, which read P2.T.S1, T1, P1 and P2.
        BrentSolver.FillMargins(P2.T)
        ccount = 0

        'Check for computability problems
        If ((P2.T.S1 = 0.0#) And (P2.T.T1 = 0.0#)) Then
            ' When both S1 and T1 are zero, the interval gets fixed very large values and no scan
            ' runs.
            P2.CI.Value = 9.8888E+300
            P2.CI.Lower = 0.0#
            P2.CI.Upper = 9.876E+300
            Exit Sub
        End If

        ' A zero S1 fixes the lower bound at 0, so only the upper bound is sought, scanning
        ' downward from 1000 (Stage 1).
        If (P2.T.S1 = 0.0#) Then
            P2.CI.Value = 0.0#
            P2.CI.Lower = 0.0#
            XLo = 0.0#
            XHi = 1000
            ccount = 1
            Stage = 1
            GoTo L_87
        End If

        ' A zero T1 fixes the upper bound, so only the lower bound is sought, scanning upward
        ' toward 1000 (Stage 2).
        If (P2.T.T1 = 0.0#) Then
            P2.CI.Value = 9.876E+300
            P2.CI.Upper = 9.876E+300
            ccount = 0
            XLo = 0.0000000001
            XHi = 1000
            Stage = 2
            GoTo L_87
        End If

        ' In the general case the point estimate is P1/P2, or 1 when P2 is not positive. The lower
        ' bound is searched first, between 1e-10 and the estimate (Stage 3).
        XLo = 0.0000000001
        If (P2.T.P2 > 0.0#) Then
            P2.CI.Value = P2.T.P1 / P2.T.P2
        Else
            P2.CI.Value = 1.0#
        End If
        XHi = P2.CI.Value
        Stage = 3
        GoTo L_87
' Reached only after Stage 3 ends; Tmp holds the lower bound. The scan then reruns downward from
' 500 toward the estimate (Stage 4).
L_98:
        P2.CI.Lower = Tmp
        XLo = P2.CI.Value
        XHi = 500
        ccount = 1
        Stage = 4
L_87:
        ' ReDim without Preserve clears both arrays, so each stage starts with no nodes.
        ReDim P2Node(NNode)
        ReDim BinCDF(NNode)

        k = 0
        PMax = 0.0#
        Tmp = 0.0#
        i = 1
        ' Each step scans NumBins points over [XLo, XHi], then narrows the range around the best
        ' point found so far.
        Do While (i <= P2.NumSteps)
            If (ccount = 0) Then
                XStart = MathHelper.Min(XHi, XLo)
                XEnd = MathHelper.Max(XHi, XLo)
                ' Example: XLo = 0, XHi = 2, NumBins = 5 gives Step_Sz = 0.5 and points 0, 0.5, 1,
                ' 1.5, 2. NumBins of 1 divides by zero.
                Step_Sz = Math.Abs(XEnd - XStart) / (P2.NumBins - 1.0#)
            Else
                ' The downward scan starts at the larger end with a negative step.
                XEnd = MathHelper.Min(XHi, XLo)
                XStart = MathHelper.Max(XHi, XLo)
                Step_Sz = -Math.Abs(XEnd - XStart) / (P2.NumBins - 1.0#)
            End If
            Cnt = 0
            klo = 0
            ' Starts one step early so the first increment lands exactly on XStart.
            Xcur = XStart - Step_Sz
            For iBin = 1 To P2.NumBins
                Xcur += Step_Sz
                Cnt += 1
                NoteWriter.AppendText(frmOutput.RichTextBox_Notes, StringTable.GetString(1236182) & ccount & StringTable.GetString(1236195) & i & StringTable.GetString(1236208) & Cnt)

                ' Yields to the UI every 20 points during long scans.
                If (Cnt Mod 20 = 0) Then ProgressReporter.DoEvents()
                RLo = 0.0#
                ' Limits the second parameter so Xcur times it stays at or below 1. Example: Xcur
                ' = 4 gives the range [0, 0.25].
                If (Xcur > 0.0#) Then
                    RHi = MathHelper.Min(1.0#, 1.0# / Xcur)
                Else
                    RHi = 1.0#
                End If
                Select Case ccount
                    Case 0
                        ALo = RLo
                        AHi = RHi
                    Case Else
                        ALo = RLo
                        AHi = RHi
                End Select
                ' Ptail receives the largest score sum over [ALo, AHi] at ratio Xcur.
                BrentMinimize(Xcur, P2, ALo, AHi, XOpt, Ptail)
                k += 1
                P2Node(k) = Xcur
                BinCDF(k) = Ptail
                ' Values below 1e-8 count as negligible. Once a qualifying point has been seen in
                ' this step (klo = 1), such a value pulls XHi in to this point.
                If (Ptail < 0.00000001) Then
                    If (klo = 1) Then
                        XHi = Xcur
                    End If
                ElseIf (Ptail <= P2.Alpha) Then
                    ' Among points at or below Alpha, the one with the largest value is kept as
                    ' the current bound candidate.
                    If (Ptail > PMax) Then
                        klo = 1
                        Tmp = Xcur
                        PMax = Ptail
                        P2.Ratio = Xcur
                        P2.RSum = PMax
                    End If
                Else
                    ' A value above Alpha means the boundary was crossed, so the rest of this
                    ' step's points are skipped.
                    Exit For
                End If
            Next iBin
            ' Upward case: XHi becomes the smallest node in this stage whose value exceeded Alpha,
            ' or the last scanned point if there is none.
            If (ccount = 0) Then
                XHi = Xcur
                For j = 1 To k
                    If (BinCDF(j) > P2.Alpha) Then
                        If (XHi > P2Node(j)) Then XHi = P2Node(j)
                    End If
                Next j

                ' Tmp becomes the node at or below XHi with the largest value not above Alpha; if
                ' no node qualifies, Tmp keeps its earlier value.
                TmpLo = 0.0#
                For j = 1 To k
                    If (P2Node(j) <= XHi) Then
                        If (BinCDF(j) <= P2.Alpha) Then
                            If (BinCDF(j) > TmpLo) Then
                                TmpLo = BinCDF(j)
                                Tmp = P2Node(j)
                            End If
                        End If
                    End If
                Next j
                ' The next step starts two steps below Tmp, for example Tmp = 1.2 and Step_Sz =
                ' 0.1 give XLo = 1.0. Near the final steps it starts at the next-to-last node
                ' instead.
                If ((i + 2) < P2.NumSteps) Then
                    XLo = Tmp - 2.0 * Step_Sz
                Else
                    If (k > 1) Then
                        XLo = P2Node(k - 1)
                    Else
                        XLo = Tmp - 2.0 * Step_Sz
                    End If
                End If
                ' Keeps the range non-negative.
                If (XLo < 0.0#) Then
                    XLo = 0.0#
                End If
            Else
                ' Downward mirror: XLo becomes the largest node above Alpha, and Tmp the best
                ' qualifying node at or above it.
                XLo = 0.0#

                For j = 1 To k
                    If BinCDF(j) > P2.Alpha Then
                        If XLo < P2Node(j) Then XLo = P2Node(j)
                    End If
                Next j

                TmpLo = 0.0#
                For j = 1 To k
                    If (P2Node(j) >= XLo) Then
                        If (BinCDF(j) <= P2.Alpha) Then
                            If (BinCDF(j) > TmpLo) Then
                                TmpLo = BinCDF(j)
                                Tmp = P2Node(j)
                            End If
                        End If
                    End If
                Next j
                ' Step_Sz is negative here, so this lies two steps above Tmp: Tmp = 3 and Step_Sz
                ' = -0.25 give XHi = 3.5.
                XHi = Tmp - 2.0 * Step_Sz
            End If
            ProgressReporter.DoEvents()
            i += 1
        Loop

        ' Stages 1 and 4 store an upper bound and Stage 2 a lower bound. Stage 3 jumps back to
        ' store the lower bound and starts Stage 4.
        Select Case Stage
            Case 1
                P2.CI.Upper = Tmp
            Case 2
                P2.CI.Lower = Tmp
            Case 3
                GoTo L_98
            Case Else
                P2.CI.Upper = Tmp
        End Select
    End Sub

    ''' <summary>
    ''' Maximizes P2.RSum over the second parameter in [A, B] at ratio X by minimizing its negative
    ''' with Brent's parabolic and golden-section method. XOpt returns the maximizer and FOpt the
    ''' maximum.
    ''' </summary>
    Public Sub BrentMinimize(ByRef X As Double, ByRef P2 As SectionVariable.P2ScoreType, ByRef A As Double, ByRef B As Double, ByRef XOpt As Double, ByRef FOpt As Double)

        Dim ITMAX As Integer
        ITMAX = 100
        Dim CGOLD As Double
        ' The golden-section fraction, (3 - sqrt 5) / 2.
        CGOLD = 0.381966
        Dim i As Integer
        Dim EPS As Double
        Dim TOL1 As Double
        Dim TOL2 As Double
        ' EPS is an absolute floor, so TOL1 stays positive when Vx is near 0; tol scales with the
        ' size of Vx.
        EPS = 0.0000000001
        Dim d As Double
        Dim e As Double
        Dim etemp As Double
        Dim fu As Double
        Dim fv As Double
        Dim fw As Double
        Dim fx As Double
        Dim p As Double
        Dim q As Double
        Dim r As Double
        Dim tol As Double
        Dim u As Double
        Dim v As Double
        Dim Vx As Double
        Dim w As Double
        Dim Xm As Double
        Dim ax As Double
        Dim bx As Double
        Dim cx As Double
        tol = 0.00000000001
        bx = (A + B) / 2.0
        ax = MathHelper.Min(A, B)
        cx = MathHelper.Max(A, B)
        v = bx
        w = v
        Vx = v
        e = 0.0
        ' A coarse grid supplies the starting point, so the refinement begins near the best
        ' sampled value rather than the midpoint.
        GridSearchStart(X, P2, A, B, XOpt, FOpt)
        ' SumExactScores reads P2.Ratio; it is reset before every evaluation below as well.
        P2.Ratio = X
        Vx = XOpt
        fx = -FOpt
        fv = fx
        fw = fx
        For i = 1 To ITMAX
            Xm = 0.5 * (ax + cx)
            TOL1 = (tol * Math.Abs(Vx)) + EPS
            TOL2 = 2.0 * TOL1
            ' Stops once Vx is within tolerance of the bracket midpoint, which means the bracket
            ' is narrower than about 4 * TOL1.
            If (Math.Abs(Vx - Xm) <= (TOL2 - 0.5 * (cx - ax))) Then Exit For
            ' A parabolic step through v, w and Vx is tried only when the step before last was
            ' larger than TOL1.
            If (Math.Abs(e) > TOL1) Then
                r = (Vx - w) * (fx - fv)
                q = (Vx - v) * (fx - fw)
                p = (Vx - v) * q - (Vx - w) * r
                q = 2.0 * (q - r)
                If (q > 0.0) Then p = -p
                q = Math.Abs(q)
                etemp = e
                e = d
                ' The parabola is rejected when its step is not under half the step before last or
                ' leaves the bracket. A golden-section step is used instead.
                If _
                  (Math.Abs(p) >= Math.Abs(0.5 * q * etemp) Or _
                   p <= q * (ax - Vx) Or _
                   p >= q * (cx - Vx)) Then
                    GoTo L_1
                End If
                d = p / q
                u = Vx + d
                ' Keeps trial points at least TOL2 away from either end of the bracket.
                If (u - ax < TOL2 Or cx - u < TOL2) Then
                    If Xm - Vx < 0.0# Then
                        d = -Math.Abs(TOL1)
                    Else
                        d = Math.Abs(TOL1)
                    End If
                End If
                GoTo L_2
            End If
L_1:
            ' The golden-section step goes into the larger of the two segments.
            If (Vx >= Xm) Then
                e = ax - Vx
            Else
                e = cx - Vx
            End If
            d = CGOLD * e
L_2:
            ' A trial point is never closer than TOL1 to Vx, so each evaluation differs from the
            ' last.
            If (Math.Abs(d) >= TOL1) Then
                u = Vx + d
            ElseIf (d < 0.0#) Then
                u = Vx - Math.Abs(TOL1)
            Else
                u = Vx + Math.Abs(TOL1)
            End If
            P2.Ratio = X
            ProportionStatistics.SumExactScores(1, u, P2)
            fu = -P2.RSum
            ' An improvement shrinks the bracket to the side of u and shifts the best, second and
            ' third points.
            If (fu <= fx) Then
                If (u >= Vx) Then
                    ax = Vx
                Else
                    cx = Vx
                End If
                v = w
                fv = fw
                w = Vx
                fw = fx
                Vx = u
                fx = fu
            Else
                ' No improvement: u still tightens the bracket, and it replaces w or v when it
                ' beats them.
                If (u < Vx) Then
                    ax = u
                Else
                    cx = u
                End If
                If (fu <= fw Or w = Vx) Then
                    v = w
                    fv = fw
                    w = u
                    fw = fu
                ElseIf (fu <= fv Or v = Vx Or v = w) Then
                    v = u
                    fv = fu
                End If
            End If
        Next i
        ' FOpt is negated back, so the caller receives the maximum itself.
        XOpt = Vx
        FOpt = -fx
    End Sub

    ''' <summary>
    ''' Samples SumExactScores at the midpoint and at 5, 10 or 15 evenly spaced points of [A, B],
    ''' more for wider ranges. XBest and FBest receive the best of these.
    ''' </summary>
    Public Sub GridSearchStart(ByRef X As Double, ByRef P2 As SectionVariable.P2ScoreType, ByRef A As Double, ByRef B As Double, ByRef XBest As Double, ByRef FBest As Double)
        Dim Range As Double
        Dim k As Integer
        Dim Stp As Double
        Dim NSteps As Integer
        Dim Y As Double
        Dim YLo As Double
        Dim YHi As Double

        YLo = MathHelper.Min(A, B)
        YHi = MathHelper.Max(A, B)
        Range = YHi - YLo
        If (Range > 1.0#) Then
            NSteps = 15
        ElseIf (Range > 0.5) Then
            NSteps = 10
        Else
            NSteps = 5
        End If
        ' Example: A = 0, B = 0.25 gives 5 points spaced 0.0625 apart. When A equals B, every
        ' point equals YLo.
        Stp = (YHi - YLo) / (NSteps - 1)
        Y = YLo - Stp
        P2.Ratio = X
        XBest = (A + B) / 2.0
        ' The midpoint is the baseline; a grid point replaces it only on a strictly larger value,
        ' so ties keep the earlier point.
        ProportionStatistics.SumExactScores(1, XBest, P2)
        FBest = P2.RSum
        For k = 1 To NSteps
            Y += Stp
            ProportionStatistics.SumExactScores(1, Y, P2)
            If (P2.RSum > FBest) Then
                FBest = P2.RSum
                XBest = Y
            End If
        Next k
    End Sub

    ''' <summary>
    ''' For each of Nb replicates, builds a 2x2 table from sampled success counts. It stores the
    ''' difference of proportions (D), the log odds ratio (O) and the log ratio (R), then computes
    ''' limits for each.
    ''' </summary>
    Public Sub PrepareBootstrapData(ByRef P2T As CategoryModels.ReportOptions, ByRef B_Type As BootSettings.BootType, ByRef frmOutput As PanelFrm)
        ReDim B_Type.P2B.D.X(B_Type.Nb)
        ReDim B_Type.P2B.O.X(B_Type.Nb)
        ReDim B_Type.P2B.R.X(B_Type.Nb)

        Dim k As Integer
        Dim Xwork() As Integer
        Dim Ywork() As Integer
        Dim i11 As Integer
        Dim jt1 As Integer

        Dim P1B As Double
        Dim P2B1 As Double
        Dim aaa As Double
        Dim z As Double
        Dim bbb As Double
        Dim ccc As Double

        ' Int truncates each count before the totals are formed.
        i11 = Int(P2T.S1) + Int(P2T.S2)
        jt1 = Int(P2T.T1) + Int(P2T.T2)

        ' Xwork and Ywork receive the sampled success counts for the two groups, indexed 1 to Nb.
        SampleBinomial(i11, P2T.P1, B_Type.Nb, Xwork)
        SampleBinomial(jt1, P2T.P2, B_Type.Nb, Ywork)

        For k = 1 To B_Type.Nb
            If (k Mod 100 = 0) Then
                With frmOutput
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(935494) & k)
                    If (k Mod 500 = 0) Then ProgressReporter.DoEvents()
                End With
            End If
            aaa = Xwork(k)
            z = i11 - aaa
            bbb = Ywork(k)
            ccc = jt1 - bbb
            ' IAdj 1 replaces only zero cells with Adj; IAdj 2 adds Adj to every cell; other
            ' values leave the counts as they are.
            Select Case P2T.IAdj
                Case 1
                    If (aaa = 0.0#) Then aaa = P2T.Adj
                    If (z = 0.0#) Then z = P2T.Adj
                    If (bbb = 0.0#) Then bbb = P2T.Adj
                    If (ccc = 0.0#) Then ccc = P2T.Adj
                Case 2
                    aaa += P2T.Adj
                    z += P2T.Adj
                    bbb += P2T.Adj
                    ccc += P2T.Adj
            End Select

            P1B = aaa / (aaa + z)
            P2B1 = bbb / (bbb + ccc)
            B_Type.P2B.D.X(k) = P1B - P2B1
            ' Any cell still zero gets 0.5 added to all four before the logs, so both logs stay
            ' finite. Example: 0, 10, 3, 7 becomes 0.5, 10.5, 3.5, 7.5, an odds ratio of 3.75 /
            ' 36.75, about 0.102.
            If ((aaa = 0.0#) Or (z = 0.0#) Or _
             (bbb = 0.0#) Or (ccc = 0.0#)) Then
                aaa = aaa + 0.5
                z = z + 0.5
                bbb = bbb + 0.5
                ccc = ccc + 0.5
            End If
            P1B = aaa / (aaa + z)
            P2B1 = bbb / (bbb + ccc)
            B_Type.P2B.O.X(k) = Math.Log((P1B * (1.0# - P2B1)) / P2B1 / (1.0# - P1B))
            B_Type.P2B.R.X(k) = Math.Log(P1B / P2B1)
        Next k

        ' Shrinks the work arrays once the replicates are stored.
        ReDim Xwork(0)
        ReDim Ywork(0)

        ' The difference lies in [-1, 1]; the two logs are given near-unbounded limits.
        B_Type.P2B.D.Min = -1.0#
        B_Type.P2B.D.Max = 1.0#
        B_Type.P2B.O.Min = -1.7E+308
        B_Type.P2B.O.Max = Math.Abs(-1.7E+308)
        B_Type.P2B.R.Min = -1.7E+308
        B_Type.P2B.R.Max = Math.Abs(-1.7E+308)
        ' The observed log odds ratio falls back to 0 when ROR is not positive. R.Value is left as
        ' it was when RRR is not positive.
        If (P2T.Ratios.ROR > 0.0#) Then
            B_Type.P2B.O.Value = Math.Log(P2T.Ratios.ROR)
        Else
            B_Type.P2B.O.Value = 0.0#
        End If
        If (P2T.Ratios.RRR > 0.0#) Then B_Type.P2B.R.Value = Math.Log(P2T.Ratios.RRR)
        B_Type.P2B.D.Value = P2T.P1 - P2T.P2
        ' Each of the three statistics gets its own limits from the same settings.
        Call RegressionMethods.ComputeControlLimits(B_Type.Nb, B_Type.NAlphas, _
          B_Type.Percentiles, B_Type.CL_Type, B_Type.Alpha, B_Type.P2B.D)
        Call RegressionMethods.ComputeControlLimits(B_Type.Nb, B_Type.NAlphas, _
          B_Type.Percentiles, B_Type.CL_Type, _
          B_Type.Alpha, B_Type.P2B.O)
        Call RegressionMethods.ComputeControlLimits(B_Type.Nb, B_Type.NAlphas, _
          B_Type.Percentiles, B_Type.CL_Type, _
          B_Type.Alpha, B_Type.P2B.R)
    End Sub

    ''' <summary>
    ''' Evaluates ComputeScoreSum on NumNodes evenly spaced values of the second parameter and
    ''' tracks the largest result. Each strict interior peak is then refined with
    ''' BrentOptimizeDelta. Vx(1) returns the maximum and Yx(1) the density output paired with it.
    ''' </summary>
    Public Sub FindPeakOnGrid(ByRef P2 As SectionVariable.P2ScoreType, ByRef PSR As CategoryModels.GridParameters, ByRef Vx() As Double, ByRef Yx() As Double, ByVal frmOutput As PanelFrm)

        ReDim Yx(1)
        ReDim Vx(1)
        ReDim PSR.P(PSR.NumNodes)
        ReDim PSR.Y(PSR.NumNodes)

        Dim Steperr As Double

        ' The range keeps the parameter valid for the test type. Type 1 keeps y + Delta inside (0,
        ' 1), type 2 caps y at 1/Ratio, type 3 at 1/OddsRatio. Other types keep the earlier
        ' bounds.
        Select Case P2.TType
            Case 1
                If (P2.Delta > 0.0#) Then
                    PSR.yLo = 0.0000000001
                    PSR.yHi = 0.9999999999 - P2.Delta
                Else
                    PSR.yLo = Math.Abs(P2.Delta) + 0.0000000001
                    PSR.yHi = 0.9999999999
                End If
            Case 2
                PSR.yLo = 0.0000000001
                PSR.yHi = MathHelper.Min(0.9999999999, 1.0 / P2.Ratio)
            Case 3
                PSR.yLo = 0.0000000001
                PSR.yHi = MathHelper.Min(0.9999999999, 1.0 / P2.OddsRatio)
        End Select

        BrentSolver.FillMargins(P2.T)

        Dim Msg As String
        Dim Yield As Double
        Dim i As Integer

        ' Example: yLo = 0, yHi = 0.5, NumNodes = 6 gives spacing 0.1. NumNodes must be at least
        ' 2.
        Steperr = (Math.Abs(PSR.yHi - PSR.yLo)) / (PSR.NumNodes - 1)

        PSR.Maxyield = 0.0#
        PSR.Maxptail = 0.0#

        ' Msg starts with the notes text as it stands now.
        Msg = (frmOutput.RichTextBox_Notes.Text) & StringTable.GetString(1184646)

        Dim x0, x1, y0, y1 As Double
        For i = 1 To PSR.NumNodes
            If (i Mod 5 = 0) Then
                NoteWriter.AppendText(frmOutput.RichTextBox_Notes, Msg & StringTable.GetString(1184653) & i)
                ProgressReporter.DoEvents()
            End If
            PSR.P(i) = PSR.yLo + ((i - 1) * Steperr)
            HypothesisCalculator.ComputeScoreSum(PSR.P(i), P2, PSR.Y(i), Yx(1))

            ' Uses >= so that, among equal grid values, the last node is kept.
            If (PSR.Y(i) >= PSR.Maxyield) Then
                PSR.Maxyield = PSR.Y(i)
                PSR.Maxptail = PSR.P(i)
                Yield = Yx(1)
            End If

        Next i

        ' evaluate extreme tie values
        For i = 2 To PSR.NumNodes - 1
            If (i = 1) Then
                ' << >
                If (PSR.Y(i + 1) < PSR.Y(i)) Then
                    ' get right endpt
                    x0 = PSR.P(i)
                    x1 = PSR.P(i + 1)
                    NoteWriter.AppendText(frmOutput.RichTextBox_Notes, Msg & StringTable.GetString(1184666) & i)
                    ProgressReporter.DoEvents()

                    ' estimate max on [ x0, x1 ]
                    BrentOptimizeDelta(P2, x0, x1, y0, y1, Yx(1))

                    'check for larger max than found to date
                    If (y1 > PSR.Maxyield) Then
                        PSR.Maxyield = y1
                        PSR.Maxptail = y0
                        Yield = Yx(1)
                    End If
                End If

            ElseIf (i = PSR.NumNodes) Then

                ' < < >
                If (PSR.Y(i - 1) < PSR.Y(i)) Then
                    ' get left endpt
                    x0 = PSR.P(i - 1)
                    x1 = PSR.P(i)
                    NoteWriter.AppendText(frmOutput.RichTextBox_Notes, Msg & StringTable.GetString(1184666) & i)
                    ProgressReporter.DoEvents()

                    ' estimate max on [ x0, x1 ]
                    BrentOptimizeDelta(P2, x0, x1, y0, y1, Yx(1))

                    'check for larger max than found to date
                    If (y1 > PSR.Maxyield) Then
                        PSR.Maxyield = y1
                        PSR.Maxptail = y0
                        Yield = Yx(1)
                    End If

                End If

            Else

                ' A node above both neighbours brackets a peak, so the search narrows to [P(i-1),
                ' P(i+1)].
                If ((PSR.Y(i - 1) < PSR.Y(i)) And (PSR.Y(i + 1) < PSR.Y(i))) Then
                    ' get hi, low endpts
                    x0 = PSR.P(i - 1)
                    x1 = PSR.P(i + 1)
                    NoteWriter.AppendText(frmOutput.RichTextBox_Notes, Msg & StringTable.GetString(1184666) & i)
                    ProgressReporter.DoEvents()

                    ' estimate max on [ x0, x1 ]
                    BrentOptimizeDelta(P2, x0, x1, y0, y1, Yx(1))

                    'check for larger max than found to date
                    If (y1 > PSR.Maxyield) Then
                        ' y0 receives the location and y1 the value; only a strictly larger value
                        ' replaces the grid maximum.
                        PSR.Maxyield = y1
                        PSR.Maxptail = y0
                        Yield = Yx(1)
                    End If

                End If

            End If

        Next i

        ' Copies the density paired with the overall maximum into the output.
        Yx(1) = Yield
        Vx(1) = PSR.Maxyield
    End Sub

    ''' <summary>
    ''' Maximizes the ComputeScoreSum value over [X0, X1] with the same Brent scheme as
    ''' BrentMinimize, starting from the midpoint without a grid seed. Density holds the output of
    ''' the final evaluation, which is at the last trial point u.
    ''' </summary>
    Public Sub BrentOptimizeDelta(ByRef P2 As SectionVariable.P2ScoreType, ByRef X0 As Double, ByRef X1 As Double, ByRef XOpt As Double, ByRef FOpt As Double, ByRef Density As Double)

        Dim ITMAX As Integer
        ITMAX = 100
        Dim CGOLD As Double
        CGOLD = 0.381966
        Dim i As Integer
        Dim EPS As Double
        Dim TOL1 As Double
        Dim TOL2 As Double
        EPS = 0.0000000001
        Dim d As Double
        Dim e As Double
        Dim etemp As Double
        Dim fu As Double
        Dim fv As Double
        Dim fw As Double
        Dim fx As Double
        Dim p As Double
        Dim q As Double
        Dim r As Double
        Dim tol As Double
        Dim u As Double
        Dim v As Double
        Dim Vx As Double
        Dim w As Double
        Dim Xm As Double
        Dim ax As Double
        Dim bx As Double
        Dim cx As Double
        ' A tighter relative tolerance than BrentMinimize uses.
        tol = 0.0000000000001
        bx = (X0 + X1) / 2.0
        ax = MathHelper.Min(X0, X1)
        cx = MathHelper.Max(X0, X1)
        v = bx
        w = v
        Vx = v
        e = 0.0
        ' fx is negated so that minimizing it maximizes the score sum.
        HypothesisCalculator.ComputeScoreSum(Vx, P2, fx, Density)
        fx = -fx
        fv = fx
        fw = fx
        For i = 1 To ITMAX
            Xm = 0.5 * (ax + cx)
            TOL1 = (tol * Math.Abs(Vx)) + EPS
            TOL2 = 2.0 * TOL1
            ' Same stopping rule as BrentMinimize: the bracket has shrunk to about 4 * TOL1.
            If (Math.Abs(Vx - Xm) <= (TOL2 - 0.5 * (cx - ax))) Then Exit For
            If (Math.Abs(e) > TOL1) Then
                r = (Vx - w) * (fx - fv)
                q = (Vx - v) * (fx - fw)
                p = (Vx - v) * q - (Vx - w) * r
                q = 2.0 * (q - r)
                If (q > 0.0) Then p = -p
                q = Math.Abs(q)
                etemp = e
                e = d
                ' Falls back to golden section when the parabola is unreliable or leaves the
                ' bracket.
                If _
                  (Math.Abs(p) >= Math.Abs(0.5 * q * etemp) Or _
                   p <= q * (ax - Vx) Or _
                   p >= q * (cx - Vx)) Then
                    GoTo L_1
                End If
                d = p / q
                u = Vx + d
                If (u - ax < TOL2 Or cx - u < TOL2) Then
                    If Xm - Vx < 0.0# Then
                        d = -Math.Abs(TOL1)
                    Else
                        d = Math.Abs(TOL1)
                    End If
                End If
                GoTo L_2
            End If
L_1:
            If (Vx >= Xm) Then
                e = ax - Vx
            Else
                e = cx - Vx
            End If
            d = CGOLD * e
L_2:
            If (Math.Abs(d) >= TOL1) Then
                u = Vx + d
            ElseIf (d < 0.0#) Then
                u = Vx - Math.Abs(TOL1)
            Else
                u = Vx + Math.Abs(TOL1)
            End If
            ' Each trial overwrites Density, so its final value comes from the last u evaluated.
            HypothesisCalculator.ComputeScoreSum(u, P2, fu, Density)
            fu = -fu
            If (fu <= fx) Then
                If (u >= Vx) Then
                    ax = Vx
                Else
                    cx = Vx
                End If
                v = w
                fv = fw
                w = Vx
                fw = fx
                Vx = u
                fx = fu
            Else
                If (u < Vx) Then
                    ax = u
                Else
                    cx = u
                End If
                If (fu <= fw Or w = Vx) Then
                    v = w
                    fv = fw
                    w = u
                    fw = fu
                ElseIf (fu <= fv Or v = Vx Or v = w) Then
                    v = u
                    fv = fu
                End If
            End If
        Next i
        ' Returns the best location and the maximum, negated back.
        XOpt = Vx
        FOpt = -fx
    End Sub

End Module
End Namespace
