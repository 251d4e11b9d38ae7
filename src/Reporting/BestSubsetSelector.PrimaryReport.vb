' Runs the diagnostic passes and writes the primary cutoff report, with every step sharing class
' fields rather than parameters. Three loops split groups or active predictors into index ranges
' (StartIndex..Precision or PageCount..SelectedRow) and pass each range to RunDiagnostics.
' WriteAllSections sets CategoryIndex for each group and calls FillPrimaryReport.
' FillPrimaryReport builds a 2x2 table for each cutoff, prints its rates, repeats the headers
' after page breaks and ends with an accumulated trapezoid area.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
	
	Private Sub BuildFiveRowBlocks()
		Rows = 5
		' Splits groups into blocks of five; with 12 groups the ranges are 1-5, 6-10 and 11-12,
		' the last one clamped to GroupCount.
		For Priority = 1 To Data.GroupCount Step Rows
			StartIndex = Priority
			Precision = StartIndex + Rows - 1
			If Precision > Data.GroupCount Then
				Precision = Data.GroupCount
			End If
			Call RunDiagnostics()
		Next Priority
	End Sub
	
	Private Sub ProcessRowsExceptFixed()
		For Priority = 1 To Data.GroupCount
			' Each non-reference group is run alone as a one-element range.
			If Priority <> Data.ReferenceCategory Then
				StartIndex = Priority
				Precision = Priority
				Call RunDiagnostics()
			End If
		Next Priority
	End Sub
	
	Private Sub ProcessThreeRowBlocks()
		FontSize = 3
		For Priority = 1 To Data.GroupCount
			If Priority <> Data.ReferenceCategory Then
				' Active predictors are stepped in threes for each non-reference group; with 7
				' active the ranges are 1-3, 4-6 and 7-7.
				For TotalCount = 1 To SubModel.NumActiveXs Step FontSize
					PageCount = TotalCount
					SelectedRow = PageCount + FontSize - 1
					If SelectedRow > SubModel.NumActiveXs Then
						SelectedRow = SubModel.NumActiveXs
					End If
					Call RunDiagnostics()
				Next TotalCount
			End If
		Next Priority
	End Sub
	
	Private Sub WriteAllSections()
		' FillPrimaryReport takes its category from the CategoryIndex field set by this loop.
		For CategoryIndex = 1 To Data.GroupCount
			Call FillPrimaryReport()
		Next CategoryIndex
	End Sub
	
	Private Sub WriteHeaders()
		ReportPrinter.WriteTitleBlock(Report)
		ReportPrinter.ApplyTabStops(Rulers(1), Report)
		ReportPrinter.ApplyFormatting(Report, 1, 1)
		ReportPrinter.ApplyTabStops(Rulers(16), Report)
		' The title appends the label for the current CategoryIndex, so that field must be set
		' before this runs.
		ReportPrinter.WriteSectionTitle(StringTable.GetString(1150136) & Data.ReportData.Cat(0).C(CategoryIndex), 0, Report)
		ReportPrinter.WriteRow(StringTable.GetString(799954), 0, StringTable.GetString(1109589), 0, StringTable.GetString(1109602), 0, StringTable.GetString(1109615), 0, StringTable.GetString(1109628), 0, StringTable.GetString(1109641), 0, StringTable.GetString(1109664), 0, StringTable.GetString(1109641), 0, StringTable.GetString(220365), 0, "", 0, Report)
		ReportPrinter.WriteRow(StringTable.GetString(1109687), 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(1109700), 0, StringTable.GetString(1109715), 0, StringTable.GetString(1109730), 0, StringTable.GetString(836910), 0, "", 0, Report)
		ReportPrinter.ApplyFormatting(Report, 0, 0)
	End Sub
	
	Private Sub FillPrimaryReport()
		ReportSettings.PageLayout.OutputWidth = 4 + Data.CutoffCount
		Report.TitleRuler = Rulers(4)
		' Phase 0 means headers are due; LowerLimit and Cost start the area trace at the point (1,
		' 1), and Alpha holds the running area.
		Phase = 0
		LowerLimit = 1.0#
		Cost = 1.0#
		Alpha = 0.0#
		Report.FirstSectionTitle = 1
		
		For ColumnCount = 1 To Data.CutoffCount
			
			If Phase = 0 Then
				Call WriteHeaders()
			End If
			
			Phase = 1
			Cell.TruePositives = Data.CutoffCounts(1, CategoryIndex, ColumnCount)
			Cell.FalsePositives = Data.CutoffCounts(0, CategoryIndex, ColumnCount)
			' Missed cases are the category weight minus hits, and true negatives are whatever
			' remains of the overall weight Weights(0).
			Cell.FalseNegatives = Data.Weights(CategoryIndex) - Cell.TruePositives
			Cell.TrueNegatives = Data.Weights(0) - Cell.TruePositives - Cell.FalsePositives - Cell.FalseNegatives
			
			CrossProducts.ComputeRates(Cell)
			
			Intercept = Cell.TruePositives + Cell.TrueNegatives + Cell.FalseNegatives + Cell.FalsePositives
			
			' With an empty table the proportion stays 0 instead of dividing by zero; otherwise it
			' is the share classified positive.
			If Intercept > 0.0# Then
				Intercept = (Cell.TruePositives + Cell.FalsePositives) / Intercept
			End If
			
			' Adds the trapezoid between the previous point (LowerLimit, Cost) and the current
			' point (1 - specificity, sensitivity), using the lower height plus half the
			' difference; from (1, 1) to (0.4, 0.8) this adds 0.6 × 0.9 = 0.54. A negative rate
			' skips the area step and prints the sum as -1.7E+308.
			If Cell.Specificity >= 0.0# And Cell.Sensitivity >= 0.0# Then
				Scale = Cell.Specificity + Cell.Sensitivity
				Baseline = Cell.Sensitivity
				CurrentX = 1.0# - Cell.Specificity
				If Baseline > Cost Then
					Alpha = Alpha + System.Math.Abs(LowerLimit - CurrentX) * (System.Math.Abs(Cost - Baseline) / 2.0# + Cost)
				Else
					Alpha = Alpha + System.Math.Abs(LowerLimit - CurrentX) * (System.Math.Abs(Cost - Baseline) / 2.0# + Baseline)
				End If
				Cost = Baseline
				LowerLimit = CurrentX
			Else
				Scale = -1.7E+308
			End If
			
			ReportPrinter.WriteRow(ValueFormatter.FormatValue(Data.Cutoffs(ColumnCount), NoteText), DefaultIndex, Cell.TruePositives, DefaultIndex, Cell.TrueNegatives, DefaultIndex, Cell.FalseNegatives, DefaultIndex, Cell.FalsePositives, DefaultIndex, ValueFormatter.FormatValue(Cell.Sensitivity, NoteText), DefaultIndex, ValueFormatter.FormatValue(Cell.Specificity, NoteText), DefaultIndex, ValueFormatter.FormatValue(Scale, NoteText), DefaultIndex, ValueFormatter.FormatValue(Intercept, NoteText), DefaultIndex, "", DefaultIndex, Report)
			
			' Once the page limit is passed and cutoffs remain, a page break is flagged and Phase
			' is reset, so fresh headers precede the next row.
			If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit And ColumnCount < Data.CutoffCount Then
				ReportSettings.PageLayout.PageBreakFlag = True
				Phase = 0
			End If
			
		Next ColumnCount
		
		' Closes the section with the accumulated area.
		ReportPrinter.WriteCells(StringTable.GetString(1109755) & ValueFormatter.FormatValue(Alpha, NoteText), 0, Report)
		
		ReportPrinter.WriteBlankLine(Report)
		
	End Sub
	
End Class
End Namespace
