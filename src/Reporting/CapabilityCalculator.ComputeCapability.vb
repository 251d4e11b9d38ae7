' For each segment from 1 to Attempts, computes process-capability statistics into QcParams: a
' mean and sigma, 3- and 4-sigma limits, out-of-spec percentages, a seven-bin histogram of
' standardized values, normality tests, Z values, Cp, Cpk and their confidence limits. Rows come
' from SubgroupRows, filtered by segment, count and runs, and are read through
' CellWriter.ReadRecord into Records. SigmaValues is a buffer shared across segments: Capacity
' counts its filled slots per segment, while Size only grows.
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator
	Private Sub ComputeCapability()
		NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(135))
		'    Process one segment at a time.
		For Layer = 1 To Attempts
			' Determine the Mean
			If QcParams.FixedMeanInt <> 0 Then
				' A nonzero FixedMeanInt takes the mean from column 0 of CorrelationMatrix,
				' otherwise from column 1.
				QcParams.Mean(Layer) = CorrelationMatrix(Layer, 0)
			Else
				QcParams.Mean(Layer) = CorrelationMatrix(Layer, 1)
			End If
			'Determine the variance.
			QcParams.Sigma(Layer) = Surface(Layer, Occurrences)
			'  Clear the percent defective and capability points.
			QcParams.PrcntUs(Layer) = 0
			QcParams.PrcntLs(Layer) = 0
			' The 3-sigma limits are set only for a positive sigma, so otherwise they keep their
			' earlier values; the 4-sigma limits below are always set and equal the mean when
			' sigma is 0.
			If QcParams.Sigma(Layer) > 0 Then
				'Find sigma limits
				QcParams.cl3Lower(Layer) = (QcParams.Mean(Layer) - (3 * QcParams.Sigma(Layer)))
				QcParams.cl3upper(Layer) = (QcParams.Mean(Layer) + (3 * QcParams.Sigma(Layer)))
			End If
			QcParams.cl4lower(Layer) = (QcParams.Mean(Layer) - (4 * QcParams.Sigma(Layer)))
			QcParams.cl4upper(Layer) = (QcParams.Mean(Layer) + (4 * QcParams.Sigma(Layer)))
			'  Clear the capcount to start.
			QcParams.capcount(Layer) = 0
			' Capacity restarts at 0 for each segment, so SigmaValues is refilled from index 1.
			Capacity = 0
			For CurrentRow = 1 To QcParams.obscount
				'Update user on status every 1000 observations.
				If CurrentRow Mod 1000 = 0 Then
					ProgressReporter.DoEvents()
					NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & CurrentRow)
				End If
				'Put this observation on capbuf if it is in segment seg.
				If (SubgroupRows(CurrentRow).Segment = Layer) Then
					' A row is accepted only with Rank 0: with UseRuns at 0 every row passes,
					' otherwise a nonzero Xruns, or else a nonzero Rruns, excludes it.
					If (QcParams.UseRuns = 0) Then
						Rank = 0
					Else
						Rank = SubgroupRows(CurrentRow).Xruns
						If (Rank = 0) Then
							Rank = SubgroupRows(CurrentRow).Rruns
						End If
					End If
					'          ' Check if it is OK.
					If (((SubgroupRows(CurrentRow).Count > 0) And (Rank = 0))) Then
						CellWriter.ReadRecord(SubgroupRows(CurrentRow).Row, QcParams.NumVars, Entries, Records, Start)
						For Level = 1 To QcParams.NumVars
							Brightness = CDbl(Records(Entries(Level).VarNo))
							' Values at or below -1.7E+308 are skipped by every tally, histogram
							' and buffer below.
							If Brightness > -1.7E+308 Then
								' The upper tally requires UpperSpecFlag to be exactly -1, while
								' the lower test accepts any nonzero LowerSpecFlag.
								If QcParams.UpperSpecFlag = -1 Then
									If Brightness > QcParams.UpperSpec Then
										QcParams.PrcntUs(Layer) = QcParams.PrcntUs(Layer) + 1
									End If
								End If
								If QcParams.LowerSpecFlag Then
									If Brightness < QcParams.LowerSpec Then
										QcParams.PrcntLs(Layer) = QcParams.PrcntLs(Layer) + 1
									End If
								End If
								Capacity = Capacity + 1
								' The buffer grows in steps of 100, e.g. the 101st value with Size
								' 100 grows it to 200, keeping earlier values.
								If (Capacity > Size) Then
									Size = Size + 100
									ReDim Preserve SigmaValues(Size)
								End If
								SigmaValues(Capacity) = Brightness
								QcParams.capcount(Layer) = QcParams.capcount(Layer) + 1
								If (QcParams.Sigma(Layer) > 0) Then
									Shear = (Brightness - QcParams.Mean(Layer)) / QcParams.Sigma(Layer)
								Else
									Shear = 0
								End If
								' Marker m collects standardized values in [m-5.5, m-4.5), e.g.
								' Shear 1.2 gives 670\100 = 6, Shear 0 gives 5, and anything below
								' -2.5 or at or above 2.5 is clamped into 2 or 8.
								Marker = Int(Shear * 100 + 550) \ 100
								If (Marker < 2) Then
									Marker = 2
								Else
									If (Marker > 8) Then
										Marker = 8
									End If
								End If
								QcParams.Freq(Layer, Marker) = QcParams.Freq(Layer, Marker) + 1
							End If
						Next
					End If
				End If
			Next
			' Sorting is needed before both tests; the Wilk test needs more than 2 values, and
			' Anderson-Darling at least 8.
			If (Capacity > 2) Then
				ArraySorter.Sort(Capacity, SigmaValues)
				Sampler.ComputeWilkProb(Capacity, SigmaValues, Velocity, Acceleration, Direction)
			End If
			If (Capacity >= 8) Then
				Sampler.AndersonDarling(Capacity, SigmaValues, 2, StartX, EndX, Direction)
			End If
			ProgressReporter.DoEvents()
			If (QcParams.capcount(Layer) > 0) Then
				' Counts become percentages of accepted values, e.g. 3 of 60 gives 5.
				QcParams.PrcntUs(Layer) = ((QcParams.PrcntUs(Layer) / QcParams.capcount(Layer)) * 100)
				QcParams.PrcntLs(Layer) = ((QcParams.PrcntLs(Layer) / QcParams.capcount(Layer)) * 100)
				[Step] = 0
				' Markers 2 to 8 fill bins 1 to 7; the outer bins get only their open edge at 2.5
				' sigma, and inner edges are Curvatures entries taken as sigma multiples.
				For Marker = 2 To 8
					Precision = Marker - 1
					If (Marker = 2) Then
						Kurtosis = ((-2.5 * QcParams.Sigma(Layer)) + QcParams.Mean(Layer))
						QcParams.bin(Layer, Precision).Lower = Kurtosis
					Else
						If (Marker = 8) Then
							Kurtosis = ((2.5 * QcParams.Sigma(Layer)) + QcParams.Mean(Layer))
							QcParams.bin(Layer, Precision).Upper = Kurtosis
						Else
							Torsion = Curvatures(Marker - 1)
							Modulus = Curvatures(Marker)
							Kurtosis = ((Torsion * QcParams.Sigma(Layer)) + QcParams.Mean(Layer))
							Probability = (Modulus * QcParams.Sigma(Layer)) + QcParams.Mean(Layer)
							QcParams.bin(Layer, Precision).Lower = Kurtosis
							QcParams.bin(Layer, Precision).Upper = Probability
						End If
					End If
					'          ' Develop bin limits and max and min values.
					[Step] = [Step] + QcParams.Freq(Layer, Marker)
					QcParams.bincount(Layer, Precision) = QcParams.Freq(Layer, Marker)
				Next
				' Closes the outer bins against their neighbours' edges so the seven bins touch.
				QcParams.bin(Layer, 1).Upper = QcParams.bin(Layer, 2).Lower
				QcParams.bin(Layer, 7).Lower = QcParams.bin(Layer, 6).Upper
			End If
			ProgressReporter.DoEvents()
			If (QcParams.Sigma(Layer) > 0) Then
				'            ' Calculate the Z- and CPK values.
				If (QcParams.LowerSpecFlag <> 0) Then
					' With mean 10, sigma 1 and LowerSpec 7, zlower is -3 and cpk1 is 1.
					QcParams.zlower(Layer) = (QcParams.LowerSpec - QcParams.Mean(Layer)) / QcParams.Sigma(Layer)
					QcParams.cpk1(Layer) = -QcParams.zlower(Layer) / 3
				End If
				If (QcParams.UpperSpecFlag <> 0) Then
					QcParams.zupper(Layer) = (QcParams.UpperSpec - QcParams.Mean(Layer)) / QcParams.Sigma(Layer)
					QcParams.cpk2(Layer) = (QcParams.zupper(Layer) / 3)
				End If
				If (QcParams.TargetFlag <> 0) Then
					QcParams.ztarget(Layer) = (QcParams.Target - QcParams.Mean(Layer)) / QcParams.Sigma(Layer)
				End If
				'          ' Calculate the CP and CPK confidence limits.
				If (((QcParams.LowerSpecFlag = -1) Or (QcParams.UpperSpecFlag = -1))) Then
					' With both specs flagged -1, Cpk is the smaller side; otherwise it is the one
					' flagged side.
					If ((QcParams.LowerSpecFlag = -1)) Then
						If ((QcParams.UpperSpecFlag = -1)) Then
							If ((QcParams.cpk1(Layer) < QcParams.cpk2(Layer))) Then
								QcParams.cpk(Layer) = QcParams.cpk1(Layer)
							Else
								QcParams.cpk(Layer) = QcParams.cpk2(Layer)
							End If
						Else
							QcParams.cpk(Layer) = QcParams.cpk1(Layer)
						End If
					Else
						QcParams.cpk(Layer) = QcParams.cpk2(Layer)
					End If
					If (QcParams.capcount(Layer) > 1) Then
						Intercept = QcParams.capcount(Layer) - 1
						' Intercept is n-1; the variance of Cpk is cpk² over 2(n-3), times
						' 1+6/(n-1), plus a term for sigma being estimated.
						StdDev = (QcParams.cpk(Layer) * QcParams.cpk(Layer)) / (2 * (Intercept - 2)) * (1 + (6 / Intercept))
						'        ' We must adjust the degrees of freedom in computing cpk sigma
						'        ' to account for sigma being estimated from the data.
						StdDev = StdDev + Intercept / (9 * (Intercept - 2)) / QcParams.capcount(Layer)
						Slope = NormalDistribution.ComputeNormalQuantile(Top / 2)
						' The same half-width is added for cpkLower and subtracted for cpkUpper,
						' so the quantile's sign decides which limit lies lower.
						StdDev = Slope * System.Math.Sqrt(Abs(StdDev))
						QcParams.cpkLower(Layer) = QcParams.cpk(Layer) + StdDev
						QcParams.cpkUpper(Layer) = QcParams.cpk(Layer) - StdDev
					End If
				End If
				If (((QcParams.LowerSpecFlag = -1) And (QcParams.UpperSpecFlag = -1))) Then
					' Equals (UpperSpec-LowerSpec)/(6·sigma), e.g. specs 7 and 13 with sigma 1
					' give 1.
					QcParams.CP(Layer) = (QcParams.zupper(Layer) - QcParams.zlower(Layer)) / 6
					If (QcParams.capcount(Layer) > 1) Then
						'             ' Determine chi-square values for .95 and .05 and degF-1 df.
						Intercept = QcParams.capcount(Layer) - 1
						' Chi-square quantiles at Top/2 and 1-Top/2 with n-1 degrees of freedom
						' scale CP by the square root of chi-square over n-1.
						Margin = NormalDistribution.ChiSquareQuantile(Top / 2, QcParams.capcount(Layer) - 1)
						Width = NormalDistribution.ChiSquareQuantile(1 - (Top / 2), QcParams.capcount(Layer) - 1)
						QcParams.cpLower(Layer) = QcParams.CP(Layer) * System.Math.Sqrt(Abs(Margin / Intercept))
						QcParams.cpUpper(Layer) = QcParams.CP(Layer) * System.Math.Sqrt(Abs(Width / Intercept))
					End If
				End If
			End If
			ProgressReporter.DoEvents()
		Next
	End Sub
End Class
End Namespace
