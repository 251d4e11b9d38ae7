' Writes one report section for a two-column comparison, choosing its heading, column headers and
' hypothesis wording from Mode and Alternative. The page width, title block and tab stops on ruler
' 4 are set before any text is written, and formatting is switched on only around the section
' heading. A single results row is built into _cellValues from FirstSample, the column titles and
' Mu, then written with ReportPrinter.WriteRow. When both columns have measures and Chi is
' nonzero, a longer summary is assembled into Categories(1) and written through
' PatternCatalog.WriteTable on ruler 1. Section breaks close the output on every path.
Namespace Reporting
  Friend NotInheritable Partial Class ScatterPlotBuilder

    Private Sub WriteAlternativeHypotheses()

      HeData.FirstSectionTitle = 1
      ' The width starts at 8 and grows by 7 only when Chi is nonzero, so it ends at 8 or 15. That
      ' Chi test also gates the summary table at the end.
      ReportSettings.PageLayout.OutputWidth = 8
      If Chi <> 0 Then
        ReportSettings.PageLayout.OutputWidth += 7
      End If
      HeData.TitleRuler = _rulers(1)
      ReportPrinter.WriteTitleBlock(HeData)
      ' The tab stops go on ruler 4 and are then applied. Every WriteRow below lays out its seven
      ' cells against these stops.
      ReportPrinter.SetRulerSixTabStops(_rulers(4), 7L, 0.5, 2.3, 3.2, 4.1, 4.7, 5.6, 5.9, 0, 1, 1, 1, 1, 1, 0)
      ReportPrinter.ApplyTabStops(_rulers(4), HeData)
      ReportPrinter.ApplyFormatting(HeData, 1, 1)

      ' Only modes 145, 415 and 416 get a section heading. Mode 417 writes its column headers with
      ' no heading, and any other mode writes neither.
      Select Case Mode
        Case 145
          ReportPrinter.WriteSection(StringTable.GetString(636582), 0, HeData)
        Case 415
          ReportPrinter.WriteSection(StringTable.GetString(965949), 0, HeData)
        Case 416
          ReportPrinter.WriteSection(StringTable.GetString(966002), 0, HeData)
      End Select

      ReportPrinter.ApplyFormatting(HeData, 0, 0)
      ReportPrinter.ApplyFormatting(HeData, 1, 0)

      ' Modes 415 and 416 add a header row above the others that fills only the last column. Mode
      ' 145 starts with a blank line instead. Mode 145 and mode 417 share the same last-column
      ' header text.
      Select Case Mode
        Case 145
          ReportPrinter.WriteBlankLine(HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
        Case 415
          ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(962017), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
        Case 416
          ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(962322), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
        Case 417
          ReportPrinter.WriteRow(StringTable.GetString(797597), 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, HeData)
          ReportPrinter.WriteRow(StringTable.GetString(797620), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, StringTable.GetString(800643), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
      End Select

      ReportPrinter.ApplyFormatting(HeData, 0, 0)
      ' The section entry is recorded after the headers are written and before the data row.
      ReportPrinter.AddSectionEntry(126, 14, SectionCount, _sectionLists)

      ' ReDim without Preserve discards any earlier contents and gives indices 0 to 8. The row
      ' uses only indices 1 to 7.
      ReDim _cellValues(8)

      ' The hypothesis text names column 2's title before column 1's, then a relation and Mu. Mode
      ' 145 covers all three alternatives. Modes 415 and 416 handle only LessThan and GreaterThan,
      ' so NotEqual leaves _cellValues(1) as Nothing after the ReDim. Mode 417 leaves it as
      ' Nothing in every case.
      Select Case Mode
        Case 145
          Select Case Alternative
            Case FENBEFEN.Enums._AlternativeHypo.NotEqual
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(963180) & _columns(1).Title & StringTable.GetString(966074) & Format(Mu, "")
            Case FENBEFEN.Enums._AlternativeHypo.LessThan
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(963180) & _columns(1).Title & StringTable.GetString(966081) & Format(Mu, "")
            Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(963180) & _columns(1).Title & StringTable.GetString(352346) & Format(Mu, "")
          End Select
        Case 415
          Select Case Alternative
            Case FENBEFEN.Enums._AlternativeHypo.LessThan
              ' Math.Abs removes the sign, so a Mu of -2 prints as 2 and the direction is carried
              ' only by the chosen strings. Mode 416 pairs the same connectors with the opposite
              ' closing strings.
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(966088) & _columns(1).Title & StringTable.GetString(339469) & Format(Math.Abs(Mu), "")
            Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(966097) & _columns(1).Title & StringTable.GetString(1743) & Format(Math.Abs(Mu), "")
          End Select
        Case 416
          Select Case Alternative
            Case FENBEFEN.Enums._AlternativeHypo.LessThan
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(966088) & _columns(1).Title & StringTable.GetString(1743) & Format(Math.Abs(Mu), "")
            Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
              _cellValues(1) = StringTable.GetString(966071) & _columns(2).Title & StringTable.GetString(966097) & _columns(1).Title & StringTable.GetString(339469) & Format(Math.Abs(Mu), "")
          End Select
      End Select

      ' Each value from FirstSample is formatted with its own key. The BaseValue uses the FileName
      ' key, and the summary reuses that key for the same value.
      _cellValues(2) = ValueFormatter.FormatValue(FirstSample.BaseValue, FileName)
      _cellValues(3) = ValueFormatter.FormatValue(FirstSample.ScaleStep, VariableName)
      _cellValues(4) = ValueFormatter.FormatValue(FirstSample.RangeValue, GroupName)
      _cellValues(5) = Format(FirstSample.Threshold, "")
      _cellValues(6) = ValueFormatter.FormatValue(FirstSample.Slope, FirstLabel)
      ' Shows one of two strings depending on Slope < _currentValue. For example, a Slope of 0.03
      ' with _currentValue 0.05 selects the first string. The summary makes the same test, so the
      ' two always agree.
      _cellValues(7) = If(FirstSample.Slope < _currentValue, StringTable.GetString(199614), StringTable.GetString(199621))
      ' The first cell is written at offset 0 and the remaining six at Offset2.
      ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), Offset2, _cellValues(3), Offset2, _cellValues(4), Offset2, _cellValues(5), Offset2, _cellValues(6), Offset2, _cellValues(7), Offset2, HeData)

      ' All three conditions must hold: both columns need at least one measure and Chi must be
      ' nonzero. The operator is And, so every operand is evaluated.
      If _columns(1).ColumnMeasure.Count > 0 And _columns(2).ColumnMeasure.Count > 0 And Chi <> 0 Then
        ' Categories is reset to hold one entry, which is used at index 1 and matches the start
        ' index passed to WriteTable.
        ReDim Categories(1)
        Categories(1) = StringTable.GetString(966106)
        Categories(1) &= StringTable.GetString(966340)
        Categories(1) &= StringTable.GetString(966500)
        Categories(1) &= StringTable.GetString(966642)
        Categories(1) &= StringTable.GetString(966826) & _columns(2).Title & StringTable.GetString(963180) & _columns(1).Title & StringTable.GetString(966911)
        ' Only the two count lines pass a fourth argument to JoinText. Every other JoinText call
        ' passes an empty string.
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.Count), StringTable.GetString(5586))
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.Count), StringTable.GetString(5586))
        If FirstSample.Slope < _currentValue Then
          Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(566243), StringTable.GetString(966958), "")
        Else
          Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(566243), StringTable.GetString(966965), "")
        End If
        ' NotEqual selects one wording, and both directional alternatives share the other.
        Select Case Alternative
          Case FENBEFEN.Enums._AlternativeHypo.NotEqual
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966980), StringTable.GetString(966995), "")
          Case Else
            Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966980), StringTable.GetString(967014), "")
        End Select
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568395), ValueFormatter.FormatValue(FirstSample.Slope, FirstLabel), "")
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue, ""), "")
        ' The two column titles are joined directly, once in each order, with no separator between
        ' them.
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967033), _columns(1).Title & _columns(2).Title, "")
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967042), _columns(2).Title & _columns(1).Title, "")
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568423), _columns(1).Title, "")
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(220574), _columns(2).Title, "")
        ' Each pairs one column's first period mean with the other's second, as the results
        ' table's pooled rows do. Means 3 and 5 give 4.
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568335), ValueFormatter.FormatValue((_columns(1).Values(1).Mean + _columns(2).Values(2).Mean) / 2, FileName), "")
        ' This is the mirror pairing of the average above, using column 1's second mean and column
        ' 2's first.
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568344), ValueFormatter.FormatValue((_columns(1).Values(2).Mean + _columns(2).Values(1).Mean) / 2, FileName), "")
        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967051), ValueFormatter.FormatValue(FirstSample.BaseValue, FileName), "")
        ' The summary is written starting at index 1 of Categories and laid out on ruler 1, the
        ' same ruler as the title block.
        PatternCatalog.WriteTable(0, StringTable.GetString(965283), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
      End If

      ' Section breaks are written on every path, whether or not the summary table was produced.
      ReportPrinter.WriteSectionBreaks(HeData)

    End Sub

  End Class
End Namespace
