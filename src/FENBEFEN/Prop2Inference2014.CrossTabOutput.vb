' Writes the report for a comparison of two proportions. ComposeReport sets the page width and
' rulers, then writes up to four kinds of output in fixed order: a section table, a summary block
' of comparison figures, variant tables, and finally the cross-tab matrices built by
' BuildCrossTabOutput. BuildCrossTabOutput fills a MatrixPrinter.MatrixSource with one table per
' selected view, labels and footnotes it, then prints it. Both routines share _heModel, _rulers
' and the Profile settings, and they write to the model in call order.
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014


#Region " Variable Declarations "
	' Data Variables

#End Region

#Region " Report Routines "
	''' <summary>
	''' Table slots are numbered by a running index e in a fixed order: counts, row percents,
	''' proportions, total percents. The labelling pass repeats that order so each label matches its
	''' table. For example, with only row percents and total percents on, i is 2, row percents fill
	''' table 1 and total percents fill table 2.
	''' </summary>
	Private Sub BuildCrossTabOutput()
		Dim d As MatrixPrinter.MatrixSource
		Dim i As Integer

		d.ConfigureEmphasis(True, True)
		d.SectionTitle2 = StringTable.GetString(674454)
		d.SectionTreeTitleAdd2 = _crossTab.SectionAddLong
		d.HeaderStyle = _crossTab.Bp(1).ValueLabels
		d.ColumnJustify = _crossTab.ColumnJustifyType
		d.ColumnWidthMode = _crossTab.ColumnWidthType
		d.CustomColumnWidthText = _crossTab.CustomColumnWidthString
		d.HeaderFlag = _crossTab.SplitColumnHeadings
		d.DoubleSpaced = True
		d.CornerLabel = Profile.CornerText
		d.ColumnHeading2 = Profile.ColumnHeadingText

		' Count the tables that were selected
		If Profile.ShowCounts <> 0 Then i += 1
		If Profile.ShowRowPercents <> 0 Then i += 1
		If Profile.ShowProportions <> 0 Then i += 1
		If Profile.ShowTotalPercents <> 0 Then i += 1
		' With no view selected, nothing is allocated or printed, so the settings above are
		' discarded.
		If i = 0 Then Exit Sub

		' Headings and labels below are set at indexes 1 and 2, so this source is indexed from
		' one.
		d.Allocate(i, 2, 2)

		d.RowHeadings(1) = Profile.RowHeading1
		d.RowHeadings(2) = Profile.RowHeading2
		d.ColumnLabels(1) = Profile.ColumnLabel1
		d.ColumnLabels(2) = Profile.ColumnLabel2

		Dim e As Integer = 0

		If Profile.ShowCounts <> 0 Then
			e += 1
			ExportRawValues(d.Tables(e).Cells, d.Tables(e).GrandTotal, d.Tables(e).RowTotals, d.Tables(e).ColumnTotals, True)
		End If

		If Profile.ShowRowPercents <> 0 Then
			e += 1
			FillBasePercentages(d.Tables(e).Cells, d.Tables(e).GrandTotal, d.Tables(e).RowTotals, d.Tables(e).ColumnTotals, True)
		End If

		If Profile.ShowProportions <> 0 Then
			e += 1
			WriteProportionOutput(d.Tables(e).Cells, d.Tables(e).GrandTotal, d.Tables(e).RowTotals, d.Tables(e).ColumnTotals, True)
		End If

		If Profile.ShowTotalPercents <> 0 Then
			e += 1
			FillTotalPercentages(d.Tables(e).Cells, d.Tables(e).GrandTotal, d.Tables(e).RowTotals, d.Tables(e).ColumnTotals, True)
		End If

		e = 0
		' New String(n) {} gives upper bound n, so indexes 1 through TableCount are usable and
		' index 0 stays empty.
		d.RowLabels2 = New String(d.TableCount) {}
		If Profile.ShowCounts <> 0 Then
			e += 1
			d.RowLabels2(e) = StringTable.GetString(623777)
		End If

		If Profile.ShowRowPercents <> 0 Then
			e += 1
			d.RowLabels2(e) = StringTable.GetString(1068536)
		End If

		If Profile.ShowProportions <> 0 Then
			e += 1
			d.RowLabels2(e) = StringTable.GetString(1068561)
		End If

		If Profile.ShowTotalPercents <> 0 Then
			e += 1
			d.RowLabels2(e) = StringTable.GetString(945732)
		End If

		' Footnote
		If Profile.equalv > 0 Then
			d.FooterCount = 1
			d.Footers = New String(d.FooterCount) {}
			' Footer text exists only for values 1 and 2. Both share the same prefix and the
			' formatted sm1 value and differ only in the closing text.
			Select Case Profile.equalv
				Case 1
					d.Footers(1) = StringTable.GetString(1187018) + ValueFormatter.FormatNumberText(CStr(Profile.sm1), False) + StringTable.GetString(1187087)
				Case 2
					d.Footers(1) = StringTable.GetString(1187018) + ValueFormatter.FormatNumberText(CStr(Profile.sm1), False) + StringTable.GetString(1187136)
			End Select
		End If

		' Printing comes last so every table, label and footer is in place first.
		MatrixPrinter.PrintMatrixData(d, _heModel)
	End Sub

	Private Sub ComposeReport()
		_sampleTotal = 0
		' The confidence level is 100 times (1 - Alpha); for example, an Alpha of 0.05 gives 95.
		Profile.ConfidenceLabel = StringTable.GetString(50054) + Format(100.0 * (1.0 - Profile.Test.Alpha), StringTable.GetString(896495)) + StringTable.GetString(29085)

		ReportSettings.PageLayout.OutputWidth = 14
		ReportPrinter.SetRulerSixTabStops(_rulers(2), 7L, 0.5, 1.5, 2.75, 4.0, 5.25, 6.5, 7.0, 0, 0, 0, 0, 0, 0, 0)
		' _rulers(2) must be configured on the line above before it becomes the title ruler.
		_heModel.TitleRuler = _rulers(2)
		ReportSettings.PageLayout.PageBreakFlag = 0
		_heModel.FirstSectionTitle = 1

		If CBool(Records(207).ParagraphValues(0)) Then BuildSectionTable()

		' Summary of the two proportions
		If Profile.ShowSummary <> 0 Then
			ReportPrinter.WriteTitleBlock(_heModel)
			ReportPrinter.ApplyTabStops(_rulers(1), _heModel)
			ReportPrinter.ApplyFormatting(_heModel, 1, 1)
			ReportPrinter.WriteSectionTitle(StringTable.GetString(730718), 0, _heModel)
			ReportPrinter.WriteBlankLine(_heModel)

			ReportPrinter.SetRulerSixTabStops(_rulers(3), 7L, 0.5, 3.0, 3.5, 4.5, 5.5, 6.5, 7.5, 0, 0, 0, 0, 0, 0, 0)
			ReportPrinter.ApplyTabStops(_rulers(3), _heModel)
			ReportPrinter.WriteCells(StringTable.GetString(340278), 0, StringTable.GetString(340963), 0, _heModel)
			ReportPrinter.ApplyFormatting(_heModel, 0, 0)

			' Each ReDim clears the row buffer, so nothing from the previous row carries over.
			' Only elements 1 and 2 are written.
			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187195)
			_rawValues(2) = ValueFormatter.FormatValue(Profile.Proportion1, Profile.ProportionFormat)
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187242)
			_rawValues(2) = ValueFormatter.FormatValue(Profile.Proportion2, Profile.ProportionFormat)
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187289)
			' Absolute difference; for example, proportions of 0.30 and 0.20 give 0.10.
			_rawValues(2) = ValueFormatter.FormatValue(Abs(Profile.Proportion1 - Profile.Proportion2), Profile.ProportionFormat)
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187358)
			' The reciprocal of the difference, for example 1 / 0.10 = 10. A zero difference
			' writes the fallback text instead of dividing.
			If Abs(Profile.Proportion1 - Profile.Proportion2) > 0 Then
				_rawValues(2) = ValueFormatter.FormatValue(1.0 / Abs(Profile.Proportion1 - Profile.Proportion2), Profile.RatioFormat)
			Else
				_rawValues(2) = StringTable.GetString(339768)
			End If
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187427)
			If Profile.Proportion2 > 0 Then
				' The difference relative to the second proportion, for example 0.10 / 0.20 = 0.5.
				' The check on Proportion2 avoids division by zero.
				_rawValues(2) = ValueFormatter.FormatValue(Abs(Profile.Proportion1 - Profile.Proportion2) / Profile.Proportion2, Profile.RatioFormat)
			Else
				_rawValues(2) = StringTable.GetString(339768)
			End If
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187500)
			If Profile.Proportion2 > 0 Then
				' For example, 0.30 / 0.20 = 1.5.
				_rawValues(2) = ValueFormatter.FormatValue(Profile.Proportion1 / Profile.Proportion2, Profile.RatioFormat)
			Else
				_rawValues(2) = StringTable.GetString(339768)
			End If
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReDim _rawValues(7)
			_rawValues(1) = StringTable.GetString(1187539)
			If Profile.Denominator1 <> 0 And Profile.Denominator2 <> 0 Then
				' Product of the numerators over the product of the denominators. For example,
				' 3/10 and 2/10 give 6/100 = 0.06.
				_rawValues(2) = ValueFormatter.FormatValue(Profile.Numerator1 * Profile.Numerator2 / (Profile.Denominator1 * Profile.Denominator2), Profile.RatioFormat)
			Else
				_rawValues(2) = StringTable.GetString(339768)
			End If
			ReportPrinter.WriteCells(_rawValues(1), 0, _rawValues(2), 0, _heModel)

			ReportPrinter.WriteBlankLine(_heModel)
			ReportPrinter.WriteBlankLine(_heModel)
		End If

		If Profile.ShowVariants <> 0 Then
			' Each variant table is written independently and in index order, 0 through 3.
			If Profile.ShowVariant0 <> 0 Then BuildVariantTable(0)
			If Profile.ShowVariant1 <> 0 Then BuildVariantTable(1)
			If Profile.ShowVariant2 <> 0 Then BuildVariantTable(2)
			If Profile.ShowVariant3 <> 0 Then BuildVariantTable(3)
		End If

		' The cross-tab comes last, after any summary and variant tables.
		If Profile.ShowCrossTab <> 0 Then BuildCrossTabOutput()
	End Sub
#End Region

End Class
End Namespace
