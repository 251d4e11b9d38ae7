' Builds a report section of per-record residual values, three active variables at a time.
' BuildSections splits the active variables into blocks by setting the shared fields _firstIndex
' and _lastIndex, then calls BuildReport once per block. BuildReport walks every record, keeps
' only those whose Censor is 1, and writes each one as a row holding a value and a bar for each
' variable in the block. A header block is printed whenever _linesOnPage is 0. SetColumnFormats
' calls BuildPlotData once for each active variable.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    Private Sub BuildReport()
        ' The output width grows with the record count, e.g. 50 records give 59.
        ReportSettings.PageLayout.OutputWidth = 9 + _analysis.RecordCount
        If _modelVariant = 1 Then
            _columnCount = 38
        Else
            _columnCount = 41
        End If
        ' The column count depends on _modelVariant: 38 when it is 1, otherwise 41.
        ReportPrinter.AddSectionEntry(_columnCount, _columnCount, _sectionCount, _sections)
        ' ********************************************************
        _linesOnPage = 0
        For _rowIndex = 1 To _analysis.RecordCount
            ' Calls DoEvents every tenth record, so a long loop still gives the UI time to run.
            If _rowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()
            ' *******************************************************
            ' *** Initialize
            ' *******************************************************
            If _analysis.VariableOrderFlag = 1 Then
                _rowIndex2 = _rowIndex
            Else
                _rowIndex2 = _records(_rowIndex).Order
            End If
            With _records(_rowIndex2)
                _hasCensorData = 0
                ' Only records with Censor equal to 1 fill _rowValues; all others leave
                ' _hasCensorData at 0 and write nothing.
                If .Censor = 1 Then
                    ReDim _rowValues(8)
                    _rowValues(1) = CStr(.Row)
                    If (.Censor = 0) Then _rowValues(1) = _rowValues(1) & _
                      StringTable.GetString(433444)
                    _rowValues(2) = ValueFormatter.FormatValue(.Time, _labels(8))
                    ' Cells are filled in pairs starting at 3, so a full block of three variables
                    ' uses cells 3–8, which matches ReDim(8). A one-variable block fills only
                    ' cells 3 and 4.
                    _cellIndex = 1
                    For _columnIndex = _firstIndex To _lastIndex
                        _cellIndex = _cellIndex + 2
                        If _modelVariant = 1 Then
                            _rowValues(_cellIndex) = _
                                ValueFormatter.FormatValue(.ResidS(_columnIndex), _labels(7))
                            ' The bar is drawn from the absolute value, scaled against that
                            ' variable's maximum, with a width argument of 15.
                            _rowValues(_cellIndex + 1) = ValueFormatter.FormatBar(System.Math.Abs(.ResidS(_columnIndex)), _coxModel.MaxResidS(_columnIndex), 15)
                        Else
                            _rowValues(_cellIndex) = ValueFormatter.FormatValue(.ResidSS(_columnIndex), _labels(7))
                            _rowValues(_cellIndex + 1) = ValueFormatter.FormatBar(System.Math.Abs(.ResidSS(_columnIndex)), _coxModel.MaxResidSS(_columnIndex), 15)
                        End If
                    Next _columnIndex
                    _hasCensorData = 1
                End If
                If _hasCensorData = 1 Then
                    ' A zero line count means this is the first row of the block, or a page limit
                    ' was just reached, so the title, tab stops and two header rows are printed
                    ' before the data row.
                    If _linesOnPage = 0 Then
                        _header.TitleRuler = _rulers(6)
                        ReportPrinter.WriteTitleBlock(_header)
                        ReportPrinter.ApplyTabStops(_rulers(1), _header)
                        ReportPrinter.ApplyFormatting(_header, 1, 1)
                        If _modelVariant = 1 Then
                            NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(659959))
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(659959), 0, _header)
                        Else
                            NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(867712))
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(867712), 0, _header)
                        End If
                        ReportPrinter.ApplyTabStops(_rulers(16), _header)
                        ReDim _headerRow(8)
                        ReDim _headerValues(8)
                        _headerValues(1) = StringTable.GetString(553675)
                        _headerRow(2) = ""
                        _headerValues(2) = _analysis.TimeLabel
                        _cellIndex = 1
                        For _columnIndex = _firstIndex To _lastIndex
                            _cellIndex = _cellIndex + 2
                            _headerRow(_cellIndex) = StringTable.GetString(568667)
                            ' Labels of 10 characters or fewer are shown as they are; longer ones
                            ' are replaced by a fixed string followed by the variable's number.
                            If Len(_analysis.DataSet.df(_coxModel.XDNum(_columnIndex)).Label) <= 10 Then
                                _headerValues(_cellIndex) = _analysis.DataSet.df(_coxModel.XDNum(_columnIndex)).Label
                            Else
                                _headerValues(_cellIndex) = StringTable.GetString(2606) _
                                 & CStr(_coxModel.XDNum(_columnIndex))
                            End If
                        Next _columnIndex
                        ReportPrinter.WriteRow(_headerRow(1), 0, _headerRow(2), 0, _headerRow(3), 0, _headerRow(4), 0, _headerRow(5), 0, _headerRow(6), 0, _headerRow(7), 0, _headerRow(8), 0, _header)

                        ReportPrinter.WriteRow(_headerValues(1), 0, _headerValues(2), 0, _headerValues(3), 0, _headerValues(4), 0, _headerValues(5), 0, _headerValues(6), 0, _headerValues(7), 0, _headerValues(8), 0, _header)
                        ReportPrinter.ApplyFormatting(_header, 0, 0)
                    End If

                    ' Cells 1 and 4–8 get _numberFormat, while cells 2 and 3 get 0.
                    ReportPrinter.WriteRow(_rowValues(1), _numberFormat, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), _numberFormat, _rowValues(5), _numberFormat, _rowValues(6), _numberFormat, _rowValues(7), _numberFormat, _rowValues(8), _numberFormat, _header)

                    _linesOnPage = _linesOnPage + 1
                    ' Resetting the count makes the next written row print the header block again.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        _linesOnPage = 0
                    End If
                End If
            End With
        Next _rowIndex
        ReportPrinter.WriteSectionBreaks(_header)
    End Sub

    Private Sub BuildSections()
        ' Records beyond MaxRows suppress the whole section rather than truncating it.
        If _analysis.RecordCount > ReportSettings.MaxRows Then
            Exit Sub
        End If
        _blockSize = 3
        _header.FirstSectionTitle = 1
        ' With 7 active variables, the blocks are 1–3, 4–6 and 7–7, because _lastIndex is clamped
        ' to NumActiveXs.
        For _blockStart = 1 To _coxModel.NumActiveXs Step _blockSize
            _firstIndex = _blockStart
            _lastIndex = _firstIndex + _blockSize - 1
            If _lastIndex > _coxModel.NumActiveXs Then
                _lastIndex = _coxModel.NumActiveXs
            End If
            BuildReport()
        Next _blockStart
    End Sub

    Private Sub SetColumnFormats(ByVal firstSetting As Integer, ByVal secondSetting As Integer, ByVal thirdSetting As Integer, ByVal fourthSetting As Integer)
        Dim J As Integer
        ' The four settings are passed unchanged for each active variable, from 1 to NumActiveXs.
        For J = 1 To _coxModel.NumActiveXs
            BuildPlotData(J, firstSetting, secondSetting, thirdSetting, fourthSetting)
        Next J
    End Sub

End Class
End Namespace
