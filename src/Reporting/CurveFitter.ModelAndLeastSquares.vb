' Fits a linear least-squares model in which the X series is the response and the regressors are
' transformed Y values, with some of them multiplied by X. The coefficients are stored in
' FitSettings.FPT. BuildModelString must run first, because it records the selected term indices
' in Model1, their count in ParamCountM, and the model text. SolveLeastSquares reads that state,
' accumulates centred cross-products, eliminates, and back-substitutes. ShiftCoefficients wraps
' the solve and re-indexes Beta for later use. Failures are reported by setting ErrorMessage and
' returning early.
Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter

        ''' <summary>
        ''' Runs the solve, then moves every coefficient up one slot so that Beta(1) holds the
        ''' intercept and Beta(1..M+1) are the parameters, with Beta(0) cleared. Any non-empty
        ''' ErrorMessage stops it before Beta or the bounds are touched.
        ''' </summary>
        Private Sub ShiftCoefficients()
            SolveLeastSquares()
            If Len(ErrorMessage) > 0 Then
                Exit Sub
            End If
            FitSettings.FPT.NumParms = ParamCountM + 1
            InitBounds()
            ' Walks downward so each slot is copied before it is overwritten. Beta has M+2
            ' elements, so index NumParms = M+1 is in range.
            For LoopIndex = FitSettings.FPT.NumParms To 1 Step -1
                FitSettings.FPT.Beta(LoopIndex) = FitSettings.FPT.Beta(LoopIndex - 1)
                ' Model1(0) is left at 0 by BuildModelString, so the intercept is never negated.
                ' Only terms whose source index is above 5, the ones multiplied by X in the solve,
                ' change sign.
                If FitSettings.FPT.Model1(LoopIndex - 1) > 5 Then
                    FitSettings.FPT.Beta(LoopIndex) = -FitSettings.FPT.Beta(LoopIndex)
                End If
            Next
            FitSettings.FPT.Beta(0) = 0
        End Sub

        Private Sub InitBounds()
            ' Gives each of the NumParms parameters wide bounds of ±1e119 and sets its FixedBound
            ' flag to 1.
            For LoopIndex = 1 To FitSettings.FPT.NumParms
                BoundLower(LoopIndex) = -1.0E+119
                UpperBound(LoopIndex) = 1.0E+119
                FitSettings.FPT.FixedBound(LoopIndex) = 1
            Next
        End Sub

        Private Sub BuildModelString()
            ParamCountM = 0
            ' Model1 is rebuilt on every call and holds ParamTotal+5 elements. Slots
            ' 1..ParamCountM take the selected term indices, and slot 0 stays 0.
            FitSettings.FPT.Model1 = New Integer(ParamTotal + 4) {}
            TitleLines(1) = StringTable.GetString(387269)
            BetaText = TitleLines(1)
            EquationHeader = StringTable.GetString(28070)
            For LoopIndex = 1 To ParamTotal
                ' A positive Inn value selects the term. That value also picks the ModelNames
                ' entry and is passed to TransformValue during the solve.
                If FitSettings.FPT.Inn(LoopIndex) > 0 Then
                    ParamCountM += 1
                    FitSettings.FPT.Model1(ParamCountM) = LoopIndex
                    TextBuffer = StringTable.GetString(352848)
                    If FitSettings.FPT.Mult(LoopIndex) <> 1 Then
                        TextBuffer = FitSettings.FPT.Mult(LoopIndex).ToString & StringTable.GetString(567834)
                    End If
                    ' Only a non-default multiplier text is wrapped before it goes into the label.
                    If TextBuffer <> StringTable.GetString(352848) Then
                        TextBuffer = StringTable.GetString(37189) & TextBuffer & StringTable.GetString(36888)
                    End If
                    CurrentLabel = ValueFormatter.ResolveLabel(0, ModelNames(FitSettings.FPT.Inn(LoopIndex)), StringTable.GetString(3922), TextBuffer)
                    TitleLines(ParamCountM + 1) = StringTable.GetString(2626) & CStr(LoopIndex)
                    CurrentLabel = TitleLines(ParamCountM + 1) & StringTable.GetString(560969) & CurrentLabel & StringTable.GetString(36888)
                    BetaText = BetaText & StringTable.GetString(433444) & CurrentLabel
                End If
            Next
            CurrentLabel = ""
            PrevLabel = ""
            FitSettings.FPT.Mdl = BetaText
            FitSettings.FPT.Model = BetaText
            EquationHeader = ""
            BetaText = ""
            ' With no term selected there is nothing to fit, so the caller sees ErrorMessage
            ' instead.
            If ParamCountM = 0 Then
                ErrorMessage = StringTable.GetString(926102)
                Exit Sub
            End If
        End Sub

        Private Sub SolveLeastSquares()
            Dim missingFlag As Integer
            Dim transformed As Double

            ParamCountPlus = ParamCountM + 1
            ' Size of a packed lower triangle over p = M+1 columns, where the response is the last
            ' column. For example, M=2 gives 3*2/2+3 = 6.
            NumPairs = CInt(ParamCountPlus * (ParamCountPlus - 1) / 2 + ParamCountPlus)
            GradientVector = New Double(NumPairs) {}
            GradientPrev = New Double(ParamCountPlus) {}
            ValidCount = 0
            SumWeights = 0
            TransformedRow = New Double(ParamCountPlus) {}
            For ObsLoop = 1 To FitSettings.FPT.NumObs
                If ObsLoop Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                XValue = XVals(ObsLoop)
                CurrentY = YValues(ObsLoop)
                ' -1.7E+308 marks a missing value. A missing X or Y, or any term whose transform
                ' yields that marker, excludes the whole observation.
                If Not (CurrentY = -1.7E+308) And Not (XValue = -1.7E+308) Then
                    missingFlag = 0
                    For LoopIndex = 1 To ParamCountM
                        ParamLoop = FitSettings.FPT.Model1(LoopIndex)
                        transformed = GroupUpdater.TransformValue(FitSettings.FPT.Inn(ParamLoop), CurrentY, FitSettings.FPT.Add(ParamLoop), FitSettings.FPT.Mult(ParamLoop))
                        If transformed = -1.7E+308 Then
                            missingFlag = 1
                        ElseIf ParamLoop <= 5 Then
                            TransformedRow(LoopIndex) = transformed
                        Else
                            TransformedRow(LoopIndex) = XValue * transformed
                        End If
                    Next
                    If missingFlag = 0 Then
                        TransformedRow(ParamCountPlus) = XValue
                    Else
                        TransformedRow(ParamCountPlus) = -1.7E+308
                    End If
                Else
                    TransformedRow(ParamCountPlus) = -1.7E+308
                End If
                ' Updates running means in GradientPrev and the centred cross-product sums in
                ' GradientVector one row at a time. For the values 2 then 4, the first row sets
                ' the mean to 2. The second has delta (4-2)/2=1 and adds 1*1*(4-2)=2 to the
                ' diagonal, which is the sum of squared deviations about the mean 3.
                If TransformedRow(ParamCountPlus) <> -1.7E+308 Then
                    ValidCount += 1
                    SumWeights += 1
                    For LoopIndex = 1 To ParamCountPlus
                        TempValue = TransformedRow(LoopIndex)
                        ' The first valid row has no deviations yet, so it only sets the means.
                        If ValidCount > 1 Then
                            DeltaCoef = (TempValue - GradientPrev(LoopIndex)) / SumWeights
                            ScatterValue = (SumWeights - 1) * DeltaCoef
                            For InnerLoop = LoopIndex To ParamCountPlus
                                FlatIndexTemp = CurveFitRoutines.PackedIndex(InnerLoop, LoopIndex)
                                GradientVector(FlatIndexTemp) = GradientVector(FlatIndexTemp) + ScatterValue * (TransformedRow(InnerLoop) - GradientPrev(InnerLoop))
                            Next
                        Else
                            DeltaCoef = (TempValue - GradientPrev(LoopIndex)) / SumWeights
                        End If
                        GradientPrev(LoopIndex) = GradientPrev(LoopIndex) + DeltaCoef
                    Next
                End If
            Next
            PointsUsed = ValidCount
            ProgressReporter.DoEvents()

            ParamCountPlus = ParamCountM + 1
            FitSettings.FPT.Beta = New Double(ParamCountPlus) {}
            FitSettings.FPT.Gradient = New Double(NumPairs) {}
            PivotVector = New Double(ParamCountPlus) {}
            LastCoefIndex = CurveFitRoutines.PackedIndex(ParamCountPlus, ParamCountPlus)
            For LoopIndex = 1 To ParamCountPlus
                ' A column whose squared-deviation sum is below Azero, for example a constant,
                ' stops the fit. The message includes the column number.
                If GradientVector(CurveFitRoutines.PackedIndex(LoopIndex, LoopIndex)) < FitSettings.FPT.Azero Then
                    ErrorMessage = StringTable.GetString(919419) & CStr(LoopIndex) & StringTable.GetString(924508)
                    Exit Sub
                End If
            Next
            For LoopIndex = 0 To LastCoefIndex
                FitSettings.FPT.Gradient(LoopIndex) = GradientVector(LoopIndex)
            Next
            PermIndex = CurveFitRoutines.PackedIndex(ParamCountPlus, ParamCountPlus)
            ' At least M+1 usable observations are required.
            If ValidCount < ParamCountM + 1 Then
                ErrorMessage = StringTable.GetString(814469)
                Exit Sub
            End If

            ' Gaussian elimination on the packed symmetric matrix. Each column is reduced by every
            ' earlier pivot column. A pivot at or below Azero is zeroed and contributes nothing,
            ' so a collinear term is skipped rather than divided by.
            For ParamLoop = 2 To ParamCountPlus
                ParamLoopPrev = ParamLoop - 1
                For ObsLoop = 1 To ParamLoopPrev
                    DiagIndex = CurveFitRoutines.PackedIndex(ObsLoop, ObsLoop)
                    If FitSettings.FPT.Gradient(DiagIndex) <= FitSettings.FPT.Azero Then
                        FitSettings.FPT.Gradient(DiagIndex) = 0
                        GradientStep = 0
                    Else
                        PivotSource = CurveFitRoutines.PackedIndex(ParamLoop, ObsLoop)
                        GradientStep = FitSettings.FPT.Gradient(PivotSource) / FitSettings.FPT.Gradient(DiagIndex)
                    End If
                    For LoopIndex = ParamLoop To ParamCountPlus
                        FlatIndexTemp = CurveFitRoutines.PackedIndex(LoopIndex, ParamLoop)
                        PivotIndex = CurveFitRoutines.PackedIndex(LoopIndex, ObsLoop)
                        FitSettings.FPT.Gradient(FlatIndexTemp) = FitSettings.FPT.Gradient(FlatIndexTemp) - FitSettings.FPT.Gradient(PivotIndex) * GradientStep
                    Next
                Next
            Next
            ProgressReporter.DoEvents()

            ' Back-substitution using the reduced response row (column p) as the right-hand side.
            ' A term whose pivot was zeroed gets coefficient 0.
            For LoopIndex = ParamCountM To 1 Step -1
                RowDiagIndex = CurveFitRoutines.PackedIndex(LoopIndex, LoopIndex)
                FitSettings.FPT.Beta(LoopIndex) = 0
                If FitSettings.FPT.Gradient(RowDiagIndex) <= FitSettings.FPT.Azero Then
                    FitSettings.FPT.Gradient(RowDiagIndex) = 0
                Else
                    FitSettings.FPT.Beta(LoopIndex) = FitSettings.FPT.Gradient(CurveFitRoutines.PackedIndex(ParamCountPlus, LoopIndex)) / FitSettings.FPT.Gradient(RowDiagIndex)
                    If LoopIndex <> ParamCountM Then
                        NextIndex = LoopIndex + 1
                        For ParamLoop = NextIndex To ParamCountM
                            FitSettings.FPT.Beta(LoopIndex) = FitSettings.FPT.Beta(LoopIndex) - FitSettings.FPT.Beta(ParamLoop) * FitSettings.FPT.Gradient(CurveFitRoutines.PackedIndex(ParamLoop, LoopIndex)) / FitSettings.FPT.Gradient(RowDiagIndex)
                        Next
                    End If
                End If
            Next
            ProgressReporter.DoEvents()

            ' The intercept is mean(X) minus the sum of each term mean times its coefficient.
            ' Coefficients whose magnitude is below Azero are set to 0 first, so they do not
            ' contribute.
            FitSettings.FPT.Beta(0) = GradientPrev(ParamCountPlus)
            For LoopIndex = 1 To ParamCountM
                If Math.Abs(FitSettings.FPT.Beta(LoopIndex)) < FitSettings.FPT.Azero Then
                    FitSettings.FPT.Beta(LoopIndex) = 0
                End If
                FitSettings.FPT.Beta(0) = FitSettings.FPT.Beta(0) - GradientPrev(LoopIndex) * FitSettings.FPT.Beta(LoopIndex)
            Next
            ProgressReporter.DoEvents()
            If Math.Abs(FitSettings.FPT.Beta(0)) < FitSettings.FPT.Azero Then
                FitSettings.FPT.Beta(0) = 0
            End If
            ' The working arrays are shrunk to one element once Beta is final. Only Beta carries
            ' results out.
            GradientVector = New Double(0) {}
            GradientPrev = New Double(0) {}
            FitSettings.FPT.Gradient = New Double(0) {}
        End Sub

    End Class
End Namespace
