' Writes one report section: a title block, a three-row column header, a result row computed from
' two columns' means, and, when Chi is nonzero and both columns have measures, a summary table.
' The result row scales two bounds into distances, passes them through NormalDistribution.TCdf,
' and ends with a pass/fail cell. TieCount carries that outcome into the summary text, so the
' comparison must run before the summary is built.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder
#Region "PrintingBS"
	''' <summary>
	''' Cells of the result row; the ReDim below, without Preserve, discards values from any earlier
	''' call.
	''' </summary>
	Private _cellValues As Object()
#End Region

	Private Sub WriteEquivalenceTStatistics()
		HeData.FirstSectionTitle = 1
		' Chi selects 18 or 8 here and also gates the summary table at the end.
		ReportSettings.PageLayout.TitleNumBumpAtLevel = If(Chi <> 0, 18, 8)
		HeData.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(HeData)
		ReportPrinter.SetRulerSevenTabStops(_rulers(6), 8, 0.5, 2.8, 3.4, 4.2, 5.1, 5.6, 6.3, 7.4, 0, 1, 1, 1, 1, 1, 1, 1)
		ReportPrinter.ApplyTabStops(_rulers(6), HeData)
		' This formatting covers only the three header rows; it is reset to (0, 0) before the
		' result row.
		ReportPrinter.ApplyFormatting(HeData, 1, 1)
			ReportPrinter.WriteSection(StringTable.GetString(636931), 0, HeData)
			ReportPrinter.WriteBlankLine(HeData)

			ReportPrinter.WriteRow("", 0, StringTable.GetString(683996), 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)
			ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(962660), 0, HeData)
			ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(804633), 0, StringTable.GetString(463142), 0, StringTable.GetString(800643), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)

			ReportPrinter.ApplyFormatting(HeData, 0, 0)

		' Each average pairs one mean from each column, so Theta - _centerX is the difference
		' printed in cell 4.
		_centerX = (_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2
		Theta = (_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2
		' With DegreesOfFreedom nonzero the bounds are percentages of _centerX: for _centerX 50,
		' Tolerance 20 and LowerBound -20, Sigma is 10 and ZScore -10.
		If DegreesOfFreedom <> 0 Then
			Sigma = _centerX * (Tolerance / 100)
			ZScore = _centerX * (LowerBound / 100)
		Else
			Sigma = Tolerance
			ZScore = LowerBound
		End If
		' Continuing the example with Theta 52 and ScaleStep 4: Eta = (2 + 10) / 4 = 3 and Lambda
		' = (2 - 10) / 4 = -2.
		Eta = (Theta - _centerX - ZScore) / SecondSample.ScaleStep
		Lambda = (Theta - _centerX - Sigma) / SecondSample.ScaleStep

		' Eta is negated and Lambda is not, matching the pass test below, which needs Eta high and
		' Lambda low; Slope keeps the larger result.
		_leftEdge = NormalDistribution.TCdf(-Eta, SecondSample.Threshold)
		_rightEdge = NormalDistribution.TCdf(Lambda, SecondSample.Threshold)

		Slope = System.Math.Max(_leftEdge, _rightEdge)

		' Taking the absolute value makes the sign returned by TQuantile irrelevant to the
		' comparison below.
		Epsilon = System.Math.Abs(NormalDistribution.TQuantile(_currentValue, SecondSample.Threshold))

		' Index 0 is never filled. The cell numbers do not match printed column order. The WriteRow
		' call below decides the order.
		ReDim _cellValues(8)
		_cellValues(1) = ValueFormatter.FormatValue(ZScore, FileName) & StringTable.GetString(966088) & _columns(2).Label & StringTable.GetString(973951) & _columns(1).Label & StringTable.GetString(966081) & ValueFormatter.FormatValue(Sigma, FileName)
		_cellValues(4) = ValueFormatter.FormatValue(Theta - _centerX, FileName)
		_cellValues(8) = ValueFormatter.FormatValue(SecondSample.ScaleStep, VariableName)

		_cellValues(2) = ValueFormatter.FormatValue(Eta, GroupName)
		_cellValues(3) = ValueFormatter.FormatValue(Lambda, GroupName)
		_cellValues(5) = ValueFormatter.FormatValue(SecondSample.Threshold, StringTable.GetString(5586))
		_cellValues(7) = ValueFormatter.FormatValue(Slope, FirstLabel)

		' Both conditions must hold. In the example, with Epsilon 2.5, Eta 3 passes but Lambda -2
		' is not below -2.5, so TieCount becomes 0.
		If Eta > Epsilon And Lambda < -Epsilon Then
			_cellValues(6) = StringTable.GetString(199614)
			TieCount = 1
		Else
			_cellValues(6) = StringTable.GetString(199621)
			TieCount = 0
		End If
		ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(4), Offset2, _cellValues(8), Offset2, _cellValues(2), 0, _cellValues(3), 0, _cellValues(5), Offset2, _cellValues(7), Offset2, _cellValues(6), Offset2, HeData)

		'-------------------------------------------------------------------------------
		If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Not (Chi = 0) Then

				'-------------------------------------------------------------------------------

				ReDim Categories(1)
				' Categories gets two slots but only index 1 is filled with the joined text.
				Categories(1) = StringTable.GetString(973956)
				Categories(1) &= StringTable.GetString(974441)
				Categories(1) &= StringTable.GetString(974771)
				Categories(1) &= StringTable.GetString(975035)
				Categories(1) &= StringTable.GetString(974306)
				Categories(1) &= StringTable.GetString(972898)

				' TieCount picks the strings, so this text agrees with the pass/fail cell.
				If TieCount = 1 Then
					Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(974383), StringTable.GetString(5586))
					Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(975044), StringTable.GetString(5586))
				Else
					Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568293), StringTable.GetString(974402), StringTable.GetString(5586))
					Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568477), StringTable.GetString(975392), StringTable.GetString(5586))
				End If

				' Appends both measure counts, _currentValue and the two TCdf results.
				Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))
				Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))
				Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue), "")
				Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(885231), ValueFormatter.FormatValue(_leftEdge, FirstLabel), "")
				Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967686), ValueFormatter.FormatValue(_rightEdge, FirstLabel), "")

				PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
		End If

		 '-------------------------------------------------------------------------------
		ReportPrinter.WriteSectionBreaks(HeData)
	End Sub

End Class
End Namespace
