' Builds the shared tables and tolerances for the multivariate normal and t integrations, and
' searches for the point where such an integral reaches a target probability. InitializeTables
' writes everything into the module-level _parameters. It resets the scratch arrays and scalar
' tolerances on every call, and builds the quadrature and coefficient tables only on the first
' call, guarded by InitFlag. FindRoot reads CCEps, DEps and MaxIters from there, and in this file
' only InitializeTables sets them, so it has to run first. FindRoot calls
' EvaluateStudentizedIntegral repeatedly and reports its outcome through a Status code, while
' UpperTailProbabilities converts values to upper tail normal probabilities one element at a time.
Namespace Reporting
Partial Module EigenSolver

    Public Sub InitializeTables()
        ' Initialization routine for the multivariate normal and multivariate t
        '   computations. It sets up the constants and quadrature tables used
        '   by the integration routines.

        ' _parameters.CCEps      - largest function error that is allowable in
        '                          the numerical algorithms used in the
        '                          multivariate normal and t integrations

        ' _parameters.DEps       - convergence criterion for the width of the
        '                          search interval in the iterative routines

        ' _parameters.MaxIters   - maximum number of iterations allowed in
        '                          iterative routines

        ' _parameters.PD         - number of points in the quadrature formulas
        ' _parameters.PH(I)      - quadrature points for the upper half. For the
        '                          lower half, they are the negatives.
        ' _parameters.WH(I)      - weight coefficients for the quadrature points.
        '                          They are the same for both halves.
        ' _parameters.ZH(I)      - quadrature points multiplied by SQRT(2)
        ' _parameters.WHLN(I)    - natural logarithms of the weights
        ' _parameters.PL(I)      - Legendre quadrature abscissae, PL(I + 24) = -PL(I)
        ' _parameters.WL(I)      - Legendre quadrature weight coefficients -
        '                          Symmetric

        Dim D As Integer

        _parameters.IFact = 1

        _parameters.Precision = 0

        ' These scalars are reset on every call, even after the tables exist, so a second call
        ' restores CCEps, DEps and MaxIters to these defaults.
        _parameters.DFErrorMax = 1000.0#
        _parameters.CCEps = 0.00002
        _parameters.DEps = 0.0005
        _parameters.MaxIters = 9
        _parameters.Sqr2 = ReportSettings.Sqrt2

        ' PD = 48 means 24 points per half; the tables below fill indices 1 to 48 and leave index
        ' 0 unused.
        _parameters.PD = 48
        _parameters.NDim = 100

        ' ReDim without Preserve reallocates A, B, C, Fact1 and Fact2 as fresh 101-element arrays
        ' (0 to NDim) holding default values on every call, so anything left by an earlier
        ' integration is discarded.
        ReDim _parameters.A(_parameters.NDim), _
              _parameters.B(_parameters.NDim), _
              _parameters.C(_parameters.NDim), _
              _parameters.Fact1(_parameters.NDim), _
              _parameters.Fact2(_parameters.NDim)

        ' InitFlag makes the table setup below run only once; later calls stop here, after the
        ' scalar and scratch resets.
        If _parameters.InitFlag = 1 Then Return

        _parameters.InitFlag = 1

        ReDim _parameters.Ph(0 To _parameters.PD)
        ReDim _parameters.Wh(0 To _parameters.PD)
        ReDim _parameters.WhLn(0 To _parameters.PD)
        ReDim _parameters.ZH(0 To _parameters.PD)
        ReDim _parameters.Pl(0 To _parameters.PD), _
              _parameters.Wl(0 To _parameters.PD)
        ' AH and Bh hold coefficient lists read by other routines; indices 1 to 7 and 1 to 12 are
        ' filled and index 0 stays unused.
        ReDim _parameters.AH(0 To 7)
        ReDim _parameters.Bh(0 To 12)

        _parameters.Ph(1) = 8.97531508193169
        _parameters.Ph(2) = 8.31075219070478
        _parameters.Ph(3) = 7.75929551976577
        _parameters.Ph(4) = 7.26604655416435
        _parameters.Ph(5) = 6.81006457807414
        _parameters.Ph(6) = 6.38056409618641
        _parameters.Ph(7) = 5.97107222501355
        _parameters.Ph(8) = 5.57731698122373
        _parameters.Ph(9) = 5.19628771879236
        _parameters.Ph(10) = 4.82575722813321
        _parameters.Ph(11) = 4.46401454693446
        _parameters.Ph(12) = 4.10970460356059
        _parameters.Ph(13) = 3.76172649022836
        _parameters.Ph(14) = 3.41916596936388
        _parameters.Ph(15) = 3.08124898864511
        _parameters.Ph(16) = 2.74730862482238
        _parameters.Ph(17) = 2.41676090487322
        _parameters.Ph(18) = 2.08908666094428
        _parameters.Ph(19) = 1.7638175798953
        _parameters.Ph(20) = 1.44052522013757
        _parameters.Ph(21) = 1.11881215240216
        _parameters.Ph(22) = 0.798304627778562
        _parameters.Ph(23) = 0.478646337594496
        _parameters.Ph(24) = 0.159492935848862

        _parameters.Wh(1) = 7.935551460774E-36
        _parameters.Wh(2) = 5.98461269331388E-31
        _parameters.Wh(3) = 3.68503608015067E-27
        _parameters.Wh(4) = 5.56457746890228E-24
        _parameters.Wh(5) = 3.18838732350514E-21
        _parameters.Wh(6) = 8.73015960118668E-19
        _parameters.Wh(7) = 1.31515962265841E-16
        _parameters.Wh(8) = 1.19758986547918E-14
        _parameters.Wh(9) = 7.04693258154589E-13
        _parameters.Wh(10) = 2.81529653783817E-11
        _parameters.Wh(11) = 7.93046749516538E-10
        _parameters.Wh(12) = 1.62251413589577E-08
        _parameters.Wh(13) = 2.46865899366975E-07
        _parameters.Wh(14) = 2.84725869173485E-06
        _parameters.Wh(15) = 2.52859902774849E-05
        _parameters.Wh(16) = 0.000175150431801173
        _parameters.Wh(17) = 0.000956392319819415
        _parameters.Wh(18) = 0.00415300491197755
        _parameters.Wh(19) = 0.0144449615749811
        _parameters.Wh(20) = 0.0404796769846038
        _parameters.Wh(21) = 0.0918222970792852
        _parameters.Wh(22) = 0.169204471945641
        _parameters.Wh(23) = 0.253961542664759
        _parameters.Wh(24) = 0.311001030377963

        ' Mirrors the upper half into indices 25 to 48: points change sign, while weights and
        ' their logs are copied. For example ZH(24) is about 1.41421 * 0.159493 = 0.22556 and
        ' ZH(48) is -0.22556, and WhLn(1) = ln(7.9356E-36) is about -80.8.
        For D = 1 To 24
            _parameters.Ph(D + 24) = -_parameters.Ph(D)
            _parameters.Wh(D + 24) = _parameters.Wh(D)
            _parameters.ZH(D) = _parameters.Sqr2 * _parameters.Ph(D)
            _parameters.ZH(D + 24) = -_parameters.ZH(D)
            _parameters.WhLn(D) = Math.Log(_parameters.Wh(D))
            _parameters.WhLn(D + 24) = _parameters.WhLn(D)
        Next D

        _parameters.Pl(1) = 0.998771007252426
        _parameters.Pl(2) = 0.993530172266351
        _parameters.Pl(3) = 0.984124583722827
        _parameters.Pl(4) = 0.970591592546247
        _parameters.Pl(5) = 0.952987703160431
        _parameters.Pl(6) = 0.931386690706554
        _parameters.Pl(7) = 0.90587913671557
        _parameters.Pl(8) = 0.876572020274248
        _parameters.Pl(9) = 0.843588261624393
        _parameters.Pl(10) = 0.807066204029443
        _parameters.Pl(11) = 0.76715903251574
        _parameters.Pl(12) = 0.724034130923815
        _parameters.Pl(13) = 0.677872379632664
        _parameters.Pl(14) = 0.628867396776514
        _parameters.Pl(15) = 0.577224726083973
        _parameters.Pl(16) = 0.523160974722233
        _parameters.Pl(17) = 0.466902904750958
        _parameters.Pl(18) = 0.408686481990717
        _parameters.Pl(19) = 0.348755886292161
        _parameters.Pl(20) = 0.287362487355456
        _parameters.Pl(21) = 0.224763790394689
        _parameters.Pl(22) = 0.161222356068892
        _parameters.Pl(23) = 0.0970046992094627
        _parameters.Pl(24) = 0.0323801709628694

        _parameters.Wl(1) = 0.00315334605230584
        _parameters.Wl(2) = 0.00732755390127626
        _parameters.Wl(3) = 0.0114772345792345
        _parameters.Wl(4) = 0.0155793157229438
        _parameters.Wl(5) = 0.0196161604573555
        _parameters.Wl(6) = 0.0235707608393244
        _parameters.Wl(7) = 0.0274265097083569
        _parameters.Wl(8) = 0.0311672278327981
        _parameters.Wl(9) = 0.0347772225647704
        _parameters.Wl(10) = 0.0382413510658307
        _parameters.Wl(11) = 0.0415450829434647
        _parameters.Wl(12) = 0.0446745608566943
        _parameters.Wl(13) = 0.0476166584924905
        _parameters.Wl(14) = 0.0503590355538545
        _parameters.Wl(15) = 0.0528901894851937
        _parameters.Wl(16) = 0.0551995036999842
        _parameters.Wl(17) = 0.0572772921004032
        _parameters.Wl(18) = 0.0591148396983956
        _parameters.Wl(19) = 0.0607044391658939
        _parameters.Wl(20) = 0.0620394231598927
        _parameters.Wl(21) = 0.063114192286254
        _parameters.Wl(22) = 0.0639242385846482
        _parameters.Wl(23) = 0.0644661644359501
        _parameters.Wl(24) = 0.0647376968126839

        ' Completes the Legendre table over indices 25 to 48 from the 24 values given above.
        For D = 1 To 24
            _parameters.Pl(D + 24) = -_parameters.Pl(D)
            _parameters.Wl(D + 24) = _parameters.Wl(D)
        Next D

        _parameters.AH(1) = 0.398942280444
        _parameters.AH(2) = 0.399903438504
        _parameters.AH(3) = 5.75885480458
        _parameters.AH(4) = 29.8213557808
        _parameters.AH(5) = 2.62433121679
        _parameters.AH(6) = 48.6959930692
        _parameters.AH(7) = 5.92885724438

        _parameters.Bh(1) = 0.398942280385
        _parameters.Bh(2) = 0.000000038052
        _parameters.Bh(3) = 1.00000615302
        _parameters.Bh(4) = 0.000398064794
        _parameters.Bh(5) = 1.98615381364
        _parameters.Bh(6) = 0.151679116635
        _parameters.Bh(7) = 5.29330324926
        _parameters.Bh(8) = 4.8385912808
        _parameters.Bh(9) = 15.1508972451
        _parameters.Bh(10) = 0.742380924027
        _parameters.Bh(11) = 30.789933034
        _parameters.Bh(12) = 3.99019417011

    End Sub

    ''' <summary>
    ''' All arguments are ByRef: LoLimit and HiLimit are narrowed in place and the caller sees their
    ''' final values, and Result, Status and Iterations are outputs. Status is 3 or 4 when an end
    ''' already meets Target within CCEps, -1 when ten narrowing tries fail to bracket, 1 when the
    ''' function value converges, 2 when the interval is narrower than 2 * DEps, and 5 when MaxIters
    ''' steps run out.
    ''' </summary>
    Public Sub FindRoot(ByRef Dimension As Integer, ByRef Kind As Integer, ByRef Target As Double, ByRef LoLimit As Double, ByRef HiLimit As Double, ByRef Result As Double, ByRef Status As Integer, ByRef Iterations As Integer)
        ' Searches between LoLimit and HiLimit for the point Result at which
        '   the integral reaches the probability Target, using a modified
        '   regula falsi iteration.

        Status = 0
        Iterations = 0
        Dim FLo, FHi, FMid As Double
        Dim Tries, Iter As Integer
        Dim SignOld, SignLo As Double
        ' Extra = -1 is passed unchanged to every evaluation.
        Dim Extra As Double = -1.0#
        Tries = 0

        ' Each pass evaluates both ends again, so the bracketing stage makes at most ten passes
        ' and 20 evaluations before giving up.
        Do
            FLo = EvaluateStudentizedIntegral(Dimension, Kind, LoLimit, Extra) - Target
            ' A low end already within CCEps of Target ends the search at once with Status 3,
            ' before the high end is evaluated.
            If Math.Abs(FLo) <= _parameters.CCEps Then
                Result = LoLimit
                Status = 3
                Return
            End If
            SignLo = MathHelper.FSign(1.0#, FLo)
            FHi = EvaluateStudentizedIntegral(Dimension, Kind, HiLimit, Extra) - Target
            If Math.Abs(FHi) <= _parameters.CCEps Then
                Result = HiLimit
                Status = 4
                Return
            End If
            ' Kind 2 skips the bracket test and proceeds even when both ends lie on the same side
            ' of Target; for any other Kind, FLo and FHi must differ in sign, meaning SignLo * FHi
            ' is not positive.
            If Kind = 2 OrElse Not (SignLo * FHi > 0.0#) Then Exit Do
            ' The limits do not bracket the root: narrow them and try again
            Status = -1
            Tries = Tries + 1
            If Tries >= 10 Then Return
            ' For positive limits this pulls both ends inward by one percent, so 1 and 3 become
            ' 1.01 and 2.97.
            LoLimit = LoLimit * 1.01
            HiLimit = HiLimit * 0.99
        Loop

        ' Starting with FMid = FLo makes the first sign comparison use the low end's sign.
        Result = LoLimit
        FMid = FLo
        For Iter = 1 To _parameters.MaxIters
            If Math.Abs(FMid) <= _parameters.CCEps Then
                Status = 1
                Return
            End If
            ' Half the interval width is compared with DEps, so with DEps = 0.0005 the search
            ' stops once the ends are within 0.001 of each other.
            If Math.Abs(HiLimit - LoLimit) / 2.0# <= _parameters.DEps Then
                Status = 2
                Return
            End If
            ' Secant point through the two ends. With LoLimit 0, HiLimit 2, FLo -1 and FHi 1 it
            ' gives (-1 * 2 - 1 * 0) / (-1 - 1) = 1.
            Result = (FLo * HiLimit - FHi * LoLimit) / (FLo - FHi)
            SignOld = MathHelper.FSign(1.0#, FMid)
            FMid = EvaluateStudentizedIntegral(Dimension, Kind, Result, Extra) - Target
            ' Iterations counts only the evaluations made inside this loop, not those of the
            ' bracketing stage.
            Iterations = Iter
            ' SignLo stays fixed from the start, so a point on the same side as the original low
            ' end replaces the low end, and any other point replaces the high end. When two
            ' successive points fall on the same side, the function value kept at the opposite end
            ' is halved, which pulls the next secant point toward that end instead of creeping in
            ' from one side.
            If SignLo * FMid >= 0.0# Then
                LoLimit = Result
                FLo = FMid
                If FMid * SignOld > 0.0# Then FHi = FHi / 2.0#
            Else
                HiLimit = Result
                FHi = FMid
                If FMid * SignOld > 0.0# Then FLo = FLo / 2.0#
            End If
        Next Iter
        ' All MaxIters steps ran without meeting either tolerance. Status 5 marks this case, and
        ' Result holds the last estimate.
        Status = 5
    End Sub

    Public Sub UpperTailProbabilities(ByRef Count As Integer, ByRef Values() As Double, ByRef Probs() As Double, ByRef Method As Integer)
        ' Upper tail normal probabilities of Values(1) .. Values(Count)
        Dim J As Integer
        If Method = 0 Then
            ' Index 0 is never read or written; Probs needs room up to index Count, and a Count
            ' below 1 leaves it untouched.
            For J = 1 To Count
                Probs(J) = 1.0# - NormalDistribution.NormalCdf(Values(J))
            Next J
        Else
            For J = 1 To Count
                Probs(J) = 1.0# - NormalDistribution.NormalCdf(Values(J))
            Next J
        End If
    End Sub
End Module
End Namespace
