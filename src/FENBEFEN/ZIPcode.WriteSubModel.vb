' Writes one report section that tabulates each active predictor of a sub-model with its
' coefficient, standard error, ratio, p-value and confidence bounds. Rows are paged through the
' shared counter _linesOnPage: whenever it is zero, the title block, column ruler and three header
' rows are written first. After PageLimit rows, or after the last row, a section break resets the
' counter. Labels are taken first from d.Mdl(0) and then continue into d.Mdl(1), with one blank
' line between the two groups.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ZIPcode

    Private Sub WriteSubModel(ByRef d As ZIPRegSumType, _
        ByRef e As ZIPSubModelType)
        ' Essentially, this procedure prints the table of regression coefficients.
        Dim XstVar As Integer
        Dim QSqr, P As Double
        Dim i As Integer
        Dim Z, Q As Double
        Dim XStatus() As Integer
        Dim Ruler As ReportTypes.RulerType
        Dim XWeight() As Double

        ReportSettings.PageLayout.OutputWidth = 7 + e.NumActiveXs
        ' Starting at zero makes the first loop pass write the page heading.
        _linesOnPage = 0

        Call ReportPrinter.AddSectionEntry(4, 4, _sectionTotal, _sectionLists)

        ' Heading line 1:
        _heading.FirstSectionTitle = 1
        ' Flags whether the blank line separating the two label groups has been written, so it
        ' appears only once per call.
        XstVar = 0
        For i = 1 To e.NumActiveXs
            If _linesOnPage = 0 Then
                _heading.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_heading)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.ApplyTabStops(_rulers(1), _heading)
                Call ReportPrinter.ApplyFormatting(_heading, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1342946), 0, _heading)
                Call ReportPrinter.WriteBlankLine(_heading)
                ' These nine-entry arrays are rebuilt for every page heading and passed to
                ' BuildRulerFromSpacing to lay out the column positions; entry 0 has status 0 and
                ' weight 0.
                ReDim XStatus(8)
                XStatus(0) = 0
                XStatus(1) = 1
                XStatus(2) = 1
                XStatus(3) = 1
                XStatus(4) = 1
                XStatus(5) = 1
                XStatus(6) = 1
                XStatus(7) = 1
                XStatus(8) = 1
                ReDim XWeight(8)
                XWeight(0) = 0.0
                XWeight(1) = 0.5
                XWeight(2) = 2.1
                XWeight(3) = 1.2
                XWeight(4) = 0.8
                XWeight(5) = 0.8
                XWeight(6) = 1.1
                XWeight(7) = 1.1
                XWeight(8) = 0.4
                Call ReportPrinter.BuildRulerFromSpacing(Ruler, PadWidth, XWeight, XStatus)
                Call ReportPrinter.ApplyTabStops(Ruler, _heading)
                Call ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(951361), 0, StringTable.GetString(128886), 0, _
                StringTable.GetString(894855), 0, StringTable.GetString(1073107), 0, StringTable.GetString(416322) & d.CcStr & StringTable.GetString( _
                29085), 0, StringTable.GetString(416393) & d.CcStr & StringTable.GetString(29085), 0, _heading)

                Call ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(821983), 0, StringTable.GetString(951429), 0, _
                StringTable.GetString(188752), 0, StringTable.GetString(1073122), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _
                    _heading)

                ' Break line:
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(951488), 0, StringTable.GetString(951511), 0, _
                StringTable.GetString(951528), 0, StringTable.GetString(817308), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _
                    _heading)
                Call ReportPrinter.ApplyFormatting(_heading, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1

            ' Clears the previous row's cells; indices 1 to 7 are filled below and index 0 is not
            ' used.
            ReDim _rowValues(7)

            ' Row indices continue past the first model's predictors; for example, with
            ' d.Mdl(0).NumXs = 3, i = 5 reads d.Mdl(1).df(2).
            If i <= d.Mdl(0).NumXs Then
                _rowValues(1) = d.Mdl(0).df(i).Label
            Else
                If XstVar = 0 Then
                    Call ReportPrinter.WriteBlankLine(_heading)
                    XstVar = 1
                End If
                _rowValues(1) = d.Mdl(1).df(i - d.Mdl(0).NumXs).Label
            End If
            _rowValues(2) = ValueFormatter.FormatValue(e.Beta(i), _formatStrings(1))
            ' The standard error is the square root of the inverse-Hessian diagonal; a negative
            ' variance gets the -1.7E+308 marker, which also fails the Z > 0 test below.
            Z = e.HessInv(i, i)
            If Z >= 0 Then
                Z = Math.Sqrt(Z)
            Else
                Z = -1.7E+308
            End If

            _rowValues(3) = ValueFormatter.FormatValue(Z, _formatStrings(4))
            ' A zero or marked standard error skips the division, so Q, P and both bounds get the
            ' marker. Example: Beta = 0.5 and HessInv = 0.04 give Z = 0.2, Q = 2.5, QSqr = 6.25
            ' and P ≈ 0.0124, with bounds 0.5 ± ZAlpha × 0.2.
            If Z > 0 Then
                Q = e.Beta(i) / Z
                QSqr = Q * Q
                P = 1 - NormalDistribution.ChiSquareCdf(QSqr, 1)
                _rowValues(6) = ValueFormatter.FormatValue(e.Beta(i) - d.ZAlpha * Z, _formatStrings(1))
                _rowValues(7) = ValueFormatter.FormatValue(e.Beta(i) + d.ZAlpha * Z, _formatStrings(1))
            Else
                Q = -1.7E+308
                P = -1.7E+308
                _rowValues(6) = -1.7E+308
                _rowValues(7) = -1.7E+308
            End If
            _rowValues(4) = ValueFormatter.FormatValue(Q, _formatStrings(3))
            _rowValues(5) = ValueFormatter.FormatValue(P, _formatStrings(5))

            ' A label longer than SkipChars gets its own line, and the values follow on the next
            ' row with an empty first cell.
            If Len(_rowValues(1)) > d.SkipChars Then
                Call ReportPrinter.WriteCells(_rowValues(1), 0, _heading)
                Call ReportPrinter.WriteRow("", 0, _rowValues(2), PadWidth, _
                 _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), _
                 PadWidth, _rowValues(6), PadWidth, _rowValues(7), PadWidth, _heading)
            Else
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), PadWidth, _
                 _rowValues(3), PadWidth, _rowValues(4), PadWidth, _rowValues(5), _
                 PadWidth, _rowValues(6), PadWidth, _rowValues(7), PadWidth, _heading)
            End If

            ' Resetting the counter here makes the next pass start a new page heading.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or i = e.NumActiveXs Then
                _linesOnPage = 0
                Call ReportPrinter.WriteSectionBreaks(_heading)
            End If
        Next i
    End Sub
End Class
End Namespace
