Namespace Reporting
Module ArimaLikelihood

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   CONDITIONAL SUM OF SQUARES WITH BACKFORECASTING
    Sub EvaluateSumOfSquares(ByRef Residuals As Double(), ByRef Series As Double(), ByRef BackResiduals As Double(), ByRef Ar As Double(), ByRef SeasonalAr As Double(), ByRef Ma As Double(), ByRef SeasonalMa As Double(), ByRef Period As Integer, ByRef Offset As Integer, ByRef Count As Integer, ByRef Iteration As Integer, ByRef BackcastCount As Integer, ByRef ArOrder As Integer, ByRef MaOrder As Integer, ByRef SeasonalArOrder As Integer, ByRef SeasonalMaOrder As Integer, ByRef SumOfSquares As Double)
        ' This Subroutine computes the sum of squared residuals of the seasonal ARIMA model.
        ' The backward residuals are computed first, then the values before the start of the
        ' series are backforecast and finally the forward residuals are accumulated.
        '  ===================================================================================================
        '  VARIABLE        IN/OUT TYPE     DESCRIPTION
        '  ===================================================================================================
        '  Residuals       OUT    double   Forward residuals
        '  Series          IN/OUT double   The series; the backforecast values are stored before the start
        '  BackResiduals   OUT    double   Backward residuals
        '  Ar, SeasonalAr  IN     double   AR and seasonal AR coefficients
        '  Ma, SeasonalMa  IN     double   MA and seasonal MA coefficients
        '  Period          IN     Int32    Seasonal period
        '  Offset          IN     Int32    Index of the last backforecast value
        '  Count           IN     Int32    Length of the given series
        '  BackcastCount   IN     Int32    Number of backforecast values
        '  SumOfSquares    OUT    double   Sum of squared residuals (-100 when the residuals overflow)
        '***********************************************************************************************
        ' Variables declaration and allocation
        Ar(0) = -1.0R
        ' The lag-0 terms are set to -1 so that table entry (0,0) is 1 and entries (j,0) are
        ' -Ar(j) or -Ma(j). This lets the seasonal path reproduce the nonseasonal signs. The
        ' caller's arrays keep -1 at index 0 after return.
        Ma(0) = -1.0R
        SeasonalAr(0) = -1.0R
        SeasonalMa(0) = -1.0R
        Dim k As Integer = SeasonalArOrder + SeasonalMaOrder
        Dim mm As Integer, i As Integer
        Dim HTA(MaOrder, SeasonalMaOrder) As Double, HTG(ArOrder, SeasonalArOrder) As Double
        For mm = 0 To ArOrder
            For i = 0 To SeasonalArOrder
                HTG(mm, i) = Ar(mm) * SeasonalAr(i)
            Next i
        Next mm
        For mm = 0 To MaOrder
            For i = 0 To SeasonalMaOrder
                HTA(mm, i) = Ma(mm) * SeasonalMa(i)
            Next i
        Next mm
        Dim t As Integer, j As Integer, njs As Integer, l As Integer
        ' The start index makes the highest lag read, mm + ArOrder + SeasonalArOrder*Period, equal
        ' Count + Offset, the last observation. Running backwards means each BackResiduals(mm + j)
        ' used here has already been computed, except entries past the starting index, which this
        ' routine does not write.
        t = Count - ArOrder - SeasonalArOrder * Period
        Do While (t >= 1)
            mm = t + Offset
            ' k = 0 means there are no seasonal terms. The table branch would give the same result
            ' here without needing the products.
            If (k = 0) Then                             'in NO SEASONALITY case
                BackResiduals(mm) = Series(mm)
                For j = 1 To ArOrder
                    BackResiduals(mm) = BackResiduals(mm) - Ar(j) * Series(mm + j)
                Next j
                For j = 1 To MaOrder
                    BackResiduals(mm) = BackResiduals(mm) + Ma(j) * BackResiduals(mm + j)
                Next j
            Else                                        'in SEASONALITY case
                BackResiduals(mm) = 0
                For i = 0 To SeasonalArOrder
                    njs = mm + i * Period
                    For j = 0 To ArOrder
                        BackResiduals(mm) = BackResiduals(mm) + HTG(j, i) * Series(njs + j)
                    Next j
                Next i
                For i = 0 To SeasonalMaOrder
                    njs = mm + i * Period
                    For j = 0 To MaOrder
                        ' The (0,0) term is the residual being computed, so it is skipped.
                        If ((j + i) > 0) Then BackResiduals(mm) = BackResiduals(mm) - HTA(j, i) * BackResiduals(njs + j)
                    Next j
                Next i
            End If
            t = t - 1
        Loop
        ' This writes BackcastCount + 1 values, from Series(Offset) down to Series(Offset -
        ' BackcastCount), each from later values already known. Example: Offset = 10 and
        ' BackcastCount = 10 fill indices 0 to 10, and the observations sit at 11 to Count + 10.
        For t = 0 To 0 - BackcastCount Step -1
            mm = t + Offset
            If (k = 0) Then
                Series(mm) = BackResiduals(mm)
                For j = 1 To ArOrder
                    Series(mm) = Series(mm) + Ar(j) * Series(mm + j)
                Next j
                For j = 1 To MaOrder
                    Series(mm) = Series(mm) - Ma(j) * BackResiduals(mm + j)
                Next j
            Else
                Series(mm) = 0
                For i = 0 To SeasonalArOrder
                    njs = mm + i * Period
                    For j = 0 To ArOrder
                        Series(mm) = Series(mm) - HTG(j, i) * Series(njs + j)
                    Next j
                Next i
                For i = 0 To SeasonalMaOrder
                    njs = mm + i * Period
                    For j = 0 To MaOrder
                        If ((j + i) > 0) Then
                            Series(mm) = Series(mm) + HTA(j, i) * BackResiduals(njs + j)
                        End If
                    Next j
                Next i
            End If
        Next t
        SumOfSquares = 0
        ' The loop starts one past the oldest backforecast, at Offset + 1 - BackcastCount.
        For t = 1 - BackcastCount To Count
            mm = t + Offset
            If (k = 0) Then
                Residuals(mm) = Series(mm)
                ' The test applies to the raw series value, before the AR and MA terms, and only
                ' on the nonseasonal path. A real sum of squares is never negative, so -100 can be
                ' told apart from one. Residuals past this point are left unwritten.
                If (System.Math.Abs(Residuals(mm)) > 10 ^ 20) Then
                    SumOfSquares = -100
                    Exit Sub
                End If
                For j = 1 To ArOrder
                    l = mm - j
                    ' Lags at index 0 or below are dropped, which treats values before the array
                    ' start as zero.
                    If (l > 0) Then Residuals(mm) = Residuals(mm) - Ar(j) * Series(l)
                Next j
                For j = 1 To MaOrder
                    l = mm - j
                    If (l > 0) Then Residuals(mm) = Residuals(mm) + Ma(j) * Residuals(l)
                Next j
            Else
                Residuals(mm) = 0
                For i = 0 To SeasonalArOrder
                    njs = mm - i * Period
                    For j = 0 To ArOrder
                        l = njs - j
                        If (l > 0) Then Residuals(mm) = Residuals(mm) + HTG(j, i) * Series(l)
                    Next j
                Next i
                For i = 0 To SeasonalMaOrder
                    njs = mm - i * Period
                    For j = 0 To MaOrder
                        If ((j + i) > 0) Then
                            l = njs - j
                            If (l > 0) Then Residuals(mm) = Residuals(mm) - HTA(j, i) * Residuals(l)
                        End If
                    Next j
                Next i
            End If
            SumOfSquares = SumOfSquares + Residuals(mm) * Residuals(mm)
        Next t
    End Sub
    ''''''''''''''''''''''' DESCRIPTION for VARIOUS necessary polynomials '''''''''''''''''''''''''''''''''''
    '  Field/Var          IN/OUT   TYPE       DESCRIPTION
    '  PsiCount           IN       Integer    Number of psi weights to compute
    '  ArOrder, MaOrder   IN       Integer    Orders of the nonseasonal AR and MA polynomials
    '  SeasonalArOrder    IN       Integer    Order of the seasonal AR polynomial
    '  SeasonalMaOrder    IN       Integer    Order of the seasonal MA polynomial
    '  Differencing       IN       Integer    Order of nonseasonal differencing
    '  SeasonalDifferencing IN     Integer    Order of seasonal differencing
    '  Period             IN       Integer    Seasonal period
    '  FullArOrder        OUT      Integer    Order of the full AR polynomial (including differencing)
    '  FullMaOrder        OUT      Integer    Order of the full MA polynomial
    '  Psi                OUT      double     The psi weights
    '  FullAr, FullMa     OUT      double     Coefficients of the full AR and MA polynomials
    Sub BuildArimaPolynomials(ByRef PsiCount As Integer, ByRef ArOrder As Integer, ByRef SeasonalArOrder As Integer, ByRef Differencing As Integer, ByRef SeasonalDifferencing As Integer, ByRef Period As Integer, ByRef MaOrder As Integer, ByRef SeasonalMaOrder As Integer, ByRef FullArOrder As Integer, ByRef FullMaOrder As Integer, ByRef Ar As Double(), ByRef SeasonalAr As Double(), ByRef Ma As Double(), ByRef SeasonalMa As Double(), ByRef Psi As Double(), ByRef FullAr As Double(), ByRef FullMa As Double())
        ' INITIALIZE all arrays
        Ar(0) = 1.0
        SeasonalAr(0) = 1.0
        FullAr(0) = 1.0
        Ma(0) = 1.0
        SeasonalMa(0) = 1.0
        FullMa(0) = 1.0
        Psi(0) = 1.0
        ' MULTIPLY polynomials
        PrepareSeasonalPolynomials(ArOrder, Differencing, SeasonalArOrder, SeasonalDifferencing, Period, Ar, SeasonalAr, FullArOrder, FullAr)
        Dim jj As Integer, mm As Integer, pwa As Double, pwd As Double
        ' The MA side takes no differencing, so FullMaOrder = MaOrder + SeasonalMaOrder*Period.
        PrepareSeasonalPolynomials(MaOrder, 0, SeasonalMaOrder, 0, Period, Ma, SeasonalMa, FullMaOrder, FullMa)
        ' Psi(jj) adds onto its current value, so Psi(1) to Psi(PsiCount) must be zero on entry.
        ' Example: phi = 0.5, theta = 0.3 gives FullAr = {1, -0.5} and FullMa = {1, -0.3}, so psi1
        ' = 0.5 - 0.3 = 0.2 and psi2 = 0.5 * 0.2 = 0.1.
        For jj = 1 To PsiCount                                  'compute the psi weights
            For mm = 1 To FullArOrder
                If ((mm > 0) And (mm <= FullArOrder)) Then
                    pwa = -FullAr(mm)
                Else
                    pwa = 0.0
                End If
                If ((jj - mm) >= 0) Then                        'NOTE the sign below:
                    pwd = Psi(jj - mm)
                Else
                    pwd = 0
                End If
                Psi(jj) = Psi(jj) + pwa * pwd
            Next mm
            If ((jj > 0) And (jj <= FullMaOrder)) Then
                Psi(jj) = Psi(jj) + FullMa(jj)
            End If
        Next jj
        ' This runs only after the psi weights, which need the 1 - phi*B signs. Afterwards FullAr
        ' and FullMa hold the lag coefficients with flipped signs, giving {1, 0.5} and {1, 0.3} in
        ' the example above.
        For mm = 1 To FullArOrder                               'Reverse sign due to move of MA to RHS
            FullAr(mm) = -FullAr(mm)
        Next mm
        For mm = 1 To FullMaOrder
            FullMa(mm) = -FullMa(mm)
        Next mm
    End Sub        'SARMaTRAM
    Sub PrepareSeasonalPolynomials(ByRef ArOrder As Integer, ByRef Differencing As Integer, ByRef SeasonalArOrder As Integer, ByRef SeasonalDifferencing As Integer, ByRef Period As Integer, ByRef Ar As Double(), ByRef SeasonalAr As Double(), ByRef ResultOrder As Integer, ByRef Result As Double())
        ' Multiplies the differencing polynomials (1-B)^d, (1-B^s)^D with the AR and seasonal AR polynomials
        Dim diffOrder As Integer, seasonalDiffOrder As Integer, k As Integer
        ' This bounds both the AR product order and the differencing product order, so every index
        ' into the three local arrays stays in range. Result needs size + 1 entries. Example: p =
        ' 1, d = 1, D = 1, s = 12, P = 0 gives 14.
        Dim size As Integer = Period * SeasonalDifferencing + Differencing + ArOrder + SeasonalArOrder * Period
        Dim diffProductOrder As Integer, arProductOrder As Integer
        Dim work(size) As Double
        Dim seasonalDiff(size) As Double
        Dim diffProduct(size) As Double
        FillBinomialCoefficients(Differencing, 1, diffOrder, work)
        FillBinomialCoefficients(SeasonalDifferencing, Period, seasonalDiffOrder, seasonalDiff)
        ' Must run before the AR product below, because that call writes its output into work and
        ' would overwrite the (1-B)^d coefficients this product still reads.
        ConvolvePolynomials(diffOrder, 1, work, seasonalDiffOrder, 1, seasonalDiff, diffProductOrder, diffProduct)
        ' The AR coefficients are negated so the product comes out as 1 - phi1*B - ..., the form
        ' multiplied by the differencing polynomial. The loops below restore them, and index 0 is
        ' never touched.
        For k = 1 To ArOrder
            Ar(k) = -Ar(k)
        Next k
        For k = 1 To SeasonalArOrder
            SeasonalAr(k) = -SeasonalAr(k)
        Next k
        ConvolvePolynomials(ArOrder, 1, Ar, SeasonalArOrder, Period, SeasonalAr, arProductOrder, work)
        For k = 1 To ArOrder
            Ar(k) = -Ar(k)
        Next k
        For k = 1 To SeasonalArOrder
            SeasonalAr(k) = -SeasonalAr(k)
        Next k
        ConvolvePolynomials(arProductOrder, 1, work, diffProductOrder, 1, diffProduct, ResultOrder, Result)
        Array.Clear(work, 0, work.Length)
        Array.Clear(seasonalDiff, 0, seasonalDiff.Length)
        Array.Clear(diffProduct, 0, diffProduct.Length)
    End Sub
    Sub ConvolvePolynomials(ByRef FirstOrder As Integer, ByRef FirstStep As Integer, ByRef FirstCoefficients As Double(), ByRef SecondOrder As Integer, ByRef SecondStep As Integer, ByRef SecondCoefficients As Double(), ByRef ProductOrder As Integer, ByRef Product As Double())
        ' DESCRIPTION
        ' INPUT:  FirstOrder = order of 1st polynomial
        '   FirstStep = lag spacing of the coefficients of the 1st polynomial
        '   FirstCoefficients = coefficients of the 1st polynomial
        '   SecondOrder = order of 2nd polynomial
        '   SecondStep = lag spacing of the coefficients of the 2nd polynomial
        '   SecondCoefficients = coefficients of the 2nd polynomial
        ' OUTPUT: ProductOrder = order of product polynomial
        '   Product = array (length = ProductOrder+1) of product coefficients corresponding to arguments b^i (i=0,...,ProductOrder)
        '
        ' INITIALIZE product
        ProductOrder = SecondStep * SecondOrder + FirstStep * FirstOrder
        Dim i As Integer, offset As Integer, l As Integer, k1 As Integer, y As Integer
        ' Only indices 0 to ProductOrder are zeroed, so Product must be a different array from
        ' both inputs and hold at least ProductOrder + 1 entries.
        For i = 0 To ProductOrder
            Product(i) = 0.0
        Next i
        ' ACCUMULATE the products of the coefficients
        For i = 0 To FirstOrder
            offset = i * FirstStep
            For l = 0 To SecondOrder
                ' Coefficient i of the first polynomial and l of the second land at lag
                ' i*FirstStep + l*SecondStep. This is how a polynomial in B^s is expanded.
                k1 = l * SecondStep : y = offset + k1 : Product(y) = Product(y) + FirstCoefficients(i) * SecondCoefficients(l)
            Next l
        Next i
    End Sub        'MULTIPLYPOLY
    Sub FillBinomialCoefficients(ByRef Degree As Integer, ByRef LagStep As Integer, ByRef ResultOrder As Integer, ByRef Coefficients As Double())
        ' INITIALIZE
        ResultOrder = Degree * LagStep
        ' CALCULATE coefficient of b^0
        Coefficients(0) = 1.0
        Dim coefficient As Double = 1.0
        ' CALCULATE coefficient of b^i
        Dim i As Integer, z As Integer
        ' Degree = 0 skips the loop, leaving the constant polynomial 1.
        For i = 1 To Degree
            z = i * LagStep
            ' This is the ratio of successive terms of (1 - B^LagStep)^Degree. Example: Degree = 2
            ' and LagStep = 12 give 1, -2, 1 at indices 0, 12 and 24. The indices in between are
            ' not written and must already be zero.
            coefficient = -coefficient * CType(Degree - i + 1, Double) / CType(i, Double)
            Coefficients(z) = coefficient
        Next i
    End Sub        ' ROOTPOLY
End Module
End Namespace
