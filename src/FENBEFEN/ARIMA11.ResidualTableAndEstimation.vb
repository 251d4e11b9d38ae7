' Fits a seasonal ARIMA model and prints a chi-square test table for it. EstimateModel builds the
' lag polynomials, copies the series into a zero-padded work buffer and runs the sum-of-squares
' evaluation. It then forms fitted values and forecasts, interval bounds from accumulated psi
' weights, and residuals. ModelFitted is set only when that evaluation does not return the -100
' failure code. WriteResidualTable prints one row per lag with its p-value and redraws the header
' after each page break.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11
	Private Sub WriteResidualTable()
		ReportSettings.PageLayout.OutputWidth = RowCount + 4
		SectionOpened = 0
		ReportWriterRange.FirstSectionTitle = 1
		For Position = 1 To RowCount
			' SectionOpened at 0 means the page has no header yet. It is 0 on the first pass and
			' again after each page break, so the title and both header rows are written at the
			' top of every page.
			If SectionOpened = 0 Then
				ReportWriterRange.TitleRuler = _rulers(6)
				ReportPrinter.WriteTitleBlock(ReportWriterRange)
				ReportPrinter.ApplyTabStops(_rulers(1), ReportWriterRange)
				ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(908097) & ModelLabel2, 0, ReportWriterRange)
				ReportPrinter.AddSectionEntry(124, 59, RulerWidth, SectionList)
				ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
				ReportPrinter.ApplyTabStops(_rulers(2), ReportWriterRange)
				SectionOpened = 1
				ReportPrinter.ApplyTabStops(_rulers(3), ReportWriterRange)
				ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
				ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(823273), 0, StringTable.GetString(799954), 0, "", 0, ReportWriterRange)
				ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(797856), 0, StringTable.GetString(823252), 0, StringTable.GetString(799963), 0, StringTable.GetString(823296), 0, ReportWriterRange)
				ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
				ReportPrinter.ApplyTabStops(_rulers(3), ReportWriterRange)
			End If
			Const estrow As Integer = 5
			' Upper bound 5 gives indices 0 to 5; index 0 is left unused so the five columns match
			' indices 1 to 5.
			RowValues = New Object(estrow) {}
			_chiSquareDf = Position - ParamCount
			' Lags with no degrees of freedom are skipped entirely. For example, with ParamCount
			' 2, positions 1 and 2 print nothing and position 3 prints with df 1.
			If _chiSquareDf > 0 Then
				RowValues(1) = Position
				RowValues(2) = _chiSquareDf
				RowValues(3) = ValueFormatter.FormatValue(_upperBoundValues(Position), StringTable.GetString(894086))
				' The p-value is the upper tail of the chi-square distribution at the value stored
				' for this position. Below 0.05 it selects label 64, otherwise label 65.
				_chiSquarePValue = 1 - NormalDistribution.ChiSquareCdf(_upperBoundValues(Position), _chiSquareDf)
				RowValues(4) = ValueFormatter.FormatValue(_chiSquarePValue, StringTable.GetString(892374))
				If _chiSquarePValue < 0.05 Then
					RowValues(5) = _labels(64)
				Else
					RowValues(5) = _labels(65)
				End If

				ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), DefaultIndex, RowValues(3), DefaultIndex, RowValues(4), DefaultIndex, RowValues(5), 0, ReportWriterRange)
				' The break is taken only on the page-limit page and only when rows remain, so no
				' empty header page follows the last row.
				If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit And Position < RowCount Then
					ReportSettings.PageLayout.PageBreakFlag = -1
					SectionOpened = 0
					ReportPrinter.InsertPageBreakIfNeeded(ReportWriterRange)
				End If
			End If
		Next
		ReportPrinter.WriteBlankLine(ReportWriterRange)
	End Sub

	Private Sub EstimateModel()
		ArTermCount = ArOrder + MaOrder * SeasonalOrder + Differencing + SeasonalDifferencing * SeasonalOrder
		SeasonalArTermCount = SeasonalArOrder + SeasonalMaOrder * SeasonalOrder + Differencing + SeasonalDifferencing * SeasonalOrder
		ArTerms = New Double(ArTermCount) {}
		SeasonalArTerms = New Double(SeasonalArTermCount) {}
		' Using at least 1 keeps MaTerms and VarianceSeries long enough for the one-step variance
		' even when ForecastHorizon is 0.
		Dim forecastLength As Integer = MathHelper.Max(ForecastHorizon, 1)
		_forecastSteps = forecastLength
		MaTerms = New Double(_forecastSteps) {}
		ArimaLikelihood.BuildArimaPolynomials(_forecastSteps, ArOrder, MaOrder, Differencing, SeasonalDifferencing, SeasonalOrder, SeasonalArOrder, SeasonalMaOrder, ArTermCount, SeasonalArTermCount, CoefficientsA, CoefficientsC, CoefficientsB, CoefficientsD, MaTerms, ArTerms, SeasonalArTerms)
		RestoreSeries()
		FitStart = ObservationCount
		LagCount = ArTermCount + SeasonalArTermCount + 4
		' The buffer pads LagCount + 1 slots before the data and LagCount + 2 after. For example,
		' with ArTermCount 2 and SeasonalArTermCount 1, LagCount is 7, observation 1 lands at
		' index 9, and StateSize is FitStart + 17.
		StateSize = LagCount + 1 + FitStart + LagCount + 2
		WorkSeries = New Double(StateSize) {}
		ArCoefficients = New Double(StateSize) {}
		MaCoefficients = New Double(StateSize) {}
		LagOffset = LagCount + 1
		For _fitIndex = 1 To FitStart
			If _fitIndex Mod 100 = 0 Then ProgressReporter.DoEvents()
			Position = _fitIndex + LagOffset
			' When a mean or drift term is modelled, SeriesCopy is used in place of Series.
			If HasCurrentMean = 1 Or HasDriftTerm = 1 Then
				WorkSeries(Position) = SeriesCopy(_fitIndex)
			Else
				WorkSeries(Position) = Series(_fitIndex)
			End If
		Next

		ArimaLikelihood.EvaluateSumOfSquares(ArCoefficients, WorkSeries, MaCoefficients, ArTerms, CoefficientsC, SeasonalArTerms, CoefficientsD, 1, LagOffset, FitStart, StateSize, LagCount, ArTermCount, SeasonalArTermCount, 0, 0, Criterion)
		' -100 is the failure signal. The method returns before any forecasts are built, and
		' ModelFitted keeps its earlier value.
		If Criterion = -100 Then
			SetDefaultError()
			Exit Sub
		End If
		TotalLength = FitStart + ForecastHorizon
		Forecasts = New Double(TotalLength) {}
		For _fitIndex = 1 To TotalLength
			Position = _fitIndex + LagOffset
			For Index = 1 To ArTermCount
				_lagPosition = Position - Index
				' Lags that fall inside the observed range read WorkSeries. Lags past FitStart
				' reuse forecasts already computed for earlier steps, so later forecasts are built
				' recursively from earlier ones.
				If _lagPosition <= FitStart + LagOffset Then
					Forecasts(_fitIndex) = Forecasts(_fitIndex) + ArTerms(Index) * WorkSeries(_lagPosition)
				Else
					Forecasts(_fitIndex) = Forecasts(_fitIndex) + ArTerms(Index) * Forecasts(_fitIndex - Index)
				End If
			Next
			For Index = 1 To SeasonalArTermCount
				_lagPosition = Position - Index
				' The seasonal correction uses ArCoefficients, which was passed to
				' EvaluateSumOfSquares above. It is applied only within the observed range, so
				' lags beyond the data add nothing.
				If _lagPosition <= FitStart + LagOffset Then
					Forecasts(_fitIndex) = Forecasts(_fitIndex) - SeasonalArTerms(Index) * ArCoefficients(_lagPosition)
				End If
			Next
		Next

		ProgressReporter.DoEvents()
		' When both flags are set, the drift line wins and ConstantTerm is not added.
		If HasDriftTerm = 1 Then
			For Position = 1 To TotalLength
				Forecasts(Position) = Forecasts(Position) + DriftValue + DriftSlope * TimeIndex(Position)
			Next
		ElseIf HasCurrentMean = 1 Then
			For Position = 1 To TotalLength
				Forecasts(Position) = Forecasts(Position) + ConstantTerm
			Next
		End If

		UpperBoundSeries = New Double(TotalLength) {}
		LowerBoundSeries = New Double(TotalLength) {}
		VarianceSeries = New Double(forecastLength) {}
		VarianceSeries(0) = 0
		' The h-step variance adds Sigma2 times the squared psi weights 0 to h - 1 (so one step
		' ahead it is Sigma2). It becomes a standard error only after the square-root loop.
		For Position = 1 To forecastLength
			VarianceSeries(Position) = VarianceSeries(Position - 1) + Sigma2 * MaTerms(Position - 1) * MaTerms(Position - 1)
		Next
		ProgressReporter.DoEvents()
		For Position = 1 To forecastLength
			VarianceSeries(Position) = Math.Sqrt(VarianceSeries(Position))
		Next

		' With Alpha 0.05, the tail probability is 0.975 and the quantile is about 1.96.
		TailProbability = 1 - Alpha / 2
		CriticalValue = NormalDistribution.ComputeNormalQuantile(TailProbability)
		Residuals = New Double(SampleSize) {}
		MeanResidual = 0.0

		For _fitIndex = 1 To TotalLength
			' In-sample points use the one-step standard error. Forecast points use step h =
			' _fitIndex - FitStart; for example, with FitStart 100, index 103 uses
			' VarianceSeries(3).
			If _fitIndex <= FitStart Then
				UpperBoundSeries(_fitIndex) = Forecasts(_fitIndex) + CriticalValue * VarianceSeries(1)
				LowerBoundSeries(_fitIndex) = Forecasts(_fitIndex) - CriticalValue * VarianceSeries(1)
			Else
				UpperBoundSeries(_fitIndex) = Forecasts(_fitIndex) + CriticalValue * VarianceSeries(_fitIndex - FitStart)
				LowerBoundSeries(_fitIndex) = Forecasts(_fitIndex) - CriticalValue * VarianceSeries(_fitIndex - FitStart)
			End If
			' Bounds are computed in log space before back-transforming, so on the original scale
			' the intervals are not symmetric about the forecast.
			If UseLogScale = 1 Then
				Forecasts(_fitIndex) = 10 ^ Forecasts(_fitIndex)
				LowerBoundSeries(_fitIndex) = 10 ^ LowerBoundSeries(_fitIndex)
				UpperBoundSeries(_fitIndex) = 10 ^ UpperBoundSeries(_fitIndex)
			End If
			' Residuals are taken on the original scale and only for indices up to SampleSize.
			' Forecast-only points are excluded from the mean.
			If _fitIndex <= SampleSize Then
				If UseLogScale = 1 Then
					Residuals(_fitIndex) = 10 ^ Series(_fitIndex) - Forecasts(_fitIndex)
				Else
					Residuals(_fitIndex) = Series(_fitIndex) - Forecasts(_fitIndex)
				End If
				MeanResidual += Residuals(_fitIndex)
			End If
		Next

		ProgressReporter.DoEvents()
		' With SampleSize 0, MeanResidual stays 0 instead of being divided by zero.
		If SampleSize > 0 Then
			MeanResidual /= SampleSize
		End If
		ModelFitted = 1
	End Sub


End Class
End Namespace
