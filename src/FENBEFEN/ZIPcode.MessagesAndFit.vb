' Fills the Labels table with strings looked up from StringTable by id, and fits a zero-inflated
' count model by Newton-Raphson iteration. FitModel keeps counting-process coefficients in the low
' slots of SubModel.Beta and zero-process coefficients right after them. On each pass it sums
' every observed row's weighted log-likelihood, gradient and Hessian, then adds HessInv times Grad
' to BetaNew. Per-row predictions and residuals are written back into RowStats and Rows, and one
' progress line per pass goes to the panel's notes box. The loop ends when the relative change in
' log-likelihood falls below MinBetaChange, or after MaxIterations.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode

#Region "Private Variables and Subroutines"

    Private Sub LoadMessages()

        ' Labels covers indices 0 through 37, and ReDim clears it; index 0 and indices 29 through
        ' 34 are not assigned in this routine.
        ReDim Labels(37)

        Labels(1) = StringTable.GetString(1342741)
        Labels(2) = StringTable.GetString(865697)
        Labels(3) = StringTable.GetString(865766)
        Labels(4) = StringTable.GetString(865809)
        Labels(5) = StringTable.GetString(865872)
        Labels(6) = StringTable.GetString(865220)
        Labels(7) = StringTable.GetString(865923)
        Labels(8) = StringTable.GetString(865948)
        Labels(9) = StringTable.GetString(865983)
        Labels(10) = StringTable.GetString(857510)
        Labels(11) = StringTable.GetString(576077)
        Labels(12) = StringTable.GetString(866032)
        Labels(13) = StringTable.GetString(796367)
        Labels(14) = StringTable.GetString(866125)
        Labels(15) = StringTable.GetString(865157)
        Labels(16) = StringTable.GetString(676010)
        Labels(17) = StringTable.GetString(866160)
        Labels(18) = StringTable.GetString(767587)
        Labels(19) = StringTable.GetString(767844)
        Labels(20) = StringTable.GetString(767869)
        Labels(21) = StringTable.GetString(767896)
        Labels(22) = StringTable.GetString(654856)
        Labels(23) = StringTable.GetString(648941)
        Labels(24) = StringTable.GetString(648972)
        Labels(25) = StringTable.GetString(1341270)
        Labels(26) = StringTable.GetString(414827)
        Labels(27) = ""
        Labels(28) = ""
        Labels(35) = StringTable.GetString(858426)
        Labels(36) = StringTable.GetString(866320)
        Labels(37) = StringTable.GetString(1071804)

    End Sub
#End Region

#Region "Logistic ZI Subroutines"
    ''' <summary>
    ''' Rows and RowStats are read in parallel from index 1 to the counting model's row total.
    ''' Zero-process offsets and covariates come from Rows, counting-process ones from RowStats,
    ''' RowStats.Gamma weights each row and RowStats.Scale holds the observed count. NumActiveXs
    ''' must be at least NumXsCount plus NumXsZero, because Beta and Hess are sized by it but
    ''' indexed up to that sum.
    ''' </summary>
    Private Sub FitModel(ByRef SummaryRec As ZIPRegSumType, _
        ByRef SubModel As ZIPSubModelType, ByRef RowStats() As CaseRow, _
        ByRef Rows() As CaseRow, ByRef PnlFrmObj As PanelFrm)

        'This procedure fits the zero inflated logistic model for count data.

        Dim SumXObs As Double
        Dim Theta As Double
        Dim log_Theta As Double
        Dim XB As Double
        Dim XBZero As Double
        Dim MuX As Double
        Dim _1PlusMux As Double
        Dim _1PlusMux_sq As Double
        Dim IXs As Integer
        Dim IRow As Integer
        Dim IOb As Integer
        Dim K As Integer
        Dim LL As Double
        Dim LogLike_ZILogisPois As Double
        Dim LogLike_ZIPois As Double
        Dim RowNum As Integer
        Dim I As Integer
        Dim J As Integer
        Dim iI As Integer
        Dim iJ As Integer
        Dim Fx As Double
        Dim FxPos As Double
        Dim FxCount As Double
        Dim FxPos_sq As Double
        Dim OldLogLike As Double
        Dim LastLogLike As Double
        Dim Dup As Boolean
        Dim NumXsCount As Integer
        Dim NumXsZero As Integer
        Dim NumXsTotal As Integer
        Dim MuXX As Double
        Dim Bb As Double()
        Dim Fi_fiPlus1 As Double
        Dim RowPct As Double
        Dim XsCount() As Double
        Dim XsZero() As Double
        Dim RowVals() As Double

        NumXsCount = SummaryRec.Mdl(ZIPModels.ModelCounting).NumXs
        NumXsZero = SummaryRec.Mdl(ZIPModels.ModelZeroProcess).NumXs
        NumXsTotal = NumXsCount + NumXsZero

        ReDim SubModel.Beta(0 To SubModel.NumActiveXs)
        ReDim SubModel.BetaNew(0 To SubModel.NumActiveXs)
        ReDim SubModel.Hess(0 To SubModel.NumActiveXs, 0 To SubModel.NumActiveXs)
        ReDim RowVals(0 To SummaryRec.Mdl(ZIPModels.ModelCounting).NumRows.Total)

        'Initialize all model statistics to zero.
        For I = 1 To SubModel.NumActiveXs
            SubModel.Beta(I) = 0
            SubModel.BetaNew(I) = 0
            For J = 1 To SubModel.NumActiveXs
                SubModel.Hess(I, J) = 0
            Next J
        Next I

        'Start the first beta parameter of each process at 1/2.
        'The others will stay at zero.
        If NumXsCount > 0 Then SubModel.BetaNew(1) = 0.5#
        ' Zero-process coefficients start at NumXsCount+1, so with 2 counting covariates the first
        ' zero-process coefficient is BetaNew(3).
        If NumXsZero > 0 Then SubModel.BetaNew(NumXsCount + 1) = 0.5#

        OldLogLike = 0
        SubModel.PctDiffLL = 0
        Dup = False

        ' Passes run from 0 through MaxIterations inclusive, so there are at most MaxIterations+1
        ' evaluations, each at the Beta promoted from BetaNew.
        For IOb = 0 To SummaryRec.MaxIterations

            SubModel.Iterations = IOb

            'Move BetaNew to Beta
            For I = 0 To SubModel.NumActiveXs
                SubModel.Beta(I) = SubModel.BetaNew(I)
            Next I

            ProgressReporter.DoEvents()

            IRow = 0
            SubModel.Grad = New Double(SubModel.NumActiveXs) {}
            ' Gradient and Hessian are sums over rows at the current Beta, so they are rebuilt
            ' from fresh arrays on every pass.
            SubModel.Hess = New Double(SubModel.NumActiveXs, SubModel.NumActiveXs) {}
            For I = 1 To SubModel.NumActiveXs
                SubModel.Grad(I) = 0
                For J = 1 To SubModel.NumActiveXs
                    SubModel.Hess(I, J) = 0
                Next J
            Next I
            SumXObs = 0
            SummaryRec.DevP = 0
            SummaryRec.Pearson = 0
            LogLike_ZILogisPois = 0
            LogLike_ZIPois = 0
            LL = 0

            For RowNum = 1 To SummaryRec.Mdl(ZIPModels.ModelCounting).NumRows.Total

                '************** Zero Process Variables
                XBZero = Rows(RowNum).Residual

                XsZero = New Double(NumXsZero) {}
                For IXs = 1 To NumXsZero
                    XsZero(IXs) = Rows(RowNum).Targets(IXs)
                    XBZero += SubModel.Beta(IXs + NumXsCount) * XsZero(IXs)
                Next IXs
                ' Exp overflows a Double just above 709, so predictors of 700 or more are clamped
                ' to 1E+300 instead of becoming infinity.
                If XBZero < 700.0# Then
                    MuXX = System.Math.Exp(XBZero)
                Else
                    MuXX = 1.0E+300
                End If
                ' MuXX, the odds of the zero state, is stored in both row arrays.
                RowStats(RowNum).Epsilon = MuXX
                Rows(RowNum).Epsilon = MuXX

                '************** Counting Process Variables
                XB = RowStats(RowNum).Residual
                XsCount = New Double(NumXsCount) {}
                For IXs = 1 To NumXsCount
                    XsCount(IXs) = RowStats(RowNum).Targets(IXs)
                    XB += SubModel.Beta(IXs) * XsCount(IXs)
                Next IXs
                If XB < 700.0# Then
                    Theta = System.Math.Exp(XB)
                Else
                    Theta = 1.0E+300
                End If

                RowStats(RowNum).Theta = Theta
                Rows(RowNum).Theta = Theta

                ' Scale is the observed count y: -1.7E+308 marks a missing count, and 0 selects
                ' the zero-count branch below.
                log_Theta = RowStats(RowNum).Scale

                ' Theta is already capped, so this test only guards exp(Theta); MuX then equals
                ' MuXX divided by the Poisson zero probability exp(-Theta).
                If Theta < 700 Then
                    Fx = System.Math.Exp(-Theta)
                    FxPos = System.Math.Exp(Theta)
                Else
                    Fx = 0.0#
                    FxPos = 1.0E+300
                End If

                MuX = FxPos * MuXX
                _1PlusMux = MuX + 1
                _1PlusMux_sq = _1PlusMux * _1PlusMux

                With RowStats(RowNum)
                    ' Zeta is the zero-state probability, Kappa the expected count, Lambda its
                    ' variance, Eta its standard deviation, Gradient the raw residual and
                    ' Tolerance the Pearson residual; for Epsilon 1, Theta 2 and y 3 this gives
                    ' Zeta 0.5, Kappa 1, Lambda 2, Eta about 1.414, Gradient 2 and Tolerance about
                    ' 1.414.
                    .Zeta = .Epsilon / (1 + .Epsilon)
                    .Kappa = .Theta * (1 - .Zeta)
                    .Lambda = .Kappa * (1 + .Theta * .Zeta)
                    .Eta = System.Math.Sqrt(System.Math.Abs(.Lambda))
                    If log_Theta <> -1.7E+308 Then
                        .Gradient = log_Theta - .Kappa
                        If .Eta > 0.0# Then
                            .Tolerance = .Gradient / .Eta
                        Else
                            .Tolerance = -1.7E+308
                        End If
                    Else
                        .Gradient = -1.7E+308
                        .Tolerance = -1.7E+308
                    End If
                End With
                ' A row whose count is the missing marker keeps the values above but adds nothing
                ' to the weight, the likelihood, its gradient or its Hessian.
                If log_Theta = -1.7E+308 Then Continue For
                ' SumXObs totals the weights of rows with an observed count and later scales AICn.
                SumXObs = SumXObs + Rows(RowNum).Gamma

                ' Every observed row pays log(1 + MuXX), the normalizer of the logistic zero-state
                ' probability, and this total is subtracted from the log-likelihood at the end.
                LL = LL + RowStats(RowNum).Gamma * System.Math.Log(1 + MuXX)

                'Set up the Gradiant (vector)
                Fi_fiPlus1 = MuXX / (MuXX + 1)
                For IXs = 1 To NumXsZero
                    iI = IXs + NumXsCount
                    SubModel.Grad(iI) -= RowStats(RowNum).Gamma * Fi_fiPlus1 * XsZero(IXs)
                Next IXs

                'Set up the Hessian (matrix)
                RowPct = MuXX / ((MuXX + 1) * (MuXX + 1))
                For I = 1 To NumXsZero
                    iI = I + NumXsCount
                    For J = 1 To NumXsZero
                        iJ = J + NumXsCount
                        SubModel.Hess(iI, iJ) -= RowStats(RowNum).Gamma * XsZero(I) * XsZero(J) * RowPct
                    Next J
                Next I

                ' A zero count can come from either state, so its likelihood is (MuXX +
                ' exp(-Theta))/(1+MuXX); for Theta 2 and MuXX 1, Fx is about 0.135, MuX about 7.39
                ' and the count gradient factor -2/8.39, about -0.238.
                If log_Theta = 0.0# Then
                    'ZERO BELOW
                    LogLike_ZILogisPois += RowStats(RowNum).Gamma * System.Math.Log(MuXX + Fx)
                    RowPct = -Theta / _1PlusMux
                    Fi_fiPlus1 = Theta * ((Theta - 1) * MuX - 1) / _1PlusMux_sq
                    For IXs = 1 To NumXsCount
                        SubModel.Grad(IXs) += RowStats(RowNum).Gamma * RowPct * XsCount(IXs)
                        For J = 1 To NumXsCount
                            SubModel.Hess(IXs, J) += RowStats(RowNum).Gamma * XsCount(IXs) * XsCount(J) * Fi_fiPlus1
                        Next J
                    Next IXs

                    RowPct = MuX / _1PlusMux
                    Fi_fiPlus1 = MuX / _1PlusMux_sq
                    For IXs = 1 To NumXsZero
                        iI = IXs + NumXsCount
                        SubModel.Grad(iI) += RowStats(RowNum).Gamma * RowPct * XsZero(IXs)
                        For J = 1 To NumXsZero
                            iJ = J + NumXsCount
                            SubModel.Hess(iI, iJ) += RowStats(RowNum).Gamma * XsZero(IXs) * XsZero(J) * Fi_fiPlus1
                        Next J
                    Next IXs

                    ' Only zero counts couple the two processes; each cross term is copied to the
                    ' mirrored cell so the Hessian stays symmetric.
                    RowPct = Theta * MuX / _1PlusMux_sq
                    For IXs = 1 To NumXsCount
                        For J = 1 To NumXsZero
                            iJ = J + NumXsCount
                            SubModel.Hess(IXs, iJ) += RowStats(RowNum).Gamma * XsCount(IXs) * XsZero(J) * RowPct
                            SubModel.Hess(iJ, IXs) = SubModel.Hess(IXs, iJ)
                        Next J
                    Next IXs

                Else
                    'Log Likelihood for the Pos. part of the Logistic_Poisson model.
                    'ADD POS BELOW
                    FxCount = 0
                    ' Summing log K up to y gives log(y!), so a positive count adds the Poisson
                    ' term y*XB - Theta - log(y!); the log(1+MuXX) already charged supplies the
                    ' non-zero-state factor.
                    For K = 1 To CInt(log_Theta)
                        FxCount += System.Math.Log(K)
                    Next K
                    LogLike_ZIPois = LogLike_ZIPois + _
                        RowStats(RowNum).Gamma * (log_Theta * XB - Theta - FxCount)

                    'Set up the Gradiant and the Hessian (matrix)
                    FxPos_sq = log_Theta - Theta
                    ' A positive count adds the plain Poisson score (y - Theta)x and curvature
                    ' -Theta x x to the counting block only.
                    For IXs = 1 To NumXsCount
                        SubModel.Grad(IXs) += RowStats(RowNum).Gamma * FxPos_sq * XsCount(IXs)
                        For J = 1 To NumXsCount
                            SubModel.Hess(IXs, J) -= RowStats(RowNum).Gamma * XsCount(IXs) * XsCount(J) * Theta
                        Next J
                    Next IXs
                End If

            Next RowNum

            ' Negating the first NumXsTotal rows and columns turns the summed second derivatives
            ' into the observed information before it is passed with that size to
            ' CopyHessianSubset, whose HessInv drives the step below.
            For I = 1 To NumXsTotal
                For J = 1 To NumXsTotal
                    SubModel.Hess(I, J) = -SubModel.Hess(I, J)
                Next J
            Next I

            CopyHessianSubset(NumXsTotal, SubModel.Hess, SubModel.HessInv)

            ' Total log-likelihood is the zero-count and positive-count terms minus the normalizer
            ' LL.
            SubModel.LogLike = LogLike_ZILogisPois + LogLike_ZIPois - LL

            ' The first pass has no previous value, so PctDiffLL is just |LogLike|; later it is
            ' the relative change, e.g. -100 then -99 gives 0.0101, and a LogLike of exactly 0
            ' leaves PctDiffLL and OldLogLike untouched.
            If SubModel.Iterations = 0 Then
                OldLogLike = SubModel.LogLike
                SubModel.PctDiffLL = System.Math.Abs(SubModel.LogLike)
            ElseIf SubModel.LogLike <> 0.0# Then
                SubModel.PctDiffLL = System.Math.Abs((OldLogLike - SubModel.LogLike) / SubModel.LogLike)
                If SubModel.PctDiffLL < SummaryRec.MinBetaChange Then Dup = True
                OldLogLike = SubModel.LogLike
            End If

            ' AIC1 charges one parameter per active coefficient, and AICn divides it by the total
            ' observed weight, with -1.7E+308 marking that no row was observed.
            SubModel.AIC1 = -2 * (SubModel.LogLike - SubModel.NumActiveXs)

            If SumXObs > 0.0# Then
                SubModel.AICn = SubModel.AIC1 / SumXObs
            Else
                SubModel.AICn = -1.7E+308
            End If

            With PnlFrmObj
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(997107) & CStr(SubModel.Iterations) & _
                                StringTable.GetString(1071667) & CStr(SubModel.LogLike))
            End With

            LastLogLike = SubModel.LogLike

            '***************   Obtain BetaNew   *****************

            ReDim Bb(0 To SubModel.NumActiveXs)

            ' Bb is HessInv times Grad over all active coefficients; the ReDim above zeroes it on
            ' each pass so the sums start from nothing.
            For I = 1 To SubModel.NumActiveXs
                For J = 1 To SubModel.NumActiveXs
                    Bb(I) += SubModel.HessInv(I, J) * SubModel.Grad(J)
                Next J
            Next I

            For I = 1 To SubModel.NumActiveXs
                SubModel.BetaNew(I) = SubModel.BetaNew(I) + Bb(I)
            Next I

            ' The step is applied before this exit, so afterwards BetaNew is one step past Beta,
            ' the values at which LogLike, Grad and the row statistics were last computed.
            If Dup Then Exit For

        Next IOb

    End Sub
#End Region

End Class
End Namespace
