' Fits ratio-of-polynomial regressions for every usable combination of variable transform powers
' and numerator/denominator term designs, then prints the models ranked by the fraction of
' response variance each explains. Build reads the variables and settings from the cell records,
' then calls GetDesignNames, ReadData and EnumerateModels in that order. EnumerateModels calls
' AddDesignModels once per power combination, and that method calls SolveNormalEquations and then
' ComputeFit, which calls Predict for each row. Every step shares state through the class fields,
' including loop counters, so these calls must keep this order. A step reports failure by setting
' _errorText, and its caller checks that field before going on.
Namespace Reporting
	Friend NotInheritable Partial Class ModelSolver
		Private _termCol As Integer
		Private _termValue As Double
		Private _coefIndex As Integer
		Private _denominator As Double
		Private _numerator As Double
		Private _denName As String
		Private _numName As String
		Private _var1 As Integer
		Private _var4 As Integer
		Private _var3 As Integer
		Private _var2 As Integer
		Private _termNumber As Integer
		Private _termType As Integer
		Private _designCode As Integer
		Private _nameCount As Integer
		Private _nameMax As Integer
		Private _missing As Integer
		Private _rowCount As Integer
		Private _startIndex As Integer
		Private _diagIndex As Integer
		Private _pivotIndex As Integer
		Private _offIndex As Integer
		Private _factor As Double
		Private _diagK As Integer
		Private _k As Integer
		Private _packedLastCheck As Integer
		Private _packedLast As Integer
		Private _packedIndex As Integer
		Private _m As Integer
		Private _weightedDelta As Double
		Private _delta As Double
		Private _value As Double
		Private _power As Integer
		Private _xVar As Integer
		Private _rowCountD As Double
		Private _validRows As Integer
		Private _packedSize As Integer
		Private _coefCount As Integer
		Private _candidateSize As Integer
		Private _sst As Double
		Private _residual As Double
		Private _predicted As Double
		Private _estimate As Double
		Private _xMissing As Integer
		Private _obs As Integer
		Private _validCount As Double
		Private _sumSquares As Double
		Private _sum As Double
		Private _col As Integer
		Private _termCount As Integer
		Private _denTermCount As Integer
		Private _numTermCount As Integer
		Private _maxTerms As Integer
		Private _designNo As Integer
		Private _v As Integer
		Private _skip As Integer
		Private _p1 As Integer
		Private _p2 As Integer
		Private _p3 As Integer
		Private _p4 As Integer
		Private _p5 As Integer
		Private _bestSize As Integer
		Private _modelTotal As Double
		Private _designCount As Integer
		Private _sectionStart As Integer
		Private _bestModel As Integer
		Private _sectionCount As Integer
		Private _modelIndex As Integer
		Private _decimals As Integer
		Private _headerDone As Integer
		Private _printedCount As Integer
		Private _modelNo As Integer
		Private _modelCount As Integer
		Private _weight As Double
		Private _sse As Double
		Private _maxModels As Integer
		Private _maxModelsInput As Double
		Private _limitValue As Double
		Private _j As Integer
		Private _levelCount As Integer
		Private _totalCombos As Integer
		Private _errorText As String
		Private _obsCount As Integer
		Private _i As Integer
		Private _dataCount As Integer
		Private _numObs As Integer
		Private _varCount As Integer
		Private _epsilon As Double
		Private _maxPower As Integer
		Private _numIndep As Integer
		Private _numVars As Integer
		Private _header As ReportTypes.HeType
		Private _plotParams As FitModels.FnPlotParmsType
		Private _sections(1) As ReportTypes.SectionListType
		Private _means() As Double
		Private _row() As Double
		''' <summary>
		''' Variable values indexed by (variable 1 to 5, packed row number); slot 5 is the response,
		''' and ReadData fills it only with rows that pass the filter and have no missing values.
		''' </summary>
		Private _data(,) As Double
		Private _varInfo() As DataTypes.ValueType
		Private _fractions() As Double
		Private _order() As Integer
		Private _rulers(4) As ReportTypes.RulerType
		Private _labels() As String
		Private _rawValues() As Object
		Private _powers() As Integer
		Private _upperPower() As Integer
		Private _lowerPower() As Integer
		''' <summary>
		''' Packed lower triangle of centered sums of products of the regressors and the transformed
		''' response, read and written only through CurveFitRoutines.PackedIndex.
		''' </summary>
		Private _crossProducts() As Double
		Private _levels() As Integer
		''' <summary>
		''' One entry per power combination and design, numbered from 1 in the order AddDesignModels
		''' creates them; each holds DesignIndex, TermCount, Powers and Fraction.
		''' </summary>
		Private _models() As SectionModels.SectionItem
		Private _numNames(,) As String
		Private _denNames(,) As String
		Private _denCodes(,) As Integer
		Private _numCodes(,) As Integer
		Private _rowValues() As Object
		Private _cells() As ReportTypes.CellRecord
		Private _panel As FENBEFEN.PanelFrm
		Private _varNos() As Integer
		''' <summary>
		''' Indexed (variable, power); EnumerateModels skips any power whose entry is zero for a
		''' used variable.
		''' </summary>
		Private _valueCounts(,) As Integer
		''' <summary>
		''' Build sizes this again once _maxPower is set, because _maxPower is still 0 when field
		''' initializers run.
		''' </summary>
		Private _powerNames(_maxPower) As String
		''' <summary>
		''' Row 0 holds -1 for denominator terms and 0 for numerator terms; rows 1 to 4 hold each X
		''' variable's power in that term, negated for denominator terms; the column is the term
		''' number.
		''' </summary>
		Private _termCodes(,) As Integer
		Private _x() As Double
		Private _coef() As Double
		Private _work() As Double
		Private _coefErrors() As Double
		Private _maxValues() As Double
		Private _minValues() As Double

		''' <summary>
		''' The search of ratio-of-polynomial models. variableCells, where given (the one-response
		''' search, procedure 18), names the cell of each variable 1 to 5 (0 for none) in place of the
		''' hidden entry's slices.
		''' </summary>
		Friend Sub Build(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm, Optional ByVal variableCells() As Integer = Nothing)
			Me._cells = cells

			Me._panel = panel

			ReportPrinter.InitializeRuler(Me._header.TitleRuler)
			PlotRoutines.InitPlotParams(Me._plotParams)
			' Slots 1 to 4 are the X variables and slot 5 is the response, so _numIndep counts
			' only the X slots.
			Me._numVars = 5
			Me._numIndep = Me._numVars - 1
			Me._maxPower = 7

			ReDim Me._varNos(Me._numVars)
			ReDim Me._valueCounts(Me._numVars, Me._maxPower)

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			ReportSettings.RulerCounter = 0
			Me._epsilon = 0.0000001192093
			ReDim Me._rawValues(ReportSettings.SheetColumnCount)
			ReDim Me._varInfo(ReportSettings.SheetColumnCount)

			ReDim Me._powerNames(Me._maxPower)
			Me._powerNames(1) = StringTable.GetString(924253)
			Me._powerNames(2) = StringTable.GetString(924268)
			Me._powerNames(3) = StringTable.GetString(924275)
			Me._powerNames(4) = StringTable.GetString(924294)
			Me._powerNames(5) = StringTable.GetString(924305)
			Me._powerNames(6) = StringTable.GetString(3922)
			Me._powerNames(7) = StringTable.GetString(924320)

			On Error GoTo L2
			ValueTools.LoadLabels(procedureId, Me._labels)

			Me._varCount = 0
			Me._numObs = 0
			Me._dataCount = CellWriter.GetCount()
			CellWriter.RefreshNames()

			' Entries are filled compactly from 1 to _varCount with used variables only, so this
			' index differs from the slot number when a slot is empty.
			ReDim Me._varInfo(Me._numVars)

			For Me._i = 1 To Me._numVars

				Dim tempStr As String
				tempStr = Mid(StringTable.GetString(925124), Me._i * 2 - 1, 2)
				' Without variableCells, each slot's cell index is parsed from its own
				' two-character slice of a string-table entry; with variableCells, a zero entry
				' leaves _varNos at 0 so the slot is treated as unused.
				If variableCells Is Nothing Then
					Me._varNos(Me._i) = SpecParser.ReadFirstValue(0, Me._cells(CInt(MathHelper.ParseNumber(tempStr))).Values(0))
				ElseIf variableCells(Me._i) > 0 Then
					Me._varNos(Me._i) = SpecParser.ReadFirstValue(0, Me._cells(variableCells(Me._i)).Values(0))
				End If
				If Me._varNos(Me._i) > 0 Then
					Me._varCount += 1
					Me._varInfo(Me._varCount).VarNo = Me._varNos(Me._i)
					' _numObs ends as the largest observation count over the used variables;
					' ReadData later trims it to the rows it accepts.
					Me._obsCount = CellWriter.CountObservations(Me._varNos(Me._i), Me._dataCount)
					If Me._obsCount > Me._numObs Then
						Me._numObs = Me._obsCount
					End If
				End If
			Next

			' The one-response search needs both its variables.
			If Me._numObs < 2 OrElse (variableCells IsNot Nothing AndAlso Me._varCount < 2) Then
				Me._errorText = Me._labels(8)
				GoTo Err2
			End If

			'Count number of values each variable
			For Me._i = 1 To Me._maxPower
				' Cell layout: X1 uses cells 13 to 19, X2 20 to 26, X3 27 to 33, X4 34 to 40, and
				' the response uses 6 to 12, one cell per power 1 to 7.
				Me._valueCounts(1, Me._i) = CInt(Me._cells(Me._i + 12).Values(0))
				Me._valueCounts(2, Me._i) = CInt(Me._cells(Me._i + 19).Values(0))
				Me._valueCounts(3, Me._i) = CInt(Me._cells(Me._i + 26).Values(0))
				Me._valueCounts(4, Me._i) = CInt(Me._cells(Me._i + 33).Values(0))
				Me._valueCounts(5, Me._i) = CInt(Me._cells(Me._i + 5).Values(0))
			Next

			'Compute total number of power combinations
			Me._totalCombos = 1
			' The count of combinations is the product, over used variables, of that variable's
			' counts summed across all powers; for example, two used variables whose sums are 3
			' and 4 give 12.
			For Me._i = 1 To Me._numVars
				If Me._varNos(Me._i) > 0 Then
					Me._levelCount = 0 'Count of number of values in this variable
					For Me._j = 1 To Me._maxPower
						Me._levelCount = CInt(Me._levelCount + CDbl(Me._valueCounts(Me._i, Me._j)))
					Next
					Me._totalCombos = Me._totalCombos * Me._levelCount
				End If
			Next

			ProgressReporter.DoEvents()
			Me.GetDesignNames()

			If Len(Me._errorText) > 0 Then GoTo Err2 'Error

			ProgressReporter.DoEvents()
			Me._limitValue = MathHelper.ReadDouble(Me._cells(66).Values(0))
			Me._maxModelsInput = MathHelper.ReadDouble(Me._cells(65).Values(0))
			' Input outside the open range 0 to 10000, such as 0 or 25000, falls back to 10000
			' printed models.
			If Me._maxModelsInput > 0 And Me._maxModelsInput < 10000 Then
				Me._maxModels = CInt(Me._maxModelsInput)
			Else
				Me._maxModels = 10000
			End If

			'********************************************************************
			'* Initialize Output - Print Heading, Title, Etc.                   *
			'********************************************************************
			Me._sse = 0
			Me._weight = 1

			ReportSettings.PageLayout.PageBreakFlag = -1

			Me._header.Ptt.Title = Me._labels(1)
			Me._header.Ptt.Line1a = Me._labels(4)
			' The subtitle starts with the response column name, then adds each used X column with
			' that slot's one-character label.
			Me._header.Ptt.Line1b = StringTable.GetString(925145) & ReportSettings.Columns(Me._varNos(Me._numVars))

			For Me._i = 1 To Me._numVars - 1
				If Me._varNos(Me._i) > 0 Then
					Me._header.Ptt.Line1b = Me._header.Ptt.Line1b & StringTable.GetString(191313) & Mid(StringTable.GetString(925150), Me._i, 1) & StringTable.GetString(231553) & ReportSettings.Columns(Me._varNos(Me._i))
				End If
			Next

			ReportPrinter.ResetDocument(Me._header)

			Call Me.SetupRulers()

			ProgressReporter.DoEvents()
			Call Me.ReadData()
			If Len(Me._errorText) > 0 Then GoTo Err2 'Error

			ProgressReporter.DoEvents()
			Call Me.EnumerateModels()      'Enumerate Powers
			If Len(Me._errorText) > 0 Then GoTo Err2 'Error

			ProgressReporter.DoEvents()
			Me._header.Ptt.Line2a = Me._labels(12)
			Me._header.Ptt.Line2b = Trim(CStr(Me._modelCount)) 'Number of models

			' Fractions are copied into a flat array so RankIndices can fill _order with model
			' numbers ordered by fit.
			ReDim Me._fractions(Me._modelCount)
			ReDim Me._order(Me._modelCount)

			For Me._modelNo = 1 To Me._modelCount
				Me._fractions(Me._modelNo) = Me._models(Me._modelNo).Fraction
			Next
			ArraySorter.RankIndices(Me._modelCount, Me._fractions, Me._order)

			'*********************************************************************
			'*   For each model, write one line of the report                    *
			'*********************************************************************
			Me._printedCount = 0 'Number of models printed
			Me._headerDone = 0
			Me._decimals = 2

			ProgressReporter.DoEvents()
			Me._header.FirstSectionTitle = 1

			' _order is walked from its last position to its first; the column headings are
			' written whenever _headerDone is 0, which happens at the start and again after the
			' page limit is reached.
			For Me._modelIndex = Me._modelCount To 1 Step -1
				'Print heading for each model
				If Me._headerDone = 0 Then
					Me._headerDone = 1
					ReportSettings.PageLayout.OutputWidth = Me._modelCount
					Me._header.TitleRuler = Me._rulers(1)
					ReportPrinter.WriteTitleBlock(Me._header)
					ReportPrinter.ApplyTabStops(Me._rulers(1), Me._header)
					ReportPrinter.ApplyFormatting(Me._header, 1, 1)

					ReportPrinter.WriteSectionTitle(Me._labels(7), 0, Me._header)

					ReportPrinter.WriteBlankLine(Me._header)

					ReportPrinter.ApplyTabStops(Me._rulers(3), Me._header)
					ReportPrinter.WriteRow("", 0, Me._labels(14), 0, Me._labels(15), 0, Me._labels(18), 0, Me._labels(19), 0, Me._header)

					ReportPrinter.ApplyTabStops(Me._rulers(4), Me._header)
					ReportPrinter.WriteRow(Me._labels(16), 0, Me._labels(17), 0, StringTable.GetString(352851), 0, StringTable.GetString(42260), 0, StringTable.GetString(352845), 0, StringTable.GetString(554423), 0, StringTable.GetString(352848), 0, Me._labels(20), 0, Me._labels(21), 0, Me._header)

					ReportPrinter.ApplyFormatting(Me._header, 0, 0)
					ReportPrinter.AddSectionEntry(144, 13, Me._sectionCount, Me._sections)

					Call ProgressReporter.DoEvents()

				End If

				' Compute Fractional contribution to variance
				ReDim Me._rowValues(9)
				Me._modelNo = Me._order(Me._modelIndex)
				Me._rowValues(1) = ValueFormatter.FormatValue(Me._models(Me._modelNo).Fraction, StringTable.GetString(892374))
				' Each model's fit is shown as a percentage of the best model's; for example, 0.45
				' against a best of 0.9 gives 50. A best fraction of 0 shows 0 so there is no
				' division by zero.
				If Me._models(Me._bestModel).Fraction > 0 Then
					Me._rowValues(2) = 100 * Me._models(Me._modelNo).Fraction / Me._models(Me._bestModel).Fraction
				Else
					Me._rowValues(2) = 0.0
				End If
				Me._rowValues(2) = ValueFormatter.FormatValue(Me._rowValues(2), StringTable.GetString(894086))
				For Me._i = 1 To Me._numVars
					If Me._varNos(Me._i) > 0 Then
						' Each used variable's power (1 to 7) picks one character from a fixed
						' string, and the character goes into row slots 3 to 7.
						Me._rowValues(Me._i + 2) = Mid(StringTable.GetString(925159), Me._models(Me._modelNo).Powers(Me._i), 1)
					End If
				Next
				Me._rowValues(8) = Me._models(Me._modelNo).TermCount

				'*******************************
				'* Put Design Name On Line     *
				If Len(Me._numNames(1, Me._models(Me._modelNo).DesignIndex)) = 0 Then
					' An empty numerator or denominator name is replaced by fixed text so the
					' design column is never left blank.
					Me._rowValues(9) = StringTable.GetString(925174)
				Else
					Me._rowValues(9) = StringTable.GetString(37189) & Me._numNames(1, Me._models(Me._modelNo).DesignIndex) & StringTable.GetString(912493)
				End If

				If Len(Me._denNames(1, Me._models(Me._modelNo).DesignIndex)) = 0 Then
					Me._rowValues(9) = Me._rowValues(9) & StringTable.GetString(28070)
				Else
					Me._rowValues(9) = Me._rowValues(9) & StringTable.GetString(37189) & Me._denNames(1, Me._models(Me._modelNo).DesignIndex) & StringTable.GetString(36888)
				End If
				'* Put Design Name On Line End *
				'*******************************

				ReportPrinter.WriteRow(Me._rowValues(1), Me._decimals, Me._rowValues(2), Me._decimals, Me._rowValues(7), 0, Me._rowValues(3), 0, Me._rowValues(4), 0, Me._rowValues(5), 0, Me._rowValues(6), 0, Me._rowValues(8), Me._decimals, Me._rowValues(9), 0, Me._header)

				Me._printedCount = Me._printedCount + 1 'increment counter
				' Printing stops after _maxModels lines even if more models were fitted.
				If Me._printedCount >= Me._maxModels Then 'enough models printed
					Exit For
				End If
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
					Me._headerDone = 0
					ReportSettings.PageLayout.PageBreakFlag = -1
				End If

			Next

			ReportPrinter.WriteBlankLine(Me._header)

			ReportPrinter.WriteCells(Me._labels(13), 0, Me._header)

			ReportPrinter.WriteCells(StringTable.GetString(925183), 0, Me._header)
			ReportPrinter.WriteBlankLine(Me._header)

			ProgressReporter.DoEvents()

			ReportPrinter.ReserveSectionSlots(Me._sectionStart, Me._sectionCount, Me._sections, Me._labels)

			Me._panel.WriteProcSettingsReport(1, Me._header)

' Normal completion and both error paths meet here so the page display is refreshed and the cursor
' restored.
L0:
			ReportPrinter.RefreshPageDisplay(True)

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub

			'********************************************************************
			'*  ERROR CONDITIONS                                                *
			'********************************************************************
L2:
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			StringSplitter.ShowFatalError()
			Resume L0

' Validation failures from any step arrive here with _errorText already set to the message shown.
Err2:
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			MsgBox(Me._errorText)
			GoTo L0

		End Sub

		Private Sub EnumerateModels()

			Me._bestModel = 1
			' The model table is capped below 16000 entries; for example, 7000 combinations with 2
			' designs gives 14000 and proceeds, while 8000 with 2 gives 16000 and stops with an
			' error.
			Me._modelTotal = Me._totalCombos * Me._designCount
			If Me._modelTotal < 16000 Then
				Me._modelCount = CInt(Me._modelTotal)
			Else
				Me._errorText = Me._labels(22)
				Exit Sub
			End If

			Me._modelNo = 0
			Me._bestModel = 1 'SET STARTING AND DEFAULT BEST INDEX TO 1
			' Starting _bestSize at 12 means a tie with model 1 replaces the best only when its
			' TermCount + 2 is below 12.
			Me._bestSize = 12

			ReDim Me._models(Me._modelCount)
			ReDim Me._powers(5)
			ReDim Me._upperPower(Me._numVars)
			ReDim Me._lowerPower(Me._numVars)

			' Unused variables keep bounds of 0 from ReDim, so their loop below runs once at power
			' 0 and the skip test ignores them.
			For Me._i = 1 To Me._numVars
				If Me._varNos(Me._i) > 0 Then 'LOAD UP THE BOUNDARY ARRAYS
					Me._upperPower(Me._i) = Me._maxPower
					Me._lowerPower(Me._i) = 1
				End If
			Next

			For Me._p5 = Me._lowerPower(5) To Me._upperPower(5)
				For Me._p4 = Me._lowerPower(4) To Me._upperPower(4)
					For Me._p3 = Me._lowerPower(3) To Me._upperPower(3)
						For Me._p2 = Me._lowerPower(2) To Me._upperPower(2)
							For Me._p1 = Me._lowerPower(1) To Me._upperPower(1)
								Me._powers(1) = Me._p1 'INITIALIZE TERM LIST
								Me._powers(2) = Me._p2
								Me._powers(3) = Me._p3
								Me._powers(4) = Me._p4
								Me._powers(5) = Me._p5

								' A combination is dropped when any used variable's chosen power
								' has a zero count; no models are created for it.
								Me._skip = 0
								For Me._v = 1 To Me._numVars
									If Me._varNos(Me._v) > 0 Then
										If Me._valueCounts(Me._v, Me._powers(Me._v)) = 0 Then
											Me._skip = 1
											Exit For
										End If
									End If
								Next

								If Me._skip = 0 Then
									' Adds _designCount models for the current _powers.
									Call Me.AddDesignModels()
									If Len(Me._errorText) > 0 Then Exit Sub
								End If
							Next
						Next
					Next
				Next
			Next

		End Sub

		Private Sub AddDesignModels()

			ProgressReporter.DoEvents()

			' Model numbers continue across power combinations, so each combination takes the next
			' _designCount slots.
			For Me._designNo = 1 To Me._designCount
				Me._modelNo += 1
				Me._maxTerms = 75
				Dim scanner As New StringScanner
				' The numerator and denominator design lists are parsed separately, each giving a
				' term count and a code table; a parse error stops the search through _errorText.
				scanner.ParseDesign(Me._maxTerms, Me._designNo, 1, Me._varNos, Me._numNames, Me._labels(23) & StringTable.GetString(50054), Me._numTermCount, Me._numCodes, Me._errorText)
				If Me._errorText > "" Then Exit Sub
				scanner = New StringScanner
				scanner.ParseDesign(Me._maxTerms, Me._designNo, 1, Me._varNos, Me._denNames, Me._labels(23) & StringTable.GetString(50054), Me._denTermCount, Me._denCodes, Me._errorText)
				If Me._errorText > "" Then Exit Sub

				Me._termCount = Me._numTermCount + Me._denTermCount
				Me._models(Me._modelNo).DesignIndex = Me._designNo
				Me._models(Me._modelNo).TermCount = Me._termCount

				' A model is fitted only when it has no more terms than rows and fewer than 75
				' terms; otherwise no Fraction is computed for it, but it still gets DesignIndex,
				' TermCount and Powers.
				If Me._termCount <= Me._numObs And Me._termCount < Me._maxTerms Then
					' Redimensioning per model clears row 0, so numerator columns stay 0 and only
					' the denominator columns set below are marked -1.
					ReDim Me._termCodes(Me._numVars - 1, Me._termCount)
					For Me._i = 1 To Me._numVars - 1
						For Me._j = 1 To Me._numTermCount
							Me._termCodes(Me._i, Me._j) = Me._numCodes(Me._i, Me._j)
						Next
					Next
					For Me._i = 1 To Me._numVars - 1
						For Me._j = 1 To Me._denTermCount
							Me._col = Me._j + Me._numTermCount
							' Denominator codes are stored negated; SolveNormalEquations and
							' Predict take absolute values for powers and use the sign only
							' through row 0.
							Me._termCodes(Me._i, Me._col) = -Me._denCodes(Me._i, Me._j)
							Me._termCodes(0, Me._col) = -1
						Next
					Next
					NoteWriter.AppendText(Me._panel.RichTextBox_Notes, Me._labels(24) & StringTable.GetString(50054) & CStr(Me._modelNo))
					Call Me.SolveNormalEquations()
					Call Me.ComputeFit()

				End If

				' Powers are copied after fitting; the fit itself reads the shared _powers array,
				' not this copy.
				ReDim Me._models(Me._modelNo).Powers(Me._numVars)
				For Me._v = 1 To Me._numVars
					Me._models(Me._modelNo).Powers(Me._v) = Me._powers(Me._v)
				Next
			Next

		End Sub

		Private Sub ComputeFit()

			Me._sse = 0
			Me._sst = 0
			ReDim Me._x(Me._numVars)
			Me._sum = 0
			Me._sumSquares = 0
			Me._validCount = 0

			' Every row is run through the fitted model; rows where a used variable's transform
			' returns the -1.7E+308 marker are left out of SSE and SST alike.
			For Me._obs = 1 To Me._numObs
				If (Me._obs Mod 20) = 0 Then ProgressReporter.DoEvents()
				Me._xMissing = 0 'Missing value code
				For Me._v = 1 To Me._numVars
					If Me._varNos(Me._v) > 0 Then
						Me._x(Me._v) = CurveFitRoutines.TransformValue(Me._powers(Me._v), Me._data(Me._v, Me._obs))
						If Me._x(Me._v) = -1.7E+308 Then
							Me._xMissing = 1
							Exit For
						End If
					End If
				Next
				If Me._xMissing = 0 Then
					'Compute Estimate
					Call Me.Predict()
					' The estimate is on the transformed response scale, so it is transformed back
					' with the response's power before the residual is taken against the raw
					' value.
					Me._predicted = CurveFitRoutines.InverseTransform(Me._powers(Me._numVars), Me._estimate)
					If Me._predicted <> -1.7E+308 Then
						Me._validCount += 1
						Me._sum += Me._data(Me._numVars, Me._obs)
						Me._sumSquares += Me._data(Me._numVars, Me._obs) * Me._data(Me._numVars, Me._obs)
						Me._residual = Me._data(Me._numVars, Me._obs) - Me._predicted
						Me._sse += Me._residual * Me._residual
					End If
				End If
			Next

			'COMPUTE SST
			If Me._validCount > 0 Then
				' Uses the shortcut sum of squares minus squared sum over n; for responses 1, 2, 3
				' that is 14 - 36/3 = 2.
				Me._sst = Me._sumSquares - Me._sum / Me._validCount * Me._sum
			End If

			' Clamping SSE to SST keeps the fraction from going below 0.
			If Me._sse > Me._sst Then Me._sse = Me._sst
			If Me._sst > 0 Then
				' When SST is 0, Fraction is left as it was and this model cannot beat a better
				' fit.
				Me._models(Me._modelNo).Fraction = 1 - Me._sse / Me._sst
			End If

			'FIND MODEL WITH MAXIMUM FRACTIONAL CONTRIBUTION VARIANCE
			If Me._models(Me._modelNo).Fraction > Me._models(Me._bestModel).Fraction Then
				Me._bestModel = Me._modelNo
				Me._bestSize = Me._models(Me._modelNo).TermCount + 2
			ElseIf Me._models(Me._modelNo).Fraction = Me._models(Me._bestModel).Fraction Then
				Me._candidateSize = Me._models(Me._modelNo).TermCount + 2
				If Me._candidateSize < Me._bestSize Then
					Me._bestModel = Me._modelNo
					Me._bestSize = Me._candidateSize
				End If
			End If
		End Sub

		Private Sub SolveNormalEquations()

			'********************************************************************
			'* Solve the Normal Equation B'*B bhat = B'*Y                       *
			'********************************************************************
			Me._coefCount = Me._termCount + 1

			If Me._termCount > Me._numObs Then Exit Sub 'TOO MANY VARIABLES IN MODEL FOR DATA

			' Packed triangle size n(n+1)/2; for example 4 coefficients need 6 + 4 = 10 entries.
			Me._packedSize = CInt(Me._coefCount * (Me._coefCount - 1) / 2 + Me._coefCount)
			ReDim Me._crossProducts(Me._packedSize)
			ReDim Me._means(Me._coefCount)
			ReDim Me._x(Me._numVars)
			Me._validRows = 0
			Me._rowCountD = 0
			ReDim Me._row(Me._coefCount)

			For Me._obs = 1 To Me._numObs
				If (Me._obs Mod 50) = 0 Then ProgressReporter.DoEvents()

				Me._xMissing = 0
				For Me._v = 1 To Me._numVars
					If Me._varNos(Me._v) > 0 Then
						Me._x(Me._v) = CurveFitRoutines.TransformValue(Me._powers(Me._v), Me._data(Me._v, Me._obs))
						If Me._x(Me._v) = -1.7E+308 Then Me._xMissing = 1
					End If
				Next

				' Each regressor is the product of the transformed X values raised to the term's
				' powers; a power of 0 leaves that X out.
				For Me._i = 1 To Me._termCount
					Me._row(Me._i) = 1
					For Me._xVar = 1 To Me._numVars - 1
						Me._power = Math.Abs(Me._termCodes(Me._xVar, Me._i))
						If Me._power = 1 Then
							Me._row(Me._i) = Me._row(Me._i) * Me._x(Me._xVar)
						ElseIf Me._power <> 0 Then
							Me._row(Me._i) = Me._row(Me._i) * Me._x(Me._xVar) ^ Me._power
						End If
					Next
					' Rearranging Y = N / (1 + D) gives Y = N - Y·D, so each denominator term is
					' regressed as the transformed response times that term, and its coefficient
					' comes out negated.
					If Me._termCodes(0, Me._i) <> 0 Then
						Me._row(Me._i) = Me._row(Me._i) * Me._x(Me._numVars)
					End If
				Next
				Me._row(Me._coefCount) = Me._x(Me._numVars)

				' Every transformed variable is tested for the -1.7E+308 marker. Rows that fail
				' add nothing to the means or cross products.
				If Me._xMissing = 0 And Me._row(Me._coefCount) <> -1.7E+308 Then
					Me._validRows = Me._validRows + 1
					Me._rowCountD += 1
					' Running update of means and centered cross products: with values 1 and then
					' 3, the mean becomes 1, then delta is (3 - 1)/2 = 1, the cross product gains
					' 1 × (3 - 1) = 2, which equals the sum of squared deviations about 2, and the
					' mean becomes 2.
					For Me._i = 1 To Me._coefCount
						Me._value = Me._row(Me._i)
						If Me._validRows > 1 Then
							Me._delta = (Me._value - Me._means(Me._i)) / Me._rowCountD
							Me._weightedDelta = (Me._rowCountD - 1) * Me._delta
							For Me._m = Me._i To Me._coefCount
								Me._packedIndex = CurveFitRoutines.PackedIndex(Me._m, Me._i)
								' means(m) for m > i has not been updated for this row yet, and
								' means(i) is updated only after this loop, so both factors use
								' the previous means as the update needs.
								Me._crossProducts(Me._packedIndex) = Me._crossProducts(Me._packedIndex) + Me._weightedDelta * (Me._row(Me._m) - Me._means(Me._m))
							Next
						Else
							Me._delta = (Me._value - Me._means(Me._i)) / Me._rowCountD
						End If
						Me._means(Me._i) = Me._means(Me._i) + Me._delta
					Next
				End If
			Next

			ReDim Me._coef(Me._coefCount)
			ReDim Me._work(Me._packedSize)
			ReDim Me._coefErrors(Me._coefCount)
			Me._packedLast = CurveFitRoutines.PackedIndex(Me._coefCount, Me._coefCount)

			For Me._i = 1 To Me._coefCount
				' If any variance is below the threshold, the method returns with _coef left as
				' the zero array just allocated, so ComputeFit scores the model with all-zero
				' coefficients.
				If Me._crossProducts(CurveFitRoutines.PackedIndex(Me._i, Me._i)) < Me._plotParams.Azero Then
					Exit Sub
				End If
			Next

			For Me._i = 0 To Me._packedLast
				Me._work(Me._i) = Me._crossProducts(Me._i)
			Next
			Me._packedLastCheck = CurveFitRoutines.PackedIndex(Me._coefCount, Me._coefCount)

			' At least one more valid row than terms is required before solving.
			If Me._validRows < Me._termCount + 1 Then Exit Sub

			' Elimination runs column by column over the packed triangle: each earlier column k
			' removes its share from column j using the factor work(j,k)/work(k,k); a pivot at or
			' below the threshold is zeroed and contributes nothing.
			For Me._j = 2 To Me._coefCount
				Me._col = Me._j - 1
				For Me._k = 1 To Me._col
					Me._diagK = CurveFitRoutines.PackedIndex(Me._k, Me._k)
					If Me._work(Me._diagK) <= Me._plotParams.Azero Then
						Me._work(Me._diagK) = 0
						Me._factor = 0
					Else
						Me._offIndex = CurveFitRoutines.PackedIndex(Me._j, Me._k)
						Me._factor = Me._work(Me._offIndex) / Me._work(Me._diagK)
					End If
					For Me._i = Me._j To Me._coefCount
						Me._packedIndex = CurveFitRoutines.PackedIndex(Me._i, Me._j)
						Me._pivotIndex = CurveFitRoutines.PackedIndex(Me._i, Me._k)
						Me._work(Me._packedIndex) = Me._work(Me._packedIndex) - Me._work(Me._pivotIndex) * Me._factor
					Next
				Next
			Next

			' Back substitution from the last term upward: the response row of the reduced
			' triangle supplies the right-hand side, and already solved later coefficients are
			' subtracted. A zeroed pivot gives a coefficient of 0, which drops that term.
			For Me._i = Me._termCount To 1 Step -1
				Me._diagIndex = CurveFitRoutines.PackedIndex(Me._i, Me._i)
				Me._coef(Me._i) = 0
				If Me._work(Me._diagIndex) <= Me._plotParams.Azero Then
					Me._work(Me._diagIndex) = 0
				Else
					Me._coef(Me._i) = Me._work(CurveFitRoutines.PackedIndex(Me._coefCount, Me._i)) / Me._work(Me._diagIndex)
					If Me._i <> Me._termCount Then
						Me._startIndex = Me._i + 1
						For Me._j = Me._startIndex To Me._termCount
							Me._coef(Me._i) = Me._coef(Me._i) - Me._coef(Me._j) * Me._work(CurveFitRoutines.PackedIndex(Me._j, Me._i)) / Me._work(Me._diagIndex)
						Next
					End If
				End If
			Next

			' Because the fit used centered data, the intercept is the response mean minus each
			' term mean times its coefficient; coefficients and the intercept below the threshold
			' are set to 0 first.
			Me._coef(0) = Me._means(Me._coefCount)
			For Me._i = 1 To Me._termCount
				If Math.Abs(Me._coef(Me._i)) < Me._plotParams.Azero Then
					Me._coef(Me._i) = 0
				End If
				Me._coef(0) = Me._coef(0) - Me._means(Me._i) * Me._coef(Me._i)
			Next
			If Math.Abs(Me._coef(0)) < Me._plotParams.Azero Then
				Me._coef(0) = 0
			End If

			' The packed work arrays are released after each model because a new one is allocated
			' for every model.
			ReDim Me._crossProducts(0)
			ReDim Me._means(0)
			ReDim Me._work(0)

			' Shifting by one puts the intercept in coef(1) and term i in coef(i + 1), which is
			' the layout Predict reads; denominator coefficients are negated back to the sign they
			' have in 1 + D.
			For Me._i = Me._coefCount To 1 Step -1
				Me._coef(Me._i) = Me._coef(Me._i - 1)
				If Me._termCodes(0, Me._i - 1) <> 0 Then
					Me._coef(Me._i) = -Me._coef(Me._i)
				End If
			Next

		End Sub

		Private Sub ReadData()

			' Sized for the original _numObs; accepted rows are packed from row 1, so rejected
			' rows leave no gaps.
			ReDim Me._data(Me._numVars, Me._numObs)
			ReDim Me._maxValues(Me._numVars) 'THE LARGEST VALUES
			ReDim Me._minValues(Me._numVars) 'THE SMALLEST VALUES

			For Me._i = 1 To Me._numVars
				Me._maxValues(Me._i) = -1.7E+308
				Me._minValues(Me._i) = 1.7E+308
			Next

			Me._rowCount = 0
			For Me._obs = 1 To Me._numObs
				If (Me._obs Mod 100) = 0 Then ProgressReporter.DoEvents()
				' A row is kept only when the filter allows it and CellWriter reports no missing
				' value among the used variables.
				If FilterEngine.IsRowAllowed(Me._obs) Then
					Call CellWriter.ReadRecord(Me._obs, Me._varCount, Me._varInfo, Me._rawValues, Me._missing)
					If Me._missing = 0 Then
						Me._rowCount += 1
						For Me._i = 1 To Me._numVars
							If Me._varNos(Me._i) > 0 Then
								Me._data(Me._i, Me._rowCount) = Me._rawValues(Me._varNos(Me._i))

								If Me._data(Me._i, Me._rowCount) < Me._minValues(Me._i) Then Me._minValues(Me._i) = Me._data(Me._i, Me._rowCount)
								If Me._data(Me._i, Me._rowCount) > Me._maxValues(Me._i) Then Me._maxValues(Me._i) = Me._data(Me._i, Me._rowCount)
							End If
						Next
					End If
				End If
			Next
			ProgressReporter.DoEvents()

			'ANALYSIS TO TERMINATE IF A SELECTED VARIABLE IS CONSTANT
			For Me._i = 1 To Me._numVars
				If Me._varNos(Me._i) > 0 Then
					' A used variable with no variation stops the analysis; the message names it
					' by Chr(84 + slot), so slot 5 gives "Y". A variable with no accepted rows
					' keeps its sentinel min and max, which differ, and is caught by the row-count
					' test instead.
					If Me._maxValues(Me._i) = Me._minValues(Me._i) Then 'NO VARIATION FOR ONE OF SELECTED VARS?
						Me._errorText = Me._labels(10) & StringTable.GetString(50054) & Chr(84 + Me._i) & Me._labels(11)
						Exit Sub
					End If
				End If
			Next

			' Fewer than three accepted rows is an error.
			If Me._rowCount < 3 Then
				Me._errorText = Me._labels(9)
				Exit Sub
			End If

			If Me._rowCount < Me._numObs Then
				ReDim Preserve Me._data(Me._numVars, Me._numObs)
				' From here on _numObs counts only packed rows, so the fitting loops never read
				' unfilled rows.
				Me._numObs = Me._rowCount
			End If

		End Sub

		Private Sub GetDesignNames()

			Me._nameMax = 100
			Me._nameCount = 0

			'Initialize arrays
			ReDim Me._numNames(1, Me._nameMax) 'Numerator Variable Names
			ReDim Me._denNames(1, Me._nameMax) 'Denominator Variable Names

			' Cells 42 to 59 each hold a design code, and the range of the cell number sets the
			' term type: 42–46 single X variables, 47–51 type 5, 52–56 type 4, 57–58 pairs, 59
			' triples.
			For Me._i = 42 To 59
				Me._designCode = CInt(Me._cells(Me._i).Values(0))
				If Me._designCode > 0 Then
					Select Case Me._i
						Case 42 To 46
							Me._termType = 1
							Me._termNumber = Me._i - 41
							Me._var2 = 0
							Me._var3 = 0
							Me._var4 = 0

							' One call per used X variable among slots 1 to 4.
							For Me._var1 = 1 To Me._numIndep
								If Me._varNos(Me._var1) > 0 Then Me.AddTerms()
							Next
						Case 57 To 58
							Me._termType = 2
							Me._termNumber = Me._i - 56
							Me._var3 = 0
							Me._var4 = 0
							' One call per unordered pair of used X variables, such as (1,2) and
							' (1,3).
							For Me._var1 = 1 To Me._numIndep - 1
								If Me._varNos(Me._var1) > 0 Then 'an X variable
									For Me._var2 = Me._var1 + 1 To Me._numIndep
										If Me._varNos(Me._var2) > 0 Then
											Call Me.AddTerms()
										End If
									Next
								End If
							Next
						Case 59
							Me._termType = 3
							Me._termNumber = 1
							Me._var4 = 0

							' One call per triple of used X variables; with four X slots, the
							' first variable is slot 1 or 2.
							For Me._var1 = 1 To Me._numIndep - 2
								If Me._varNos(Me._var1) > 0 Then
									For Me._var2 = Me._var1 + 1 To Me._numIndep - 1
										If Me._varNos(Me._var2) > 0 Then
											For Me._var3 = Me._var2 + 1 To Me._numIndep
												If Me._varNos(Me._var3) > 0 Then
													Call Me.AddTerms()
												End If
											Next
										End If
									Next
								End If
							Next
						' Types 4 and 5 call AddTerms once, with _var1 to _var4 as they stand.
						Case 52 To 56
							Me._termType = 4
							Me._termNumber = Me._i - 51
							Call Me.AddTerms()
						Case 47 To 51
							Me._termType = 5
							Me._termNumber = Me._i - 46
							Call Me.AddTerms()
					End Select
				End If
			Next

			'Shorten lists to appropriate length
			ReDim Preserve Me._numNames(1, Me._nameCount + 10)
			ReDim Preserve Me._denNames(1, Me._nameCount + 10)

			'*********************************************************************
			'*  Get Variable Names for Numerator and Denominator Designs         *
			'*********************************************************************
			For Me._i = 1 To 10

				Me._numName = Me._cells(Me._i * 2 + 65).Values(0)
				Me._denName = Me._cells(Me._i * 2 + 66).Values(0)

				' A pair is kept when either side is non-empty; names are appended at _nameCount +
				' 1 onward, continuing from whatever value the earlier AddTermName calls left.
				If Len(Me._numName) > 0 Or Len(Me._denName) > 0 Then
					Me._nameCount += 1
					Me._numNames(1, Me._nameCount) = Me._numName
					Me._denNames(1, Me._nameCount) = Me._denName
				End If
			Next

			Me._designCount = Me._nameCount

			' With no names at all there are no designs and EnumerateModels would create no
			' models, so this is an error.
			If Me._nameCount = 0 Then 'No Variable Names found for either X1 to X10 or x1Den to x10Den.
				Me._errorText = Me._labels(25)
				Exit Sub
			End If

			'Redim arrays of Design variable Names
			ReDim Preserve Me._numNames(1, Me._designCount)
			ReDim Preserve Me._denNames(1, Me._designCount)

		End Sub

		Private Sub Predict()

			'********************************************************************
			'*  Now compute the Estimate for the current row                    *
			'********************************************************************
			Me._numerator = Me._coef(1)
			Me._denominator = 1.0#
			For Me._coefIndex = 2 To Me._coefCount
				Me._termValue = 1.0#
				Me._termCol = Me._coefIndex - 1
				For Me._xVar = 1 To Me._numVars - 1
					Me._power = Math.Abs(Me._termCodes(Me._xVar, Me._termCol))
					' A power of 1 multiplies once, and powers 2 to _numVars raise the transformed
					' value to that power.
					Select Case Me._power
						Case 1
							Me._termValue *= Me._x(Me._xVar)
						Case 2 To Me._numVars
							Me._termValue *= Me._x(Me._xVar) ^ Me._power
					End Select
				Next

				' A negative row 0 code sends the term's product to the denominator; a code of 0
				' sends it to the numerator.
				If Me._termCodes(0, Me._termCol) >= 0 Then
					Me._numerator += Me._termValue * Me._coef(Me._coefIndex)
				Else
					Me._denominator += Me._termValue * Me._coef(Me._coefIndex)
				End If
			Next

			' A zero denominator gives the -1.7E+308 marker as the estimate instead of a division.
			If Math.Abs(Me._denominator) > 0 Then
				Me._estimate = Me._numerator / Me._denominator
			Else
				Me._estimate = -1.7E+308
			End If
		End Sub

		Private Sub SetupRulers()

			' Rulers 1, 3 and 4 are applied in Build for the title, the first heading row, and the
			' second heading and data rows. Each leading count equals the number of tab positions
			' that follow it.
			ReportPrinter.SetRulerSixTabStops(Me._rulers(1), _
			   2, 0.5, 1.75, Nothing, Nothing, Nothing, Nothing, Nothing, _
			   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			ReportPrinter.SetRulerSixTabStops(Me._rulers(3), _
			   7, 0.5, 1.5, 2.25, 3.5, 4, 5, 6, _
			   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			ReportPrinter.SetRulerEightTabStops(Me._rulers(2), _
			   9, 0.5, 1.5, 2.25, 2.5, 2.75, 3, 3.25, 3.5, 4, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			ReportPrinter.SetRulerEightTabStops(Me._rulers(4), _
			   9, 0.5, 1.95, 2.25, 2.5, 2.75, 3, 3.25, 3.5, 4, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		End Sub

		Private Sub AddTerms()

			' The design code sets which lists get entries: 1 numerator only, 2 denominator only,
			' 3 one of each, and 4 to 6 one, two or three numerator-side calls, each followed by a
			' denominator call whose third argument is 0.
			Select Case Me._designCode
				Case 1
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
				Case 2
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
				Case 3
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
				Case 4
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 0, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
				Case 5
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 0, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
				Case 6
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
					Me.AddTermName(Me._termType, Me._nameCount, 1, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._numNames)
					Me.AddTermName(Me._termType, Me._nameCount, 0, Me._termNumber, Me._var1, Me._var2, Me._var3, Me._var4, Me._denNames)
			End Select

		End Sub

	End Class
End Namespace
