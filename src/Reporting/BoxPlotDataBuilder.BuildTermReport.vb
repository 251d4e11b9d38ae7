' Lays out a term-test section from the statistics held in AltModel. It sizes the page width by
' the number of terms, then writes the title block, two header rows, an overall model row, and one
' row per term that is referenced by at least one of the NAX index entries. It closes with an
' error row and a total row. Each term row derives its sum of squares, mean square, F and tail
' probability from the model totals, and picks a marker string by comparing that probability with
' the alpha option. The headers are printed again after the page counter passes its limit.
Option Strict Off
Option Explicit On
Namespace Reporting
	Partial Friend NotInheritable Class BoxPlotDataBuilder
		
	''' <summary>
	''' Source of every figure and format code in the section, including the term table under Mdl.
	''' </summary>
	Private AltModel As BootSettings.MRType
	
	Private Sub BuildTermReport()
		
		' Width grows with the term count and CInt rounds the result: 4 terms give 12 + 6 = 18,
		' and 3 terms give 16.5, which rounds to 16.
		ReportSettings.PageLayout.OutputWidth = CInt(12 + AltModel.Mdl.NumTerms * 1.5)
		Select Case _reportKind
			Case ScrType.RegOneRsp_SlopeTest, ScrType.RegOneRsp_CurvilinTest
				' Slope and curvilinear test kinds get 3 extra units, so 4 terms give 21.
				ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 3
		End Select
		
		'Now do TSLA Format statement for top of section
		ReportPrinter.AddSectionEntry(152, 2, SectionCount, _sections)
		
		_document.FirstSectionTitle = 1
		
		Dim ValueRuler As ReportTypes.RulerType
		' Each FmtC entry pairs with the spacing value at the same index in the ruler built below.
		' Index 0 is a zero format for the leading column.
		Dim FmtC() As Integer = New Integer() {0, AltModel.FmtV(0), AltModel.FmtV(0), AltModel.FmtV(2), AltModel.FmtV(6), AltModel.FmtV(6), AltModel.FmtV(12), AltModel.FmtV(8), AltModel.FmtV(8)}
		NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(576021))
		
		ReportPrinter.BuildRulerFromSpacing(ValueRuler, _rowCounter, New Double() {0, 0.5, 2, 1, 0.8, 0.7, 0.7, 0.9, 0.8}, FmtC)
		
		'TITLE RULER
		_document.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_document)
		
		'TEST LABEL RULER
		ReportPrinter.ApplyTabStops(_rulers(1), _document)
		ReportPrinter.ApplyFormatting(_document, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _document)

		ReportPrinter.ApplyTabStops(ValueRuler, _document)
		ReportPrinter.WriteBlankLine(_document)
		' The two header rows stack to form the column headings. They are repeated verbatim at the
		' page-break reprint, so edit both places together.
		ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, "", 0, StringTable.GetString(898789), 0, _document)

		ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(898819), 0, _document)

		ReportPrinter.ApplyFormatting(_document, 0, 0)
		Slope = -1.7E+308
		' -1.7E+308 serves as a no-value marker, so the quantile is computed only when an F ratio
		' exists and the error df is positive.
		If AltModel.FRatio <> -1.7E+308 Then
			LowerBoundRatio = AltModel.NAX
			MeanBound = AltModel.DFe
			If MeanBound > 0 Then CenterValue = NormalDistribution.ComputeQuantile(1 - AltModel.AlphaTests, LowerBoundRatio, MeanBound)
		End If
		' A p-value at or below alpha selects the first marker string; anything larger selects the
		' second.
		If AltModel.FFProb <= _options.AlphaTests Then
			_probMarker = StringTable.GetString(199614)
		Else
			_probMarker = StringTable.GetString(199621)
		End If
		
		Select Case _reportKind
			' Report kind 428 omits the overall model row but still lists the terms.
			Case 428
			Case Else
				ReportPrinter.WriteRow(StringTable.GetString(584088), 0, AltModel.NAX, _rowCounter, ValueFormatter.FormatValue(AltModel.SSModel, AltModel.Fmt(6)), _rowCounter, ValueFormatter.FormatValue(AltModel.MSModel, AltModel.Fmt(6)), _rowCounter, ValueFormatter.FormatValue(AltModel.FRatio, AltModel.Fmt(12)), _rowCounter, ValueFormatter.FormatValue(AltModel.FFProb, AltModel.Fmt(8)), _rowCounter, _probMarker, _rowCounter, _document)
		End Select
		
		'Fill CoefTest cells, tests on individual coefficients
		_linesOnPage = 1
		Dim GotSlopeTest As Boolean = False
		' With NoInt 0 the loop starts at term 2; with NoInt 1 it starts at term 1.
		For CurrentCase = 2 - AltModel.Mdl.NoInt To AltModel.Mdl.NumTerms
			NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(898824) & CStr(CurrentCase) & StringTable.GetString(325985) & CStr(AltModel.Mdl.NumTerms))
			ReportWidth = 0
			' The scan looks for any index entry whose shifted position maps to a df row of this
			' term. Terms with no match print nothing.
			For DataEndRow = 1 To AltModel.NAX
				DataStartRow = AltModel.i(DataEndRow) + (1 - AltModel.Mdl.NoInt)
				If AltModel.Mdl.df(DataStartRow).Term = CurrentCase Then
					ReportWidth = 1
					Exit For
				End If
			Next DataEndRow
			If ReportWidth = 1 Then
				' _linesOnPage is 0 only after the page limit was exceeded, so the title and
				' headers are reprinted before the next term row.
				If _linesOnPage = 0 Then
					'TITLE RULER
					_document.TitleRuler = _rulers(2)
					ReportPrinter.WriteTitleBlock(_document)
					
					'TEST LABEL RULER
					ReportPrinter.ApplyTabStops(_rulers(1), _document)
					ReportPrinter.ApplyFormatting(_document, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _document)

					ReportPrinter.ApplyTabStops(ValueRuler, _document)
					ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, "", 0, StringTable.GetString(898789), 0, _document)

					ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) & _options.AlphaTestsStr & StringTable.GetString(898819), 0, _document)

					ReportPrinter.ApplyFormatting(_document, 0, 0)
				End If
				
				' The term's sum of squares is the model SS less what the term's R2 explains of
				' SST. For example, 100 - 0.6 * 150 = 10. Clamping to 0 prevents a negative sum
				' from reaching the F ratio.
				ReferenceValue = AltModel.SSModel - AltModel.Mdl.Terms(CurrentCase).R2 * AltModel.SST
				If ReferenceValue < 0 Then ReferenceValue = 0
				MinimumValue = AltModel.Mdl.Terms(CurrentCase).NumDF
				' Mean square is SS over the term df: 10 / 2 = 5. With MSError 2 this gives F =
				' 2.5.
				StandardError = ReferenceValue / MinimumValue
				If AltModel.MSError > 0 Then
					OffsetValue = StandardError / AltModel.MSError
					' The printed probability is 1 minus what FCdf returns for this F and
					' its degrees of freedom.
					SpreadValue = 1 - NormalDistribution.FCdf(OffsetValue, MinimumValue, AltModel.DFe)
					If AltModel.DFe > 0 Then CenterValue = NormalDistribution.ComputeQuantile(1 - AltModel.AlphaTests, MinimumValue, AltModel.DFe)
					If SpreadValue <= _options.AlphaTests Then
						_probMarker = StringTable.GetString(199614)
					Else
						_probMarker = StringTable.GetString(199621)
					End If
				Else
					' Without a positive error mean square, F and p get the no-value marker and
					' the marker cell stays empty.
					OffsetValue = -1.7E+308
					SpreadValue = -1.7E+308
					_probMarker = ""
				End If
				
				Select Case _reportKind
					Case ScrType.RegOneRsp_SlopeTest, ScrType.RegOneRsp_CurvilinTest
						' Only two-variable terms whose marker is the above-alpha string get the
						' extra suffix. Setting GotSlopeTest causes the footnote to be printed
						' after the table.
						If AltModel.Mdl.Terms(CurrentCase).NumVars = 2 Then
							If _probMarker = StringTable.GetString(199621) Then
								_probMarker = _probMarker & StringTable.GetString(193246)
								GotSlopeTest = True
							End If
						End If
				End Select
				
				' Slots 1 to 7 hold the cells that WriteCellRow prints; slot 0 is unused.
				ReDim _rowValues(8)
				_rowValues(1) = AltModel.Mdl.Terms(CurrentCase).NameCase
				_rowValues(2) = MinimumValue
				_rowValues(3) = ValueFormatter.FormatValue(ReferenceValue, AltModel.Fmt(6))
				_rowValues(4) = ValueFormatter.FormatValue(StandardError, AltModel.Fmt(6))
				_rowValues(5) = ValueFormatter.FormatValue(OffsetValue, AltModel.Fmt(12))
				_rowValues(6) = ValueFormatter.FormatValue(SpreadValue, AltModel.Fmt(8))
				_rowValues(7) = _probMarker
				ReportPrinter.WriteCellRow(7, AltModel.SkipChars, _rowValues, _rowCounter, _document)

				_linesOnPage = _linesOnPage + 1
				If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
			End If
		Next CurrentCase
		ReportPrinter.WriteCells(StringTable.GetString(340974), 0, AltModel.DFe, _rowCounter, ValueFormatter.FormatValue(AltModel.SSError, AltModel.Fmt(6)), _rowCounter, ValueFormatter.FormatValue(AltModel.MSError, AltModel.Fmt(6)), _rowCounter, _document)
		_rowValues(3) = StringTable.GetString(851282)
		' Total df is N + NoInt - 1, so N = 20 gives 19 with NoInt 0 and 20 with NoInt 1.
		ReportPrinter.WriteCells(_rowValues(3), 0, AltModel.N + AltModel.Mdl.NoInt - 1, _rowCounter, ValueFormatter.FormatValue(AltModel.SSTotal, AltModel.Fmt(6)), _rowCounter, ValueFormatter.FormatValue(AltModel.MSTotal, AltModel.Fmt(6)), _rowCounter, _document)

		' The footnote is printed only when some term received the suffix above.
		If GotSlopeTest Then
			ReportPrinter.WriteBlankLine(_document)
			ReportPrinter.WriteCells(StringTable.GetString(898865) & _options.AlphaTests & StringTable.GetString(899011), _rowCounter, _document)
			ReportPrinter.WriteCells(StringTable.GetString(899082), _rowCounter, _document)
		End If
		
		ReportPrinter.WriteSectionBreaks(_document)

	End Sub
End Class
End Namespace
