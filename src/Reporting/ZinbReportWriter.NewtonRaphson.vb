' Fits a zero-inflated negative binomial sub-model by Newton-Raphson and loads report label texts.
' FitSubModel seeds a parameter vector: the dispersion theta sits at index 0, the count-model
' coefficients at 1..Ntcntx, and the inflation-model coefficients after them. Each iteration sums
' weighted per-row log-likelihood, gradient and Hessian terms, then inverts the negated Hessian
' through InvertInformationMatrix. It then moves BetaNew by HessInv times Grad. As a side effect
' it writes each row's fitted values into both the O and O2 arrays. LoadLabelTexts fills _labels
' from StringTable.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting
	Partial Friend NotInheritable Class ZinbReportWriter

		''' <summary>
		''' Every row term is weighted by O(i).Epsilon. The count predictor uses O(i).Predictions
		''' and the inflation predictor uses O2(i).Predictions, and both are indexed through the
		''' same SubR.IXD(ii). Arrays are sized by NumActiveXs, while the negation and inversion use
		''' r = Ntcntx + Ntcntz.
		''' </summary>
		Private Sub FitSubModel(ByRef rs As FENBEFEN.ZINBRegSumType, ByRef SubR As FENBEFEN.ZINBSubModelType, ByRef O() As RegressionParams, ByRef O2() As RegressionParams, ByRef p As FENBEFEN.PanelFrm)
			'Run the Newton-Raphson algorithm and update BetaNew
			Dim dSum() As Double
			Dim BelowRC As Boolean 'Below required convergence
			Dim LastLL As Double, LLast As Double
			Dim Ntcntx As Integer, Ntcntz As Integer, r As Integer
			Dim i As Integer, j As Integer, ii As Integer, jj As Integer, Sjj As Integer, w As Integer
			Dim Cnt As Integer
			Dim th As Double, Y_K As Double, Y1_NB As Double, CNB As Double
			Dim CLS As Double, Sum_CLS As Double, Sum_CMPPY As Double, Sum_CLSPY_CMPPY As Double
			Dim CExp As Double, CMP As Double, Sum_CLSPY_CMPPY2 As Double, Sum6 As Double, Sum7 As Double
			Dim Sum0 As Double, Sum4 As Double, Sum5 As Double, SumLogFact As Double
			Dim nu As Double, Mu As Double, ExpNu As Double, ExpMu As Double, varr As Double
			Dim NuX() As Double, XMu() As Double, Chg() As Double
			Dim ThSq As Double, ThMu As Double, OnePlusThMu As Double, PowK As Double, InvPowK As Double
			Dim LogOnePlus As Double, DenK As Double
			Dim ExpNu1Sq As Double, ExpNuRatio As Double, ExpNuRatio2 As Double
			Dim dTheta As Double, NumTT As Double, DenTT As Double, FacTT As Double
			Dim ExpNuW As Double, NumBB As Double, DenBB As Double, FacBB As Double
			Dim NumTB As Double, FacTB As Double
			Dim TermA As Double, NumTA As Double, DenTA As Double, FacTA As Double
			Dim NumBA As Double, DenBA As Double, FacBA As Double
			Dim TermAA1 As Double, TermAA2 As Double, TermAA3 As Double, DenAA As Double
			Dim P0 As Double, SumLogY1 As Double, Sum1 As Double, DenY As Double, LogFactY As Double
			Dim FacG As Double, FacH As Double, NumAA As Double, DenAA2 As Double, FacAA As Double

			ReDim SubR.Beta(SubR.NumActiveXs)
			ReDim SubR.BetaNew(SubR.NumActiveXs)
			ReDim SubR.Hess(SubR.NumActiveXs, SubR.NumActiveXs)
			' Set the number of X's in each model
			Ntcntx = rs.Mdl(0).NumXs
			Ntcntz = rs.Mdl(1).NumXs
			r = Ntcntx + Ntcntz

			ReDim dSum(rs.Mdl(0).NumRows.Total)
			' Set Initial values of BetaNew
			For i = 0 To SubR.NumActiveXs
				SubR.Beta(i) = 0
				SubR.BetaNew(i) = 0
				For j = 0 To SubR.NumActiveXs
					SubR.Hess(i, j) = 0
				Next
			Next
			' With AlphaDispFlag = 1, theta starts at rs.AlphaDisp. Its Hessian row and column
			' later become identity and Chg(0) is forced to 0, so theta stays fixed. Otherwise
			' theta starts at 0.2.
			If rs.AlphaDispFlag = 1 Then
				SubR.BetaNew(0) = rs.AlphaDisp
			Else
				SubR.BetaNew(0) = 0.2
			End If
			' Only the first coefficient of each sub-model starts at 0.5. For example, with Ntcntx
			' = 2, Ntcntz = 1 and the flag off, BetaNew starts as {0.2, 0.5, 0, 0.5}.
			If Ntcntx > 0 Then SubR.BetaNew(1) = 0.5
			If Ntcntz > 0 Then SubR.BetaNew(Ntcntx + 1) = 0.5
			LastLL = 0
			SubR.PctDiffLL = 0

			BelowRC = False

			' Newtons Method begins here
			For w = 0 To rs.MaxIterations
				SubR.Iterations = w
				For i = 0 To SubR.NumActiveXs
					SubR.Beta(i) = SubR.BetaNew(i)
				Next
				' Yields to the UI once per iteration so long fits don't freeze the form.
				ProgressReporter.DoEvents()
				Cnt = 0

				' Initialize everything to zero
				ReDim SubR.Grad(SubR.NumActiveXs)
				ReDim SubR.Hess(SubR.NumActiveXs, SubR.NumActiveXs)
				For i = 0 To SubR.NumActiveXs
					SubR.Grad(i) = 0
					For j = 0 To SubR.NumActiveXs
						SubR.Hess(i, j) = 0
					Next
				Next

				SumLogFact = SubR.SumLogFactorialY
				CExp = 0
				CMP = 0
				Sum_CLSPY_CMPPY2 = 0
				Sum6 = 0
				Sum7 = 0
				Sum0 = 0
				rs.DevP = 0
				rs.Pearson = 0
				th = SubR.Beta(0)
				' Guards 1/theta and Log(theta). A zero theta gives Y_K = 0, and a non-positive
				' theta gives CNB = 0.
				If th <> 0 Then
					Y_K = 1 / th
					Y1_NB = Y_K * Y_K
				Else
					Y_K = 0
					Y1_NB = 0
				End If
				If th > 0 Then
					CNB = Log(th)
				Else
					CNB = 0
				End If
				CLS = 0
				Sum_CLS = 0
				Sum_CMPPY = 0
				Sum_CLSPY_CMPPY = 0
				Sum4 = 0
				Sum5 = 0
				' Rows are indexed from 1. Sum0 totals the Epsilon weights, which AICn uses later.
				For i = 1 To rs.Mdl(0).NumRows.Total
					Sum0 = Sum0 + O2(i).Epsilon
					' The inflation predictor nu starts from O2(i).Variance and adds each
					' inflation coefficient times its prediction column.
					nu = O2(i).Variance
					ReDim NuX(Ntcntz)
					For ii = 1 To Ntcntz
						NuX(ii) = O2(i).Predictions(SubR.IXD(ii))
						nu = nu + SubR.Beta(ii + Ntcntx) * NuX(ii)
					Next
					' Exp of a Double overflows to infinity just above 709. The cap at 700
					' substitutes 1E+300 so later ratios stay finite.
					If nu < 700 Then
						ExpNu = Exp(nu)
					Else
						ExpNu = 1.0E+300
					End If
					O(i).Residual = ExpNu
					O2(i).Residual = ExpNu
					Mu = O(i).Variance
					ReDim XMu(Ntcntx)
					For ii = 1 To Ntcntx
						XMu(ii) = O(i).Predictions(SubR.IXD(ii))
						Mu = Mu + SubR.Beta(ii) * XMu(ii)
					Next
					If Mu < 700 Then
						ExpMu = Exp(Mu)
					Else
						ExpMu = 1.0E+300
					End If
					O(i).Gamma = ExpMu
					O2(i).Gamma = ExpMu
					' PowK = (1+theta*mu)^(1/theta), so InvPowK is the negative binomial zero
					' probability. For example, theta = 0.5 and mu = 2 give 1+theta*mu = 2, PowK =
					' 4 and InvPowK = 0.25.
					ThSq = th * th
					ThMu = th * ExpMu
					OnePlusThMu = 1 + ThMu
					PowK = Pow(OnePlusThMu, Y_K)
					InvPowK = 1 / PowK
					LogOnePlus = Log(Abs(OnePlusThMu))
					DenK = ExpNu * PowK + 1
					varr = O(i).Tolerance

					' Threshold is the inflation probability pi = e^nu/(1+e^nu). Median is the
					' mixture mean mu(1-pi), and Delta is its variance mu(1-pi)(1+mu(pi+theta)).
					' Weight is the observed count minus the mean, and Bias divides that by the
					' standard deviation. A count of -1.7E+308 marks a missing value.
					O(i).Threshold = O(i).Residual / (1 + O(i).Residual)
					O(i).Median = O(i).Gamma * (1 - O(i).Threshold)
					O(i).Delta = O(i).Median * (1 + O(i).Gamma * (O(i).Threshold + SubR.Beta(0)))
					O(i).Lower = Sqrt(Abs(O(i).Delta))
					If varr <> -1.7E+308 Then
						O(i).Weight = varr - O(i).Median
						If O(i).Lower > 0 Then
							O(i).Bias = O(i).Weight / O(i).Lower
						Else
							O(i).Bias = -1.7E+308
						End If
					Else
						O(i).Weight = -1.7E+308
						O(i).Bias = -1.7E+308
					End If
					' Rows with the missing-count value add nothing to the likelihood, the
					' gradient or the Hessian.
					If varr <> -1.7E+308 Then
					'Calculations for 2nd derivatives
					ExpNu1Sq = (ExpNu + 1) * (ExpNu + 1)
					' These terms apply to every counted row. The log-likelihood subtracts
					' log(1+e^nu) through Sum_CLSPY_CMPPY. The inflation coefficients get a
					' logistic gradient and a Hessian term -x*x*e^nu/(1+e^nu)^2.
					Sum_CLSPY_CMPPY = Sum_CLSPY_CMPPY + O(i).Epsilon * Log(1 + ExpNu)
					ExpNuRatio = ExpNu / (ExpNu + 1)
					For ii = 1 To Ntcntz
						jj = ii + Ntcntx
						SubR.Grad(jj) = SubR.Grad(jj) - O(i).Epsilon * ExpNuRatio * NuX(ii)
					Next

					ExpNuRatio2 = ExpNu / ExpNu1Sq
					For ii = 1 To Ntcntz
						jj = ii + Ntcntx
						For j = 1 To Ntcntz
							Sjj = j + Ntcntx
							SubR.Hess(jj, Sjj) = SubR.Hess(jj, Sjj) - O(i).Epsilon * NuX(ii) * NuX(j) * ExpNuRatio2
						Next
					Next

					' A zero count has likelihood (e^nu + (1+theta*mu)^(-1/theta))/(1+e^nu). Each
					' off-diagonal Hessian block is copied to its mirror entry so the matrix stays
					' symmetric.
					If varr = 0 Then		'Zero count
						CLS = CLS + O(i).Epsilon * Log(ExpNu + InvPowK)
						SubR.Grad(0) = SubR.Grad(0) + O(i).Epsilon * (OnePlusThMu * LogOnePlus - ThMu) / (OnePlusThMu * (ExpNu * PowK + 1) * ThSq)
						dTheta = -ExpMu * Pow(OnePlusThMu, -1 - Y_K) / (ExpNu + InvPowK)
						NumTT = ExpMu * ((ExpMu - 1) * ExpNu * PowK - 1)
						DenTT = Pow(OnePlusThMu * DenK, 2)
						FacTT = NumTT / DenTT
						For ii = 1 To Ntcntx
							SubR.Grad(ii) = SubR.Grad(ii) + O(i).Epsilon * dTheta * XMu(ii)
							For j = 1 To Ntcntx
								SubR.Hess(ii, j) = SubR.Hess(ii, j) + O(i).Epsilon * XMu(ii) * XMu(j) * FacTT
							Next
						Next
						ExpNuW = ExpNu / (ExpNu + InvPowK)
						NumBB = ExpNu * PowK
						DenBB = Pow(DenK, 2)
						FacBB = NumBB / DenBB
						For ii = 1 To Ntcntz
							Sjj = ii + Ntcntx
							SubR.Grad(Sjj) = SubR.Grad(Sjj) + O(i).Epsilon * ExpNuW * NuX(ii)
							For j = 1 To Ntcntz
								jj = j + Ntcntx
								SubR.Hess(Sjj, jj) = SubR.Hess(Sjj, jj) + O(i).Epsilon * NuX(ii) * NuX(j) * FacBB
							Next
						Next
						NumTB = ExpMu * ExpNu * Pow(OnePlusThMu, Y_K - 1)
						FacTB = NumTB / Pow(DenK, 2)
						For ii = 1 To Ntcntx
							For j = 1 To Ntcntz
								jj = j + Ntcntx
								SubR.Hess(ii, jj) = SubR.Hess(ii, jj) + O(i).Epsilon * XMu(ii) * NuX(j) * FacTB
								SubR.Hess(jj, ii) = SubR.Hess(ii, jj)
							Next
						Next
						TermA = th * ExpNu * PowK + ExpNu * PowK + th
						NumTA = th * ExpMu * TermA - ExpNu * Pow(OnePlusThMu, 1 + Y_K) * LogOnePlus
						DenTA = ThSq * OnePlusThMu * OnePlusThMu * Pow(ExpNu * PowK + 1, 2)
						FacTA = NumTA / DenTA
						For ii = 1 To Ntcntx
							SubR.Hess(ii, 0) = SubR.Hess(ii, 0) + O(i).Epsilon * XMu(ii) * ExpMu * FacTA
							SubR.Hess(0, ii) = SubR.Hess(ii, 0)
						Next
						NumBA = ExpNu * Pow(OnePlusThMu, Y_K - 1) * (OnePlusThMu * LogOnePlus - th * ExpMu)
						DenBA = ThSq * Pow(ExpNu * PowK + 1, 2)
						FacBA = NumBA / DenBA
						For ii = 1 To Ntcntz
							Sjj = ii + Ntcntx
							SubR.Hess(Sjj, 0) = SubR.Hess(Sjj, 0) - O(i).Epsilon * NuX(ii) * FacBA
							SubR.Hess(0, Sjj) = SubR.Hess(Sjj, 0)
						Next
						TermAA1 = ThSq * ExpMu * (2 * ExpNu * PowK + ExpMu * ExpNu * PowK + 3 * th * ExpMu * (ExpNu * PowK + 1) + 2)
						TermAA2 = ExpNu * Pow(OnePlusThMu, 2 + Y_K) * (LogOnePlus * LogOnePlus)
						TermAA3 = 2 * th * OnePlusThMu * LogOnePlus * (ExpNu * PowK + ExpMu * ExpNu * PowK + th * ExpMu * (ExpNu * PowK + 1) + 1)
						DenAA = ThSq * ThSq * OnePlusThMu * OnePlusThMu * Pow(ExpNu * PowK + 1, 2)
						SubR.Hess(0, 0) = SubR.Hess(0, 0) + O(i).Epsilon * (TermAA1 + TermAA2 - TermAA3) / DenAA
					Else
						P0 = 0
						SumLogY1 = 0
						Sum1 = 0
						For ii = 0 To varr - 1
							DenY = ThSq * ii + th
							P0 = P0 + -1 / DenY
							SumLogY1 = SumLogY1 + Log(ii + Y_K)
							Sum1 = Sum1 + (2 * th * ii + 1) / (DenY * DenY)
						Next
						LogFactY = 0
						For jj = 1 To varr
							LogFactY = LogFactY + Log(jj)
						Next

						Sum_CLS = Sum_CLS + O(i).Epsilon * SumLogY1
						' Uses the linear predictor Mu here, not ExpMu: y*log(theta) + y*Mu -
						' (y+1/theta)*log(1+theta*mu) - log(y!).
						Sum_CMPPY = Sum_CMPPY + O(i).Epsilon * (varr * CNB + varr * Mu - (varr + Y_K) * LogOnePlus - LogFactY)
						SubR.Grad(0) = SubR.Grad(0) + O(i).Epsilon * (LogOnePlus / ThSq + P0 + (varr - ExpMu) / (th * OnePlusThMu))
						FacG = (varr - ExpMu) / OnePlusThMu
						FacH = ExpMu * (1 + th * varr) / (OnePlusThMu * OnePlusThMu)
						For ii = 1 To Ntcntx
							SubR.Grad(ii) = SubR.Grad(ii) + O(i).Epsilon * FacG * XMu(ii)
							SubR.Hess(ii, 0) = SubR.Hess(ii, 0) + O(i).Epsilon * XMu(ii) * ExpMu * (ExpMu - varr) / (OnePlusThMu * OnePlusThMu)
							SubR.Hess(0, ii) = SubR.Hess(ii, 0)
							For j = 1 To Ntcntx
								SubR.Hess(ii, j) = SubR.Hess(ii, j) - O(i).Epsilon * XMu(ii) * XMu(j) * FacH
							Next
						Next
						NumAA = th * ((2 - 2 * th * varr) * ExpMu + 3 * th * ExpMu * ExpMu - varr) - 2 * (OnePlusThMu * OnePlusThMu) * LogOnePlus
						DenAA2 = th * th * th * OnePlusThMu * OnePlusThMu
						FacAA = NumAA / DenAA2
						SubR.Hess(0, 0) = SubR.Hess(0, 0) + O(i).Epsilon * (FacAA + Sum1)
					End If
					End If
				Next

				' Negating the summed second derivatives gives the information matrix, whose
				' inverse scales the Newton step. Only indices 0..r are touched.
				For ii = 0 To r
					For jj = 0 To r
						SubR.Hess(ii, jj) = -SubR.Hess(ii, jj)
					Next
				Next

				If rs.AlphaDispFlag = 1 Then
					For jj = 1 To r
						SubR.Hess(jj, 0) = 0
						SubR.Hess(0, jj) = 0
					Next
					SubR.Hess(0, 0) = 1
				End If
				InvertInformationMatrix(r, SubR.Hess, SubR.HessInv)

				' Zero-row terms plus the Gamma sums plus the positive-count terms, minus the
				' summed log(1+e^nu).
				SubR.LogLike = CLS + Sum_CLS + Sum_CMPPY - Sum_CLSPY_CMPPY
				' Convergence tests the relative change in log-likelihood against MinBetaChange. A
				' zero log-likelihood leaves PctDiffLL and LastLL unchanged. The step below is
				' still applied on the iteration that converges, before the loop exits.
				If SubR.Iterations = 0 Then
					LastLL = SubR.LogLike
					SubR.PctDiffLL = Abs(SubR.LogLike)
				Else
					If SubR.LogLike <> 0 Then
						SubR.PctDiffLL = Abs((LastLL - SubR.LogLike) / SubR.LogLike)
						If SubR.PctDiffLL < rs.MinBetaChange Then BelowRC = True
						LastLL = SubR.LogLike
					End If
				End If
				' Counts NumActiveXs as the number of parameters. AICn scales AIC1 by the total
				' weight, and a non-positive Sum0 yields -1.7E+308 instead.
				SubR.AIC1 = -2 * (SubR.LogLike - SubR.NumActiveXs)
				If Sum0 > 0 Then
					SubR.AICn = SubR.AIC1 / Sum0
				Else
					SubR.AICn = -1.7E+308
				End If
				' Appends the iteration number and log-likelihood to the notes box on each pass.
				NoteWriter.AppendText(p.RichTextBox_Notes, StringTable.GetString(997107) & CStr(SubR.Iterations) & StringTable.GetString(1071667) & CStr(SubR.LogLike))
				LLast = SubR.LogLike
				' Compute Change Vector
				Dim AlphaFo As Integer
				AlphaFo = rs.AlphaDispFlag
				ReDim Chg(SubR.NumActiveXs)
				For ii = AlphaFo To SubR.NumActiveXs
					For j = AlphaFo To SubR.NumActiveXs
						Chg(ii) = Chg(ii) + SubR.HessInv(ii, j) * SubR.Grad(j)
					Next
				Next
				If rs.AlphaDispFlag = 1 Then Chg(0) = 0
				For i = 0 To SubR.NumActiveXs
					SubR.BetaNew(i) = SubR.BetaNew(i) + Chg(i)
				Next
				' Abs keeps theta non-negative so that 1/theta and Log(theta) stay defined on the
				' next pass. A step through zero is reflected back, for example -0.1 becomes 0.1.
				SubR.BetaNew(0) = Abs(SubR.BetaNew(0))
				' Did we converge?
				If BelowRC Then Exit For
			Next

		End Sub

		''' <summary>
		''' Allocates 38 slots. Entries 0 and 29 to 34 stay Nothing, and 27 and 28 are empty
		''' strings.
		''' </summary>
		Private Sub LoadLabelTexts()
			_labels = New String(37) {}
			_labels(1) = StringTable.GetString(1341185)
			_labels(2) = StringTable.GetString(1171787)
			_labels(3) = StringTable.GetString(865766)
			_labels(4) = StringTable.GetString(865809)
			_labels(5) = StringTable.GetString(865872)
			_labels(6) = StringTable.GetString(865220)
			_labels(7) = StringTable.GetString(865923)
			_labels(8) = StringTable.GetString(865948)
			_labels(9) = StringTable.GetString(865983)
			_labels(10) = StringTable.GetString(857510)
			_labels(11) = StringTable.GetString(576077)
			_labels(12) = StringTable.GetString(866032)
			_labels(13) = StringTable.GetString(796367)
			_labels(14) = StringTable.GetString(866125)
			_labels(15) = StringTable.GetString(865157)
			_labels(16) = StringTable.GetString(676010)
			_labels(17) = StringTable.GetString(866160)
			_labels(18) = StringTable.GetString(767587)
			_labels(19) = StringTable.GetString(768248)
			_labels(20) = StringTable.GetString(767869)
			_labels(21) = StringTable.GetString(767896)
			_labels(22) = StringTable.GetString(654856)
			_labels(23) = StringTable.GetString(648941)
			_labels(24) = StringTable.GetString(648972)
			_labels(25) = StringTable.GetString(1341270)
			_labels(26) = StringTable.GetString(414827)
			_labels(27) = ""
			_labels(28) = ""
			_labels(35) = StringTable.GetString(858426)
			_labels(36) = StringTable.GetString(866320)
			_labels(37) = StringTable.GetString(1071804)
		End Sub
	End Class
End Namespace
