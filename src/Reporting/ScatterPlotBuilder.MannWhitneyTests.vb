' Writes a Mann-Whitney comparison section: a titled table with a three-line header, then up to
' three result rows gated by SubtitleOffset, FooterOffset and PageCount, each pairing rank sums
' with upper and lower probabilities from MannWhitneyCombined and MannWhitneySecondary. Each row
' gets a verdict on whether both probabilities fall below half of _currentValue. The first row to
' reach a verdict fixes TieCount, testName and the two saved probabilities, which then feed the
' closing summary table. Shared fields such as ScaleFactor and Offset are overwritten row by row,
' so the row order matters.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder
	
	Private Sub WriteReport()
		HeData.FirstSectionTitle = 1
		' Chi also gates the summary table at the end.
		ReportSettings.PageLayout.LineSpacing = If(Chi <> 0, 20, 10)
		
		HeData.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(HeData)
		' Sets seven tab stops on ruler 8, which ApplyTabStops activates so the seven-cell
		' WriteRow calls line up.
		ReportPrinter.SetRulerSixTabStops(_rulers(8),7,0.5#,2.2#,4.3#,5.0#,5.8#,6.5#,7.5#,0,0,1,1,1,1,1)
		ReportPrinter.ApplyTabStops(_rulers(8),HeData)
		Dim upperProb, lowerProb As Double
		Dim testName As String
		
		ReportPrinter.ApplyFormatting(HeData,1,1)
		
		ReportPrinter.WriteSection(StringTable.GetString(637368),0,HeData)
		ReportPrinter.WriteBlankLine(HeData)
		ReportPrinter.WriteRow("",0,"",0,StringTable.GetString(84070),0,StringTable.GetString(84070),0,StringTable.GetString(84133),0,StringTable.GetString(84133),0,StringTable.GetString(962683),0,HeData)
		ReportPrinter.WriteRow("",0,StringTable.GetString(797597),0,StringTable.GetString(463034),0,StringTable.GetString(799954),0,StringTable.GetString(463034),0,StringTable.GetString(799954),0,StringTable.GetString(962660),0,HeData)
		ReportPrinter.WriteRow(StringTable.GetString(869722),0,StringTable.GetString(968361),0,StringTable.GetString(800798),0,StringTable.GetString(799963),0,StringTable.GetString(800798),0,StringTable.GetString(799963),0,_defaultLabel,0,HeData)
		ReportPrinter.ApplyFormatting(HeData,0,0)
		
		' Both rank sums are read once here and reused unchanged in every result row.
		Quantile1=MannWhitneyCombined.SumRanks(1)
		Quantile3=MannWhitneySecondary.SumRanks(1)
		
		' Exact probabilities are kept only when there are no tie sets; otherwise -1.7E+308 marks
		' them as unavailable, and the exact row checks for that marker before giving a verdict.
		If MannWhitneyCombined.NumTieSets=0.0# Then
			ScaleFactor=MannWhitneyCombined.ExactProb.Upper
		Else
			ScaleFactor=-1.7E+308
		End If
		If MannWhitneySecondary.NumTieSets=0.0# Then
			Offset=MannWhitneySecondary.ExactProb.Lower
		Else
			Offset=-1.7E+308
		End If
		
	
		' Example: group means 40 and 60 give a center of 50. With DegreesOfFreedom nonzero,
		' Tolerance 10 then gives Sigma 5, because Tolerance and LowerBound are treated as
		' percentages of the center. Otherwise both are used as given.
		_centerX=(_columns(1).Values(1).Mean+_columns(2).Values(2).Mean)/2
		If DegreesOfFreedom<>0 Then
			Sigma=_centerX*(Tolerance/100)
			ZScore=_centerX*(LowerBound/100)
		Else
			Sigma=Tolerance
			ZScore=LowerBound
		End If
		' -1 means no verdict yet. The first row that reaches a verdict sets 1 when both
		' probabilities are below the cutoff and 0 otherwise, and later rows leave it unchanged.
		TieCount=-1
		If SubtitleOffset<>0 Then
			' Index 0 is unused, and cell 7 prints in the second column.
			_cellValues=New Object(7){}
			_cellValues(1)=StringTable.GetString(968522)
			_cellValues(7)=ValueFormatter.FormatValue(ZScore,FileName)&StringTable.GetString(975638)&ValueFormatter.FormatValue(Sigma,FileName)
			_cellValues(2)=Quantile1
			_cellValues(3)=ValueFormatter.FormatValue(ScaleFactor,FirstLabel)
			_cellValues(4)=Quantile3
			_cellValues(5)=ValueFormatter.FormatValue(Offset,FirstLabel)
			' If either exact probability is the marker, the verdict cell stays blank and TieCount
			' remains -1. The next enabled row then supplies testName and the summary
			' probabilities.
			If ScaleFactor<>-1.7E+308 And Offset<>-1.7E+308 Then
				' Example: with _currentValue 0.05 the cutoff is 0.025. Probabilities 0.01 and
				' 0.02 give verdict string 199614 and TieCount 1, while 0.01 and 0.03 give 199621
				' and TieCount 0.
				If ScaleFactor<_currentValue/2 And Offset<_currentValue/2 Then
					_cellValues(6)=StringTable.GetString(199614)
					TieCount=1
				Else
					_cellValues(6)=StringTable.GetString(199621)
					TieCount=0
				End If
				testName=StringTable.GetString(731261)
				upperProb=ScaleFactor
				lowerProb=Offset
			Else
				_cellValues(6)=""
			End If
			ReportPrinter.WriteRow(_cellValues(1),0,_cellValues(7),0,_cellValues(2),0,_cellValues(3),0,_cellValues(4),Offset2,_cellValues(5),Offset2,_cellValues(6),Offset2,HeData)
		End If
		If FooterOffset<>0 Then
			_cellValues=New Object(7){}
			' ScaleFactor and Offset now take the ZProb values, replacing the exact ones already
			' printed.
			ScaleFactor=MannWhitneyCombined.ZProb.Upper
			Offset=MannWhitneySecondary.ZProb.Lower
			_cellValues(1)=StringTable.GetString(759162)
			_cellValues(7)=ValueFormatter.FormatValue(ZScore,FileName)&StringTable.GetString(975638)&ValueFormatter.FormatValue(Sigma,FileName)
			_cellValues(2)=Quantile1
			_cellValues(3)=ValueFormatter.FormatValue(ScaleFactor,FirstLabel)
			_cellValues(4)=Quantile3
			_cellValues(5)=ValueFormatter.FormatValue(Offset,FirstLabel)
			' This row's values become the summary values only if no earlier row set a verdict.
			If TieCount=-1 Then
				testName=_cellValues(1)
				upperProb=ScaleFactor
				lowerProb=Offset
			End If
			If ScaleFactor<_currentValue/2 And Offset<_currentValue/2 Then
				_cellValues(6)=StringTable.GetString(199614)
				If TieCount=-1 Then
					TieCount=1
				End If
			Else
				_cellValues(6)=StringTable.GetString(199621)
				If TieCount=-1 Then
					TieCount=0
				End If
			End If
			ReportPrinter.WriteRow(_cellValues(1),0,_cellValues(7),0,_cellValues(2),0,_cellValues(3),0,_cellValues(4),Offset2,_cellValues(5),Offset2,_cellValues(6),Offset2,HeData)
		End If
		If PageCount<>0 Then
			_cellValues=New Object(7){}
			' Follows the same steps as the previous row, using the zProbcc probabilities.
			ScaleFactor=MannWhitneyCombined.zProbcc.Upper
			Offset=MannWhitneySecondary.zProbcc.Lower
			_cellValues(1)=StringTable.GetString(968535)
			_cellValues(7)=ValueFormatter.FormatValue(ZScore,FileName)&StringTable.GetString(975638)&ValueFormatter.FormatValue(Sigma,FileName)
			_cellValues(2)=Quantile1
			_cellValues(3)=ValueFormatter.FormatValue(ScaleFactor,FirstLabel)
			_cellValues(4)=Quantile3
			_cellValues(5)=ValueFormatter.FormatValue(Offset,FirstLabel)
			If TieCount=-1 Then
				testName=_cellValues(1)
				upperProb=ScaleFactor
				lowerProb=Offset
			End If
			If ScaleFactor<_currentValue/2 And Offset<_currentValue/2 Then
				_cellValues(6)=StringTable.GetString(199614)
				If TieCount=-1 Then
					TieCount=1
				End If
			Else
				_cellValues(6)=StringTable.GetString(199621)
				If TieCount=-1 Then
					TieCount=0
				End If
			End If
			ReportPrinter.WriteRow(_cellValues(1),0,_cellValues(7),0,_cellValues(2),0,_cellValues(3),0,_cellValues(4),Offset2,_cellValues(5),Offset2,_cellValues(6),Offset2,HeData)
		End If
		
		ReportPrinter.WriteBlankLine(HeData)
		ReportPrinter.WriteCells(StringTable.GetString(975659),0,HeData) 
		If SubtitleOffset<>0 Then
			' This extra note appears only when the exact row was enabled.
			ReportPrinter.WriteCells(StringTable.GetString(969038),0,HeData) 
		End If
		' The summary is built as one string in Categories(1) from fixed texts plus label/value
		' pairs appended through JoinText.
		If _columns(1).ColumnMeasure.Count>0.0# And _columns(2).ColumnMeasure.Count>0.0# And Chi<>0 Then
			Categories=New String(1) {}
			Categories(1)=StringTable.GetString(973956)
			Categories(1)&=StringTable.GetString(975847)
			Categories(1)&=StringTable.GetString(976347)
			Categories(1)&=StringTable.GetString(975035)
			Categories(1)&=StringTable.GetString(974306)
			Categories(1)&=StringTable.GetString(972898)
			' The verdict fixed by the first verdict row selects which pair of sentences is added.
			If TieCount=1 Then
				Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(568293),StringTable.GetString(974383),StringTable.GetString(5586))
				Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(568477),StringTable.GetString(975044),StringTable.GetString(5586))
			Else
				Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(568293),StringTable.GetString(974402),StringTable.GetString(5586))
				Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(568477),StringTable.GetString(975392),StringTable.GetString(5586))
			End If
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(976607),testName,"")
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(966940),CStr(_columns(1).ColumnMeasure.Count),StringTable.GetString(5586))
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(966949),CStr(_columns(2).ColumnMeasure.Count),StringTable.GetString(5586))
			' The threshold and both probabilities come from the same row whose verdict the
			' summary states.
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(568207),Format(_currentValue,""),"")
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(885231),ValueFormatter.FormatValue(upperProb,FirstLabel),"")
			Categories(1)=ValueFormatter.JoinText(Categories(1),StringTable.GetString(967686),ValueFormatter.FormatValue(lowerProb,FirstLabel),"")
			PatternCatalog.WriteTable(0,StringTable.GetString(965283),0,7,Categories,1,1,_rulers(1),"",HeData) 
		End If
		ReportPrinter.WriteSectionBreaks(HeData)
	End Sub
	
	
End Class
End Namespace
