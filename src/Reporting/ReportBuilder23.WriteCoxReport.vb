' Writes the Cox model coefficient table, one row per active covariate. It first sets the output
' width and an effective sample size, then loops over the covariates. The loop reprints the title
' block and column headings whenever the page line counter is zero. Each row goes into the shared
' _rowValues array and is written through ReportPrinter with the shared _header.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23
	
	Private Sub WriteCoxReport()
		' Seven fixed columns plus one per active covariate, so 3 covariates give a width of 10.
		ReportSettings.PageLayout.OutputWidth = 7 + _coxModel.NumActiveXs
		_linesOnPage = 0
		Dim i As Integer = 4
		Dim j As Integer = 4
		ReportPrinter.AddSectionEntry(i, j, _sectionCount, _sections)
		
		' Skipping the weighted formula when no rows are weighted avoids a zero divisor. Otherwise
		' the formula reduces to NumRows + SumWeights / MeanWeight, e.g. 100 rows with SumWeights
		' 30 and MeanWeight 3 give 110.
		If _analysis.NumWeighted = 0 Then
			_effectiveSize = _analysis.NumRows
		Else
			_effectiveSize = _analysis.NumRows + (_analysis.SumWeights / (_analysis.NumWeighted * _analysis.MeanWeight)) * _analysis.NumWeighted
		End If
		
		'Print The form header.
		_header.FirstSectionTitle = 1
		For _currentX = 1 To _coxModel.NumActiveXs
			
			' A zero counter means a fresh page, so the headings are reprinted here.
			If _linesOnPage = 0 Then
				'Print The form header.
				_header.TitleRuler = _rulers(1)
				ReportPrinter.WriteTitleBlock(_header)
				ProgressReporter.DoEvents()
				'Print the report section titles.
				ReportPrinter.ApplyTabStops(_rulers(1), _header)
				ReportPrinter.ApplyFormatting(_header, 1, 1)
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(609790), 0, _header)
				ReportPrinter.ApplyTabStops(_rulers(3), _header)
				ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(884549), 0, "", 0, "", 0, StringTable.GetString(50054), 0, _header)
				
				ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(824648), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(799954), 0, StringTable.GetString(824216), 0, _header)
				
				
				ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(949562), 0, StringTable.GetString(960010), 0, StringTable.GetString(960031), 0, StringTable.GetString(204463), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, StringTable.GetString(650404), 0, _header)
				ReportPrinter.ApplyFormatting(_header, 0, 0)
			End If
			_linesOnPage = _linesOnPage + 1
			
			' ReDim without Preserve clears the previous row, so columns 6 to 8 stay empty when
			' the standard error below is zero.
			ReDim _rowValues(8)
			_rowValues(1) = StringTable.GetString(2606) & CStr(_currentX) & StringTable.GetString(50054) & _analysis.DataSet.df(_coxModel.XDNum(_currentX)).Label
			_rowValues(2) = ValueFormatter.FormatValue(_coxModel.B(_currentX), _labels(1))
			
			' Abs keeps Sqrt from returning NaN if the diagonal variance entry is negative.
			_standardError = System.Math.Sqrt(System.Math.Abs(_coxModel.Var(_currentX, _currentX)))
			_rowValues(3) = ValueFormatter.FormatValue(_standardError, _labels(4))
			' Exp overflows a Double just above 709, so coefficients beyond ±700 are clamped to 0
			' or to near the Double maximum.
			If _coxModel.B(_currentX) < -700 Then
				_expEstimate = 0
			ElseIf _coxModel.B(_currentX) < 700 Then 
				_expEstimate = System.Math.Exp(_coxModel.B(_currentX))
			Else
				_expEstimate = 1.7E+308
			End If
			' Ratios of 10000 or more are shown as a fixed string instead of a number.
			If _expEstimate < 10000 Then
				_rowValues(4) = ValueFormatter.FormatValue(_expEstimate, _labels(7))
			Else
				_rowValues(4) = StringTable.GetString(951562)
			End If
			_rowValues(5) = ValueFormatter.FormatValue(_analysis.AvgVal(_coxModel.XDNum(_currentX)), _labels(12))
			If _standardError > 0 Then
				_zValue = _coxModel.B(_currentX) / _standardError
				' This holds the squared z statistic, not a likelihood.
				_logLikelihood = _zValue * _zValue
				_probability = _logLikelihood / (_effectiveSize - _coxModel.NumActiveXs + _logLikelihood)
				' The Wald p-value is the upper chi-square tail with 1 degree of freedom, e.g. z =
				' 1.96 gives z² ≈ 3.84 and p ≈ 0.05.
				_waldPValue = 1 - NormalDistribution.ChiSquareCdf((_zValue * _zValue), 1)
				_rowValues(6) = ValueFormatter.FormatValue(_zValue, _labels(3))
				_rowValues(7) = ValueFormatter.FormatValue(_waldPValue, _labels(5))
				_rowValues(8) = ValueFormatter.FormatValue(_probability, _labels(13))
			End If
			' A label longer than the label column gets its own line, and the numbers follow on
			' the next row.
			If Len(_rowValues(1)) > _analysis.MaxLabelLength Then
				ReportPrinter.WriteCells(_rowValues(1), 0, _header)
				ReportPrinter.WriteRow("", 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _rowValues(8), _numberFormat, _header)
			Else
				ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _numberFormat, _rowValues(3), _numberFormat, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _rowValues(8), _numberFormat, _header)
			End If
			' Resetting at the page limit forces headings on the next row; resetting after the
			' last covariate leaves the counter at zero.
			If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _currentX = _coxModel.NumActiveXs Then _linesOnPage = 0
		Next _currentX
		
		ReportPrinter.WriteSectionBreaks(_header)
	
	End Sub
	
End Class
End Namespace
