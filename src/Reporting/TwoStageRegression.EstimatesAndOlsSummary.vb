' Writes two sections of a two-stage regression report from the fitted model in _model.
' WriteEstimates lists, for each filtered row, the observed response, the fitted value and their
' difference. WriteOlsSummary prints a sums-of-squares table with an F statistic and its
' probability. Both routines write through ReportPrinter into the shared _report, reuse the
' _rowValues buffer for row cells, and use -1.7E+308 to mark a missing value.
Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression

	Private Sub WriteEstimates()

          ' The whole listing is skipped when the filtered row count exceeds
          ' ReportSettings.MaxRows.
          If _filteredRowCount <= ReportSettings.MaxRows Then

               ReportSettings.PageLayout.OutputWidth = 5 + _model.NumRowsAfterFilter

               _linesOnPage = 0

               Dim iRows As Integer
               Dim SkipRow As Boolean
               Dim rp As Integer
               Dim p As Integer
               Dim nCount As Integer
               Dim skip13 As Boolean
               Dim Y13 As Double
               Dim iCol As Integer
               Dim Yadj As Double
               Dim ip As Integer
               Dim vval As Double
               ' These values are passed to AddSectionEntry as the section entry's first two
               ' arguments.
               Dim chen As Integer = 50
               Dim cwid As Integer = 50

               ReportPrinter.AddSectionEntry(chen, cwid, _rulerPosition, _sectionLists)

               _report.FirstSectionTitle = 1

               ' Counts the columns CellWriter.ReadRow must fill: responses, the optional
               ' intercept column and both kinds of explanatory variables.
               Dim NumVars As Integer = _responseCount + _model.Intercept + _model.NumXexVars + _model.NumVenVars
			  For rp = 1 To _model.NumRowsAfterFilter
					' Yields to the UI every 1000 rows so a long listing does not freeze the
					' application.
					If rp Mod 1000 = 0 Then
						ProgressReporter.DoEvents()
					End If

					' A zero line count means a new page, so the title block, tab stops and column
					' headings are written again.
					If _linesOnPage = 0 Then

						_report.TitleRuler = _rulers(9)

						ProgressReporter.DoEvents()

						ReportPrinter.WriteTitleBlock(_report)

						ReportPrinter.SetRulerSixTabStops(_rulers(9), 7L, 0.5, 2.5, 4, 5.5, 0, 0, 0, 0, 1, 1, 1, 1, 1, 1)

						ReportPrinter.ApplyTabStops(_rulers(9), _report)

						ReportPrinter.ApplyFormatting(_report, 1, 1)

						ReportPrinter.WriteSectionTitle(StringTable.GetString(718494), 0, _report)

						ReportPrinter.WriteBlankLine(_report)

						ReportPrinter.WriteCells(StringTable.GetString(198178), 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, _report)

						ReportPrinter.WriteCells(StringTable.GetString(553675), 0, _model.Collab(1), 0, _model.Collab(1), 0, StringTable.GetString(57007), 0, _report)

						ReportPrinter.ApplyFormatting(_report, 0, 0)
					End If

					iRows = _model.RowsAfterFilter(rp)

					p = 0

					CellWriter.ReadRow(iRows, NumVars, _model.VT, _rowData, p)

					SkipRow = False

					' Vars(1) holds the response. The sentinel or a DBNull marks it as missing,
					' but the row can still be listed.
					If _rowData(_model.Vars(1).Var.VarNo) = -1.7E+308 Then
						SkipRow = True
					End If

					If IsDBNull(_rowData(_model.Vars(1).Var.VarNo)) Then
						SkipRow = True
					End If

					Dim Y As Double = -1.7E+308

					If SkipRow = False Then
						Y = _rowData(_model.Vars(1).Var.VarNo)
					End If

					' skip13 is set when any predictor column (Vars(2) onward, plus the intercept
					' column if present) is missing. Such a row produces no output and does not
					' count toward the page length.
					skip13 = False
					For nCount = 2 To _model.NumXexVars + _model.NumVenVars + 1 + _model.Intercept

						   If _rowData(_model.Vars(nCount).Var.VarNo) = -1.7E+308 Then
							   skip13 = True
						   End If

						   If IsDBNull(_rowData(_model.Vars(nCount).Var.VarNo)) Then
							   skip13 = True
						   End If
					Next

					If skip13 = False Then

						Y13 = 0.0

						' The fitted value is the dot product of the predictor columns with Beta.
						' With an intercept, the loop runs one step further to cover the extra
						' column.
						If _model.Intercept = 0 Then
							For iCol = 1 To _model.NumXexVars + _model.NumVenVars
								Y13 = Y13 + _rowData(_model.Vars(iCol + 1).Var.VarNo) * _model.Beta(iCol)
							Next
						Else
							For ip = 1 To _model.NumXexVars + _model.NumVenVars + 1

								   vval = CDbl(_rowData(_model.Vars(ip + 1).Var.VarNo))
								   Y13 = Y13 + (vval * _model.Beta(ip))
							Next
						End If

					   ' The residual keeps the sentinel when the response is missing. Example: Y
					   ' = 10 and Y13 = 7.5 give Yadj = 2.5.
					   Yadj = -1.7E+308

					   If SkipRow = False Then
							Yadj = Y - Y13
					   End If

					   _linesOnPage = _linesOnPage + 1

					   ' ReDim clears the previous row's cells before the four values are filled:
					   ' row number, observed, fitted and residual.
					   ReDim _rowValues(4)

					   _rowValues(1) = _model.RowsAfterFilter(rp)
                       _rowValues(2) = ValueFormatter.FormatValue(Y, _formatStrings(9))
                       _rowValues(3) = ValueFormatter.FormatValue(Y13, _formatStrings(9))
                       _rowValues(4) = ValueFormatter.FormatValue(Yadj, _formatStrings(9))

					   ReportPrinter.WriteCells(_rowValues(1), _printDecimals, _rowValues(2), _printDecimals, _rowValues(3), _printDecimals, _rowValues(4), _printDecimals, _report)

					   ' Resetting the count forces the header to print again on the next row,
					   ' once the page limit or the last filtered row is reached.
					   If _linesOnPage = ReportSettings.PageLayout.PageLimit Or rp = _filteredRowCount Then
							_linesOnPage = 0
					   End If
				  End If
			  Next

		ReportPrinter.WriteBlankLine(_report)

          End If

	End Sub

	Private Sub WriteOlsSummary()

		ReportSettings.PageLayout.OutputWidth = 12

		_report.TitleRuler = _rulers(6)

		ReportPrinter.WriteTitleBlock(_report)

		ReportPrinter.ApplyTabStops(_rulers(1), _report)

		ReportPrinter.ApplyFormatting(_report, 1, 1)

		_report.FirstSectionTitle = 1

		ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _report)

		' Temp holds nine column settings passed to ApplyRulerPreset to build the table's ruler,
		' PRuler.
		Dim Temp(8) As Double
		Dim PRuler As ReportTypes.RulerType
        ReportPrinter.AddSectionEntry(152, 2, _rulerPosition, _sectionLists)

		Temp(0) = 0.0
		Temp(1) = 0.5
		Temp(2) = 1.5
		Temp(3) = 1.5
		Temp(4) = 1.5
		Temp(5) = 1
		Temp(6) = 1
		Temp(7) = 0.6
		Temp(8) = 0.4

		ReportPrinter.ApplyRulerPreset(0, Temp, PRuler)

		ReportPrinter.ApplyTabStops(PRuler, _report)

		ReportPrinter.ApplyFormatting(_report, 1, 1)

        ReportPrinter.WriteCells(StringTable.GetString(893770), 0, StringTable.GetString(119935), 0, StringTable.GetString(894883), 0, StringTable.GetString(894898), 0, _report)

        ReportPrinter.WriteRow(StringTable.GetString(799489), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, _report)

		ReportPrinter.ApplyFormatting(_report, 0, 0)

		' The mean row is printed only when the model has an intercept.
		If _model.Intercept = 1 Then
            ReportPrinter.WriteCells(StringTable.GetString(387269), 0, 1, 0, ValueFormatter.FormatValue(_model.SSMean, _formatStrings(7)), 0, ValueFormatter.FormatValue(_model.SSMean, _formatStrings(7)), 0, _report)
		End If

		' ReDim clears the row cells, so the F and probability columns stay empty unless the F
		' test below runs.
		ReDim _rowValues(7)
        _rowValues(1) = StringTable.GetString(584088)
		_rowValues(2) = _model.DFM
		If _model.DFM > 0 And _model.SSM >= 0.0 Then
             _rowValues(3) = ValueFormatter.FormatValue(_model.SSM, _formatStrings(7))
             ' Example: SSM = 40 and DFM = 2 give MSM = 20. With SSE = 30 and DFE = 10, F = 20 / 3
             ' ≈ 6.67.
             Dim MSM As Double = _model.SSM / _model.DFM
             _rowValues(4) = ValueFormatter.FormatValue(MSM, _formatStrings(7))
             If _model.DFE > 0 And _model.DFM > 0 Then
                  Dim Fx As Double = -1.7E+308
                  ' F is computed only when SSE is positive, which keeps the denominator SSE / DFE
                  ' from being zero.
                  If _model.SSM >= 0.0 And _model.SSE > 0.0 Then
                       Fx = _model.SSM / _model.DFM / (_model.SSE / _model.DFE)
                       Dim temp1 As Double = 1.0
                       Dim Fp As Double = NormalDistribution.FCdf(Fx, _model.DFM, _model.DFE)
                       ' The probability shown is 1 minus the FCdf result for this F and
                       ' these degrees of freedom.
                       Dim Pc As Double = temp1 - Fp
                       _rowValues(5) = ValueFormatter.FormatValue(Fx, _formatStrings(5))
                       _rowValues(6) = ValueFormatter.FormatValue(Pc, _formatStrings(6))
                  End If
             End If
         End If

         ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _report)

		ReDim _rowValues(7)
		_rowValues(1) = StringTable.GetString(340974)
		_rowValues(2) = _model.DFE
		_rowValues(3) = ValueFormatter.FormatValue(_model.SSE, _formatStrings(7))
		' The mean square is shown only when the error degrees of freedom are positive.
		If _model.DFE > 0 Then
			_rowValues(4) = ValueFormatter.FormatValue(_model.MSE, _formatStrings(7))
		End If

        ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
		ReDim _rowValues(7)
		' The label of the total row depends on whether the model has an intercept.
		If _model.Intercept = 1 Then
			_rowValues(1) = StringTable.GetString(851282)
		Else
			_rowValues(1) = StringTable.GetString(553682)
		End If
		_rowValues(2) = _model.DFT
		_rowValues(3) = ValueFormatter.FormatValue(_model.SST, _formatStrings(7))
		ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)

		' Optional notes in _warningMessage and _hausmanMessage are printed under the table only
		' when they are non-empty.
		If _warningMessage <> "" Then
			ReportPrinter.WriteCells(_warningMessage, 0, _report)
		End If

		If _hausmanMessage <> "" Then
			ReportPrinter.WriteCells(_hausmanMessage, 0, _report)
		End If

		ReportPrinter.WriteBlankLine(_report)

		ReportPrinter.WriteBlankLine(_report)

	End Sub

End Class
End Namespace
