' Writes two report sections into the shared report state held by ReportBuilder5.
' WriteEigenvalueTable fills a matrix from either the CorrEv/CorrEvC or the AxxEv/AxxEvC arrays,
' chosen by _precision, and hands it to MatrixPrinter with row, column and export labels.
' BuildSumOfSquaresSection prints one line per entry of _model.PS with R2 and its rise over the
' previous entry, repeating a header block after each page break. Both methods write a note to the
' notes box first, widen the output width and register their section through
' ReportPrinter.AddSectionEntry before printing.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder5

        Private Sub WriteEigenvalueTable()
            Dim ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(611415))
            ' The page width grows with NAX1 even when the narrower NAX branch is taken below.
            ReportSettings.PageLayout.OutputWidth = 4 + _model.NAX1
            MatrixPrinter.ResetPrintType(_materialPrint)

            ' _precision = 1 selects the CorrEv arrays over NAX entries; any other value selects
            ' the AxxEv arrays over NAX1 entries.
            If _precision = 1 Then
                _lineWidth = _model.NAX
                _materialPrint.SectionTitle = StringTable.GetString(862937)
                ReportPrinter.AddSectionEntry(158, 79, _sectionCount, _sectionLists)
            Else
                _materialPrint.SectionTitle = StringTable.GetString(864673)
                _lineWidth = _model.NAX1
                ReportPrinter.AddSectionEntry(159, 157, _sectionCount, _sectionLists)
            End If

            _materialPrint.Page = _header.Ptt
            _materialPrint.Dbl = _sectionNumber
            _materialPrint.FixedColumn = 1
            _materialPrint.FixedColumnLabel2 = StringTable.GetString(805030)
            _materialPrint.FixedColumnFormat = _model.Fmt(3)
            _materialPrint.NumRows = _lineWidth
            _materialPrint.NumColumns = _lineWidth
            _materialPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            _materialPrint.MaxColumns = 3
            _materialPrint.ColFormat(1) = _model.Fmt(4)
            _materialPrint.ColFormat(2) = _model.Fmt(4)
            _materialPrint.ColFormat(3) = _model.Fmt(4)
            _materialPrint.ColFormat(4) = _model.Fmt(4)
            _materialPrint.ColFormat(5) = _model.Fmt(4)
            _materialPrint.NumHeaders = 2
            _materialPrint.BoldHeaders = -1
            _materialPrint.UnderlineHeaders = -1
            _materialPrint.MatFormat = 1
            ' One ruler serves both label and data lines, so header cells and values line up on
            ' the same tab stops.
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2, 3.25, 4.5, 5.75, 7, 7.5, 0, 1, 1, 1, 1, 1, 1)
            _materialPrint.LabelRuler = ruler
            _materialPrint.DataRuler = ruler
            _materialPrint.CornerText2 = StringTable.GetString(808514)

            ' Index 0 is unused. _resultTable column 1 holds the eigenvalue for row _markerIndex,
            ' and column i + 1 holds the percentages for variable i.
            ReDim _indexLabels(_lineWidth)
            ReDim _columnLabels(_lineWidth)
            ReDim _exportNames(_lineWidth)
            ReDim _resultTable(_lineWidth, _lineWidth + 1)

            For _markerIndex = 1 To _lineWidth
                _labelIndex = _model.i(_markerIndex)
                ' Entry NAX1 gets a fixed export name and no column label, and it is reached only
                ' on the NAX1-wide branch.
                If _markerIndex = _model.NAX1 Then
                    _exportNames(_markerIndex) = StringTable.GetString(387269)
                Else
                    _exportNames(_markerIndex) = _model.Mdl.XLab1(_labelIndex)
                    _columnLabels(_markerIndex) = _model.Mdl.XLab2(_labelIndex)
                End If
                _indexLabels(_markerIndex) = Format(_markerIndex, "")

                If _precision = 1 Then
                    _resultTable(_markerIndex, 1) = _model.Mat.CorrEv(_markerIndex)
                Else
                    _resultTable(_markerIndex, 1) = _model.Mat.AxxEv(_markerIndex)
                End If

                ' For variable i, the sum over components j of C(i,j)^2 / ev(j), skipping
                ' eigenvalues that are not positive. Example: ev = 2 and 0.5 with C = 0.6 and 0.8
                ' gives 0.18 + 1.28 = 1.46.
                _evidenceSum = 0
                For _columnCount = 1 To _lineWidth
                    If _precision = 1 Then
                        If _model.Mat.CorrEv(_columnCount) > 0 Then
                            _evidenceSum += _model.Mat.CorrEvC(_markerIndex, _columnCount) ^ 2 / _model.Mat.CorrEv(_columnCount)
                        End If
                    ElseIf _model.Mat.AxxEv(_columnCount) > 0 Then
                        _evidenceSum += _model.Mat.AxxEvC(_markerIndex, _columnCount) ^ 2 / _model.Mat.AxxEv(_columnCount)
                    End If
                Next

                ' Each component's share of the sum, as a percentage, goes down column i + 1, so
                ' every column with a positive sum adds up to 100. With the numbers above, the
                ' shares are 12.3 and 87.7.
                For _columnCount = 1 To _lineWidth
                    If _evidenceSum > 0 Then
                        If _precision = 1 Then
                            ' Cells for non-positive eigenvalues keep whatever value ReDim gave
                            ' them.
                            If _model.Mat.CorrEv(_columnCount) > 0 Then
                                _resultTable(_columnCount, _markerIndex + _materialPrint.FixedColumn) = _model.Mat.CorrEvC(_markerIndex, _columnCount) ^ 2 / _model.Mat.CorrEv(_columnCount) / _evidenceSum * 100
                            End If
                        ElseIf _model.Mat.AxxEv(_columnCount) > 0 Then
                            _resultTable(_columnCount, _markerIndex + _materialPrint.FixedColumn) = _model.Mat.AxxEvC(_markerIndex, _columnCount) ^ 2 / _model.Mat.AxxEv(_columnCount) / _evidenceSum * 100
                        End If
                    Else
                        ' A zero sum writes zeros to the whole column and never divides.
                        _resultTable(_columnCount, _markerIndex + _materialPrint.FixedColumn) = 0
                    End If
                Next
            Next

            MatrixPrinter.PrintMatrix(0, _materialPrint, _resultTable, _indexLabels, _columnLabels, _exportNames, _header)
            ReportPrinter.WriteSectionBreaks(_header)
            ' Only the label arrays are cleared. _resultTable keeps its values until the next
            ' ReDim.
            Array.Clear(_columnLabels, 0, _columnLabels.Length)
            Array.Clear(_indexLabels, 0, _indexLabels.Length)
            Array.Clear(_exportNames, 0, _exportNames.Length)
        End Sub

        Private Sub BuildSumOfSquaresSection()
            Dim ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164893))
            ReportSettings.PageLayout.OutputWidth = 7 + _model.SSMaxVars
            ' A zero line count makes the first pass of the loop print the title and header block.
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(211, 211, _sectionCount, _sectionLists)
            ' _maxRange holds the previous row's R2. Starting at 0 makes the first change equal
            ' the first R2.
            _maxRange = 0
            _header.FirstSectionTitle = 1
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)

            For _rowIndex = 1 To _model.SSMaxVars
                ' The header is rewritten on the first row and after every page break, so each
                ' page starts with column headings.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _header)
                    ReportPrinter.ApplyTabStops(ruler, _header)
                    ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, _header)
                    ReportPrinter.WriteCells(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage += 1

                ' ReDim clears the row each pass. Slots 1 to 4 are used and slot 0 is not.
                ReDim _rowValues(5)
                _rowValues(1) = _model.PS(_rowIndex).NumTerms
                _rowValues(2) = _model.PS(_rowIndex).NumXs
                _rowValues(3) = ValueFormatter.FormatValue(_model.PS(_rowIndex).R2, _model.Fmt(2))
                ' The change is taken before _maxRange is overwritten. Example: R2 values 0.40
                ' then 0.55 print changes of 0.40 then 0.15.
                _rSquaredChange = _model.PS(_rowIndex).R2 - _maxRange
                _maxRange = _model.PS(_rowIndex).R2
                _rowValues(4) = ValueFormatter.FormatValue(_rSquaredChange, _model.Fmt(2))
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _sectionNumber, _rowValues(4), _sectionNumber, _header)

                ' Or evaluates both sides. Either a full page or the final row ends the block with
                ' a blank line and resets the count, which triggers a new header.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _model.SSMaxVars Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_header)
                End If
            Next
        End Sub

    End Class

End Namespace
