' Writes the serial-correlation and Durbin-Watson section of the report into the shared _document.
' First it prints a three-column table of residual autocorrelations for lags 1 to 24, followed by
' a 2/sqrt(n) bound. If N does not exceed the configured Durbin-Watson limit, it then has
' ModelInitializer compute the statistic and prints it with its positive and negative correlation
' probabilities, each judged against the assumptions alpha. Each table's columns come from
' parallel spacing and format arrays, which are turned into a ruler before that table's rows are
' written.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

#Region "Output Routines"

   '+=========================================================================+
   '| Section: Serial Correlation and Durbin-Watson Test
   '+=========================================================================+
   Private Sub WriteCorrelationReport()

      '** Local variables to section ****************************************
      Dim formats1() As Integer
      Dim formats2() As Integer
      Dim spacing1() As Double
      Dim spacing2() As Double
      Dim probWidth As Integer
      Dim ruler1 As ReportTypes.RulerType
      Dim ruler2 As ReportTypes.RulerType

      'Add Notes
      With _panelForm
         NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164530))
      End With

      ReportPrinter.AddSectionEntry(154, 129, _sectionCount, _sections)
      ReportSettings.PageLayout.OutputWidth = 24
      _document.FirstSectionTitle = 1

      '** Serial Correlation ************************************************

      formats1 = New Integer() {0, Results.FmtV(0), Results.FmtV(2), Results.FmtV(0), Results.FmtV(2), Results.FmtV(0), Results.FmtV(2), Results.FmtV(0), Results.FmtV(0)}
      ' spacing1 and formats1 are parallel nine-entry arrays describing three label/value column
      ' pairs; the value columns use format index 2, the same format the correlation values are
      ' printed with.
      spacing1 = New Double() {0, 0.5, 1.4, 0.7, 1, 0.7, 1, 0.7, 1}
      ReportPrinter.BuildRulerFromSpacing(ruler1, BlankSpan, spacing1, formats1)
      ' The title block is laid out with the shared ruler in _rulers(2), not ruler1, which only
      ' takes effect at ApplyTabStops below.
      _document.TitleRuler = _rulers(2)
      ReportPrinter.WriteTitleBlock(_document)

      'Header
      ReportPrinter.ApplyFormatting(_document, 1, 1)
      ReportPrinter.WriteSectionTitle(StringTable.GetString(1164581), 0, _document)
      ReportPrinter.WriteBlankLine(_document)
      ReportPrinter.ApplyTabStops(ruler1, _document)
      ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _document)
      ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _document)
      ReportPrinter.ApplyFormatting(_document, 0, 0)

      'Insert the lags in three columns
      For _rowIndex = 1 To 8
         ' Row i prints lags i, i+8 and i+16, so the eight rows cover lags 1 through 24 reading
         ' down each column; SerialCorr therefore has to hold at least index 24.
         ReportPrinter.WriteRow(_rowIndex, BlankSpan, ValueFormatter.FormatValue(Results.Mat.SerialCorr(_rowIndex), Results.Fmt(2)), BlankSpan,
                              _rowIndex + 8, BlankSpan, ValueFormatter.FormatValue(Results.Mat.SerialCorr(_rowIndex + 8), Results.Fmt(2)), BlankSpan,
                              _rowIndex + 16, BlankSpan, ValueFormatter.FormatValue(Results.Mat.SerialCorr(_rowIndex + 16), Results.Fmt(2)), BlankSpan, _document)
      Next

      ' The default text stays when there are no non-missing residuals, which avoids a division by
      ' zero; for example, 100 residuals give 2/sqrt(100) = 0.2.
      _pendingResult = ReportSettings.DefaultValueText
      If Results.NumNoMissResid > 0 Then
         Me._pendingResult = ValueFormatter.FormatValue(2.0 / Math.Sqrt(Results.NumNoMissResid), Results.Fmt(2))
      End If
      ReportPrinter.WriteCells(StringTable.GetString(1164644) & _pendingResult, 0, _document)
      ReportPrinter.WriteSectionBreaks(_document)

      '** Durbin-Watson *****************************************************

      ReportPrinter.ApplyFormatting(_document, 1, 1)
      _document.FirstSectionTitle = 1
      ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _document)
      ReportPrinter.WriteBlankLine(_document)

      ' If N exceeds the limit, only the explanatory lines are written and the sub returns before
      ' ComputeDurbinWatson and before WriteSectionBreaks, so this section ends without its
      ' closing breaks.
      Results.DW.MaxN = ReportSettings.DurbinWatsonMaxN
      If Results.DW.MaxN < Results.N Then
         ReportPrinter.ApplyFormatting(_document, 0, 0)
         ReportPrinter.WriteCells(StringTable.GetString(953873) & CStr(ReportSettings.DurbinWatsonMaxN) & StringTable.GetString(953978), 0, _document)
         ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _document)
         ReportPrinter.WriteCells(StringTable.GetString(954163) & CStr(Results.N), 0, _document)
         ReportPrinter.WriteBlankLine(_document)
         Exit Sub
      End If

      ModelInitializer.ComputeDurbinWatson(0, Results)

      ' The probability column width is 0 when either format 8 or format 12 is 0, and otherwise
      ' the larger of the two; for example, widths 4 and 6 give 6, while widths 0 and 6 give 0.
      probWidth = Results.FmtV(12)
      If Results.FmtV(8) = 0 Then
         probWidth = 0
      ElseIf Results.FmtV(12) = 0 Then
         probWidth = 0
      Else
         probWidth = Results.FmtV(12)
         If Results.FmtV(8) > Results.FmtV(12) Then
            probWidth = Results.FmtV(8)
         End If
      End If

      formats2 = New Integer() {0, Results.FmtV(0), probWidth, Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0)}
      ' The second column is widened to 3.5 so the row labels and probability values fit, and the
      ' remaining columns use format index 0.
      spacing2 = New Double() {0, 0.5, 3.5, 0.7, 1, 0.7, 1, 0.7, 1}
      ReportPrinter.BuildRulerFromSpacing(ruler2, BlankSpan, spacing2, formats2)
      ReportPrinter.ApplyTabStops(ruler2, _document)

      'Header
      ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, StringTable.GetString(800326), 0, _document)
      ReportPrinter.WriteCells("", 0, StringTable.GetString(899391), 0, StringTable.GetString(1164498), 0, _document)
      ' The third header cell combines the alpha text with a caption, since the conclusions below
      ' are judged against that alpha.
      ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(1164806), 0, Results.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _document)
      ReportPrinter.ApplyFormatting(_document, 0, 0)

      'Durbin-Watson value
      ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(Results.DW.DW, Results.Fmt(12)), BlankSpan, _document)

      'Positive serial correlation
      If Results.DW.PosProb < 0 Then
         ' A negative probability leaves the conclusion cell blank; a probability below
         ' AlphaAssumptions selects string 199614, and any other value selects 199621.
         LineText = ""
      ElseIf Results.DW.PosProb < Results.AlphaAssumptions Then
         LineText = StringTable.GetString(199614)
      Else
         LineText = StringTable.GetString(199621)
      End If
      ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(Results.DW.PosProb, Results.Fmt(8)), BlankSpan, LineText, 0, _document)

      'Negative serial correlation
      If Results.DW.NegProb < 0 Then
         ' Same three-way rule as for the positive case, applied to NegProb.
         LineText = ""
      ElseIf Results.DW.NegProb < Results.AlphaAssumptions Then
         LineText = StringTable.GetString(199614)
      Else
         LineText = StringTable.GetString(199621)
      End If
      ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(Results.DW.NegProb, Results.Fmt(8)), BlankSpan, LineText, 0, _document)

      ' Reached only when the Durbin-Watson table was actually printed.
      ReportPrinter.WriteSectionBreaks(_document)

   End Sub

#End Region 'Output Routines

End Class
End Namespace
