' Fits a linear model by least squares and stores the coefficients in FitParameters.FPT.Beta. Each
' model term comes from the YObserved value through GroupUpdater.TransformTerm, and the XData
' value is the response. The method makes a single pass over the observations. In that pass it
' keeps running means and centered cross-products in a packed lower triangle. It then does
' symmetric forward elimination, back-substitution and an intercept from the means. On failure it
' sets ErrorMessage and leaves Beta at zero.
Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2

    Private Sub SolveLeastSquares()
        Dim missingFlag As Integer
        Dim termValue As Double
        TermMatrixSize = ModelTermCount + 1
        ' Packed lower triangle of an n-by-n matrix, n(n+1)/2 entries; two model terms give n=3
        ' and 3*2/2+3=6.
        TriangleSize = TermMatrixSize * (TermMatrixSize - 1) / 2 + TermMatrixSize
        ReDim GradientVector(TriangleSize)
        ReDim PriorSolution(TermMatrixSize)
        ValidObsCount = 0
        Weight = 0
        ReDim PredictedTerms(TermMatrixSize)
        For ObsIndex = 1 To FitParameters.FPT.NumObs
            If ObsIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
            CurrentXRaw = XData(ObsIndex)
            CurrentXValue = YObserved(ObsIndex)
            ' -1.7E+308 is the missing-value marker. An observation is dropped if either raw
            ' value, or any transformed term, carries it.
            If (CurrentXValue <> -1.7E+308) And (CurrentXRaw <> -1.7E+308) Then
                missingFlag = 0
                For CurrentTerm = 1 To ModelTermCount
                    ParamIndex = FitParameters.FPT.Model1(CurrentTerm)
                    termValue = GroupUpdater.TransformTerm(FitParameters.FPT.Inn(ParamIndex), CurrentXValue, FitParameters.FPT.Add(ParamIndex), FitParameters.FPT.Mult(ParamIndex))
                    If termValue = -1.7E+308 Then
                        missingFlag = 1
                    ElseIf ParamIndex <= 5 Then
                        PredictedTerms(CurrentTerm) = termValue
                    Else
                        PredictedTerms(CurrentTerm) = CurrentXRaw * termValue
                    End If
                Next
                ' For constant
                If missingFlag = 0 Then
                    ' The last slot carries the response, so the last row of the triangle
                    ' accumulates term-by-response cross-products. PriorSolution's last entry
                    ' becomes the response mean.
                    PredictedTerms(TermMatrixSize) = CurrentXRaw
                Else
                    PredictedTerms(TermMatrixSize) = -1.7E+308
                End If
            Else
                PredictedTerms(TermMatrixSize) = -1.7E+308
            End If
            If PredictedTerms(TermMatrixSize) <> -1.7E+308 Then
                ValidObsCount = ValidObsCount + 1
                Weight = Weight + 1
                For CurrentTerm = 1 To TermMatrixSize
                    CurrentValue = PredictedTerms(CurrentTerm)
                    ' Welford-style update adds (n-1)/n*(x_i-m_i)(x_j-m_j). For values 2 then 4,
                    ' the second pass gives Delta=(4-2)/2=1 and adds 1*(4-2)=2, the sum of squares
                    ' about mean 3.
                    If ValidObsCount > 1 Then
                        Delta = (CurrentValue - PriorSolution(CurrentTerm)) / Weight
                        Correction = (Weight - 1) * Delta
                        ' The inner loop still reads the old means, because
                        ' PriorSolution(CurrentTerm) is updated only after it. Moving the update
                        ' earlier would corrupt the cross-products.
                        For InnerIndex = CurrentTerm To TermMatrixSize
                            ElementIndex = CurveFitRoutines.PackedIndex(InnerIndex, CurrentTerm)
                            GradientVector(ElementIndex) = GradientVector(ElementIndex) + Correction * (PredictedTerms(InnerIndex) - PriorSolution(InnerIndex))
                        Next
                    Else
                        Delta = (CurrentValue - PriorSolution(CurrentTerm)) / Weight
                    End If
                    PriorSolution(CurrentTerm) = PriorSolution(CurrentTerm) + Delta
                Next
            End If
        Next
        ObsValidCount = ValidObsCount
        '
        'Perform backsolve to find solution
        '
        ProgressReporter.DoEvents()

        TermMatrixSize = ModelTermCount + 1
        ReDim FitParameters.FPT.Beta(TermMatrixSize)
        ReDim FitParameters.FPT.Gradient(TriangleSize)
        ReDim AuxBeta(TermMatrixSize)
        RankLimit = CurveFitRoutines.PackedIndex(TermMatrixSize, TermMatrixSize)
        For CurrentTerm = 1 To TermMatrixSize
            ' Each diagonal is a term's centered sum of squares. A value below Azero means that
            ' term barely varies, and solving would divide by near zero.
            If GradientVector(CurveFitRoutines.PackedIndex(CurrentTerm, CurrentTerm)) < FitParameters.FPT.Azero Then
                ErrorMessage = "Singular Matrix, entered at step, " + CStr(CurrentTerm) + StringTable.GetString(924508)
                Exit Sub
            End If
        Next CurrentTerm
        ' Copied into FPT.Gradient so elimination works on the copy while GradientVector keeps the
        ' raw cross-products.
        For CurrentTerm = 0 To RankLimit
            FitParameters.FPT.Gradient(CurrentTerm) = GradientVector(CurrentTerm)
        Next CurrentTerm
        RankValue = CurveFitRoutines.PackedIndex(TermMatrixSize, TermMatrixSize)
        ' Needs at least as many usable observations as terms plus the constant.
        If ValidObsCount < ModelTermCount + 1 Then
            ErrorMessage = StringTable.GetString(814469)
            Exit Sub
        End If
        '
        ' Phase three
        '
        For ParamIndex = 2 To TermMatrixSize
            ' Row ParamIndex is reduced against each earlier pivot row, subtracting
            ' G(k,o)*G(p,o)/G(o,o) from every lower-triangle element in column ParamIndex.
            PrevParamIndex = ParamIndex - 1
            For ObsIndex = 1 To PrevParamIndex
                PackedPivot = CurveFitRoutines.PackedIndex(ObsIndex, ObsIndex)
                ' A pivot at or below Azero is zeroed and given ratio 0, so it leaves later rows
                ' unchanged.
                If FitParameters.FPT.Gradient(PackedPivot) <= FitParameters.FPT.Azero Then
                    FitParameters.FPT.Gradient(PackedPivot) = 0
                    GradientRatio = 0
                Else
                    ParamRowIndex = CurveFitRoutines.PackedIndex(ParamIndex, ObsIndex)
                    GradientRatio = FitParameters.FPT.Gradient(ParamRowIndex) / FitParameters.FPT.Gradient(PackedPivot)
                End If
                For CurrentTerm = ParamIndex To TermMatrixSize
                    ElementIndex = CurveFitRoutines.PackedIndex(CurrentTerm, ParamIndex)
                    ColumnIndex = CurveFitRoutines.PackedIndex(CurrentTerm, ObsIndex)
                    FitParameters.FPT.Gradient(ElementIndex) = FitParameters.FPT.Gradient(ElementIndex) - FitParameters.FPT.Gradient(ColumnIndex) * GradientRatio
                Next CurrentTerm
            Next ObsIndex
        Next ParamIndex
        '
        ' Perform backward phase
        '
        ProgressReporter.DoEvents()
        ' Back-substitution runs from the last term up. Row TermMatrixSize acts as the reduced
        ' right-hand side. A term whose pivot was zeroed gets Beta 0.
        For CurrentTerm = ModelTermCount To 1 Step -1
            PivotIndex = CurveFitRoutines.PackedIndex(CurrentTerm, CurrentTerm)
            FitParameters.FPT.Beta(CurrentTerm) = 0
            If FitParameters.FPT.Gradient(PivotIndex) <= FitParameters.FPT.Azero Then
                FitParameters.FPT.Gradient(PivotIndex) = 0
            Else
                FitParameters.FPT.Beta(CurrentTerm) = FitParameters.FPT.Gradient(CurveFitRoutines.PackedIndex(TermMatrixSize, CurrentTerm)) / FitParameters.FPT.Gradient(PivotIndex)
                If CurrentTerm <> ModelTermCount Then
                    NextTerm = CurrentTerm + 1
                    For ParamIndex = NextTerm To ModelTermCount
                        FitParameters.FPT.Beta(CurrentTerm) = FitParameters.FPT.Beta(CurrentTerm) - FitParameters.FPT.Beta(ParamIndex) * FitParameters.FPT.Gradient(CurveFitRoutines.PackedIndex(ParamIndex, CurrentTerm)) / FitParameters.FPT.Gradient(PivotIndex)
                    Next
                End If
            End If
        Next CurrentTerm

        ProgressReporter.DoEvents()

        ' Intercept = response mean minus the sum of each term mean times its coefficient.
        FitParameters.FPT.Beta(0) = PriorSolution(TermMatrixSize)
        For CurrentTerm = 1 To ModelTermCount
            ' Tiny coefficients are zeroed before they enter the intercept, so the intercept
            ' matches the reported coefficients.
            If Math.Abs(FitParameters.FPT.Beta(CurrentTerm)) < FitParameters.FPT.Azero Then
                FitParameters.FPT.Beta(CurrentTerm) = 0
            End If
            FitParameters.FPT.Beta(0) = FitParameters.FPT.Beta(0) - PriorSolution(CurrentTerm) * FitParameters.FPT.Beta(CurrentTerm)
        Next CurrentTerm

        ProgressReporter.DoEvents()

        If Math.Abs(FitParameters.FPT.Beta(0)) < FitParameters.FPT.Azero Then FitParameters.FPT.Beta(0) = 0
        ' Work arrays are shrunk to one element. Beta is kept as the result.
        ReDim GradientVector(0)
        ReDim PriorSolution(0)
        ReDim FitParameters.FPT.Gradient(0)
    End Sub
End Class
End Namespace
