' Builds the residual section of a regression report in two steps that must run in order.
' InitializeLayout sets how many columns each of the 16 schedule variables needs and passes the
' schedule to ColumnWriter.AssignColumns. PopulateResidualRows then reads each variable's Active
' flag and FCol/LCol positions from that schedule. It prints a paged list of the selected
' variables, then writes each record's values into the sheet cell by cell. The class fields
' _currentIndex and _catIndex are shared loop counters, so neither method may be called from
' inside the other's loops.
Namespace Reporting
    Partial Friend NotInheritable Class CoxReportBuilder

        'This printing sub handles all types of regression schedules.
        Private Sub InitializeLayout()

            'Initialize the report schedule.  This subroutine determines
            '   the layout of the report coded variables and the schedule
            '   arrays.
            _analysis.Schedule.NumSV = 16
            _analysis.Schedule.IDstr = StringTable.GetString(958463)
            _analysis.Schedule.RtOffset = 41
            _analysis.Schedule.FirstCol = 50
            _analysis.Schedule.DesCol = 51
            ' NCols is sized to NumSV but filled from index 1, so slot 0 is never used.
            ReDim _analysis.Schedule.NCols(_analysis.Schedule.NumSV)

            For _currentIndex = 1 To _analysis.Schedule.NumSV
                Select Case _currentIndex
                    ' Entries 1, 13 and 14 are written below as one value per X variable, so they
                    ' get NumXs columns each. Entry 16 also gets NumXs columns. For example, NumXs
                    ' = 3 gives each of these entries three columns, while every other entry gets
                    ' one.
                    Case 1, 13, 14, 16
                        _analysis.Schedule.NCols(_currentIndex) = _analysis.Data.NumXs
                    Case Else
                        _analysis.Schedule.NCols(_currentIndex) = 1
                End Select
            Next
            Call ColumnWriter.AssignColumns _
                 (_analysis.Schedule, _termNames, _chartSeries)

            ' A non-empty ErrStr from the column assignment is moved into the analysis error
            ' message and then cleared, so the schedule does not carry the error into a later run.
            If Len(_analysis.Schedule.ErrStr) > 0 Then
                _analysis.ErrorMessage = _analysis.Schedule.ErrStr
                _analysis.Schedule.ErrStr = ""
                Exit Sub
            End If

        End Sub

        'This subroutine generates a schedule for an observed data set
        '   when the variables are in a column format.
        Private Sub PopulateResidualRows()

            'Initialize the report schedule.  This subroutine determines
            '   the layout of the report coded variables and the schedule
            '   arrays.
            If _analysis.Schedule.NumSVC = 0 Then
                ' With no selected variables there is nothing to list or write, so the title block
                ' and the cell output are both skipped.
                Exit Sub
            End If

            ' _lineCount drives paging: whenever it is 0, a fresh title and header block is
            ' written before the next variable. _catIndex counts the variables printed so far.
            _lineCount = 0
            _catIndex = 0
            _document.FirstSectionTitle = 1
            For _currentIndex = 1 To _analysis.Schedule.NumSV

                With _analysis.Schedule.SV(_currentIndex)
                    If .Active <> 1 Then
                        GoTo NextVariable
                    End If

                    If _lineCount = 0 Then
                        '   Start a new line

                        ReportSettings.PageLayout.OutputWidth = 5 + _analysis.Schedule.NumSVC
                        _document.TitleRuler = _rulers(4)
                        ReportPrinter.WriteTitleBlock(_document)
                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, _document)

                        ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sections)

                        ReportPrinter.ApplyTabStops(_rulers(12), _document)

                        ReportPrinter.WriteCells(StringTable.GetString(895647), 0, _
                                                 StringTable.GetString(519933), 0, _
                                                 StringTable.GetString(329283), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, _
                                                 StringTable.GetString(340341), 0, _
                                                 StringTable.GetString(340341), 0, _document)
                        ' The title and the two header rows count as five lines toward PageLimit.
                        _lineCount = 5
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End If

                    ' _cellValues(3) is only set when the variable spans more than one column.
                    ' Otherwise it keeps its default from this ReDim, and the third cell is
                    ' written with that default.
                    ReDim _cellValues(3)
                    _cellValues(1) = .Name
                    _cellValues(2) = ReportSettings.Columns(.FCol)
                    If .LCol > .FCol Then
                        _cellValues(3) = ReportSettings.Columns(.LCol)
                    End If
                    ReportPrinter.WriteCells(_cellValues(1), 0, _
                                             _cellValues(2), 0, _
                                             _cellValues(3), 0, _document)
                    _lineCount = _lineCount + 1
                    _catIndex = _catIndex + 1
                    ' When the page is full and variables remain, the counter is reset so the next
                    ' active variable repeats the header. For example, with PageLimit 40 the reset
                    ' happens after 35 variables, because the count starts at 5. Without the
                    ' second condition, a full last page would leave _lineCount at 0 after the
                    ' loop.
                    If _lineCount >= ReportSettings.PageLayout.PageLimit And _
                        _catIndex < _analysis.Schedule.NumSVC Then
                        '    Start a new line
                        _lineCount = 0
                    End If
                End With
NextVariable:
            Next

            ' A closing line and a blank line end the variable list before the per-record values
            ' are written.
            ReportPrinter.WriteCells(StringTable.GetString(958593), 0, _
                                     _document)
            ReportPrinter.WriteBlankLine(_document)

            'These variables are sent on a line by line basis, not column
            For _labelIndex = 1 To _analysis.NumRows
                ' Every 50 records, pending events are processed so a long write does not block
                ' them until it finishes.
                If (_labelIndex Mod 50) = 0 Then
                    ProgressReporter.DoEvents()
                End If

                With _records(_labelIndex)
                    _rowIndex2 = .Row
                    ' Records with a non-positive Row have no sheet row and are skipped entirely.
                    If _rowIndex2 <= 0 Then
                        GoTo continue1
                    End If

                    For _currentIndex = 1 To _analysis.Schedule.NumSV

                        If _analysis.Schedule.SV(_currentIndex).Active <> 1 Then
                            GoTo NextColumn
                        End If

                        ' Each Case writes one record field at the variable's first column FCol.
                        ' Multi-column entries write element k at FCol + k − 1, so with FCol = 10
                        ' and NCols = 3 the values land in columns 10, 11 and 12.
                        Select Case _currentIndex
                            Case 1
                                For _catIndex = 1 To _analysis.Schedule.SV(_currentIndex).NCols
                                    CellWriter.WriteNumber(.Xd(_catIndex), _rowIndex2, _
                                                           _analysis.Schedule.SV(_currentIndex).FCol + _catIndex - 1)
                                Next

                            Case 2
                                CellWriter.WriteNumber(.Xb, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 3
                                CellWriter.WriteNumber(.ExpXB, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 4
                                CellWriter.WriteNumber(.ExpXBR, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 5
                                CellWriter.WriteNumber(.H0, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 6
                                ' -1.7E+308 is treated as a missing-value marker: if either input
                                ' carries it, the product is not computed and the marker is
                                ' written instead.
                                If (.H0 <> -1.7E+308) And (.ExpXB <> -1.7E+308) Then
                                    _sheetValue = .H0 * .ExpXB
                                Else
                                    _sheetValue = -1.7E+308
                                End If
                                CellWriter.WriteNumber(_sheetValue, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 7     'S0
                                CellWriter.WriteNumber(.S0, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 8
                                ' Same missing-value check as entry 6, but this entry writes Exp
                                ' of the negated product. For example, H0 = 0.5 and ExpXB = 2 give
                                ' Exp(−1) ≈ 0.368.
                                If ((.H0 <> -1.7E+308) And (.ExpXB <> -1.7E+308)) Then
                                    _sheetValue = -.H0 * .ExpXB
                                    ' Exponents of 690 or more are replaced by the marker, which
                                    ' keeps Math.Exp inside the Double range (Exp(690) is already
                                    ' about 1E+299).
                                    If _sheetValue < 690 Then
                                        _sheetValue = Math.Exp(_sheetValue)
                                    Else
                                        _sheetValue = -1.7E+308
                                    End If
                                Else
                                    _sheetValue = -1.7E+308
                                End If
                                CellWriter.WriteNumber(_sheetValue, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 9
                                CellWriter.WriteNumber(.ResidC, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 10
                                CellWriter.WriteNumber(.ResidM, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 11
                                CellWriter.WriteNumber(.ResidM0, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 12
                                CellWriter.WriteNumber(.ResidD, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                            Case 13
                                ' Entries 13 and 14 are written only for records with Censor = 1.
                                ' For other records those cells are left untouched.
                                If .Censor = 1 Then
                                    For _catIndex = 1 To _analysis.Schedule.SV(_currentIndex).NCols
                                        CellWriter.WriteNumber(.ResidS(_catIndex), _rowIndex2, _
                                                               _analysis.Schedule.SV(_currentIndex).FCol + _catIndex - 1)
                                    Next
                                End If
                            Case 14         'SchoenRes
                                If .Censor = 1 Then
                                    For _catIndex = 1 To _analysis.Schedule.SV(_currentIndex).NCols
                                        CellWriter.WriteNumber(.ResidSS(_catIndex), _rowIndex2, _
                                                               _analysis.Schedule.SV(_currentIndex).FCol + _catIndex - 1)
                                    Next
                                End If
                            Case 15
                                CellWriter.WriteNumber(.Alpha, _rowIndex2, _
                                                       _analysis.Schedule.SV(_currentIndex).FCol)
                        End Select
' Entry 16 has no Case here, so its columns receive no values from this loop.
NextColumn:
                    Next _currentIndex
                End With
continue1:
            Next _labelIndex

        End Sub

    End Class
End Namespace
