' Writes the beta section of a scatter report through ReportPrinter into HeadingSection. First
' comes a table with one row per beta, showing its names, X variable, estimate, start value and
' bound range. An optional panel lists selected variables with their beta names, and an optional
' footnote block prints TopNote. The two tables share RulerPending: when it is 0, the header block
' is written before the next row. It is cleared again once CurrentPage reaches PageLimit, so
' headers repeat after each wrap.
Namespace Reporting
Partial Friend NotInheritable Class ScatterReportBuilder

   Private Sub BuildBetaSection()
      ' Both conditions are always evaluated because the operator is And. The extra blank line
      ' appears only in mode 1 when the page counter is past 5.
      If ChartDataSource.SectionMode = 1 And ReportSettings.PageLayout.CurrentPage > 5 Then
         ReportPrinter.WriteBlankLine(HeadingSection)
      End If
      HeadingSection.FirstSectionTitle = 1

      RulerPending = 0
      For BetaIndex = 1 To ChartDataSource.BetaCount
         If RulerPending = 0 Then
            ' The width grows with the number of betas; for example, 3 betas give 12 + 3 = 15.
            ReportSettings.PageLayout.OutputWidth = 12 + ChartDataSource.BetaCount
            HeadingSection.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(HeadingSection)
            ReportPrinter.ApplyTabStops(Rulers(1), HeadingSection)
            ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1079242), 0, HeadingSection)
            ReportPrinter.WriteBlankLine(HeadingSection)
            ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
            ' The section entry is added only with the first header block, not with the headers
            ' repeated after a page wrap.
            ReportPrinter.AddSectionEntry(1, 1, RulerMarks, Sections)
            ReportPrinter.ApplyTabStops(Rulers(7), HeadingSection)
            ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
            ReportPrinter.WriteRow(StringTable.GetString(1079327), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, StringTable.GetString(796405), 0, StringTable.GetString(1079336), 0, StringTable.GetString(796405), 0, HeadingSection)
            ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(487539), 0, StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(340963), 0, StringTable.GetString(1079353), 0, HeadingSection)
            ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
            RulerPending = 1
         End If
         With ChartDataSource.Betas(BetaIndex)
            ' The sentinels -1000000000 and 1000000000 stand for an open bound, so they print
            ' table text instead of the number.
            If .LowerBound = -1000000000 Then
               LowerBoundText = StringTable.GetString(935489)
            Else
               LowerBoundText = .LowerBound
            End If
            If .UpperBound = 1000000000 Then
               UpperBoundText = StringTable.GetString(2606)
            Else
               UpperBoundText = .UpperBound
            End If
            ' UpperBoundText is reused to hold the whole range cell, which is lower text,
            ' separator and upper text.
            UpperBoundText = LowerBoundText & StringTable.GetString(920361) & UpperBoundText
            ' The three text columns have no padding, while the numeric and range columns use
            ' PaddingWidth.
            ReportPrinter.WriteRow(.BetaName, 0, .Name, 0, .XVar.VarName, 0, .Beta, PaddingWidth, .StartValue, PaddingWidth, UpperBoundText, PaddingWidth, HeadingSection)
         End With
         ' Resetting the page counter and RulerPending makes the next beta row start with a fresh
         ' header block.
         If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
            ReportSettings.PageLayout.CurrentPage = 1
            RulerPending = 0
         End If
      Next BetaIndex
      ReportPrinter.WriteBlankLine(HeadingSection)
      ProgressReporter.DoEvents()
      If HasBetaPanel <> 0 Then
         RulerPending = 0
         ' The loop runs from 0 through VariableCount inclusive, and only rows whose flag is
         ' exactly 1 are printed.
         For LoopIndex = 0 To ChartDataSource.VariableCount
            If SelectionFlags(LoopIndex) = 1 Then
               If RulerPending = 0 Then
                  ReportSettings.PageLayout.OutputWidth = 3 + ChartDataSource.VariableCount
                  HeadingSection.TitleRuler = Rulers(1)
                  ReportPrinter.WriteTitleBlock(HeadingSection)
                  ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
                  ReportPrinter.ApplyTabStops(Rulers(5), HeadingSection)
                  ReportPrinter.WriteCells(StringTable.GetString(584088), 0, HeadingSection)
                  ReportPrinter.WriteCells(StringTable.GetString(817933), 0, StringTable.GetString(1079366), 0, HeadingSection)
                  ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
                  RulerPending = 1
               End If
               ReportPrinter.WriteCells(ChartDataSource.VariableNames(LoopIndex), 0, BetaNames(LoopIndex), 0, HeadingSection)
               If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                  ReportSettings.PageLayout.CurrentPage = 1
                  RulerPending = 0
               End If
            End If
         Next LoopIndex
         ReportPrinter.WriteBlankLine(HeadingSection)
      End If
      If HasFootnote <> 0 Then
         ' The footnote block uses a fixed width of 10, unlike the data-driven widths of the
         ' tables.
         ReportSettings.PageLayout.OutputWidth = 10
         HeadingSection.TitleRuler = Rulers(1)
         ReportPrinter.WriteTitleBlock(HeadingSection)
         ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
         ReportPrinter.WriteCells(StringTable.GetString(924942), 0, HeadingSection)
         ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
         ReportPrinter.WriteCells(TopNote, 0, HeadingSection)
         ReportPrinter.WriteBlankLine(HeadingSection)
      End If

      ' Both notes are emptied after every call, whether or not the footnote was printed.
      TopNote = ""
      SideNote = ""
   End Sub

End Class
End Namespace
