' Writes the regression report's matrix tables: a per-plot table of values, a descriptive summary
' per plot, a table printed from DataMatrix and a table of weights with the design matrix turned
' sideways. Every method follows the same order. It registers a section, calls ResetPrintType on
' the shared MatrixPrinter, then sets page, title, column formats and sizes. It fills label and
' value arrays that are indexed from 1, with slot 0 unused, calls PrintMatrix and writes a blank
' line. The table arrays are class fields reused by each report.
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

#Region "Regression Reports"


	Private Sub PrintCorrelationTable()
        ' Registers the section in SectionList before printing, so the table appears in the
        ' section list under TableNumber.
        ReportPrinter.AddSectionEntry(63, 63, TableNumber, SectionList)
		ReportSettings.PageLayout.OutputWidth = 4 + CountPlots
        ' Resetting first clears printer settings left by the previous table, so each property set
        ' below starts from a known state.
        Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
		MatrixPrinter.Page = ReportHeader.Ptt
		MatrixPrinter.SectionTitle = Messages(63)
		MatrixPrinter.Dbl = ZeroValue
		' Format Columns
		For RowCursor = 1 To 6
			MatrixPrinter.ColFormat(RowCursor) = FormatSpecs(5)
		Next

		' Load the Settings
		MatrixPrinter.NumHeaders = 1
		MatrixPrinter.BoldHeaders = True
		MatrixPrinter.UnderlineHeaders = True
        MatrixPrinter.MatFormat = 1
		MatrixPrinter.NumRows = CountPlots + 1
        MatrixPrinter.NumColumns = MaxIndex
        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		ProgressReporter.DoEvents()
		' MaxColumns caps the columns printed per block, while NumColumns is the full count to
		' print.
		MatrixPrinter.MaxColumns = 6
		MatrixPrinter.LabelRuler = RulerList(2)
		MatrixPrinter.DataRuler = RulerList(2)
		MatrixPrinter.CornerText1 = StringTable.GetString(1246128)
		ReDim TextRow(0 To CountPlots + 1)
		' Row r of the table shows Results(r - 1), so CountPlots + 1 rows cover Results(0) through
		' Results(CountPlots).
		For RowCursor = 1 To CountPlots + 1

			PreviousIndex = RowCursor - 1
			' Values that are zero or at least 1E-08 go through FormatValue with FormatSpecs(2).
			' Negative values and tiny positives such as 5E-09 are assigned as they are and take
			' the default conversion to text.
			If Results(PreviousIndex).CurrentRow >= 1E-08 Or Results(PreviousIndex).CurrentRow = CDbl(0) Then
                TextRow(RowCursor) = ValueFormatter.FormatValue(Results(PreviousIndex).CurrentRow, FormatSpecs(2))
            Else
                TextRow(RowCursor) = Results(PreviousIndex).CurrentRow
            End If
        Next RowCursor
		ReDim TableRowLabels(0 To MaxIndex)
		For RowCursor = 1 To MaxIndex
			' MapIndex picks which factor names each column, so column order follows MapIndex
			' rather than the order in Factors.
			TableRowLabels(RowCursor) = Factors(MapIndex(RowCursor)).VarName
		Next RowCursor
		ReDim TableValues(0 To CountPlots + 1, 0 To MaxIndex)
		For MatrixRowIndex = 1 To CountPlots + 1
			For RowCursor = 1 To MaxIndex
				' Copies Values(1..MaxIndex) of each result straight across, one result per table
				' row.
				TableValues(MatrixRowIndex, RowCursor) = Results(MatrixRowIndex - 1).Values(RowCursor)
			Next RowCursor
		Next MatrixRowIndex

        Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, TableValues, TextRow, TableRowLabels, GroupNames, ReportHeader)
		ReportPrinter.WriteBlankLine(ReportHeader)
		' Set Dimensions to Zero so garbage is NOT carried forward into the next report!
		Array.Clear(TableValues, 0, TableValues.Length)

	End Sub


	Private Sub PrintDescriptiveTable()
        ReportPrinter.AddSectionEntry(29, 29, TableNumber, SectionList)
		ReportSettings.PageLayout.OutputWidth = 4 + CountPlots
        Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
		MatrixPrinter.Page = ReportHeader.Ptt
		MatrixPrinter.SectionTitle = Messages(29)
		MatrixPrinter.Dbl = ZeroValue
        MatrixPrinter.ColFormat(1) = FormatSpecs(3)
        MatrixPrinter.ColFormat(2) = FormatSpecs(4)
        MatrixPrinter.ColFormat(3) = FormatSpecs(1)
        MatrixPrinter.ColFormat(4) = FormatSpecs(5)
        MatrixPrinter.ColFormat(5) = FormatSpecs(5)

		' Load the Settings
		MatrixPrinter.NumHeaders = 1
		MatrixPrinter.BoldHeaders = True
		MatrixPrinter.UnderlineHeaders = True
        MatrixPrinter.MatFormat = 1
		MatrixPrinter.NumRows = CountPlots + 1
        MatrixPrinter.NumColumns = 5
        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		ProgressReporter.DoEvents()
		MatrixPrinter.MaxColumns = 6
		MatrixPrinter.LabelRuler = RulerList(2)
		MatrixPrinter.DataRuler = RulerList(2)
		MatrixPrinter.CornerText1 = StringTable.GetString(1246128)
		ReDim TextRow(0 To CountPlots + 1)
		For RowCursor = 1 To CountPlots + 1

			PreviousIndex = RowCursor - 1
			If Results(PreviousIndex).CurrentRow >= 1E-08 Or Results(PreviousIndex).CurrentRow = CDbl(0) Then
                TextRow(RowCursor) = ValueFormatter.FormatValue(Results(PreviousIndex).CurrentRow, FormatSpecs(2))
            Else
                TextRow(RowCursor) = Results(PreviousIndex).CurrentRow
            End If
        Next RowCursor
		' Five fixed columns: estimate, standard error, sum of squares, mean and maximum.
		ColumnCount = 5
		ReDim TableRowLabels(0 To ColumnCount)
		TableRowLabels(1) = StringTable.GetString(836215)
		TableRowLabels(2) = StringTable.GetString(843224)
		TableRowLabels(3) = StringTable.GetString(1182199)
		TableRowLabels(4) = StringTable.GetString(1182206)
		TableRowLabels(5) = StringTable.GetString(1182221)
		ReDim TableValues(0 To CountPlots + 1, 0 To ColumnCount)
		For MatrixRowIndex = 1 To CountPlots + 1
			RowSlot = MatrixRowIndex - 1
			With Results(RowSlot)
				TableValues(MatrixRowIndex, 1) = .Estimate
				TableValues(MatrixRowIndex, 2) = .StdError
				RowSumSquares = 0
				' The maximum is seeded from Values(1), not from zero, so all-negative rows still
				' report their true largest value. This needs MaxIndex of at least 1.
				RowMax = .Values(1)
				RowSum = 0
				For RowCursor = 1 To MaxIndex
					CellNumber = .Values(RowCursor)
					RowSum += CellNumber
					If RowMax < CellNumber Then
						RowMax = CellNumber
					End If
					' The sum of squares is taken over Fitted, while the sum and maximum are taken
					' over Values. For example, Fitted = {1, 2} gives 5.
					RowSumSquares += .Fitted(RowCursor) ^ 2
				Next RowCursor
				TableValues(MatrixRowIndex, 3) = RowSumSquares
				' Example: Values = {2, 5, 3} with MaxIndex 3 gives a sum of 10, a mean of about
				' 3.33 and a maximum of 5.
				TableValues(MatrixRowIndex, 4) = RowSum / MaxIndex
				TableValues(MatrixRowIndex, 5) = RowMax
			End With
		Next MatrixRowIndex

        Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, TableValues, TextRow, TableRowLabels, GroupNames, ReportHeader)
		ReportPrinter.WriteBlankLine(ReportHeader)
		' Set Dimensions to Zero so garbage is NOT carried forward into the next report!
		Array.Clear(TableValues, 0, TableValues.Length)

	End Sub


	Private Sub BuildBlankTable()
        ' Unlike the other tables, the section entry and the title use different message numbers,
        ' 156 and 12.
        ReportPrinter.AddSectionEntry(156, 12, TableNumber, SectionList)
		ReportSettings.PageLayout.OutputWidth = 4 + TargetIndex
		Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
		MatrixPrinter.Page = ReportHeader.Ptt
		MatrixPrinter.SectionTitle = Messages(12)
		MatrixPrinter.Dbl = ZeroValue
		' Format Columns
		For RowCursor = 1 To 6
			' All six column formats come from one string table entry rather than from
			' FormatSpecs.
			MatrixPrinter.ColFormat(RowCursor) = StringTable.GetString(892355)
		Next
		' Load the Settings
		MatrixPrinter.NumHeaders = 1
		MatrixPrinter.BoldHeaders = True
		MatrixPrinter.UnderlineHeaders = True
        MatrixPrinter.MatFormat = 1
        MatrixPrinter.NumRows = TargetIndex
        MatrixPrinter.NumColumns = TargetIndex
        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		MatrixPrinter.MaxColumns = 6
		MatrixPrinter.LabelRuler = RulerList(2)
		MatrixPrinter.DataRuler = RulerList(2)
        ' DataMatrix is printed as it is, with GroupNames supplying the row text and both label
        ' sets. Nothing is cleared afterwards, because no working array is filled here.
        Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, DataMatrix, GroupNames, GroupNames, GroupNames, ReportHeader)
		ReportPrinter.WriteBlankLine(ReportHeader)
	End Sub


	Private Sub BuildFixedColumnTable()

		ReportSettings.PageLayout.OutputWidth = 4 + TargetIndex

        Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
        LastRowIndex = MaxIndex
		MatrixPrinter.SectionTitle = Messages(79)

        ReportPrinter.AddSectionEntry(158, 79, TableNumber, SectionList)

		MatrixPrinter.Page = ReportHeader.Ptt

		MatrixPrinter.Dbl = ZeroValue
		' Column 1 is the fixed column that holds each row's weight, so data columns are shifted
		' right by FixedColumn.
		MatrixPrinter.FixedColumn = 1
		MatrixPrinter.FixedColumnLabel1 = Messages(77)
		MatrixPrinter.FixedColumnFormat = StringTable.GetString(892374)

		' Load the Settings
		MatrixPrinter.NumRows = LastRowIndex
		MatrixPrinter.NumColumns = LastRowIndex
        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
		MatrixPrinter.MaxColumns = 5
		MatrixPrinter.ColFormat(1) = FormatSpecs(6)
		MatrixPrinter.ColFormat(2) = FormatSpecs(6)
		MatrixPrinter.ColFormat(3) = FormatSpecs(6)
		MatrixPrinter.ColFormat(4) = FormatSpecs(6)
		MatrixPrinter.ColFormat(5) = FormatSpecs(6)
		MatrixPrinter.NumHeaders = 1
		MatrixPrinter.BoldHeaders = True
		MatrixPrinter.UnderlineHeaders = True
        MatrixPrinter.MatFormat = 1
		MatrixPrinter.LabelRuler = RulerList(3)
		MatrixPrinter.DataRuler = RulerList(3)
		MatrixPrinter.CornerText1 = Messages(74)

		ReDim PercentLabels(0 To LastRowIndex)
		ReDim FooterLabels(0 To LastRowIndex)
		' ReDim without Preserve zero-fills the table. Rows whose weight is not positive therefore
		' print zeros in the data columns.
		ReDim PercentTable(0 To LastRowIndex, 0 To 1 + LastRowIndex)

		For ColumnIndexEnd = 1 To LastRowIndex
            If ColumnIndexEnd = 1 + MaxIndex Then
                FooterLabels(ColumnIndexEnd) = Messages(32)
            Else
                FooterLabels(ColumnIndexEnd) = GroupNames(ColumnIndexEnd)
            End If
            ' Row labels are the plain row numbers, such as "1", "2" and "3".
            PercentLabels(ColumnIndexEnd) = VB.Format(ColumnIndexEnd)
            PercentTable(ColumnIndexEnd, 1) = Weights(ColumnIndexEnd)
            For ColumnIndexStart = 1 To LastRowIndex
                If Weights(ColumnIndexStart) > CDbl(0) Then
                    ' The design matrix is transposed into the table. With LastRowIndex 3,
                    ' DesignMatrix(2, 3) lands in PercentTable(3, 3), which is row 3, data column
                    ' 2 after the fixed column.
                    PercentTable(ColumnIndexStart, ColumnIndexEnd + MatrixPrinter.FixedColumn) = DesignMatrix(ColumnIndexEnd, ColumnIndexStart)
                End If
            Next ColumnIndexStart
        Next ColumnIndexEnd

        Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, PercentTable, PercentLabels, FooterLabels, FooterLabels, ReportHeader)

		' Set Dimensions to Zero so garbage is NOT carried forward into the next report!
		Array.Clear(FooterLabels, 0, FooterLabels.Length)
		Array.Clear(PercentLabels, 0, PercentLabels.Length)

		ReportPrinter.WriteBlankLine(ReportHeader)

	End Sub

#End Region 'Regression Reports 

End Class
End Namespace
