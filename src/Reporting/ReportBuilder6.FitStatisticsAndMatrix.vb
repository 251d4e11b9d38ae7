' Two report sections for a fitted regression model, both driven by shared builder state
' (_regressionModel, _header, _labels2, _rulers) and writing into the same section list and notes
' box. BuildFitStatistics prints one table row per entry of the model's index list i and shows
' what each term contributes to the fit. BuildMatrixSection gathers eigenvalues into a four-column
' matrix, and a matrix printer renders it with a footer picked from the largest eigenvalue ratio.
' Both sections set OutputWidth from NAX1 before printing.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6

    Private Sub BuildFitStatistics()
        With Me._panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865430))
        End With

        ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.NAX1

        ' Starting at zero makes the first loop pass build the page header.
        _linesOnPage = 0
        ' df is set here because column 3 of each term row divides by df + 1.
        _regressionModel.df = _regressionModel.N - _regressionModel.NAX - 1
        ReportPrinter.AddSectionEntry(147, 72, _sectionIndex, _sectionList)

        _header.FirstSectionTitle = 1

        For _alphaIndex = 0 To _regressionModel.NAX
            _termIndex = _regressionModel.i(_alphaIndex)
            If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(7, 0, _header, _rulers, _labels2, _regressionModel)

            _linesOnPage = _linesOnPage + 1

            ' ReDim clears the row each pass, so cells a term does not fill stay blank rather than
            ' keeping the last row's values.
            ReDim _rowValues(6)

            ' Term 0 is the whole-model row, which shows RSquare and MSE only.
            If _termIndex = 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(_regressionModel.RSquare, _regressionModel.FmtCorr)
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.MSE, _regressionModel.FmtMS)
                _rowValues(1) = StringTable.GetString(862792)
            Else
                _rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
                ' A term with a missing LastSS prints only its label.
                If MathHelper.IsMissing(_regressionModel.Mat.LastSS(_termIndex)) = 0 Then

                    ' This is the fit without the term. Example: SSModel 80, LastSS 20, SSTotal
                    ' 100 gives (80 - 20) / 100 = 0.6.
                    _rowValues(2) = ValueFormatter.FormatValue((_regressionModel.SSModel - _regressionModel.Mat.LastSS(_termIndex)) / _regressionModel.SSTotal, _regressionModel.FmtCorr)
                    ' With the same numbers and df 10, this is (100 - 80 + 20) / 11, about 3.64.
                    _rowValues(3) = ValueFormatter.FormatValue((_regressionModel.SSTotal - _regressionModel.SSModel + _regressionModel.Mat.LastSS(_termIndex)) / (_regressionModel.df + 1), _regressionModel.FmtMS)
                    ' Column 4 is filled only when MSE is positive.
                    If _regressionModel.MSE > 0 Then
                        _rowValues(4) = ValueFormatter.FormatValue((_regressionModel.NAX - 1) + _regressionModel.Mat.TvBeta(_termIndex) * _regressionModel.Mat.TvBeta(_termIndex), _regressionModel.FmtPr)
                    End If

                    _rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Mat.TpBeta(_termIndex), _regressionModel.FmtPr)
                    ' A zero or negative vif leaves column 6 blank, so 1 / vif never divides by
                    ' zero. For example, vif 4 prints 1 - 0.25 = 0.75.
                    If _regressionModel.Mat.vif(_termIndex) > 0 Then
                        _rowValues(6) = ValueFormatter.FormatValue(1 - (1 / _regressionModel.Mat.vif(_termIndex)), _regressionModel.FmtPr)
                    End If
                End If
            End If

            ReportPrinter.WriteCellRow(6, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)
            ' Resetting _linesOnPage makes the next row print a fresh header after the break
            ' check.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _alphaIndex = _regressionModel.NAX Then
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next
        ReportPrinter.WriteBlankLine(_header)
    End Sub

    Private Sub BuildMatrixSection()
        With Me._panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(608804))
        End With

        ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.NAX1

        MatrixPrinter.ResetPrintType(_matPrinter)
        _matPrinter.Page = _header.Ptt
        ' Mode 1 reads CorrEv over NAX rows. Any other mode reads AxxEv over NAX + 1 rows, and
        ' _firstRow sets the sizes of every array below.
        If _analysisMode = 1 Then
            _firstRow = _regressionModel.NAX
            _matPrinter.SectionTitle = _labels2(73)
            ReportPrinter.AddSectionEntry(86, 73, _sectionIndex, _sectionList)
        Else
            _matPrinter.SectionTitle = _labels2(160)
            ReportPrinter.AddSectionEntry(87, 160, _sectionIndex, _sectionList)
            _firstRow = _regressionModel.NAX + 1
        End If

        _matPrinter.NumRows = _firstRow
        _matPrinter.Dbl = _defaultIndex
        _matPrinter.NumColumns = 4
        _matPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        _matPrinter.MaxColumns = 4
        _matPrinter.ColFormat(1) = _regressionModel.FmtCorr
        _matPrinter.ColFormat(2) = _regressionModel.FmtT
        _matPrinter.ColFormat(3) = _regressionModel.FmtT
        _matPrinter.ColFormat(4) = _regressionModel.FmtT
        _matPrinter.NumHeaders = 2
        _matPrinter.BoldHeaders = -1
        _matPrinter.UnderlineHeaders = -1
        _matPrinter.MatFormat = 1
        _matPrinter.LabelRuler = _rulers(12)
        _matPrinter.DataRuler = _rulers(12)
        _matPrinter.CornerText2 = _labels2(74)

        ReDim _displayNames(4)
        ReDim _columnNames(4)

        _displayNames(2) = _labels2(49)
        _displayNames(3) = _labels2(51)
        _displayNames(4) = _labels2(75)
        _columnNames(1) = _labels2(77)
        _columnNames(2) = StringTable.GetString(804509)
        _columnNames(3) = StringTable.GetString(804509)
        _columnNames(4) = _labels2(76)

        ReDim _groupNames(_firstRow)
        ReDim _evValues(_firstRow, 4)

        _eigenvalueSum = 0
        ' The first pass only sums the eigenvalues, because the percentages in the second pass
        ' need the total.
        For _termIndex = 1 To _firstRow
            If _analysisMode = 1 Then
                _eigenvalueSum = _eigenvalueSum + _regressionModel.Mat.CorrEv(_termIndex)
            Else
                _eigenvalueSum = _eigenvalueSum + _regressionModel.Mat.AxxEv(_termIndex)
            End If
        Next _termIndex

        _cumulativePercent = 0
        _maxEigenvalueRatio = 1

        For _termIndex = 1 To _firstRow
            _groupNames(_termIndex) = Format((_termIndex), "")
            If _analysisMode = 1 Then
                _evValues(_termIndex, 1) = _regressionModel.Mat.CorrEv(_termIndex)
            Else
                _evValues(_termIndex, 1) = _regressionModel.Mat.AxxEv(_termIndex)
            End If

            ' When the sum is not positive, the percentage columns stay blank.
            If _eigenvalueSum > 0 Then
                _evValues(_termIndex, 2) = (_evValues(_termIndex, 1) / _eigenvalueSum) * 100
                _cumulativePercent = _cumulativePercent + _evValues(_termIndex, 2)
                _evValues(_termIndex, 3) = _cumulativePercent
            End If

            ' Column 4 divides the first eigenvalue by each one, and a non-positive eigenvalue
            ' gets 9999.9999 instead. Example: eigenvalues 3, 1 and 0.5 give percentages 66.67,
            ' 22.22 and 11.11, cumulative 66.67, 88.89 and 100, and ratios 1, 3 and 6.
            If _evValues(_termIndex, 1) > 0 Then
                _evValues(_termIndex, 4) = _evValues(1, 1) / _evValues(_termIndex, 1)
            Else
                _evValues(_termIndex, 4) = 9999.9999
            End If

            If _evValues(_termIndex, 4) > _maxEigenvalueRatio Then _maxEigenvalueRatio = _evValues(_termIndex, 4)
        Next _termIndex

        ' The footer follows the largest ratio: 1000 or more, 100 or more, or below 100. In the
        ' example, a maximum of 6 selects _labels2(81).
        If _maxEigenvalueRatio >= 1000 Then
            _matPrinter.Footer1 = _labels2(83)
        ElseIf _maxEigenvalueRatio >= 100 Then
            _matPrinter.Footer1 = _labels2(82)
        Else
            _matPrinter.Footer1 = _labels2(81)
        End If
        MatrixPrinter.PrintMatrix(0, _matPrinter, _evValues, _groupNames, _displayNames, _columnNames, _header)
        ReportPrinter.WriteBlankLine(_header)
    End Sub

End Class
End Namespace
