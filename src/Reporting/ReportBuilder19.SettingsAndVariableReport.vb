' Prepares the stored-variable settings and then writes them out. LoadProjectSettings fixes
' sixteen store slots and their column counts, then hands them to ColumnWriter.SetupStoreColumns.
' BuildVariableReport prints a paged table of the active slots with their column letters, then
' writes each record's values into the worksheet cells those slots occupy. Both methods share the
' class fields _rowIndex2, _catVarIndex and _alphaLevel as loop counters and scratch values, so
' each loop overwrites what the other left there.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

    Private Sub LoadProjectSettings()
        With _analysisData.StoreVars
            .NumSV = 16
            .IDstr = StringTable.GetString(958463)
            .RtOffset = 41
            .FirstCol = 50
            .DesCol = 51
            ' ReDim gives NCols indices 0 to NumSV; only 1 to 16 are filled below, and index 0
            ' stays unused.
            ReDim .NCols(.NumSV)
            For _rowIndex2 = 1 To .NumSV
                Select Case _rowIndex2
                    ' Slots 1, 13, 14 and 16 span one column per X variable, so NumXs = 4 gives
                    ' four columns; every other slot takes a single column.
                    Case 1, 13, 14, 16
                        .NCols(_rowIndex2) = _analysisData.DataSet.NumXs
                    Case Else
                        .NCols(_rowIndex2) = 1
                End Select
            Next

            ColumnWriter.SetupStoreColumns(_analysisData.StoreVars, _categoryNames, _chartItems)

            ' The setup reports problems through ErrStr rather than by throwing; the text is moved
            ' to ErrorMessage and cleared so the next call does not see a stale error.
            If Len(.ErrStr) > 0 Then
                _analysisData.ErrorMessage = .ErrStr
                .ErrStr = ""
            End If
        End With
    End Sub

    Private Sub BuildVariableReport()
        ' When NumSVC is zero, neither the table nor any cell values are written.
        If _analysisData.StoreVars.NumSVC = 0 Then Exit Sub

        ' A _linesOnPage of 0 means a header must be printed before the next row; _catVarIndex
        ' here counts printed rows and is later reused as a column offset in the record loop.
        _linesOnPage = 0
        _catVarIndex = 0
        _document.FirstSectionTitle = 1
        For _rowIndex2 = 1 To _analysisData.StoreVars.NumSV
            With _analysisData.StoreVars.SV(_rowIndex2)
                If .Active = 1 Then
                    If _linesOnPage = 0 Then
                        ' The output width grows by one per NumSVC, e.g. NumSVC = 3 gives 10.
                        ReportSettings.PageLayout.OutputWidth = 7 + _analysisData.StoreVars.NumSVC
                        _document.TitleRuler = _rulers(4)
                        ReportPrinter.WriteTitleBlock(_document)
                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(582578), 0, _document)
                        ReportPrinter.WriteBlankLine(_document)
                        ReportPrinter.AddSectionEntry(16, 16, _activeSections, _sections)
                        ReportPrinter.ApplyTabStops(_rulers(12), _document)
                        ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _document)
                        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _document)
                        ' The header counts as five lines toward PageLimit.
                        _linesOnPage = 5
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End If
                    ' ReDim clears all three cells, so a slot whose LCol is not past FCol prints
                    ' an empty third cell instead of the previous row's last column.
                    ReDim _rowValues(3)
                    _rowValues(1) = .Name
                    _rowValues(2) = ReportSettings.Columns(.FCol)
                    If .LCol > .FCol Then
                        _rowValues(3) = ReportSettings.Columns(.LCol)
                    End If
                    ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _document)
                    _linesOnPage += 1
                    _catVarIndex += 1
                    ' A new header is triggered only if more rows remain. With PageLimit 20 and 30
                    ' rows, the count reaches 20 after the 15th row (5 + 15), so the 16th row
                    ' starts a new header; if the 15th row were the last, no empty header would
                    ' follow.
                    If _linesOnPage >= ReportSettings.PageLayout.PageLimit And _catVarIndex < _analysisData.StoreVars.NumSVC Then
                        _linesOnPage = 0
                    End If
                End If
            End With
        Next

        ' A final cell and section breaks end the printed part before the worksheet values are
        ' written.
        ReportPrinter.WriteCells(StringTable.GetString(958593), 0, _document)
        ReportPrinter.WriteSectionBreaks(_document)

        ' _recordIndex is the record index into _regData, running from 1 to RecordCount.
        For _recordIndex = 1 To _analysisData.RecordCount
            ' Yields to the UI every 50 records, e.g. at records 50, 100, 150.
            If _recordIndex Mod 50 = 0 Then ProgressReporter.DoEvents() 'progress bar
            With _regData(_recordIndex)
                _currentRow = .Row
                ' Records with a Row of zero or less have no worksheet row and are skipped.
                If _currentRow > 0 Then
                    For _rowIndex2 = 1 To _analysisData.StoreVars.NumSV
                        If _analysisData.StoreVars.SV(_rowIndex2).Active = 1 Then
                            Select Case _rowIndex2
                                Case 1
                                    ' Element k goes to column FCol + k - 1, so with FCol 12 and
                                    ' NCols 3 the values land in columns 12, 13 and 14.
                                    For _catVarIndex = 1 To _analysisData.StoreVars.SV(_rowIndex2).NCols
                                        CellWriter.WriteNumber(.Xd(_catVarIndex), _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol + _catVarIndex - 1) 'matrix variables
                                    Next
                                Case 2 'Xb
                                    CellWriter.WriteNumber(.Xb, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 3 'ExpXB
                                    CellWriter.WriteNumber(.ExpXB, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 4 'ExpXBR
                                    CellWriter.WriteNumber(.ExpXBR, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 5 'H0
                                    CellWriter.WriteNumber(.H0, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 6 'H0expXB
                                    ' A value of -1.7E+308 marks missing data. The product is
                                    ' computed only when both factors are present; otherwise the
                                    ' missing marker is written.
                                    If .H0 <> -1.7E+308 And .ExpXB <> -1.7E+308 Then
                                        _alphaLevel = .H0 * .ExpXB
                                    Else
                                        _alphaLevel = -1.7E+308
                                    End If
                                    CellWriter.WriteNumber(_alphaLevel, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 7 'S0
                                    CellWriter.WriteNumber(.S0, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 8 'S0^expXB
                                    If .H0 <> -1.7E+308 And .ExpXB <> -1.7E+308 Then
                                        ' Computes exp(-H0 * ExpXB); e.g. H0 = 0.5 and ExpXB = 2
                                        ' give exp(-1) ≈ 0.368.
                                        _alphaLevel = -.H0 * .ExpXB
                                        ' Exponents of 690 or more are written as the missing
                                        ' marker, which keeps the result well inside the Double
                                        ' range (exp near 709.8 already overflows).
                                        If _alphaLevel < 690 Then 'Exp(690)
                                            _alphaLevel = Math.Exp(_alphaLevel)
                                        Else
                                            _alphaLevel = -1.7E+308
                                        End If
                                    Else
                                        _alphaLevel = -1.7E+308
                                    End If
                                    CellWriter.WriteNumber(_alphaLevel, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 9 'Residuals(C)
                                    CellWriter.WriteNumber(.ResidC, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 10 'Residuals(M)
                                    CellWriter.WriteNumber(.ResidM, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 11 'Residuals(M0)
                                    CellWriter.WriteNumber(.ResidM0, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 12 'Residuals(D)
                                    CellWriter.WriteNumber(.ResidD, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                                Case 13 'Residuals(S)
                                    ' Slots 13 and 14 write their per-X values only for records
                                    ' with Censor = 1; for other records those cells are not
                                    ' written.
                                    If .Censor = 1 Then
                                        For _catVarIndex = 1 To _analysisData.StoreVars.SV(_rowIndex2).NCols
                                            CellWriter.WriteNumber(.ResidS(_catVarIndex), _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol + _catVarIndex - 1) 'matrix variables
                                        Next
                                    End If
                                Case 14 'Residuals(SS)
                                    If .Censor = 1 Then
                                        For _catVarIndex = 1 To _analysisData.StoreVars.SV(_rowIndex2).NCols
                                            CellWriter.WriteNumber(.ResidSS(_catVarIndex), _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol + _catVarIndex - 1) 'matrix variables
                                        Next
                                    End If
                                Case 15 'Proportion Hazard Alpha
                                    CellWriter.WriteNumber(.Alpha, _currentRow, _analysisData.StoreVars.SV(_rowIndex2).FCol)
                            End Select
                        End If
                    Next
                End If
            End With
        Next

    End Sub

End Class
End Namespace
