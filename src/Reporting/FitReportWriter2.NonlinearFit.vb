Namespace Reporting
    Partial Friend NotInheritable Class FitReportWriter2

#Region "Solve"
#Region "Solve"

        'Damped least-squares iteration with bounds on the parameters.
        'Each pass forms the normal equations from numerical derivatives,
        'adds lambda to the diagonal, solves for a search direction and
        'steps along it, keeping the parameters within their bounds.
        Private Sub FitNonlinearModel(ByRef Fit As FitModels.CFitType)
            ' On entry and each pass, the sum of squares is evaluated before any step. Errors are
            ' reported only through FormError; the other exits leave Beta at its last value.
            With Fit
                Dim du As Double
                Dim dv As Double
                Dim dw As Double

                Dim i As Integer
                Dim j As Integer

                Dim K As Integer
                Dim L As Integer

                Dim n As Double

                Dim DTemp, SqErrda As Double
                Dim T00, STemp, SDivTemp As Double
                Dim BoundCrossVar As Integer

                ' The same value scales the derivative step and offsets the single-precision
                ' equality test.
                .NumEqTests = 10

                'number of lower triangle elements
                .FPT.NM = CInt(.FPT.NumParms * (.FPT.NumParms + 1) / 2)
                ' With 3 parameters NM is 6. SSCP and Jacobian hold the lower triangle packed row
                ' by row from index 1, and index 0 is not used.
                ReDim .SSCP(.FPT.NM)
                ReDim .Jacobian(.FPT.NM)

                'allocate memory for T0, Gradient, StdErr
                ReDim .T0(.FPT.NumParms)
                ReDim .FPT.Gradient(.FPT.NumParms)
                ReDim .StdErr(.FPT.NumParms)

                'get the starting sum of squares
                ComputeResidualSums(Fit)

                'not enough observations for the number of parameters
                If .FPT.NumNmObs < .FPT.NumParms Then
                    .FormError = ReportSettings.MessageTexts(588)
                    Exit Sub
                End If

                'reset lambda
Var01:
                ProgressReporter.DoEvents()

                ' This line runs on entry and after every accepted step. With LambdaDecrease 0.4
                ' and LambdaIncrease 10, lambda 0.01 becomes 0.0004.
                .Lambda = .LambdaDecrease * .Lambda / .LambdaIncrease
                ProgressReporter.DoEvents()

                ' SumSquares keeps the last accepted sum of squares, and SSError holds the trial
                ' value it is compared with.
                .FPT.SumSquares = .FPT.SSError

                Do

                    'Do the iterations
                    If .ShowIters = 1 Then
                        AddIterLine(Fit)
                        With .Iter(.NumIterLines)
                            .Forced = 0
                            .Iter = Fit.Iteration
                            .SSError_Renamed = Fit.FPT.SumSquares
                            .Lambda = Fit.Lambda
                            ReDim .ParmValues(Fit.FPT.NumParms)
                            For L = 1 To Fit.FPT.NumParms
                                .ParmValues(L) = Fit.FPT.Beta(L)
                            Next
                        End With
                    End If

                    'form .Jacobian and residual to maximize
                    ReDim .FPT.Gradient(.FPT.NumParms)
                    ReDim .SSCP(.FPT.NM)

                    .StorePred = 0
                    For .Row = 1 To .FPT.NumObs
                        ' DoEvents runs every 100 rows here and every 50 below to keep the form
                        ' responsive during long passes.
                        If .Row Mod 100 = 0 Then ProgressReporter.DoEvents()
                        ComputeResiduals(Fit)
                    Next
                    'Calculate Residuals
                    .FPT.DerivStep = .NumEqTests * Math.Sqrt(.PrecDbl)

                    For .Row = 1 To .FPT.NumObs
                        If .Row Mod 50 = 0 Then ProgressReporter.DoEvents()

                        'calculate only once
                        du = .ResidTran(.Row)
                        dv = .ResidRaw(.Row)

                        For j = 1 To .FPT.NumParms
                            'only calculate if parameter is optimized
                            If .FPT.FixedBound(j) Then
                                dw = .FPT.Beta(j)
                                'scale the step by the size of the parameter
                                n = .FPT.DerivStep * _
                                    (Math.Abs(dw) + .FPT.DerivStep)

                                'do a difference to calculate the derivative
                                .FPT.Beta(j) = .FPT.Beta(j) + n
                                ComputeResiduals(Fit)
                                ' Rows whose residual equals -1.7E+308 add nothing to the gradient
                                ' or to SSCP.
                                If .ResidTran(.Row) <> -1.7E+308 And _
                                   du <> -1.7E+308 Then

                                    ' StdErr holds the derivative of the residual for parameter j
                                    ' here, not a standard error. It is taken against ResidVal as
                                    ' left by the perturbed ComputeResiduals call.
                                    .StdErr(j) = (du - .ResidVal) / n

                                End If
                                ' The parameter is restored before the next one is perturbed, so
                                ' each derivative is taken around the same point.
                                .FPT.Beta(j) = dw
                            End If
                        Next

                        ' The perturbed calls overwrote these values. The gradient below must use
                        ' the unperturbed residual for this row.
                        .ResidVal = du   'restore original values
                        .ResidTran(.Row) = du
                        .ResidRaw(.Row) = dv
                        If .ResidTran(.Row) <> _
                           -1.7E+308 Then

                            For j = 1 To .FPT.NumParms

                                'compute the right side of the
                                'normal equations
                                .FPT.Gradient(j) = .FPT.Gradient(j) - _
                                   .StdErr(j) * .ResidVal

                                ' Row j of the packed lower triangle starts after j*(j-1)/2 slots.
                                ' With j=3, K=3, and elements (3,1)..(3,3) land in slots 4, 5 and
                                ' 6.
                                K = CInt(j * (j - 1) / 2)

                                'form the lower triangle of the Jacobian
                                For L = 1 To j
                                    .SSCP(K + L) = .SSCP(K + L) + _
                                         .StdErr(j) * .StdErr(L)
                                Next
                            Next
                        End If
                    Next
                    .Iteration = .Iteration + 1
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _
                        ReportSettings.MessageTexts(589) & StringTable.GetString(50054) & .Iteration)
                    ProgressReporter.DoEvents()

                    'copy the .Jacobian, since it'll be modified before
                    'the inversion and solution step
                    For i = 1 To .FPT.NM
                        ' SSCP is overwritten by CholeskyDecomposeWithWork. Keeping the undamped matrix in Jacobian
                        ' lets each lambda retry start from it.
                        .Jacobian(i) = .SSCP(i)
                    Next

                    'copy beta into FBeta
                    For i = 1 To .FPT.NumParms
                        ' Trial steps are measured from FBeta, so a rejected step does not pile up
                        ' on the next lambda retry.
                        .FBeta(i) = .FPT.Beta(i)
                    Next

                    'frees a bound parameter if the gradient points
                    'away from its bound
                    For K = 1 To .FPT.NumParms
                        If .FPT.FixedBound(K) < 0 Then
                            ' FixedBound codes used here: 1 free, 0 fixed, -2 held at the lower
                            ' bound, -1 held at the upper bound. Adding 1.5 gives -0.5 or +0.5, so
                            ' a lower-bound parameter is freed when its gradient is negative and
                            ' an upper-bound one when it is positive. Either way the step along
                            ' minus the gradient leads away from the bound.
                            If (.FPT.FixedBound(K) + 1.5) * .FPT.Gradient(K) > 0 Then
                                .FPT.FixedBound(K) = 1

                                If .ShowIters = 1 Then
                                    AddIterLine(Fit)
                                    With .Iter(.NumIterLines)
                                        .Forced = 1
                                        .Extra = (StringTable.GetString(924812) + Fit.BetaName(K))
                                    End With
                                End If
                            Else
                                'keep it at its bound
                                .FPT.Gradient(K) = 0
                            End If
                        End If
                    Next

                    Do
                        ProgressReporter.DoEvents()

                        'add the diagonal elements to the sscp matrix
                        For j = 1 To .FPT.NumParms
                            ' j*(j+1)/2 is the diagonal slot of row j in the packed triangle, e.g.
                            ' j=3 gives 6. K - i then walks left along the same row, slots 5 and
                            ' 4.
                            K = CInt(j * (j + 1) / 2)

                            ' Every retry rebuilds the diagonal from the undamped copy in
                            ' Jacobian, so raising lambda never compounds. The NashPhi*lambda term
                            ' keeps a zero diagonal positive.
                            .SSCP(K) = (.Jacobian(K) * (1.0# + .Lambda)) + (.NashPhi * .Lambda)
                            ' T0 starts as minus the gradient, and CholeskySolveWithWork replaces it with the
                            ' solved direction.
                            .T0(j) = -.FPT.Gradient(j)

                            'reset the off-diagonal elements of this row
                            If j > 1 Then
                                L = j - 1
                                For i = 1 To L
                                    .SSCP(K - i) = .Jacobian(K - i)
                                Next i
                            End If
                        Next

                        ' Reset before every solve, so a failure flag from an earlier retry cannot
                        ' persist.
                        .FPT.CantCompute = 0

                        'invert by a modified gauss method
                        'solution and inverse matrix is stored back in .SSCP()
                        CurveFitRoutines.CholeskyDecomposeWithWork(.FPT.NumParms, .FPT.CantCompute, .S, .FPT.FixedBound, .SSCP)

                        'Check for nonzero
                        If .FPT.CantCompute Then

                            If .ShowIters = 1 Then
                                AddIterLine(Fit)
                                With .Iter(.NumIterLines)
                                    .Forced = 1
                                    .Extra = StringTable.GetString(1241511)
                                End With
                            End If

                        Else

                            'solve the simultaneous equations
                            'solution is written into .T0()
                            Call CurveFitRoutines.CholeskySolveWithWork(.FPT.NumParms, .FPT.NM, .S, .FPT.FixedBound, .SSCP, .T0)

                            'compute product of the gradient
                            '.FPT.Gradient and the
                            'search direction specified in .T0
                            'to see what the sign of the
                            'derivative is of the sum of
                            'squares residuals with respect
                            'to step length
                            T00 = 0.0#
                            For K = 1 To .FPT.NumParms
                                'If this variable isn't being optimized,
                                'then negate it's search move
                                If .FPT.FixedBound(K) <> 1 Then
                                    ' Parameters that are fixed or held at a bound get no move,
                                    ' and they do not count in the slope T00.
                                    .T0(K) = 0
                                End If
                                T00 = T00 + .FPT.Gradient(K) * .T0(K)

                            Next K
                            ' A positive T00 means the direction goes uphill. The step is skipped
                            ' and lambda is raised instead.
                            If T00 <= 0.0 Then
                                '.StepSize - the relative step size
                                'T00 - the step size

                                .StepSize = 1.0#

                                T00 = .StepSize
                                For L = 1 To .FPT.NumParms
                                    ' A parameter with no move sets no cap.
                                    SqErrda = 1.7E+308
                                    If .T0(L) < 0.0 Then
                                        ' The step is capped at the fraction of T0 that reaches
                                        ' this bound. Logs keep the ratio from overflowing. With
                                        ' FBeta 2, lower bound 0 and T0 -4, the ratio is 0.5 and
                                        ' both signs are -1, so T00 becomes 0.5.
                                        STemp = Math.Abs(.LowerBound(L) - .FBeta(L))
                                        SDivTemp = Math.Abs(.T0(L))
                                        'check for zero so the Log function does not fail
                                        If STemp = 0 Then
                                            ' A parameter already sitting on the bound gives a
                                            ' zero cap, and with it a zero step for every
                                            ' parameter.
                                            SqErrda = 0
                                        Else
                                            DTemp = Math.Log(STemp)
                                            If SDivTemp = 0 Then
                                                SDivTemp = -1.7E+308
                                            Else
                                                SDivTemp = Math.Log(SDivTemp)
                                            End If
                                            ' A log difference of 400 or more stands for a ratio
                                            ' far above 1, so the cap is not applied and T00 stays
                                            ' at most 1.
                                            If DTemp - SDivTemp < 400 Then
                                                SqErrda = Math.Exp(DTemp - SDivTemp)
                                            Else
                                                SqErrda = 1.7E+308
                                            End If
                                        End If
                                        SqErrda = SqErrda * Math.Sign(.T0(L)) * Math.Sign(.LowerBound(L) - .FBeta(L))
                                    ElseIf .T0(L) > 0.0 Then
                                        STemp = Math.Abs(.UpperBound(L) - .FBeta(L))
                                        SDivTemp = Math.Abs(.T0(L))

                                        If STemp = 0 Then
                                            SqErrda = 0
                                        Else
                                            DTemp = Math.Log(STemp)
                                            If SDivTemp = 0 Then
                                                SDivTemp = -1.7E+308
                                            Else
                                                SDivTemp = Math.Log(SDivTemp)
                                            End If
                                            If DTemp - SDivTemp < 400 Then
                                                SqErrda = Math.Exp(DTemp - SDivTemp)
                                            Else
                                                SqErrda = 1.7E+308
                                            End If
                                        End If

                                        SqErrda = SqErrda * Math.Sign(.T0(L)) * Math.Sign(.UpperBound(L) - .FBeta(L))
                                    End If

                                    ' T00 only shrinks from 1, so the step never goes past the
                                    ' full Gauss-Newton move.
                                    If T00 >= SqErrda Then T00 = SqErrda
                                Next L

                                If T00 < .StepSize AndAlso .ShowIters = 1 Then
                                    AddIterLine(Fit)
                                    With .Iter(.NumIterLines)
                                        .Forced = 1
                                        .Extra = _
                                            StringTable.GetString(924849) & _
                                            CStr(CSng(T00)) & StringTable.GetString(924890)
                                    End With
                                End If

                                'new parameter value = old + t(0)' * x
                                'where t(0) = best step length and x is
                                'the search direction.
                                'count the number of variables
                                'which did not move
                                BoundCrossVar = 0

                                For j = 1 To .FPT.NumParms
                                    'If this variable is being optimized, calculate a new value,
                                    'Else let it remain the same
                                    If .FPT.FixedBound(j) <> 0 Then
                                        .FPT.Beta(j) = .FBeta(j) + (T00 * .T0(j))

                                        'if the new and old values are
                                        'equal in single precision, keep
                                        'the old value and count it
                                        If CSng(.FPT.Beta(j) + .NumEqTests) = _
                                            CSng(.FBeta(j) + .NumEqTests) Then
                                            .FPT.Beta(j) = .FBeta(j)
                                            BoundCrossVar = BoundCrossVar + 1
                                        End If
                                    End If
                                Next j

                                'Exit if no parameter could move
                                If BoundCrossVar = (.FPT.NumParms - .FPT.NumParmsNotMasked) Then

                                    If .ShowIters = 1 Then
                                        AddIterLine(Fit)
                                        With .Iter(.NumIterLines)
                                            .Forced = 1
                                            .Extra = StringTable.GetString(812163)
                                        End With
                                        AddIterLine(Fit)
                                        With .Iter(.NumIterLines)
                                            .Forced = 1
                                            .Extra = StringTable.GetString(50054)
                                        End With

                                    End If
                                    ' The pass that moved nothing is taken out of the reported
                                    ' count.
                                    .Iteration = .Iteration - 1
                                    Exit Sub
                                End If

                                'the maximum iteration limit
                                If .Iteration > .MaxIters Then
                                    .Iteration = .Iteration - 1

                                    If .ShowIters = 1 Then
                                        AddIterLine(Fit)
                                        With .Iter(.NumIterLines)
                                            .Forced = 1
                                            .Extra = StringTable.GetString(812216)
                                        End With
                                        AddIterLine(Fit)
                                        With .Iter(.NumIterLines)
                                            .Forced = 1
                                            .Extra = StringTable.GetString(50054)
                                        End With

                                    End If
                                    Exit Sub
                                End If

                                'get the sum of squared errors
                                ComputeResidualSums(Fit)

                                If .FPT.CantCompute Then
                                    .FormError = ReportSettings.MessageTexts(590)
                                    Exit Sub
                                End If
                                'the new sum of squares is improved over
                                'the old so decrease lambda
                                If .FPT.SSError < .FPT.SumSquares Then

                                    'mark parameters that have reached a bound
                                    For K = 1 To .FPT.NumParms
                                        If .FPT.FixedBound(K) > 0 Then
                                            ' The distance to a bound is tested against a relative
                                            ' tolerance of PrecDbl times the bound's size, so
                                            ' bounds near zero still get a small positive margin.
                                            If .FPT.Beta(K) - .LowerBound(K) <= .PrecDbl * _
                                                (Math.Abs(.LowerBound(K)) + .PrecDbl) Then
                                                If .ShowIters = 1 Then
                                                    AddIterLine(Fit)
                                                    With .Iter(.NumIterLines)
                                                        .Forced = 1
                                                        .Extra = _
                                                       (StringTable.GetString(1241592) & _
                                                        Fit.BetaName(K))
                                                    End With
                                                End If
                                                .FPT.FixedBound(K) = -2
                                            End If

                                            If .UpperBound(K) - .FPT.Beta(K) <= .PrecDbl * _
                                                (Math.Abs(.UpperBound(K)) + .PrecDbl) Then
                                                If .ShowIters = 1 Then
                                                    AddIterLine(Fit)
                                                    With .Iter(.NumIterLines)
                                                        .Forced = 1
                                                        .Extra = _
                                                       (StringTable.GetString(1241645) & _
                                                       Fit.BetaName(K))
                                                    End With
                                                End If
                                                .FPT.FixedBound(K) = -1
                                            End If
                                        End If
                                    Next K

                                    ' Jumping back stores the new sum of squares as the accepted
                                    ' one and lowers lambda before the Jacobian is formed again.
                                    GoTo Var01

                                End If
                            End If
                        End If

                        'no improvement, so increase lambda
                        .Lambda = .Lambda * .LambdaIncrease
                        ' With a zero lambda, multiplying could never bring damping back.
                        If .Lambda <= 0.0 Then
                            'Lambda must be positive
                            .Lambda = .PrecDbl
                        End If
                    Loop

                Loop
            End With
        End Sub

        'NOTE - the Fit.Replaces Name1 and Name2 with Y and X for the regression plot
        '       there is probably a better way to do this, but this is it at this time
        Private Sub PrepareRawPlot(ByVal Type As Integer, ByVal EstInd As Integer, ByVal Optimize As Integer, ByRef Fit As FitModels.CFitType, ByVal Name2 As String)
            If Fit.ShowFuncPlotRaw Then

                'setup the print
                Fit.FPT.FuncType = 1
                Fit.FPT.RoutineSet = 3
                Fit.GroupType = 1

                ' The interactive edit flag comes from the first value of the Optimize cell.
                Fit.FPT.EditInteractive = CInt(Cells(Optimize).Values(0))
                Fit.FPT.PlotSubType = Cells(EstInd).Type

                'setup dimension variables
                Fit.FPT.NumRows = Fit.FPT.NumObs

                Fit.FPT.Labels.X = Fit.FPT.LabX
                Dim temp As String

                Select Case Type
                    Case 0
                        Fit.FPT.Labels.Y = Fit.FPT.LabY
                        ' The band width is given as a percentage: AlphaU 0.975 with AlphaL 0.025
                        ' gives 95.
                        temp = CStr(100 * (Fit.FPT.AlphaU - Fit.FPT.AlphaL))
                        Fit.FPT.Labels.T = Fit.FPT.Labels.Y & StringTable.GetString(560752) & Fit.FPT.Labels.X & StringTable.GetString(1182029) & temp & StringTable.GetString(1241698)

                        Fit.FPT.Labels.M = StringTable.GetString(1241739) & _modelName & StringTable.GetString(567839) & Fit.FPT.Mdl0
                        Fit.FPT.Labels.G = (StringTable.GetString(26420))

                    Case 1
                        Fit.FPT.Labels.Y = StringTable.GetString(1241756) & Name2
                        Fit.FPT.Labels.T = Fit.FPT.Labels.Y & StringTable.GetString(560752) & Fit.FPT.Labels.X
                        Fit.FPT.Labels.M = StringTable.GetString(1241777) & Fit.FPT.Mdl0
                        Fit.FPT.Labels.G = (StringTable.GetString(26420))
                        Fit.FPT.Labels.T2 = StringTable.GetString(1241812)

                End Select

                ' These are copied after the Select, so they take the Y label of the chosen Type.
                ' Any other Type keeps the Y label already set.
                Fit.FPT.Labels.XVar = Fit.FPT.Labels.X
                Fit.FPT.Labels.YVar = Fit.FPT.Labels.Y

                Fit.FPT.Labels.XVarDataType = CellWriter.GetDataType(Fit.XVar)
                Fit.FPT.Labels.YVarDataType = CellWriter.GetDataType(Fit.YVar)

                ProgressReporter.DoEvents()
                'Print the plot
                GroupUpdater.DoPlot(Fit, Fit.XRaw, Fit.YRaw, Cells(EstInd).Values(0), _panelForm)
                ProgressReporter.DoEvents()

            End If

        End Sub

        'NOTE - the Fit.Replaces Name1 and Name2 with Y and X for the regression plot
        '       there is probably a better way to do this, but this is it at this time
        Private Sub PrepareTransformedPlot(ByVal EstInd As Integer, ByVal Optimize As Integer, ByRef Fit As FitModels.CFitType)
            If Fit.ShowFuncPlotTrans Then

                'setup the print
                Fit.FPT.FuncType = 2
                Fit.FPT.RoutineSet = 3
                Fit.GroupType = 1

                Fit.FPT.EditInteractive = CInt(Cells(Optimize).Values(0))
                Fit.FPT.PlotSubType = Cells(EstInd).Type

                'setup dimension variables
                Fit.FPT.NumRows = Fit.FPT.NumObs

                Fit.FPT.Labels.X = Fit.FPT.LabX
                Fit.FPT.Labels.Y = Fit.FPT.LabTranY

                Fit.FPT.Labels.XVar = Fit.FPT.Labels.X
                Fit.FPT.Labels.YVar = Fit.FPT.Labels.Y
                Fit.FPT.Labels.T = Fit.FPT.Labels.Y & StringTable.GetString(560752) & Fit.FPT.Labels.X
                Fit.FPT.Labels.G = (StringTable.GetString(26420))
                Fit.FPT.Labels.M = StringTable.GetString(1241739) & _modelName & StringTable.GetString(567839) & Fit.FPT.Mdl0

                ' Only transform number 6 keeps the variable's data kind, and every other
                ' transform gets kind 0.
                Fit.FPT.Labels.XVarDataType = CType(If(Fit.FPT.XTransNo = 6, CInt(CellWriter.GetDataType(Fit.XVar)), 0), DataTypes.DataKind)
                Fit.FPT.Labels.YVarDataType = CType(If(Fit.FPT.YTransNo = 6, CInt(CellWriter.GetDataType(Fit.YVar)), 0), DataTypes.DataKind)

                ProgressReporter.DoEvents()
                'Print the plot
                GroupUpdater.DoPlot(Fit, Fit.XRaw, Fit.YTran, Cells(EstInd).Values(0), _panelForm)
                ProgressReporter.DoEvents()

            End If

        End Sub
#End Region
#End Region
    End Class
End Namespace
