' Writes a fit's analysis-of-variance table and its parameter correlation matrix into the shared
' report, and fills a table of label strings. Each writer runs only when a show flag on the fit is
' nonzero. It sets the page output width, writes a title chosen by ft.Id, then either emits rows
' itself through ReportPrinter or hands a configured MatPrintType to MatrixPrinter. The fields
' _report, _rowCells and _labelNames are class state shared by these methods, and _rowCells is
' reallocated before every ANOVA row.
Namespace Reporting
    Partial Friend NotInheritable Class FitReportWriter
        ''' <summary>
        ''' Report target passed to every ReportPrinter call here; WriteCorrelations also copies its
        ''' Ptt into the matrix print settings.
        ''' </summary>
        Private _report As ReportTypes.HeType
        ''' <summary>
        ''' Scratch row for the ANOVA table: cells 1 to 4 hold source, degrees of freedom, sum of
        ''' squares and mean square, and index 0 is never set.
        ''' </summary>
        Private _rowCells() As Object
        ''' <summary>
        ''' Label strings filled by LoadLabels at indices 1 to 52.
        ''' </summary>
        Private _labelNames() As String

        ''' <summary>
        ''' Builds the ANOVA table row by row, where each mean square is the row's sum of squares
        ''' divided by its degrees of freedom.
        ''' </summary>
        Private Sub WriteAnovaReport(ByRef ft As FitModels.CFitType)

            If ft.ShowAOV <> 0 Then
                ' Requires positive residual degrees of freedom, so the error mean square below
                ' never divides by zero or a negative count.
                If ft.FPT.NumNmObs - ft.FPT.NumParms > 0 Then

                    ReportSettings.PageLayout.OutputWidth = 13

                    Dim StrWk As String
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    _report.FirstSectionTitle = 1

                    StrWk = ""
                    ' Only Id 0 and 1 have a title; any other Id leaves StrWk empty and an empty
                    ' section title is written.
                    Select Case ft.Id
                        Case 0 : StrWk = StringTable.GetString(1243903)
                        Case 1 : StrWk = StringTable.GetString(1243988)
                    End Select

                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ReportPrinter.WriteTitleBlock(_report)
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ReportPrinter.WriteSectionTitle(StrWk, 0, _report)
                    ReportPrinter.WriteBlankLine(_report)

                    Dim Ruler As ReportTypes.RulerType

                    ' Ten spacing values, indices 0 to 9, that ApplyRulerPreset turns into column
                    ' positions before ApplyTabStops installs them on the report.
                    Dim SpaceR(9) As Double
                    SpaceR(0) = 0.0#
                    SpaceR(1) = 0.5
                    SpaceR(2) = 2.0
                    SpaceR(3) = 1.6
                    SpaceR(4) = 1.6
                    SpaceR(5) = 1.6
                    SpaceR(6) = 0.9
                    SpaceR(7) = 0.3
                    SpaceR(8) = 0.7
                    SpaceR(9) = 0.7
                    ReportPrinter.ApplyRulerPreset(0, SpaceR, Ruler)
                    ReportPrinter.ApplyTabStops(Ruler, _report)

                    ' Two header lines of four cells each, written with the formatting set just
                    ' above.
                    ReportPrinter.WriteCells(StringTable.GetString(584088), 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(950907), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, _report)

                    ' Switches formatting back before the data rows so only the header lines carry
                    ' the heading format.
                    ReportPrinter.ApplyFormatting(_report, 0, 0)

                    ' ReDim without Preserve clears the row, so no value from the previous row can
                    ' leak into this one.
                    ReDim _rowCells(7)
                    _rowCells(1) = StringTable.GetString(204463)
                    _rowCells(2) = StringTable.GetString(28070)
                    _rowCells(3) = ValueFormatter.FormatValue(ft.MeanSS, ft.FmtSb)
                    _rowCells(4) = ValueFormatter.FormatValue(ft.MeanSS, ft.FmtSb)
                    ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _rowCells(4), 0, _report)

                    ReDim _rowCells(7)
                    _rowCells(1) = StringTable.GetString(584088)
                    _rowCells(2) = CStr(ft.FPT.NumParms)
                    ' Explained sum of squares is total minus error, split over NumParms; for
                    ' example TotalSS 50, SSError 8 and NumParms 3 give 42 and a mean square of
                    ' 14.
                    _rowCells(3) = ValueFormatter.FormatValue(ft.TotalSS - ft.FPT.SSError, ft.FmtSS)
                    _rowCells(4) = ValueFormatter.FormatValue((ft.TotalSS - ft.FPT.SSError) / ft.FPT.NumParms, ft.FmtSS)
                    ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _rowCells(4), 0, _report)

                    ' Skipped when there is a single parameter, which also keeps ModelSS from
                    ' being divided by zero.
                    If ft.FPT.NumParms - 1 > 0 Then
                        ReDim _rowCells(7)
                        _rowCells(1) = StringTable.GetString(812448)
                        _rowCells(2) = CStr(ft.FPT.NumParms - 1)
                        _rowCells(3) = ValueFormatter.FormatValue(ft.ModelSS, ft.FmtSS)
                        _rowCells(4) = ValueFormatter.FormatValue(ft.ModelSS / (ft.FPT.NumParms - 1), ft.FmtSS)
                        ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _rowCells(4), 0, _report)
                    End If

                    If ft.FPT.NumNmObs - ft.FPT.NumParms > 0 Then
                        ReDim _rowCells(7)
                        _rowCells(1) = StringTable.GetString(340974)
                        ' Residual degrees of freedom; with 10 observations and 3 parameters this
                        ' row shows 7 and SSError divided by 7.
                        _rowCells(2) = CStr(ft.FPT.NumNmObs - ft.FPT.NumParms)
                        _rowCells(3) = ValueFormatter.FormatValue(ft.FPT.SSError, ft.FmtSS)
                        _rowCells(4) = ValueFormatter.FormatValue(ft.FPT.SSError / (ft.FPT.NumNmObs - ft.FPT.NumParms), ft.FmtSS)
                        ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _rowCells(4), 0, _report)
                    End If

                    ' The two total rows pass only three cells, so no mean square is printed for
                    ' them; with 10 observations their degrees of freedom are 9 and 10.
                    ReDim _rowCells(7)
                    _rowCells(1) = StringTable.GetString(799498)
                    _rowCells(2) = CStr(ft.FPT.NumNmObs - 1)
                    _rowCells(3) = ValueFormatter.FormatValue(ft.FPT.CtotalSS, ft.FmtSS)
                    ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _report)

                    ReDim _rowCells(7)
                    _rowCells(1) = StringTable.GetString(553682)
                    _rowCells(2) = CStr(ft.FPT.NumNmObs)
                    _rowCells(3) = ValueFormatter.FormatValue(ft.TotalSS, ft.FmtSS)
                    ReportPrinter.WriteCells(_rowCells(1), 0, _rowCells(2), 0, _rowCells(3), 0, _report)

                    ReportPrinter.WriteBlankLine(_report)


                    ReportPrinter.WriteBlankLine(_report)


                End If
            End If

        End Sub

        ''' <summary>
        ''' Prints the parameter correlation matrix through MatrixPrinter when ShowCorrs is nonzero.
        ''' </summary>
        Private Sub WriteCorrelations(ByRef ft As FitModels.CFitType)


            If ft.ShowCorrs <> 0 Then

                ' Registers a section entry on the fit's section list before anything is printed.
                ReportPrinter.AddSectionEntry(156, 14, ft.SectionCount, ft.SectionList)

                ' Output width grows with the number of parameters; 5 parameters give a width of
                ' 9.
                ReportSettings.PageLayout.OutputWidth = 4 + ft.FPT.NumParms


                Dim tMP As MatrixPrinter.MatPrintType
                ' Resets the print settings first so fields not set below start from the
                ' MatrixPrinter defaults.
                MatrixPrinter.ResetPrintType(tMP)

                tMP.Page = _report.Ptt

                Dim StrWk As String
                Select Case ft.Id
                    Case 0 : StrWk = StringTable.GetString(1244101)
                    Case 1 : StrWk = StringTable.GetString(1244194)
                End Select

                tMP.SectionTitle = StrWk

                tMP.Dbl = ft.Dbl
                ' Sets ColFormat for indices 1 through 6, the same count as MaxColumns below.
                For i As Integer = 1 To 6
                    tMP.ColFormat(i) = StringTable.GetString(892355)
                Next


                tMP.NumHeaders = 1
                tMP.BoldHeaders = -1
                tMP.UnderlineHeaders = -1
                tMP.MatFormat = 1

                ' Square matrix of NumParms by NumParms, with rows and columns all labelled from
                ' ft.BetaName.
                tMP.NumRows = ft.FPT.NumParms : tMP.NumColumns = ft.FPT.NumParms

                ' Row limit comes from the page layout, and the column limit is fixed at 6.
                tMP.MaxRows = ReportSettings.PageLayout.PageLimit : tMP.MaxColumns = 6

                Dim Ruler As ReportTypes.RulerType
                ' Label and data rulers share the same seven tab positions and differ only in the
                ' last six values, 0 for labels and 3 for data.
                ReportPrinter.SetRulerSixTabStops(Ruler, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
                tMP.LabelRuler = Ruler
                ReportPrinter.SetRulerSixTabStops(Ruler, 7L, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 3, 3, 3, 3, 3, 3)
                tMP.DataRuler = Ruler

                ' Draws ft.Corr with the label and data rulers built above, then two blank lines
                ' end the section.
                MatrixPrinter.PrintMatrix(0, tMP, ft.Corr, ft.BetaName, ft.BetaName, ft.BetaName, _report)

                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteBlankLine(_report)

            End If

        End Sub

        ''' <summary>
        ''' Reallocates the label table and fills indices 1 to 52 from the string table, leaving
        ''' index 0 as Nothing. Several entries reuse string IDs that also appear in the ANOVA
        ''' table, and entries 19 and 26 load the same string.
        ''' </summary>
        Private Sub LoadLabels()
            ReDim _labelNames(52)
            _labelNames(1) = StringTable.GetString(1244315)
            _labelNames(2) = StringTable.GetString(557119)
            _labelNames(3) = StringTable.GetString(798352)
            _labelNames(4) = StringTable.GetString(811815)
            _labelNames(5) = StringTable.GetString(452452)
            _labelNames(6) = StringTable.GetString(584088)
            _labelNames(7) = StringTable.GetString(809744)
            _labelNames(8) = StringTable.GetString(796405)
            _labelNames(9) = StringTable.GetString(811864)
            _labelNames(10) = StringTable.GetString(811881)
            _labelNames(11) = StringTable.GetString(412105)
            _labelNames(12) = StringTable.GetString(437238)
            _labelNames(13) = StringTable.GetString(811902)
            _labelNames(14) = StringTable.GetString(811955)
            _labelNames(15) = StringTable.GetString(812042)
            _labelNames(16) = StringTable.GetString(812119)
            _labelNames(17) = StringTable.GetString(812138)
            _labelNames(18) = StringTable.GetString(352901)
            _labelNames(19) = StringTable.GetString(568862)
            _labelNames(20) = StringTable.GetString(13674)
            _labelNames(21) = StringTable.GetString(10248)
            _labelNames(22) = StringTable.GetString(812163)
            _labelNames(23) = StringTable.GetString(812216)
            _labelNames(24) = StringTable.GetString(812293)
            _labelNames(25) = StringTable.GetString(812344)
            _labelNames(26) = StringTable.GetString(568862)
            _labelNames(27) = StringTable.GetString(553675)
            _labelNames(28) = StringTable.GetString(808514)
            _labelNames(29) = StringTable.GetString(84070)
            _labelNames(30) = StringTable.GetString(812395)
            _labelNames(31) = StringTable.GetString(812414)
            _labelNames(32) = StringTable.GetString(812435)
            _labelNames(33) = StringTable.GetString(57007)
            _labelNames(34) = StringTable.GetString(340963)
            _labelNames(35) = StringTable.GetString(84133)
            _labelNames(36) = StringTable.GetString(718396)
            _labelNames(37) = StringTable.GetString(647241)
            _labelNames(38) = StringTable.GetString(799926)
            _labelNames(39) = StringTable.GetString(204463)
            _labelNames(40) = StringTable.GetString(799939)
            _labelNames(41) = StringTable.GetString(799228)
            _labelNames(42) = StringTable.GetString(800021)
            _labelNames(43) = StringTable.GetString(584088)
            _labelNames(44) = StringTable.GetString(553682)
            _labelNames(45) = StringTable.GetString(340974)
            _labelNames(46) = StringTable.GetString(812448)
            _labelNames(47) = StringTable.GetString(799498)
            _labelNames(48) = StringTable.GetString(812481)
            _labelNames(49) = StringTable.GetString(810620)
            _labelNames(50) = StringTable.GetString(810679)
            _labelNames(51) = StringTable.GetString(810738)
            _labelNames(52) = StringTable.GetString(812556)
        End Sub

    End Class
End Namespace
