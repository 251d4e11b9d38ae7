' Writes a one-section summary table with each variable's name, weighted mean, minimum and
' maximum, taken from the accumulators in d.Mdl(0) and d.Mdl(1). It sets the page width and title
' block, then a header row under a locally built ruler, then data rows. These come in fixed order:
' the Y variable, the frequency and T variables when present, then each X variable of Mdl(0) and
' of Mdl(1). Each mean is an accumulated sum divided by a total. The rows pass through the shared
' _rowValues buffer and are written with _heading and _formatStrings(12).
Imports Reporting

Namespace FENBEFEN
Partial NotInheritable Class ZIPcode

   Private Sub WriteSummaryReport(ByRef d As ZIPRegSumType)

      Dim I As Integer
      Dim Rlr0 As ReportTypes.RulerType
      Dim St As String

      ' The width grows with the first model's variable count, so 4 variables give a width of 10.
      ReportSettings.PageLayout.OutputWidth = 6 + d.Mdl(0).NumVars

      _heading.TitleRuler = _rulers(6)
      ReportPrinter.WriteTitleBlock(_heading)
      ReportPrinter.ApplyTabStops(_rulers(1), _heading)
      ReportPrinter.ApplyFormatting(_heading, 1, 1)
      _heading.FirstSectionTitle = 1

      ReportPrinter.WriteSectionTitle(StringTable.GetString(576077), 0, _heading)
      ReportPrinter.WriteBlankLine(_heading)

      ReportPrinter.AddSectionEntry(11, 11, _sectionTotal, _sectionLists)
      ReportPrinter.SetRulerSixTabStops(Rlr0, 7, 0.5, 2.5, 3.75, 5, 5.2, 6.25, 6.75, 0, 1, 1, 1, 0, 0, 0)
      ReportPrinter.ApplyTabStops(Rlr0, _heading)
      ReportPrinter.ApplyFormatting(_heading, 1, 1)
      ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _heading)
      ReportPrinter.ApplyFormatting(_heading, 0, 0)

      ' With a zero weight total the method returns after the header row, so no data rows or
      ' section breaks are written and no division by zero happens.
      If d.Mdl(0).SumWeights = 0 Then Exit Sub
      ' Indices 1 to 4 hold name, mean, minimum and maximum, and index 0 is unused.
      ReDim _rowValues(4)

      ' The Y, frequency and T slots follow the X slots, so NumNXVars = 3 puts them at 4, 5 and 6.
      I = d.Mdl(0).NumNXVars + 1
      _rowValues(1) = d.Mdl(0).Vars(d.Mdl(0).YPos).VarName
      If d.Mdl(0).SumWeights > 0 Then
         _rowValues(2) = ValueFormatter.FormatValue(d.Mdl(0).Mean(I) / d.Mdl(0).SumWeights, _formatStrings(12))
      End If
      _rowValues(3) = ValueFormatter.FormatValue(d.Mdl(0).MinHold(I), _formatStrings(12))
      _rowValues(4) = ValueFormatter.FormatValue(d.Mdl(0).MaxHold(I), _formatStrings(12))
      ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _heading)

      If d.Mdl(0).NumFreqs > 0 Then
         I = d.Mdl(0).NumNXVars + 2
         _rowValues(1) = d.Mdl(0).Vars(d.Mdl(0).FPos).VarName
         ' The frequency mean is divided by the count N, not by the weight total.
         If d.Mdl(0).N > 0 Then
            _rowValues(2) = ValueFormatter.FormatValue(d.Mdl(0).Mean(I) / d.Mdl(0).N, _formatStrings(12))
         End If
         _rowValues(3) = ValueFormatter.FormatValue(d.Mdl(0).MinHold(I), _formatStrings(12))
         _rowValues(4) = ValueFormatter.FormatValue(d.Mdl(0).MaxHold(I), _formatStrings(12))
         ' St is cleared each time, so the extra fifth cell is filled only when FPos > 0.
         St = ""
         If d.Mdl(0).FPos > 0 Then St = StringTable.GetString(1342234)
         ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, St, 0, _heading)
      End If

      If d.Mdl(0).NumTVars > 0 Then
         I = d.Mdl(0).NumNXVars + 3
         _rowValues(1) = d.Mdl(0).Vars(d.Mdl(0).TPos).VarName
         If d.Mdl(0).SumWeights > 0 Then
            _rowValues(2) = ValueFormatter.FormatValue(d.Mdl(0).Mean(I) / d.Mdl(0).SumWeights, _formatStrings(12))
         End If
         _rowValues(3) = ValueFormatter.FormatValue(d.Mdl(0).MinHold(I), _formatStrings(12))
         _rowValues(4) = ValueFormatter.FormatValue(d.Mdl(0).MaxHold(I), _formatStrings(12))
         ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _heading)
      End If

      For I = 1 To d.Mdl(0).NumNXVars
         ' Redimensioning clears the row, so a mean skipped by the guard prints as an empty cell.
         ReDim _rowValues(4)
         _rowValues(1) = StringTable.GetString(1342655) + d.Mdl(0).Vars(I).VarName
         If d.Mdl(0).SumWeights > 0 Then
            _rowValues(2) = ValueFormatter.FormatValue(d.Mdl(0).Mean(I) / d.Mdl(0).SumWeights, _formatStrings(12))
         End If
         _rowValues(3) = ValueFormatter.FormatValue(d.Mdl(0).MinHold(I), _formatStrings(12))
         _rowValues(4) = ValueFormatter.FormatValue(d.Mdl(0).MaxHold(I), _formatStrings(12))
         ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _heading)
      Next I

      ' These rows take names and sums from Mdl(1) but divide by Mdl(0)'s weight total.
      For I = 1 To d.Mdl(1).NumNXVars
         ReDim _rowValues(4)
         _rowValues(1) = StringTable.GetString(1340987) + d.Mdl(1).Vars(I).VarName
         If d.Mdl(0).SumWeights > 0 Then
            _rowValues(2) = ValueFormatter.FormatValue(d.Mdl(1).Mean(I) / d.Mdl(0).SumWeights, _formatStrings(12))
         End If
         _rowValues(3) = ValueFormatter.FormatValue(d.Mdl(1).MinHold(I), _formatStrings(12))
         _rowValues(4) = ValueFormatter.FormatValue(d.Mdl(1).MaxHold(I), _formatStrings(12))
         ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), PadWidth, _rowValues(3), PadWidth, _rowValues(4), PadWidth, _heading)
      Next I

      ' Section breaks are written only on this full path, after all rows.
      ReportPrinter.WriteSectionBreaks(_heading)

   End Sub
End Class
End Namespace
