' Writes two tabular sections of a regression report into the shared _document: an
' analysis-of-variance table and a table comparing PRESS figures with ordinary residual figures.
' Both methods follow the same order: note the step in the panel's notes box, register the
' section, set the output width, write the title block with _rulers(2), and write the section
' title using _rulers(1) and heading formatting. Each then switches to a ruler built locally from
' a nine-entry spacing and format array, writes header rows, turns formatting off and writes data
' rows from Results. Section breaks close each table.
Namespace Reporting
	Friend NotInheritable Partial Class ReportBuilder22

		'==========================================================================================-
		Private Sub WriteFullRegressionTable()

			Dim fm() As Integer
			Dim Pct() As Double
			Dim ruler As ReportTypes.RulerType

			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164092))
				ReportSettings.PageLayout.OutputWidth = 13
				Call ReportPrinter.AddSectionEntry(152, 2, _sectionCount, _sections)

				_document.FirstSectionTitle = 1
				' The first fm and Pct entries are zero so that the nine values line up with the
				' table's columns; both arrays must keep the same length for
				' BuildRulerFromSpacing.
				fm = New Integer() {0, Results.FmtV(0), Results.FmtV(0), Results.FmtV(2), Results.FmtV(6), Results.FmtV(6), Results.FmtV(12), Results.FmtV(8), Results.FmtV(8)}
				Pct = New Double() {0.0#, 0.5#, 1.4#, 0.8#, 1.0#, 1.0#, 0.8#, 0.7#, 0.7#}
				ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, Pct, fm)
				_document.TitleRuler = _rulers(2)
				Call ReportPrinter.WriteTitleBlock(_document)
				Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				Call ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _document)
				' The local ruler replaces _rulers(1) only after the section title is written, so
				' headings and body use different tab stops.
				Call ReportPrinter.ApplyTabStops(ruler, _document)
				Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, _document)
				Call ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(650404), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, _document)

				ReportPrinter.ApplyFormatting(_document, 0, 0)

				' Clears the shared row buffer to nine empty slots; only slot 3 is filled below,
				' holding the fraction-of-total text.
				ReDim _rowValues(8)
				' The mean row appears only when NoInt is 0, with 1 - NoInt = 1 degree of freedom;
				' with one degree of freedom the mean square equals the sum of squares, so SSMean
				' fills both columns.
				If Results.Mdl.NoInt = 0 Then
					Call ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - Results.Mdl.NoInt, BlankSpan, "", 0, ValueFormatter.FormatValue(Results.SSMean, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.SSMean, Results.Fmt(6)), BlankSpan, _document)
				End If
				' A negative RSquare leaves the fraction column blank rather than printing a
				' meaningless share.
				If Results.RSquare >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(Results.RSquare, Results.Fmt(2)) Else _rowValues(3) = ""

				Call ReportPrinter.WriteRow(Labels(19), 0, Results.NAX, BlankSpan, _rowValues(3), BlankSpan, ValueFormatter.FormatValue(Results.SSModel, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.MSModel, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.FRatio, Results.Fmt(12)), BlankSpan, ValueFormatter.FormatValue(Results.FFProb, Results.Fmt(8)), BlankSpan, _document)
				' The error row's share is the complement, e.g. RSquare 0.82 gives 0.18, and it
				' follows the same blank rule.
				If Results.RSquare >= 0 Then _rowValues(3) = ValueFormatter.FormatValue(1.0# - Results.RSquare, Results.Fmt(2)) Else _rowValues(3) = ""

				Call ReportPrinter.WriteRow(StringTable.GetString(340974), 0, Results.DFe, BlankSpan, _rowValues(3), BlankSpan, ValueFormatter.FormatValue(Results.SSError, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.MSError, Results.Fmt(6)), BlankSpan, _document)
				' The total row's label depends on whether the mean row was written above.
				If Results.Mdl.NoInt = 0 Then
					_rowValues(3) = StringTable.GetString(851282)
				Else
					_rowValues(3) = StringTable.GetString(553682)
				End If
				' Total degrees of freedom are N + NoInt - 1, e.g. N = 20 gives 19 with NoInt 0
				' and 20 with NoInt 1; the fraction column is always 1.
				Call ReportPrinter.WriteRow(_rowValues(3), 0, Results.N + Results.Mdl.NoInt - 1, BlankSpan, ValueFormatter.FormatValue(1, Results.Fmt(2)), BlankSpan, ValueFormatter.FormatValue(Results.SSTotal, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.MSTotal, Results.Fmt(6)), BlankSpan, _document)
				Call ReportPrinter.WriteSectionBreaks(_document)

			End With
		End Sub

		'==========================================================================================-
		Private Sub WritePressSection()

			Dim fm() As Integer
			Dim Pct() As Double
			Dim vf2 As Integer
			Dim ruler As ReportTypes.RulerType

			With _panelForm
				NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164133))
				Call ReportPrinter.AddSectionEntry(32, 32, _sectionCount, _sections)
				' OutputWidth is a shared page setting, so each section sets it before writing.
				ReportSettings.PageLayout.OutputWidth = 10

				_document.FirstSectionTitle = 1
				' Both value columns share one format value: zero if either FmtV(2) or FmtV(6) is
				' zero, else the larger, e.g. 4 and 7 give 7.
				If Results.FmtV(6) = 0 Or Results.FmtV(2) = 0 Then
					vf2 = 0
				Else
					vf2 = MathHelper.Max(Results.FmtV(2), Results.FmtV(6))
				End If
				fm = New Integer() {0, Results.FmtV(0), vf2, vf2, Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0)}
				Pct = New Double() {0.0#, 0.5#, 2.8#, 1.1#, 0.7#, 0.7#, 0.7#, 0.7#, 1.0#}
				ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, Pct, fm)
				_document.TitleRuler = _rulers(2)
				Call ReportPrinter.WriteTitleBlock(_document)
				Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
				ReportPrinter.ApplyFormatting(_document, 1, 1)
				Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1164158), 0, _document)
				Call ReportPrinter.ApplyTabStops(ruler, _document)

				Call ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _document)
				Call ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _document)
				Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _document)
				ReportPrinter.ApplyFormatting(_document, 0, 0)
				' Each data row pairs a PRESS figure with its ordinary counterpart: PRESS with
				' SSError, absolute PRESS with the sum of absolute residuals, and PRESS R-squared
				' with RSquare.
				Call ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(Results.Press, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.SSError, Results.Fmt(6)), BlankSpan, _document)
				Call ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(Results.PressAbs, Results.Fmt(6)), BlankSpan, ValueFormatter.FormatValue(Results.SumAbsResid, Results.Fmt(6)), BlankSpan, _document)
				Call ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(Results.PressR2, Results.Fmt(2)), BlankSpan, ValueFormatter.FormatValue(Results.RSquare, Results.Fmt(2)), BlankSpan, _document)
				Call ReportPrinter.WriteSectionBreaks(_document)

			End With
		End Sub
	End Class
End Namespace
