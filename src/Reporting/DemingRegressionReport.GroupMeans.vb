' Prints one group's means section of the Deming regression report: a title block, a section
' title, two header rows, one statistics row each for Y and X, then the lambda value. The index d
' picks both the grouping label in the title and the statistics record from Regression.Group.
' Rulers(1) sets the title ruler and Rulers(2) sets the tab stops for the table.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

   'THIS FUNCTION PRINTS THE SECTION FOR A GROUP
   Private Sub WriteGroupMeans(ByVal d As Integer)
      ReportSettings.PageLayout.OutputWidth = 11
      Document.TitleRuler = Rulers(1)
      ReportPrinter.WriteTitleBlock(Document)

      ReportPrinter.ApplyFormatting(Document, 1, 1)

      ReportPrinter.ApplyTabStops(Rulers(2), Document)
      Document.FirstSectionTitle = 1
      Dim t As String = StringTable.GetString(201097)
      ' The grouping suffix is added only when there is more than one grouping level; otherwise ac
      ' is empty and the title is just t.
      Dim ac As String = If(Me.Regression.NumGroupingLevels <= 1, "", StringTable.GetString(920663) & Me.GroupVarText & StringTable.GetString(567839) & ValueFormatter.Quote(Me.Regression.GroupingLabels(d), False))
      ReportPrinter.WriteSectionTitle(t & ac, 0, Document)
      ReportPrinter.ApplyTabStops(Rulers(2), Document)
      ReportPrinter.ApplyFormatting(Document, 1, 0)


      ' Two header rows of six cells each, matching the six data columns below.
      ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(50054), 0, StringTable.GetString(893770), 0, StringTable.GetString(340974), 0, StringTable.GetString(951429), 0, StringTable.GetString(340974), 0, Document)
      ReportPrinter.WriteRow(StringTable.GetString(716322), 0, StringTable.GetString(191240), 0, StringTable.GetString(204463), 0, StringTable.GetString(999895), 0, StringTable.GetString(463147), 0, StringTable.GetString(999906), 0, Document)
      ReportPrinter.ApplyFormatting(Document, 0, 0)

      'Write out output.
      With Me.Regression.Group(d)
         ' ReDim gives indices 0 to 6; index 0 is unused and indices 1 to 6 feed the six row
         ' cells.
         ReDim RowValues(6)
         RowValues(1) = StringTable.GetString(999917) & Me.YVarText
         ' A label over 15 characters is written on its own line first, and the row then starts
         ' with an empty first cell.
         If Len(RowValues(1)) > 15 Then
            ReportPrinter.WriteCells(RowValues(1), 0, Document)
            RowValues(1) = ""
         End If
         RowValues(2) = .N
         RowValues(3) = ValueFormatter.FormatValue(.YMean, Me.DecimalFormat.Mean)
         RowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(.S2ey), Me.DecimalFormat.SD)
         RowValues(5) = ValueFormatter.FormatValue(.S2ey, Me.DecimalFormat.SD)
         ' Column 6 is the square root of the variance divided by the mean, e.g. S2ey 4 and YMean
         ' 10 give 2 / 10 = 0.2.
         RowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(.S2ey) / .YMean, Me.DecimalFormat.SD)

         ' Only the mean cell gets RowSpacing; every other cell passes 0.
         ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), Me.RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, Document)

         'X Variable
         RowValues(1) = StringTable.GetString(999924) & Me.XVarText
         If Len(RowValues(1)) > 15 Then
            ReportPrinter.WriteCells(RowValues(1), 0, Document)
            RowValues(1) = ""
         End If
         RowValues(2) = .N
         RowValues(3) = ValueFormatter.FormatValue(.XMean, Me.DecimalFormat.Mean)
         RowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(.S2ex), Me.DecimalFormat.SD)
         RowValues(5) = ValueFormatter.FormatValue(.S2ex, Me.DecimalFormat.SD)
         RowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(.S2ex) / .XMean, Me.DecimalFormat.SD)
         ' The X row uses the same layout as the Y row, built from XMean and S2ex.
         ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), Me.RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, Document)
         ReportPrinter.WriteBlankLine(Document)

         'LAMBDA
         ReportPrinter.WriteCells(StringTable.GetString(999931) & ValueFormatter.FormatValue(.Lambda, Me.DecimalFormat.Ratio), 0, Document)
         ReportPrinter.WriteBlankLine(Document)

         ' Two blank lines close the group's section.
         ReportPrinter.WriteBlankLine(Document)
      End With
   End Sub

End Class
End Namespace
