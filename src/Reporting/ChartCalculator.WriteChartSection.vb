' Writes one chart section of a report: it picks one of two pairs of limit values depending on
' Parameters.RangeChart, then prints three titled blocks through ReportPrinter, all sharing
' SectionElement. The first block gives a type row and a center-line row, the second the chosen
' lower and upper values, and the third three rows of center and sigma values with an optional
' extra row. Formatting is stateful: ApplyTabStops and ApplyFormatting change SectionElement for
' every later WriteCells until they are called again, so reordering calls changes the layout of
' following rows.
Namespace Reporting
  Partial Friend NotInheritable Class ChartCalculator

    ''' <summary>
    ''' Reads LayoutRows as the row index into every parameter and table array, so it must be in
    ''' range for all of them before this runs.
    ''' </summary>
    Private Sub WriteChartSection()
      ' RangeChart = 0 selects the rbar pair and its label; any other value, not just 1, selects
      ' the sbar pair. LastMessage keeps the chosen label for the limits row written later.
      If Parameters.RangeChart = 0 Then
        LastMessage = StringTable.GetString(373436)
        EffectiveWidth = Parameters.rbarLow(LayoutRows)
        EffectiveDepth = Parameters.rbarUp(LayoutRows)
      Else
        LastMessage = StringTable.GetString(352839)
        EffectiveWidth = Parameters.sbarLow(LayoutRows)
        EffectiveDepth = Parameters.sbarUp(LayoutRows)
      End If

      ' Only the lower value is floored at zero, so a computed -0.3 prints as 0.0; the upper value
      ' is printed as read, even if negative.
      If EffectiveWidth < 0.0 Then
        EffectiveWidth = 0.0
      End If

      ' Set before any output is written.
      ReportSettings.PageLayout.OutputWidth = 25
      NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(20))
      SectionElement.TitleRuler = _rulers(6)
      Call ReportPrinter.WriteTitleBlock(SectionElement)
      Call ReportPrinter.ApplyTabStops(_rulers(1), SectionElement)
      Call ProgressReporter.DoEvents()
      Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
      ' Set again before each WriteSection call, not just the first.
      SectionElement.FirstSectionTitle = 1
      Call ReportPrinter.WriteSection(StringTable.GetString(1083066) & InputPath, StringTable.GetString(1083066) & InputPath, 0, SectionElement)
      Call ReportPrinter.AddSectionEntry(124, 20, SectionListCount, SectionList)
      Call ReportPrinter.ApplyTabStops(_rulers(2), SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)
      ' WriteCells takes each cell as a value followed by a second argument, 0 for text cells and
      ' IterationCount for numeric ones.
      Call ReportPrinter.WriteCells(StringTable.GetString(987847), 0, TypeIndices(LayoutRows), IterationCount, SectionElement)
      Call ReportPrinter.WriteBlankLine(SectionElement)
      Call ReportPrinter.ApplyTabStops(_rulers(10), SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
      Call ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)

      ' AxialCount 0 chooses the column by ColumnIndex, 1 by RangeChart, and any other value,
      ' including negative ones, writes two rows from column 0.
      Select Case AxialCount
        Case 0
          If ColumnIndex = 2 Then
            ' The CenterTable column is used only when ColumnIndex is 2; any other ColumnIndex
            ' reads CenterTableAlt column 3.
            Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterTable(LayoutRows, 1), IterationCount, SectionElement)
          Else
            Call ReportPrinter.WriteCells(StringTable.GetString(988185), 0, CenterTableAlt(LayoutRows, 3), IterationCount, SectionElement)
          End If
        Case 1
          If Parameters.RangeChart = 0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, CenterTable(LayoutRows, 1), IterationCount, SectionElement)
          Else
            Call ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, CenterTableAlt(LayoutRows, 1), IterationCount, SectionElement)
          End If
        Case Else
          Call ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, SigmaFactorTable(LayoutRows, 0), IterationCount, SectionElement)
          If Parameters.RangeChart = 0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, CenterTable(LayoutRows, 0), IterationCount, SectionElement)
          Else
            Call ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, CenterTableAlt(LayoutRows, 0), IterationCount, SectionElement)
          End If
      End Select

      Call ReportPrinter.WriteBlankLine(SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
      SectionElement.FirstSectionTitle = 1
      Call ReportPrinter.WriteSection(StringTable.GetString(1083357) & InputPath, StringTable.GetString(1083357) & InputPath, 0, SectionElement)
      Call ReportPrinter.AddSectionEntry(124, 20, SectionListCount, SectionList)
      Call ReportPrinter.ApplyTabStops(_rulers(9), SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)
      Call ReportPrinter.WriteCells(StringTable.GetString(1241140) & CStr(PlotIndices(LayoutRows)) & StringTable.GetString(198807), 0, SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
      Call ReportPrinter.WriteBlankLine(SectionElement)
      ' Underline is turned on just before the two header rows; this method does not turn it off.
      SectionElement.Underline = True
      Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, SectionElement)
      Call ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)
      ' The row order must match the two header rows above: label, then lower value, then upper
      ' value.
      Call ReportPrinter.WriteCells(LastMessage, 0, EffectiveWidth, IterationCount, EffectiveDepth, IterationCount, SectionElement)
      Call ReportPrinter.WriteBlankLine(SectionElement)
      Call ProgressReporter.DoEvents()

      Call ReportPrinter.ApplyTabStops(_rulers(11), SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
      SectionElement.FirstSectionTitle = 1
      Call ReportPrinter.WriteSection(StringTable.GetString(921032) & InputPath, StringTable.GetString(921032) & InputPath, 0, SectionElement)
      Call ReportPrinter.AddSectionEntry(125, 25, SectionListCount, SectionList)
      Call ReportPrinter.WriteBlankLine(SectionElement)
      SectionElement.Underline = True
      Call ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, SectionElement)
      Call ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, SectionElement)
      Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)

      ' ProjectTitle adds a suffix to exactly one of the three rows below, the one whose check
      ' matches ColumnIndex; the other rows get an empty suffix.
      If ColumnIndex = 2 Then
        ProjectTitle = StringTable.GetString(193246)
      Else
        ProjectTitle = ""
      End If

      ' Each row pairs a center value with the SigmaFactorTable value from the same column: 2,
      ' then 3, then 1.
      Call ReportPrinter.WriteCells(StringTable.GetString(921081) & ProjectTitle, 0, CenterTable(LayoutRows, 2), IterationCount, SigmaFactorTable(LayoutRows, 2), IterationCount, SectionElement)

      If ColumnIndex = 3 Then
        ProjectTitle = StringTable.GetString(193246)
      Else
        ProjectTitle = ""
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(921110) & ProjectTitle, 0, CenterTableAlt(LayoutRows, 3), IterationCount, SigmaFactorTable(LayoutRows, 3), IterationCount, SectionElement)

      If ColumnIndex = 1 Then
        ProjectTitle = StringTable.GetString(193246)
      Else
        ProjectTitle = ""
      End If

      Call ReportPrinter.WriteCells(StringTable.GetString(921165) & ProjectTitle, 0, CenterTableAlt(LayoutRows, 1), IterationCount, SigmaFactorTable(LayoutRows, 1), IterationCount, SectionElement)
      Call ReportPrinter.WriteBlankLine(SectionElement)

      ' Runs only for AxialCount 2 or 3, adding a column-0 row of sigma, center and alternate
      ' center values.
      If (AxialCount = 2) Or (AxialCount = 3) Then
        Call ReportPrinter.ApplyFormatting(SectionElement, 1, 1)
        Call ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, SectionElement)
        ' Both labels here get the ProjectTitle value from the ColumnIndex = 1 check, so the
        ' suffix is set only when ColumnIndex is 1.
        Call ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & ProjectTitle, 0, StringTable.GetString(988185) & ProjectTitle, 0, SectionElement)
        Call ReportPrinter.ApplyFormatting(SectionElement, 0, 0)
        Call ReportPrinter.WriteCells(SigmaFactorTable(LayoutRows, 0), IterationCount, CenterTable(LayoutRows, 0), IterationCount, CenterTableAlt(LayoutRows, 0), IterationCount, SectionElement)
        Call ReportPrinter.WriteBlankLine(SectionElement)
      End If

      ' Written in every case after all three blocks, followed by two blank lines that end the
      ' section.
      Call ReportPrinter.WriteCells(StringTable.GetString(921247), 0, SectionElement)
      Call ReportPrinter.WriteBlankLine(SectionElement)
      Call ReportPrinter.WriteBlankLine(SectionElement)
    End Sub

  End Class
End Namespace
