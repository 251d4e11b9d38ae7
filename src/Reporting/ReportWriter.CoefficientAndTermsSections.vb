' Writes two paged report tables: one row per active variable with its coefficient, exponentiated
' coefficient and interval bounds, then one row per model term with -2 log-likelihood figures and
' a chi-square test. Both routines share the _linesOnPage counter, Header, RowValues and the
' OutputWidth setting. Each resets the counter to 0, registers its section entry, reprints title
' and column headings whenever the counter is 0, and finishes with section breaks. A label longer
' than _model.Levels is written on a line of its own, with the numbers on the row below.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ReportWriter

	Private Sub PrintActiveXSection()


		' Width grows by one per active variable, so five active variables give 12.
		ReportSettings.PageLayout.OutputWidth = 7 + _subModel.NumActiveXs

		_linesOnPage = 0
		ReportPrinter.AddSectionEntry(7, 7, _sectionCount, _sections)

		Header.FirstSectionTitle = 1
		' Headings are written only on iterations where the counter is 0, so the first row and
		' each row after a page reset get them.
		For ActiveIndex = 1 To _subModel.NumActiveXs

			If _linesOnPage = 0 Then

				Header.TitleRuler = _rulers(1)

				ReportPrinter.WriteTitleBlock(Header)
				ProgressReporter.DoEvents()

				ReportPrinter.ApplyTabStops(_rulers(1), Header)

				ReportPrinter.ApplyFormatting(Header, 1, 1)
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1072424), 0, Header)

				ReportPrinter.ApplyTabStops(_rulers(5), Header)

				ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(942393), 0, StringTable.GetString(416322) & _model.Method & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _model.Method & StringTable.GetString(29085), 0, Header)

				ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(824648), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Header)
				ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Header)

				ReportPrinter.ApplyFormatting(Header, 0, 0)

			End If

			_linesOnPage = _linesOnPage + 1

			ReDim RowValues(5)

			' IXD maps the active index to the column in df whose label names the row.
			RowValues(1) = _model.ModelType.df(_subModel.IXD(ActiveIndex)).Label

			RowValues(2) = ValueFormatter.FormatValue(_subModel.Beta(ActiveIndex), _formatStrings(1))
			' When the coefficient exceeds 100 nothing is exponentiated, and columns 3 to 5 take
			' -1.7E+308 instead of a formatted value.
			If _subModel.Beta(ActiveIndex) > 100.0 Then

				RowValues(3) = -1.7E+308
				RowValues(4) = -1.7E+308
				RowValues(5) = -1.7E+308

			Else

				RowValues(3) = ValueFormatter.FormatValue(Math.Exp(_subModel.Beta(ActiveIndex)), _formatStrings(1))
				' Root is the square root of the diagonal entry of XXI; when Cycles is nonzero
				' that entry is first scaled by Deviation. Abs keeps a negative diagonal from
				' reaching Sqrt.
				If _model.Cycles = 0 Then
					Root = Math.Sqrt(Math.Abs(_subModel.XXI(ActiveIndex, ActiveIndex)))
				Else
					Root = Math.Sqrt(Math.Abs(_model.Deviation * _subModel.XXI(ActiveIndex, ActiveIndex)))
				End If


				If Root > 0 Then

					' Bounds are Beta plus or minus Ceiling times Root on the log scale and are
					' then exponentiated. For example, Beta 0.5, Ceiling 1.96 and Root 0.1 give
					' 0.304 and 0.696, which become about 1.355 and 2.006.
					LowerLimit2 = _subModel.Beta(ActiveIndex) - _model.Ceiling * Root
					UpperLimit2 = _subModel.Beta(ActiveIndex) + _model.Ceiling * Root

					If LowerLimit2 < 100.0 Then
						LowerLimit2 = Math.Exp(LowerLimit2)
					Else
						LowerLimit2 = -1.7E+308
					End If
					If UpperLimit2 < 100.0 Then
						UpperLimit2 = Math.Exp(UpperLimit2)
					Else
						UpperLimit2 = -1.7E+308
					End If
					RowValues(4) = ValueFormatter.FormatValue(LowerLimit2, _formatStrings(1))
					RowValues(5) = ValueFormatter.FormatValue(UpperLimit2, _formatStrings(1))

				Else

					' A zero Root gives no interval, so both bound columns take the same value as
					' an over-large coefficient.
					RowValues(4) = -1.7E+308
					RowValues(5) = -1.7E+308

				End If

			End If

			If Len(RowValues(1)) > _model.Levels Then
				ReportPrinter.WriteCells(RowValues(1), 0, Header)
				ReportPrinter.WriteRow("", 0, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, Header)
			Else
				ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, Header)
			End If

			' Resetting at the page limit makes the next row reprint headings. Resetting after the
			' last row leaves the counter at 0 for the next section.
			If _linesOnPage = ReportSettings.PageLayout.PageLimit Or ActiveIndex = _subModel.NumActiveXs Then
				_linesOnPage = 0
			End If

		Next

		ReportPrinter.WriteSectionBreaks(Header)

	End Sub

	''' <summary>
	''' Prints the title and four heading rows for the terms table, laid out by ruler 13.
	''' </summary>
	Private Sub WriteHeaderSection()


		Header.TitleRuler = _rulers(13)
		ReportPrinter.WriteTitleBlock(Header)
		ReportPrinter.ApplyTabStops(_rulers(13), Header)

		ReportPrinter.ApplyFormatting(Header, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, Header)

		ReportPrinter.ApplyFormatting(Header, 1, 1)
		ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, Header)
		ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, Header)
		ReportPrinter.WriteRow(StringTable.GetString(799489), 0, "", 0, "", 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, Header)
		ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(960394), 0, StringTable.GetString(799963), 0, "", 0, Header)
		ReportPrinter.ApplyFormatting(Header, 0, 0)


	End Sub

	Private Sub PrintTermsSection()

		ReportPrinter.AddSectionEntry(36, 36, _sectionCount, _sections)

		ReportSettings.PageLayout.OutputWidth = 7 + _model.ModelType.NumTerms

		_linesOnPage = 0
		Header.FirstSectionTitle = 1
		' The loop runs NumTerms + 1 times, and the extra pass writes a final summary row.
		For TermIndex = 1 To _model.ModelType.NumTerms + 1

			If _linesOnPage = 0 Then
				WriteHeaderSection()
			End If

			_linesOnPage = _linesOnPage + 1

			ReDim RowValues(6)

			' With an intercept, the first row shows -2 times Variance and the degrees of freedom
			' of the first term.
			If TermIndex = 1 And _model.ModelType.Intercept = 1 Then

				DegreesOfFreedom = _model.ModelType.Terms(TermIndex).NumDF

				RowValues(1) = StringTable.GetString(352854)
				RowValues(2) = DegreesOfFreedom
				RowValues(3) = ValueFormatter.FormatValue(-2 * _model.Variance, _formatStrings(6))

			ElseIf TermIndex = _model.ModelType.NumTerms + 1 Then

				' The summary row uses the active-variable count as its degrees of freedom and -2
				' times Lower.
				RowValues(1) = StringTable.GetString(951032)
				DegreesOfFreedom = _subModel.NumActiveXs
				RowValues(2) = DegreesOfFreedom
				RowValues(3) = ValueFormatter.FormatValue(-2 * _model.Lower, _formatStrings(6))

			Else

				DegreesOfFreedom = _model.ModelType.Terms(TermIndex).NumDF

				RowValues(1) = _model.ModelType.Terms(TermIndex).NameCase
				RowValues(2) = DegreesOfFreedom
				RowValues(3) = ValueFormatter.FormatValue(-2 * _model.ModelType.Terms(TermIndex).LogLike, _formatStrings(6))

				' The test statistic is twice the absolute gap between the term's LogLike and
				' Lower. For example, -120 against -115 gives 10, and with 2 degrees of freedom
				' the p-value is about 0.0067.
				LogLikeDifference = 2 * Math.Abs(_model.ModelType.Terms(TermIndex).LogLike - _model.Lower)


				PValue = 1 - NormalDistribution.ChiSquareCdf(LogLikeDifference, DegreesOfFreedom)
				RowValues(4) = ValueFormatter.FormatValue(LogLikeDifference, _formatStrings(3))
				RowValues(5) = ValueFormatter.FormatValue(PValue, _formatStrings(5))

			End If

			If Len(RowValues(1)) > _model.Levels Then
				ReportPrinter.WriteCells(RowValues(1), 0, Header)
				ReportPrinter.WriteRow("", 0, RowValues(2), 0, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, Header)
			Else
				ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, Header)
			End If

			' Headings repeat only when the page limit is reached before the row for term
			' NumTerms.
			If _linesOnPage = ReportSettings.PageLayout.PageLimit And TermIndex < _model.ModelType.NumTerms Then
				_linesOnPage = 0
			End If

		Next

		ReportPrinter.WriteSectionBreaks(Header)

	End Sub
End Class
End Namespace
