' These FitReportWriter2 members write two optional sections of a fit report into the shared
' _report: an analysis-of-variance table and a parameter correlation matrix. Each section is
' written only when its flag on the fit is nonzero. A title is picked by fit.Id, and
' ReportSettings.PageLayout.OutputWidth is set before any output. The ANOVA rows go through the
' class field _rowValues and ReportPrinter.WriteCells, while the matrix is described in a
' MatPrintType and handed to MatrixPrinter. LoadHeaderLabels separately fills the Names array from
' the string table.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

#Region "Private Methods"

	Private Sub LoadHeaderLabels()
		' Index 0 is never assigned, so callers use Names(1) to Names(52). Ids 568862 and 584088
		' each appear twice, giving equal labels at two positions. Several ids here are also
		' fetched directly by WriteAnovaTable.
		ReDim Names(52)
		Names(1) = StringTable.GetString(1244315)
		Names(2) = StringTable.GetString(557119)
		Names(3) = StringTable.GetString(798352)
		Names(4) = StringTable.GetString(811815)
		Names(5) = StringTable.GetString(452452)
		Names(6) = StringTable.GetString(584088)
		Names(7) = StringTable.GetString(809744)
		Names(8) = StringTable.GetString(796405)
		Names(9) = StringTable.GetString(811864)
		Names(10) = StringTable.GetString(811881)
		Names(11) = StringTable.GetString(412105)
		Names(12) = StringTable.GetString(437238)
		Names(13) = StringTable.GetString(811902)
		Names(14) = StringTable.GetString(811955)
		Names(15) = StringTable.GetString(812042)
		Names(16) = StringTable.GetString(812119)
		Names(17) = StringTable.GetString(812138)
		Names(18) = StringTable.GetString(352901)
		Names(19) = StringTable.GetString(568862)
		Names(20) = StringTable.GetString(13674)
		Names(21) = StringTable.GetString(10248)
		Names(22) = StringTable.GetString(812163)
		Names(23) = StringTable.GetString(812216)
		Names(24) = StringTable.GetString(812293)
		Names(25) = StringTable.GetString(812344)
		Names(26) = StringTable.GetString(568862)
		Names(27) = StringTable.GetString(553675)
		Names(28) = StringTable.GetString(808514)
		Names(29) = StringTable.GetString(84070)
		Names(30) = StringTable.GetString(812395)
		Names(31) = StringTable.GetString(812414)
		Names(32) = StringTable.GetString(812435)
		Names(33) = StringTable.GetString(57007)
		Names(34) = StringTable.GetString(340963)
		Names(35) = StringTable.GetString(84133)
		Names(36) = StringTable.GetString(718396)
		Names(37) = StringTable.GetString(647241)
		Names(38) = StringTable.GetString(799926)
		Names(39) = StringTable.GetString(204463)
		Names(40) = StringTable.GetString(799939)
		Names(41) = StringTable.GetString(799228)
		Names(42) = StringTable.GetString(800021)
		Names(43) = StringTable.GetString(584088)
		Names(44) = StringTable.GetString(553682)
		Names(45) = StringTable.GetString(340974)
		Names(46) = StringTable.GetString(812448)
		Names(47) = StringTable.GetString(799498)
		Names(48) = StringTable.GetString(812481)
		Names(49) = StringTable.GetString(810620)
		Names(50) = StringTable.GetString(810679)
		Names(51) = StringTable.GetString(810738)
		Names(52) = StringTable.GetString(812556)
	End Sub

	''' <summary>
	''' Writes nothing unless ShowAOV is nonzero and there are more observations than parameters, so
	''' the error row always has a positive divisor.
	''' </summary>
	Private Sub WriteAnovaTable(ByRef fit As FitModels.CFitType)

		Dim weights() As Double
		Dim ruler As ReportTypes.RulerType

		If fit.ShowAOV <> 0 Then
			If fit.FPT.NumNmObs - fit.FPT.NumParms > 0 Then
				ReportSettings.PageLayout.OutputWidth = 13
				Dim title As String
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				_report.FirstSectionTitle = 1
				title = ""
				' Only Id 0 or 1 yields a title; any other Id writes the section title as an empty
				' string.
				Select Case fit.Id
					Case 0
						title = StringTable.GetString(1243903)
					Case 1
						title = StringTable.GetString(1243988)
				End Select
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				ReportPrinter.WriteTitleBlock(_report)
				ReportPrinter.ApplyFormatting(_report, 1, 1)
				ReportPrinter.WriteSectionTitle(title, 0, _report)
				ReportPrinter.WriteBlankLine(_report)

				' Ten column weights are turned into the ruler and tab stops that lay out the two
				' header rows and all data rows that follow.
				weights = New Double() {0.0#, 0.5, 2.0#, 1.6, 1.6, 1.6, 0.9, 0.3, 0.7, 0.7}
				ReportPrinter.ApplyRulerPreset(0, weights, ruler)
				ReportPrinter.ApplyTabStops(ruler, _report)
				ReportPrinter.WriteCells(StringTable.GetString(584088), 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, _report)
				ReportPrinter.WriteCells(StringTable.GetString(950907), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, _report)
				ReportPrinter.ApplyFormatting(_report, 0, 0)

				' Each ReDim clears the previous row, so cells left unset in a short row print
				' empty rather than stale text. Only slots 1 to 4 are used.
				ReDim _rowValues(7)
				_rowValues(1) = StringTable.GetString(204463)
				_rowValues(2) = StringTable.GetString(28070)
				' The same MeanSS value fills both numeric cells, formatted with FmtSb rather than
				' FmtSS.
				_rowValues(3) = ValueFormatter.FormatValue(fit.MeanSS, fit.FmtSb)
				_rowValues(4) = ValueFormatter.FormatValue(fit.MeanSS, fit.FmtSb)
				ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)

				ReDim _rowValues(7)
				_rowValues(1) = StringTable.GetString(584088)
				_rowValues(2) = fit.FPT.NumParms.ToString()
				' The sum of squares is TotalSS minus SSError, divided by NumParms degrees of
				' freedom. With TotalSS 500, SSError 34 and 3 parameters, this gives 466 and a
				' mean square of about 155.33.
				_rowValues(3) = ValueFormatter.FormatValue(fit.TotalSS - fit.FPT.SSError, fit.FmtSS)
				_rowValues(4) = ValueFormatter.FormatValue((fit.TotalSS - fit.FPT.SSError) / fit.FPT.NumParms, fit.FmtSS)
				ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)

				' Skipped for a one-parameter fit, where the divisor NumParms - 1 would be zero.
				If fit.FPT.NumParms - 1 > 0 Then
					ReDim _rowValues(7)
					_rowValues(1) = StringTable.GetString(812448)
					_rowValues(2) = (fit.FPT.NumParms - 1).ToString()
					_rowValues(3) = ValueFormatter.FormatValue(fit.ModelSS, fit.FmtSS)
					_rowValues(4) = ValueFormatter.FormatValue(fit.ModelSS / (fit.FPT.NumParms - 1), fit.FmtSS)
					ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
				End If

				' Degrees of freedom are NumNmObs - NumParms. For example, 20 observations and 3
				' parameters give 17, and SSError 34 yields a mean square of 2.
				If fit.FPT.NumNmObs - fit.FPT.NumParms > 0 Then
					ReDim _rowValues(7)
					_rowValues(1) = StringTable.GetString(340974)
					_rowValues(2) = (fit.FPT.NumNmObs - fit.FPT.NumParms).ToString()
					_rowValues(3) = ValueFormatter.FormatValue(fit.FPT.SSError, fit.FmtSS)
					_rowValues(4) = ValueFormatter.FormatValue(fit.FPT.SSError / (fit.FPT.NumNmObs - fit.FPT.NumParms), fit.FmtSS)
					ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
				End If

				' This row and the next pass only three cells, so they have no mean square. This
				' one uses CtotalSS with NumNmObs - 1 degrees of freedom, and the next uses
				' TotalSS with NumNmObs.
				ReDim _rowValues(7)
				_rowValues(1) = StringTable.GetString(799498)
				_rowValues(2) = (fit.FPT.NumNmObs - 1).ToString()
				_rowValues(3) = ValueFormatter.FormatValue(fit.FPT.CtotalSS, fit.FmtSS)
				ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)

				ReDim _rowValues(7)
				_rowValues(1) = StringTable.GetString(553682)
				_rowValues(2) = fit.FPT.NumNmObs.ToString()
				_rowValues(3) = ValueFormatter.FormatValue(fit.TotalSS, fit.FmtSS)
				ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _report)

				ReportPrinter.WriteBlankLine(_report)
				ReportPrinter.WriteBlankLine(_report)
			End If
		End If
	End Sub

	Private Sub WriteCorrelationTable(ByRef fit As FitModels.CFitType)

		' Returns before any output or section bookkeeping when ShowCorrs is zero.
		If fit.ShowCorrs = 0 Then Return

		Dim printType As MatrixPrinter.MatPrintType
		Dim ruler As ReportTypes.RulerType
		Dim title As String = Nothing
		Dim j As Integer

		ReportPrinter.AddSectionEntry(156, 14, fit.SectionCount, fit.SectionList)
		' Width grows with the parameter count: 3 parameters give 7.
		ReportSettings.PageLayout.OutputWidth = 4 + fit.FPT.NumParms
		' Clears the print descriptor before its fields are set, so no earlier settings carry
		' over.
		MatrixPrinter.ResetPrintType(printType)
		printType.Page = _report.Ptt
		Select Case fit.Id
			Case 0
				title = StringTable.GetString(1244101)
			Case 1
				title = StringTable.GetString(1244194)
		End Select
		printType.SectionTitle = title
		printType.Dbl = fit.Dbl
		' Every one of the six possible data columns gets the same number format.
		For j = 1 To 6
			printType.ColFormat(j) = StringTable.GetString(892355)
		Next
		printType.NumHeaders = 1
		printType.BoldHeaders = -1
		printType.UnderlineHeaders = -1
		printType.MatFormat = 1
		' The matrix is square, NumParms by NumParms, with at most 6 columns and PageLimit rows
		' per block.
		printType.NumRows = fit.FPT.NumParms
		printType.NumColumns = fit.FPT.NumParms
		printType.MaxRows = ReportSettings.PageLayout.PageLimit
		printType.MaxColumns = 6
		' Both rulers share the same seven tab positions and differ only in the last six
		' arguments. LabelRuler is assigned before ruler is refilled for the data columns.
		ReportPrinter.SetRulerSixTabStops(ruler, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
		printType.LabelRuler = ruler
		ReportPrinter.SetRulerSixTabStops(ruler, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 3, 3, 3, 3, 3, 3)
		printType.DataRuler = ruler
		' The same fit.BetaName list fills all three name arguments.
		MatrixPrinter.PrintMatrix(0, printType, fit.Corr, fit.BetaName, fit.BetaName, fit.BetaName, _report)
		ReportPrinter.WriteBlankLine(_report)
		ReportPrinter.WriteBlankLine(_report)
	End Sub

#End Region 'Private Methods

End Class
End Namespace
