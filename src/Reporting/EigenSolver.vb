' Builds the shared coefficients for a comparison of t groups, the last being the control, and
' evaluates multiple integrals of upper-tail probabilities over those coefficients.
' InitializeFactors is the entry point: it fills _parameters with the error degrees of freedom,
' their log-gamma term and per-group coefficients A, B and C, gets two bounds from UpdateBounds
' and passes them to FindRoot, whose result becomes EffeS. EvaluateIntegral sums over quadrature
' nodes held in _parameters. EvaluateStudentizedIntegral either calls it directly or averages it
' over a chi-based scale variable. All methods share _parameters, so InitializeFactors must run
' before the two integrals.
Imports System.Math
Namespace Reporting
Partial Module EigenSolver

    ''' <summary>
    ''' Shared by every method here and filled by InitializeTables and InitializeFactors. It holds
    ''' the node and weight arrays ZH/Wh and Pl/Wl, their count PD, and DFerror with its derived
    ''' values.
    ''' </summary>
    Private _parameters As PowerModel.MCProbType

    ''' <summary>
    ''' Fills the module-level _parameters that EvaluateIntegral and EvaluateStudentizedIntegral read, so this
    ''' must run first. n is read from index 1 to t, and group t is the control.
    ''' </summary>
    Public Sub InitializeFactors(ByRef m As Integer, ByRef t As Integer, ByRef c As _
        Double, ByRef n() As Integer, ByRef EffeS As Double)

        Dim qq, qc As Double
        Dim Fact3 As Double
        Dim NumeroVar, NumCont As Integer
        Dim CCFF, CCFI As Integer
        Dim i, z, ModDunnett, FaSto As Integer

        InitializeTables()
        ' Number of non-control groups, so the coefficient loop below skips group t.
        ModDunnett = t - 1
        Select Case m
            Case 1
                FaSto = 2
                NumeroVar = 1
                ' All pairs of t groups: for t = 4, 4*3/2 = 6. The other cases compare each group
                ' with the control only, giving t-1.
                NumCont = CInt((t * (t - 1)) / 2)
            Case 2
                FaSto = 1
                NumeroVar = 2
                NumCont = t - 1
            Case Else
                FaSto = 2
                NumeroVar = 4
                NumCont = t - 1
        End Select
        InitializeTables()
        ' Pooled error degrees of freedom, the sum of n(z)-1: n = 10, 10, 10 gives 27.
        _parameters.DFerror = 0.0
        For z = 1 To t
            _parameters.DFerror = _parameters.DFerror + (n(z) - 1)
        Next z
        _parameters.DFError2 = _parameters.DFerror / 2
        ' Cached so EvaluateStudentizedIntegral does not recompute log Gamma(DFerror/2) at every
        ' node.
        _parameters.LGDFE = MathHelper.LogGamma(_parameters.DFError2)
        For i = 1 To ModDunnett
            If m > 1 Then
                ' Weight of group i against the control: with n(i) = n(t) = 10 it is sqrt(0.5) =
                ' 0.7071, the same value the m = 1 branch uses.
                _parameters.Fact1(i) = Sqrt(n(i) / (n(i) + n(t)))
            Else
                _parameters.Fact1(i) = 1 / _parameters.Sqr2
            End If
            _parameters.A(i) = _parameters.Fact1(i)
            ' C rescales a node into an argument for UpperTailProbabilities. With A = 0.7071, C =
            ' 1/sqrt(0.5) = 1.4142. In the IFact = 2 branch, A^2 + B^2 must stay below 1 or the
            ' square root fails.
            If _parameters.IFact <> 2 Then
                _parameters.C(i) = 1.0 / (Sqrt(1.0 - (_parameters.A(i) * _parameters.A(i))))
            Else
                _parameters.B(i) = _parameters.Fact2(i)
                _parameters.C(i) = 1.0 / (Sqrt(1.0 - _parameters.A(i) * _parameters.A(i) - _
                                    _parameters.B(i) * _parameters.B(i)))
            End If
        Next i
        ' The comparison count is passed in UpdateBounds' t slot. qq receives the bound adjusted
        ' for that count (A there) and qc the unadjusted one (b there).
        Call UpdateBounds(NumCont, m, FaSto, c, qq, qc)
        If _parameters.IFact <> 2 Then
            Call FindRoot(NumeroVar, t, c, qq, qc, Fact3, CCFF, CCFI)
            EffeS = Fact3
        Else
            ' The IFact = 2 path always selects the two-dimensional grid case (NumVar 3), whatever
            ' m chose.
            Call FindRoot(3, t, c, qq, qc, Fact3, CCFF, CCFI)
            EffeS = Fact3
        End If
    End Sub

    ''' <summary>
    ''' Returns a weighted sum over nodes ZH and weights Wh, scaled by 1/sqrt(pi) for one dimension
    ''' and 1/pi for the 24 by 24 grid. g3*QQ1 is the shift applied to each node. NumVar 1 is
    ''' two-sided and uses only group 1, raised to the power t-1. NumVar 2 is one-sided and NumVar 4
    ''' two-sided, each a product over the t-1 groups. Any other NumVar returns 0.
    ''' </summary>
    Public Function EvaluateIntegral(ByRef NumVar As _
        Integer, ByRef t As Integer, ByRef g3 As Double, ByRef QQ1 As Double) As Double

        Dim Col, QW, temp As Double
        Dim NumV3, m1, Tra, j, i As Integer
        Dim J1, XMod, NumLim, i1, J3 As Integer
        Dim L1 As Double
        Dim SVPROD() As Double
        Dim AUXX() As Double
        Dim AUXFI() As Double
        Dim Integrando() As Double

        Select Case NumVar
        Case 1
            m1 = t - 1
            temp = g3 * QQ1
            ' Index 0 stays unused. The first PD slots hold unshifted arguments and the next PD
            ' slots hold shifted ones, so one call covers both.
            ReDim SVPROD(0 To _parameters.PD + _parameters.PD), _
                  AUXFI(0 To _parameters.PD + _parameters.PD)
            For i = 1 To _parameters.PD
                Col = _parameters.A(1) * _parameters.ZH(i)
                SVPROD(i) = -Col * _parameters.C(1)
                SVPROD(i + _parameters.PD) = -(Col - temp) * _parameters.C(1)
            Next i
            NumV3 = _parameters.PD + _parameters.PD
            UpperTailProbabilities(NumV3, SVPROD, AUXFI, _parameters.Precision)
            L1 = 0.0
            For i = 1 To _parameters.PD
                ' Each node gives the probability of lying between the two arguments. The same
                ' value stands for every one of the t-1 comparisons, hence the power m1.
                L1 = L1 + ((AUXFI(i) - AUXFI(i + _parameters.PD)) ^ m1 * _parameters.Wh(i))
            Next i
            L1 = t * L1
            EvaluateIntegral = L1 / Sqrt(3.14159265358979)
        Case 2
            ReDim SVPROD(0 To _parameters.PD), _
                  AUXX(0 To _parameters.PD + _parameters.PD), _
                  Integrando(0 To _parameters.PD)
            m1 = t - 1
            temp = g3 * QQ1
            For j = 1 To _parameters.PD
                Integrando(j) = 1
            Next j
            For Tra = 1 To m1
                For i = 1 To _parameters.PD
                    Col = _parameters.A(Tra) * _parameters.ZH(i)
                    SVPROD(i) = -(Col + temp) * _parameters.C(Tra)
                Next i
                ' Only the first PD slots of AUXX are filled here, although it is sized 2*PD.
                UpperTailProbabilities(_parameters.PD, SVPROD, AUXX, _parameters.Precision)
                For i = 1 To _parameters.PD
                    Integrando(i) = Integrando(i) * AUXX(i)
                Next i
            Next Tra
            L1 = 0.0
            For i = 1 To _parameters.PD
                L1 = L1 + Integrando(i) * _parameters.Wh(i)
            Next i
            EvaluateIntegral = L1 / Sqrt(3.14159265358979)
        Case 3
            ' Fixed 24 by 24 grid with 576 points, independent of PD. ZH and Wh therefore need at
            ' least 24 entries.
            XMod = 24 * 24
            NumLim = XMod + XMod
            J1 = XMod - 1
            ReDim SVPROD(0 To NumLim), _
                  AUXX(0 To NumLim), _
                  Integrando(0 To XMod)
            m1 = t - 1
            temp = g3 * QQ1
            NumV3 = XMod
            For j = 1 To XMod
                Integrando(j) = 1
            Next j
            For Tra = 1 To m1
                For j = 0 To J1
                    i1 = j Mod 24 + 1
                    ' Decodes flat index j into grid coordinates: j = 25 gives i1 = 26 mod 24...
                    ' i.e. 25 mod 24 + 1 = 2 and J3 = (26-2)/24 + 1 = 2. The division is exact, so
                    ' CInt does not round.
                    J3 = CInt((j + 1 - i1) / 24 + 1)
                    Col = _parameters.A(Tra) * _parameters.ZH(i1)
                    QW = _parameters.B(Tra) * _parameters.ZH(J3)
                    SVPROD(j + 1) = -(Col + QW + temp) * _parameters.C(Tra)
                    SVPROD(j + NumV3 + 1) = -(Col + QW - temp) * _parameters.C(Tra)
                Next j
                ' The first 576 outputs are upper bounds and the next 576 lower bounds. Their
                ' difference is the two-sided probability per grid point.
                UpperTailProbabilities(NumLim, SVPROD, AUXX, _parameters.Precision)
                For i = 1 To NumV3
                    Integrando(i) = Integrando(i) * (AUXX(i) - AUXX(i + NumV3))
                Next i
            Next Tra
            L1 = 0.0
            For j = 0 To J1
                i1 = j Mod 24 + 1
                J3 = CInt((j + 1 - i1) / 24 + 1)
                L1 = L1 + (Integrando(j + 1) * _parameters.Wh(i1)) * _parameters.Wh(J3)
            Next j
            EvaluateIntegral = L1 / 3.14159265358979
        Case 4
            ReDim SVPROD(0 To _parameters.PD + _parameters.PD), _
                  AUXX(0 To _parameters.PD + _parameters.PD), _
                  Integrando(0 To _parameters.PD)
            m1 = t - 1
            temp = g3 * QQ1
            For j = 1 To _parameters.PD
                Integrando(j) = 1
            Next j
            For Tra = 1 To m1
                For i = 1 To _parameters.PD
                    Col = _parameters.A(Tra) * _parameters.ZH(i)
                    SVPROD(i) = -(Col + temp) * _parameters.C(Tra)
                    SVPROD(i + _parameters.PD) = -(Col - temp) * _parameters.C(Tra)
                Next i
                NumV3 = _parameters.PD + _parameters.PD
                UpperTailProbabilities(NumV3, SVPROD, AUXX, _parameters.Precision)
                For i = 1 To _parameters.PD
                    Integrando(i) = Integrando(i) * (AUXX(i) - AUXX(i + _parameters.PD))
                Next i
            Next Tra
            L1 = 0.0
            For i = 1 To _parameters.PD
                L1 = L1 + Integrando(i) * _parameters.Wh(i)
            Next i
            EvaluateIntegral = L1 / Sqrt(3.14159265358979)
        Case Else
            EvaluateIntegral = 0.0
        End Select
    End Function

    ''' <summary>
    ''' Absolute value of the t quantile at a1/2 with ca2 degrees of freedom. a1 = 0.05 uses the
    ''' 0.025 quantile, so the result is positive whatever sign TQuantile returns.
    ''' </summary>
    Public Function HalfAbsValue(ByRef a1 As Double, ByRef ca2 As Double) As Double
        Dim Z1, t1 As Double
        t1 = a1 / 2.0
        Z1 = Math.Abs(NormalDistribution.TQuantile(t1, ca2))
        HalfAbsValue = Z1
    End Function

    ''' <summary>
    ''' Parameter t here is a count of comparisons, not of groups. Above DFErrorMax, normal
    ''' quantiles replace t quantiles. b is the unadjusted bound and A the bound adjusted for t
    ''' comparisons. For m = 1 with FaSto = 1 neither output is set. c must be positive for Log.
    ''' </summary>
    Public Sub UpdateBounds(ByRef t As Integer, ByRef m As Integer, ByRef FaSto As Integer, _
        ByRef c As Double, ByRef A As Double, ByRef b As Double)
        Dim Y As Double

        Select Case m
            Case 1
                If FaSto <> 1 Then
                    If _parameters.DFerror > _parameters.DFErrorMax Then
                        b = NormalDistribution.ComputeNormalQuantile(0.5 + 0.5 * c)
                        ' Exp(Log(c)/t) is c^(1/t). For c = 0.95 and t = 3 that is 0.98305, so A
                        ' is the normal quantile at 0.99153.
                        A = NormalDistribution.ComputeNormalQuantile(0.5 + 0.5 * Exp(Log(c) / t))
                    Else
                        b = HalfAbsValue(1.0 - c, _parameters.DFerror)
                        A = HalfAbsValue(1.0 - Exp(Log(c) / t), _parameters.DFerror)
                    End If
                End If
            Case Else
                If FaSto = 1 Then
                    If _parameters.DFerror > _parameters.DFErrorMax Then
                        b = NormalDistribution.ComputeNormalQuantile(c)
                        A = NormalDistribution.ComputeNormalQuantile(1.0 - (1.0 - c) / t)
                    Else
                        ' One-sided case: Y = 2(1-c), which HalfAbsValue halves back to 1-c.
                        ' Dividing by t splits the tail evenly among comparisons.
                        Y = 2.0 - c - c
                        b = HalfAbsValue(Y, _parameters.DFerror)
                        Y = Y / t
                        A = HalfAbsValue(Y, _parameters.DFerror)
                    End If
                Else
                    If _parameters.DFerror > _parameters.DFErrorMax Then
                        b = NormalDistribution.ComputeNormalQuantile(0.5 + 0.5 * c)
                        ' Two-sided case: for c = 0.95 and t = 2, b uses tail 0.025 and A uses
                        ' 0.0125.
                        A = NormalDistribution.ComputeNormalQuantile(1.0 - 0.5 * (1.0 - c) / t)
                    Else
                        Y = 1.0 - c
                        b = HalfAbsValue(Y, _parameters.DFerror)
                        Y = Y / t
                        A = HalfAbsValue(Y, _parameters.DFerror)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Integrates EvaluateIntegral, with b scaled by R6, against the density of Y where 2Y^2 is
    ''' chi-square with DFerror degrees of freedom. A negative ppp sets the upper limit from the
    ''' 0.999995 quantile.
    ''' </summary>
    Public Function EvaluateStudentizedIntegral(ByRef NumVar As Integer, ByRef t As Integer, ByRef b _
        As Double, ByRef ppp As Double) As Double
        Const eps1 As Double = 0.000005
        Const eps2 As Double = 0.999995
        Dim RING, RGL1, R5, R6, RC1, RC2, TT, AAY As Double
        Dim Y As Double
        Dim j As Integer

        RING = Sqrt(_parameters.DFerror)
        If _parameters.DFerror > _parameters.DFErrorMax Then
            ' For large DFerror the scale is treated as fixed, so the inner integral is taken with
            ' QQ1 = 1.
            Return EvaluateIntegral(NumVar, t, b, 1)
        Else
            Dim QI1, M1, Q As Double
            M1 = _parameters.DFError2
            Q = _parameters.LGDFE
            ' Lower limit, from the 0.000005 chi-square quantile, which cuts off the near-zero
            ' tail.
            QI1 = Sqrt(0.5 * NormalDistribution.ChiSquareQuantile(eps1, _parameters.DFerror))
            If ppp >= 0.0 Then
                AAY = ppp
            Else
                AAY = Sqrt(0.5 * NormalDistribution.ChiSquareQuantile(eps2, _parameters.DFerror))
            End If
            Dim bb As Double
            bb = AAY - QI1
            RC2 = 0.5 * bb
            RC1 = 0.0
            For j = 1 To _parameters.PD
                ' Maps Pl from [-1, 1] onto [QI1, AAY]: Pl = -1 gives QI1 and Pl = 1 gives AAY.
                Y = RC2 * (1.0 + _parameters.Pl(j)) + QI1
                ' sqrt(2)*Y/sqrt(DFerror) equals sqrt(X/DFerror) for X = 2Y^2, the scale that
                ' multiplies b inside EvaluateIntegral.
                R6 = _parameters.Sqr2 * Y / RING
                R5 = EvaluateIntegral(NumVar, t, b, R6)
                RGL1 = (_parameters.DFerror - 1.0) * Log(Y) - (Y * Y) - Q
                ' 2*exp(RGL1) is the density of Y. Using the full width bb instead of the
                ' half-width RC2 supplies that factor 2 along with the interval's Jacobian.
                TT = R5 * Math.Exp(RGL1) * bb * _parameters.Wl(j)
                RC1 = RC1 + TT
            Next j
            EvaluateStudentizedIntegral = RC1
        End If
    End Function

End Module
End Namespace
