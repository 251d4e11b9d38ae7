' Writes two report pages from results already held on the builder: one with three normality test
' rows and one with two group statistic rows. Each page sets the output width, prints the title
' block with ruler 1 and installs its own tab-stop ruler. It writes header cells with formatting
' set to 1,1 and then resets it to 0,0 before the data rows. Each data row holds a label, a
' formatted statistic, a formatted probability and a decision text. Both routines share
' _reportSection, _rulers, _numberFormats and _defaultAlign.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20
	
#Region "Dimensioning of Constants and Variables"

	''' <summary>
	''' Output slots handed to HypothesisTests.ClassifyCellValues. The same two fields are passed
	''' for every normality row, including the B2 and omnibus rows, not just the Sb1 row.
	''' </summary>
	Dim _sb1zValue As Object
	Dim _sb1ProbValue As Object
#End Region
	
	''' <summary>
	''' Writes the normality page. Each of the three tests is first classified, which sets
	''' _comparisonCount, and then its statistic and probability are formatted and written as one
	''' row.
	''' </summary>
	Private Sub BuildNormalityPage()
		Dim TitleText, TempStr, Element As String
		
		ReportSettings.PageLayout.OutputWidth = 11
		
		_reportSection.FirstSectionTitle = 1
		_reportSection.TitleRuler = _rulers(1)
		
		'Print the report title
		ReportPrinter.WriteTitleBlock(_reportSection)
		ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
		
		' Ruler 8 is configured and applied to the section before any table row is written, so the
		' header and data rows below use its stops.
		ReportPrinter.SetRulerSixTabStops(_rulers(8), 4, 0.5, 3.5, 4.5, 5.0, 6.0, 7.0, 8.0, 0, 1, 1, 0, 0, 0, 0)
		ReportPrinter.ApplyTabStops(_rulers(8), _reportSection)
		
		ReportPrinter.WriteSection(StringTable.GetString(893158), StringTable.GetString(597571), 0, _reportSection)
		ReportPrinter.WriteBlankLine(_reportSection)
		ReportPrinter.AddSectionEntry(122, 94, _rulerCount, _sectionList)
		
		' The right-most header cell joins a fixed prefix, _titleSuffix and a closing string. The
		' same combination is built again on the group stats header.
		TitleText = StringTable.GetString(892824) & _titleSuffix & StringTable.GetString(36888)
		ReportPrinter.WriteCells(StringTable.GetString(893251), 0, StringTable.GetString(892850), 0, StringTable.GetString(892861), 0, StringTable.GetString(893292), 0, _reportSection)
		ReportPrinter.WriteCells(StringTable.GetString(893327), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, TitleText, 0, _reportSection)
		ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
		
		HypothesisTests.ClassifyCellValues(_normalityTest.Sb1z, _normalityTest.Sb1Prob, _sb1zValue, _sb1ProbValue, _tolerance, _comparisonCount)
		TempStr = ValueFormatter.FormatValue(_normalityTest.Sb1z, _numberFormats.TS)
		Element = ValueFormatter.FormatValue(_normalityTest.Sb1Prob, _numberFormats.Prob)
		' Choose is 1-based. A _comparisonCount of 1 writes an empty cell, 2 and 3 pick the two
		' decision strings, and any other value makes Choose return Nothing.
		ReportPrinter.WriteCells(StringTable.GetString(463429), 0, TempStr, _defaultAlign, Element, _defaultAlign, Choose(_comparisonCount, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _reportSection)
		
		' The classification call is repeated before each row so that _comparisonCount is
		' recomputed for the test about to be written.
		HypothesisTests.ClassifyCellValues(_normalityTest.B2z, _normalityTest.B2prob, _sb1zValue, _sb1ProbValue, _tolerance, _comparisonCount)
		TempStr = ValueFormatter.FormatValue(_normalityTest.B2z, _numberFormats.TS)
		Element = ValueFormatter.FormatValue(_normalityTest.B2prob, _numberFormats.Prob)
		ReportPrinter.WriteCells(StringTable.GetString(463446), 0, TempStr, _defaultAlign, Element, _defaultAlign, Choose(_comparisonCount, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _reportSection)
		
		'-----------------------------Do Omnibus Test---------------------------------------
		
		HypothesisTests.ClassifyCellValues(_normalityTest.OmniK, _normalityTest.OmniProb, _sb1zValue, _sb1ProbValue, _tolerance, _comparisonCount)
		TempStr = ValueFormatter.FormatValue(_normalityTest.OmniK, _numberFormats.TS)
		Element = ValueFormatter.FormatValue(_normalityTest.OmniProb, _numberFormats.Prob)
		ReportPrinter.WriteCells(StringTable.GetString(893368), 0, TempStr, _defaultAlign, Element, _defaultAlign, Choose(_comparisonCount, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _reportSection)
		
		ReportPrinter.WriteBlankLine(_reportSection)
		ReportPrinter.WriteBlankLine(_reportSection)
	End Sub
	
	''' <summary>
	''' Writes the group stats page with a wider output width (14, against 11 for the normality
	''' page) and ruler 17. It then writes one row per statistic, and both rows show the same sample
	''' size.
	''' </summary>
	Private Sub BuildGroupStatsPage()
		Dim RejectStr, RejectStr2 As String
		
		ReportSettings.PageLayout.OutputWidth = 14
		
		_reportSection.FirstSectionTitle = 1
		_reportSection.TitleRuler = _rulers(1)
		
		'Print the report title
		ReportPrinter.WriteTitleBlock(_reportSection)
		
		ReportPrinter.SetRulerSixTabStops(_rulers(17), 5, 0.5, 3.7, 4.7, 5.7, 6.1, 7.0, 7.5, 0, 1, 1, 1, 0, 0, 0)
		ReportPrinter.ApplyTabStops(_rulers(17), _reportSection)
		
		ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
		ReportPrinter.WriteSection(StringTable.GetString(893431), StringTable.GetString(893431), 0, _reportSection)
		ReportPrinter.AddSectionEntry(123, 61, _rulerCount, _sectionList)
		ReportPrinter.WriteBlankLine(_reportSection)
		
		ReportPrinter.WriteCells(StringTable.GetString(800119), 0, _reportSection)
		ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
		ReportPrinter.WriteCells(StringTable.GetString(893470), 0, _reportSection)
		ReportPrinter.WriteCells(StringTable.GetString(893563), 0, _reportSection)
		ReportPrinter.WriteBlankLine(_reportSection)
		
		ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
		ReportPrinter.WriteCells(StringTable.GetString(893755), 0, _reportSection)
		ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(119935), 0, StringTable.GetString(893779), 0, StringTable.GetString(892861), 0, StringTable.GetString(893802), 0, _reportSection)
		ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(797856), 0, StringTable.GetString(893823), 0, StringTable.GetString(799963), 0, StringTable.GetString(892824) & _titleSuffix & StringTable.GetString(36888), 0, _reportSection)
		ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
		
		' The comparison is strict. With a threshold of 0.05, a probability of 0.049 selects
		' string 199614, while exactly 0.05 falls through to 199621. Unlike the normality page, no
		' tolerance or classification call is used here.
		If _statsResult.ProbLevel1 < _probThreshold Then
			RejectStr = StringTable.GetString(199614)
		Else
			RejectStr = StringTable.GetString(199621)
		End If
		If _statsResult.ProbLevel2 < _probThreshold Then
			RejectStr2 = StringTable.GetString(199614)
		Else
			RejectStr2 = StringTable.GetString(199621)
		End If
		
		' Both rows print _statsResult.SampleSize as it is, without ValueFormatter, while the
		' statistic and probability go through the TS and Prob formats.
		ReportPrinter.WriteRow(StringTable.GetString(893844), 0, _statsResult.SampleSize, _defaultAlign, ValueFormatter.FormatValue(_statsResult.Statistic1, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(_statsResult.ProbLevel1, _numberFormats.Prob), _defaultAlign, RejectStr, 0, _reportSection)
		ReportPrinter.WriteRow(StringTable.GetString(893925), 0, _statsResult.SampleSize, _defaultAlign, ValueFormatter.FormatValue(_statsResult.Statistic2, _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(_statsResult.ProbLevel2, _numberFormats.Prob), _defaultAlign, RejectStr2, 0, _reportSection)
		
		ReportPrinter.WriteBlankLine(_reportSection)
	End Sub
End Class
End Namespace
