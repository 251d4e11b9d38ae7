' Writes the confidence-limits section of a regression report: one labeled block of rows per
' statistic, then a footnote, optional notes and a chart. WriteConfidenceLimits drives the output.
' It calls WriteHeader to open the section and again whenever the next block might not fit on the
' current page, so each new page starts with the same title and column headings. Both methods
' share the class's _document, _rulers and section lists. Precision must be set before the first
' block, because the page checks use it.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport4

    ''' <summary>
    ''' WriteDetailRowsCompact builds the row text from a label, number formats, one statistic's
    ''' limits and the alpha levels. This method decides only which statistics appear, their order
    ''' and where pages break.
    ''' </summary>
    Private Sub WriteConfidenceLimits()
        'Confidence Limits on Y
        Dim Phrase As String
        ' Precision is the larger of 6 and the number of alpha levels. It is also the number of
        ' lines reserved for each block in the page checks below.
        If (_regression.BT.NAlphas < 6) Then
            Precision = 6
        Else
            Precision = _regression.BT.NAlphas
        End If
        ' The width adds Precision columns for each unit: three fixed units, one more when there
        ' is an intercept, and one per X value. For example, 3 alphas, an intercept and 2 X values
        ' give Precision 6 and a width of 4 + 6 × 6 = 40, or 47 with notes.
        ReportSettings.PageLayout.OutputWidth = 4 + Precision * (3 + (1 - _regression.NoInt) + _regression.NXVals)
        If _regression.Notes <> 0 Then
            ReportSettings.PageLayout.OutputWidth += 7
        End If
        ReportPrinter.AddSectionEntry(57, 57, _sectionCount, _sectionLists)
        _document.FirstSectionTitle = 1
        WriteHeader()
        ' When BT reports trouble, the method writes two message lines and returns, so no
        ' statistic rows, footnote, notes or chart appear.
        If (_regression.BT.Trouble <> 0) Then
            ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            Return
        End If
        ' The intercept rows, here and for Bo0 below, are written only when BT.NoInt is zero.
        If (_regression.BT.NoInt = 0) Then
            Phrase = StringTable.GetString(387269)
            RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.B0, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            ' After each block, a new page with headings is started if another Precision lines
            ' would pass the page limit, so a block is not split across pages.
            If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
                WriteHeader()
            End If
        End If
        Phrase = StringTable.GetString(953647)
        RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.B1, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
            WriteHeader()
        End If
        Phrase = StringTable.GetString(201047)
        RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtR2, _regression.FmtPr, _regression.BT.LRB.r, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
            WriteHeader()
        End If
        Phrase = StringTable.GetString(647241)
        RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtR2, _regression.FmtPr, _regression.BT.LRB.R2, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
            WriteHeader()
        End If
        Phrase = StringTable.GetString(955773)
        RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtSE, _regression.FmtPr, _regression.BT.LRB.S, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
            WriteHeader()
        End If
        If (_regression.BT.NoInt = 0) Then
            Phrase = StringTable.GetString(955826)
            RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.Bo0, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
                WriteHeader()
            End If
        End If
        Phrase = StringTable.GetString(955867)
        RegressionMethods.WriteDetailRowsCompact(Phrase, _regression.FmtB, _regression.FmtPr, _regression.BT.LRB.Bo1, _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
            WriteHeader()
        End If
        If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit AndAlso _regression.NXVals > 0) Then
            WriteHeader()
        End If
        ' Writes one confidence-limit block per X value, labeled with the Y column name, the X
        ' column name and that X value formatted with FmtX.
        For RowLimit = 1 To _regression.NXVals
            ExportPath = _regression.Collab(_regression.Xp) + StringTable.GetString(567839) + ValueFormatter.FormatValue(_regression.XVals(RowLimit), _regression.FmtX)
            ExportPath = StringTable.GetString(928655) + _regression.Collab(_regression.Yp) + StringTable.GetString(926351) + ExportPath
            RegressionMethods.WriteDetailRowsCompact(ExportPath, _regression.FmtY, _regression.FmtPr, _regression.BT.LRB.YCL(RowLimit), _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
                WriteHeader()
            End If
        Next
        For RowLimit = 1 To _regression.NXVals
            ExportPath = _regression.Collab(_regression.Xp) + StringTable.GetString(567839) + ValueFormatter.FormatValue(_regression.XVals(RowLimit), _regression.FmtX)
            ExportPath = StringTable.GetString(955900) + _regression.Collab(_regression.Yp) + StringTable.GetString(926351) + ExportPath
            RegressionMethods.WriteDetailRowsCompact(ExportPath, _regression.FmtY, _regression.FmtPr, _regression.BT.LRB.YPL(RowLimit), _regression.BT.NAlphas, _regression.BT.Alpha, _regression.Dbl, _document)
            ' The page check is skipped after the last prediction block because the footnote comes
            ' next, not another block.
            If RowLimit < _regression.NXVals Then
                If (ReportSettings.PageLayout.CurrentPage + Precision > ReportSettings.PageLayout.PageLimit) Then
                    WriteHeader()
                End If
            End If
        Next
        ReportPrinter.WriteBlankLine(_document)
        If (_regression.BT.Method = 0) Then
            ExportPath = StringTable.GetString(842862)
        Else
            ExportPath = StringTable.GetString(57007)
        End If
        If (_regression.BT.CL_Type = 0) Then
            ExportFormat = StringTable.GetString(147311)
        Else
            ExportFormat = StringTable.GetString(928832)
        End If
        ' The footnote combines the wording chosen by Method, the wording chosen by CL_Type, and
        ' the count Nb.
        ExportPath = StringTable.GetString(928853) + ExportPath + StringTable.GetString(928890) + ExportFormat + StringTable.GetString(928943) + CStr(_regression.BT.Nb) + StringTable.GetString(198807)
        ReportPrinter.WriteCells(ExportPath, 0, _document)
        ' ExportPath and ExportFormat are class-level fields, not locals, so they are emptied here
        ' rather than left holding the footnote text.
        ExportPath = ""
        ExportFormat = ""
        ReportPrinter.WriteBlankLine(_document)
        If (_regression.Notes = 1) Then
            RegressionMethods.WriteReportSection(21, _document)
        End If
        ' ReDim without Preserve makes SeriesNames a fresh array with indexes 0 to 4 before
        ' RunRegressions. The chart section is written only if TableRows is positive after that
        ' call.
        ReDim SeriesNames(4)
        RunRegressions()
        If (TableRows > 0) Then
            _document.PictureSizeFlag = _regression.PictureSizeFlag
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(TableRows, StringTable.GetString(858604), 58, 58, 21, SeriesNames, _sectionCount, CategoryLabels, _rulers, _sectionLists, _document)
        End If
    End Sub


    ''' <summary>
    ''' Starts a page of this section: title block, section heading, then two heading rows laid out
    ''' on ruler 15. WriteConfidenceLimits calls it once at the start and again at each page break
    ''' it detects.
    ''' </summary>
    Private Sub WriteHeader()

        _document.TitleRuler = _rulers(6)
        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ' The formatting set by this call is reset by the call with zeros at the end, so it covers
        ' only the section heading and the heading rows.
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteSectionHeader(StringTable.GetString(858569), "", 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyTabStops(_rulers(15), _document)
        ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _document)
        ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
    End Sub
End Class
End Namespace
