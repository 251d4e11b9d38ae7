' Sets up twelve stored-value groups and writes a report that lists them and fills their columns
' with per-row results. SetupColumns fixes each group's column count, then hands storage and
' headers to ColumnWriter.DefineColumns; any error text it leaves is moved into _model.Model.
' BuildReport reads each group's Active flag, FCol, LCol and NCols from _model.Storage.SV. It
' first prints a paged listing of active groups. It then derives values per row and writes them
' into active groups 1 to 11. Last, it writes the XXI matrix into group 12.
Namespace Reporting
Partial Friend NotInheritable Class ReportWriter

	Private Sub SetupColumns()
		' Twelve groups, matching the 1 to 12 cases of the Select below.
		_model.Storage.NumSV = 12
		_model.Storage.IDstr = StringTable.GetString(1183391)
		_model.Storage.RtOffset = 16
		_model.Storage.FirstCol = 50
		_model.Storage.DesCol = 51
		' The upper bound is NumSV, so indices 1 to 12 are used and element 0 is not.
		ReDim _model.Storage.NCols(_model.Storage.NumSV)
		For ActiveIndex = 1 To _model.Storage.NumSV
			Select Case ActiveIndex
				Case 1
					' One column per X without the intercept; for example, NumXs 4 with Intercept
					' 1 gives 3 columns.
					_model.Storage.NCols(ActiveIndex) = _model.ModelType.NumXs - _model.ModelType.Intercept
				Case 2 To 11
					_model.Storage.NCols(ActiveIndex) = 1
				Case 12
					' Group 12 is NumXs wide because it receives each row of the square XXI matrix
					' at the end of BuildReport.
					_model.Storage.NCols(ActiveIndex) = _model.ModelType.NumXs
			End Select
		Next
		ColumnWriter.DefineColumns(_model.Storage, _columnHeaders, _dataColumns)
		' The message is cleared after it is copied, so a later check does not report it again.
		If Len(_model.Storage.ErrStr) > 0 Then
			_model.Model = _model.Storage.ErrStr
			_model.Storage.ErrStr = ""
			Exit Sub
		End If
	End Sub

	Private Sub BuildReport()
		Dim value As Double
		' With no active groups nothing is written, not even the listing.
		If _model.Storage.NumSVC = 0 Then
			Exit Sub
		End If
		_linesOnPage = 0
		ColumnIndex = 0
		Header.FirstSectionTitle = 1
		For ActiveIndex = 1 To _model.Storage.NumSV
			With _model.Storage.SV(ActiveIndex)
				If .Active = 1 Then
					' A zero line count starts a new page with the title block and two header
					' rows, which count as 5 lines.
					If _linesOnPage = 0 Then
						ReportSettings.PageLayout.OutputWidth = 5 + _model.Storage.NumSVC
						Header.TitleRuler = _rulers(4)
						ReportPrinter.WriteTitleBlock(Header)
						ReportPrinter.ApplyTabStops(_rulers(1), Header)
						ReportPrinter.ApplyFormatting(Header, 1, 1)
						ReportPrinter.WriteSectionTitle(StringTable.GetString(582578), 0, Header)
						ReportPrinter.AddSectionEntry(35, 35, _sectionCount, _sections)
						ReportPrinter.ApplyTabStops(_rulers(12), Header)
						ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, Header)
						ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, Header)
						_linesOnPage = 5
						ReportPrinter.ApplyFormatting(Header, 0, 0)
					End If
					ReDim RowValues(3)
					RowValues(1) = .Name
					RowValues(2) = ReportSettings.Columns(.FCol)
					' The third cell is filled only for multi-column groups; otherwise it keeps
					' the value ReDim reset it to.
					If .LCol > .FCol Then
						RowValues(3) = ReportSettings.Columns(.LCol)
					End If
					ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, Header)
					_linesOnPage += 1
					ColumnIndex += 1
					' The counter is reset only when active groups remain, so a full last page
					' does not start an empty header page.
					If _linesOnPage >= ReportSettings.PageLayout.PageLimit And ColumnIndex < _model.Storage.NumSVC Then
						_linesOnPage = 0
					End If
				End If
			End With
		Next
		ReportPrinter.WriteCells(StringTable.GetString(895660), 0, Header)
		ReportPrinter.WriteBlankLine(Header)
		For RowIndex = 1 To _model.CountType.Total
			' Every 50th row yields to DoEvents so the interface stays responsive on long runs.
			If RowIndex Mod 50 = 0 Then
				ProgressReporter.DoEvents()
			End If
			If _model.CountType.Total > 0 Then
				With Rows(RowIndex)
					' Factor is the quadratic form of Targets with XXI over the active Xs. For
					' Leverage 10, Ceiling 2 and Factor 0.04, Root is 0.2 and the limits are 6 and
					' 14.
					MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, .Targets, _subModel.XXI, Factor)
					Root = Math.Sqrt(Math.Abs(Factor))
					LowerLimit = .Leverage - _model.Ceiling * .Leverage * Root
					UpperLimit = .Leverage + _model.Ceiling * .Leverage * Root
					ScaledProduct = .Leverage * Factor
					' With Leverage 2 and Factor 0.1, ScaledProduct is 0.2 and RootTerm is about
					' 0.894.
					RootTerm = Math.Sqrt(Math.Abs(1 - ScaledProduct))
					' LowerBound and Ratio keep this marker when RootTerm is 0 or when their
					' inputs already hold it.
					LowerBound = -1.7E+308
					Ratio = -1.7E+308
					If RootTerm > 0 Then
						If .Tolerance <> -1.7E+308 Then
							LowerBound = .Tolerance * _model.Minimum / RootTerm
						End If
						If .Dispersion <> -1.7E+308 Then
							Ratio = .Dispersion / RootTerm
						End If
					End If
					For ActiveIndex = 1 To _model.Storage.NumSV
						If _model.Storage.SV(ActiveIndex).Active = 1 Then
							Select Case ActiveIndex
								Case 1
									For ColumnIndex = 1 To _model.Storage.SV(ActiveIndex).NCols
										' The Intercept offset skips the intercept entry of
										' Targets, so group 1 column j gets Targets(j +
										' Intercept).
										CellWriter.WriteNumber(.Targets(ColumnIndex + _model.ModelType.Intercept), RowIndex, _model.Storage.SV(ActiveIndex).FCol + ColumnIndex - 1)
									Next
								Case 2
									CellWriter.WriteNumber(.Leverage, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
								Case 3
									' Groups 3 and 7 to 10 write the marker unless Steps, Rank and
									' Flags are all zero; groups 2, 4, 5, 6 and 11 are always
									' written.
									If .Steps = 0 And .Rank = 0 And .Flags = 0 Then
										CellWriter.WriteNumber(.Gradient, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									Else
										value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									End If
								Case 4
									CellWriter.WriteNumber(LowerLimit, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
								Case 5
									CellWriter.WriteNumber(UpperLimit, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
								Case 6
									CellWriter.WriteNumber(Root, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
								Case 7
									If .Steps = 0 And .Rank = 0 And .Flags = 0 Then
										If .Tolerance <> -1.7E+308 Then value = .Tolerance * _model.Minimum Else value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									Else
										value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									End If
								Case 8
									If .Steps = 0 And .Rank = 0 And .Flags = 0 Then
										CellWriter.WriteNumber(.Dispersion, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									Else
										value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									End If
								Case 9
									If .Steps = 0 And .Rank = 0 And .Flags = 0 Then
										CellWriter.WriteNumber(LowerBound, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									Else
										value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									End If
								Case 10
									If .Steps = 0 And .Rank = 0 And .Flags = 0 Then
										CellWriter.WriteNumber(Ratio, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									Else
										value = -1.7E+308
										CellWriter.WriteNumber(value, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
									End If
								Case 11
									CellWriter.WriteNumber(ScaledProduct, RowIndex, _model.Storage.SV(ActiveIndex).FCol)
							End Select
						End If
					Next
				End With
			End If
		Next
		' Group 12 is written once, after all rows, using the matrix row number as the report row.
		ActiveIndex = 12
		If _model.Storage.SV(ActiveIndex).NCols > 0 And _model.Storage.SV(ActiveIndex).Active = 1 Then
			For RowIndex = 1 To _model.ModelType.NumXs
				For ColumnIndex = 1 To _model.ModelType.NumXs
					CellWriter.WriteNumber(_subModel.XXI(RowIndex, ColumnIndex), RowIndex, _model.Storage.SV(ActiveIndex).FCol + ColumnIndex - 1)
				Next
			Next
		End If
	End Sub
End Class
End Namespace
