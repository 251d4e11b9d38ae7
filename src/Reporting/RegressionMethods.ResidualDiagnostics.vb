' Computes per-row diagnostics for a one-predictor linear regression: fitted values, confidence
' and prediction limits, inverse prediction of X from Y, residual statistics, influence measures
' and deletion coefficient estimates. The fit results come in through d and the row's X, Y and
' Weight through e. ResidFlag picks which group is produced: first that group's outputs are reset
' to the -1.7E+308 missing marker, then the later blocks fill in whatever the row's data allows.
' Absolute values of several statistics are passed to LogLinearModelHelpers.UpdateMinMax along
' with d's Max fields, so one call per row builds up those fields across the data.
Imports System.Math

Namespace Reporting


Partial Module RegressionMethods

	''' <summary>
	''' Flag -1 does nothing, 0 runs every calculation, and other values limit the work to one
	''' group; both arguments are ByRef, so outputs in e and the Max fields in d reach the caller.
	''' </summary>
	Public Sub ComputeResidualDiagnostics( _
	  ByRef d As Regression.LinRegType, _
	  ByRef e As Regression.RowData)

		Dim xDiff, linearTerm, constantTerm, discriminant, lowerRoot, upperRoot As Double
		Dim sxxAdjusted, rootMse, tFactor, gFactor, center, halfWidth As Double
		Dim hatValue, oneMinusHat, absValue, weightedX, determinant, dfDenominator As Double
		Dim Beta0i, Beta1i As Double

		' Returns before the Hat reset, so with flag -1 the row is left exactly as it came in.
		If (d.ResidFlag = -1) Then Exit Sub

		' Hat is reset for every flag because it is only recomputed when X is present.
		e.Hat = -1.7E+308

		' The resets let a value that the code below cannot reach (missing Y, zero slope, tiny
		' determinant) read as missing rather than keep an earlier value; flags not listed here
		' reset only Hat.
		Select Case (d.ResidFlag)

			Case 1
				e.Predicted = -1.7E+308
				e.MeanLimits.Lower = -1.7E+308
				e.MeanLimits.Upper = -1.7E+308
				e.MeanLimits.StdError = -1.7E+308
			Case 2
				e.Predicted = -1.7E+308
				e.PredictionLimits.Lower = -1.7E+308
				e.PredictionLimits.Upper = -1.7E+308
				e.PredictionLimits.StdError = -1.7E+308
			Case 3
				e.Predicted = -1.7E+308
				e.Residual = -1.7E+308
				e.DeletedMSE = -1.7E+308
				e.StdResidual = -1.7E+308
			Case 4
				e.Residual = -1.7E+308
				e.RStudent = -1.7E+308
				e.Hat = -1.7E+308
				e.CooksD = -1.7E+308
				e.Dffits = -1.7E+308
				e.CovRatio = -1.7E+308
				e.DeletedMSE = -1.7E+308
			Case 5
				e.StdResidual = -1.7E+308
				e.RStudent = -1.7E+308
				e.Hat = -1.7E+308
				e.CooksD = -1.7E+308
				e.Dffits = -1.7E+308
				e.CovRatio = -1.7E+308
				e.DFBetas(0) = -1.7E+308
				e.DFBetas(1) = -1.7E+308
			Case 9
				e.XPredicted = -1.7E+308
				e.XMeanLimits.Lower = -1.7E+308
				e.XMeanLimits.Upper = -1.7E+308
				e.XMeanLimits.StdError = -1.7E+308
			Case 10
				e.XPredicted = -1.7E+308
				e.XIndividualLimits.Lower = -1.7E+308
				e.XIndividualLimits.Upper = -1.7E+308
				e.XIndividualLimits.StdError = -1.7E+308
			Case 11
				e.Predicted = -1.7E+308
				e.SimultaneousLimits.Lower = -1.7E+308
				e.SimultaneousLimits.Upper = -1.7E+308
				e.SimultaneousLimits.StdError = -1.7E+308
			Case 12
				e.EllipseLimits.Lower = -1.7E+308
				e.EllipseLimits.Upper = -1.7E+308
				' Needs X present and N > 2; it solves SXX*u^2 - 2*SXY*xDiff*u + (xDiff^2*SYY -
				' DetXY*t2) = 0 for u = Y - mean Y, whose roots bound Y where the vertical line at
				' X crosses the ellipse.
				If (e.X <> -1.7E+308) And (d.N > 2) Then
					xDiff = e.X - d.Mean(1)
					linearTerm = -2 * d.SXY * xDiff
					constantTerm = xDiff * xDiff * d.SYY - d.DetXY * d.t2
					discriminant = linearTerm * linearTerm - 4 * d.SXX * constantTerm
					' A negative discriminant means no real roots, so both limits keep the missing
					' marker.
					If (discriminant >= 0) Then
						discriminant = Sqrt(discriminant)
						lowerRoot = (-linearTerm - discriminant) / (d.SXX + d.SXX) + d.Mean(2)
						upperRoot = (-linearTerm + discriminant) / (d.SXX + d.SXX) + d.Mean(2)
						' The root formula divides by 2*SXX, so a negative SXX returns the roots
						' in reverse order, which this swap puts right.
						If (lowerRoot > upperRoot) Then
							MathHelper.SwapElements(upperRoot, lowerRoot)
						End If
						e.EllipseLimits.Lower = lowerRoot
						e.EllipseLimits.Upper = upperRoot
					End If
				End If
			Case 0
				e.Predicted = -1.7E+308
				e.CooksD = -1.7E+308
				e.CovRatio = -1.7E+308
				e.DFBetas(0) = -1.7E+308
				e.DFBetas(1) = -1.7E+308
				e.Dffits = -1.7E+308
				e.Hat = -1.7E+308
				e.PredictionLimits.Lower = -1.7E+308
				e.PredictionLimits.Upper = -1.7E+308
				e.PredictionLimits.StdError = -1.7E+308
				e.MeanLimits.Lower = -1.7E+308
				e.MeanLimits.Upper = -1.7E+308
				e.MeanLimits.StdError = -1.7E+308
				e.SimultaneousLimits.Lower = -1.7E+308
				e.SimultaneousLimits.Upper = -1.7E+308
				e.SimultaneousLimits.StdError = -1.7E+308
				e.DeletedMSE = -1.7E+308
				e.PressResidual = -1.7E+308
				e.Residual = -1.7E+308
				e.RStudent = -1.7E+308
				e.StdResidual = -1.7E+308
				e.XPredicted = -1.7E+308
				e.XMeanLimits.Lower = -1.7E+308
				e.XMeanLimits.Upper = -1.7E+308
				e.XMeanLimits.StdError = -1.7E+308
				e.XIndividualLimits.Lower = -1.7E+308
				e.XIndividualLimits.Upper = -1.7E+308
				e.XIndividualLimits.StdError = -1.7E+308
		End Select

		' Calculate the X corresponding to Y
		If ((d.ResidFlag = 9) Or (d.ResidFlag = 0)) AndAlso (e.Y <> -1.7E+308) AndAlso (d.Beta(1) <> 0) Then

			' Inverse prediction solves Y = Beta0 + Beta1*X; e.g. Beta0=2, Beta1=0.5, Y=5 gives
			' X=6, and the Beta(1) <> 0 test keeps this division defined.
			e.XPredicted = (e.Y - d.Beta(0)) / d.Beta(1)

			'Calculate the tolerance intervals
			If (d.NoInt = 0) Then
				' Corrected sum of squares of X taken from the raw cross-product matrix: with
				' XX(0,0)=4, XX(0,1)=10, XX(1,1)=30 it is 30-100/4=5; without an intercept the
				' uncorrected sum is used.
				sxxAdjusted = (d.XX(1, 1) - d.XX(0, 1) * d.XX(0, 1) / d.XX(0, 0))
			Else
				sxxAdjusted = d.XX(1, 1)
			End If
			rootMse = Sqrt(Abs(d.MSE))
			tFactor = (d.TCrit / d.Beta(1)) * rootMse
			' gFactor is t^2*MSE/(Beta1^2*Sxx); the limits are (center ± halfWidth)/(1-g), and
			' when 1-g is negative they come out reversed, hence the swap below.
			gFactor = (tFactor * tFactor) / sxxAdjusted
			center = e.XPredicted - gFactor * d.Mean(1)
			halfWidth = (1 - gFactor) / d.N + (e.XPredicted - d.Mean(1)) ^ 2 / sxxAdjusted
			halfWidth = tFactor * Sqrt(Abs(halfWidth))

			e.XMeanLimits.Lower = (center - halfWidth) / (1 - gFactor)
			e.XMeanLimits.Upper = (center + halfWidth) / (1 - gFactor)
			If (e.XMeanLimits.Lower > e.XMeanLimits.Upper) Then _
			MathHelper.SwapElements(e.XMeanLimits.Lower, e.XMeanLimits.Upper)
		End If

		If ((d.ResidFlag = 10) Or (d.ResidFlag = 0)) AndAlso (e.Y <> -1.7E+308) AndAlso (d.Beta(1) <> 0) Then

			e.XPredicted = (e.Y - d.Beta(0)) / d.Beta(1)

			'Calculate the tolerance intervals
			If (d.NoInt = 0) Then
				sxxAdjusted = (d.XX(1, 1) - d.XX(0, 1) * d.XX(0, 1) / d.XX(0, 0))
			Else
				sxxAdjusted = d.XX(1, 1)
			End If
			rootMse = Sqrt(Abs(d.MSE))
			tFactor = (d.TCrit / d.Beta(1)) * rootMse
			gFactor = (tFactor * tFactor) / sxxAdjusted
			center = e.XPredicted - gFactor * d.Mean(1)
			' Differs from the mean-limit block only here: the term (1-g)/N*(N+1), i.e.
			' (1-g)(1+1/N), adds the variance of a single new observation.
			halfWidth = (1 - gFactor) / d.N * (d.N + 1) + (e.XPredicted - d.Mean(1)) ^ 2 / sxxAdjusted
			halfWidth = tFactor * Sqrt(Abs(halfWidth))
			e.XIndividualLimits.Lower = (center - halfWidth) / (1 - gFactor)
			e.XIndividualLimits.Upper = (center + halfWidth) / (1 - gFactor)
			If (e.XIndividualLimits.Lower > e.XIndividualLimits.Upper) Then _
			MathHelper.SwapElements(e.XIndividualLimits.Lower, e.XIndividualLimits.Upper)
		End If

		' Forward quantities need X and are skipped for the inverse-only flags 9 and 10.
		If (e.X <> -1.7E+308) And (d.ResidFlag <> 9) And (d.ResidFlag <> 10) Then

			'Calculate yhat
			e.Predicted = d.Beta(0) + d.Beta(1) * e.X
			e.PredictedXY = d.BXY(0) + d.BXY(1) * e.X

			' BYX may hold the missing marker, and then PredictedYX is marked missing too.
			If ((d.BYX(0) <> -1.7E+308) And (d.BYX(1) <> -1.7E+308)) Then
				e.PredictedYX = d.BYX(0) + d.BYX(1) * e.X
			Else
				e.PredictedYX = -1.7E+308
			End If

			'Calculate hii
			If (d.NoInt = 0) Then
				' Leverage x'(X'X)^-1 x with x=(1,X); hatValue keeps this unweighted figure for
				' the intervals, while e.Hat is scaled by a positive Weight.
				e.Hat = d.XXI(0, 0) + 2 * e.X * d.XXI(0, 1) + e.X * e.X * d.XXI(1, 1)
				hatValue = e.Hat
			Else
				e.Hat = e.X * e.X * d.XXI(1, 1)
				hatValue = e.Hat
			End If

			'Adjust hii for missing
			If (e.Weight > 0) Then e.Hat = e.Hat * e.Weight

			'Update the maximum hat value, if requested
			If (d.HMinMax = 0) Then
				' Maximum leverage is tracked only when HMinMax is 0.
				absValue = Abs(e.Hat)
				LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxHat)
			End If
			' Taken from the weighted hat, so every residual statistic below uses the weighted
			' leverage.
			oneMinusHat = 1 - e.Hat

			'Calculate intervals
			If ((d.ResidFlag = 0) Or (d.ResidFlag = 1)) Then
				' Example: MSE=4 and h=0.25 give StdError 1, so with TCrit=2 the limits are
				' Predicted ± 2.
				e.MeanLimits.StdError = Sqrt(Abs(d.MSE * hatValue))
				e.MeanLimits.Upper = e.Predicted + d.TCrit * e.MeanLimits.StdError
				e.MeanLimits.Lower = e.Predicted - d.TCrit * e.MeanLimits.StdError
			End If
			If ((d.ResidFlag = 0) Or (d.ResidFlag = 2)) Then
				' Adding 1 to the leverage adds a new observation's own error variance.
				e.PredictionLimits.StdError = Sqrt(Abs(d.MSE * (hatValue + 1)))
				e.PredictionLimits.Upper = e.Predicted + d.TCrit * e.PredictionLimits.StdError
				e.PredictionLimits.Lower = e.Predicted - d.TCrit * e.PredictionLimits.StdError
			End If
			If ((d.ResidFlag = 0) Or (d.ResidFlag = 11)) Then
				e.SimultaneousLimits.StdError = Sqrt(Abs(d.MSE * hatValue))
				' Same standard error as the mean limits, but scaled by Fcrit instead of TCrit.
				e.SimultaneousLimits.Upper = e.Predicted + d.Fcrit * e.SimultaneousLimits.StdError
				e.SimultaneousLimits.Lower = e.Predicted - d.Fcrit * e.SimultaneousLimits.StdError
			End If
			' Flags 1, 2 and 11 need only intervals; the other flags go on to residual statistics
			' when Y is present.
			If ((d.ResidFlag = 1) Or (d.ResidFlag = 2) Or (d.ResidFlag = 11)) Then Exit Sub

			'Calculate residual and related stats
			If (e.Y <> -1.7E+308) Then

				e.Residual = e.Y - e.Predicted

				absValue = Abs(e.Residual)
				LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxResid)

				'Calculate standardized residual
				If (d.NP >= ReportSettings.Epsilon) AndAlso (oneMinusHat <> 0) Then

					' PRESS residual r/(1-h); it needs NP at least Epsilon and a nonzero 1-h.
					e.PressResidual = e.Residual / oneMinusHat

					If (d.MSE > ReportSettings.Epsilon) Then
						e.StdResidual = e.Residual / _
						Sqrt(Abs(oneMinusHat * d.MSE))
						absValue = Abs(e.StdResidual)
						LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxStdResid)
					End If

					'Calculate standardized residual omitting observation
					If (e.Weight > 0) Then
						If (d.NP1 > 0) Then
							' Removes this row's share w*r^2/(1-h) from the residual sum of
							' squares NP*MSE and divides by NP1 degrees of freedom.
							e.DeletedMSE = _
							(d.NP * d.MSE - e.Weight * e.Residual ^ 2 / _
							oneMinusHat) / d.NP1
						Else
							e.DeletedMSE = 0
						End If
					End If
					' Flag 3 ends here, after the standardized and deleted-variance results.
					If (d.ResidFlag = 3) Then Exit Sub
					' RStudent, DFFITS, CovRatio, Cook's D and DFBetas all need a positive deleted
					' variance.
					If (e.DeletedMSE > ReportSettings.Epsilon) Then

						'Calculate rstudent and dffits
						e.RStudent = e.Residual / Sqrt(Abs(e.DeletedMSE * oneMinusHat))
						absValue = Abs(e.RStudent)
						LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxRstudent)

						e.Dffits = e.RStudent * _
						Sqrt(Abs(e.Hat / oneMinusHat))

						absValue = Abs(e.Dffits)
						LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxDffits)

						'Calculate covratio and cooksD
						If (d.MSE > ReportSettings.Epsilon) Then e.CovRatio = (e.DeletedMSE / d.MSE) ^ d.P / oneMinusHat
						' Cook's D = w*h*(r/(1-h))^2/(P*MSE); e.g. w=1, P=2, MSE=4, h=0.5, r=1
						' gives 0.125*0.5*4 = 0.25.
						If ((oneMinusHat > 0) And (d.MSE > 0)) Then
							e.CooksD = (e.Weight / d.P / d.MSE) * e.Hat * (e.Residual / oneMinusHat) ^ 2

							absValue = Abs(e.CooksD)
							LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxCooksD)
						End If


						'Calculate dfbetas
						If ((d.ResidFlag = 5) Or (d.ResidFlag = 0)) Then
							' xx is an augmented cross-product matrix with indexes 0 intercept, 1
							' X, 2 Y, and only the entries used below are filled; XXI holds the
							' 2x2 inverse.
							Dim xx(0 To 2, 0 To 2), XXI(0 To 1, 0 To 1) As Double

							'First delete the omitted observation from X'X and calculate the inverse
							weightedX = e.Weight * e.X
							' Subtracts the row's weighted contribution so that xx describes the
							' data without this row.
							xx(1, 1) = d.XX(1, 1) - weightedX * e.X
							xx(1, 2) = d.XX(1, 2) - weightedX * e.Y
							If (d.NoInt = 0) Then
								xx(0, 0) = d.XX(0, 0) - e.Weight
								xx(0, 1) = d.XX(0, 1) - weightedX
								xx(0, 2) = d.XX(0, 2) - e.Weight * e.Y
								xx(1, 0) = xx(0, 1)
								xx(2, 0) = xx(0, 2)

								'Calculate the deletion coefficient estimates
								determinant = xx(0, 0) * xx(1, 1) - xx(0, 1) * xx(1, 0)
								' Uses the closed-form 2x2 inverse and then Beta_i = XXI times the
								' X'Y column; if the determinant is not above Epsilon, Beta0i and
								' Beta1i stay at zero.
								If (determinant > ReportSettings.Epsilon) Then
									XXI(0, 0) = xx(1, 1) / determinant
									XXI(1, 1) = xx(0, 0) / determinant
									XXI(0, 1) = -xx(0, 1) / determinant
									XXI(1, 0) = XXI(0, 1)
									Beta0i = XXI(0, 0) * xx(0, 2) + XXI(0, 1) * xx(1, 2)
									Beta1i = XXI(0, 1) * xx(0, 2) + XXI(1, 1) * xx(1, 2)
								End If
							Else
								' Without an intercept the system is 1x1, so the slope is
								' sum(XY)/sum(X^2) over the remaining rows.
								determinant = xx(1, 1)
								If (determinant > ReportSettings.Epsilon) Then
									XXI(1, 1) = 1 / determinant
									Beta0i = 0
									Beta1i = XXI(1, 1) * xx(1, 2)
								End If
							End If

							'Calculate dfbetas
							If (d.NoInt = 0) Then
								' Each DFBeta scales the coefficient change by sqrt(deleted MSE
								' times that coefficient's diagonal in the full-data inverse);
								' only the slope's value goes into MaxDFBeta.
								dfDenominator = Sqrt(Abs(e.DeletedMSE * d.XXI(0, 0)))
								If (dfDenominator > ReportSettings.Epsilon) Then e.DFBetas(0) = (d.Beta(0) - Beta0i) / dfDenominator
							End If

							dfDenominator = Sqrt(Abs(e.DeletedMSE * d.XXI(1, 1)))
							If (dfDenominator > ReportSettings.Epsilon) Then
								e.DFBetas(1) = (d.Beta(1) - Beta1i) / dfDenominator
								absValue = Abs(e.DFBetas(1))
								LogLinearModelHelpers.UpdateMinMax(absValue, d.MaxDFBeta)
							End If

						End If

					End If
				End If
			End If
		End If

	End Sub

End Module
End Namespace
