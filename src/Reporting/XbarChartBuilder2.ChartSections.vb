' Writes the chart sections of an X-bar report as note text and picture sections, with the path
' chosen by _bandIndex. For band 2, it first runs the enabled EWMA X-bar and R plots and writes
' one summary picture section. It then walks every chart row and builds a label from the row range
' or stage number. Band 1 rows call BuildReport, while band 2 rows write a per-row picture section
' and exception rows. Section slots are reserved only after the loop, once _sectionCount and
' _sectionList hold every section written.
Namespace Reporting

    Partial Friend NotInheritable Class XbarChartBuilder2

        Private Sub WriteChartSections()

            ' Clears the page-break flag before any section of this pass is written.
            ReportSettings.PageLayout.PageBreakFlag = 0

            Dim groupLabels() As String

            NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(33))
            NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(46))

            ' Only band 2 gets the plots and the summary picture section ahead of the per-row
            ' loop.
            If _bandIndex = 2 Then
                If ChartParameters.ShowEwmaXbar <> 0 Then
                    ' The shared ColumnIndex2 is set to 1 before each plot and again before the
                    ' summary section; the row loop later switches it to 2.
                    ColumnIndex2 = 1
                    PlotXbarChart()
                End If
                If ChartParameters.ShowEwmaR <> 0 Then
                    ColumnIndex2 = 1
                    PlotRBarChart()
                End If

                ColumnIndex2 = 1
                ' GroupIndexes(1) decides whether the summary section is written and is passed on
                ' as its first argument.
                If GroupIndexes(1) > 0 Then
                    NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(138))
                    _header.PictureSizeFlag = 1
                    ' For input type 1, the title spans the first to last chart rows, and
                    ' _dataLabel is appended when RowKeepMethod is nonzero. Any other input type
                    ' uses _dataLabel alone.
                    If ChartParameters.InputType = 1 Then
                        If ChartParameters.CalcRows.RowKeepMethod = 0 Then
                            _chartTitle = StringTable.GetString(987166) & ChartParameters.ChartRows.First & StringTable.GetString(920361) & ChartParameters.ChartRows.Last
                        Else
                            _chartTitle = StringTable.GetString(987166) & ChartParameters.ChartRows.First & StringTable.GetString(920361) & ChartParameters.ChartRows.Last & _dataLabel
                        End If
                    Else
                        _chartTitle = _dataLabel
                    End If
                    _header.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(GroupIndexes(1), _columnHeaders(129) & _chartTitle, 129, 130, 7, AxisLabels, _sectionCount, _columnHeaders, _rulers, _sectionList, _header)
                End If

            End If

            ' Each row gets the same label rules as the summary title, but uses that row's rFirst
            ' and RLast. With StageType 1, row 3 yields _dataLabel, the separator string, then 3.
            For ChartIndex = 1 To RowCount

                If _bandIndex = 1 Then
                    If ChartParameters.InputType = 1 Then
                        If ChartParameters.CalcRows.RowKeepMethod = 0 Then
                            _labelPrefix = StringTable.GetString(987166) & ChartParameters.CalcRows.rFirst(ChartIndex) & StringTable.GetString(920361) & ChartParameters.CalcRows.RLast(ChartIndex)
                        Else
                            _labelPrefix = StringTable.GetString(987166) & ChartParameters.CalcRows.rFirst(ChartIndex) & StringTable.GetString(920361) & ChartParameters.CalcRows.RLast(ChartIndex) & _dataLabel
                        End If
                    ElseIf ChartParameters.StageType = 1 Then
                        _labelPrefix = _dataLabel & StringTable.GetString(920774) & ChartIndex
                    Else
                        _labelPrefix = _dataLabel
                    End If
                    ' In band 1, a row produces report output only when _sectionEnd is nonzero.
                    If _sectionEnd <> 0 Then
                        BuildReport()
                    End If
                End If

                ' ColumnIndex2 is set to 2 on every iteration, whatever the band.
                ColumnIndex2 = 2

                If _bandIndex = 2 Then

                    If ChartParameters.InputType = 1 Then
                        If ChartParameters.CalcRows.RowKeepMethod = 0 Then
                            _labelPrefix = StringTable.GetString(987166) & ChartParameters.CalcRows.rFirst(ChartIndex) & StringTable.GetString(920361) & ChartParameters.CalcRows.RLast(ChartIndex)
                        Else
                            _labelPrefix = StringTable.GetString(987166) & ChartParameters.CalcRows.rFirst(ChartIndex) & StringTable.GetString(920361) & ChartParameters.CalcRows.RLast(ChartIndex) & _dataLabel
                        End If
                    ElseIf ChartParameters.StageType = 1 Then
                        _labelPrefix = _dataLabel & StringTable.GetString(920774) & ChartIndex
                    Else
                        _labelPrefix = _dataLabel
                    End If
                    If GroupIndexes(2) > 0 Then
                        NoteWriter.AppendText(ChartPanel.RichTextBox_Notes, _columnHeaders(138))
                        _header.PictureSizeFlag = 1
                        ' ReDim groupLabels(1) makes indexes 0 and 1; only index 1 receives the
                        ' row label.
                        ReDim groupLabels(1)
                        ' Rows above GroupIndexes(2) get no picture section. With GroupIndexes(2)
                        ' = 3 and RowCount = 5, only rows 1 to 3 are written.
                        If GroupIndexes(2) >= ChartIndex Then
                            groupLabels(1) = _rowLabels(ChartIndex)
                            _header.FirstSectionTitle = 1
                            ReportPrinter.WritePictureSection(1, _columnHeaders(131) & _labelPrefix, 131, 132, 7, groupLabels, _sectionCount, _columnHeaders, _rulers, _sectionList, _header)
                        End If
                    End If

                    ' Exception rows are written per row only when _rPlotEnabled is nonzero.
                    If _rPlotEnabled <> 0 Then
                        WriteExceptionRows()
                    End If

                End If

            Next

            ' Runs once after all rows, so it sees the final section count and list.
            ReportPrinter.ReserveSectionSlots(_lastPage, _sectionCount, _sectionList, _columnHeaders)

        End Sub

    End Class

End Namespace
