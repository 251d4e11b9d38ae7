Namespace Reporting
Partial Module ControlChartRules

   ''' <summary>
   ''' The data grid of a segment's out-of-control points, as ChartLimitCalculator writes it for its
   ''' own chart: a point whose run flag is set gets its row, mean, range (or SD), name and the rule
   ''' it broke (labels(10 + rule)). firstRow and lastRow are the segment's first and last data rows;
   ''' without any exception the section says so. The charts that lack their own copy call this one.
   ''' </summary>
   Public Sub WriteExceptionRows(ByVal segment As Integer, ByRef parms As ChartTypes.QCXbarParmsType, ByRef xbars() As ChartTypes.Xbartype, ByRef names() As String, ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal decimals As Integer, ByRef labels() As String, ByRef rulers() As ReportTypes.RulerType, ByRef sectionCount As Integer, ByRef sections() As ReportTypes.SectionListType, ByRef he As ReportTypes.HeType, ByRef panel As FENBEFEN.PanelFrm)
      Dim written As Integer, spread As String, cells(6) As Object
      ReportPrinter.AddSectionEntry(128, 28, sectionCount, sections)
      NoteWriter.AppendText(panel.RichTextBox_Notes, labels(28))
      ReportSettings.PageLayout.OutputWidth = 3 + parms.NumExceptions
      If parms.NumExceptions = 0 Then
         he.TitleRuler = rulers(6)
         ReportPrinter.WriteTitleBlock(he)
         ProgressReporter.DoEvents()
         ReportPrinter.ApplyTabStops(rulers(1), he)
         ReportPrinter.ApplyFormatting(he, 1, 1)
         he.FirstSectionTitle = 1
         ReportPrinter.WriteSection(StringTable.GetString(924095), StringTable.GetString(924095), 0, he)
         ReportPrinter.ApplyTabStops(rulers(4), he)
         ReportPrinter.WriteBlankLine(he)
         ReportPrinter.ApplyFormatting(he, 0, 0)
         ReportPrinter.WriteCells(StringTable.GetString(988679), 0, he)
         ReportPrinter.WriteBlankLine(he)
         Exit Sub
      End If
      spread = StringTable.GetString(If(parms.RangeChart = 0, 373436, 352839))
      For point As Integer = 1 To parms.obscount
         If segment = Math.Abs(xbars(point).Segment) Then
            If xbars(point).Xruns <> 0 Or xbars(point).Rruns <> 0 Then
               ' The title and column headings open the grid and every page after a break.
               If written = 0 Then
                  he.TitleRuler = rulers(6)
                  ReportPrinter.WriteTitleBlock(he)
                  ProgressReporter.DoEvents()
                  ReportPrinter.ApplyTabStops(rulers(1), he)
                  ReportPrinter.ApplyFormatting(he, 1, 1)
                  Dim title As String = labels(28) & StringTable.GetString(987166) & firstRow & StringTable.GetString(920361) & lastRow
                  he.FirstSectionTitle = 1
                  ReportPrinter.WriteSection(title, title, 0, he)
                  ReportPrinter.ApplyTabStops(rulers(4), he)
                  ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(83639), 0, "", 0, he)
                  ReportPrinter.WriteRow(StringTable.GetString(83639), 0, StringTable.GetString(204463), 0, spread, 0, StringTable.GetString(141346), 0, StringTable.GetString(879240), 0, he)
                  ReportPrinter.ApplyFormatting(he, 0, 0)
               End If
               written += 1
               cells(1) = xbars(point).Row
               cells(2) = xbars(point).xbar
               cells(3) = If(parms.RangeChart = 0, xbars(point).Range, xbars(point).SD)
               cells(4) = names(point)
               If xbars(point).Xruns <> 0 Then
                  cells(5) = StringTable.GetString(988800) & labels(10 + Math.Abs(xbars(point).Xruns))
                  ReportPrinter.WriteRow(cells(1), 0, cells(2), decimals, cells(3), decimals, cells(4), 0, cells(5), 0, he)
               End If
            End If
            If written = ReportSettings.PageLayout.PageLimit Or point = parms.obscount Then
               written = 0
               ReportPrinter.InsertPageBreakIfNeeded(he)
            End If
         End If
      Next point
      ReportPrinter.WriteBlankLine(he)
   End Sub

   ''' <summary>
   ''' The points of an attribute chart's (p, np, c, u) segment that fall outside their primary
   ''' limits: row, statistic, lower and upper limit and name, under the segment's first and last
   ''' data rows; a segment without such a point says so, as the Xbar charts' exception grid does.
   ''' </summary>
   Public Sub WriteLimitExceptions(ByVal segment As Integer, ByRef parms As ChartTypes.QCXbarParmsType, ByRef xbars() As ChartTypes.Xbartype, ByRef names() As String, ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal decimals As Integer, ByRef rulers() As ReportTypes.RulerType, ByRef sectionCount As Integer, ByRef sections() As ReportTypes.SectionListType, ByRef he As ReportTypes.HeType)
      Dim written As Integer
      Dim title As String = StringTable.GetString(924095) & StringTable.GetString(987166) & firstRow & StringTable.GetString(920361) & lastRow
      ReportPrinter.AddSectionEntry(128, 28, sectionCount, sections)
      he.TitleRuler = rulers(6)
      ReportPrinter.WriteTitleBlock(he)
      ReportPrinter.ApplyTabStops(rulers(1), he)
      ReportPrinter.ApplyFormatting(he, 1, 1)
      he.FirstSectionTitle = 1
      ReportPrinter.WriteSection(title, title, 0, he)
      ReportPrinter.ApplyTabStops(rulers(4), he)
      ReportPrinter.WriteRow(StringTable.GetString(83639), 0, Choose(parms.ChartType + 1, "p", "np", "c", "u"), 0, "LCL", 0, "UCL", 0, StringTable.GetString(141346), 0, he)
      ReportPrinter.ApplyFormatting(he, 0, 0)
      If parms.PrimaryFlag <> 0 Then
         For point As Integer = 1 To parms.obscount
            If segment = Math.Abs(xbars(point).Segment) AndAlso (xbars(point).SSTotal > xbars(point).XPriLimits.Upper Or xbars(point).SSTotal < xbars(point).XPriLimits.Lower) Then
               written += 1
               ReportPrinter.WriteRow(xbars(point).Row, 0, xbars(point).SSTotal, decimals, xbars(point).XPriLimits.Lower, decimals, xbars(point).XPriLimits.Upper, decimals, names(point), 0, he)
            End If
         Next point
      End If
      If written = 0 Then ReportPrinter.WriteCells(StringTable.GetString(988679), 0, he)
      ReportPrinter.WriteBlankLine(he)
   End Sub

End Module
End Namespace
