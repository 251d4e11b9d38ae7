' Prints tables of per-row Cox residuals, three covariates per table, plus a loop that calls
' BuildPlot once per active covariate. WriteAllBlocks splits the active covariates into blocks and
' stores each block's bounds in the shared fields _firstIndex and _lastIndex before calling
' PrintReport, which reads them. PrintReport walks the analysis rows in natural or stored order
' and prints only rows whose Censor is 1. It writes the title and two heading rows before the
' first printed row and again whenever the line count is reset. _reportMode chooses between the
' ResidS and ResidSS values and their section titles.
Namespace Reporting

    Partial Friend NotInheritable Class CoxReportBuilder

        ''' <summary>
        ''' Prints one residual table for the covariates _firstIndex.._lastIndex, with
        ''' headings at the start and again after each page reset.
        ''' </summary>
        Private Sub PrintReport()

            ReportSettings.PageLayout.OutputWidth = 7 + _analysis.RowCount
            If _reportMode = 1 Then

                ' Mode 1 gets 38 rows per page and any other mode gets 41; the value is passed
                ' twice to AddSectionEntry.
                _rowsPerPage = 38
            Else
                _rowsPerPage = 41
            End If

            Call ReportPrinter.AddSectionEntry(_rowsPerPage, _rowsPerPage, _sectionCount, _sections)
            _lineCount = 0
            ' The loop variables _rowIndex and _columnIndex are class fields, so other methods of
            ' the class can see their values while the table prints.
            For _rowIndex = 1 To _analysis.RowCount
                If _rowIndex Mod 10 = 0 Then
                    Call ProgressReporter.DoEvents()
                End If
                ' SelectionMode 1 prints records in their stored sequence. Any other mode uses
                ' each record's Order as an indirection, so _records(3).Order = 7 prints record 7
                ' third.
                If _analysis.SelectionMode = 1 Then
                    _rowIndex2 = _rowIndex
                Else
                    _rowIndex2 = _records(_rowIndex).Order

                End If
                With _records(_rowIndex2)
                    ' _headerRows works as a "row is printable" flag. It is reset for each record,
                    ' so a record with Censor other than 1 writes nothing and does not advance
                    ' _lineCount.
                    _headerRows = 0
                    If .Censor = 1 Then
                        ReDim _cellValues(8)

                        _cellValues(1) = CStr(.Row)
                        If .Censor = 0 Then
                            _cellValues(1) = _cellValues(1) & StringTable.GetString(433444)
                        End If

                        _cellValues(2) = ValueFormatter.FormatValue(.Time, _labels(8))

                        ' Each covariate takes two adjacent cells, starting at 3. For a block of
                        ' covariates 4 to 6, the cells are 3-4, 5-6 and 7-8. The odd cell holds
                        ' the signed residual. The even cell holds FormatMagnitude of the absolute
                        ' residual against the model's maximum for that covariate, with 15 as the
                        ' third argument. A short final block leaves the higher cells unset after
                        ' the ReDim.
                        _outputIndex = 1
                        For _columnIndex = _firstIndex To _lastIndex
                            _outputIndex = _outputIndex + 2
                            If _reportMode = 1 Then
                                _cellValues(_outputIndex) = ValueFormatter.FormatValue(.ResidS(_columnIndex), _labels(7))
                                _cellValues(_outputIndex + 1) = ValueFormatter.FormatMagnitude(Math.Abs(.ResidS(_columnIndex)), _model.MaxResidS(_columnIndex), 15)
                            Else
                                _cellValues(_outputIndex) = ValueFormatter.FormatValue(.ResidSS(_columnIndex), _labels(7))
                                _cellValues(_outputIndex + 1) = ValueFormatter.FormatMagnitude(Math.Abs(.ResidSS(_columnIndex)), _model.MaxResidSS(_columnIndex), 15)
                            End If
                        Next _columnIndex
                        _headerRows = 1
                    End If

                    If _headerRows = 1 Then
                        ' Headings are written only when _lineCount is 0, which happens at the
                        ' start and after each reset below.
                        If _lineCount = 0 Then
                            _document.TitleRuler = _rulers(6)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            If _reportMode = 1 Then
                                Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(876529))
                                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(876529), 0, _document)
                            Else
                                Call NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(876643))
                                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(876643), 0, _document)
                            End If
                            Call ReportPrinter.ApplyTabStops(_rulers(16), _document)


                            ReDim _headerRow(8)
                            ReDim _footerValues(8)
                            _footerValues(1) = StringTable.GetString(553675)
                            _headerRow(2) = ""
                            _footerValues(2) = _analysis.AnalysisVariableName
                            _outputIndex = 1
                            For _columnIndex = _firstIndex To _lastIndex
                                _outputIndex = _outputIndex + 2
                                _headerRow(_outputIndex) = StringTable.GetString(568667)
                                ' A covariate label of at most 10 characters is used as its column
                                ' heading. A longer label is replaced by a fixed string followed
                                ' by the covariate's XDNum value.
                                If Len(_analysis.DataSet.df(_model.XDNum(_columnIndex)).Label) <= 10 Then
                                    _footerValues(_outputIndex) = _analysis.DataSet.df(_model.XDNum(_columnIndex)).Label
                                Else
                                    _footerValues(_outputIndex) = StringTable.GetString(2606) & _model.XDNum(_columnIndex)
                                End If
                            Next _columnIndex
                            Call ReportPrinter.WriteRow(_headerRow(1), 0, _headerRow(2), 0, _headerRow(3), 0, _headerRow(4), 0, _headerRow(5), 0, _headerRow(6), 0, _headerRow(7), 0, _headerRow(8), 0, _document)
                            Call ReportPrinter.WriteRow(_footerValues(1), 0, _footerValues(2), 0, _footerValues(3), 0, _footerValues(4), 0, _footerValues(5), 0, _footerValues(6), 0, _footerValues(7), 0, _footerValues(8), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)

                        End If

                        ' The row number and the covariate value cells use _numberFormat. The time
                        ' cell and the first value cell pass 0.
                        Call ReportPrinter.WriteRow(_cellValues(1), _numberFormat, _cellValues(2), 0, _cellValues(3), 0, _cellValues(4), _numberFormat, _cellValues(5), _numberFormat, _cellValues(6), _numberFormat, _cellValues(7), _numberFormat, _cellValues(8), _numberFormat, _document)
                        _lineCount = _lineCount + 1
                        ' Once the current page reaches the page limit, _lineCount is set to 0 so
                        ' that the next printed row starts with a fresh set of headings.
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            _lineCount = 0
                        End If
                    End If
                End With
            Next _rowIndex
            Call ReportPrinter.WriteBlankLine(_document)

        End Sub

        Private Sub WriteAllBlocks()

            ' When there are more rows than ReportSettings.MaxRows, nothing is printed at all.
            If _analysis.RowCount > ReportSettings.MaxRows Then
                Exit Sub
            End If

            ' A block size of 3 matches the 8-slot row arrays in PrintReport: 2 fixed cells plus 3
            ' covariates times 2 cells each gives 8.
            _blockSize = 3
            _document.FirstSectionTitle = 1

            ' Covariates are printed in blocks of _blockSize (3). With NumActiveXs = 7, the
            ' blocks are 1-3, 4-6 and 7-7. _lastIndex is clamped to the last covariate
            ' index.
            For _blockStart = 1 To _model.NumActiveXs Step _blockSize
                _firstIndex = _blockStart
                _lastIndex = _firstIndex + _blockSize - 1
                If _lastIndex > _model.NumActiveXs Then
                    _lastIndex = _model.NumActiveXs
                End If

                ' PrintReport takes no arguments. It depends on _firstIndex and _lastIndex having
                ' been set just above.
                Call PrintReport()

            Next _blockStart

        End Sub


        Private Sub WriteCovariateRows(ByVal RC As Integer, ByVal I As Integer, ByVal J As Integer, ByVal K As Integer)

            Dim X As Integer

            ' RC, I, J and K are passed unchanged to each BuildPlot call, and covariates are
            ' visited in index order from 1 to NumActiveXs.
            For X = 1 To _model.NumActiveXs
                Call BuildPlot(X, RC, I, J, K)
            Next X

        End Sub

    End Class

End Namespace
