' Prints the symmetric parameter matrix section of the regression report and defines the tab-stop
' rulers that report sections use. BuildMatrixPage sizes the output width from the parameter
' count, fills the shared MatrixPrint settings and hands SymMatrix to MatrixPrinter with ParmNames
' as labels. It lays out that matrix with Rulers(5) and Rulers(6), which InitializeRulers fills,
' so InitializeRulers must run first.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Namespace Reporting

Partial Friend NotInheritable Class RegressionEngine
	
	'+-------------------------------------------------------------+
	'|                                                             |
	'|            Polynomial Regression Variables                  |
	'|                                                             |
	'+-------------------------------------------------------------+
	
	
	Private Sub BuildMatrixPage()
		
		Dim row As Integer
		
		
		'** If extravals should not be printed, then return
		If Group = 0 Then Exit Sub
		
		row = 156
		ReportPrinter.AddSectionEntry(row, 14, SectionCount, Sections)
		
		'* Calculate the Table width
		ReportSettings.PageLayout.OutputWidth = 4 + PlotParms.NumParms
		
		' Lets pending UI events be processed while the report is being built.
		ProgressReporter.DoEvents()
		
		' MatrixPrint is a shared settings record, so it is reset before this section fills in its
		' own values.
		MatrixPrinter.ResetPrintType(MatrixPrint)
		MatrixPrint.Page = Report.Ptt
		MatrixPrint.SectionTitle = Messages(14)
		MatrixPrint.Dbl = DecimalPlaces
		' Six column formats are set to match MaxColumns below.
		For LoopIndex = 1 To 6
			MatrixPrint.ColFormat(LoopIndex) = StringTable.GetString(892355)
		Next LoopIndex
		MatrixPrint.NumHeaders = 1
		' -1 is the legacy True value for these flags.
		MatrixPrint.BoldHeaders = -1
		MatrixPrint.UnderlineHeaders = -1
		MatrixPrint.MatFormat = 1
		' The matrix is square, so with 3 parameters a 3 by 3 grid is printed.
		MatrixPrint.NumRows = PlotParms.NumParms
		MatrixPrint.NumColumns = PlotParms.NumParms
		MatrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
		MatrixPrint.MaxColumns = 6
		MatrixPrint.LabelRuler = Rulers(5)
		MatrixPrint.DataRuler = Rulers(6)
		MatrixPrinter.PrintMatrix(0, MatrixPrint, SymMatrix, ParmNames, ParmNames, ParmNames, Report)
		ReportPrinter.WriteBlankLine(Report)
	End Sub
	
	
	''*+-------------------------------------------------------------+
	''*|                                                             |
	''*|               Polynomial Report Allocation                  |
	''*|                                                             |
	''*+-------------------------------------------------------------+
	
	Private Sub InitializeRulers()
		ReportPrinter.SetRulerSixTabStops(Rulers(1), 2, 0.5, 1.75, 0, 0, 0, 0, 0, _
			0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(2), 7, 0.5, 1, 2, 3, 4, 5, 6, _
			0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(3), 7, 0.5, 1.75, 3, 4.25, 5.25, 6, 7, _
			0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(4), 7, 0.5, 1, 2.25, 3.5, 4.5, 5.5, 6.5, _
			0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(5), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, _
			0, 0, 0, 0, 0, 0, 0)
		' These are the same stop positions as Rulers(5), differing only in the trailing 3 values
		' on the six data stops, so data columns line up under the label ruler's headings.
		ReportPrinter.SetRulerSixTabStops(Rulers(6), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, _
			0, 3, 3, 3, 3, 3, 3)
		ReportPrinter.SetRulerSixTabStops(Rulers(7), 6, 0.5, 1.25, 2.25, 3.5, 4.75, 6, 6.75, _
			0, 0, 0, 0, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(8), 7, 0.5, 2, 3, 4.1, 4.9, 5.75, 6.6, _
			0, 0, 0, 3, 0, 0, 0)
		ReportPrinter.SetRulerSixTabStops(Rulers(9), 7, 0.5, 1, 2.5, 3, 4.5, 5, 6.6, _
			0, 0, 0, 0, 0, 0, 0)
		
		ReportPrinter.SetRulerSixTabStops(Rulers(10), 2, 0.5, 5, 5, 5.5, 5.5, 6, 6.6, _
			0, 0, 0, 0, 0, 0, 0)
	End Sub
End Class
End Namespace
