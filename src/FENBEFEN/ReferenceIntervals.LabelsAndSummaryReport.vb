' Loads a sparse table of localized titles and then writes a tabular reference-interval report: a
' title block, a section heading, two header rows, and one row for each cell of the _cells grid.
' BuildReport reads _titles(1) for the report title, so InitializeLabels must run first. The
' layout is driven by the shared state _rowCount, _intervalCount and _mode2, which set the output
' width, the heading text and whether group headings and summary columns appear.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals


    ''' <summary>
    ''' Fills only selected slots of _titles from the string table; every other slot, including 0, 4
    ''' and 8 to 63, stays Nothing, so callers must only read the indices assigned here.
    ''' </summary>
    Private Sub InitializeLabels()

        ' ReDim without Preserve discards any earlier titles, so calling this again rebuilds the
        ' table from scratch.
        ReDim _titles(140)
        _titles(1) = StringTable.GetString(1244677)
        _titles(2) = StringTable.GetString(557119)
        _titles(3) = StringTable.GetString(798352)
        _titles(5) = StringTable.GetString(452452)
        _titles(6) = StringTable.GetString(796394)
        _titles(7) = StringTable.GetString(340341)
        _titles(64) = StringTable.GetString(598595)
        _titles(66) = StringTable.GetString(816227)
        _titles(67) = StringTable.GetString(816268)
        _titles(75) = StringTable.GetString(74371)
        _titles(76) = StringTable.GetString(816303)
        _titles(81) = StringTable.GetString(567662)
        _titles(91) = StringTable.GetString(201097)
        _titles(94) = StringTable.GetString(816407)
        _titles(110) = StringTable.GetString(816452)
        _titles(111) = StringTable.GetString(659783)
        _titles(112) = StringTable.GetString(411654)
        _titles(113) = StringTable.GetString(107140)
        _titles(114) = StringTable.GetString(808542)
        _titles(115) = StringTable.GetString(463429)
        _titles(116) = StringTable.GetString(816475)
        _titles(117) = StringTable.GetString(816490)
        _titles(118) = StringTable.GetString(816519)
        _titles(119) = StringTable.GetString(597571)
        _titles(120) = StringTable.GetString(95729)
        _titles(121) = StringTable.GetString(816538)
        _titles(122) = StringTable.GetString(352901)
        _titles(123) = StringTable.GetString(796367)
        _titles(124) = StringTable.GetString(202358)
        _titles(126) = StringTable.GetString(1244730)
        _titles(127) = StringTable.GetString(201687)

    End Sub


    Private Sub BuildReport()

        'Variable definitions
        Dim DataStr As String
        Dim ColumnWidths() As Double
        Dim TableRuler As ReportTypes.RulerType
        Dim NumFormat As String
        Dim LastColumn As Integer
        Dim CellColumn As Integer


        'Define standard output information---------------------------------

        'Report title
        _report.Ptt.Title = _titles(1)
        ' The second title lines appear only when VarNo is positive, and they read _cells(1, 1),
        ' so that cell must already be filled.
        If _valueInfo.VarNo > 0 Then
            _report.Ptt.Line2a = StringTable.GetString(569377)
            _report.Ptt.Line2b = _cells(1, 1).VariableLabel
        End If

        'Ruler in titling section to use for main Sample title
        _report.TitleRuler = _rulers(5)

        'Calculate output width based on number of columns in table
        If _rowCount = 1 And _intervalCount = 1 Then
            'When single group, table is made up of only two columns
            ReportSettings.PageLayout.OutputWidth = 8
        ElseIf _rowCount = 1 And _intervalCount > 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _intervalCount
        ElseIf _rowCount > 1 And _intervalCount = 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount
        Else
            ReportSettings.PageLayout.OutputWidth = 8 + (_rowCount * (_intervalCount + 2))
        End If

        'Initialize the report text object
        Call ReportPrinter.WriteTitleBlock(_report)
        ' Calls with (1, 1) switch to the formatting used for headings, and later calls with (0,
        ' 0) switch back before body text is written.
        Call ReportPrinter.ApplyFormatting(_report, 1, 1)

        'Set ruler for text output
        ColumnWidths = New Double() {0, 0.5, 1.6, 0.95, 0.95, 0.95, 0.85, 0.85, 0.85, 0.8}
        ' Preset 0 builds TableRuler from the ten widths, and the ruler is then installed as the
        ' tab stops for the table columns.
        Call ReportPrinter.ApplyRulerPreset(0, ColumnWidths, TableRuler)
        Call ReportPrinter.ApplyTabStops(TableRuler, _report)
        _report.FirstSectionTitle = 1

        'Section heading--------------------------------------------------
        DataStr = ""
        NumFormat = ""
        ' With a single interval, the header's first column holds a fixed string. Otherwise it
        ' shows the first factor's formatted text, and NumFormat is filled only when there are
        ' also several rows.
        If _intervalCount < 2 Then
            DataStr = StringTable.GetString(143841)
        Else
            If _rowCount > 1 Then
                NumFormat = StringTable.GetString(1244763)
            End If
            DataStr = Trim(ColumnWriter.FormatFactor(_factors(1), _factorIndex, 0))
        End If

        ' Starts from the same string as _titles(91). A single row appends the first cell's title,
        ' while several rows append extra text only when _mode2 is nonzero.
        _footerText = StringTable.GetString(201097)
        Select Case _rowCount
            Case 1
                _footerText = _footerText & StringTable.GetString(325985) & _cells(1, 1).TitleText
            Case Else
                If _mode2 <> 0 Then
                    _footerText = _footerText & StringTable.GetString(1244782)
                End If
        End Select
        Call ReportPrinter.WriteSectionTitle(_footerText, 0, _report)
        ' Two extra lines naming _dataSetName are written under ruler 5 with body formatting.
        ' Heading formatting and TableRuler are then restored so the table below keeps its layout.
        If _mode2 = 1 Then
            Call ReportPrinter.ApplyTabStops(_rulers(5), _report)
            Call ReportPrinter.ApplyFormatting(_report, 0, 0)
            Call ReportPrinter.WriteCells(StringTable.GetString(1244823), 0, _dataSetName, 0, _report)
            Call ReportPrinter.WriteCells(StringTable.GetString(1244864), 0, _dataSetName, 0, _report)
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            Call ReportPrinter.ApplyTabStops(TableRuler, _report)
        End If

        Call ReportPrinter.WriteBlankLine(_report)

        'Register the section for the report
        Call ReportPrinter.AddSectionEntry(111, 91, _sectionCount, _sectionLists)

        'Define headings for report table
        Call ReportPrinter.ApplyFormatting(_report, 1, 1)
        ' The two header rows have eight columns, matching _rowValues(0) to (7). The first column
        ' carries NumFormat and then DataStr, which may both be empty.
        Call ReportPrinter.WriteRow(NumFormat, 0, StringTable.GetString(553478), 0, StringTable.GetString(893770), 0, StringTable.GetString(556896), 0, StringTable.GetString(894117), 0, StringTable.GetString(198178), 0, StringTable.GetString(198178), 0, StringTable.GetString(198178), 0, _report)
        Call ReportPrinter.WriteRow(DataStr, 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(11433), 0, StringTable.GetString(811639), 0, StringTable.GetString(463217), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _report)
        Call ReportPrinter.ApplyFormatting(_report, 0, 0)

        ' _rowIndex and _columnIndex are class fields, so they are left past their last values
        ' once the loops end.
        For _rowIndex = 1 To _rowCount
            ' Group headings are shown only when there are both several rows and several
            ' intervals; otherwise each row's title already identifies it.
            If _rowCount > 1 And _intervalCount > 1 Then
                'Output title for group heading
                Call ReportPrinter.WriteBlankLine(_report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                Call ReportPrinter.WriteCells(_cells(_rowIndex, 1).TitleText, 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' With several intervals, one extra pass is made and mapped to cell column 0. For
            ' example, with 3 intervals the passes visit columns 1, 2, 3 and then 0, so column 0
            ' must be filled in that case.
            LastColumn = _intervalCount
            If _intervalCount > 1 Then
                LastColumn = _intervalCount + 1
            End If
            For _columnIndex = 1 To LastColumn
                CellColumn = _columnIndex
                If CellColumn = _intervalCount + 1 Then
                    CellColumn = 0
                End If
                ' Each pass resets the nine slots to empty; only slots 0 to 7 are written and
                ' printed.
                ReDim _rowValues(8)
                'Set subsample title for table
                With _cells(_rowIndex, CellColumn)
                    ' Single-interval tables label rows with TitleText or GTitle2 depending on
                    ' _mode2, while multi-interval tables use StatTitle.
                    If _intervalCount < 2 Then
                        If _mode2 = 0 Then
                            _rowValues(0) = .TitleText
                        Else
                            _rowValues(0) = .GTitle2
                        End If
                    Else
                        _rowValues(0) = .StatTitle
                    End If
                    _rowValues(1) = .SubsampleID
                    _rowValues(2) = ValueFormatter.FormatValue(.BoundsRecord, _intervalFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(.MPCIL, _decimalFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(.FLow, _headerText)
                    _rowValues(5) = ValueFormatter.FormatValue(.FHigh, _decimalFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(.DLow, _decimalFormat)
                    _rowValues(7) = ValueFormatter.FormatValue(.DHigh, _decimalFormat)
                End With
                ' A title longer than _maxWidth is printed alone, and the values follow on a row
                ' with an empty first column so they stay aligned under the headers.
                If Len(_rowValues(0)) > _maxWidth Then
                    'Title too long: write it on its own line
                    Call ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    Call ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                Else
                    Call ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                End If
            Next
        Next

        ' Two blank lines close the table section.
        Call ReportPrinter.WriteBlankLine(_report)
        Call ReportPrinter.WriteBlankLine(_report)

    End Sub


End Class
End Namespace
