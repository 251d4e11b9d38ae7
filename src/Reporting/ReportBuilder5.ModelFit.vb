' Writes three parts of a model report: a table with one row per model term, a four-column table
' built from the CorrEv or AxxEv values, and a title block followed by a two-line legend. Each
' routine sets page width or tab rulers, then writes headings and rows through ReportPrinter or
' MatrixPrinter into the shared _header. The fit table and the matrix page also append a note to
' the panel's notes box and register a section entry before printing. The routines share class
' fields such as _rowIndex, _rowValues, _resultTable and _linesOnPage, so each call overwrites
' what an earlier call left there.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder5

        ''' <summary>
        ''' Loops _rowIndex2 from 0 to NAX and maps each position through _model.i to a term index.
        ''' Index 0 is the whole-model row, and every other index is a term row.
        ''' </summary>
        Private Sub BuildModelFitReport()
            Dim ruler As ReportTypes.RulerType

            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865430))

                ReportSettings.PageLayout.OutputWidth = 7 + _baseOffset
                _linesOnPage = 0
                ' The residual degrees of freedom are recomputed here because the rows below use
                ' them. For example, N = 50 and NAX = 3 give 46.
                _model.df = _model.N - _model.NAX - 1
                Call ReportPrinter.AddSectionEntry(147, 72, _sectionCount, _sectionLists)
                _header.FirstSectionTitle = 1

                ' Both arrays have nine entries, one spacing and one format width per column, and
                ' together they build the ruler used for the data rows.
                Call ReportPrinter.BuildRulerFromSpacing(ruler, _sectionNumber, (New Double() {0, 0.5, 2, 1, 1, 1, 1, 0.5, 0.5}), {0, _model.FmtV(0), _model.FmtV(2), _model.FmtV(6), _model.FmtV(12), _model.FmtV(8), _model.FmtV(8), _model.FmtV(8), _model.FmtV(8)})

                For _rowIndex2 = 0 To _model.NAX
                    _rowIndex = _model.i(_rowIndex2)
                    ' _linesOnPage is zero before the first row and again after each reset below,
                    ' so the title and the four heading rows repeat at the top of every page.
                    If _linesOnPage = 0 Then
                        _header.TitleRuler = _rulers(2)
                        Call ReportPrinter.WriteTitleBlock(_header)
                        Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
                        Call ReportPrinter.ApplyFormatting(_header, 1, 1)
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(865430), 0, _header)
                        Call ReportPrinter.ApplyTabStops(ruler, _header)
                        Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, _header)
                        Call ReportPrinter.WriteRow("", 0, StringTable.GetString(650404), 0, StringTable.GetString(838557), 0, StringTable.GetString(862744), 0, StringTable.GetString(899426), 0, StringTable.GetString(1165619), 0, _header)
                        Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(799954), 0, StringTable.GetString(1165661), 0, _header)
                        Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(799963), 0, StringTable.GetString(1165686), 0, _header)
                        Call ReportPrinter.ApplyFormatting(_header, 0, 0)
                    End If
                    _linesOnPage = _linesOnPage + 1
                    ' ReDim clears the previous row, so any column that is not assigned below
                    ' prints blank. Slot 0 is not filled.
                    ReDim _rowValues(6)
                    ' The whole-model row shows only R-squared and MSE.
                    If _rowIndex = 0 Then
                        _rowValues(2) = ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2))
                        _rowValues(3) = ValueFormatter.FormatValue(_model.MSE, _model.Fmt(6))
                        _rowValues(1) = StringTable.GetString(862792)
                    Else
                        _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                        ' The statistics columns are filled only when LastSS is not missing.
                        ' Otherwise the row prints its label alone.
                        If MathHelper.CheckMissing(_model.Mat.LastSS(_rowIndex)) = 0 Then
                            ' Computes R-squared with this term's LastSS removed from the model
                            ' sum of squares. For example, SSModel 80, LastSS 10 and SSTotal 100
                            ' give 0.70.
                            _rowValues(2) = ValueFormatter.FormatValue((_model.SSModel - _model.Mat.LastSS(_rowIndex)) / _model.SSTotal, _model.Fmt(2))
                            ' Adds the term's sum of squares back into the residual and divides by
                            ' df + 1. With the numbers above and df = 46, this gives 30 / 47,
                            ' about 0.638.
                            _rowValues(3) = ValueFormatter.FormatValue((_model.SSTotal - _model.SSModel + _model.Mat.LastSS(_rowIndex)) / (_model.df + 1), _model.Fmt(6))
                            If _model.MSE > 0 Then
                                ' Prints NAX - 1 plus the square of TvBeta, and only when MSE is
                                ' positive. For example, NAX = 3 and TvBeta = 2 give 6.
                                _rowValues(4) = ValueFormatter.FormatValue(_model.NAX - 1 + _model.Mat.TvBeta(_rowIndex) * _model.Mat.TvBeta(_rowIndex), _model.Fmt(12))
                            End If
                            _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.TpBeta(_rowIndex), _model.Fmt(8))
                            If _model.Mat.vif(_rowIndex) > 0 Then
                                ' Prints 1 - 1/vif, so a vif of 4 gives 0.75. A vif of zero or
                                ' less skips the cell, which avoids dividing by zero.
                                _rowValues(6) = ValueFormatter.FormatValue(1 - 1 / _model.Mat.vif(_rowIndex), _model.Fmt(8))
                            End If
                        End If
                    End If
                    Call ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, _sectionNumber, _header)
                    ' VB's Or evaluates both sides. The page counter resets when the page limit is
                    ' reached or after the last row, and then a page break is requested.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
                        _linesOnPage = 0
                        Call ReportPrinter.InsertPageBreakIfNeeded(_header)
                    End If
                Next
                Call ReportPrinter.WriteSectionBreaks(_header)

            End With
        End Sub

        ''' <summary>
        ''' When _precision is 1, the table uses CorrEv with NAX rows. Otherwise it uses AxxEv with
        ''' NAX + 1 rows and caption 160.
        ''' </summary>
        Private Sub FillMatrixPage()
            Dim ruler As ReportTypes.RulerType
            Dim CorrOutput As Integer

            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(608804))

                ReportSettings.PageLayout.OutputWidth = 4 + _model.NAX1

                Call MatrixPrinter.ResetPrintType(_materialPrint)
                _materialPrint.Page = _header.Ptt
                If _precision = 1 Then
                    _lineWidth = _model.NAX
                    _materialPrint.SectionTitle = StringTable.GetString(862864)
                    Call ReportPrinter.AddSectionEntry(86, 73, _sectionCount, _sectionLists)
                Else
                    _materialPrint.SectionTitle = _captions(160)
                    Call ReportPrinter.AddSectionEntry(87, 160, _sectionCount, _sectionLists)
                    _lineWidth = _model.NAX + 1
                End If

                ' These settings describe the layout to MatrixPrinter: four numeric columns, two
                ' bold underlined header rows, and as many rows per page as the page limit.
                _materialPrint.NumRows = _lineWidth
                _materialPrint.Dbl = _sectionNumber
                _materialPrint.NumColumns = 4
                _materialPrint.MaxRows = ReportSettings.PageLayout.PageLimit
                _materialPrint.MaxColumns = 4
                _materialPrint.ColFormat(1) = _model.Fmt(3)
                _materialPrint.ColFormat(2) = _model.Fmt(7)
                _materialPrint.ColFormat(3) = _model.Fmt(7)
                _materialPrint.ColFormat(4) = _model.Fmt(7)
                _materialPrint.NumHeaders = 2
                _materialPrint.BoldHeaders = True
                _materialPrint.UnderlineHeaders = True
                _materialPrint.MatFormat = 1

                Call ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)
                ' The same ruler positions both the label cells and the data cells.
                _materialPrint.LabelRuler = ruler
                _materialPrint.DataRuler = ruler

                _materialPrint.CornerText2 = StringTable.GetString(808514)
                ' The label arrays have five slots, but only slots 1 to 4 are assigned, and
                ' _rowLabels(1) is left empty.
                ReDim _rowLabels(4), _columnLabels(4)
                _rowLabels(2) = StringTable.GetString(821283)
                _rowLabels(3) = StringTable.GetString(802546)
                _rowLabels(4) = StringTable.GetString(852012)
                _columnLabels(1) = StringTable.GetString(805030)
                _columnLabels(2) = StringTable.GetString(804509)
                _columnLabels(3) = StringTable.GetString(804509)
                _columnLabels(4) = StringTable.GetString(131302)

                ReDim _indexLabels(_lineWidth), _resultTable(_lineWidth, 4)
                ' A first pass sums the values so that the second pass can turn each value into a
                ' percentage of the total.
                _totalEvents = 0
                For _rowIndex = 1 To _lineWidth
                    If _precision = 1 Then
                        _totalEvents = _totalEvents + _model.Mat.CorrEv(_rowIndex)
                    Else
                        _totalEvents = _totalEvents + _model.Mat.AxxEv(_rowIndex)
                    End If
                Next

                _cumulativePercent = 0
                _density = 1
                For _rowIndex = 1 To _lineWidth
                    _indexLabels(_rowIndex) = Format(_rowIndex)
                    If _precision = 1 Then
                        _resultTable(_rowIndex, 1) = _model.Mat.CorrEv(_rowIndex)
                    Else
                        _resultTable(_rowIndex, 1) = _model.Mat.AxxEv(_rowIndex)
                    End If
                    ' If the total is zero or less, columns 2 and 3 keep their ReDim default of 0.
                    ' For values 6, 3 and 1, column 2 is 60, 30 and 10, and column 3 is 60, 90 and
                    ' 100.
                    If _totalEvents > 0 Then
                        _resultTable(_rowIndex, 2) = _resultTable(_rowIndex, 1) / _totalEvents * 100
                        _cumulativePercent = _cumulativePercent + _resultTable(_rowIndex, 2)
                        _resultTable(_rowIndex, 3) = _cumulativePercent
                    End If
                    ' Column 4 divides the first value by the current one, so the values 6, 3 and
                    ' 1 give 1, 2 and 6. A value of zero or less gets 9999.9999 instead of a
                    ' division.
                    If _resultTable(_rowIndex, 1) > 0 Then
                        _resultTable(_rowIndex, 4) = _resultTable(1, 1) / _resultTable(_rowIndex, 1)
                    Else
                        _resultTable(_rowIndex, 4) = 9999.9999
                    End If
                    ' _density starts at 1 and ends as the largest column-4 ratio.
                    If _resultTable(_rowIndex, 4) > _density Then
                        _density = _resultTable(_rowIndex, 4)
                    End If
                Next
                ' The footer text depends on that largest ratio, with thresholds at 1000 and 100.
                If _density >= 1000 Then
                    _materialPrint.Footer1 = StringTable.GetString(852388)
                ElseIf _density >= 100 Then
                    _materialPrint.Footer1 = StringTable.GetString(852232)
                Else
                    _materialPrint.Footer1 = StringTable.GetString(852086)
                End If

                CorrOutput = 0
                ' CorrOutput is passed in as 0 together with the table, row labels, header labels
                ' and column labels built above.
                Call MatrixPrinter.PrintMatrix(CorrOutput, _materialPrint, _resultTable, _indexLabels, _rowLabels, _columnLabels, _header)

                Call ReportPrinter.WriteBlankLine(_header)
            End With
        End Sub

        ''' <summary>
        ''' Writes the title block with En as the section title, then writes two legend lines under
        ''' their own ruler.
        ''' </summary>
        Private Sub WriteTitlePage(ByVal En As String)
            Dim legendRuler As ReportTypes.RulerType
            Call ReportPrinter.SetRulerSixTabStops(legendRuler, 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7, 0, 1, 0, 1, 1, 1, 1)
            _header.TitleRuler = _rulers(2)
            Call ReportPrinter.WriteTitleBlock(_header)
            Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ' Formatting is switched on with (1, 1) for the title and the legend, and switched
            ' back off with (0, 0) at the end.
            Call ReportPrinter.ApplyFormatting(_header, 1, 1)
            Call ReportPrinter.WriteSectionTitle(En, 0, _header)
            Call ReportPrinter.WriteBlankLine(_header)

            Call ReportPrinter.ApplyTabStops(legendRuler, _header)
            ' The first legend line writes four cells through WriteCells, and the second writes
            ' five through WriteRow.
            Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _header)
            Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _header)
            Call ReportPrinter.ApplyFormatting(_header, 0, 0)
        End Sub
    End Class
End Namespace
