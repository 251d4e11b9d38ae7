' Fits a lagged-polynomial model to a series, then builds fitted values, a forecast of ExtraSteps
' further points, confidence bands and residuals. ComputeTrendStatistics fits a least-squares line
' to SmoothedValues. RemoveTrend subtracts either that line or the mean from _levels, and FitCurve
' adds it back to the fitted values. RunDifferencingPasses shortens and differences SmoothedValues
' in place, reporting failure through _errorMessage. All of these routines share state through
' class fields, so the drift values must be set before RemoveTrend runs, and RemoveTrend runs
' before FitCurve copies the series.
Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

#Region "   P R I V A T E     V A R I A B L E S "

#End Region

#Region "   P R I V A T E     M E T H O D S "

	Private Sub FitCurve()
		',calculate model 1
		_cellIndex = _fixedCount + _lowCount * _groupCount + _
				FlagK + RoundedH * _groupCount
		_historyLength = _midCount + _highCount * _groupCount + _
				FlagK + RoundedH * _groupCount
		ReDim _lowValues(_cellIndex)
		ReDim _denominatorCoefficients(_historyLength)
		' At least one step is kept, because the band code below always reads _splineValues(1).
		Dim lagCount As Integer = MathHelper.Max(ExtraSteps, 1)
		_maxLag = lagCount
		ReDim _highValues(_maxLag)
		' _highValues is read later as the weights whose squares accumulate forecast variance.
		ArimaLikelihood.BuildArimaPolynomials(_maxLag, _fixedCount, _lowCount, FlagK, RoundedH, _groupCount, _midCount, _highCount, _cellIndex, _historyLength, _capacitanceValues, _admittanceValues, _filterCoefficientsB, _conductanceValues, _highValues, _lowValues, _denominatorCoefficients)
		' Runs before the copy loop so that SmoothedValues already holds the detrended series.
		RemoveTrend()
		_sampleCount = OrderLimit
		' Padding on both sides of the data. With lengths 14 and 0, _backcastLength is 18 and the
		' array spans 18+1+n+18+2 slots.
		_backcastLength = _cellIndex + _historyLength + 4
		_columnCount = _backcastLength + 1 + _sampleCount + _backcastLength + 2
		ReDim _extendedSeries(_columnCount)
		ReDim _forwardFilter(_columnCount)
		ReDim _backwardSeries(_columnCount)
		LagOffset = _backcastLength + 1
		For _codeIndex = 1 To _sampleCount
			If (_codeIndex Mod 100 = 0) Then ProgressReporter.DoEvents()
			' Data starts after LagOffset slots, so every lag up to _backcastLength has a
			' valid index; earlier slots stay zero.
			CurrentPage = _codeIndex + LagOffset
			' Uses the detrended values when a line or mean was removed, and raw _levels
			' otherwise.
			If (FlagSideB = 1 Or FlagSideA = 1) Then
				_extendedSeries(CurrentPage) = SmoothedValues(_codeIndex)
			Else
				_extendedSeries(CurrentPage) = _levels(_codeIndex)
			End If
		Next
		ArimaLikelihood.EvaluateSumOfSquares(_forwardFilter, _extendedSeries, _backwardSeries, _lowValues, _admittanceValues, _denominatorCoefficients, _conductanceValues, 1, LagOffset, _sampleCount, _columnCount, _backcastLength, _cellIndex, _historyLength, 0, 0, Criterion)
		' -100 is the failure signal, and _isFitted stays unset in that case.
		If (Criterion = -100) Then
			SetErrorMessage()
			Return
		End If
		',calculate forecast
		_totalPoints = _sampleCount + ExtraSteps
		ReDim _fitted(_totalPoints)
		For _codeIndex = 1 To _totalPoints
			CurrentPage = _codeIndex + LagOffset
			' Past the last observation, the lags read earlier forecasts, so the forecasts build
			' recursively.
			For ColumnIndex = 1 To _cellIndex
				_lagIndex = CurrentPage - ColumnIndex
				If _lagIndex <= _sampleCount + LagOffset Then
					_fitted(_codeIndex) += _lowValues(ColumnIndex) * _extendedSeries(_lagIndex)
				Else
					_fitted(_codeIndex) += _lowValues(ColumnIndex) * _fitted(_codeIndex - ColumnIndex)
				End If
			Next
			For ColumnIndex = 1 To _historyLength
				_lagIndex = CurrentPage - ColumnIndex
				' The second loop only uses lags inside the sample, so it contributes nothing for
				' lags after the data ends.
				If _lagIndex <= _sampleCount + LagOffset Then _fitted(_codeIndex) += -_denominatorCoefficients(ColumnIndex) * _forwardFilter(_lagIndex)
			Next
		Next
		ProgressReporter.DoEvents()
		' Restores the removed line or mean so the fitted values are in the same units as _levels.
		If FlagSideA = 1 Then
			For CurrentPage = 1 To _totalPoints
				_fitted(CurrentPage) = _fitted(CurrentPage) + DriftValue + DriftSlope * Ranks(CurrentPage)
			Next
		ElseIf FlagSideB = 1 Then
			For CurrentPage = 1 To _totalPoints
				_fitted(CurrentPage) += _meanValue
			Next
		End If
		ReDim _curveValues(_totalPoints)
		ReDim _edgeValues(_totalPoints)
		ReDim _splineValues(lagCount)
		' Step h variance is Sigma2 plus Sigma2 times the sum of the squared weights 1..h-1. Step
		' 1 is Sigma2, and step 2 adds Sigma2*_highValues(1)^2.
		_splineValues(0) = Sigma2
		For CurrentPage = 1 To lagCount
			_splineValues(CurrentPage) = _splineValues(CurrentPage - 1)
			If CurrentPage > 1 Then _splineValues(CurrentPage) += Sigma2 * _highValues(CurrentPage - 1) * _highValues(CurrentPage - 1)
		Next
		ProgressReporter.DoEvents()
		For CurrentPage = 1 To lagCount
			_splineValues(CurrentPage) = System.Math.Sqrt(_splineValues(CurrentPage))
		Next
		' Two-sided band. A _confidence of 0.05 gives 0.975, which makes CriticalValue about 1.96.
		TailProbability = 1 - _confidence / 2
		CriticalValue = NormalDistribution.ComputeNormalQuantile(TailProbability)
		ReDim _residuals(FactorTotal)
		_meanResidual = 0
		For _codeIndex = 1 To _totalPoints
			' In-sample points use the one-step width, while forecast step k uses
			' _splineValues(k).
			If _codeIndex <= _sampleCount Then
				_curveValues(_codeIndex) = _fitted(_codeIndex) + CriticalValue * _splineValues(1)
				_edgeValues(_codeIndex) = _fitted(_codeIndex) - CriticalValue * _splineValues(1)
			Else
				_curveValues(_codeIndex) = _fitted(_codeIndex) + CriticalValue * _splineValues(_codeIndex - _sampleCount)
				_edgeValues(_codeIndex) = _fitted(_codeIndex) - CriticalValue * _splineValues(_codeIndex - _sampleCount)
			End If
			' Bands are built before exponentiation, so they are symmetric on the log scale but
			' not in original units.
			If _logScale = 1 Then
				_fitted(_codeIndex) = System.Math.Pow(10, _fitted(_codeIndex))
				_edgeValues(_codeIndex) = System.Math.Pow(10, _edgeValues(_codeIndex))
				_curveValues(_codeIndex) = System.Math.Pow(10, _curveValues(_codeIndex))
			End If
			' Residuals are compared in original units, which is why log-scale levels are raised
			' to a power of 10 first.
			If _codeIndex <= FactorTotal Then
				If _logScale = 1 Then
					_residuals(_codeIndex) = System.Math.Pow(10, _levels(_codeIndex)) - _fitted(_codeIndex)
				Else
					_residuals(_codeIndex) = _levels(_codeIndex) - _fitted(_codeIndex)
				End If
				_meanResidual += _residuals(_codeIndex)
			End If
		Next
		ProgressReporter.DoEvents()
		' The guard prevents division by zero when no residuals are collected.
		If FactorTotal > 0 Then _meanResidual /= FactorTotal
		_isFitted = 1
	End Sub

	''' <summary>
	''' Least squares with position as x: slope = Sxy/Sxx and intercept = mean - slope*meanIndex.
	''' For values 2,4,6 the mean is 4, meanIndex is 2, Sxy is 4 and Sxx is 2, giving a slope of 2
	''' and an intercept of 0.
	''' </summary>
	Private Sub ComputeTrendStatistics()
		',calculate initial values for level and trend
		_meanIndex = 0
		_valueSum = 0
		For _pointIndex = 1 To _outputCount
			_valueDeviation = SmoothedValues(_pointIndex)
			_indexDeviation = _pointIndex
			_meanIndex += _indexDeviation
			_valueSum += _valueDeviation
		Next
		ProgressReporter.DoEvents()
		_meanValue = _valueSum / _outputCount
		_meanIndex /= _outputCount
		_crossProductSum = 0
		_indexSquaresSum = 0
		_totalSumOfSquares = 0
		For _pointIndex = 1 To _outputCount
			_valueDeviation = SmoothedValues(_pointIndex) - _meanValue
			_indexDeviation = _pointIndex - _meanIndex
			_crossProductSum += _indexDeviation * _valueDeviation
			_indexSquaresSum += _indexDeviation * _indexDeviation
			_totalSumOfSquares += _valueDeviation * _valueDeviation
		Next
		DriftSlope = 0
		' When Sxx is near zero, as with a single point, the slope stays 0 and the intercept
		' equals the mean.
		If _indexSquaresSum > 0.000000001 Then DriftSlope = _crossProductSum / _indexSquaresSum
		DriftValue = _meanValue - DriftSlope * _meanIndex
	End Sub

	Private Sub RemoveTrend()
		' If neither flag is set, SmoothedValues is left unchanged.
		For _pointIndex = 1 To OrderLimit
			If FlagSideA = 1 Then
				SmoothedValues(_pointIndex) = _levels(_pointIndex) - (DriftValue + DriftSlope * Ranks(_pointIndex))
			ElseIf FlagSideB = 1 Then
				SmoothedValues(_pointIndex) = _levels(_pointIndex) - _meanValue
			End If
		Next
	End Sub

	Private Sub RunDifferencingPasses()
		' _columnIndex is the lag that DifferenceSeries uses: FlagK passes at lag 1, then RoundedH
		' passes at lag _groupCount. The routine stops at the first failure.
		_columnIndex = 1
		For _iterationIndex = 1 To FlagK
			DifferenceSeries()
			If Len(_errorMessage) > 0 Then Return
		Next
		ProgressReporter.DoEvents()
		_columnIndex = _groupCount
		For _iterationIndex = 1 To RoundedH
			DifferenceSeries()
			If Len(_errorMessage) > 0 Then Return
		Next
	End Sub

	Private Sub DifferenceSeries()
		' Each pass shortens the series by the lag, so 100 points at lag 12 become 88. On failure
		' _outputCount remains reduced.
		_outputCount -= _columnIndex
		If _outputCount < _fixedCount + _midCount + _
				_lowCount + _highCount Then
			_errorMessage = StringTable.GetString(908148)
			Return
		End If
		For _pointIndex = 1 To _outputCount
			' Working forward in place is sound because index i+lag is read before anything at or
			' above it has been overwritten.
			SmoothedValues(_pointIndex) = SmoothedValues(_pointIndex + _columnIndex) - SmoothedValues(_pointIndex)
		Next
	End Sub

#End Region

End Class
End Namespace
