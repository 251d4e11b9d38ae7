' Writes the serial-correlation part of a regression report into the shared _document through
' ReportPrinter calls. Formatting is switched on for titles and headers and off for body rows.
' First comes a table of 24 lag values from SectionValues, laid out as three column pairs of eight
' rows, each value flagged when its Fisher z statistic is large. Then a Durbin-Watson block is
' written: results are computed into _regression.DW and printed, or replaced by a message when N
' exceeds the configured limit. SectionValues must be filled before WriteSerialCorrelation runs.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport4

        ''' <summary>
        ''' Holds the three formatted value cells of one table row at indices 1 to 3; index 0 is
        ''' never used, and the array is reallocated for every row.
        ''' </summary>
        Private LabelArray As Object()
        ''' <summary>
        ''' Read at indices 1 to 24 only, one entry per lag; nothing here assigns it.
        ''' </summary>
        Private SectionValues As Object()

        Private Sub WriteSerialCorrelation()
            ' The width depends on whether notes are on: Notes = 0 gives 20, any other value gives
            ' 36.
            If (_regression.Notes = 0) Then ReportSettings.PageLayout.OutputWidth = 20 Else ReportSettings.PageLayout.OutputWidth = 36
            _document.TitleRuler = _rulers(6)
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(864206), 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)

            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            Call ReportPrinter.AddSectionEntry(21, 21, _sectionCount, _sectionLists)
            Call ReportPrinter.ApplyTabStops(_rulers(10), _document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            ' Both header rows repeat the same label pattern three times, once for each lag/value
            ' column pair of the table below.
            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _document)
            Call ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

            Call ReportPrinter.ApplyTabStops(_rulers(11), _document)

            ' Row i carries lags i, i+8 and i+16, so row 3 shows lags 3, 11 and 19, and the eight
            ' rows cover lags 1 to 24.
            For VariableIndex = 1 To 8
                ReDim LabelArray(3)
                LabelArray(1) = ValueFormatter.FormatValue(SectionValues(VariableIndex), _regression.FmtR2)
                ' A value equal to -1.7E+308 is still formatted and printed, but it skips the z
                ' test and never receives the flag.
                If SectionValues(VariableIndex) <> -1.7E+308 Then
                    ' The second argument is N minus the lag; for example, N = 50 at lag 3 passes
                    ' 47. The flag string is appended when the statistic's magnitude is above
                    ' 1.645.
                    If (Math.Abs(RegressionMethods.ComputeFisherZStatistic(SectionValues(VariableIndex), _regression.N - VariableIndex)) > 1.645) Then LabelArray(1) = LabelArray(1) & StringTable.GetString(193246)
                End If
                LabelArray(2) = ValueFormatter.FormatValue(SectionValues(VariableIndex + 8), _regression.FmtR2)
                If SectionValues(VariableIndex + 8) <> -1.7E+308 Then
                    If (Math.Abs(RegressionMethods.ComputeFisherZStatistic(SectionValues(VariableIndex + 8), _regression.N - VariableIndex - 8)) > 1.645) Then LabelArray(2) = LabelArray(2) & StringTable.GetString(193246)
                End If
                LabelArray(3) = ValueFormatter.FormatValue(SectionValues(VariableIndex + 16), _regression.FmtR2)
                If SectionValues(VariableIndex + 16) <> -1.7E+308 Then
                    If (Math.Abs(RegressionMethods.ComputeFisherZStatistic(SectionValues(VariableIndex + 16), _regression.N - VariableIndex - 16)) > 1.645) Then LabelArray(3) = LabelArray(3) & StringTable.GetString(193246)
                End If
                ' Each value cell is preceded by its lag number, which is printed as a plain
                ' numeric cell.
                Call ReportPrinter.WriteRow(VariableIndex, _regression.Dbl, LabelArray(1), _regression.Dbl, VariableIndex + 8, _regression.Dbl, LabelArray(2), _regression.Dbl, VariableIndex + 16, _regression.Dbl, LabelArray(3), _regression.Dbl, _document)
            Next VariableIndex
            Call ReportPrinter.WriteBlankLine(_document)
            ' The note section is appended only when Notes is exactly 1.
            If (_regression.Notes = 1) Then Call RegressionMethods.WriteReportSection(15, _document)

            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
            _document.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)

            ' The configured limit is stored into the DW structure before the comparison, so it is
            ' set even when the test is skipped.
            _regression.DW.MaxN = ReportSettings.MaxDurbinWatsonN
            ' When N exceeds the limit, three explanatory lines are written and the method returns
            ' early, so no statistic, probabilities or note section 16 are produced.
            If _regression.DW.MaxN < _regression.N Then
                Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                Call ReportPrinter.WriteCells(StringTable.GetString(953873) & CStr(ReportSettings.MaxDurbinWatsonN) & StringTable.GetString(953978), 0, _document)
                Call ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _document)
                Call ReportPrinter.WriteCells(StringTable.GetString(954163) & CStr(_regression.N), 0, _document)
                Call ReportPrinter.WriteBlankLine(_document)
                Exit Sub
            End If

            _regression.DW.XType = 1
            ' XType is set to 1 beforehand; this call fills DW.DW, PosProb and NegProb, which the
            ' lines below read.
            Call ChartDrawer.ComputeDurbinWatson(CInt(_regression.N), 1, _regression.NoInt, XValues, CrossProductMatrix, _regression.DW)

            Call ReportPrinter.ApplyTabStops(_rulers(12), _document)
            Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(954262), 0, _document)

            Call ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(954301), 0, _document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

            Call ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_regression.DW.DW, StringTable.GetString(894553)), _regression.Dbl, _document)
            ' A negative probability leaves the marker cell empty. Otherwise it is compared with
            ' Alpha1: with Alpha1 = 0.05, PosProb = 0.01 selects the first string and 0.2 selects
            ' the second.
            If _regression.DW.PosProb < 0 Then
                ExportPath = ""
            ElseIf _regression.DW.PosProb < _regression.Alpha1 Then
                ExportPath = StringTable.GetString(199614)
            Else
                ExportPath = StringTable.GetString(199621)
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_regression.DW.PosProb, _regression.FmtPr), _regression.Dbl, ExportPath, 0, _document)

            ' The negative-direction probability uses the same three-way marker rule as the
            ' positive one above.
            If _regression.DW.NegProb < 0 Then
                ExportPath = ""
            ElseIf _regression.DW.NegProb < _regression.Alpha1 Then
                ExportPath = StringTable.GetString(199614)
            Else
                ExportPath = StringTable.GetString(199621)
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_regression.DW.NegProb, _regression.FmtPr), _regression.Dbl, ExportPath, 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)
            ' This note section can only appear when the Durbin-Watson statistic was actually
            ' computed.
            If (_regression.Notes = 1) Then Call RegressionMethods.WriteReportSection(16, _document)

        End Sub

    End Class
End Namespace
