' Builds three report pages from a fitted regression model: a square correlation matrix, a
' per-component table holding each eigenvalue followed by percentage shares, and a stepwise table
' of R-squared values with their increments. Each page first appends a note to the panel's notes
' box, records a section entry and sets ReportSettings.PageLayout.OutputWidth. The first two pages
' then configure the shared _matPrinter and pass a matrix to MatrixPrinter.PrintMatrix, while the
' third writes its rows itself through ReportPrinter. All three write into the shared _header and
' use class fields rather than locals as loop counters and scratch arrays, so those fields keep
' the last page's values afterwards.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6


    Private Sub BuildCorrelationPage()
        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1166723))

            Call ReportPrinter.AddSectionEntry(156, 12, _sectionIndex, _sectionList)

            ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.MC

            'Initialize values for variables
            Call MatrixPrinter.ResetPrintType(_matPrinter)
            _matPrinter.Page = _header.Ptt
            _matPrinter.SectionTitle = _labels2(12)
            _matPrinter.Dbl = _defaultIndex
            _matPrinter.MaxColumns = 4
            ' The loop bound reads MaxColumns, so the column formats always cover exactly that
            ' many columns.
            For _termIndex = 1 To _matPrinter.MaxColumns
                _matPrinter.ColFormat(_termIndex) = _regressionModel.FmtCorr
            Next
            _matPrinter.NumHeaders = 2
            _matPrinter.BoldHeaders = True
            _matPrinter.UnderlineHeaders = True
            _matPrinter.MatFormat = 0

            ' The matrix is square with MC rows and MC columns, and each axis is labelled from the
            ' model's three X label arrays.
            _matPrinter.NumRows = _regressionModel.MC
            _matPrinter.NumColumns = _regressionModel.MC
            _matPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
            _matPrinter.LabelRuler = _rulers(14)
            _matPrinter.DataRuler = _rulers(14)
            Call MatrixPrinter.PrintMatrix(0, _matPrinter, _regressionModel.Mat.Corr, _regressionModel.Mdl.XLab, _regressionModel.Mdl.XLab2, _regressionModel.Mdl.XLab1, _header)

            Call ReportPrinter.WriteBlankLine(_header)
        End With
    End Sub

    Private Sub BuildSummaryPage()
        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(611415))

            ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.NAX1
            Call MatrixPrinter.ResetPrintType(_matPrinter)

            ' Mode 1 sizes the table by NAX and later reads CorrEv and CorrEvC, while any other
            ' mode uses NAX1 with AxxEv and AxxEvC. The same test is repeated inside the loops,
            ' and both branches must stay in agreement.
            If _analysisMode = 1 Then
                _firstRow = _regressionModel.NAX
                _matPrinter.SectionTitle = _labels2(79)
                Call ReportPrinter.AddSectionEntry(158, 79, _sectionIndex, _sectionList)
            Else
                _matPrinter.SectionTitle = _labels2(157)
                _firstRow = _regressionModel.NAX1
                Call ReportPrinter.AddSectionEntry(159, 157, _sectionIndex, _sectionList)
            End If
            _matPrinter.Page = _header.Ptt
            _matPrinter.Dbl = _defaultIndex
            ' FixedColumn 1 reserves column 1 of _evValues for the eigenvalue, and the percentage
            ' columns further down are offset by this value.
            _matPrinter.FixedColumn = 1
            _matPrinter.FixedColumnLabel2 = StringTable.GetString(805030)
            _matPrinter.FixedColumnFormat = _regressionModel.FmtCorr
            _matPrinter.NumRows = _firstRow
            _matPrinter.NumColumns = _firstRow
            _matPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
            _matPrinter.MaxColumns = 3
            _matPrinter.ColFormat(1) = _regressionModel.FmtCorr
            _matPrinter.ColFormat(2) = _regressionModel.FmtCorr
            _matPrinter.ColFormat(3) = _regressionModel.FmtCorr
            _matPrinter.ColFormat(4) = _regressionModel.FmtCorr
            _matPrinter.ColFormat(5) = _regressionModel.FmtCorr
            _matPrinter.NumHeaders = 2
            _matPrinter.BoldHeaders = True
            _matPrinter.UnderlineHeaders = True
            _matPrinter.MatFormat = 1
            _matPrinter.LabelRuler = _rulers(18)
            _matPrinter.DataRuler = _rulers(18)
            _matPrinter.CornerText2 = StringTable.GetString(808514)

            ' These arrays run from 0 to _firstRow but are used from index 1. _evValues gets one
            ' extra column, so column 1 holds the eigenvalue and columns 2 to _firstRow+1 hold one
            ' percentage column per variable.
            ReDim _groupNames(_firstRow)
            ReDim _columnNames(_firstRow)
            ReDim _rowNames(_firstRow)
            ReDim _evValues(_firstRow, _firstRow + 1)

            For _rowCount = 1 To _firstRow
                ' i maps the row position to the index used for the model's X labels.
                _firstColumn = _regressionModel.i(_rowCount)
                ' The row at NAX1 takes a fixed string-table label and gets no column name, so its
                ' _columnNames entry stays Nothing. In the non-1 mode this is the last row.
                If _rowCount = _regressionModel.NAX1 Then
                    _rowNames(_rowCount) = StringTable.GetString(387269)
                Else
                    _rowNames(_rowCount) = _regressionModel.Mdl.XLab1(_firstColumn)
                    _columnNames(_rowCount) = _regressionModel.Mdl.XLab2(_firstColumn)
                End If

                _groupNames(_rowCount) = Format(_rowCount, "")
                If _analysisMode = 1 Then
                    _evValues(_rowCount, 1) = _regressionModel.Mat.CorrEv(_rowCount)
                Else
                    _evValues(_rowCount, 1) = _regressionModel.Mat.AxxEv(_rowCount)
                End If

                ' The total sums, over every component whose eigenvalue is positive, the squared
                ' EvC entry for this row divided by that eigenvalue. Components with zero or
                ' negative eigenvalues are skipped so that no division by them occurs.
                _varianceTotal = 0
                For _colIndex = 1 To _firstRow
                    If _analysisMode = 1 Then
                        If _regressionModel.Mat.CorrEv(_colIndex) > 0 Then
                            _varianceTotal = _varianceTotal + (Pow(_regressionModel.Mat.CorrEvC(_rowCount, _colIndex), 2)) / (_regressionModel.Mat.CorrEv(_colIndex))
                        End If
                    Else
                        If _regressionModel.Mat.AxxEv(_colIndex) > 0 Then
                            _varianceTotal = _varianceTotal + (Pow(_regressionModel.Mat.AxxEvC(_rowCount, _colIndex), 2)) / _regressionModel.Mat.AxxEv(_colIndex)
                        End If
                    End If
                Next

                ' Each share is stored transposed, in row c and column r+1, so a printed row is a
                ' component and the column shows how one variable's total splits across
                ' components, summing to 100. For example, entries 0.6 and 0.8 with eigenvalues 2
                ' and 0.5 give 0.18 and 1.28, a total of 1.46, and therefore 12.3 and 87.7
                ' percent.
                For _colIndex = 1 To _firstRow
                    ' When the total is zero, the whole column is set to 0 instead of being
                    ' divided. Cells for non-positive eigenvalues keep the zero left by the ReDim
                    ' above.
                    If _varianceTotal > 0 Then
                        If _analysisMode = 1 Then
                            If (_regressionModel.Mat.CorrEv(_colIndex) > 0) Then
                                _evValues(_colIndex, _rowCount + _matPrinter.FixedColumn) = ((Pow(_regressionModel.Mat.CorrEvC(_rowCount, _colIndex), 2)) / (_regressionModel.Mat.CorrEv(_colIndex))) / _varianceTotal * 100
                            End If
                        Else
                            If _regressionModel.Mat.AxxEv(_colIndex) > 0 Then
                                _evValues(_colIndex, _rowCount + _matPrinter.FixedColumn) = ((Pow(_regressionModel.Mat.AxxEvC(_rowCount, _colIndex), 2)) / _regressionModel.Mat.AxxEv(_colIndex)) / _varianceTotal * 100
                            End If
                        End If
                    Else
                        _evValues(_colIndex, _rowCount + _matPrinter.FixedColumn) = 0
                    End If
                Next
            Next _rowCount

            Call MatrixPrinter.PrintMatrix(0, _matPrinter, _evValues, _groupNames, _columnNames, _rowNames, _header)
            Call ReportPrinter.WriteBlankLine(_header)

            ' The label arrays are emptied once PrintMatrix has used them.
            Array.Clear(_columnNames, 0, _columnNames.Length)
            Array.Clear(_groupNames, 0, _groupNames.Length)
            Array.Clear(_rowNames, 0, _rowNames.Length)

        End With
    End Sub

    Private Sub BuildPoissonSummaryPage()
        With _panel
            Call NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164893))
            ReportSettings.PageLayout.OutputWidth = 7 + _regressionModel.SSMaxVars

            ' A count of 0 is what triggers the heading block, so resetting it here guarantees
            ' headings before the first row.
            _linesOnPage = 0
            Call ReportPrinter.AddSectionEntry(211, 211, _sectionIndex, _sectionList)


            ' Resetting _previousR2 stops an earlier run's value from entering the first
            ' increment.
            _previousR2 = 0.0#
            _header.FirstSectionTitle = 1
            ' If SSMaxVars is 0 the loop does not run, and only the note and the section entry are
            ' produced.
            For _termIndex = 1 To _regressionModel.SSMaxVars
                ' The heading block runs at the start of each page: the title block, then the
                ' section title, then two header rows of four cells. ApplyFormatting is set to
                ' (1,1) around the headings and back to (0,0) before the data rows.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(_header)

                    Call ProgressReporter.DoEvents()
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _header)

                    Call ReportPrinter.ApplyFormatting(_header, 1, 1)

                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(865220), 0, _header)
                    Call ReportPrinter.ApplyTabStops(_rulers(12), _header)

                    Call ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, _header)
                    Call ReportPrinter.WriteCells(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _header)


                    Call ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1
                ' A new array is built for every row, and only indices 1 to 4 are filled.
                _rowValues = New Object(5) {}
                _rowValues(1) = _regressionModel.PS(_termIndex).NumTerms
                _rowValues(2) = _regressionModel.PS(_termIndex).NumXs
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.PS(_termIndex).R2, _regressionModel.FmtCorr)
                ' The increment must be taken before _previousR2 is overwritten with the current
                ' R-squared. For example, R-squared values of 0.40 then 0.55 give increments of
                ' 0.40 then 0.15.
                _r2Change = _regressionModel.PS(_termIndex).R2 - _previousR2
                _previousR2 = _regressionModel.PS(_termIndex).R2
                _rowValues(4) = ValueFormatter.FormatValue(_r2Change, _regressionModel.FmtCorr)

                Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _header)

                ' After PageLimit rows, or after the last term, the counter returns to 0 and a
                ' blank line closes the block, so the next row starts with fresh headings. With a
                ' PageLimit of 20 and 45 terms, headings come before rows 1, 21 and 41, and blank
                ' lines follow rows 20, 40 and 45.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _termIndex = _regressionModel.SSMaxVars Then
                    _linesOnPage = 0
                    Call ReportPrinter.WriteBlankLine(_header)
                End If
            Next _termIndex
        End With
    End Sub

End Class
End Namespace
