' Re-estimates the center line and sigma of one chart segment by repeatedly dropping points that
' fall outside the current control limits. BuildXbarChart copies the input tables into working
' tables, then runs _filterStart passes. Each pass sets its limits from the previous pass's center
' (_rotationMatrix column 1) and sigma (_forceTable column _chartKind). When MaxCount is 1,
' further passes read raw values through CellWriter.ReadRecord and recompute the mean and sigma.
' The results are then copied into _auxiliaryValues, _altCenterMatrix, _fixedMeanValues and
' _centerMatrix, with column 0 taken unchanged from the inputs.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartCalculator2

#Region "Locals"
	''' <summary>
	''' Divisor for the sample standard deviation in the raw-value passes, taken from
	''' NormalDistribution.C4Constant of the in-limit count.
	''' </summary>
	Private _momentX As Double
	Private _axialLoad As Double
	Private _areaGross As Double
	Private _baselineEstimate As Double
	Private _d3Value As Double

	''' <summary>
	''' Accumulators for the raw-value passes: _plotXValues counts in-limit values, _plotZValues
	''' holds their sum and then their mean, and _plotYValues holds their sum of squares.
	''' </summary>
	Private _plotXValues() As Double
	Private _plotYValues() As Double
	Private _plotZValues() As Double

	Private _plotPointCount As Integer

	Private _plotMinX As Double
	Private _plotMaxX As Double

	Private _envelopeCount As Integer
	''' <summary>
	''' _ppCount counts the ranges averaged into _dampingMatrix, _filterCount counts accepted
	''' points, and _filterStart sets how many refinement passes run.
	''' </summary>
	Private _ppCount As Integer
	Private _filterCount As Integer
	Private _filterStart As Integer

	Private _meanValue As Double
	Private _resultA As Double

	Private _centerMatrix(,) As Double
	Private _massMatrix(,) As Double
	''' <summary>
	''' Running sum, then average, of the ranges of accepted points: subgroup ranges, or moving
	''' ranges when MaxCount is 1.
	''' </summary>
	Private _dampingMatrix As Double
	Private _eigenVectors(,) As Double

	Private _dynamicAmplitude As Double
	Private _dynamicPeriod As Double

	Private _altCenterMatrix(,) As Double
	Private _gridDeltas(,) As Double
	''' <summary>
	''' Running sum, then average, of the positive SD values of accepted points.
	''' </summary>
	Private _gridStep As Double
	Private _gridWeights(,) As Double

	Private _auxiliaryValues(,) As Double
	Private _strainTable(,) As Double
	Private _forceTable(,) As Double

	Private _scatterOffset As Double
	''' <summary>
	''' _scatterMin and _scatterMax add up SsTotalCount and SSTotal of accepted points for the
	''' pooled sigma.
	''' </summary>
	Private _scatterMin As Double
	Private _scatterMax As Double

	''' <summary>
	''' Selects the _forceTable column whose sigma sets the limits in each pass.
	''' </summary>
	Private _chartKind As Integer

	Private _scatterSpacing As Double
	Private _scatterMean As Double
	Private _scatterRadius As Double
	Private _scatterWidth As Double
	Private _scatterHeight As Double

	''' <summary>
	''' Filled by CellWriter.ReadRecord; _primaryValues(1).VarNo indexes the value in _blockLabels.
	''' </summary>
	Private _primaryValues() As DataTypes.ValueType
	Private _minValue As Double

	Private _influenceMatrix(,) As Double
	Private _fixedMeanValues(,) As Double
	Private _rotationMatrix(,) As Double

	Private _blockLabels() As Object

#End Region

#Region " Private Sub BuildXbarChart "
	''' <summary>
	''' Only row _currentSubgroup of each table is read or written, so each call refines one
	''' segment.
	''' </summary>
	Private Sub BuildXbarChart()

		NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _captions(134))

		' The working tables start as copies, so the passes overwrite the copies and leave
		' _strainTable and _influenceMatrix unchanged.
		For _rawDataIndex = 0 To 3
			_forceTable(_currentSubgroup, _rawDataIndex) = _strainTable(_currentSubgroup, _rawDataIndex)
			_rotationMatrix(_currentSubgroup, _rawDataIndex) = _influenceMatrix(_currentSubgroup, _rawDataIndex)
		Next _rawDataIndex

		_d3Value = _chartParams.d3mc

		' Each pass uses the center and sigma left by the previous one, so points rejected once
		' can tighten the next pass's limits; a _filterStart of 0 runs no pass.
		For _plotPointCount = 1 To _filterStart

			' _resultA is the upper limit for a subgroup's range or SD. It is sigma times
			' (_baselineEstimate + _dynamicAmplitude * d3mc) for range charts and single
			' observations, and otherwise sigma times (_axialLoad + _dynamicAmplitude * f1mc).
			If _chartParams.MaxCount > 1 Then
				If _chartParams.RangeChart = 0 Then
					_resultA = _forceTable(_currentSubgroup, _chartKind) * (_baselineEstimate + _dynamicAmplitude * _chartParams.d3mc)
				Else
					_resultA = _forceTable(_currentSubgroup, _chartKind) * (_axialLoad + _dynamicAmplitude * _chartParams.f1mc)
				End If
			Else
				_resultA = _forceTable(_currentSubgroup, _chartKind) * (_baselineEstimate + _dynamicAmplitude * _chartParams.d3mc)
			End If

			_ppCount = 0 : _dampingMatrix = 0.0 : _gridStep = 0.0 : _scatterMin = 0.0 : _scatterMax = 0.0

			' Limits are center ± _dynamicAmplitude * sigma / sqrt(MaxCount); for example, center
			' 10, amplitude 3, sigma 2 and MaxCount 4 give 10 ± 3, that is 7 to 13.
			_dynamicPeriod = Math.Sqrt(_chartParams.MaxCount)
			_scatterHeight = _rotationMatrix(_currentSubgroup, 1) + _dynamicAmplitude * _forceTable(_currentSubgroup, _chartKind) / _dynamicPeriod
			_plotMinX = _rotationMatrix(_currentSubgroup, 1) - _dynamicAmplitude * _forceTable(_currentSubgroup, _chartKind) / _dynamicPeriod

			_filterCount = 0 : _meanValue = 0.0 : _areaGross = 0.0

			If _chartParams.MaxCount = 1 Then ' there is no subgroup(only one column of Y variable)

				' -1.7E+308 marks both "no earlier accepted value" and a rejected value, so the
				' first accepted value adds no moving range.
				_plotMaxX = -1.7E+308

				For _currentIndex = 1 To _chartParams.obscount

					If _currentIndex Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentIndex))
					End If

					If _currentSubgroup = _xbarPoints(_currentIndex).Segment Then

						_levelValue = _xbarPoints(_currentIndex).xbar
						' the immediate preceding observation is a missing observation

						' if statistic is in control limit then calculate mean,range,
						' process capabilty and other statistic

						If _xbarPoints(_currentIndex).xbar >= _plotMinX And _xbarPoints(_currentIndex).xbar <= _scatterHeight Then
							' The moving range is only updated when an earlier in-control value
							' exists. The first in-control value of the segment serves as the
							' predecessor for the moving range.
							If _plotMaxX <> -1.7E+308 And _levelValue <> -1.7E+308 Then
								_ppCount = _ppCount + 1
								_dampingMatrix = _dampingMatrix + Math.Abs(_plotMaxX - _levelValue) '' summation of successive difference for estimating
							End If
							_filterCount = _filterCount + 1
							' Weighting by Count makes larger subgroups pull the center more.
							_meanValue = _meanValue + _xbarPoints(_currentIndex).xbar * _xbarPoints(_currentIndex).Count
							_areaGross = _areaGross + _xbarPoints(_currentIndex).Count
							If _xbarPoints(_currentIndex).SD > 0 Then
								_gridStep = _gridStep + _xbarPoints(_currentIndex).SD
							End If
							_scatterMax = _scatterMax + _xbarPoints(_currentIndex).SSTotal
							_scatterMin = _scatterMin + _xbarPoints(_currentIndex).SsTotalCount
						Else
							' This keeps _plotMaxX on the last accepted value, so moving ranges
							' skip rejected points: with limits 0 to 10, the values 5, 20, 7 give
							' one moving range of 2.
							_levelValue = -1.7E+308
						End If

						If _levelValue <> -1.7E+308 Then _plotMaxX = _levelValue
					End If
				Next _currentIndex

			Else

				For _currentIndex = 1 To _chartParams.obscount

					If _currentIndex Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentIndex))
					End If

					If _currentSubgroup = _xbarPoints(_currentIndex).Segment Then
						If _chartParams.RangeChart = 0 Then
							_scatterOffset = _xbarPoints(_currentIndex).Range
						Else
							_scatterOffset = _xbarPoints(_currentIndex).SD
						End If

						' A range or SD equal to the sentinel excludes the subgroup.
						If _scatterOffset > -1.7E+308 Then
							' A subgroup is accepted only if its spread is within _resultA and its
							' mean is within the limits.
							If _scatterOffset <= _resultA Then
								If _xbarPoints(_currentIndex).xbar >= _plotMinX And _xbarPoints(_currentIndex).xbar <= _scatterHeight Then
									_ppCount = _ppCount + 1
									_dampingMatrix = _dampingMatrix + _xbarPoints(_currentIndex).Range
									If _xbarPoints(_currentIndex).SD > 0 Then
										_gridStep = _gridStep + _xbarPoints(_currentIndex).SD
									End If
									_scatterMax = _scatterMax + _xbarPoints(_currentIndex).SSTotal
									_scatterMin = _scatterMin + _xbarPoints(_currentIndex).SsTotalCount

									_filterCount = _filterCount + 1
									_meanValue = _meanValue + _xbarPoints(_currentIndex).xbar * _xbarPoints(_currentIndex).Count
									_areaGross = _areaGross + _xbarPoints(_currentIndex).Count
								End If
							End If
						End If
					End If
				Next _currentIndex
			End If

			' With no accepted count, _meanValue stays at its sum and becomes the center.
			If _areaGross > 0 Then
				_meanValue = _meanValue / _areaGross
			End If

			For _rawDataIndex = 1 To 3
				_rotationMatrix(_currentSubgroup, _rawDataIndex) = _meanValue
			Next _rawDataIndex

			ProgressReporter.DoEvents()

			' When MaxCount is 1, _ppCount counts moving ranges, which is one fewer than the
			' accepted values.
			If _ppCount > 0 Then
				_gridStep = _gridStep / _ppCount
				_dampingMatrix = _dampingMatrix / _ppCount  'calculate means within subgroup
			Else
				_gridStep = 0
				_dampingMatrix = 0
			End If

			For _rawDataIndex = 1 To 3
				_eigenVectors(_currentSubgroup, _rawDataIndex) = _dampingMatrix
				_gridWeights(_currentSubgroup, _rawDataIndex) = _gridStep
			Next _rawDataIndex

			' Pooled sigma is sqrt(sum SSTotal / sum SsTotalCount), kept only when that count
			' exceeds 1.
			If _scatterMin > 1 Then
				_scatterMean = _scatterMax / _scatterMin
				_forceTable(_currentSubgroup, 1) = Math.Sqrt(_scatterMean)
			Else
				_scatterMean = 0
				_forceTable(_currentSubgroup, 1) = 0
			End If

			ProgressReporter.DoEvents()

			' Dividing the average SD by _axialLoad and the average range by _baselineEstimate
			' gives sigma estimates that the next pass uses when _chartKind selects them.
			_forceTable(_currentSubgroup, 3) = _gridStep / _axialLoad
			_forceTable(_currentSubgroup, 2) = _dampingMatrix / _baselineEstimate

		Next _plotPointCount

		ProgressReporter.DoEvents()

		' Columns 1 to 3 end up holding the last pass's mean.
		For _rawDataIndex = 1 To 3
			_rotationMatrix(_currentSubgroup, _rawDataIndex) = _meanValue
		Next _rawDataIndex

		ProgressReporter.DoEvents()
		' Raw values get their own passes, restarting from the input center and sigma in column 1,
		' with limits center ± _dynamicAmplitude * sigma and no sqrt(n) divisor.
		If _chartParams.MaxCount = 1 Then
			_scatterRadius = _strainTable(_currentSubgroup, 1)
			_scatterWidth = _influenceMatrix(_currentSubgroup, 1)
			For _plotPointCount = 1 To _filterStart
				_scatterHeight = _scatterWidth + _dynamicAmplitude * _scatterRadius
				_plotMinX = _scatterWidth - _dynamicAmplitude * _scatterRadius
				'initialize array variable
				_plotYValues(_currentSubgroup) = 0.0
				_plotZValues(_currentSubgroup) = 0.0
				_plotXValues(_currentSubgroup) = 0.0

				For _currentIndex = 1 To _chartParams.obscount
					If _currentIndex Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
						NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(_currentIndex))
					End If

					If _xbarPoints(_currentIndex).Segment = _currentSubgroup Then

						'Return Y(I,varno) for first y
						Call CellWriter.ReadRecord(_xbarPoints(_currentIndex).Row, _chartParams.NumVars, _primaryValues, _blockLabels, _envelopeCount)
						' The value of the record's first variable is converted to Double and
						' tested against the limits.
						_minValue = CDbl(_blockLabels(_primaryValues(1).VarNo))
						' store variable in appropriate array locations

						If _minValue >= _plotMinX And _minValue <= _scatterHeight Then
							_plotXValues(_currentSubgroup) = _plotXValues(_currentSubgroup) + 1
							_plotZValues(_currentSubgroup) = _plotZValues(_currentSubgroup) + _minValue
							_plotYValues(_currentSubgroup) = _plotYValues(_currentSubgroup) + _minValue * _minValue
						End If
					End If
				Next _currentIndex

				ProgressReporter.DoEvents()

				' Sample variance is (sum of squares − n·mean²)/(n − 1); for example, the values
				' 2, 4 and 6 give a mean of 4, (56 − 48)/2 = 4 and an SD of 2, and sigma is then 2
				' / C4Constant(3).
				If _plotXValues(_currentSubgroup) > 0 Then
					_plotZValues(_currentSubgroup) = _plotZValues(_currentSubgroup) / _plotXValues(_currentSubgroup)
					_scatterSpacing = 0
					' A single in-limit value leaves the SD at 0.
					If _plotXValues(_currentSubgroup) > 1 Then _scatterSpacing = ((_plotYValues(_currentSubgroup) - _plotZValues(_currentSubgroup) * _plotZValues(_currentSubgroup) *
							   _plotXValues(_currentSubgroup)) / (_plotXValues(_currentSubgroup) - 1))
					_scatterSpacing = Math.Sqrt(_scatterSpacing)
					_momentX = NormalDistribution.C4Constant(_plotXValues(_currentSubgroup))
					_scatterRadius = _scatterSpacing / _momentX
					' Updating _scatterWidth and _scatterRadius gives the next pass the new center
					' and sigma.
					_scatterWidth = _plotZValues(_currentSubgroup)
					_rotationMatrix(_currentSubgroup, 1) = _scatterWidth
					_forceTable(_currentSubgroup, 1) = _scatterRadius
					_gridWeights(_currentSubgroup, 1) = _scatterSpacing
				Else
					_rotationMatrix(_currentSubgroup, 1) = 0
					_forceTable(_currentSubgroup, 1) = 0
					_gridWeights(_currentSubgroup, 1) = 0
				End If
			Next _plotPointCount
		End If

		' Column 0 comes from the inputs, and columns 1 to 3 take this method's sigmas, SD
		' averages, centers and range averages.
		_auxiliaryValues(_currentSubgroup, 0) = _strainTable(_currentSubgroup, 0)
		_altCenterMatrix(_currentSubgroup, 0) = _gridDeltas(_currentSubgroup, 0)
		_fixedMeanValues(_currentSubgroup, 0) = _influenceMatrix(_currentSubgroup, 0)
		_centerMatrix(_currentSubgroup, 0) = _massMatrix(_currentSubgroup, 0)
		For _rawDataIndex = 1 To 3
			_auxiliaryValues(_currentSubgroup, _rawDataIndex) = _forceTable(_currentSubgroup, _rawDataIndex)
			_altCenterMatrix(_currentSubgroup, _rawDataIndex) = _gridWeights(_currentSubgroup, _rawDataIndex)
			_fixedMeanValues(_currentSubgroup, _rawDataIndex) = _rotationMatrix(_currentSubgroup, _rawDataIndex)
			_centerMatrix(_currentSubgroup, _rawDataIndex) = _eigenVectors(_currentSubgroup, _rawDataIndex)
		Next _rawDataIndex
		ProgressReporter.DoEvents()

	End Sub
#End Region

End Class
End Namespace
