' Writes a table of type III tests for a fitted regression model to the report, and posts progress
' notes to the panel's notes box along the way. Rows are written in a fixed order: a column
' header, a mean row (only with an intercept), the whole-model row, one row per term, then error
' and total rows, and a closing blank line. Class fields carry state between rows: _power and
' _fCritical are reused, and slot 3 of _rowValues is reused for the error and total labels. The
' value -1.7E+308 is passed to FormatValue to mark values that could not be computed.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6

        Private Sub WriteReport()
            ' Write the type III test table.

            Dim I As Integer
            Dim J As Integer

            'WRITE HEADER FOR MATRIX TABLE
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163947))
            ' Width grows by 1.5 per term, and CInt rounds half to even. With 5 terms the width is
            ' 19.5, which becomes 20. With 3 terms it is 16.5, which becomes 16.
            ReportSettings.PageLayout.OutputWidth = CInt(12 + _regressionModel.Mdl.NumTerms * 1.5)
            J = 152
            I = 2
            ReportPrinter.AddSectionEntry(J, I, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1
            I = 17
            J = 0
            RegressionEngine2.BuildReportHeader(I, J, _header, _rulers, _labels2, _regressionModel)

            'WRITE MEAN LINE OF THE MATRIX TEST TABLE
            If _regressionModel.Mdl.NoInt = 0 Then
                ' With an intercept the degrees of freedom are 1 - 0 = 1, so the sum of squares
                ' and the mean square are both SSMean.
                ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _regressionModel.Mdl.NoInt, _defaultIndex, "", 0, ValueFormatter.FormatValue(_regressionModel.SSMean, _regressionModel.FmtMS), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.SSMean, _regressionModel.FmtMS), _defaultIndex, _header)
            End If

            'WRITE THE MODEL LINE OF THE MATRIX TEST TABLE
            _power = -1.7E+308
            If _regressionModel.FRatio <> -1.7E+308 Then
                _modelDF = _regressionModel.NAX
                _errorDF = _regressionModel.DFe
                If _errorDF > 0 Then
                    _fCritical = NormalDistribution.FInverse(1 - _regressionModel.AlphaTests, _modelDF, _errorDF)
                    _power = 1 - NormalDistribution.NoncentralFCdf(_fCritical, _modelDF, _errorDF, _modelDF * _regressionModel.FRatio)
                End If
            End If
            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, _regressionModel.NAX, _defaultIndex, ValueFormatter.FormatValue(_regressionModel.RSquare, _regressionModel.FmtCorr), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.SSModel, _regressionModel.FmtMS), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.MSModel, _regressionModel.FmtMS), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.FRatio, _regressionModel.FmtT), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.FFProb, _regressionModel.FmtPr), _defaultIndex, ValueFormatter.FormatValue(_power, _regressionModel.FmtPr), _defaultIndex, _header)
            ' Starting at 1 stops the first term row from writing the column header a second time.
            _linesOnPage = 1

            'WRITE ONE LINE FOR EACH TERM OF THE MATRIX TEST TABLE
            For _termIndex = 2 - _regressionModel.Mdl.NoInt To _regressionModel.Mdl.NumTerms
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164037) & _termIndex & StringTable.GetString(325985) & _regressionModel.Mdl.NumTerms)
                _pointSize = 0
                ' A term gets a row only if at least one of the NAX model columns maps to it. The
                ' column index is shifted by one when an intercept is present.
                For _columnIndex = 1 To _regressionModel.NAX
                    _labelOffset = _regressionModel.i(_columnIndex) + (1 - _regressionModel.Mdl.NoInt)
                    If _regressionModel.Mdl.df(_labelOffset).Term = _termIndex Then
                        _pointSize = 1
                        Exit For
                    End If
                Next
                If _pointSize = 1 Then
                    ' The counter drops to 0 only after the page limit is passed, so the column
                    ' header is written again before the next row.
                    If _linesOnPage = 0 Then
                        I = 17
                        J = 0
                        RegressionEngine2.BuildReportHeader(I, J, _header, _rulers, _labels2, _regressionModel)
                    End If
                    ' The term's sum of squares is SSModel minus the term's R2 times SST. For
                    ' example, SSModel 80, R2 0.7 and SST 100 give 10. A negative result is
                    ' clamped to 0.
                    _termSumSquares = _regressionModel.SSModel - _regressionModel.Mdl.Terms(_termIndex).R2 * _regressionModel.SST
                    If _termSumSquares < 0 Then
                        _termSumSquares = 0
                    End If
                    ' The share is measured against SSTotal, and a zero total gives a share of 0.
                    If _regressionModel.SSTotal > 0 Then
                        _termShare = _termSumSquares / _regressionModel.SSTotal
                    Else
                        _termShare = 0
                    End If
                    _termDF = _regressionModel.Mdl.Terms(_termIndex).NumDF
                    _termMeanSquare = _termSumSquares / _termDF
                    ' F, p and power need a positive error mean square. Otherwise all three are
                    ' set to the sentinel.
                    If _regressionModel.MSError > 0 Then
                        _termFRatio = _termMeanSquare / _regressionModel.MSError
                        ' The p-value is the upper tail of the central F at the term's F ratio.
                        _termPValue = 1 - NormalDistribution.FCdf(_termFRatio, _termDF, _regressionModel.DFe)
                        If _regressionModel.DFe > 0 Then
                            _fCritical = NormalDistribution.FInverse(1 - _regressionModel.AlphaTests, _termDF, _regressionModel.DFe)
                            _power = 1 - NormalDistribution.NoncentralFCdf(_fCritical, _termDF, _regressionModel.DFe, _termDF * _termFRatio)
                        End If
                    Else
                        _termFRatio = -1.7E+308
                        _termPValue = -1.7E+308
                        _power = -1.7E+308
                    End If
                    ' ReDim to 8 gives slots 0 to 8. Slot 0 is left unused, and the next call is
                    ' told there are 8 cells.
                    ReDim _rowValues(8)
                    _rowValues(1) = _regressionModel.Mdl.Terms(_termIndex).NameCase
                    _rowValues(2) = _termDF
                    _rowValues(3) = ValueFormatter.FormatValue(_termShare, _regressionModel.FmtCorr)
                    _rowValues(4) = ValueFormatter.FormatValue(_termSumSquares, _regressionModel.FmtMS)
                    _rowValues(5) = ValueFormatter.FormatValue(_termMeanSquare, _regressionModel.FmtMS)
                    _rowValues(6) = ValueFormatter.FormatValue(_termFRatio, _regressionModel.FmtT)
                    _rowValues(7) = ValueFormatter.FormatValue(_termPValue, _regressionModel.FmtPr)
                    _rowValues(8) = ValueFormatter.FormatValue(_power, _regressionModel.FmtPr)
                    I = 8
                    ReportPrinter.WriteCellRow(I, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)
                    _linesOnPage += 1
                    If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                        _linesOnPage = 0
                    End If
                End If
            Next

            'WRITE OVERALL ERROR LINE OF THE MATRIX TEST TABLE
            If _regressionModel.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(1 - _regressionModel.RSquare, _regressionModel.FmtCorr)
            Else
                _rowValues(3) = ""
            End If
            ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _regressionModel.DFe, _defaultIndex, _rowValues(3), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.SSError, _regressionModel.FmtMS), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.MSError, _regressionModel.FmtMS), _defaultIndex, _header)

            'WRITE BOTTOM LINE (Total) OF THE MATRIX TEST TABLE
            If _regressionModel.Mdl.NoInt = 0 Then
                ' The total row's label depends on whether the model has an intercept.
                _rowValues(3) = StringTable.GetString(851282)
            Else
                _rowValues(3) = StringTable.GetString(553682)
            End If
            ' Total df is N - 1 with an intercept and N without one. For example, N = 20 gives 19
            ' or 20. The share column is fixed at 1.
            ReportPrinter.WriteRow(_rowValues(3), 0, _regressionModel.N + _regressionModel.Mdl.NoInt - 1, _defaultIndex, ValueFormatter.FormatValue(1, _regressionModel.FmtCorr), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.SSTotal, _regressionModel.FmtMS), _defaultIndex, ValueFormatter.FormatValue(_regressionModel.MSTotal, _regressionModel.FmtMS), _defaultIndex, _header)

            ' A blank line closes the table.
            ReportPrinter.WriteBlankLine(_header)
        End Sub

    End Class
End Namespace
