' Two methods write paged report tables with one row per entry of Rows, from 1 to
' _model.CountType.Total, and each writes nothing when that count exceeds ReportSettings.MaxRows.
' They share a paging pattern: when _linesOnPage is 0, the page header block is written before the
' next row, and the counter returns to 0 at PageLimit or after the last row. WriteDataPage gives
' each row a root from a quadratic form and a symmetric interval around Leverage. WriteFittedPage
' derives a coefficient per row and, for up to five doses, the Poisson probability of that dose at
' that mean.
Namespace Reporting
	Partial Friend NotInheritable Class ReportWriter

		Private Sub WriteDataPage()
			'The next line prevents the problem when it collides with the table size limit.
			If _model.CountType.Total > ReportSettings.MaxRows Then Exit Sub

			ReportSettings.PageLayout.OutputWidth = 4 + _model.CountType.Total

			' Starting at 0 makes the first loop pass write the header block.
			_linesOnPage = 0

			ReportPrinter.AddSectionEntry(9, 9, _sectionCount, _sections)

			Header.FirstSectionTitle = 1

			For RowIndex = 1 To _model.CountType.Total

				' Yields to pending events on every tenth row, e.g. rows 10, 20 and 30.
				If RowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()

				If _linesOnPage = 0 Then
					Header.TitleRuler = _rulers(9)
					ProgressReporter.DoEvents()

					ReportPrinter.WriteTitleBlock(Header)
					ReportPrinter.ApplyTabStops(_rulers(9), Header)
					ReportPrinter.ApplyFormatting(Header, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(680452), 0, Header)

					ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(416322) & _model.Method & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _model.Method & StringTable.GetString(29085), 0, Header)
					ReportPrinter.WriteRow("", 0, _model.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _model.Caption, 0, Header)
					ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(340974), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(1072040), 0, Header)
					ReportPrinter.ApplyFormatting(Header, 0, 0)

				End If

				_linesOnPage += 1

				' Redimensioning clears the previous row's cells; index 0 is not used.
				ReDim RowValues(7)

				With Rows(RowIndex)
					RowValues(1) = .Index
					RowValues(2) = ValueFormatter.FormatValue(.Scale, _formatStrings(7))
					RowValues(3) = ValueFormatter.FormatValue(.Leverage, _formatStrings(9))
					' Factor is read right after this call, so the call must set it for this row's
					' Targets.
					MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, .Targets, _subModel.XXI, Factor)

					' Abs keeps Sqrt off negative input, and Deviation scales the factor only when
					' Cycles is nonzero. Example: Leverage 2 and Factor 0.25 give Root 1.
					If _model.Cycles = 0 Then
						Root = .Leverage * Math.Sqrt(Math.Abs(Factor))
					Else
						Root = .Leverage * Math.Sqrt(Math.Abs(Factor * _model.Deviation))
					End If
					RowValues(4) = ValueFormatter.FormatValue(Root, _formatStrings(9))
					' With Leverage 2, Root 1 and Ceiling 1.96, the limits are 0.04 and 3.96.
					LowerLimit = .Leverage - _model.Ceiling * Root
					UpperLimit = .Leverage + _model.Ceiling * Root
					RowValues(5) = ValueFormatter.FormatValue(LowerLimit, _formatStrings(9))
					RowValues(6) = ValueFormatter.FormatValue(UpperLimit, _formatStrings(9))
					RowValues(7) = ValueFormatter.FormatValue(.Weight, _formatStrings(8))
				End With

				ReportPrinter.WriteRow(RowValues(1), FieldWidth, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)

				' Resetting on the last row as well leaves the counter at 0 after the loop, so the
				' next page starts with a header.
				If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = _model.CountType.Total Then _linesOnPage = 0

			Next RowIndex

			' Breaks are written once, after all rows.
			ReportPrinter.WriteSectionBreaks(Header)

		End Sub

		Private Sub WriteFittedPage()
			'The next line prevents the problem when it collides with the table size limit.
			If _model.CountType.Total > ReportSettings.MaxRows Then Exit Sub

			ReportSettings.PageLayout.OutputWidth = 6 + _model.CountType.Total

			_linesOnPage = 0

			ReportPrinter.AddSectionEntry(14, 14, _sectionCount, _sections)

			' Holds log(Doses(i)!) for each column, computed once and reused for every row. For
			' example, a dose of 3 gives log 6.
			ReDim _expectedValues2(_model.Columns)

			For ActiveIndex = 1 To _model.Columns
				_expectedValues2(ActiveIndex) = MathHelper.LogGamma(_model.Doses(ActiveIndex) + 1)
			Next ActiveIndex

			' Log-probabilities above e are not exponentiated, and their cells are left empty.
			_expLimit = Math.Exp(1)

			Header.FirstSectionTitle = 1

			For RowIndex = 1 To _model.CountType.Total

				If RowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()

				If _linesOnPage = 0 Then
					Header.TitleRuler = _rulers(9)
					ProgressReporter.DoEvents()

					ReportPrinter.WriteTitleBlock(Header)
					ReportPrinter.ApplyTabStops(_rulers(9), Header)
					ReportPrinter.ApplyFormatting(Header, 1, 1)
					ReportPrinter.WriteSectionTitle(StringTable.GetString(1072047) & ValueFormatter.FormatValue(_model.Margin2, _formatStrings(7)), 0, Header)
					ReportPrinter.WriteBlankLine(Header)

					ReportPrinter.WriteRow("", 0, StringTable.GetString(180489), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, Header)
					ReportPrinter.WriteRow("", 0, StringTable.GetString(654168), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, Header)

					' Shows at most the first five doses; when Columns is below five, the
					' remaining header cells stay unset.
					ReDim RowValues(5)
					For ActiveIndex = 1 To 5
						If ActiveIndex <= _model.Columns Then
							RowValues(ActiveIndex) = _model.Doses(ActiveIndex)
						End If
					Next ActiveIndex
					ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(942393), 0, RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, Header)
					ReportPrinter.ApplyFormatting(Header, 0, 0)

				End If

				_linesOnPage += 1

				ReDim RowValues(7)

				With Rows(RowIndex)
					RowValues(1) = .Index
					_weight = .Weight
					' Weights of zero or less count as 1, which keeps the division below finite
					' and its sign unchanged.
					If _weight <= 0 Then _weight = 1
					' Example: Leverage 6, Weight 2 and Margin2 0.5 give a Coefficient of 1.5.
					Coefficient = .Leverage / _weight * _model.Margin2
					RowValues(2) = ValueFormatter.FormatValue(Coefficient, _formatStrings(9))

					' Log needs a positive argument, so such rows show only the index and the
					' coefficient.
					If Coefficient > 0.0 Then
						_logCoefficient = Math.Log(Coefficient)

						For ActiveIndex = 1 To 5
							If ActiveIndex <= _model.Columns Then
								' log P(k) = -c + k·log c - log k!; with c = 2 and k = 1 this is
								' about -1.307, and Exp turns it into 0.271.
								_lambdaValue = -Coefficient + _model.Doses(ActiveIndex) * _logCoefficient - _expectedValues2(ActiveIndex)
								If _lambdaValue <= _expLimit Then
									_lambdaValue = Math.Exp(_lambdaValue)
									RowValues(ActiveIndex + 2) = ValueFormatter.FormatValue(_lambdaValue, _formatStrings(5))
								End If
							End If
						Next ActiveIndex
					End If

				End With

				ReportPrinter.WriteRow(RowValues(1), FieldWidth, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, RowValues(6), FieldWidth, RowValues(7), FieldWidth, Header)

				If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = _model.CountType.Total Then _linesOnPage = 0

			Next RowIndex

			ReportPrinter.WriteSectionBreaks(Header)

		End Sub

	End Class
End Namespace
