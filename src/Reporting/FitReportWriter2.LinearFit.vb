' Fits a model that is linear in its parameters by least squares, then turns the result into
' report text and bounded parameter values. SolveRegression reads the observations once. It keeps
' running means and a triangular sums-of-squares-and-cross-products matrix, then solves by
' elimination and back substitution. It shifts the coefficients so that Beta(1) is the intercept
' and gives every parameter wide bounds. BuildEquation reads that shifted Beta layout to write the
' model text into D.Mdl. ApplyParameterBounds clamps flagged parameters to their bounds and logs
' notes through AddIterLine, which grows the Iter array. All of these routines share state only
' through the CFitType passed ByRef.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2
    ''' <summary>
    ''' On success Beta(1) is the intercept and Beta(2..NumXs+1) are the term coefficients. It stops
    ''' early with D.FormError set if a variable has near-zero spread or there are too few usable
    ''' rows.
    ''' </summary>
    Private Sub SolveRegression(ByRef D As FitModels.CFitType)
        Dim K, L, M, Q, R, S As Integer
        Dim X, Y, W, Lambda As Double

        D.numXys = D.NumXs + 1
        ' This is the size of a triangle of numXys columns including the diagonal,
        ' numXys*(numXys+1)/2. For example, NumXs = 2 gives numXys = 3 and M = 6.
        M = (D.numXys * (D.numXys - 1)) / 2 + D.numXys
        ReDim D.SSCP(M), D.Jacobian(D.numXys)
        D.N = 0
        Dim G(D.numXys) As Double
        For K = 1 To D.FPT.NumObs
            If K Mod 100 = 0 Then ProgressReporter.DoEvents()

            Y = D.YTran(K) : X = D.XTran(K)
            ' The value -1.7E+308 marks a missing or failed value, so a row with such an X or Y
            ' never reaches the accumulators.
            If X <> -1.7E+308 And Y <> -1.7E+308 Then
                S = 0

                Select Case D.FPT.ModelClass
                    Case 0
                        For R = 1 To D.NumXs
                            L = D.FPT.Model1(R)
                            G(R) = GroupUpdater.TransformValue(D.FPT.Inn(L), X, D.FPT.Add(L), D.FPT.Mult(L))
                            If G(R) = -1.7E+308 Then S = 1
                        Next R
                    Case 1
                        For R = 1 To D.NumXs
                            L = D.FPT.Model1(R)
                            G(R) = GroupUpdater.TransformValue(D.FPT.Inn(L), X, D.FPT.Add(L), D.FPT.Mult(L))
                            If G(R) = -1.7E+308 Then S = 1
                        Next R
                    ' In class 2, terms whose index is above InnNumerLimit are multiplied by Y, so
                    ' their coefficient is fitted against Y times the transformed X. The sign of
                    ' those coefficients is flipped back after solving.
                    Case 2
                        For R = 1 To D.NumXs
                            L = D.FPT.Model1(R)
                            W = GroupUpdater.TransformValue(D.FPT.Inn(L), X, D.FPT.Add(L), D.FPT.Mult(L))
                            If W <> -1.7E+308 Then
                                If L <= D.FPT.InnNumerLimit Then
                                    G(R) = W
                                Else
                                    G(R) = Y * W
                                End If
                            Else
                                S = 1
                            End If
                        Next R
                End Select
                ' The last column holds Y as the dependent variable. If any term failed, that
                ' column gets the sentinel and the row is dropped.
                If S = 0 Then
                    G(D.numXys) = Y
                Else
                    G(D.numXys) = -1.7E+308
                End If
            Else
                G(D.numXys) = -1.7E+308
            End If
            ' Jacobian holds running means and SSCP holds centred cross-products, both updated one
            ' row at a time. For y values 4 then 6, the mean goes 4 → 5, and SSCP gains
            ' (2-1)*((6-4)/2)*(6-4) = 2, which equals (4-5)²+(6-5)².
            If G(D.numXys) <> -1.7E+308 Then
                D.N = D.N + 1
                W = D.N
                For R = 1 To D.numXys
                    Y = G(R)
                    If D.N > 1 Then
                        Lambda = (Y - D.Jacobian(R)) / W
                        X = (W - 1) * Lambda
                        ' This loop must read the old means Jacobian(L) for L ≥ R. Jacobian(R) is
                        ' updated only after it, so updating the mean earlier would bias the
                        ' cross-products.
                        For L = R To D.numXys
                            Q = CurveFitRoutines.arr2subLM(L, R)
                            D.SSCP(Q) = D.SSCP(Q) + X * (G(L) - D.Jacobian(L))
                        Next L
                    Else
                        Lambda = (Y - D.Jacobian(R)) / W
                    End If
                    D.Jacobian(R) = D.Jacobian(R) + Lambda
                Next R
            End If
        Next K
        D.NumObs = D.N
        ProgressReporter.DoEvents()
        D.numXys = D.NumXs + 1
        ReDim D.FPT.Beta(D.numXys), D.FPT.Gradient(M)

        ' A diagonal below Azero means a column, including Y, barely varies. The fit is refused,
        ' and the message includes K.
        For K = 1 To D.numXys
            If D.SSCP(CurveFitRoutines.arr2subLM(K, K)) < D.FPT.Azero Then
                D.FormError = StringTable.GetString(919419) & K & StringTable.GetString(924508)
                Exit Sub
            End If
        Next K
        ' The solve works on a copy in Gradient, so SSCP keeps its accumulated values until it is
        ' released below.
        L = CurveFitRoutines.arr2subLM(D.numXys, D.numXys)
        For R = 0 To L
            D.FPT.Gradient(R) = D.SSCP(R)
        Next R
        ' With fewer usable rows than NumXs+1 unknowns, the system is underdetermined.
        If D.N < D.NumXs + 1 Then
            D.FormError = StringTable.GetString(814469)
            Exit Sub
        End If
        ' Forward elimination on the triangular storage subtracts multiples of earlier columns.
        ' Because row numXys is included, the Y cross-products are reduced along with the
        ' predictors.
        For R = 2 To D.numXys
            S = R - 1
            For K = 1 To S
                M = CurveFitRoutines.arr2subLM(K, K)
                ' A pivot at or below Azero is set to zero and its multiplier to zero, which
                ' removes that column instead of dividing by a tiny number.
                If D.FPT.Gradient(M) <= D.FPT.Azero Then
                    D.FPT.Gradient(M) = 0.0
                    W = 0.0
                Else
                    L = CurveFitRoutines.arr2subLM(R, K)
                    W = D.FPT.Gradient(L) / D.FPT.Gradient(M)
                End If
                For Q = R To D.numXys
                    L = CurveFitRoutines.arr2subLM(Q, R)
                    M = CurveFitRoutines.arr2subLM(Q, K)
                    D.FPT.Gradient(L) = D.FPT.Gradient(L) - D.FPT.Gradient(M) * W
                Next Q
            Next K
        Next R
        ' Back substitution uses row numXys, the reduced Y cross-products, as the right-hand side.
        ' A term whose pivot was zeroed gets coefficient 0.
        For L = D.NumXs To 1 Step -1
            M = CurveFitRoutines.arr2subLM(L, L)
            D.FPT.Beta(L) = 0.0
            If D.FPT.Gradient(M) <= D.FPT.Azero Then
                D.FPT.Gradient(M) = 0.0
            Else
                D.FPT.Beta(L) = D.FPT.Gradient(CurveFitRoutines.arr2subLM(D.numXys, L)) / D.FPT.Gradient(M)
                If L <> D.NumXs Then
                    For K = L + 1 To D.NumXs
                        D.FPT.Beta(L) = D.FPT.Beta(L) - D.FPT.Beta(K) * D.FPT.Gradient(CurveFitRoutines.arr2subLM(K, L)) / D.FPT.Gradient(M)
                    Next K
                End If
            End If
        Next L
        ' Intercept = mean(Y) − Σ mean(Xk)·Beta(k). Coefficients smaller than Azero are forced to
        ' 0 first, so they add nothing here.
        D.FPT.Beta(0) = D.Jacobian(D.numXys)
        For K = 1 To D.NumXs
            If Math.Abs(D.FPT.Beta(K)) < D.FPT.Azero Then D.FPT.Beta(K) = 0.0
            D.FPT.Beta(0) = D.FPT.Beta(0) - D.Jacobian(K) * D.FPT.Beta(K)
        Next K
        ProgressReporter.DoEvents()
        If Math.Abs(D.FPT.Beta(0)) < D.FPT.Azero Then D.FPT.Beta(0) = 0.0
        ' The work arrays are shrunk once Beta is final.
        ReDim D.SSCP(0), D.Jacobian(0)
        ReDim D.FPT.Gradient(0)
        D.FPT.NumParms = D.NumXs + 1
        ' Bounds of ±1E+119 and FixedBound = 1 leave the fitted values effectively unclamped when
        ' ApplyParameterBounds runs.
        For R = 1 To D.FPT.NumParms
            D.LowerBound(R) = -1.0E+119
            D.UpperBound(R) = 1.0E+119
            D.FPT.FixedBound(R) = 1.0
        Next R
        ' The loop runs from the top down, so each Beta(R-1) is copied before it is overwritten.
        ' Denominator terms, those above InnNumerLimit, are negated to undo the Y-multiplied form
        ' used in class 2.
        For R = D.FPT.NumParms To 1 Step -1
            D.FPT.Beta(R) = D.FPT.Beta(R - 1)
            If D.FPT.Model1(R - 1) > D.FPT.InnNumerLimit Then
                D.FPT.Beta(R) = -D.FPT.Beta(R)
            End If
        Next R
        D.FPT.Beta(0) = 0.0
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds the fitted equation as text. R collects the numerator terms and S the denominator
    ''' terms. Beta(1) is the leading constant; when Dbl = 2, values are shown in single precision.
    ''' </summary>
    Private Sub BuildEquation(ByRef D As FitModels.CFitType)
        Dim S, R As String

        If D.Dbl = 2 Then
            R = CStr(CSng(D.FPT.Beta(1)))
        Else
            R = CStr(D.FPT.Beta(1))
        End If
        S = StringTable.GetString(28070) : Dim K As Integer = 1

        ' K follows the Beta index of each active term, starting after the constant in Beta(1).
        For M As Integer = 1 To D.FPT.InnLimit
            If D.FPT.Inn(M) > 0 Then
                K = K + 1 : Dim Q As String = D.FPT.LabTranX
                ' The argument text includes the multiplier and offset only when they differ from
                ' 1 and 0. It is enclosed in the bracketing strings only when one of them was
                ' added.
                If D.FPT.Mult(M) <> 1.0 Then Q = D.FPT.Mult(M) & StringTable.GetString(193246) & D.FPT.LabTranX
                If D.FPT.Add(M) <> 0.0 Then Q = Q & StringTable.GetString(433444) & D.FPT.Add(M)
                If Q <> D.FPT.LabTranX Then Q = StringTable.GetString(37189) & Q & StringTable.GetString(36888)
                Dim L As Integer = 0
                Dim N As String = ValueFormatter.ResolveLabel(L, D.FuncSym(D.FPT.Inn(M)), StringTable.GetString(3922), Q)
                ' Terms up to InnNumerLimit go to the numerator, and the rest go to the
                ' denominator.
                If M <= D.FPT.InnNumerLimit Then
                    ' The sign selects the separator string, and the magnitude is written as an
                    ' absolute value, so a minus is never doubled.
                    If D.FPT.Beta(K) < 0 Then
                        If D.Dbl = 2 Then
                            R = R & StringTable.GetString(924503) & Trim(CStr(Math.Abs(CSng(D.FPT.Beta(K))))) & StringTable.GetString(924466) & N
                        Else
                            R = R & StringTable.GetString(924503) & Trim(Math.Abs(D.FPT.Beta(K))) & StringTable.GetString(924466) & N
                        End If
                    Else
                        If D.Dbl = 2 Then
                            R = R & StringTable.GetString(924461) & Trim(CStr(Math.Abs(CSng(D.FPT.Beta(K))))) & StringTable.GetString(924466) & N
                        Else
                            R = R & StringTable.GetString(924461) & Trim(Math.Abs(D.FPT.Beta(K))) & StringTable.GetString(924466) & N
                        End If
                    End If
                Else
                    If D.FPT.Beta(K) < 0 Then
                        If D.Dbl = 2 Then
                            S = S & StringTable.GetString(924503) & Trim(CStr(Math.Abs(CSng(D.FPT.Beta(K))))) & StringTable.GetString(924466) & N
                        Else
                            S = S & StringTable.GetString(924503) & Trim(Math.Abs(D.FPT.Beta(K))) & StringTable.GetString(924466) & N
                        End If
                    Else
                        If D.Dbl = 2 Then
                            S = S & StringTable.GetString(924461) & Trim(CStr(Math.Abs(CSng(D.FPT.Beta(K))))) & StringTable.GetString(924466) & N
                        Else
                            S = S & StringTable.GetString(924461) & Trim(Math.Abs(D.FPT.Beta(K))) & StringTable.GetString(924466) & N
                        End If
                    End If
                End If
            End If
        Next M
        ' The numerator is wrapped together with the denominator only when S gained terms beyond
        ' its starting text.
        If S <> StringTable.GetString(28070) Then R = StringTable.GetString(37189) & R & StringTable.GetString(926095) & S & StringTable.GetString(36888)
        D.Mdl = StringTable.GetString(37189) & R & StringTable.GetString(36888)
        ValueFormatter.TrimText(D.Mdl, StringTable.GetString(50054)) : R = ""
    End Sub

    Private Sub ApplyParameterBounds(ByRef D As FitModels.CFitType)
        Dim K As Integer

        ' Every parameter starts as counted. Each one with a nonzero FixedBound is then removed
        ' from NumParmsNotMasked, and is added back only in the case below where both bounds are
        ' reached.
        D.StepSize = 0 : D.FPT.NumParmsNotMasked = D.FPT.NumParms
        For K = 1 To D.FPT.NumParms
            If D.FPT.FixedBound(K) <> 0.0 Then
                D.FPT.FixedBound(K) = 1.0 : D.FPT.NumParmsNotMasked = D.FPT.NumParmsNotMasked - 1
                ' A value at or below LowerBound is clamped to it, and -2 records that the lower
                ' bound was hit.
                If D.FPT.Beta(K) <= D.LowerBound(K) Then
                    If D.ShowIters = 1 Then
                        AddIterLine(D)
                        D.Iter(D.NumIterLines).Iterate = 1
                        With D.Iter(D.NumIterLines)
                            .Annotation = D.BetaName(K) & StringTable.GetString(924721) & CStr(CSng(D.FPT.Beta(K))) & StringTable.GetString(920361) & CStr(CSng(D.LowerBound(K)))
                        End With
                    End If
                    D.FPT.Beta(K) = D.LowerBound(K)
                    D.FPT.FixedBound(K) = -2.0
                End If
                If D.FPT.Beta(K) >= D.UpperBound(K) Then
                    If D.ShowIters = 1 Then
                        AddIterLine(D)
                        D.Iter(D.NumIterLines).Iterate = 1
                        With D.Iter(D.NumIterLines)
                            .Annotation = D.BetaName(K) & StringTable.GetString(924721) & CStr(CSng(D.FPT.Beta(K))) & StringTable.GetString(920361) & CStr(CSng(D.UpperBound(K)))
                        End With
                    End If
                    ' If the lower clamp already happened, the value also reaches the upper bound,
                    ' meaning LowerBound ≥ UpperBound. For example, Lower = Upper = 0 and Beta =
                    ' -1 leads here. The parameter is then freed (FixedBound = 0) and counted
                    ' again instead of being clamped to the upper bound.
                    If D.FPT.FixedBound(K) > -2.0 Then
                        D.FPT.Beta(K) = D.UpperBound(K)
                        D.FPT.FixedBound(K) = -1.0
                    Else
                        D.FPT.FixedBound(K) = 0.0
                        D.FPT.NumParmsNotMasked = D.FPT.NumParmsNotMasked + 1
                        If D.ShowIters = 1 Then
                            AddIterLine(D)
                            D.Iter(D.NumIterLines).Iterate = 1
                            With D.Iter(D.NumIterLines)
                                .Annotation = StringTable.GetString(924746) & D.BetaName(K) & StringTable.GetString(924779) & CStr(CSng(D.UpperBound(K)))
                            End With
                        End If
                    End If
                End If
            End If
            ' FBeta receives the final, possibly clamped, value for every parameter, including
            ' unflagged ones.
            D.FBeta(K) = D.FPT.Beta(K)
        Next K
        Exit Sub
    End Sub

    ''' <summary>
    ''' Callers write to D.Iter(D.NumIterLines) right after this call, so the slot must already
    ''' exist when this returns.
    ''' </summary>
    Private Sub AddIterLine(ByRef D As FitModels.CFitType)
        D.NumIterLines = D.NumIterLines + 1
        ' Capacity grows by 50 entries at a time, and Preserve keeps the existing lines.
        If D.NumIterLines > D.MaxIterLines Then
            D.MaxIterLines = D.MaxIterLines + 50
            ReDim Preserve D.Iter(D.MaxIterLines)
        End If
        Exit Sub
    End Sub

End Class
End Namespace
