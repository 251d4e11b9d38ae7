' Reads the analysis settings from fixed positions in the file items into the class's shared
' fields and checks the selected variables and step range. It then writes the report header, loads
' the pairwise distances and runs one of two pipelines chosen by the plot mode, and ends with
' footnotes and printing. LoadInputs relies on fields set earlier in LoadAndAnalyze, such as
' _inputSize, _valueItems, RowCount and ExtraObjects. It stores each item pair once in flat arrays
' and keeps a symmetric matrix that maps an item pair to its slot. A failed check jumps to a
' message box, and a runtime error goes to the fatal-error handler.
Namespace Reporting
	Partial Friend NotInheritable Class DistanceAnalysis

		Friend Sub LoadAndAnalyze(ByRef procedureNumber As Integer, ByRef fileItems() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

			_fileItems = fileItems
			_panel = panel

			ReportPrinter.InitializeRuler(_heWriter.TitleRuler)
			Cursor.Current = Cursors.WaitCursor
			ReportSettings.RulerCounter = 0
			ReDim _sectionTitles(4)
			On Error GoTo ErrorHandler

			ValueTools.LoadMessages(procedureNumber, _messages)
			_dimensionCount = CInt(_fileItems(14).Values(0))
			_zeroIndex = CInt(_fileItems(15).Values(0))
			' A stored value of 1 maps to index 0, and any other value maps to 2.
			If _zeroIndex = 1 Then
				_zeroIndex = 0
			Else
				_zeroIndex = 2
			End If
			_writePrimaryTable = CInt(_fileItems(17).Values(0))
			_writeSectionTable = CInt(_fileItems(18).Values(0))
			_writeSummary = CInt(_fileItems(19).Values(0))
			_writeDetails = CInt(_fileItems(20).Values(0))
			_dimensionLimit = CInt(_fileItems(16).Values(0))
			_writePlot = CInt(_fileItems(21).Values(0))
			_writeSecondPlot = CInt(_fileItems(22).Values(0))
			RowCount = CInt(_fileItems(2).Values(0))
			_plotMode = CInt(_fileItems(3).Values(0))
			CellWriter.ReadVariables(_fileItems(1).Values(0), 0, 0, _inputSize, _selectedFactors)
			CellWriter.ReadVariables(_fileItems(23).Values(0), 0, 0, _factorCount, _factors)
			If _inputSize < 1 Then
				_errorMessage = _messages(37)
				GoTo ShowError
			End If
			_stepCursor = CInt(MathHelper.ReadDouble(_fileItems(7).Values(0)))

			VisibleRows = _stepCursor
			ReplicateCount = CInt(MathHelper.ReadDouble(_fileItems(5).Values(0)))
			LastRow = CInt(MathHelper.ReadDouble(_fileItems(6).Values(0)))
			' _maxLevels takes LastRow as read, before the swap below can change it.
			_maxLevels = LastRow
			' The swap puts the bounds in order, so 10 and 3 become 3 and 10 before the range
			' check.
			If ReplicateCount > LastRow Then
				MathHelper.Swap(ReplicateCount, LastRow)
			End If
			' The step must lie in the inclusive range; with bounds 3 to 10, a step of 12 is
			' rejected.
			If _stepCursor < ReplicateCount Or _stepCursor > LastRow Then
				_errorMessage = _messages(44)
				GoTo ShowError
			End If
			SeedValue = CInt(MathHelper.ReadValue(_fileItems(8).Values(0)))

			_iterationLimit = CInt(MathHelper.ReadValue(_fileItems(9).Values(0)))
			_randomStart = CInt(_fileItems(4).Values(0))
			MeanError = MathHelper.ReadDouble(_fileItems(10).Values(0))
			AlphaLevel = MathHelper.ReadDouble(_fileItems(11).Values(0))
			ConfidenceLevel = MathHelper.ReadDouble(_fileItems(12).Values(0))
			_countLimit = 0
			ReDim _valueItems(_inputSize)
			ReDim _labels(_inputSize)
			_matrixSize = 0 'Keep track of maximum variable number
			_seedValue = CellWriter.GetCount()
			_pairLimit = 0

			' _matrixSize ends as the largest VarNo among the selected variables, so ExtraObjects
			' can be indexed by VarNo. _pairLimit ends as the largest observation count.
			For _rowCursor = 1 To _inputSize
				_labels(_rowCursor) = ColumnWriter.FormatFactor(_selectedFactors(_rowCursor), _dimensionCount, 0)

				_valueItems(_rowCursor) = _selectedFactors(_rowCursor).Var
				_columnCursor = _selectedFactors(_rowCursor).Var.VarNo
				If _matrixSize < _columnCursor Then _matrixSize = _columnCursor
				_maxIterations = CellWriter.CountObservations(_columnCursor, _seedValue)
				If _maxIterations > _pairLimit Then _pairLimit = _maxIterations
			Next
			ReDim ExtraObjects(_matrixSize)

			ReportPrinter.ResetDocument(_heWriter)
			FillRulerSections()
			WriteHeader()
			ProgressReporter.DoEvents()

			' Analysis runs only with at least two items, and only when the observation count
			' equals the item count, is one less than it, or RowCount is 2. Otherwise the report
			' gets just the header and footnotes.
			If (_pairLimit = _inputSize Or _pairLimit + 1 = _inputSize Or RowCount = 2) And _inputSize > 1 Then
				LoadInputs()

				' LoadInputs reports failure only through _errorMessage.
				If Len(_errorMessage) > 0 Then GoTo ShowError
				If _plotMode = 0 Then
					_useColumnMode = 0
					CenterDistances()
					ProgressReporter.DoEvents()
					If _writePrimaryTable <> 0 Then
						BuildPrimaryTable()
					End If

					ProgressReporter.DoEvents()
					If _writeSummary <> 0 Then
						WriteSummary()
					End If

					ProgressReporter.DoEvents()
					If _writeSectionTable <> 0 Then
						BuildSectionTable()
					End If

					ProgressReporter.DoEvents()
					SortIndices()

					ProgressReporter.DoEvents()
					If _writeDetails <> 0 Then
						WriteDetails()
					End If

					If _writePlot <> 0 Then
						_plotItemIndex = 34
						_editItemIndex = 35
						ClusterContent()
						ProgressReporter.DoEvents()
						WritePlots()
					End If
				Else
					_useColumnMode = -1

					RunOrdination()
					ProgressReporter.DoEvents()
					If _writePrimaryTable <> 0 Then
						' In this path the primary table is written only when _randomStart is 1.
						If _randomStart = 1 Then
							BuildPrimaryTable()
						End If
					End If

					If _writeSummary <> 0 Then
						WriteHistogram()
					End If

					ProgressReporter.DoEvents()
					If _writeSectionTable <> 0 Then
						BuildSectionTable()
					End If

					ProgressReporter.DoEvents()
					If _writeDetails <> 0 Then
						WriteDetails()
					End If

					ProgressReporter.DoEvents()
					If _writePlot <> 0 Then
						_plotItemIndex = 34
						_editItemIndex = 35
						TabIndex = 0
						ClusterContent()
						ProgressReporter.DoEvents()
					End If
					If _writeSecondPlot <> 0 Then
						_plotItemIndex = 38
						_editItemIndex = 39
						TabIndex = 1
						CheckPrintX()
					End If
					' WritePlots runs here whether or not either plot setup above was enabled.
					WritePlots()
					ProgressReporter.DoEvents()
				End If
			End If
			WriteFootnotes()
			FinishReport()
			'Print the output
			ReportPrinter.ReserveSectionSlots(_sampleSize, _sectionIndex, _sectionList, _messages)
			_panel.WriteProcSettingsReport(1, _heWriter)

Finish:
			ReportPrinter.RefreshPageDisplay(True)
			Cursor.Current = Cursors.Default
			Exit Sub

ErrorHandler:
			Cursor.Current = Cursors.Default
			StringSplitter.ShowFatalError()
			' Resuming at Finish refreshes the page display and restores the cursor after the
			' fatal error is shown.
			Resume Finish
ShowError:
			Cursor.Current = Cursors.Default
			MsgBox(_errorMessage)

		End Sub


		Private Sub LoadInputs()

			NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(34))
			_itemCount = _inputSize
			' This is the count of unordered pairs, n(n-1)/2, so 5 items give 10 slots. Slot 0
			' stays unused because the pair counter starts at 1.
			SignificantDigits = CInt(_itemCount * (_itemCount - 1) / 2)
			ReDim _pairIndexMatrix(_itemCount, _itemCount)
			ReDim _pairDistances(SignificantDigits)
			ReDim _pairRowIndices(SignificantDigits)
			ReDim _pairColumnIndices(SignificantDigits)
			' With RowCount 1, each item's own diagonal value is read first, and any missing item
			' stops the load.
			If RowCount = 1 Then
				ReDim _rawValues(_itemCount)
				For _rowCursor = 1 To _inputSize
					CellWriter.ReadRecord(_rowCursor, _inputSize, _valueItems, ExtraObjects, _missingCount)

					If Not _valueItems(_rowCursor).IsMissing Then
						_rawValues(_rowCursor) = CDbl(ExtraObjects(_valueItems(_rowCursor).VarNo))
					Else
						_errorMessage = _messages(31)
						Exit Sub
					End If
				Next
			End If
			If RowCount = 2 Then
				ComputeCorrelations()
			Else
				_pairCounter = 0
				_sumOfSquares = 0
				_totalDistance = 0

				' Each pair with row less than column is visited once in row order. For 4 items
				' the slots run (1,2)=1, (1,3)=2, (1,4)=3, (2,3)=4, (2,4)=5, (3,4)=6.
				For _rowCursor = 1 To _inputSize - 1

					CellWriter.ReadRecord(_rowCursor, _inputSize, _valueItems, ExtraObjects, _missingCount)

					For _columnCursor = _rowCursor + 1 To _inputSize
						_distance = CDbl(ExtraObjects(_valueItems(_columnCursor).VarNo))
						' This sentinel value marks a missing entry.
						If _distance = -1.7E+308 Then
							_errorMessage = _messages(31)
							Exit Sub
						End If
						' Negative distance inputs are clamped to zero; covariance input keeps its sign.
						If _distance < 0 And RowCount <> 1 Then
							_distance = 0
						End If
						If RowCount = 1 Then
							' The entry is turned into a distance with a_ii + a_jj - 2a_ij. For
							' example, 4 + 9 - 2·3 = 7 gives a distance of about 2.646, and a
							' negative result stops with a message.
							_distance = _rawValues(_rowCursor) + _rawValues(_columnCursor) - 2 * _distance
							If _distance >= 0 Then
								_distance = Math.Sqrt(_distance)
							Else
								_errorMessage = _messages(30)
								Exit Sub
							End If
						End If
						_pairCounter = _pairCounter + 1
						_pairIndexMatrix(_rowCursor, _columnCursor) = _pairCounter
						_pairIndexMatrix(_columnCursor, _rowCursor) = _pairCounter
						_pairDistances(_pairCounter) = _distance
						_pairRowIndices(_pairCounter) = _rowCursor
						_pairColumnIndices(_pairCounter) = _columnCursor
						' The running total and sum of squares are complete before ComputeVariance
						' is called.
						_totalDistance = _totalDistance + _distance
						_sumOfSquares = _sumOfSquares + _distance * _distance
					Next
				Next
				ProgressReporter.DoEvents()
				ComputeVariance()
			End If

		End Sub

	End Class
End Namespace
