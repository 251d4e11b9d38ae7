' Sets up and prints one report page showing a square matrix, computes group averages, and resets
' page state. BuildPage fills the shared matrix print settings from the statistics result before
' handing them to the matrix printer; InitializePage resets the page counter and titles.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20
	
	
	Private Sub BuildPage()
		Call PrintMat()
		_matrixPrintMode.Page = _reportSection.Ptt
		_matrixPrintMode.SectionTitle = StringTable.GetString(805819)
		_matrixPrintMode.Dbl = _defaultAlign
		_matrixPrintMode.NumHeaders = 1
		_matrixPrintMode.BoldHeaders = 0
		_matrixPrintMode.UnderlineHeaders = 0
		_matrixPrintMode.NumColumns = _statsResult.DimCount
		_matrixPrintMode.MaxRows = ReportSettings.PageLayout.PageLimit
		_matrixPrintMode.MaxColumns = 5
		If _showFactorNames = 1 Then
			_matrixPrintMode.CornerText1 = ColumnWriter.FormatFactor(_factorTypes(_resultCode), _factorIndex, 0)
		Else
			_matrixPrintMode.CornerText1 = StringTable.GetString(340341)
		End If
		_matrixPrintMode.Footer1 = StringTable.GetString(894434) & Format(_statsResult.vDfe, StringTable.GetString(894553))
		_matrixPrintMode.Footer2 = StringTable.GetString(894584) & Format(_statsResult.vDfU, StringTable.GetString(894553))
		_matrixPrintMode.LabelRuler = _rulers(15)
		_matrixPrintMode.DataRuler = _rulers(16)
		' The output width is 8 plus one per column; for example, 4 dimensions gives 12.
		ReportSettings.PageLayout.OutputWidth = 8 + _matrixPrintMode.NumColumns
		' Only the first MaxColumns (5) column formats are set, all to the same number format.
		For i As Integer = 1 To _matrixPrintMode.MaxColumns
			_matrixPrintMode.ColFormat(i) = _numberFormats.TS
		Next i
		_matrixPrintMode.MatFormat = 1
		' Rows equal columns, so the matrix prints square, and the same titles label the rows and
		' the columns.
		_matrixPrintMode.NumRows = _matrixPrintMode.NumColumns
		Call MatrixPrinter.PrintMatrix(0, _matrixPrintMode, _distanceMatrix, _columnTitles, _columnTitles, _columnTitles, _reportSection)
		ReportPrinter.WriteBlankLine(_reportSection)
	End Sub
	
	
	Private Sub ComputeAverages()
		_data.Caption = StringTable.GetString(180486)
		Call TableBuilder.ComputeCombinations(_data, _factorLevels, _tableCells, _categoryNames, _frequencies, _sectionFlags, _groupLengths, _sampleSizes, _groupCounts)
		
		' An empty list sets the average to 0 instead of dividing by zero.
		If _data.ListCount > 0 Then
			_previousValue = _sumOfSquares(0) / _data.ListCount
		Else
			_previousValue = 0
		End If
		
		_accumulator = _totalsByGroup(0) / (_data.VarCount - 1)
	End Sub
	
	
	Private Sub InitializePage()
		_cellIndex = 1
		ReportSettings.PageLayout.CurrentPage = 0
		_reportSection.Ptt.Title = StringTable.GetString(894709)
		_reportSection.Ptt.Line1a = StringTable.GetString(799398)
		ReportSettings.PageLayout.PageBreakFlag = 0
	End Sub
End Class
End Namespace
