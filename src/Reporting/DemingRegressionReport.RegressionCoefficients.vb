' Writes the coefficient table for grouping level d of a Deming regression into the shared
' Document. It sets the page width and title formatting, writes a section title and four header
' rows, then an intercept row and a slope row taken from Regression.Group(d). After the table it
' writes a t-value and degrees-of-freedom line, a caption, and the fitted equation. Regression and
' its group d must be populated before the call, and the method overwrites the class-level
' RowValues buffer.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
	Partial Friend NotInheritable Class DemingRegressionReport

		Private Sub WriteRegressionCoefficients(ByVal d As Integer)
			Dim title As String
			Dim groupText As String

			ReportSettings.PageLayout.OutputWidth = 15
			Document.TitleRuler = Rulers(1)
			Call ReportPrinter.WriteTitleBlock(Document)
			Call ReportPrinter.ApplyFormatting(Document, 1, 1)
			Call ReportPrinter.ApplyTabStops(Rulers(3), Document)
			Document.FirstSectionTitle = 1
			title = StringTable.GetString(714146)
			' With zero or one grouping level the title stands alone. Otherwise it gets the
			' grouping variable text and the formatted label of level d appended.
			If Regression.NumGroupingLevels <= 1 Then
				groupText = ""
			Else
				groupText = StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False)
			End If
			Call ReportPrinter.WriteSectionTitle(title & groupText, 0, Document)
			Call ReportPrinter.ApplyTabStops(Rulers(3), Document)
			Call ReportPrinter.ApplyFormatting(Document, 1, 0)
			Call ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(340985), 0, StringTable.GetString(714068), 0, StringTable.GetString(119935), 0, "", 0, "", 0, Document)
			' The confidence-limit headings embed 100 * (1 - Alpha_CI). For example, Alpha_CI =
			' 0.05 gives "95".
			Call ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(951361), 0, StringTable.GetString(894117), 0, StringTable.GetString(119935), 0, _
			                          StringTable.GetString(416322) & CStr(100 * (1 - Regression.Alpha_CI)) & StringTable.GetString(29085), 0, _
			                          StringTable.GetString(416393) & CStr(100 * (1 - Regression.Alpha_CI)) & StringTable.GetString(29085), 0, Document)
			Call ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(821983), 0, StringTable.GetString(894136), 0, StringTable.GetString(119935), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, Document)
			Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(951488), 0, StringTable.GetString(999986), 0, StringTable.GetString(797856), 0, StringTable.GetString(1000005), 0, StringTable.GetString(1000005), 0, Document)
			Call ReportPrinter.ApplyFormatting(Document, 0, 0)
			With Regression.Group(d)
				' RowValues is shared class state, resized here to indices 0 through 6. Only
				' indices 1 to 6 are filled, one per table column.
				ReDim RowValues(6)
				RowValues(1) = StringTable.GetString(387269)
				RowValues(2) = ValueFormatter.FormatValue(.Beta(0), DecimalFormat.Beta)
				RowValues(3) = ValueFormatter.FormatValue(.BetaSE(0), DecimalFormat.SD)
				' DF is stored without formatting and relies on implicit conversion, which Option
				' Strict Off allows.
				RowValues(4) = .DF
				RowValues(5) = ValueFormatter.FormatValue(.BetaLCL(0), DecimalFormat.Beta)
				RowValues(6) = ValueFormatter.FormatValue(.BetaUCL(0), DecimalFormat.Beta)
				Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, Document)
				RowValues(1) = StringTable.GetString(1000028) & XVarText & StringTable.GetString(36888)
				' A slope label longer than 15 characters is written on a line of its own. The
				' slope row's first cell is then blank, so no label wider than 15 characters goes
				' into the table's first column.
				If Len(RowValues(1)) > 15 Then
					Call ReportPrinter.WriteCells(RowValues(1), 0, Document)
					RowValues(1) = ""
				End If
				RowValues(2) = ValueFormatter.FormatValue(.Beta(1), DecimalFormat.Beta)
				RowValues(3) = ValueFormatter.FormatValue(.BetaSE(1), DecimalFormat.SD)
				RowValues(4) = .DF
				RowValues(5) = ValueFormatter.FormatValue(.BetaLCL(1), DecimalFormat.Beta)
				RowValues(6) = ValueFormatter.FormatValue(.BetaUCL(1), DecimalFormat.Beta)
				Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, Document)
				Call ReportPrinter.WriteBlankLine(Document)
				' Which of two strings follows the t-value depends on Deming_DF_Type: one is used
				' for Classic and the other for any other kind.
				Call ReportPrinter.WriteCells(StringTable.GetString(1000043) & ValueFormatter.FormatValue(.TValue_CI, DecimalFormat.TS) & StringTable.GetString(1000156) & _
				                              If(Regression.Deming_DF_Type = Global.Reporting.Regression.DfKind.Classic, StringTable.GetString(999585), StringTable.GetString(999578)) & _
				                              StringTable.GetString(567839) & CStr(.DF) & StringTable.GetString(1000171), 0, Document)
				Call ReportPrinter.WriteBlankLine(Document)
				Call ReportPrinter.ApplyFormatting(Document, 1, 1)
				Call ReportPrinter.WriteCells(StringTable.GetString(924942), 0, Document)
				Call ReportPrinter.ApplyFormatting(Document, 0, 0)
				' The coefficients are printed with plain CStr rather than the report's decimal
				' formats. The slope's sign chooses the joining string, and its absolute value is
				' printed. For example, Beta(1) = -0.5 uses the second string followed by "0.5". A
				' slope of exactly 0 also takes the second branch.
				Call ReportPrinter.WriteCells(StringTable.GetString(567825) & CStr(.Beta(0)) & If(.Beta(1) > 0, StringTable.GetString(339469), StringTable.GetString(1743)) & CStr(Math.Abs(.Beta(1))) & StringTable.GetString(1000212), 0, Document)
				Call ReportPrinter.WriteBlankLine(Document)
				Call ReportPrinter.WriteBlankLine(Document)
			End With
		End Sub
	End Class
End Namespace
