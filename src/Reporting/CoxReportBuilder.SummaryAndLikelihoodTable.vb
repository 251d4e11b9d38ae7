' Writes two report sections into the shared _document through ReportPrinter: a summary grid of
' row counts, model settings and iteration results, then a likelihood table with one chi-square
' test per row. Both methods read _analysis and _model, register a section entry, and set
' OutputWidth before writing their title block so the title matches that section's width. They
' share the _caption, _cellValues, _lineCount and statistic fields, so each value is reassigned
' before it is written.
Namespace Reporting
Partial Friend NotInheritable Class CoxReportBuilder

    ''' <summary>
    ''' Cells are addressed from index 1; index 0 is never read, and after the likelihood loop cell
    ''' 1 is reused for the closing note.
    ''' </summary>
    Private _cellValues As Object()

    ''' <summary>
    ''' Each WriteCells call writes one line of two label/value pairs, each cell followed by its
    ''' format argument.
    ''' </summary>
    Private Sub WriteSummaryPage()

        ReportSettings.PageLayout.OutputWidth = 15
        _document.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)


        Call ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(857271), 0, _document)

        Call ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sections)
        ReportPrinter.ApplyTabStops(_rulers(11), _document)

        ' The same two headers are repeated so that each label/value column pair gets its own
        ' heading.
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _document)
        Call ReportPrinter.ApplyFormatting(_document, 0, 0)

        ' The first value is the total of used, missing and excluded rows. For example, 100 used,
        ' 3 missing and 2 excluded show 105, and the next three lines break that total down.
        ReportPrinter.WriteCells(StringTable.GetString(927803), 0, _analysis.RowCount + _analysis.RowsMissing + _analysis.RowsExcluded, 0, StringTable.GetString(626458), 0, _analysis.TimeVariable, 0, _document)

        ' When EntryCount is zero, the shared fallback string is shown instead. The frequency and
        ' tie-method lines below use the same fallback.
        If _analysis.EntryCount > 0 Then
            _caption = _analysis.EntryText
        Else
            _caption = StringTable.GetString(165885)
        End If

        ReportPrinter.WriteCells(StringTable.GetString(898296), 0, _analysis.RowsMissing, 0, StringTable.GetString(626571), 0, _caption, 0, _document)

        If _analysis.FrequencyCount > 0 Then
            _caption = _analysis.FrequencyText
        Else
            _caption = StringTable.GetString(165885)
        End If

        ReportPrinter.WriteCells(StringTable.GetString(949932), 0, _analysis.RowsExcluded, 0, StringTable.GetString(950182), 0, _caption, 0, _document)

        ' Only tie methods 1 and 2 have their own caption; any other value, including 0, shows the
        ' fallback.
        Select Case _analysis.TieMethod
            Case 1
                _caption = StringTable.GetString(234415)
            Case 2
                _caption = StringTable.GetString(949811)
            Case Else
                _caption = StringTable.GetString(165885)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(898254), 0, _analysis.RowCount, 0, StringTable.GetString(950266), 0, _caption, 0, _document)


        ' The second value counts every event row, deaths plus censored.
        ReportPrinter.WriteCells(StringTable.GetString(959022), 0, _analysis.StrataCount, 0, StringTable.GetString(959063), 0, _analysis.NumDeaths + _analysis.NumCensored, 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959104), 0, _analysis.IndependentCount, 0, StringTable.GetString(959127), 0, _model.NumActiveXs, 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(959166), 0, _analysis.MaxIterations, 0, StringTable.GetString(809744), 0, _model.Iterations, 0, _document)
        ' Counts are written with format 0, and only the later numeric values get _numberFormat.
        ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _analysis.MaxStepHalvings, 0, StringTable.GetString(959193), 0, _analysis.IterationLimit, _numberFormat, _document)

        ReportPrinter.WriteCells(StringTable.GetString(959230), 0, _analysis.ConvergenceZero, 0, StringTable.GetString(950324), 0, _analysis.StepHalvings, _numberFormat, _document)

        ReportPrinter.WriteCells(StringTable.GetString(959267), 0, _analysis.ConvergenceCriterion, 0, StringTable.GetString(950420), 0, _model.Convergence, _numberFormat, _document)

        ' With IterationLimit 20, 20 or more iterations pick the first caption and 19 picks the
        ' second.
        If _analysis.IterationLimit <= _model.Iterations Then
            _caption = StringTable.GetString(950461)
        Else
            _caption = StringTable.GetString(950532)
        End If
        ' LogLike is already a formatted string from _labels(6), yet it is still paired with
        ' _numberFormat.
        ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(_analysis.LogLike, _labels(6)), _numberFormat, StringTable.GetString(959341), 0, _caption, 0, _document)

        Call ReportPrinter.WriteBlankLine(_document)

    End Sub

    ''' <summary>
    ''' Writes the likelihood table one row per loop pass, and repeats the header block whenever
    ''' _lineCount has been reset to zero.
    ''' </summary>
    Private Sub WriteReport()

        Call ReportPrinter.AddSectionEntry(36, 36, _sectionCount, _sections)
        ' The width grows with the term count; for example, 3 terms give 10.
        ReportSettings.PageLayout.OutputWidth = 7 + _analysis.DataSet.NumTerms
        _lineCount = 0
        _document.FirstSectionTitle = 1

        ' Rows run from 0 to NumTerms + 1, so there are always at least two. Row 0 is the
        ' LogLike0 row, rows 1 to NumTerms read Terms(1) through Terms(NumTerms), and the
        ' last row reports the full model.
        For _termIndex = 0 To _analysis.DataSet.NumTerms + 1

            ' This is true on the first pass and again after each page-limit reset below.
            If _lineCount = 0 Then
                _document.TitleRuler = _rulers(13)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(13), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(866320), 0, _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959378), 0, "", 0, "", 0, _document)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(959395), 0, "", 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(950943), 0, StringTable.GetString(950567), 0, StringTable.GetString(799954), 0, "", 0, _document)

                ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, _
                 StringTable.GetString(959416), 0, StringTable.GetString(799963), 0, "", 0, _document)
                Call ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If

            _lineCount = _lineCount + 1

            ' Reallocating clears every cell on each pass. The full-model row fills only cells 1
            ' to 3, so the previous row's chi-square and p-value are not repeated.
            ReDim _cellValues(6)
            If _termIndex = 0 Then
                _degreesFreedom = _model.NumActiveXs
                _cellValues(1) = StringTable.GetString(951013)
                _cellValues(2) = _degreesFreedom
                _cellValues(3) = ValueFormatter.FormatValue(-2# * _analysis.LogLike0, _labels(6))
                ' Abs keeps the statistic non-negative whichever log-likelihood is larger. For
                ' example, LogLike = -100 and LogLike0 = -112 give 2 × 12 = 24 on
                ' NumActiveXs degrees of freedom.
                _chiSquare = 2.0# * Math.Abs(_analysis.LogLike - _analysis.LogLike0)
                _pValue = 1.0# - NormalDistribution.ChiSquareCdf(_chiSquare, _degreesFreedom)
                _cellValues(4) = ValueFormatter.FormatValue(_chiSquare, _labels(3))
                _cellValues(5) = ValueFormatter.FormatValue(_pValue, _labels(5))
            ElseIf _termIndex = _analysis.DataSet.NumTerms + 1 Then
                _cellValues(1) = StringTable.GetString(951032)
                _degreesFreedom = _model.NumActiveXs
                _cellValues(2) = _degreesFreedom
                _cellValues(3) = ValueFormatter.FormatValue(-2# * _analysis.LogLike, _labels(6))
            Else
                _degreesFreedom = _analysis.DataSet.Terms(_termIndex).NumDF
                _cellValues(1) = _analysis.DataSet.Terms(_termIndex).NameCase
                _cellValues(2) = _degreesFreedom
                _cellValues(3) = ValueFormatter.FormatValue(-2# * _analysis.DataSet.Terms(_termIndex).LogLike, _labels(6))
                ' Each term's log-likelihood is compared with the full model's LogLike,
                ' using that term's own NumDF.
                _chiSquare = 2.0# * Math.Abs(_analysis.DataSet.Terms(_termIndex).LogLike - _analysis.LogLike)
                _pValue = 1.0# - NormalDistribution.ChiSquareCdf(_chiSquare, _degreesFreedom)
                _cellValues(4) = ValueFormatter.FormatValue(_chiSquare, _labels(3))
                _cellValues(5) = ValueFormatter.FormatValue(_pValue, _labels(5))
            End If

            ' A label longer than MaxLabelLength goes on its own line, and the numbers follow on a
            ' row with an empty first cell. _lineCount still counts that term once.
            If Len(_cellValues(1)) > _analysis.MaxLabelLength Then
                ReportPrinter.WriteCells(_cellValues(1), 0, _document)
                ReportPrinter.WriteRow("", 0, _cellValues(2), 0, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _document)
            Else
                ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), _numberFormat, _cellValues(3), _numberFormat, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _document)
            End If
            ' The reset applies only before the last two rows. With PageLimit 5 and NumTerms 10,
            ' the header repeats before row 5, but reaching the limit at row 10 or 11 starts no
            ' new header.
            If _lineCount = ReportSettings.PageLayout.PageLimit And _termIndex < _analysis.DataSet.NumTerms Then
                _lineCount = 0
            End If
        Next _termIndex

        Call ReportPrinter.WriteBlankLine(_document)

        ' After the table and a blank line, a single closing note is written in the first cell.
        _cellValues(1) = StringTable.GetString(951055)

        ReportPrinter.WriteCells(_cellValues(1), 0, _document)
        Call ReportPrinter.WriteBlankLine(_document)
    End Sub

End Class
End Namespace
