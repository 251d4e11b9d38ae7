' Writes the coefficient tables of a regression report through ReportPrinter, using state held on
' the shared partial class. Both table writers open with the same bold, underlined heading block,
' then emit one row per order step: the scaled coefficient, its change from the previous step, and
' a label for the terms included so far. When the line count reaches the page limit before the
' last row, they break the page and repeat the heading block. The two writers differ in their
' header text and in how they build row labels. The Simple writer also ends with a blank line.
Namespace Reporting
Partial NotInheritable Class RegressionReport3

   ''' <summary>
   ''' Prepares page layout and title text for a new report: it restarts page numbering, sets the
   ''' output width from the pages already printed, and clears the third title lines so earlier text
   ''' does not carry over.
   ''' </summary>
   Private Sub InitializeHeading()

      ReportSettings.PageLayout.CurrentPage = 0
      ' The width grows with _printedPages, so with 3 pages printed it becomes 10.
      ReportSettings.PageLayout.OutputWidth = 7 + _printedPages
      _textFormat.Ptt.Title = _messages(1)
      _textFormat.Ptt.Line1a = _messages(21)
      _textFormat.Ptt.Line1b = _textBuffer
      _textFormat.Ptt.Line3a = ""
      _textFormat.Ptt.Line3b = ""
      ReportSettings.PageLayout.PageBreakFlag = 0

   End Sub

   ''' <summary>
   ''' Row labels here come from _columnHeaders and are joined with string-table entry 191313.
   ''' _rowOffset grows by 4 each time the heading block is written, including after every page
   ''' break.
   ''' </summary>
   Private Sub WriteCoefficientTable()

      Call ReportPrinter.AddSectionEntry(10, 2, _columnCount, _sectionTypes)

      _textFormat.TitleRuler = _rulers(6)
      ProgressReporter.DoEvents()
      Call ReportPrinter.WriteTitleBlock(_textFormat)
      Call ReportPrinter.ApplyTabStops(_rulers(1), _textFormat)
      _textFormat.Underline = -1
      _textFormat.Bold = -1
      ' With one variable, the label comes from message 17; otherwise it comes from message 27.
      ' The rows below use the same split.
      If _varCount = 1 Then
         _sectionLabel = _messages(17)
      Else
         _sectionLabel = _messages(27)
      End If
      ' Only the first heading is flagged as the first section title; the heading repeated after a
      ' page break does not set this flag.
      _textFormat.FirstSectionTitle = 1
      Call ReportPrinter.WriteSectionTitle(_messages(2) & StringTable.GetString(1336990), 0, _textFormat)
      Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)
      _textFormat.Underline = 0
      Call ReportPrinter.WriteCells(_messages(12), 0, "", 0, _sectionLabel, 0, StringTable.GetString(340341), 0, _textFormat)
      _textFormat.Underline = -1
      Call ReportPrinter.WriteCells(_messages(13), 0, _sectionLabel, 0, _messages(33), 0, StringTable.GetString(1337031), 0, _textFormat)
      _textFormat.Underline = 0
      _textFormat.Bold = 0
      Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)

      _rowOffset = _rowOffset + 4
      _runningTotal = 0.0#
      ' _runningTotal holds the previous row's value on entry to each pass, because it is reset to
      ' _lineValue at the bottom of the loop.
      For _rowIndex = 1 To _order
         _lineValue = CDbl(_coefficients(_rowIndex)) * _scaleFactor
         If _varCount = 1 Then
            ' With one variable the complement is shown. For coefficients 0.2 and 0.5 with a scale
            ' of 1, the rows show 0.8 then 0.5, and the change column shows 0.8 then -0.3.
            _lineValue = 1.0# - _lineValue
            If _rowIndex = 1 Then
               _runningTotal = _lineValue
            Else
               _runningTotal = _lineValue - _runningTotal
            End If
         Else
            If _rowIndex = 1 Then
               ' With several variables the first change is measured from 1. For coefficients 0.3
               ' and 0.7 the change column shows -0.7 then 0.4.
               _runningTotal = _lineValue - 1.0#
            Else
               _runningTotal = _lineValue - _runningTotal
            End If
         End If

         _rowText = ""
         ' Predictor headers start after the term and variable columns. A separator goes between
         ' them but not after the last one.
         For _rowCursor = 1 To _predictorCount
            If _rowCursor < _predictorCount Then
               _rowText = _rowText & _columnHeaders(_rowCursor + _termCount + _varCount) & StringTable.GetString(191313)
            Else
               _rowText = _rowText & _columnHeaders(_rowCursor + _termCount + _varCount)
            End If
         Next
         ' Each step appends the first _rowIndex entries of its _orderMatrix row, so the labels
         ' grow cumulatively. When there are no predictors, no leading separator is added.
         For _colIndex = 1 To _rowIndex
            If Len(_rowText) = 0 Then
               _rowText = _columnHeaders(_orderMatrix(_rowIndex, _colIndex) + _varCount)
            Else
               _rowText = _rowText & StringTable.GetString(191313) & _columnHeaders(_orderMatrix(_rowIndex, _colIndex) + _varCount)
            End If
         Next

         _lineCount = _lineCount + 1
         Call ReportPrinter.WriteCells(_rowIndex, 0, ValueFormatter.FormatValue(_lineValue, StringTable.GetString(892355)), _valueWidth, ValueFormatter.FormatValue(_runningTotal, StringTable.GetString(892355)), _valueWidth, _rowText, 0, _textFormat)

         ' No page break is taken after the final row, so a table never ends with an empty
         ' repeated heading.
         If _lineCount >= ReportSettings.PageLayout.PageLimit And _rowIndex <> _order Then
            Call ReportPrinter.InsertPageBreakIfNeeded(_textFormat)

            _lineCount = 0

            _textFormat.TitleRuler = _rulers(6)
            ProgressReporter.DoEvents()
            Call ReportPrinter.WriteTitleBlock(_textFormat)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _textFormat)
            _textFormat.Underline = -1
            _textFormat.Bold = -1
            If _varCount = 1 Then
               _sectionLabel = _messages(17)
            Else
               _sectionLabel = _messages(27)
            End If
            Call ReportPrinter.WriteCells(_messages(2) & StringTable.GetString(1336990), 0, _textFormat)
            Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)
            _textFormat.Underline = 0
            Call ReportPrinter.WriteCells(_messages(12), 0, "", 0, _sectionLabel, 0, StringTable.GetString(340341), 0, _textFormat)
            _textFormat.Underline = -1
            Call ReportPrinter.WriteCells(_messages(13), 0, _sectionLabel, 0, _messages(33), 0, StringTable.GetString(1337031), 0, _textFormat)
            _textFormat.Underline = 0
            _textFormat.Bold = 0
            Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)

            _rowOffset = _rowOffset + 4
         End If

         ' Saves this row's value for the next row's difference.
         _runningTotal = _lineValue
      Next
      _rowText = ""

   End Sub

   ''' <summary>
   ''' Does the same as WriteCoefficientTable, but labels rows with MatrixUtils.GetSequenceLabel and
   ''' no separators, and takes its header text from messages 14 and 7.
   ''' </summary>
   Private Sub WriteCoefficientTableSimple()

      Call ReportPrinter.AddSectionEntry(10, 2, _columnCount, _sectionTypes)

      _textFormat.TitleRuler = _rulers(6)
      ProgressReporter.DoEvents()
      Call ReportPrinter.WriteTitleBlock(_textFormat)
      Call ReportPrinter.ApplyTabStops(_rulers(1), _textFormat)
      _textFormat.Underline = -1
      _textFormat.Bold = -1
      If _varCount = 1 Then
         _sectionLabel = _messages(17)
      Else
         _sectionLabel = _messages(27)
      End If
      _textFormat.FirstSectionTitle = 1
      Call ReportPrinter.WriteSectionTitle(_messages(2), 0, _textFormat)
      Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)
      _textFormat.Underline = 0
      Call ReportPrinter.WriteCells(_messages(12), 0, "", 0, _sectionLabel, 0, _messages(14), 0, _textFormat)
      _textFormat.Underline = -1
      Call ReportPrinter.WriteCells(_messages(13), 0, _sectionLabel, 0, _messages(33), 0, _messages(7), 0, _textFormat)
      _textFormat.Underline = 0
      _textFormat.Bold = 0
      Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)

      _rowOffset = _rowOffset + 4
      _runningTotal = 0.0#
      For _rowIndex = 1 To _order
         _lineValue = CDbl(_coefficients(_rowIndex)) * _scaleFactor
         If _varCount = 1 Then
            _lineValue = 1.0# - _lineValue
            If _rowIndex = 1 Then
               _runningTotal = _lineValue
            Else
               _runningTotal = _lineValue - _runningTotal
            End If
         Else
            If _rowIndex = 1 Then
               _runningTotal = _lineValue - 1.0#
            Else
               _runningTotal = _lineValue - _runningTotal
            End If
         End If

         _rowText = ""
         For _rowCursor = 1 To _predictorCount
            ' Predictors use the sequence labels 1 to _predictorCount.
            _rowText = _rowText & MatrixUtils.GetSequenceLabel(_rowCursor)
         Next

         For _colIndex = 1 To _rowIndex
            ' Order-matrix entries are shifted past the predictors, so their labels do not overlap
            ' the predictor labels above.
            _rowText = _rowText & MatrixUtils.GetSequenceLabel(_orderMatrix(_rowIndex, _colIndex) + _predictorCount)
         Next

         _lineCount = _lineCount + 1
         Call ReportPrinter.WriteCells(_rowIndex, 0, ValueFormatter.FormatValue(_lineValue, StringTable.GetString(892355)), _valueWidth, ValueFormatter.FormatValue(_runningTotal, StringTable.GetString(892355)), _valueWidth, _rowText, 0, _textFormat)

         If _lineCount >= ReportSettings.PageLayout.PageLimit And _rowIndex <> _order Then
            Call ReportPrinter.InsertPageBreakIfNeeded(_textFormat)

            _lineCount = 0

            _textFormat.TitleRuler = _rulers(6)
            ProgressReporter.DoEvents()
            Call ReportPrinter.WriteTitleBlock(_textFormat)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _textFormat)
            _textFormat.Underline = -1
            _textFormat.Bold = -1
            If _varCount = 1 Then
               _sectionLabel = _messages(17)
            Else
               _sectionLabel = _messages(27)
            End If
            Call ReportPrinter.WriteCells(_messages(2), 0, _textFormat)
            Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)
            _textFormat.Underline = 0
            Call ReportPrinter.WriteCells(_messages(12), 0, "", 0, _sectionLabel, 0, _messages(14), 0, _textFormat)
            _textFormat.Underline = -1
            Call ReportPrinter.WriteCells(_messages(13), 0, _sectionLabel, 0, _messages(33), 0, _messages(7), 0, _textFormat)
            _textFormat.Underline = 0
            _textFormat.Bold = 0
            Call ReportPrinter.ApplyTabStops(_rulers(3), _textFormat)

            _rowOffset = _rowOffset + 4
         End If

         _runningTotal = _lineValue
      Next
      ' A blank line follows the table, which the other writer does not add.
      Call ReportPrinter.WriteBlankLine(_textFormat)

   End Sub

End Class
End Namespace
