Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11

    Private Sub EstimateTrend()

		'Remove Average of Output Signal

		_criterionValue = 0
		_standardErrorTwo = 0
		For SectionOneIndex = 1 To DataLength
			_standardErrorOne = SeriesCopy(SectionOneIndex)
			_pValueTwo = SectionOneIndex
			_criterionValue = _criterionValue + _pValueTwo
			_standardErrorTwo = _standardErrorTwo + _standardErrorOne
		Next SectionOneIndex
		Reporting.ProgressReporter.DoEvents()
		' ConstantTerm is the series mean, and _criterionValue becomes the mean time index.
		ConstantTerm = _standardErrorTwo / DataLength
		_criterionValue = _criterionValue / DataLength

        '    Calculate B-hat and A-hat for linear equation
        '    y[t] = A + B*t
        _pValueOne = 0
        _tStatisticTwo = 0
        _referenceValue = 0
        For SectionOneIndex = 1 To DataLength
            _standardErrorOne = SeriesCopy(SectionOneIndex) - ConstantTerm
            _pValueTwo = SectionOneIndex - _criterionValue
            _pValueOne = _pValueOne + _pValueTwo * _standardErrorOne
            _tStatisticTwo = _tStatisticTwo + (_pValueTwo * _pValueTwo)
            _referenceValue = _referenceValue + _standardErrorOne * _standardErrorOne
        Next SectionOneIndex
        DriftSlope = 0.0#
        If _tStatisticTwo > 0.000000001 Then
            ' This is the least-squares slope. The guard keeps it 0 when the time indices barely
            ' vary, as with one point. E.g. y = 2, 4, 6 gives slope 2 and intercept 0.
            DriftSlope = _pValueOne / _tStatisticTwo
        End If

        DriftValue = ConstantTerm - DriftSlope * _criterionValue

    End Sub

    Private Sub RestoreSeries()

		For SectionOneIndex = 1 To ObservationCount

			If HasDriftTerm = 1 Then
				' Drift uses TimeIndex, not the loop position. With neither flag set, SeriesCopy
				' keeps its values.
				SeriesCopy(SectionOneIndex) = Series(SectionOneIndex) - (DriftValue + DriftSlope * TimeIndex(SectionOneIndex))
			ElseIf HasCurrentMean = 1 Then
				SeriesCopy(SectionOneIndex) = Series(SectionOneIndex) - ConstantTerm
			End If

		Next SectionOneIndex

	End Sub

    Private Sub DifferenceSeries()

		'determine value of the integrated portion of the model
		_endIndex = 1
		' Regular differences use lag 1, then seasonal ones use lag SeasonalOrder.
		For _startIndex = 1 To Differencing
			ApplyLagDifference()
			If Len(ErrorMessage) > 0 Then Exit Sub
		Next _startIndex
		Reporting.ProgressReporter.DoEvents()

		_endIndex = SeasonalOrder
		For _startIndex = 1 To SeasonalDifferencing
			ApplyLagDifference()
			If Len(ErrorMessage) > 0 Then Exit Sub
		Next _startIndex

	End Sub

    Private Sub ApplyLagDifference()

		'----- DATA CHECK - Are there enough usable observations?
		DataLength = DataLength - _endIndex
		' Each pass shortens the series by the lag. The count is reduced before this check, so on
		' failure DataLength is already shorter while SeriesCopy keeps its values from the
		' previous pass.
		If DataLength < ArOrder + SeasonalArOrder + MaOrder + SeasonalMaOrder Then
            ErrorMessage = Reporting.StringTable.GetString(908148)
            Exit Sub
        End If

        For SectionOneIndex = 1 To DataLength
            ' Ascending order is required: element i+lag is read before the loop overwrites it.
            ' Lag 1 on 5, 7, 10 gives 2, 3.
            SeriesCopy(SectionOneIndex) = SeriesCopy(SectionOneIndex + _endIndex) - SeriesCopy(SectionOneIndex)
        Next SectionOneIndex

    End Sub

    Private Sub InitializeModel()

		' Index 0 is never filled. The fill loops set B by SeasonalArOrder and C by MaOrder.
		ReDim CoefficientsA(ArOrder) 'AR COEFFICIENTS
		ReDim CoefficientsB(SeasonalArOrder) 'MA COEFFICIENTS
		ReDim CoefficientsC(MaOrder) 'SAR COEFFICIENTS
		ReDim CoefficientsD(SeasonalMaOrder) 'SMA COEFFICIENTS

		For Position = 1 To ArOrder
			CoefficientsA(Position) = 0.1
		Next Position
		For Position = 1 To MaOrder
			CoefficientsC(Position) = 0.1
		Next Position
		For Position = 1 To SeasonalArOrder
			CoefficientsB(Position) = 0.1
		Next Position
		For Position = 1 To SeasonalMaOrder
			CoefficientsD(Position) = 0.1
		Next Position

		'         COMP. NO. OF OBS. IN LIKELIHOOD FCT. (NON-SEASONALS)
		'         POSITION OBSERVATI0N FOR NON-SEASONAL CALC.
		FitStart = DataLength

		'Estimate number of required scratch vectors

		If MaOrder + SeasonalMaOrder = 0 Then
			LagCount = 4 * (ArOrder + SeasonalArOrder)
		Else
			' E.g. AR 2, SAR 1, MA 1, SMA 1 and period 12 give 2*3 + 12 + 12 + 1 = 31 lags.
			LagCount = 2 * (ArOrder + SeasonalArOrder) + (MaOrder * SeasonalOrder + SeasonalMaOrder * SeasonalOrder) + 1
		End If

		'No. of scratch points includes EPS[]
		StateSize = LagCount + 1 + FitStart + LagCount + 2


        '        EPS() can sometimes contain negative indexed array elements
        '        so a common offset is built in which moves x from the
        '           (-m) element if there are seasonals

        ReDim WorkSeries(StateSize)
        ReDim ArCoefficients(StateSize)
        ReDim MaCoefficients(StateSize)

        'offset for index zero point of any arrays
		LagOffset = LagCount + 1
		' Data starts at LagOffset+1, leaving LagCount+1 slots below for negative lags. With
		' LagCount 31 and 100 points, StateSize is 165.
		For _fitIndex = 1 To FitStart
			Position = _fitIndex + LagOffset
			WorkSeries(Position) = SeriesCopy(_fitIndex)
		Next _fitIndex
		Reporting.ProgressReporter.DoEvents()

		'POPULATE POSSIBLE COEFFICIENTS INTO NAME VECTOR
		'         AR(1),AR(2),...,AR(P),  SAR(1)M,SAR(2)M,...SAR(PS)M,
		'         MA(1),...,MA(Q),    SMA(1)M,...,SMA(QS)M
		ParamCount = ArOrder + MaOrder + SeasonalArOrder + SeasonalMaOrder
		ReDim PeriodCodes(ParamCount)
		ReDim _parameterNames(ParamCount)

		_fitStatus = 0
		' Parameter order is AR, MA, seasonal AR, seasonal MA. The thousands digit of PeriodCodes
		' marks the type and the rest the lag.
		For Position = 1 To ArOrder
			_fitStatus = _fitStatus + 1
			PeriodCodes(_fitStatus) = 1000 + Position
			_parameterNames(_fitStatus) = Reporting.StringTable.GetString(908282) + CStr(Position) + Reporting.StringTable.GetString(36888)
		Next Position
		Reporting.ProgressReporter.DoEvents()

		For Position = 1 To MaOrder
			_fitStatus = _fitStatus + 1
			PeriodCodes(_fitStatus) = 2000 + Position
			_parameterNames(_fitStatus) = Reporting.StringTable.GetString(908289) + CStr(Position) + Reporting.StringTable.GetString(36888)
		Next Position
		Reporting.ProgressReporter.DoEvents()

		For Position = 1 To SeasonalArOrder
			_fitStatus = _fitStatus + 1
			PeriodCodes(_fitStatus) = 3000 + Position
			_parameterNames(_fitStatus) = Reporting.StringTable.GetString(908298) + CStr(Position) + Reporting.StringTable.GetString(36888)
		Next Position
		Reporting.ProgressReporter.DoEvents()

		For Position = 1 To SeasonalMaOrder
			_fitStatus = _fitStatus + 1
			PeriodCodes(_fitStatus) = 4000 + Position
			_parameterNames(_fitStatus) = Reporting.StringTable.GetString(908305) + CStr(Position) + Reporting.StringTable.GetString(36888)
		Next Position
		Reporting.ProgressReporter.DoEvents()

		CurrentCombination = 0
		StepSize = 0.01

		'POSITION ARRAY A SIZE IN LOWER DIMENSION
		If ParamCount < 4 Then
			MatrixOrder = ParamCount
		Else
			MatrixOrder = 4
		End If

		ReDim Correlation(MatrixOrder + 1, InitialLevel + 1)

        'Minimize negative log likelihood function
        '      UPDATED FORMULA ADDED 11/17/86
        Reporting.ArimaLikelihood.EvaluateSumOfSquares(ArCoefficients, WorkSeries, MaCoefficients, CoefficientsA, CoefficientsC, CoefficientsB, CoefficientsD, SeasonalOrder, LagOffset, FitStart, StateSize, LagCount, ArOrder, SeasonalArOrder, MaOrder, SeasonalMaOrder, Criterion)

        ' -100 marks a failed evaluation. Exiting here skips the variance and standard errors.
        If Criterion = -100.0# Then
            '  * * * * WARNING * * * *     OUTPUT IS BASED ON CONSTRAINED
            '  * * * * WARNING * * * *     PARAMETER ESTIMATES
            SetDefaultError()
            Exit Sub
        End If

        FillCoefficientMatrix()

        '    NOW ITERATE UNTIL CONVERGENCE
        PreviousCriterion = Criterion

		ReDim Estimates(StateSize)
		_yAxisTitle = ""
        Do 'WHILE (true)
            '    TAKE EDGE OUT OF SINGULAR MATRICES
            Reporting.ProgressReporter.DoEvents()
            ComputeGradients()
            '    SEE IF IT IS TIME TO QUIT
            If Len(ErrorMessage) > 0 Then
                Exit Sub
            End If
            Do 'WHILE (true)
                CurrentCombination = CurrentCombination + 1
                ' CurrentCombination is never reset, so InitialLevel caps the total trial
                ' evaluations across all iterations. When they run out, the last accepted
                ' criterion is restored.
                If CurrentCombination > InitialLevel Then
                    CurrentCombination = CurrentCombination - 1
                    Criterion = PreviousCriterion
                    StopReason = Reporting.StringTable.GetString(908314)
                    GoTo L487
                End If
                ComputeCovariance()
                If Len(ErrorMessage) > 0 Then
                    Exit Sub
                End If
                'Minimize negative log likelihood function
                '      UPDATED FORMULA ADDED 11/17/86
                Reporting.ArimaLikelihood.EvaluateSumOfSquares(ArCoefficients, WorkSeries, MaCoefficients, CoefficientsA, CoefficientsC, CoefficientsB, CoefficientsD, SeasonalOrder, LagOffset, FitStart, StateSize, LagCount, ArOrder, SeasonalArOrder, MaOrder, SeasonalMaOrder, Criterion)

                If Criterion = -100.0# Then
                    '  * * * * WARNING * * * *     OUTPUT IS BASED ON CONSTRAINED
                    '  * * * * WARNING * * * *     PARAMETER ESTIMATES
                    SetDefaultError()
                    Exit Sub
                End If

                FillCoefficientMatrix()
                '      LOOK FOR NEW ESTIMATE OF MIN.LIKELY FUNCTION
                '      DIFFERENCES SMALL ENOUGH TO STOP NOW?
                If Not (PreviousCriterion < Criterion) Then Exit Do
                ' A worse criterion raises Damping tenfold, and the tiny addend lets it grow from
                ' zero. An accepted step shrinks it by 0.4 below.
                Damping = Damping * 10.0# + 1.0E-20
                SubtractResiduals()
            Loop
            Damping = Damping * 0.4
            ' The loop stops when the relative change falls below Tolerance, e.g. 100 to 99.99
            ' gives 0.0001.
            If Math.Abs(PreviousCriterion - Criterion) / Criterion < Tolerance Then
                StopReason = Reporting.StringTable.GetString(908371)
                GoTo L487
            End If
            PreviousCriterion = Criterion
        Loop
L487:
		'   END OF NON-LINEAR LOOP

		'CALCULATE MAXIMUM LIKELIHOOD EST. OF VARIANCE
		Sigma2 = Criterion / (DataLength - ArOrder - SeasonalArOrder - MaOrder - SeasonalMaOrder)

        ' Threshold is in parentheses, so it is passed by value and the call cannot change it.
        Reporting.MatrixPrinter.InvertMatrixInPlace(Covariance, ParamCount, Determinant, (Threshold))
        Reporting.ProgressReporter.DoEvents()

        ReDim StdErrors(ParamCount)

		' Standard errors must be taken before the loop below, which overwrites the diagonal with
		' 1.
		For Position = 1 To ParamCount
			'NOTE THAT C(J,J),J=1,NO NOW CONTAINS THE DIAGONALS OF
			'INVERSE OF INFO MATRIX.
			StdErrors(Position) = Math.Sqrt(Sigma2 * Covariance(Position, Position))
		Next Position


		' Rows go in ascending order. Each row reads only diagonals at or after its own, and a
		' diagonal is set to 1 only after its row is done. A covariance with a near-zero variance
		' becomes 0.
		For Position = 1 To ParamCount
			For Index = Position + 1 To ParamCount
				If Covariance(Position, Position) > Reporting.ReportSettings.Epsilon And Covariance(Index, Index) > Reporting.ReportSettings.Epsilon Then
					Covariance(Position, Index) = Covariance(Position, Index) / Math.Sqrt(Covariance(Position, Position) * Covariance(Index, Index))
				Else
					Covariance(Position, Index) = 0.0#
				End If
				Covariance(Index, Position) = Covariance(Position, Index)
			Next Index
			Covariance(Position, Position) = 1.0#
		Next Position
		_decimalPlaces = 1
	End Sub

End Class
End Namespace
