' Prints one table for each pair of columns from 2 up to _axisIndex, with a row for every entry of
' two entry sets. ComputeSectionBounds fixes the set sizes and group name, and BuildReport reads
' them. For each row, BuildReport picks label, coordinates, mass and distance by _layoutMode. It
' passes each coordinate to Calculations.ComputeSlopeMetrics, scales and formats the results, and
' hands them to ReportPrinter. Class fields carry state between steps, so rows depend on values
' left by the header block and the previous row.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder27

	''' <summary>
	''' Reallocated for every row; slot 0 stays unused, slot 1 holds the label and slots 2-10 the
	''' nine formatted values in printed column order.
	''' </summary>
	Private _cachedValues As Object()

	Private Sub BuildReport()

		' Sets _firstSetCount, _tableRowCount and _groupName, which everything below reads, so it must
		' run first.
		Call ComputeSectionBounds()

		ReportSettings.PageLayout.OutputWidth = _tableRowCount

		' Takes the smaller of the two counts. For example, NextRow 5 and FirstGroupCount 3 give
		' an _axisIndex of 3.
		If (NextRow < FirstGroupCount) Then
			_axisIndex = NextRow
		Else
			_axisIndex = FirstGroupCount
		End If

		Header.FirstSectionTitle = 1

		' Column 1 is never paired. With _axisIndex 4 the pairs are (2,3), (2,4) and (3,4), so
		' three tables. Below 3 no table is printed.
		For _columnOffset = 2 To (_axisIndex - 1)
			For _groupOffset = (_columnOffset + 1) To _axisIndex

				' A zero _capacityValue makes the first row of each table print the header block.
				_cellCount = 0
				_capacityValue = 0

				For _rowIndex = 1 To _tableRowCount Step 1

					If (_capacityValue = 0) Then
						Header.TitleRuler = _rulers(6)

						Call ProgressReporter.DoEvents()
						Call ReportPrinter.WriteTitleBlock(Header)
						Call ReportPrinter.ApplyTabStops(_rulers(1), Header)
						Call ReportPrinter.ApplyFormatting(Header, 1, 1)

						Call ReportPrinter.WriteSectionTitle((ReportTexts(40) & StringTable.GetString(50054) & _groupName), 0, Header)

						Call ReportPrinter.ApplyTabStops(_rulers(2), Header)

						' Labels show each column index minus one, so column 2 is labelled 1.
						_startLabel = ReportTexts(42) & CStr(_columnOffset - 1)
						_endLabel = ReportTexts(42) & CStr(_groupOffset - 1)
						_currentTitle = ReportTexts(41)

						Call ReportPrinter.WriteRow(
							"", 0, "", 0, "", 0, "", 0,
							_currentTitle, 0, _startLabel, 0, _currentTitle, 0, _currentTitle, 0,
							_endLabel, 0, _currentTitle, 0, Header)

						Call ReportPrinter.WriteRow(
							ReportTexts(23), 0, ReportTexts(39), 0,
							ReportTexts(24), 0, ReportTexts(25), 0,
							ReportTexts(22), 0, ReportTexts(27), 0,
							ReportTexts(28), 0,
							ReportTexts(22), 0, ReportTexts(27), 0,
							ReportTexts(28), 0, Header)

						Call ReportPrinter.ApplyFormatting(Header, 0, 0)

						_capacityValue = 1

					End If

					' Rows beyond _firstSetCount come from the second set and restart at index 1. For
					' example, 5 + 3 rows means rows 6-8 read entries 1-3. Those rows always use a
					' mean of 0.
					If (_rowIndex <= _firstSetCount) Then

						' The two modes index _columnMeans the other way round: (row, 0) in mode 1
						' and (0, row) otherwise.
						If (_layoutMode = 1) Then
							_fileLabel = PrimaryLabels(_rowIndex)
							_firstCoordinate = PrimaryCoordinates(_rowIndex, _columnOffset)
							_secondCoordinate = PrimaryCoordinates(_rowIndex, _groupOffset)
							_pointMass = _columnMeans(_rowIndex, 0)
							_pointDistance = _rowErrors(_rowIndex)
						Else
							_fileLabel = _rowLabels(_rowIndex)
							_firstCoordinate = TertiaryCoordinates(_rowIndex, _columnOffset)
							_secondCoordinate = TertiaryCoordinates(_rowIndex, _groupOffset)
							_pointDistance = _columnWeights(_rowIndex)
							_pointMass = _columnMeans(0, _rowIndex)
						End If

						_indexText = Trim(CStr(_rowIndex))

					ElseIf (_tableRowCount > _firstSetCount) Then
						SecondIndex = _rowIndex - _firstSetCount
						_indexText = Trim(CStr(SecondIndex))

						If (_layoutMode = 1) Then
							_fileLabel = SecondaryLabels(SecondIndex)
							_firstCoordinate = SecondaryCoordinates(SecondIndex, _columnOffset)
							_secondCoordinate = SecondaryCoordinates(SecondIndex, _groupOffset)
							_pointMass = 0.0
							_pointDistance = _columnStdDevs(SecondIndex)
						Else
							_fileLabel = RemainingLabels(SecondIndex)
							_firstCoordinate = RemainingCoordinates(SecondIndex, _columnOffset)
							_secondCoordinate = RemainingCoordinates(SecondIndex, _groupOffset)
							_pointDistance = _columnWeights2(SecondIndex)
							_pointMass = 0.0
						End If

					End If

					' Both calls share mass, distance and Total and differ only in coordinate and
					' column count. _inertiaShare is written by both, so the second call's value
					' is the one printed.
					Call Calculations.ComputeSlopeMetrics(_pointMass, _pointDistance, _firstCoordinate, Counts(_columnOffset), Total, _inertiaShare, _firstSquaredCorrelation, _firstContribution, _firstAngle)
					Call Calculations.ComputeSlopeMetrics(_pointMass, _pointDistance, _secondCoordinate, Counts(_groupOffset), Total, _inertiaShare, _secondSquaredCorrelation, _secondContribution, _secondAngle)

					' Sum of the two groups' results. _secondSquaredCorrelation is the second group's output,
					' not the ScaleFactor display multiplier applied below.
					_combinedSquaredCorrelation = _firstSquaredCorrelation + _secondSquaredCorrelation

					ReDim _cachedValues(10)
					_cachedValues(1) = _indexText & StringTable.GetString(50054) & _fileLabel
					' Every numeric column is multiplied by ScaleFactor before formatting with
					' UnitLabel.
					_cachedValues(2) = ValueFormatter.FormatValue(_combinedSquaredCorrelation * ScaleFactor, UnitLabel)
					_cachedValues(3) = ValueFormatter.FormatValue(_pointMass * ScaleFactor, UnitLabel)
					_cachedValues(4) = ValueFormatter.FormatValue(_inertiaShare * ScaleFactor, UnitLabel)
					_cachedValues(5) = ValueFormatter.FormatValue(_firstCoordinate * ScaleFactor, UnitLabel)
					_cachedValues(6) = ValueFormatter.FormatValue(_firstSquaredCorrelation * ScaleFactor, UnitLabel)
					_cachedValues(7) = ValueFormatter.FormatValue(_firstContribution * ScaleFactor, UnitLabel)
					_cachedValues(8) = ValueFormatter.FormatValue(_secondCoordinate * ScaleFactor, UnitLabel)
					_cachedValues(9) = ValueFormatter.FormatValue(_secondSquaredCorrelation * ScaleFactor, UnitLabel)
					_cachedValues(10) = ValueFormatter.FormatValue(_secondContribution * ScaleFactor, UnitLabel)

					' The label column is written with 0, and the nine value columns with
					' OrientationMode.
					Call ReportPrinter.WriteRow(_cachedValues(1), 0, _cachedValues(2), OrientationMode,
						_cachedValues(3), OrientationMode, _cachedValues(4), OrientationMode,
						_cachedValues(5), OrientationMode, _cachedValues(6), OrientationMode,
						_cachedValues(7), OrientationMode, _cachedValues(8), OrientationMode,
						_cachedValues(9), OrientationMode, _cachedValues(10), OrientationMode, Header)

					' Once the page count reaches PageLimit, the next row reprints the header
					' block before its data.
					If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit) Then
						_capacityValue = 0
					End If

				Next _rowIndex

				' A footnote follows each table only for UnitMode 1 or 2; other values add
				' nothing.
				Select Case UnitMode
					Case 1
						Call ReportPrinter.WriteCells(ReportTexts(17), 0, Header)

					Case 2
						Call ReportPrinter.WriteCells(ReportTexts(18), 0, Header)

				End Select

				' Separates this table from the next pair's table.
				Call ReportPrinter.WriteBlankLine(Header)

			Next _groupOffset

		Next _columnOffset

	End Sub


	''' <summary>
	''' Mode 1 uses FirstGroupCount2 + ThirdGroupCount, otherwise FirstGroupCount +
	''' SecondGroupCount; for example 5 + 3 gives _firstSetCount 5 and _tableRowCount 8. GroupOrder
	''' selects the name the opposite way in each mode: a nonzero order gives GroupNames(2) in mode
	''' 1 but GroupNames(1) otherwise.
	''' </summary>
	Private Sub ComputeSectionBounds()

		If (_layoutMode = 1) Then
			_firstSetCount = FirstGroupCount2
			_tableRowCount = FirstGroupCount2 + ThirdGroupCount

			If (GroupOrder <> 0) Then
				_groupName = GroupNames(2)
			Else
				_groupName = GroupNames(1)
			End If

		Else
			_firstSetCount = FirstGroupCount
			_tableRowCount = FirstGroupCount + SecondGroupCount

			If (GroupOrder <> 0) Then
				_groupName = GroupNames(1)
			Else
				_groupName = GroupNames(2)
			End If
		End If

	End Sub

End Class
End Namespace
