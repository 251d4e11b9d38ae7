' Writes two parts of a chart report for the current Row: a grid of limits, mean or deviation, and
' center or scale values, then a table of the subgroups flagged as exceptions. Both methods send
' every write through ReportPrinter with the shared _heType object. Before each group of cells
' they set tab stops with a ruler from _rulers and then set formatting. They also register
' sections in _sections through _sectionCount. WriteExceptionRows keeps a running count in
' _exceptionCount, which decides when column headers are written again.
Namespace Reporting
	Partial Friend NotInheritable Class ChartLimitCalculator

		''' <summary>
		''' Results go into fields rather than a return value: _selectedName, _lowerLimit and
		''' _maxScale, plus the printed grid.
		''' </summary>
		Private Sub BuildReportLayout()
			' A RangeChart of 0 takes the range-based bounds for Row, and any other value takes
			' the SD-based bounds.
			If Parameters.RangeChart = 0 Then
				_selectedName = StringTable.GetString(373436)
				_lowerLimit = Parameters.rbarLow(Row)
				_maxScale = Parameters.rbarUp(Row)
			Else
				_selectedName = StringTable.GetString(352839)
				_lowerLimit = Parameters.sbarLow(Row)
				_maxScale = Parameters.sbarUp(Row)
			End If
			' A negative lower bound is clamped, so -0.4 becomes 0.0, while a positive one such as
			' 1.2 is kept.
			If _lowerLimit < 0.0# Then _lowerLimit = 0.0#

			'********** Chart Grid **********************************************************
			ReportSettings.PageLayout.OutputWidth = 25
			NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(20))
			_heType.TitleRuler = _rulers(6)
			ReportPrinter.WriteTitleBlock(_heType)
			ReportPrinter.ApplyTabStops(_rulers(1), _heType)
			ProgressReporter.DoEvents()
			' Throughout both methods, formatting is set to (1, 1) before heading cells and back
			' to (0, 0) before value cells.
			ReportPrinter.ApplyFormatting(_heType, 1, 1)
			_heType.FirstSectionTitle = 1
			' Both text arguments get the same string, built from the same lookup plus the row
			' label.
			ReportPrinter.WriteSection(StringTable.GetString(1068349) & _rowLabel, StringTable.GetString(1068349) & _rowLabel, 0, _heType)
			' Each section entry takes a pair of numbers along with the shared counter and list,
			' here 124 and 20.
			ReportPrinter.AddSectionEntry(124, 20, _sectionCount, _sections)
			ReportPrinter.ApplyTabStops(_rulers(2), _heType)
			ReportPrinter.ApplyFormatting(_heType, 0, 0)
			ReportPrinter.WriteCells(StringTable.GetString(987847), 0, _optionOffsets(Row), _decimals, _heType)
			ReportPrinter.WriteBlankLine(_heType)
			ReportPrinter.ApplyTabStops(_rulers(10), _heType)
			ReportPrinter.ApplyFormatting(_heType, 1, 1)
			ReportPrinter.WriteCells(StringTable.GetString(987886), 0, StringTable.GetString(340963), 0, _heType)
			ReportPrinter.ApplyFormatting(_heType, 0, 0)
			' A FixedMeanInt of 1 prints column 0 of MeanStdMatrix for Row, and any other value
			' prints column 1.
			If Parameters.FixedMeanInt = 1 Then
				ReportPrinter.WriteCells(StringTable.GetString(987939), 0, MeanStdMatrix(Row, 0), _decimals, _heType)
			Else
				ReportPrinter.WriteCells(StringTable.GetString(987994), 0, MeanStdMatrix(Row, 1), _decimals, _heType)
			End If
			ReportPrinter.WriteBlankLine(_heType)
			ReportPrinter.ApplyTabStops(_rulers(11), _heType)
			ReportPrinter.ApplyFormatting(_heType, 1, 1)
			_heType.FirstSectionTitle = 1
			ReportPrinter.WriteSection(StringTable.GetString(988063) & _rowLabel, StringTable.GetString(988063) & _rowLabel, 0, _heType)
			ReportPrinter.AddSectionEntry(125, 25, _sectionCount, _sections)
			ReportPrinter.WriteBlankLine(_heType)
			' The underline setting is not reset in this method, so it stays in force for every
			' write that follows.
			_heType.Underline = -1
			' Modes 2 and 3 print only the scale value from column 0. Every other mode prints a
			' three-column table whose data depends on Column.
			If _chartMode = 2 Or _chartMode = 3 Then
				ReportPrinter.ApplyFormatting(_heType, 1, 1)
				ReportPrinter.WriteCells(StringTable.GetString(843224), 0, StringTable.GetString(923765), 0, _heType)
				ReportPrinter.WriteCells(StringTable.GetString(921578), 0, StringTable.GetString(988118), 0, _heType)
				ReportPrinter.ApplyFormatting(_heType, 0, 0)
				ReportPrinter.WriteCells(StringTable.GetString(923765), 0, ScaleMatrix(Row, 0), _decimals, _heType)
			Else
				ReportPrinter.WriteCells(StringTable.GetString(988141), 0, "", 0, StringTable.GetString(844446), 0, _heType)

				' Column picks the matrix column. Column 2 reads CenterMatrix, and columns 1 and 3
				' read MeanMatrix. Any other Column value leaves only the heading line written
				' above.
				Select Case Column
					Case 2
						ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988174), 0, StringTable.GetString(843224), 0, _heType)
						ReportPrinter.ApplyFormatting(_heType, 0, 0)
						ReportPrinter.WriteCells(StringTable.GetString(921081), 0, CenterMatrix(Row, 2), _decimals, _
						                         ScaleMatrix(Row, 2), _decimals, _heType)
					Case 3
						ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _heType)
						ReportPrinter.ApplyFormatting(_heType, 0, 0)
						ReportPrinter.WriteCells(StringTable.GetString(921110), 0, MeanMatrix(Row, 3), _decimals, _
						                         ScaleMatrix(Row, 3), _decimals, _heType)
					Case 1
						ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(988185), 0, StringTable.GetString(843224), 0, _heType)
						ReportPrinter.ApplyFormatting(_heType, 0, 0)
						ReportPrinter.WriteCells(StringTable.GetString(921165), 0, MeanMatrix(Row, 1), _decimals, _
						                         ScaleMatrix(Row, 1), _decimals, _heType)
				End Select
			End If
			ReportPrinter.WriteBlankLine(_heType)
			ReportPrinter.WriteBlankLine(_heType)
		End Sub

		''' <summary>
		''' Exceptions are found by scanning Subgroups here, and NumExceptions decides only the
		''' width and the empty case.
		''' </summary>
		Private Sub WriteExceptionRows()
			'******** Data Grid ***************************************************************
			ReportPrinter.AddSectionEntry(128, 28, _sectionCount, _sections)
			NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(28))
			' The width grows with the number of exceptions, so 5 exceptions give a width of 8.
			ReportSettings.PageLayout.OutputWidth = 3 + Parameters.NumExceptions

			_exceptionCount = 0
			' When there are no exceptions, only a title and one message line are written, and the
			' early return skips the closing blank line.
			If Parameters.NumExceptions = 0 Then
				If _exceptionCount = 0 Then
					_heType.TitleRuler = _rulers(6)
					ReportPrinter.WriteTitleBlock(_heType)
					ProgressReporter.DoEvents()
					ReportPrinter.ApplyTabStops(_rulers(1), _heType)
					ReportPrinter.ApplyFormatting(_heType, 1, 1)
					_heType.FirstSectionTitle = 1
					ReportPrinter.WriteSection(StringTable.GetString(924095), StringTable.GetString(924095), 0, _heType)
					ReportPrinter.ApplyTabStops(_rulers(4), _heType)
					ReportPrinter.WriteBlankLine(_heType)
					ReportPrinter.ApplyFormatting(_heType, 0, 0)
					ReportPrinter.WriteCells(StringTable.GetString(988679), 0, _heType)
					ReportPrinter.WriteBlankLine(_heType)
					Return
				End If
			Else
				' The scan runs over indices 1 to obscount and keeps only subgroups whose Segment
				' has an absolute value equal to Row, so segments -2 and 2 both match Row 2.
				For SubgroupIndex = 1 To Parameters.obscount
					If Row = Math.Abs(Subgroups(SubgroupIndex).Segment) Then
						' A subgroup counts as an exception when either of its run fields is
						' nonzero.
						If Subgroups(SubgroupIndex).Xruns <> 0 Or Subgroups(SubgroupIndex).Rruns <> 0 Then 'Record is an exception
							' Headers are written only when _exceptionCount is zero, which happens at
							' the first exception and again after each page break.
							If _exceptionCount = 0 Then
								_heType.TitleRuler = _rulers(6)
								ReportPrinter.WriteTitleBlock(_heType)
								ProgressReporter.DoEvents()
								ReportPrinter.ApplyTabStops(_rulers(1), _heType)
								ReportPrinter.ApplyFormatting(_heType, 1, 1)
								_chartTitle = StringTable.GetString(987166) & _hiddenIndices(Row) & StringTable.GetString(920361) & _highlightIndices(Row)
								_heType.FirstSectionTitle = 1
								ReportPrinter.WriteSection(_labels(28) & _chartTitle, _labels(28) & _chartTitle, 0, _heType)
								ReportPrinter.ApplyTabStops(_rulers(4), _heType)
								If Parameters.RangeChart = 0 Then
									_title = StringTable.GetString(373436)
								Else
									_title = StringTable.GetString(352839)
								End If
								ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(83639), 0, "", 0, _heType)
								ReportPrinter.WriteRow(StringTable.GetString(83639), 0, StringTable.GetString(204463), 0, _title, 0, StringTable.GetString(141346), 0, StringTable.GetString(879240), 0, _heType)
								ReportPrinter.ApplyFormatting(_heType, 0, 0)
							End If
							_exceptionCount = _exceptionCount + 1
							' A new array is made for each row, and only slots 1 to 5 are filled,
							' one for each printed column.
							_cellValues = New Object(6) {}
							_cellValues(1) = Subgroups(SubgroupIndex).Row
							_cellValues(2) = Subgroups(SubgroupIndex).xbar
							If Parameters.RangeChart = 0 Then
								' The third column follows the same RangeChart choice that set the
								' header _title.
								_cellValues(3) = Subgroups(SubgroupIndex).Range
							Else
								_cellValues(3) = Subgroups(SubgroupIndex).SD
							End If
							_cellValues(4) = _headerNames(SubgroupIndex)
							If Subgroups(SubgroupIndex).Xruns <> 0 Then
								' The label index is 10 plus the absolute run value, so an Xruns
								' of -3 selects _labels(13).
								_cellValues(5) = StringTable.GetString(988800) & _labels(10 + Math.Abs(Subgroups(SubgroupIndex).Xruns))
							Else
								_cellValues(5) = ""
							End If
							ReportPrinter.WriteRow(_cellValues(1), 0, _
							                     _cellValues(2), _decimals, _
							                     _cellValues(3), _decimals, _
							                     _cellValues(4), 0, _
							                     _cellValues(5), 0, _heType)
						End If
						' This runs for every subgroup in the segment, not only for exceptions.
						' Resetting _exceptionCount makes the next exception write the title and column
						' headers again after the page break.
						If _exceptionCount = ReportSettings.PageLayout.PageLimit Or SubgroupIndex = Parameters.obscount Then 'check to see if N/cutoff has been reached or if this is last observation
							' With a PageLimit of 40, the 40th exception resets the count and asks
							' for a page break, so the next exception writes the headers again.
							_exceptionCount = 0 'reset exceptioncount
							ReportPrinter.InsertPageBreakIfNeeded(_heType)
						End If
					End If 'Segment
				Next
				' A single blank line closes the table once every subgroup has been scanned.
				ReportPrinter.WriteBlankLine(_heType)
			End If
		End Sub

	End Class
End Namespace
