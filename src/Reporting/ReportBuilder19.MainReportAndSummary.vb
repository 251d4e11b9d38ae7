' Prints a stepwise table with one row per step, from the base model at step 0 to the last curve.
' Each row shows the X count, the log-likelihood, a pseudo R-squared taken from the
' log-likelihoods, and that R-squared's change from the row above. It then writes a summary page
' with the fitted equation built from coefficients and data labels, followed by fixed text lines.
' Both routines use the shared _rowIndex2 field as their loop counter and set the output width
' before printing.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder19

        '####################################################################
#Region " Reports "

        Private Sub WriteMainReport()

            ' The table width grows by one for each active X.
            ReportSettings.PageLayout.OutputWidth = 7 + _model.NumActiveXs

            _linesOnPage = 0

            ReportPrinter.AddSectionEntry(6, 6, _activeSections, _sections)

            _previousRSquared = 0.0#

            _document.FirstSectionTitle = 1

            ' Rows run from 0 to NumSSCurves inclusive, so there is one more row than there are
            ' stepwise summaries.
            For _rowIndex2 = 0 To _analysisData.NumSSCurves

                ' _linesOnPage is zero at the start and after each page fills, so the title block
                ' and the two column-heading rows repeat at the top of every page.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(_document)
                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _document)
                    Call ReportPrinter.WriteBlankLine(_document)
                    Call ReportPrinter.ApplyTabStops(_rulers(8), _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, StringTable.GetString(650404), 0, StringTable.GetString(650404), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1

                ' ReDim reallocates the array on every row, so no value from the previous row
                ' carries over; only indices 1 to 5 are written.
                ReDim _rowValues(7)
                _rowValues(1) = _rowIndex2

                ' Row 0 is the base model: it has zero Xs, its own log-likelihood, and an
                ' R-squared of zero.
                If _rowIndex2 = 0 Then

                    _rowValues(3) = ValueFormatter.FormatValue(_analysisData.BaseLogLike, _formatStrings(6))

                    _rSquared = 0.0#

                    _rowValues(2) = _rowIndex2

                Else

                    _rowValues(2) = _stepwiseSummaries(_rowIndex2).NumXs
                    _rowValues(3) = ValueFormatter.FormatValue(_stepwiseSummaries(_rowIndex2).LogLike, _formatStrings(6))

                    ' R-squared is only computed when the step's log-likelihood exceeds the base,
                    ' which keeps it above zero. For example, base -100, step -90 and
                    ' NumRows+NumEvents = 200 give exp(2/200 × -10) = exp(-0.1) ≈ 0.905, so
                    ' R-squared ≈ 0.095.
                    If _analysisData.BaseLogLike < _stepwiseSummaries(_rowIndex2).LogLike Then
                        _rSquared = 1.0# - Math.Exp(2.0# / (_analysisData.NumRows + _analysisData.NumEvents) * (_analysisData.BaseLogLike - _stepwiseSummaries(_rowIndex2).LogLike))
                    Else
                        _rSquared = 0.0#
                    End If

                End If

                _rowValues(4) = ValueFormatter.FormatValue(_rSquared, _formatStrings(13))
                ' The change column subtracts the previous row's value held in _previousRSquared. _previousRSquared must
                ' be reset to zero before the loop so that the first row's change is measured from
                ' zero.
                _rowValues(5) = ValueFormatter.FormatValue(_rSquared - _previousRSquared, _formatStrings(13))
                _previousRSquared = _rSquared
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _columnGap, _rowValues(3), _columnGap, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _document)

                ' The counter resets when the page limit is reached, which triggers the heading
                ' block on the next row.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _analysisData.NumSSCurves Then

                    _linesOnPage = 0

                End If

            Next

            Call ReportPrinter.WriteSectionBreaks(_document)

        End Sub

        Private Sub BuildSummary()

            ' The string is cleared first, so the first term is always built with no leading
            ' separator.
            _modelEquation = ""

            ' With no active Xs, the loop does not run and the equation stays empty.
            For _rowIndex2 = 1 To _model.NumActiveXs

                If Len(_modelEquation) = 0 Then
                    _modelEquation = Trim(CStr(_model.B(_rowIndex2))) & StringTable.GetString(193246) & _analysisData.DataSet.df(_model.XDNum(_rowIndex2)).Label
                Else
                    ' The 959485 text goes before a term only when its coefficient is zero or
                    ' positive; negative coefficients go without it.
                    If _model.B(_rowIndex2) >= 0.0# Then
                        _modelEquation = _modelEquation & StringTable.GetString(959485)
                    End If

                    _modelEquation = _modelEquation & StringTable.GetString(50054) & Trim(CStr(_model.B(_rowIndex2))) & StringTable.GetString(193246) & _analysisData.DataSet.df(_model.XDNum(_rowIndex2)).Label
                End If
            Next

            ' The summary uses a fixed width, unlike the main table's width, which depends on the
            ' number of Xs.
            ReportSettings.PageLayout.OutputWidth = 7

            _document.TitleRuler = _rulers(4)
            Call ReportPrinter.WriteTitleBlock(_document)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
            Call ReportPrinter.ApplyFormatting(_document, 1, 1)

            _document.FirstSectionTitle = 1

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867446), 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)
            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' _modelEquation is reused as the equation buffer here.
            _modelEquation = StringTable.GetString(959490) & _modelEquation & StringTable.GetString(561758)
            Call ReportPrinter.WriteCells(_modelEquation, 0, _document)
            Call ReportPrinter.WriteBlankLine(_document)
            Call ReportPrinter.WriteCells(StringTable.GetString(959501), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(959542), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(959754), 0, _document)
            Call ReportPrinter.WriteCells(StringTable.GetString(959952), 0, _document)

            Call ReportPrinter.WriteSectionBreaks(_document)

            ' The field is cleared after printing so no equation text is left for later use.
            _modelEquation = ""

        End Sub

#End Region

    End Class
End Namespace
