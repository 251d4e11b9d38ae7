' Writes two report pages for a fitted model from the shared fields _dataSet, _subModel, _report,
' _rulers, _sectionCount and _sectionList. The detail sheet lists every non-reference group with
' its label. The summary sheet prints label and value pairs for counts, missing data and fit
' statistics, then adds warnings when flags are set. Both pages use the same setup order: set the
' output width, give the title ruler 4, write the title block under ruler 1 tab stops, write the
' section title and register the section, then switch to ruler 4 for the body rows.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder12

        ''' <summary>
        ''' Builds the coefficient strings from _dataSet and _subModel before writing any output, so
        ''' they are ready before the sheet is printed.
        ''' </summary>
        Private Sub WriteDetailSheet()
            LogLinearModelHelpers.BuildCoefficientStrings(_dataSet, _subModel)
            ReportSettings.PageLayout.OutputWidth = 15
            _report.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyTabStops(_rulers(1), _report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            _report.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1114051), 0, _report)
            ' Registers this page under entry 43 in the running section list. WriteSummary
            ' registers entry 5, so each page has its own entry.
            ReportPrinter.AddSectionEntry(43, 43, _sectionCount, _sectionList)
            ' Body rows use ruler 4 tab stops, replacing the ruler 1 stops that were used for the
            ' title.
            ReportPrinter.ApplyTabStops(_rulers(4), _report)

            'Groups
            For _rowIndex = 1 To _dataSet.GroupCount
                ' The reference group gets no row. For example, with GroupCount 3 and
                ' ReferenceIndex 2, rows are written only for groups 1 and 3. If GroupCount is 0,
                ' no group rows are written.
                If _rowIndex <> _dataSet.ReferenceIndex Then
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ' The heading line, written in the (1,1) style, joins a prefix, the grouping
                    ' variable's name, a separator and the category at _rowIndex in Cat(0). The
                    ' group label then follows in the (0,0) style.
                    ReportPrinter.WriteCells(StringTable.GetString(1114128) + _dataSet.ReportData.Vars(_dataSet.GroupVarIndex).VarName & StringTable.GetString(567839) & _dataSet.ReportData.Cat(0).C(_rowIndex), 0, _report)
                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                    ReportPrinter.WriteCells(_dataSet.GroupLabels(_rowIndex), 0, _report)
                    ReportPrinter.WriteBlankLine(_report)
                End If
            Next

            ' Four fixed text lines and a blank line close the detail sheet after all group rows.
            ReportPrinter.WriteCells(StringTable.GetString(1114149), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114335), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114505), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114699), 0, _report)
            ReportPrinter.WriteBlankLine(_report)
        End Sub

        Private Sub WriteSummary()
            ReportSettings.PageLayout.OutputWidth = 15
            _report.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(_report)
            ReportPrinter.ApplyTabStops(_rulers(1), _report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            _report.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, _report)
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.AddSectionEntry(5, 5, _sectionCount, _sectionList)
            ReportPrinter.ApplyTabStops(_rulers(4), _report)
            ' Each summary row holds two label and value pairs, matching this header row, which
            ' repeats the same two captions for the left and right halves.
            ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, _report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _dataSet.ReportData.Vars(_dataSet.GroupVarIndex).VarName, 0, StringTable.GetString(898254), 0, _dataSet.Summary.Total, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114873), 0, _dataSet.ReportData.Vars(_dataSet.GroupVarIndex).Ref, 0, StringTable.GetString(867857), 0, _dataSet.Summary.Used, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(917123), 0, _dataSet.GroupCount, 0, StringTable.GetString(1111158), 0, _dataSet.Summary.Validation, 0, _report)

            'Factors
            If _dataSet.FactorCount > 0 Then
                ' The first factor's name is used when at least one factor exists. Otherwise a
                ' fixed string takes its place, so the row is never left without a label.
                FactorLabel = Factors(1).VarName
            Else
                FactorLabel = StringTable.GetString(165885)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(950182), 0, FactorLabel, 0, StringTable.GetString(1111197), 0, _dataSet.Summary.XMissing, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114904), 0, _dataSet.FactorMissingCount, 0, StringTable.GetString(1111269), 0, _dataSet.Summary.FMissing, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1114949), 0, _dataSet.ResponseCount, 0, StringTable.GetString(959022), 0, _dataSet.Summary.YMissing, 0, _report)
            ' Only the fit and scale statistics are formatted first, with XFormat and YFormat, and
            ' are passed with DoubleFlag. The right-hand counts are written as they are.
            ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(_dataSet.FitStatistic, XFormat), DoubleFlag, StringTable.GetString(1115002), 0, _dataSet.Nobs, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1111404), 0, ValueFormatter.FormatValue(_dataSet.ScaleStatistic, YFormat), DoubleFlag, StringTable.GetString(950035), 0, _dataSet.Weights(0), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1111421), 0, _dataSet.Deviance, DoubleFlag, StringTable.GetString(1111458), 0, _dataSet.DegreesOfFreedom, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1111501), 0, _dataSet.ChiSquare, DoubleFlag, StringTable.GetString(959193), 0, _dataSet.ChiSquareDf, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1111538), 0, _subModel.NumBs, DoubleFlag, StringTable.GetString(898532), 0, _dataSet.Iterations, 0, _report)

            ' Each separation warning is a block framed above and below by the same border line. A
            ' block prints only when its flag equals exactly 1, and both blocks print in turn if
            ' both flags are 1.
            If _subModel.CSeparation = 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1111807), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1112159), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1112323), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, _report)
            End If
            If _subModel.QSeparation = 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1112467), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1111977), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1112649), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1112815), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1111619), 0, _report)
            End If
            ' Section breaks are written last, after any warning blocks.
            ReportPrinter.WriteSectionBreaks(_report)
        End Sub

    End Class
End Namespace
