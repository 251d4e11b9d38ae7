' Fits a linear least-squares model to transformed observations, writes the fitted equation as
' text, and clamps fitted parameters to their bounds, all through one shared fit record passed by
' reference. SolveRegression accumulates packed centered cross-products from the observation
' arrays, solves them by in-place elimination and back substitution, then shifts the coefficients
' up so the intercept sits in Beta(1). BuildModelEquation reads those shifted coefficients in that
' order. ApplyParameterBounds records resets and unmaskings through AddIterationLine, which grows
' the iteration log in blocks of 50.
Imports System.Math
Imports RENLEVO1.CGlobal

Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter

    ''' <summary>
    ''' Fills d.FPT.Beta with the least-squares coefficients, or sets d.FormError and returns early
    ''' if a column has no spread or there are too few usable observations.
    ''' </summary>
    Private Sub SolveRegression( _
               ByRef d As FitModels.CFitType)


        Dim j As Integer
        Dim m, sscpPointer As Integer

        Dim Value, Mean, Increment, Delta As Double

        ' The predictors take slots 1 to NumXs and Y takes the last slot; n2 is the size of the
        ' packed lower triangle, e.g. NumXs = 2 gives numXys = 3 and n2 = 3 + 3 = 6.
        d.numXys = d.NumXs + 1
        Dim n2 As Integer = d.numXys * (d.numXys - 1) / 2 + d.numXys
        ReDim d.SSCP(n2)
        ReDim d.Jacobian(d.numXys)
        d.N = 0
        Dim Count As Double = 0
        Dim Value1(d.numXys) As Double
        Dim k, j1, ObsRegress, i, j2, ss1 As Integer
        Dim YObs, Xvalue, PredY, Weight As Double

        For k = 1 To d.FPT.NumObs
            If k Mod 100 = 0 Then ProgressReporter.DoEvents()
            YObs = d.YTran(k)
            Xvalue = d.XTran(k)
            ' -1.7E+308 marks a missing value, and an observation is skipped if X, Y or any
            ' transformed term carries it.
            If Not (Xvalue = -1.7E+308) And Not (YObs = -1.7E+308) Then
                ObsRegress = 0
                ' Cases 0 and 1 build the terms the same way; case 2 multiplies terms whose index
                ' is past InnNumerLimit by the observed Y, and those coefficients get their sign
                ' flipped when Beta is shifted at the end.
                Select Case d.FPT.ModelClass
                    Case 0
                        For i = 1 To d.NumXs
                            j = d.FPT.Model1(i)

                            Value1(i) = GroupUpdater.TransformValue(d.FPT.Inn(j), Xvalue, d.FPT.Add(j), d.FPT.Mult(j))
                            If Value1(i) = -1.7E+308 Then ObsRegress = 1

                        Next i
                    Case 1
                        For i = 1 To d.NumXs
                            j = d.FPT.Model1(i)
                            Value1(i) = GroupUpdater.TransformValue(d.FPT.Inn(j), Xvalue, d.FPT.Add(j), d.FPT.Mult(j))
                            If Value1(i) = -1.7E+308 Then ObsRegress = 1
                        Next i
                    Case 2
                        For i = 1 To d.NumXs
                            j = d.FPT.Model1(i)
                            Value = GroupUpdater.TransformValue(d.FPT.Inn(j), Xvalue, d.FPT.Add(j), d.FPT.Mult(j))

                            If Not (Value = -1.7E+308) Then
                                If j <= d.FPT.InnNumerLimit Then
                                    Value1(i) = Value

                                Else
                                    Value1(i) = YObs * Value
                                End If
                            Else
                                ObsRegress = 1

                            End If
                        Next i

                End Select


                ' Y goes into the last slot only when every term was valid, so that slot alone
                ' decides whether the row is used.
                If ObsRegress = 0 Then
                    Value1(d.numXys) = YObs
                Else
                    Value1(d.numXys) = -1.7E+308
                End If


            Else
                Value1(d.numXys) = -1.7E+308
            End If
            If Value1(d.numXys) <> -1.7E+308 Then
                d.N += 1
                Count += 1

                ' Running-mean update: Jacobian holds the current means, and SSCP gains (n-1)/n
                ' times the product of deviations from the old means. All old means are still in
                ' place here, because each mean is updated only after its inner loop. For one
                ' variable with values 2 then 4, the SSCP becomes 0 + 1*(4-2) = 2 and the mean
                ' becomes 3.
                For j2 = 1 To d.numXys
                    Value = Value1(j2)
                    If d.N > 1 Then

                        Increment = (Value - d.Jacobian(j2)) / Count

                        Delta = (Count - 1) * Increment

                        For j1 = j2 To d.numXys
                            sscpPointer = CurveFitRoutines.PackedIndex(j1, j2)
                            d.SSCP(sscpPointer) = d.SSCP(sscpPointer) + Delta * (Value1(j1) - d.Jacobian(j1))
                        Next j1
                    Else
                        Increment = (Value - d.Jacobian(j2)) / Count
                    End If
                    d.Jacobian(j2) = d.Jacobian(j2) + Increment
                Next j2
            End If

        Next k


        d.NumObs = d.N


        ProgressReporter.DoEvents()


        d.numXys = d.NumXs + 1


        ReDim d.FPT.Beta(d.numXys)
        ReDim d.FPT.Gradient(n2)


        ' Diagonal entries are centered sums of squares, so a value below Azero means a column,
        ' the Y column included, has no spread in the data.
        For i = 1 To d.numXys
            If d.SSCP(CurveFitRoutines.PackedIndex(i, i)) < d.FPT.Azero Then
                d.FormError = "Predictor " & CStr(i) & " in regression output is " & "redancdant with another variable or constant"
                Exit Sub
            End If
        Next i


        ' Elimination runs on a copy in Gradient, so SSCP keeps the raw cross-products.
        Dim NT As Integer = CurveFitRoutines.PackedIndex(d.numXys, d.numXys)

        For j = 0 To NT
            d.FPT.Gradient(j) = d.SSCP(j)
        Next j

        ' At least one observation per predictor plus one is needed for the intercept.
        If d.N < d.NumXs + 1 Then
            d.FormError = "Not enough observations for regression"
            Exit Sub
        End If

        ' Forward elimination on the packed triangle: each later column is reduced by earlier
        ' pivot columns. A pivot at or below Azero is zeroed with weight 0, so that predictor
        ' drops out and its Beta stays 0.
        For k = 2 To d.numXys

            m = k - 1
            For j1 = 1 To m
                sscpPointer = CurveFitRoutines.PackedIndex(j1, j1)
                If d.FPT.Gradient(sscpPointer) <= d.FPT.Azero Then
                    d.FPT.Gradient(sscpPointer) = 0
                    Weight = 0
                Else
                    j2 = CurveFitRoutines.PackedIndex(k, j1)

                    Weight = d.FPT.Gradient(j2) / d.FPT.Gradient(sscpPointer)
                End If
                For i = k To d.numXys
                    j = CurveFitRoutines.PackedIndex(i, k)

                    j2 = CurveFitRoutines.PackedIndex(i, j1)
                    d.FPT.Gradient(j) = d.FPT.Gradient(j) - d.FPT.Gradient(j2) * Weight
                Next i
            Next j1
        Next k

        ' Back substitution from the last predictor upward uses the reduced Y row. With one
        ' predictor and x = 1,2,3 and y = 2,4,6, the slope is Sxy/Sxx = 4/2 = 2.
        For i = d.NumXs To 1 Step -1
            ss1 = CurveFitRoutines.PackedIndex(i, i)
            d.FPT.Beta(i) = 0


            If d.FPT.Gradient(ss1) <= d.FPT.Azero Then
                d.FPT.Gradient(ss1) = 0
            Else
                d.FPT.Beta(i) = d.FPT.Gradient(CurveFitRoutines.PackedIndex(d.numXys, i)) / d.FPT.Gradient(ss1)
                If i <> d.NumXs Then
                    k = i + 1
                    For j = k To d.NumXs
                        d.FPT.Beta(i) = d.FPT.Beta(i) - d.FPT.Beta(j) * d.FPT.Gradient(CurveFitRoutines.PackedIndex(j, i)) / d.FPT.Gradient(ss1)
                    Next j
                End If
            End If

        Next i

        ' The intercept is the Y mean minus each predictor mean times its slope; in the example
        ' above that is 4 - 2*2 = 0.
        d.FPT.Beta(0) = d.Jacobian(d.numXys)

        For i = 1 To d.NumXs

            If Abs(d.FPT.Beta(i)) < d.FPT.Azero Then d.FPT.Beta(i) = 0
            d.FPT.Beta(0) = d.FPT.Beta(0) - d.Jacobian(i) * d.FPT.Beta(i)
        Next i


        ProgressReporter.DoEvents()


        If Abs(d.FPT.Beta(0)) < d.FPT.Azero Then d.FPT.Beta(0) = 0

        ' The work arrays are released once Beta is final.
        ReDim d.SSCP(0)
        ReDim d.Jacobian(0)
        ReDim d.FPT.Gradient(0)

        ' NumParms counts the intercept. Each parameter gets bounds of ±1.0E+119 and FixedBound 1.
        d.FPT.NumParms = d.NumXs + 1
        For i = 1 To d.FPT.NumParms
            d.LowerBound(i) = -1.0E+119
            d.UpperBound(i) = 1.0E+119
            d.FPT.FixedBound(i) = 1
        Next i
        ' The shift runs top-down so no value is overwritten before it moves: Beta(0..1) = [0, 2]
        ' becomes Beta(1..2) = [0, 2].
        For i = d.FPT.NumParms To 1 Step -1
            d.FPT.Beta(i) = d.FPT.Beta(i - 1)
            If d.FPT.Model1(i - 1) > d.FPT.InnNumerLimit Then d.FPT.Beta(i) = -d.FPT.Beta(i)

        Next i
        d.FPT.Beta(0) = 0

    End Sub


    ''' <summary>
    ''' Builds d.Mdl from the shifted Beta, taking the intercept from Beta(1) and term coefficients
    ''' in turn from Beta(2) onward.
    ''' </summary>
    Private Sub BuildModelEquation( _
               ByRef d As FitModels.CFitType)


        Dim Con1 As Integer

        Dim ScaleVar, LabTran, BetaS, ConS As String
        ' Dbl = 2 formats coefficients at single precision, which gives shorter text.
        If d.Dbl = 2 Then
            ScaleVar = CStr(CSng(d.FPT.Beta(1)))
        Else
            ScaleVar = CStr(d.FPT.Beta(1))
        End If
        ConS = "+ "
        ' Con1 is the Beta index of the current term; it starts at the intercept and advances once
        ' for each term with Inn(i) > 0.
        Con1 = 1
        Dim i As Integer
        Dim k2 As Integer
        For i = 1 To d.FPT.InnLimit
            If d.FPT.Inn(i) > 0 Then

                Con1 = Con1 + 1

                ' The transformed X label gets a multiplier prefix and an additive suffix only
                ' when these differ from 1 and 0, and it is wrapped in delimiters only if it was
                ' changed.
                LabTran = d.FPT.LabTranX
                If d.FPT.Mult(i) <> 1 Then

                    LabTran = CStr(d.FPT.Mult(i)) & ALL_DELIMmult & d.FPT.LabTranX
                End If
                If d.FPT.Add(i) <> 0 Then
                    LabTran = LabTran & ALL_DELIMplus & CStr(d.FPT.Add(i))
                End If
                If Not (LabTran = d.FPT.LabTranX) Then
                    LabTran = ALL_DELIMl & LabTran & ALL_DELIMr
                End If
                k2 = 0
                ' k2 is reset to 0 before every ResolveLabel call.
                BetaS = ValueFormatter.ResolveLabel(k2, d.FuncSym(d.FPT.Inn(i)), """", LabTran)


                ' Terms up to InnNumerLimit go to the main expression and later ones to ConS. The
                ' sign is written as text and the magnitude through Abs, so "+ -" never appears in
                ' a term.
                If i <= d.FPT.InnNumerLimit Then
                    If d.FPT.Beta(Con1) < 0 Then
                        If d.Dbl = 2 Then
                            ScaleVar = ScaleVar & "- " & Trim(CStr(System.Math.Abs(CSng(d.FPT.Beta(Con1))))) & ALL_DELIMmult & BetaS
                        Else
                            ScaleVar = ScaleVar & "- " & Trim(CStr(System.Math.Abs(d.FPT.Beta(Con1)))) & ALL_DELIMmult & BetaS
                        End If
                    Else
                        If d.Dbl = 2 Then
                            ScaleVar = ScaleVar & "+ " & Trim(CStr(System.Math.Abs(CSng(d.FPT.Beta(Con1))))) & ALL_DELIMmult & BetaS
                        Else
                            ScaleVar = ScaleVar & "+ " & Trim(CStr(System.Math.Abs(d.FPT.Beta(Con1)))) & ALL_DELIMmult & BetaS
                        End If
                    End If
                Else
                    If d.FPT.Beta(Con1) < 0 Then
                        If d.Dbl = 2 Then
                            ConS = ConS & "- " & Trim(CStr(System.Math.Abs(CSng(d.FPT.Beta(Con1))))) & ALL_DELIMmult & BetaS
                        Else

                            ConS = ConS & "- " & Trim(CStr(System.Math.Abs(d.FPT.Beta(Con1)))) & ALL_DELIMmult & BetaS
                        End If
                    Else
                        If d.Dbl = 2 Then
                            ConS = ConS & "+ " & Trim(CStr(System.Math.Abs(CSng(d.FPT.Beta(Con1))))) & ALL_DELIMmult & BetaS
                        Else
                            ConS = ConS & "+ " & Trim(CStr(System.Math.Abs(d.FPT.Beta(Con1)))) & ALL_DELIMmult & BetaS
                        End If
                    End If

                End If
            End If
        Next i
        ' ConS is still "+ " only when no term went into it, and then the main expression is used
        ' alone.
        If Not (ConS = "+ ") Then ScaleVar = ALL_DELIMl & ScaleVar & " " & ALL_DELIMplus & " " & ConS & ALL_DELIMr

        d.Mdl = ALL_DELIMl & ScaleVar & ALL_DELIMr
        ValueFormatter.TrimText(d.Mdl, "+ -")
        ScaleVar = ""


    End Sub


    ''' <summary>
    ''' Parameters with nonzero FixedBound are counted as masked. Those at or beyond a bound are
    ''' clamped to it, with -2 for the lower bound and -1 for the upper, and with ShowIters = 1 each
    ''' reset is logged.
    ''' </summary>
    Private Sub ApplyParameterBounds( _
               ByRef d As FitModels.CFitType)

        d.StepSize = 0
        d.FPT.NumParmsNotMasked = d.FPT.NumParms
        For i As Integer = 1 To d.FPT.NumParms
            If Not d.FPT.FixedBound(i) = 0 Then
                d.FPT.FixedBound(i) = 1
                d.FPT.NumParmsNotMasked = d.FPT.NumParmsNotMasked - 1
                ' A beta inside the ±1.0E+119 bounds from SolveRegression keeps FixedBound 1 and
                ' stays counted as masked.
                If d.FPT.Beta(i) <= d.LowerBound(i) Then

                    If d.ShowIters = 1 Then
                        AddIterationLine(d)
                        d.Iter(d.NumIterLines).sIt = 1
                        d.Iter(d.NumIterLines).Annotation = d.BetaName(i) & " reset from " & CStr(CSng(d.FPT.Beta(i))) & " to lower bound of " & CStr(CSng(d.LowerBound(i)))
                    End If

                    d.FPT.Beta(i) = d.LowerBound(i)
                    d.FPT.FixedBound(i) = -2

                End If

                If d.FPT.Beta(i) >= d.UpperBound(i) Then
                    If d.ShowIters = 1 Then

                        AddIterationLine(d)
                        d.Iter(d.NumIterLines).sIt = 1
                        d.Iter(d.NumIterLines).Annotation = d.BetaName(i) & " reset from " & CStr(CSng(d.FPT.Beta(i))) & " to upper bound of " & CStr(CSng(d.UpperBound(i)))
                    End If


                    ' A parameter already clamped to the lower bound that is also at or above the
                    ' upper bound can only occur when the lower bound is not below the upper. It
                    ' is unmasked and counted back instead of being clamped again.
                    If d.FPT.FixedBound(i) > -2 Then
                        d.FPT.Beta(i) = d.UpperBound(i)
                        d.FPT.FixedBound(i) = -1
                    Else
                        d.FPT.FixedBound(i) = 0
                        d.FPT.NumParmsNotMasked = d.FPT.NumParmsNotMasked + 1
                        If d.ShowIters = 1 Then

                            AddIterationLine(d)
                            d.Iter(d.NumIterLines).sIt = 1
                            d.Iter(d.NumIterLines).Annotation = "unmasking parameter " & d.BetaName(i) & ":  <= " & CStr(CSng(d.UpperBound(i)))
                        End If

                    End If
                End If
            End If
            ' FBeta gets every parameter, masked or not, after any clamping.
            d.FBeta(i) = d.FPT.Beta(i)

        Next i

    End Sub

    ''' <summary>
    ''' Appends one slot to d.Iter for the caller to fill at NumIterLines, growing capacity by 50
    ''' with Preserve as needed: NumIterLines reaching 51 with a capacity of 50 raises the capacity
    ''' to 100.
    ''' </summary>
    Private Sub AddIterationLine(ByRef d As FitModels.CFitType)
        d.NumIterLines = d.NumIterLines + 1
        If d.NumIterLines > d.MaxIterLines Then
            d.MaxIterLines = d.MaxIterLines + 50
            ReDim Preserve d.Iter(d.MaxIterLines)

        End If
    End Sub

End Class
End Namespace
