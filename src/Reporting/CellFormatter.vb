Namespace Reporting
''' <summary>
''' Likelihood derivatives and matrices of the mixed-model fit (ModelEstimator): the gradient and
''' Hessian are taken numerically from the likelihood itself.
''' </summary>
Module CellFormatter

    ''' <summary>Copies the size-by-size matrix source into target.</summary>
    Sub CopyMatrix(ByVal size As Integer, ByRef source(,) As Double, ByRef target(,) As Double)
        MatrixPrinter.CopySymmetricMatrix(size, size, source, target)
    End Sub

    ''' <summary>The likelihood of permutation g, and its derivatives as mode asks (see ComputeDerivatives).</summary>
    Sub CalculateLikelihood(ByVal g As Integer, ByVal mode As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        ModelEstimator.ComputeLikelihood(g, model, panel)
        If model.Perm(g).LikeTrouble = 0 Then ComputeDerivatives(g, mode, model, panel)
    End Sub

    ''' <summary>
    ''' The gradient of the log likelihood of permutation g in its parameters (Components(m).B,
    ''' m = 1 To Ni), by central differences. With mode above 0 the Hessian is taken too and Vc is
    ''' its inverse, so the point less Vc times the gradient is the Newton step (as
    ''' ModelEstimator.EstimateStep takes it) and -Vc the parameters' covariance; HessianSing is
    ''' set and Vc is the negated identity when the negated Hessian is not positive definite. With
    ''' mode 0 Vc is the negated identity (a steepest-ascent step). The parameters and likelihood are
    ''' put back afterwards.
    ''' </summary>
    Sub ComputeDerivatives(ByVal g As Integer, ByVal mode As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        Dim n As Integer = model.Ni
        ModelEstimator.FillSubjectValues(2, g, model)
        Dim theta(n) As Double
        For m As Integer = 1 To n
            theta(m) = model.Components(m).B
        Next
        Dim center As Double = model.Perm(g).Likelihood
        Dim steps(n) As Double
        For m As Integer = 1 To n
            steps(m) = 0.0001 * Math.Max(1, Math.Abs(theta(m)))
        Next
        With model.Perm(g).Hy
            ReDim .Gradient(n)
            ReDim .Vc(n, n)
            .HessianSing = 0
            For m As Integer = 1 To n
                .Gradient(m) = (LikelihoodAt(g, model, panel, Shifted(theta, m, steps(m), 0, 0)) - LikelihoodAt(g, model, panel, Shifted(theta, m, -steps(m), 0, 0))) / (2 * steps(m))
            Next
            If mode > 0 AndAlso n > 0 Then
                Dim negHessian(n, n) As Double
                For a As Integer = 1 To n
                    For b As Integer = a To n
                        Dim second As Double
                        If a = b Then
                            second = (LikelihoodAt(g, model, panel, Shifted(theta, a, steps(a), 0, 0)) - 2 * center + LikelihoodAt(g, model, panel, Shifted(theta, a, -steps(a), 0, 0))) / (steps(a) * steps(a))
                        Else
                            second = (LikelihoodAt(g, model, panel, Shifted(theta, a, steps(a), b, steps(b))) - LikelihoodAt(g, model, panel, Shifted(theta, a, steps(a), b, -steps(b))) -
                                      LikelihoodAt(g, model, panel, Shifted(theta, a, -steps(a), b, steps(b))) + LikelihoodAt(g, model, panel, Shifted(theta, a, -steps(a), b, -steps(b)))) / (4 * steps(a) * steps(b))
                        End If
                        negHessian(a, b) = -second
                        negHessian(b, a) = -second
                    Next
                Next
                Dim determinant As Double
                MatrixPrinter.InvertMatrixInPlace(negHessian, n, determinant, 1.0E-12)
                If determinant = 0 OrElse Double.IsNaN(determinant) Then
                    .HessianSing = 1
                Else
                    For a As Integer = 1 To n
                        For b As Integer = 1 To n
                            .Vc(a, b) = -negHessian(a, b)
                        Next
                    Next
                End If
            End If
            If mode = 0 OrElse .HessianSing = 1 Then
                ReDim .Vc(n, n)
                For m As Integer = 1 To n
                    .Vc(m, m) = -1
                Next
            End If
        End With
        Dim gradient() As Double = model.Perm(g).Hy.Gradient
        Dim vc(,) As Double = model.Perm(g).Hy.Vc
        Dim singular As Integer = model.Perm(g).Hy.HessianSing
        ModelHelpers.SetParameters(g, model, theta)
        ModelEstimator.ComputeLikelihood(g, model, panel)
        model.Perm(g).Hy.Gradient = gradient
        model.Perm(g).Hy.Vc = vc
        model.Perm(g).Hy.HessianSing = singular
    End Sub

    Private Function LikelihoodAt(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm, ByVal point() As Double) As Double
        ModelHelpers.SetParameters(g, model, point)
        ModelEstimator.ComputeLikelihood(g, model, panel)
        Return model.Perm(g).Likelihood
    End Function

    ''' <summary>theta with da added to element a and db to element b (b 0 for none).</summary>
    Private Function Shifted(ByVal theta() As Double, ByVal a As Integer, ByVal da As Double, ByVal b As Integer, ByVal db As Double) As Double()
        Dim point() As Double = CType(theta.Clone(), Double())
        point(a) += da
        If b > 0 Then point(b) += db
        Return point
    End Function

    ''' <summary>
    ''' Readies permutations 0 and 1 (permutation 1 searches, 0 takes the fit for the tests) and
    ''' section 0: each starts from permutation 1's parameters.
    ''' </summary>
    Sub AllocateItems(ByRef model As Analysis3.AnalysisData)
        If model.Perm Is Nothing OrElse model.Perm.Length < 2 Then ReDim Preserve model.Perm(1)
        If model.Sect Is Nothing Then ReDim model.Sect(0)
        model.Perm(0) = ConvergenceChecker.Copy(model.Perm(1))
        model.Sect(0) = ConvergenceChecker.Copy(model.Perm(1))
        ReDim model.Perm(1).Subject(3)
    End Sub

    ''' <summary>
    ''' Section g takes permutation g's fit (with its derivatives), and S_Square the sum of the
    ''' squared residuals of the fixed effects over the subjects (ModelEstimator.ComputeResiduals).
    ''' </summary>
    Sub EvaluateSumsOfSquares(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        model.Sect(g) = ConvergenceChecker.Copy(model.Perm(g))
        model.Pool_E.B = model.Perm(g).B
        model.S_Square = 0
        model.ScratchFile.Seek(0, IO.SeekOrigin.Begin)
        For s As Integer = 1 To model.NumSubject
            Dim record As Analysis3.MxM_SDataType = Nothing
            model.ScratchFile.ReadRecord(record)
            ModelEstimator.ComputeResiduals(model.Pool_E, record)
            For j As Integer = 1 To record.Ni
                model.S_Square += record.EI(j, 1) ^ 2
            Next
        Next
    End Sub

    ''' <summary>One linear test per term of the significance model, each labelled with its term.</summary>
    Sub InitializeLinTests(ByRef model As Analysis3.AnalysisData)
        ReDim model.Lt(model.SigRegModel.NumTerms)
        For t As Integer = 1 To model.SigRegModel.NumTerms
            model.Lt(t).Ls.Label = model.SigRegModel.Terms(t).NameCase
        Next
    End Sub

End Module
End Namespace
