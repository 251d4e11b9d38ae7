' Writes a bootstrap regression report section: it sets the output width, then prints a group of
' per-alpha rows for each statistic and for each X value, followed by a method summary, optional
' notes, coefficient blocks and a picture section. After each group, Build checks whether the next
' _alphaCount rows would pass PageLimit, and if so it calls StartNewPage, which writes the page
' title and the two-line column heading. Both methods work through shared fields (_regression,
' _document, _rulers, _rowLabel, _className, _index). StartNewPage reads _rulers at indexes 1, 6
' and 15.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

#Region "Private Variables "
#End Region

#Region "Methods"

   Private Sub Build()
      ' _alphaCount is never below 6, so page-break checks always reserve room for at least six
      ' rows. For example, NAlphas = 3 gives 6, and NAlphas = 9 gives 9.
      If _regression.BT.NAlphas < 6 Then
         _alphaCount = 6
      Else
         _alphaCount = _regression.BT.NAlphas
      End If

      ' Worked example: with _alphaCount = 6, NoInt = 0 and NXVals = 2, the width is 4 + 6 * (3 +
      ' 1 + 2) = 40. A nonzero NoInt drops the middle term to 0.
      ReportSettings.PageLayout.OutputWidth = 4 + _alphaCount * (3 + (1 - _regression.NoInt) + _regression.NXVals)
      If _regression.Notes <> 0 Then
         ' Notes add 7 to the width computed above.
         ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 7
      End If

      ' The section entry is registered and the title flag is set before the first page is
      ' started, so the first title block uses them.
      ReportPrinter.AddSectionEntry(57, 57, _sectionCount, _sectionLists)
      _document.FirstSectionTitle = 1
      Call StartNewPage()

      ' A bootstrap problem prints only the two messages and leaves, so the method summary, notes,
      ' coefficient blocks and WritePictureSection are all skipped.
      If _regression.BT.Trouble <> 0 Then
         ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _document)
         ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _document)
         ReportPrinter.WriteBlankLine(_document)
         Exit Sub
      Else
         ' The B0 rows are written only when BT.NoInt is 0.
         If _regression.BT.NoInt = 0.0# Then
            RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(387269), _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.B0, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            ' This check follows every block. It breaks the page when the current position plus
            ' _alphaCount would exceed PageLimit, so the next block is not split across pages.
            If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
               Call StartNewPage()
            End If
         End If

         RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(953647), _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.B1, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            Call StartNewPage()
         End If

         RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(201047), _regression.FmtR2, _regression.FmtPr, _regression.BT.LRB.r, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            Call StartNewPage()
         End If

         RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(647241), _regression.FmtR2, _regression.FmtPr, _regression.BT.LRB.R2, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            Call StartNewPage()
         End If

         RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(955773), _regression.FmtSE, _regression.FmtPr, _regression.BT.LRB.S, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            Call StartNewPage()
         End If

         If _regression.BT.NoInt = 0.0# Then
            RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(955826), _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.Bo0, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
               Call StartNewPage()
            End If
         End If

         RegressionMethods.WriteDetailRowsCompact(StringTable.GetString(955867), _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.Bo1, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            Call StartNewPage()
         End If

         If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
            ' This break happens only if X-value blocks follow. With NXVals = 0 both loops are
            ' skipped.
            If _regression.NXVals > 0 Then Call StartNewPage()
         End If

         For _index = 1 To _regression.NXVals
            ' Each label joins the X column label, a separator and XVals(_index) formatted with
            ' FmtX, and is then prefixed with the Y column label. YCL uses the same index as
            ' XVals, starting at 1.
            _rowLabel = (_regression.Collab(_regression.Xp)) & StringTable.GetString(567839) & ValueFormatter.FormatValue(_regression.XVals(_index), _regression.FmtX)
            _rowLabel = StringTable.GetString(928655) & _regression.Collab(_regression.Yp) & StringTable.GetString(926351) & _rowLabel
            RegressionMethods.WriteDetailRowsCompact(_rowLabel, _regression.FmtY, _regression.FmtPr, _regression.BT.LRB.YCL(_index), _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)

            If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then
               Call StartNewPage()
            End If
         Next _index

         For _index = 1 To _regression.NXVals
            _rowLabel = (_regression.Collab(_regression.Xp)) & StringTable.GetString(567839) & ValueFormatter.FormatValue(_regression.XVals(_index), _regression.FmtX)
            _rowLabel = StringTable.GetString(955900) & _regression.Collab(_regression.Yp) & StringTable.GetString(926351) & _rowLabel
            RegressionMethods.WriteDetailRowsCompact(_rowLabel, _regression.FmtY, _regression.FmtPr, _regression.BT.LRB.YPL(_index), _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            ' No page break is taken after the last YPL block. After the loop, only a blank line
            ' and the summary follow.
            If _index < _regression.NXVals Then If ReportSettings.PageLayout.CurrentPage + _alphaCount > ReportSettings.PageLayout.PageLimit Then Call StartNewPage()
         Next _index
      End If

      ReportPrinter.WriteBlankLine(_document)

      ' The summary line combines a method text chosen by BT.Method (0 or any other value), a type
      ' text chosen by CL_Type, and the count Nb.
      If _regression.BT.Method = 0 Then
         _rowLabel = StringTable.GetString(842862)
      Else
         _rowLabel = StringTable.GetString(57007)
      End If

      If _regression.BT.CL_Type = 0 Then
         _className = StringTable.GetString(147311)
      Else
         _className = StringTable.GetString(928832)
      End If

      _rowLabel = StringTable.GetString(928853) & _rowLabel & StringTable.GetString(928890) & _className & StringTable.GetString(928943) & CStr(_regression.BT.Nb) & StringTable.GetString(198807)
      ReportPrinter.WriteCells(_rowLabel, 0, _document)
      ' _rowLabel and _className are shared fields, so they are overwritten here after their use
      ' in the summary.
      _rowLabel = StringTable.GetString(287310)
      _className = StringTable.GetString(287310)
      ReportPrinter.WriteBlankLine(_document)

      If _regression.Notes = 1 Then
         Call RegressionMethods.WriteReportSection(21, _document)
      End If

      ' _captions is reallocated with indexes 0 to 4, discarding earlier contents, before
      ' BuildCoefficientBlocks runs.
      ReDim _captions(4)
      Call BuildCoefficientBlocks()

      ' The picture section is written only when _iterationCount is positive. It gets the
      ' captions, labels and rulers prepared above.
      If _iterationCount > 0 Then
         _document.PictureSizeFlag = _regression.PictureSizeFlag
         _document.FirstSectionTitle = 1
         Call ReportPrinter.WritePictureSection(_iterationCount, StringTable.GetString(858604), 58, 58, 21, _captions, _sectionCount, _labelsText, _rulers, _sectionLists, _document)
      End If
   End Sub

   ''' <summary>
   ''' Starts a page in this order: title ruler 6, title block, ruler 1 with formatting on for the
   ''' section title, then ruler 15 for the two heading lines, then formatting off. Body rows
   ''' written after this call are unformatted and use ruler 15.
   ''' </summary>
   Private Sub StartNewPage()
      _document.TitleRuler = _rulers(6)
      Call ProgressReporter.DoEvents()
      Call ReportPrinter.WriteTitleBlock(_document)
      Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
      Call ReportPrinter.ApplyFormatting(_document, 1, 1)
      Call ReportPrinter.WriteSectionTitle(StringTable.GetString(858569), 0, _document)
      Call ReportPrinter.WriteBlankLine(_document)
      Call ReportPrinter.ApplyTabStops(_rulers(15), _document)
      Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _document)
      Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)
      Call ReportPrinter.ApplyFormatting(_document, 0, 0)
   End Sub
#End Region

End Class
End Namespace
