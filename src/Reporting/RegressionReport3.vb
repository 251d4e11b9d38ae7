' Runs one regression report from stored settings. LoadLayout reads options from fixed slots of
' the cell records and parses three column lists. It merges those lists into one permutation of
' sheet columns, rejects duplicate columns, and then calls the computing and writing steps in a
' fixed order. The steps pass data through the private fields rather than through parameters, so
' each step depends on what the earlier ones left behind. Any runtime error goes to a handler that
' restores the cursor, shows a fatal message and resumes at the shared exit.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport3
#Region "Local Variables"
	'. .......................................  Local Variables  .......................................

	Private _lineCount As Integer
	Private _rowText As String
	Private _runningTotal As Double
	Private _rowOffset As Integer
	Private _sectionLabel As String
	Private _printedPages As Integer
	Private _copyColumn, _iterationPass, _innerRow As Integer
	Private _innerSumB, _innerSumA As Double
	Private _innerCol As Integer
	Private _pivotStart, _pivotEnd As Integer
	Private _scaleB, _scaleA As Double
	Private _refineFlag, _currentOrder As Integer
	Private _trialValue As Double
	Private _bestIndex As Integer
	Private _ratio As Double
	Private _minRatio As Double
	Private _determinant As Double
	Private _sizeN, _retryCount As Integer
	Private _previousValue As Double
	Private _errorCode, _loopK As Integer
	Private _checkValue As Double
	Private _statusCode As Integer
	Private _sampleIndex, _validCount As Integer
	Private _rowCounter As Integer
	Private _labelPrefix, _labelSuffix As String
	Private _lineValue As Double
	Private _rowIndex, _columnCount As Integer
	Private _headerRows, _detailRows As Integer
	Private _scaleFactor As Double
	Private _stateFlag As Integer
	Private _valueWidth As Integer
	Private _lastSample, _firstSample As Integer
	Private _spareIndex As Integer
	Private _colIndex As Integer

	Private _textBuffer As String
	Private _rowCursor As Integer
	Private _sampleCount As Integer
	Private _variableCount As Integer
	Private _groupCount As Integer
	Private _order As Integer
	Private _predictorCount As Integer
	Private _termCount As Integer
	Private _varCount As Integer
	Private _blockSize As Integer
	Private _maxIterations As Integer
	Private _textFormat As ReportTypes.HeType
	Private _sectionTypes(1) As ReportTypes.SectionListType
	Private _plotInput As ReportTypes.ScatPlotInType
	Private _plotTypes As ScatterPlots.ScatterPlotType()
	Private _valueCell As DataTypes.ValueType
	Private _valueCells() As DataTypes.ValueType
	Private _matPrint As MatrixPrinter.MatPrintType
	Private _cachedObject As Object
	Private _pendingValue As DataTypes.ValueType
	Private _pendingType As ReportTypes.AxisSettingsType
	Private _groupIndexes() As Integer
	Private _variableIndexes() As Integer
	Private _rulers(10) As ReportTypes.RulerType
	Private _messages() As String
	Private _cellValues() As Object
	Private _dataObjects() As Object
	Private _dataValues() As Double
	Private _orderIndexes() As Integer
	Private _rowLabels() As String
	Private _sampleIndexes() As Integer
	Private _coefficients() As Double
	Private _sampleValues() As Object
	Private _fieldNames() As String
	Private _columnTitles() As String
	Private _plotMaker As ReportTypes.ScatPlotMakeType
	Private _predictorNames() As String
	Private _leftIndexes() As Integer
	Private _rightIndexes() As Integer
	Private _responseIndexes(1) As Integer
	Private _outputSections() As ReportTypes.CellRecord
	Private _panel As FENBEFEN.PanelFrm
	Private _permutation() As Integer
	Private _columnHeaders() As String
	Private _variableNames() As String
	Private _sourceObject As Object
	Private _outputLabels() As String
	Private _xtx(,) As Double
	Private _xty(,) As Double
	Private _yty(,) As Double
	Private _xRow() As Double
	Private _yRow() As Double
	Private _sumOfX() As Double
	Private _sumOfY() As Double
	Private _sumOfZ() As Double
	Private _zCross(,) As Double
	Private _zVector() As Double
	Private _xyCross(,) As Double
	Private _covariance(,) As Double
	Private _scatterMatrix(,) As Double
	Private _pivotOrder() As Integer
	Private _decompL(,) As Double
	Private _decompR(,) As Double
	Private _transposeX(,) As Double
	Private _productA(,) As Double
	Private _transposeY(,) As Double
	Private _productB(,) As Double
	Private _productC(,) As Double
	Private _productD(,) As Double
	Private _productE(,) As Double
	Private _productF(,) As Double
	Private _orderMatrix(,) As Integer
	Private _rowBuffer() As Double
	Private _reportFlag As Integer
	Private _unusedTally As Integer

#End Region ' Local Variables


	''' <summary>
	''' The caller's cell records and panel are kept in fields so that the later steps can reach
	''' them. Slot 0 of the arrays filled here is unused, and the loops run from 1.
	''' </summary>
	Friend Sub LoadLayout(ByRef procedureId As Integer, ByRef cellRecords() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

		_outputSections = cellRecords
		_panel = panel

		ReportPrinter.InitializeRuler(_textFormat.TitleRuler)

		ReDim _leftIndexes(1), _predictorNames(1)

		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
		' The ruler counter is reset before any section of this report is written.
		ReportSettings.RulerCounter = 0


		' From here on, any runtime error jumps to L1, including the one raised on purpose below.
		On Error GoTo L1
		ValueTools.LoadMessages(procedureId, _messages)
		ReDim _variableIndexes(1), _groupIndexes(1)

		' Fixed slots of the cell records hold the switches. Slot 7 decides the scatter plot, and
		' slots 32 and 33 decide the two coefficient tables written near the end.
		_leftIndexes(1) = _outputSections(7).ParagraphValues(0)
		_maxIterations = _outputSections(32).ParagraphValues(0)
		_blockSize = CInt(_outputSections(33).ParagraphValues(0))

		' Each parse fills a count and a 1-based index array. The three counts later size the
		' permutation.
		SpecParser.ParseIndexList(1, _outputSections(1).ParagraphValues(0), _
		   ReportSettings.SheetColumnCount, _varCount, _responseIndexes, _
		   False, "")

		SpecParser.ParseIndexList(0, _outputSections(2).ParagraphValues(0), _
				ReportSettings.SheetColumnCount, _termCount, _variableIndexes, _
			   False, "")

		SpecParser.ParseIndexList(0, _outputSections(3).ParagraphValues(0), _
			   ReportSettings.SheetColumnCount, _predictorCount, _groupIndexes, _
			   False, "")

		' If neither list after the first yields a column, error 32766 goes to the handler, which
		' shows the fatal message and leaves through L0.
		If _termCount + _predictorCount = 0 Then
			Error 32766
		End If

		_order = CInt(MathHelper.ReadDouble(_outputSections(4).ParagraphValues(0)))

		_groupCount = CInt(_outputSections(5).ParagraphValues(0))

		' The order is capped at the term count. For example, an order of 5 with 3 terms becomes
		' 3.
		If _order > _termCount Then
			_order = _termCount
		End If

		' The permutation lists the first parse's columns first, then the second's, then the
		' third's. _sampleCount ends as the highest column number. For columns 2, 7 and 4 it
		' becomes 7, which sizes _variableNames so it can be indexed by column number.
		ReDim _permutation(_varCount + _termCount + _predictorCount)
		_variableCount = 0
		_sampleCount = 0
		For _rowCursor = 1 To _varCount
			_variableCount += 1
			_permutation(_variableCount) = _responseIndexes(_rowCursor)
			If _permutation(_variableCount) > _sampleCount Then
				_sampleCount = _permutation(_variableCount)
			End If
		Next
		For _rowCursor = 1 To _termCount
			_variableCount += 1
			_permutation(_variableCount) = _variableIndexes(_rowCursor)
			If _permutation(_variableCount) > _sampleCount Then
				_sampleCount = _permutation(_variableCount)
			End If
		Next
		For _rowCursor = 1 To _predictorCount
			_variableCount += 1
			_permutation(_variableCount) = _groupIndexes(_rowCursor)
			If _permutation(_variableCount) > _sampleCount Then
				_sampleCount = _permutation(_variableCount)
			End If
		Next

		ReDim _columnHeaders(_variableCount)
		ReDim _fieldNames(_variableCount)
		ReDim _variableNames(_sampleCount)
		ProgressReporter.DoEvents()
		ReDim _valueCells(_variableCount)
		For _rowCursor = 1 To _variableCount
			' Two names are read for each column, and the second uses _groupCount as the first
			' argument. That second name is also stored under the column number for lookups by
			' column.
			_columnHeaders(_rowCursor) = Trim(CellWriter.GetVariableName(0, 0, 0, _permutation(_rowCursor)))
			_fieldNames(_rowCursor) = Trim(CellWriter.GetVariableName(_groupCount, 0, 0, _permutation(_rowCursor)))
			_valueCells(_rowCursor).VarNo = _permutation(_rowCursor)
			_variableNames(_permutation(_rowCursor)) = _fieldNames(_rowCursor)
		Next

		_textBuffer = ""
		' The names from the first list are joined with string 37148 between them, with no
		' separator after the last one.
		For _rowCursor = 1 To _varCount
			_textBuffer &= _variableNames(_responseIndexes(_rowCursor))
			If _rowCursor < _varCount Then
				_textBuffer &= StringTable.GetString(37148)
			End If
		Next

		' Every pair of positions is compared, so a column named twice in any of the lists is
		' caught. The first clash shows messages 5 and 11 around that field name and returns at
		' once, before any computing or output and without passing through L0.
		For _rowCursor = 1 To _variableCount
			For _colIndex = 1 To _variableCount
				If _colIndex <> _rowCursor Then
					If _permutation(_rowCursor) = _permutation(_colIndex) Then
						MsgBox(_messages(5) & _fieldNames(_rowCursor) & _messages(11), MsgBoxStyle.OkOnly)
						Exit Sub
					End If
				End If
			Next
		Next

		' The sample range starts at 1 and ends at the count returned by CellWriter.
		_spareIndex = CellWriter.GetCount()
		_firstSample = 1
		_lastSample = _spareIndex
		_valueWidth = CInt(_outputSections(6).ParagraphValues(0))
		' A setting of 1 maps to 0, and any other value maps to 2.
		If _valueWidth = 1 Then
			_valueWidth = 0
		Else
			_valueWidth = 2
		End If

		ReportPrinter.ResetDocument(_textFormat)
		InitializeRulers()
		RunRegression()
		ProgressReporter.DoEvents()

		' If _stateFlag is still 0 after RunRegression, message 26 is shown and every later step
		' is skipped.
		If _stateFlag = 0 Then
			MsgBox(_messages(26), MsgBoxStyle.OkOnly)
			GoTo L0
		End If

		' The projection and factorization steps run only when the third list has columns.
		' Otherwise the scale factor is fixed at 1.
		If _predictorCount > 0 Then
			ComputeProjectionMatrices()
			ProgressReporter.DoEvents()
			Factorize()
			ProgressReporter.DoEvents()
		Else
			_scaleFactor = 1
		End If

		ComputeNormalEquations()
		ProgressReporter.DoEvents()
		SolveLeastSquares()
		ProgressReporter.DoEvents()

		' The detail row count is reset before the optional plot. The picture section below is
		' written only if this count ends above zero.
		_detailRows = 0
		If _leftIndexes(1) = 1 Then
			BuildScatterPlot(14, 15, 5)
		End If
		ProgressReporter.DoEvents()

		InitializeHeading()
		ProgressReporter.DoEvents()
		WriteResidualReport()
		ProgressReporter.DoEvents()

		If _maxIterations <> 0 Then
			WriteCoefficientTableSimple()
		End If
		If _blockSize <> 0 Then
			WriteCoefficientTable()
		End If

		If _detailRows > 0 Then
			ReportPrinter.WriteBlankLine(_textFormat)
			_textFormat.FirstSectionTitle = 1
			ReportPrinter.WritePictureSection(_detailRows, _messages(30), 30, 31, 9, _predictorNames, _columnCount, _messages, _rulers, _sectionTypes, _textFormat)
		End If
		ProgressReporter.DoEvents()

		ReportPrinter.ReserveSectionSlots(0, _columnCount, _sectionTypes, _messages)
		_panel.WriteProcSettingsReport(1, _textFormat)


' Shared exit for the normal end, the stop after RunRegression, and the Resume from the error
' handler. It refreshes the page display and restores the cursor.
L0:
		ReportPrinter.RefreshPageDisplay(True)
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

		Exit Sub

' The cursor is restored before the fatal message appears. Resume L0 clears the error state and
' then finishes through the shared exit.
L1:
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

		StringSplitter.ShowFatalError()
		Resume L0

	End Sub

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 10)
    End Sub

End Class
End Namespace
