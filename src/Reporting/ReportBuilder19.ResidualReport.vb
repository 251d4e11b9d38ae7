' Writes a residual table for each active column of a fitted model, three columns at a time, into
' the shared report document. WriteAllSections splits the active columns into blocks, stores the
' bounds in the shared fields _startIndex and _blockEnd, and calls WriteResidualReport once per
' block. That method walks the records and writes one row per record whose Censor is 1. It puts a
' header before the first such row and again whenever the page limit is reached. WriteEachColumn
' separately passes the same four arguments to BuildPlotData for every active column.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder19

        ''' <summary>
        ''' Reads _startIndex and _blockEnd from the caller, so it must run after WriteAllSections
        ''' has set them; the block may hold at most three columns, because row arrays end at index
        ''' 8.
        ''' </summary>
        Private Sub WriteResidualReport()

            ' Width grows with the record count, for example 50 records gives 59.
            ReportSettings.PageLayout.OutputWidth = 9 + _analysisData.RecordCount

            ' The variant chooses both the section event count and, further down, whether ResidS
            ' or ResidSS values and maxima are printed.
            If _layoutVariant = 1 Then
                _eventCount = 38
            Else
                _eventCount = 41
            End If
            ReportPrinter.AddSectionEntry(_eventCount, _eventCount, _activeSections, _sections)

            _linesOnPage = 0
            ' With KeepOrder other than 1, _regData(i).Order maps the loop position to the record
            ' to print, so rows can appear in a sorted order.
            For _rowIndex = 1 To _analysisData.RecordCount
                ' Yields to the UI every tenth record so long reports stay responsive.
                If _rowIndex Mod 10 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                If _analysisData.KeepOrder = 1 Then
                    _currentRow = _rowIndex
                Else
                    _currentRow = _regData(_rowIndex).Order
                End If

                With _regData(_currentRow)
                    _isCensored = 0
                    ' Only records with Censor equal to 1 build a row and set the flag that lets
                    ' it be written below.
                    If .Censor = 1 Then
                        ReDim _rowValues(0 To 8)
                        _rowValues(1) = CStr(.Row)
                        If .Censor = 0 Then
                            _rowValues(1) = _rowValues(1) & StringTable.GetString(433444)
                        End If
                        _rowValues(2) = ValueFormatter.FormatValue(.Time, _formatStrings(8))

                        ' Slots 1 and 2 hold the row and time, and each column takes a value and
                        ' bar pair: the first column fills 3 and 4, the second 5 and 6, the third
                        ' 7 and 8.
                        _columnIndex2 = 1
                        For _columnIndex = _startIndex To _blockEnd
                            _columnIndex2 = _columnIndex2 + 2
                            If _layoutVariant = 1 Then
                                _rowValues(_columnIndex2) = ValueFormatter.FormatValue(.ResidS(_columnIndex), _formatStrings(7))
                                ' The bar length is the absolute residual scaled against the
                                ' column's model maximum, with 15 passed as the bar width.
                                _rowValues(_columnIndex2 + 1) = ValueFormatter.FormatBar(Math.Abs(.ResidS(_columnIndex)), _model.MaxResidS(_columnIndex), 15)
                            Else
                                _rowValues(_columnIndex2) = ValueFormatter.FormatValue(.ResidSS(_columnIndex), _formatStrings(7))
                                _rowValues(_columnIndex2 + 1) = ValueFormatter.FormatBar(Math.Abs(.ResidSS(_columnIndex)), _model.MaxResidSS(_columnIndex), 15)
                            End If
                        Next
                        _isCensored = 1
                    End If
                End With

                If _isCensored = 1 Then
                    ' A zero line count means either the first written row or a page that has just
                    ' hit its limit, so the title, section heading and column header are written
                    ' again.
                    If _linesOnPage = 0 Then
                        _document.TitleRuler = _rulers(6)
                        ReportPrinter.WriteTitleBlock(_document)
                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 1)

                        If _layoutVariant = 1 Then
                            NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(659959))
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(659959), 0, _document)
                        Else
                            NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(867712))
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(867712), 0, _document)
                        End If
                        ReportPrinter.ApplyTabStops(_rulers(16), _document)

                        ReDim _formattedValues(0 To 8)
                        ReDim _labelValues(0 To 8)
                        _labelValues(1) = StringTable.GetString(553675)
                        _formattedValues(2) = ""
                        _labelValues(2) = _analysisData.TimeLabel

                        _columnIndex2 = 1
                        For _columnIndex = _startIndex To _blockEnd
                            _columnIndex2 = _columnIndex2 + 2
                            _formattedValues(_columnIndex2) = StringTable.GetString(568667)
                            ' Labels longer than 10 characters are replaced by a fixed string
                            ' followed by the column's data number.
                            If Len(_analysisData.DataSet.df(_model.XDNum(_columnIndex)).Label) <= 10 Then
                                _labelValues(_columnIndex2) = _analysisData.DataSet.df(_model.XDNum(_columnIndex)).Label
                            Else
                                _labelValues(_columnIndex2) = StringTable.GetString(2606) & CStr(_model.XDNum(_columnIndex))
                            End If
                        Next

                        ReportPrinter.WriteRow(_formattedValues(1), 0, _formattedValues(2), 0, _formattedValues(3), 0, _formattedValues(4), 0, _formattedValues(5), 0, _formattedValues(6), 0, _formattedValues(7), 0, _formattedValues(8), 0, _document)
                        ReportPrinter.WriteRow(_labelValues(1), 0, _labelValues(2), 0, _labelValues(3), 0, _labelValues(4), 0, _labelValues(5), 0, _labelValues(6), 0, _labelValues(7), 0, _labelValues(8), 0, _document)
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End If

                    ReportPrinter.WriteRow(_rowValues(1), _columnGap, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), _columnGap, _rowValues(5), _columnGap, _rowValues(6), _columnGap, _rowValues(7), _columnGap, _rowValues(8), _columnGap, _document)
                    _linesOnPage = _linesOnPage + 1
                    ' Resetting the count forces the header to be written before the next row once
                    ' the page limit is reached.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        _linesOnPage = 0
                    End If
                End If
            Next

            ReportPrinter.WriteSectionBreaks(_document)

        End Sub

        Private Sub WriteAllSections()

            ' Larger data sets produce no residual sections at all.
            If _analysisData.RecordCount > ReportSettings.MaxRows Then
                Return
            End If

            _blockSize = 3
            _document.FirstSectionTitle = 1
            ' With 7 active columns this gives the blocks 1–3, 4–6 and 7–7, and the last block is
            ' clipped to NumActiveXs.
            For _blockStart = 1 To _model.NumActiveXs Step _blockSize
                _startIndex = _blockStart
                _blockEnd = _startIndex + _blockSize - 1
                If _blockEnd > _model.NumActiveXs Then
                    _blockEnd = _model.NumActiveXs
                End If
                WriteResidualReport()
            Next

        End Sub

        Private Sub WriteEachColumn(ByVal firstValue As Integer, ByVal secondValue As Integer, ByVal thirdValue As Integer, ByVal fourthValue As Integer)

            For columnNumber As Integer = 1 To _model.NumActiveXs
                BuildPlotData(columnNumber, firstValue, secondValue, thirdValue, fourthValue)
            Next

        End Sub

    End Class
End Namespace
