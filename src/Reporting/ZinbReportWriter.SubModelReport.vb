Namespace Reporting
    Partial Friend NotInheritable Class ZinbReportWriter

        ''' <summary>
        ''' Writes one sub-model's coefficient table: each term's coefficient, odds ratio and
        ''' confidence limits, with the heading repeated at the start of every page.
        ''' </summary>
        Private Sub WriteSubModel(ByRef Summary As FENBEFEN.ZINBRegSumType, ByRef SubModel As FENBEFEN.ZINBSubModelType)


            'Setup the report
            ReportSettings.PageLayout.OutputWidth = 7 + SubModel.NumActiveXs
            'These variables keep track of where we are in the output
            _linesOnPage = 0

            'Set the section pointers
            ReportPrinter.AddSectionEntry(7, 7, _sectionCount, _sectionLists)

            'Set up the paragraph text.  Use the Report Writer's paragraph text
            '   command to add each line
            Report.FirstSectionTitle = 1

            Dim WroteBreak As Integer = 0
            'Determine if the intercept is present
            Dim StartB As Integer = 1
            ' With an intercept, coefficient 1 is the intercept and gets no row, so the table
            ' starts at coefficient 2.
            If (Summary.Mdl(0).Intercept = 1) Then StartB = 2
            Dim NumB As Int32
            For NumB = StartB To SubModel.NumActiveXs
                If (_linesOnPage = 0) Then

                    'Write the section title and paragraph text report
                    Report.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Report)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Report)

                    'Create the table's report definition and writes the table column
                    '   header titles
                    ReportPrinter.ApplyFormatting(Report, 1, 1)
                    'Title the table
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1072424), 0, Report)

                    'This command creates the table's heading (all the text above the line)
                    ReportPrinter.WriteBlankLine(Report)

                    'This command sets the column attributes.
                    Dim ColAttCol(8) As Integer
                    ColAttCol(0) = 0
                    ColAttCol(1) = 1
                    ColAttCol(2) = 1
                    ColAttCol(3) = 1
                    ColAttCol(4) = 1
                    ColAttCol(5) = 1
                    ColAttCol(6) = 1
                    ColAttCol(7) = 1
                    ColAttCol(8) = 1
                    Dim ColWordsCol() As Double
                    ReDim ColWordsCol(8)
                    ColWordsCol(0) = 0
                    ColWordsCol(1) = 0.5
                    ColWordsCol(2) = 2.1
                    ColWordsCol(3) = 1.2
                    ColWordsCol(4) = 1.2
                    ColWordsCol(5) = 1.2
                    ColWordsCol(6) = 1.1
                    ColWordsCol(7) = 1.1
                    ColWordsCol(8) = 0.4
                    ' Set col attributes
                    Dim ColAtt As ReportTypes.RulerType
                    ReportPrinter.BuildRulerFromSpacing(ColAtt, CellSpacing, ColWordsCol, ColAttCol)
                    ReportPrinter.ApplyTabStops(ColAtt, Report)
                    ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(951361), 0, StringTable.GetString(1072447), 0, StringTable.GetString(416322) & Summary.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Summary.CcStr & StringTable.GetString(29085), 0, Report)
                    ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(821983), 0, StringTable.GetString(951446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Report)
                    ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(951488), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Report)
                    'This command finalizes the heading
                    ReportPrinter.ApplyFormatting(Report, 0, 0)

                End If
                ' Rows skipped by the name check below still count toward the page limit.
                _linesOnPage = _linesOnPage + 1

                'Format the data as needed
                ReDim _rowValues(5)

                If (NumB = 0) Then
                    _rowValues(1) = StringTable.GetString(576102)
                ElseIf (NumB <= Summary.Mdl(0).NumXs) Then
                    ' Coefficients up to Mdl(0).NumXs take their labels from the first model.
                    ' Later ones index Mdl(1) after subtracting that count. With NumXs = 3,
                    ' coefficient 5 uses Mdl(1).df(2).
                    _rowValues(1) = Summary.Mdl(0).df(NumB).Label
                Else
                    ' Only one blank line goes in, just before the first term of the second model,
                    ' to separate the two groups.
                    If (WroteBreak = 0) Then
                        ReportPrinter.WriteBlankLine(Report)
                        WroteBreak = 1
                    End If
                    'Write the X name
                    _rowValues(1) = Summary.Mdl(1).df(NumB - Summary.Mdl(0).NumXs).Label
                End If
                _rowValues(2) = ValueFormatter.FormatValue(SubModel.Beta(NumB), NumberFormats(1))
                ' Coefficients above 100 are not exponentiated. The odds ratio and both limits get
                ' -1.7E+308 stored as it is, not formatted like the other cells.
                If (SubModel.Beta(NumB) > 100) Then
                    _rowValues(3) = -1.7E+308
                    _rowValues(4) = -1.7E+308
                    _rowValues(5) = -1.7E+308
                Else
                    _rowValues(3) = ValueFormatter.FormatValue(Math.Exp(SubModel.Beta(NumB)), NumberFormats(14))

                    Dim se As Double
                    ' The diagonal of the inverse Hessian is the variance. A zero or negative
                    ' value gives no standard error, so both limits get -1.7E+308.
                    se = SubModel.HessInv(NumB, NumB)
                    If (se > 0) Then
                        se = Math.Sqrt(se)
                        'Calculate the confidence interval
                        Dim L As Double
                        Dim U As Double
                        ' The limits are beta plus or minus ZAlpha standard errors, then
                        ' exponentiated. For example, beta 0.5, se 0.2 and ZAlpha 1.96 give 0.108
                        ' and 0.892, which become 1.114 and 2.440.
                        L = SubModel.Beta(NumB) - Summary.ZAlpha * se
                        U = SubModel.Beta(NumB) + Summary.ZAlpha * se
                        ' Each limit is capped on its own, so the upper limit can be -1.7E+308
                        ' even when the odds ratio was printed.
                        If (L < 100) Then L = Math.Exp(L) Else L = -1.7E+308
                        If (U < 100) Then U = Math.Exp(U) Else U = -1.7E+308
                        _rowValues(4) = ValueFormatter.FormatValue(L, NumberFormats(14))
                        _rowValues(5) = ValueFormatter.FormatValue(U, NumberFormats(14))
                    Else
                        _rowValues(4) = -1.7E+308
                        _rowValues(5) = -1.7E+308
                    End If
                End If

                'Write the table
                'Check for a long x name, if so write it on a separate line
                If (_rowValues(1) <> StringTable.GetString(1342297)) Then
                    ' Names longer than SkipChars go on their own line, and the numbers follow on
                    ' the next line with an empty name cell.
                    If (Len(_rowValues(1)) > Summary.SkipChars) Then
                        'Write the long x name and then write the rest of the
                        'table with a blank x name
                        ReportPrinter.WriteCells(_rowValues(1), 0, Report)
                        ReportPrinter.WriteRow("", 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, Report)
                    Else
                        'Write the rest of the table with the X name
                        ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, _rowValues(5), CellSpacing, Report)
                    End If
                End If

                ' Setting the count to 0 makes the next pass rewrite the title and heading. It
                ' also leaves the count at 0 after the last row.
                If (_linesOnPage = ReportSettings.PageLayout.PageLimit Or NumB = SubModel.NumActiveXs) Then _linesOnPage = 0
            Next NumB

            'This command terminates the table.
            ReportPrinter.WriteBlankLine(Report)
            ReportPrinter.WriteCells(StringTable.GetString(1072466), 0, Report)
            ReportPrinter.WriteSectionBreaks(Report)
        End Sub
        ''' <summary>
        ''' Writes the term-selection table, one row per step from 1 to TermCount, with the same
        ''' paging as the coefficient table.
        ''' </summary>
        Private Sub WriteDetailReport(ByRef Summary As FENBEFEN.ZINBRegSumType)
            'Setup the report
            ReportSettings.PageLayout.OutputWidth = 7 + TermCount

            'These variables keep track of where we are in the output
            _linesOnPage = 0
            Dim Rs2 As Double

            'Set the section pointers
            ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sectionLists)

            'Set up the paragraph text.  Use the Report Writer's paragraph text
            '   command to add each line
            Report.FirstSectionTitle = 1
            Dim NumB As Int32
            For NumB = 1 To TermCount
                If (_linesOnPage = 0) Then
                    'Write the section title and paragraph text report
                    Report.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Report)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Report)

                    'Create the table's report definition and writes the table column
                    '   header titles
                    ReportPrinter.ApplyFormatting(Report, 1, 1)
                    'Title the table
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, Report)

                    'This command creates the table's heading (all the text above
                    '   the line)
                    ReportPrinter.WriteBlankLine(Report)

                    'Column attributes
                    ReportPrinter.ApplyTabStops(_rulers(10), Report)

                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, Report)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Report)
                    'This command finalizes the heading
                    ReportPrinter.ApplyFormatting(Report, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1

                ' Re-dimensioning clears the previous row, so the removed-term cell stays empty
                ' for action 1 steps.
                ReDim _rowValues(8)

                'Format the data as needed
                If (NumB <> 0) Then
                    _rowValues(1) = NumB
                    ' Action 1 steps only enter a term, so they get no removed term below.
                    If (DetailRows(NumB).Action = 1) Then _rowValues(2) = StringTable.GetString(521946) Else _rowValues(2) = StringTable.GetString(951267)
                    _rowValues(3) = DetailRows(NumB).NumTerms
                    _rowValues(4) = DetailRows(NumB).MX
                    _rowValues(5) = ValueFormatter.FormatValue(DetailRows(NumB).LogLike, NumberFormats(6))
                    ' Without an intercept, R-squared stays -1.7E+308.
                    Rs2 = -1.7E+308
                    If (Summary.Mdl(0).Intercept = 1) Then
                        If (Summary.LogLikeMax > Summary.LogLike0) Then
                            ' This scales the step's log likelihood between the null and maximum
                            ' values. For example, null -200, maximum -150 and step -170 give 30 /
                            ' 50 = 0.6. When the maximum does not exceed the null value, the
                            ' divisor would be zero or negative, so R-squared is 0.
                            Rs2 = (DetailRows(NumB).LogLike - Summary.LogLike0) / (Summary.LogLikeMax - Summary.LogLike0)
                        Else
                            Rs2 = 0
                        End If
                    End If
                    _rowValues(6) = ValueFormatter.FormatValue(Rs2, NumberFormats(13))
                    ' Entered and removed terms are both looked up in the first model's term list.
                    _rowValues(7) = Summary.Mdl(0).Terms(DetailRows(NumB).Varin).NameCase
                    If (DetailRows(NumB).Action <> 1) Then
                        _rowValues(8) = Summary.Mdl(0).Terms(DetailRows(NumB).VarOut).NameCase
                    End If
                End If

                'Write the table
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _
                    0, _rowValues(3), CellSpacing, _
                    _rowValues(4), CellSpacing, _
                    _rowValues(5), 0, _
                    _rowValues(6), CellSpacing, _
                    _rowValues(7), 0, _
                    _rowValues(8), 0, Report)

                If (_linesOnPage = ReportSettings.PageLayout.PageLimit Or NumB = TermCount) Then _linesOnPage = 0
            Next NumB

            'This command terminates the table.
            ReportPrinter.WriteSectionBreaks(Report)
        End Sub
    End Class
End Namespace
