' Builds report rows for a set of sections and tracks the best section still to be added. Optimize
' first prints one row per active section (flag 1). It then scores each candidate section (flag 0)
' from _matrixB over _capacityMatrix, giving an F-style ratio and its tail value, and keeps the
' highest ratio whose tail value is below _maxAllowedDeviation. When _outputMode is 1 it writes a
' paged table, tracking page breaks through _linesOnPage and _headerWritten. Any other mode writes
' one summary row. PrepareSections maps the active sections to columns and then runs BuildModel
' followed by SolveConstraints.
Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

#Region " Member Variables "

	''' <summary>
	''' Index into RowNames and _activeFlags for the summary line. In graph mode, 0 means there is
	''' no such section.
	''' </summary>
	Private _firstColumn As Integer

	''' <summary>
	''' The section arrays (_activeFlags, _demands, RowNames, _factors) are read from 1 to
	''' SectionCount. In _activeFlags, 1 marks an active section and 0 marks a candidate. Optimize's
	''' loops skip any other value.
	''' </summary>
	Private _lastColumn As Integer, _maxAllowedDeviation As Double, _
		_bestFactorNo As Integer, _lastRow As Integer, _
		_partialLambda As Double, _capacityMatrix(,) As Double, _
		_demands() As Double, _matrixB(,) As Double, _
		DecimalPlaces As Integer, ValueC As Double, _
		_fDenominator As Double, _bandWidth As Double, _
		_chartTitle As String, _bestSectionValue As Double, _
		_fNumerator As Double, Header As ReportTypes.HeType, _
		_sectionIndex As Integer, _columnIndex As Integer, _
		_rowIndex As Integer, _activeFlags() As Integer, _
		_criticalSection As Integer, AlternateValue As Double, _
		_linesOnPage As Integer, _bestValue As Double, _
		_lowestCost As Double, _alternateSectionCount As Integer, _
		RowVector() As Integer, _sampleCount2 As Integer, _
		_groupDf As Integer, _boxStyle As Integer, _
		SectionCount As Integer
	''' <summary>
	''' _extraValues is read at indices 1 to 6. Indices 1 to 3 hold primary figures and 4 to 6 hold
	''' best-candidate figures. They are kept from one call to the next because Optimize reads them
	''' before overwriting them.
	''' </summary>
	Private _extraValues As Object(), _
		ValueE As Double, _
		_secondaryFactor As Double, _bestSecondary As Double, _
		Baseline As Double, _primaryFactor As Double, _
		_bestSlack As Double, ValueF As Double
	Private Labels() As String
	Private _rulers() As ReportTypes.RulerType
	Private SheetIndex As Integer
	''' <summary>
	''' Mode 0 turns Optimize into a no-op. _outputMode 1 selects the paged table, and any other
	''' value selects the single summary row.
	''' </summary>
	Private SectionLists() As ReportTypes.SectionListType, _adjustPending As Integer, _headerWritten As Integer, _columnMap() As Integer, Mode As Integer, _outputMode As Integer
	Private _fileTitle As String, _graphValues() As Object, RowNames() As String, _factors() As Factors.FactorType
	Private _activeIndex, _activeRow, _dashStyle, _fillCount, _lineCount, _markStyle, _padding, _pageCount, _printQuality, _printRows, _rightMargin, _ruleSetIndex, _sortKey, _spacing, _visibleCount As Integer
	Private _cursorX, _factorBias, _factorError, _meanWeight, _lastGroupReciprocal, _printScale, _weightMean, _weightSum As Double
	Private _barSums(), _barValues(), _factorMeans(), _pointValues() As Double, _legendObjects(,) As Object, _activeItem, _importPath As String

#End Region

#Region " Procedure Declarations "

	Private Sub Optimize()
		Dim codeA, codeB As Integer

		If Mode = 0 Then GoTo SkipOptimize

		' The output width depends on SectionCount in table mode and on _alternateSectionCount
		' otherwise. Page counters are reset only in table mode.
		If _outputMode = 1 Then
			codeA = 95 : codeB = 7
			ReportPrinter.AddSectionEntry(codeA, codeB, SheetIndex, SectionLists)

			ReportSettings.PageLayout.OutputWidth = 8 + SectionCount
			_linesOnPage = 0
			_headerWritten = 0
		Else
			codeB = 96 : codeA = 18
			ReportPrinter.AddSectionEntry(codeB, codeA, SheetIndex, SectionLists)

			ReportSettings.PageLayout.OutputWidth = 8 + _alternateSectionCount
		End If

		' Resets the best-candidate trackers on every call. Because _bestValue starts at 0, a
		' candidate needs ValueC above 0 to be chosen.
		_bestFactorNo = 0
		_lastRow = 0
		_bestValue = 0.0#
		_lowestCost = 1.0E+30
		_sampleCount2 = 0

		' The number of active sections found here reduces the residual degrees of freedom used
		' further down.
		For _sectionIndex = 1 To SectionCount
			If _activeFlags(_sectionIndex) = 1 Then
				_sampleCount2 = _sampleCount2 + 1
			End If
		Next _sectionIndex

		Header.FirstSectionTitle = 1

		If _sampleCount2 <> 0 Then
			For _sectionIndex = 1 To SectionCount
				If _activeFlags(_sectionIndex) = 1 Then
					' WriteRow below prints whatever Baseline, ValueC, ValueE and ValueF hold
					' after this call.
					CalculateFactorStatistics()
					If _outputMode = 1 Then
						If _headerWritten = 0 Then
							WriteTableHeader()
							_headerWritten = 1
						End If
						_linesOnPage = _linesOnPage + 1

						ReportPrinter.WriteRow( _
							Labels(23), _
							0, _
							RowNames(_sectionIndex), _
							0, _
							ValueFormatter.FormatValue(Baseline * 100.0#, StringTable.GetString(894086)), _
							DecimalPlaces, _
							ValueFormatter.FormatValue(ValueC, StringTable.GetString(894086)), _
							DecimalPlaces, _
							ValueFormatter.FormatValue(ValueE, StringTable.GetString(892374)), _
							DecimalPlaces, _
							ValueFormatter.FormatValue(ValueF, StringTable.GetString(892374)), _
							DecimalPlaces, _
							Header _
							)
						' The check is for equality, so once the line count reaches PageLimit both
						' counters reset and the next row writes the header again.
						If _linesOnPage = ReportSettings.PageLayout.PageLimit Then
							_linesOnPage = 0
							_headerWritten = 0
						End If
					End If
				End If
			Next _sectionIndex
		End If

		For _sectionIndex = 1 To SectionCount
			If _activeFlags(_sectionIndex) = 0 Then
				' Putting the second argument in parentheses passes a copy, so the loop variable
				' cannot be changed through a ByRef parameter.
				Call MatrixPrinter.MapToBlockIndex( _
					_sectionIndex, _
					(_sectionIndex), _
					_rowIndex, _
					_columnIndex _
					)

				_partialLambda = 1.0#
				' Capacity below Epsilon keeps _partialLambda at 1, so Baseline and _fNumerator
				' both end at zero.
				If _capacityMatrix(_rowIndex, _columnIndex) >= ReportSettings.Epsilon Then
					_partialLambda = _matrixB(_rowIndex, _columnIndex) / _capacityMatrix(_rowIndex, _columnIndex)
					' AlternateValue is rescaled only once, for _criticalSection, and clearing the
					' flag stops later calls from rescaling it again. For example, 0.5 divided by
					' a lambda of 0.8 gives 0.625.
					If _adjustPending = 1 Then
						If _sectionIndex = _criticalSection Then
							AlternateValue = AlternateValue / _partialLambda
							_adjustPending = 0
						End If
					End If
				End If

				Baseline = 1.0# - _partialLambda
				' Residual degrees of freedom, clamped at zero. With RowVector(0)=50, _groupDf=1
				' and 3 active sections: 50-1-3-1=45; Baseline 0.2 gives 9.
				_fNumerator = Baseline * (RowVector(0) - _groupDf - _sampleCount2 - 1)
				If _fNumerator < 0.0# Then _fNumerator = 0.0#
				_fDenominator = _partialLambda * _groupDf
				ValueF = 0.0#
				' ValueF is the shortfall as a fraction of demand. A demand of 10 with a capacity
				' of 7 gives 0.3. It is floored at 0 here and capped at 1 after selection, and the
				' cap does not affect the choice.
				If _demands(_sectionIndex) > ReportSettings.Epsilon Then ValueF = (_demands(_sectionIndex) - _capacityMatrix(_rowIndex, _columnIndex)) / _demands(_sectionIndex)
				If ValueF < 0.0# Then ValueF = 0.0#
				' Continuing the example, _partialLambda 0.8 gives _fDenominator 0.8 and ValueC = 9/0.8 =
				' 11.25. A near-zero divisor uses the 999 sentinel with ValueE 0, so that section
				' passes the deviation test whenever the limit is positive.
				If _fDenominator >= ReportSettings.Epsilon Then
					ValueC = _fNumerator / _fDenominator
					' ValueE is 1 minus FCdf of ValueC, using _groupDf and the same residual count
					' as _fNumerator.
					ValueE = 1.0# - NormalDistribution.FCdf(ValueC, _groupDf, RowVector(0) - _groupDf - _sampleCount2 - 1)
				Else
					ValueC = 999.0#
					ValueE = 0.0#
				End If
				' The comparison is strict, so on a tie the earlier section keeps its place. The
				' winner is recorded by its factor's VarNo.
				If ValueE < _maxAllowedDeviation AndAlso ValueC > _bestValue Then
					_bestValue = ValueC
					_bestFactorNo = _factors(_sectionIndex).Var.VarNo
					_bestSlack = Baseline
					_bestSectionValue = ValueC
					_bestSecondary = ValueE
				End If
				If ValueF > 1.0# Then ValueF = 1.0#
				If _outputMode = 1 Then
					If _headerWritten = 0 Then
						WriteTableHeader()
						_headerWritten = 1
					End If
					_linesOnPage = _linesOnPage + 1

					ReportPrinter.WriteRow( _
						Labels(24), _
						0, _
						RowNames(_sectionIndex), _
						0, _
						ValueFormatter.FormatValue(Baseline * 100.0#, StringTable.GetString(894086)), _
						DecimalPlaces, _
						ValueFormatter.FormatValue(ValueC, StringTable.GetString(894086)), _
						DecimalPlaces, _
						ValueFormatter.FormatValue(ValueE, StringTable.GetString(892374)), _
						DecimalPlaces, _
						ValueFormatter.FormatValue(ValueF, StringTable.GetString(892374)), _
						DecimalPlaces, _
						Header _
						)
					If _linesOnPage = ReportSettings.PageLayout.PageLimit Then
						_headerWritten = 0
						_linesOnPage = 0
					End If
				End If
			End If
		Next _sectionIndex

		If _outputMode = 1 Then
			' Tab stops come from _rulers(10) before the AlternateValue line is written.
			ReportPrinter.ApplyTabStops(_rulers(10), Header)

			ReportPrinter.WriteCells( _
				Labels(25) & _
				StringTable.GetString(567839) & _
				ValueFormatter.FormatValue(AlternateValue, StringTable.GetString(892374)), _
				0, _
				Header _
				)

			If Mode <> 0 Then
				' The summary shows the row name of _firstColumn followed by Labels(26) if that
				' section is active or Labels(27) if not. Labels(28) is used when there is no box
				' style or no last column.
				If _boxStyle > 0 And _lastColumn > 0 Then
					_fileTitle = RowNames(_firstColumn)
					If _activeFlags(_firstColumn) <> 0 Then
						_fileTitle = _fileTitle & StringTable.GetString(50054) & Labels(26)
					Else
						_fileTitle = _fileTitle & StringTable.GetString(50054) & Labels(27)
					End If
				Else
					_fileTitle = Labels(28)
				End If

				ReportPrinter.WriteCells(Labels(29) & StringTable.GetString(50054) & _fileTitle, 0, Header)

				ReportPrinter.WriteBlankLine(Header)
				' Cleared after writing so the title does not carry over to the next call.
				_fileTitle = ""
			End If
		Else
			If _headerWritten = 0 Then
				WriteTableHeader()
				_headerWritten = 1
			End If
			' Indices 0 to 7 are allocated and index 0 is never used. When _firstColumn is 0,
			' slots 3 to 6 stay empty.
			ReDim _graphValues(7)
			_graphValues(1) = _boxStyle
			If _firstColumn = 0 Then
				_graphValues(2) = Labels(28)
			Else
				_graphValues(3) = RowNames(_firstColumn)
				If _activeFlags(_firstColumn) = 0 Then
					_graphValues(2) = Labels(27)
					_graphValues(4) = _extraValues(1)
					_graphValues(5) = _extraValues(2)
					_graphValues(6) = _extraValues(3)
				Else
					_graphValues(2) = Labels(26)
					_graphValues(4) = _extraValues(4)
					_graphValues(5) = _extraValues(5)
					_graphValues(6) = _extraValues(6)
				End If
			End If

			' This runs only after the earlier figures have been copied into _graphValues. It
			' stores this call's results: primary values in slots 1 to 3 and the best candidate in
			' slots 4 to 6, with slack as a percentage.
			_extraValues(1) = _primaryFactor * 100.0#
			_extraValues(2) = _bandWidth
			_extraValues(3) = _secondaryFactor
			_extraValues(4) = _bestSlack * 100.0#
			_extraValues(5) = _bestSectionValue
			_extraValues(6) = _bestSecondary
			_graphValues(7) = AlternateValue

			ReportPrinter.WriteRow( _
				_graphValues(1), _
				DecimalPlaces, _
				_graphValues(2), _
				0, _
				_graphValues(3), _
				0, _
				ValueFormatter.FormatValue(_graphValues(4), StringTable.GetString(894086)), _
				DecimalPlaces, _
				ValueFormatter.FormatValue(_graphValues(5), StringTable.GetString(894086)), _
				DecimalPlaces, _
				ValueFormatter.FormatValue(_graphValues(6), StringTable.GetString(892374)), _
				DecimalPlaces, _
				ValueFormatter.FormatValue(_graphValues(7), StringTable.GetString(892374)), _
				DecimalPlaces, _
				Header _
				)
			' In this mode the line is counted after writing, whereas the table rows count it
			' before.
			_linesOnPage = _linesOnPage + 1
			If _linesOnPage = ReportSettings.PageLayout.PageLimit Then
				_headerWritten = 0
				_linesOnPage = 0
			End If
		End If

SkipOptimize:
	End Sub

	''' <summary>
	''' Builds _columnMap so that entry k holds the section number of the k-th active section. For
	''' flags 1,0,1,1 this gives 1,3,4 and a count of 3. ReDim throws away the old map.
	''' </summary>
	Private Sub PrepareSections()

		_sampleCount2 = 0
		ReDim _columnMap(SectionCount)
		For _sectionIndex = 1 To SectionCount
			If _activeFlags(_sectionIndex) = 1 Then
				_sampleCount2 = _sampleCount2 + 1
				_columnMap(_sampleCount2) = _sectionIndex
			End If
		Next _sectionIndex

		' The model is built before the constraints are solved. When no section is active, both
		' steps are skipped.
		If _sampleCount2 >= 1 Then
			Call BuildModel()
			Call SolveConstraints()
			If Len(_chartTitle) > 0 Then Exit Sub
		End If
	End Sub

#End Region

End Class
End Namespace
