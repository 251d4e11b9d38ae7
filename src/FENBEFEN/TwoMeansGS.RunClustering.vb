' Formats the report at zero values, writes one labelled cell, then formats again with both values
' set to one.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

	Private Sub RunClustering()
		Dim c As Integer = 0
		Dim r As Integer = 0
		ReportPrinter.ApplyFormatting(_report, c, r)
		' Label text comes from StringTable with CurrentIndex appended as text.
		ReportPrinter.WriteCells(StringTable.GetString(1329657) & CurrentIndex.ToString, 0, _report)
		r = 1
		c = 1
		ReportPrinter.ApplyFormatting(_report, r, c)
	End Sub
End Class
End Namespace
