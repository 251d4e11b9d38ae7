' Prints the serial-correlation section into the shared print target. It writes two 24-lag
' correlation grids, each followed by a 2/sqrt(n) reference line, and then two Durbin-Watson
' tables. The grids read _analysis.Mat.SerialCorr and _analysis.CO.SerialCorr. The tables read
' _analysis.DW and _analysis.CO.DW after ModelInitializer.ComputeDurbinWatson is called with 0 and
' 1. Class fields _currentIndex, _lagTitle and _statusText are scratch state reused from block to
' block, so each block sets them again before use, and output appears in the order of the calls.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class RegressionReport2

   ''' <summary>
   ''' Writes the serial-correlation section: lag correlations for two result sets, then a
   ''' Durbin-Watson table for each unless the row count exceeds ReportSettings.MaxDurbinWatsonN.
   ''' </summary>
   Private Sub WriteSerialCorrelation()
      ' Registers the section through _sectionNumber and _sectionList before any rows are printed.
      Call ReportPrinter.AddSectionEntry(154, 129, _sectionNumber, _sectionList)

      ' This width is set on the shared ReportSettings layout and is not restored here, so it
      ' stays in effect after the method returns.
      ReportSettings.PageLayout.OutputWidth = 12
      _printTarget.FirstSectionTitle = 1

      ' FirstSectionTitle is set on the line above so that this page layout sees it.
      Call RowPredictor.LayoutReportPage(13, 0, _printTarget, _rulers, _messageTexts, _analysis)
      _currentIndex = 1

      ' Each pass prints one row of three columns, for lags i, i+8 and i+16, so eight passes cover
      ' lags 1 to 24. Row 3, for example, shows lags 3, 11 and 19, so SerialCorr must hold index
      ' 24.
      Do
         Call ReportPrinter.WriteRow(_currentIndex, _zeroIndex, ValueFormatter.FormatValue(_analysis.Mat.SerialCorr(_currentIndex), _analysis.FmtCorr), _zeroIndex, _
            _currentIndex + 8, _zeroIndex, ValueFormatter.FormatValue(_analysis.Mat.SerialCorr(_currentIndex + 8), _analysis.FmtCorr), _zeroIndex, _
            _currentIndex + 16, _zeroIndex, ValueFormatter.FormatValue(_analysis.Mat.SerialCorr(_currentIndex + 16), _analysis.FmtCorr), _zeroIndex, _printTarget)
         _currentIndex += 1
      Loop While _currentIndex <= 8

      ' Starts from the not-available text, so a zero or negative NR1 never reaches the division.
      _lagTitle = ReportSettings.NotAvailableText

      ' With NR1 = 100 the bound is 2 / 10 = 0.2.
      If _analysis.CO.NR1 > 0 Then _lagTitle = ValueFormatter.FormatValue(2 / Sqrt(_analysis.CO.NR1), StringTable.GetString(892374))

      Call ReportPrinter.WriteCells(_messageTexts(131) & StringTable.GetString(50054) & _lagTitle, 0, _printTarget)
      Call ReportPrinter.WriteBlankLine(_printTarget)

      _printTarget.FirstSectionTitle = 1

      Call RowPredictor.LayoutReportPage(12, 0, _printTarget, _rulers, _messageTexts, _analysis)

      ' The first loop left _currentIndex at 9. Without this reset the post-tested loop would run
      ' once more and print lags 9, 17 and 25.
      _currentIndex = 1

      Do
         Call ReportPrinter.WriteRow(_currentIndex, _zeroIndex, ValueFormatter.FormatValue(_analysis.CO.SerialCorr(_currentIndex), _analysis.FmtCorr), _zeroIndex, _
            _currentIndex + 8, _zeroIndex, ValueFormatter.FormatValue(_analysis.CO.SerialCorr(_currentIndex + 8), _analysis.FmtCorr), _zeroIndex, _
            _currentIndex + 16, _zeroIndex, ValueFormatter.FormatValue(_analysis.CO.SerialCorr(_currentIndex + 16), _analysis.FmtCorr), _zeroIndex, _printTarget)
         _currentIndex += 1
      Loop While _currentIndex <= 8

      ' Applies the same guard as the first grid, but on NR2.
      _lagTitle = ReportSettings.NotAvailableText

      If _analysis.CO.NR2 > 0 Then _lagTitle = ValueFormatter.FormatValue(2 / Math.Sqrt(_analysis.CO.NR2), StringTable.GetString(892374))

      Call ReportPrinter.WriteCells(_messageTexts(131) & StringTable.GetString(50054) & _lagTitle, 0, _printTarget)
      Call ReportPrinter.WriteBlankLine(_printTarget)

      ' Headings are printed with formatting (1, 1), and body lines switch back to (0, 0). Both
      ' tables repeat this pattern.
      Call ReportPrinter.ApplyFormatting(_printTarget, 1, 1)
      _printTarget.FirstSectionTitle = 1
      Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1167012), 0, _printTarget)

      ' Copies the configured limit into the analysis object before the comparison and before any
      ' Durbin-Watson computation.
      _analysis.DW.MaxN = ReportSettings.MaxDurbinWatsonN

      ' If N is above the limit, only the limit and the actual N are printed and the method
      ' returns. In that case neither Durbin-Watson table, including the second one below, is
      ' computed or written.
      If _analysis.DW.MaxN < _analysis.N Then
         Call ReportPrinter.ApplyFormatting(_printTarget, 0, 0)
         Call ReportPrinter.WriteCells(StringTable.GetString(953873) & CStr(ReportSettings.MaxDurbinWatsonN) & StringTable.GetString(953978), 0, _printTarget)
         Call ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _printTarget)
         Call ReportPrinter.WriteCells(StringTable.GetString(954163) & CStr(_analysis.N), 0, _printTarget)
         Call ReportPrinter.WriteBlankLine(_printTarget)

         Exit Sub
      End If

      ' The lines below read _analysis.DW, so this call with argument 0 must come before them.
      Call ModelInitializer.ComputeDurbinWatson(0, _analysis)

      Call ReportPrinter.ApplyTabStops(_rulers(26), _printTarget)

      ' These two header rows use the three tab-stop columns from _rulers(26). The empty cells
      ' push the first header text into the third column.
      Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(954262), 0, _printTarget)
      Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(954301), 0, _printTarget)

      Call ReportPrinter.ApplyFormatting(_printTarget, 0, 0)
      Call ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_analysis.DW.DW, _analysis.FmtPr), _zeroIndex, _printTarget)

      ' A negative probability gives an empty status. Otherwise, a value below AlphaAssumptions
      ' takes the first label and any other value takes the second. With alpha 0.05, PosProb 0.03
      ' gets the first label and exactly 0.05 gets the second, because the test is strict.
      If _analysis.DW.PosProb < 0 Then
         _statusText = ""
      ElseIf _analysis.DW.PosProb < _analysis.AlphaAssumptions Then
         _statusText = StringTable.GetString(199614)
      Else
         _statusText = StringTable.GetString(199621)
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_analysis.DW.PosProb, _analysis.FmtPr), _zeroIndex, _statusText, 0, _printTarget)

      ' Applies the same three-way rule to NegProb.
      If _analysis.DW.NegProb < 0 Then
         _statusText = ""
      ElseIf _analysis.DW.NegProb < _analysis.AlphaAssumptions Then
         _statusText = StringTable.GetString(199614)
      Else
         _statusText = StringTable.GetString(199621)
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_analysis.DW.NegProb, _analysis.FmtPr), _zeroIndex, _statusText, 0, _printTarget)
      Call ReportPrinter.WriteBlankLine(_printTarget)

      Call ReportPrinter.ApplyFormatting(_printTarget, 1, 1)
      _printTarget.FirstSectionTitle = 1
      Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1167137), 0, _printTarget)

      ' With argument 1, the rows that follow read _analysis.CO.DW instead of _analysis.DW.
      Call ModelInitializer.ComputeDurbinWatson(1, _analysis)

      Call ReportPrinter.ApplyTabStops(_rulers(26), _printTarget)

      Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(954262), 0, _printTarget)
      Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(954301), 0, _printTarget)

      Call ReportPrinter.ApplyFormatting(_printTarget, 0, 0)
      Call ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_analysis.CO.DW.DW, _analysis.FmtPr), _zeroIndex, _printTarget)

      ' Applies the same status rule to the second set's probabilities.
      If _analysis.CO.DW.PosProb < 0 Then
         _statusText = ""
      ElseIf _analysis.CO.DW.PosProb < _analysis.AlphaAssumptions Then
         _statusText = StringTable.GetString(199614)
      Else
         _statusText = StringTable.GetString(199621)
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_analysis.CO.DW.PosProb, _analysis.FmtPr), _zeroIndex, _statusText, 0, _printTarget)

      If _analysis.CO.DW.NegProb < 0 Then
         _statusText = ""
      ElseIf _analysis.CO.DW.NegProb < _analysis.AlphaAssumptions Then
         _statusText = StringTable.GetString(199614)
      Else
         _statusText = StringTable.GetString(199621)
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_analysis.CO.DW.NegProb, _analysis.FmtPr), _zeroIndex, _statusText, 0, _printTarget)
      Call ReportPrinter.WriteBlankLine(_printTarget)
   End Sub

End Class
End Namespace
