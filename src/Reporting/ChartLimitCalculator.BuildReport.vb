' Builds a chart-limit report into the panel's notes box and through ReportPrinter, with the
' _buildPass field choosing the mode. In pass 1 each subgroup only gets a row label, and
' BuildReportLayout may be called. In pass 2 GenerateChartReport may run, then a whole-chart
' picture section, then each subgroup's picture section and exception rows. _currentPass is set
' before those calls, and the shared _sectionCount, _sections and _labels go to each ReportPrinter
' call.
Namespace Reporting
    Partial Friend NotInheritable Class ChartLimitCalculator

        ''' <summary>
        ''' Notes are written first. A whole-chart section follows only when _buildPass = 2,
        ''' then one section per subgroup. The remaining slots are reserved last.
        ''' </summary>
        Private Sub BuildReport()
            ' Clears the page-break flag before any text is written, so this report starts from a
            ' cleared page-break state.
            ReportSettings.PageLayout.PageBreakFlag = 0
            Dim d() As String
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(33))
            NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(46))
            If _buildPass = 2 Then
                ' GenerateChartReport runs only when ShowMA is nonzero, and _currentPass is set to
                ' 1 first.
                If Parameters.ShowMA <> 0 Then
                    _currentPass = 1
                    GenerateChartReport()
                End If
                _currentPass = 1
                ' _enabledIndices(1) doubles as the item count passed for the whole-chart section,
                ' so zero or less skips that section.
                If _enabledIndices(1) > 0 Then
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(138))
                    _heType.PictureSizeFlag = 1
                    ' With InputType 1 and RowKeepMethod 0, the title is a prefix string, the
                    ' first chart row, a separator and the last chart row. Any other RowKeepMethod
                    ' appends _baseTitle, and other input types use _baseTitle alone.
                    If Parameters.InputType = 1 Then
                        If Parameters.CalcRows.RowKeepMethod = 0 Then
                            _chartTitle = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last
                        Else
                            _chartTitle = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last & _baseTitle
                        End If
                    Else
                        _chartTitle = _baseTitle
                    End If
                    _heType.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(_enabledIndices(1), _labels(129) & _chartTitle, 129, 130, 7, _itemNames, _sectionCount, _labels, _rulers, _sections, _heType)
                End If
            End If
            ' Both passes build the subgroup label the same way. For example, with StageType 1 and
            ' InputType not 1, row 3 becomes _baseTitle, a separator string, then 3.
            For Row = 1 To SubgroupCount
                If _buildPass = 1 Then
                    If Parameters.InputType = 1 Then
                        If Parameters.CalcRows.RowKeepMethod = 0 Then
                            _rowLabel = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(Row) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(Row)
                        Else
                            _rowLabel = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(Row) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(Row) & _baseTitle
                        End If
                    ElseIf Parameters.StageType = 1 Then
                        _rowLabel = _baseTitle & StringTable.GetString(920774) & Row
                    Else
                        _rowLabel = _baseTitle
                    End If
                    ' Layout building happens per subgroup, only in pass 1 and only when
                    ' _firstPassMarker is nonzero.
                    If _firstPassMarker <> 0 Then
                        BuildReportLayout()
                    End If
                End If
                ' This runs on every iteration, whatever _buildPass is, so pass 2 stays in
                ' effect after the loop.
                _currentPass = 2
                If _buildPass = 2 Then
                    If Parameters.InputType = 1 Then
                        If Parameters.CalcRows.RowKeepMethod = 0 Then
                            _rowLabel = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(Row) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(Row)
                        Else
                            _rowLabel = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(Row) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(Row) & _baseTitle
                        End If
                    ElseIf Parameters.StageType = 1 Then
                        _rowLabel = _baseTitle & StringTable.GetString(920774) & Row
                    Else
                        _rowLabel = _baseTitle
                    End If
                    If _enabledIndices(2) > 0 Then
                        NoteWriter.AppendText(_panel.RichTextBox_Notes, _labels(138))
                        _heType.PictureSizeFlag = 1
                        ' Index 0 stays unused. d(1) carries this subgroup's item label, which
                        ' matches the count of 1 passed to WritePictureSection.
                        d = New String(1) {}
                        ' Rows above _enabledIndices(2) still get the note text but no section.
                        ' With a value of 2 and four subgroups, rows 3 and 4 get no picture
                        ' section.
                        If _enabledIndices(2) >= Row Then
                            d(1) = _itemLabels(Row)
                            _heType.FirstSectionTitle = 1
                            ReportPrinter.WritePictureSection(1, _labels(131) & _rowLabel, 131, 132, 7, d, _sectionCount, _labels, _rulers, _sections, _heType)
                        End If
                    End If
                    ' Exception rows follow the subgroup's picture section while _currentPass is
                    ' 2.
                    If _secondPassMarker <> 0 Then
                        WriteExceptionRows()
                    End If
                End If
            Next
            ' Runs once after the loop in either pass, using _plotRowCount and the section state
            ' the calls above accumulated.
            ReportPrinter.ReserveSectionSlots(_plotRowCount, _sectionCount, _sections, _labels)
        End Sub
    End Class
End Namespace
