' Lays out and fills a survival-analysis block of a spreadsheet report. InitializeLayout fixes how
' many stored variables there are and how many columns each needs, then hands the store to
' ColumnWriter.LoadColumnLocations to set their column positions. BuildSurvivalSection reads those
' SV entries: it prints a paged index of the active variables with the sheet columns they occupy,
' then walks the records and writes each active variable's value into the record's row. Both
' methods share the _currentX loop field and the store, and a value of -1.7E+308 stands for a
' missing number throughout.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23

    ' Define pointers to variables and set variable information
    Private Sub InitializeLayout()

        ' Everything in this block writes the store's own settings, which LoadColumnLocations
        ' below then reads.
        With _analysis.Store
            ' Define pointers
            .NumSV = 16
            .IDstr = StringTable.GetString(958463)
            .RtOffset = 41
            ' Reserve 50 extra columns for storing data
            .FirstCol = 50
            .DesCol = 51

            ' Define Column Information
            ReDim .NCols(.NumSV)
            ' The vector variables need NumXs columns, one per x; for example, with NumXs = 4,
            ' SV(1) spans four adjacent columns and a scalar such as SV(2) spans one.
            For _currentX = 1 To .NumSV
                ' All vectors used on this procedure will be stored 
                '  in a row. Thus, the number of columns in the 
                '  spreadsheet are non-zero only for those variables that
                '  are vectors of x's of the data matrix, namely:
                '    SV(1) - Xd, SV(1).NStoreCol = .NumXs
                '    SV(13) - ResidS, SV(13).NStoreCol = .NumXs
                '    SV(14) - ResidSS, SV(14).NStoreCol = .NumXs  
                Select Case _currentX
                    ' Case 16 also gets NumXs columns, although the comment above lists only 1, 13
                    ' and 14.
                    Case 1, 13, 14, 16
                        .NCols(_currentX) = _analysis.Data.NumXs
                    Case Else
                        .NCols(_currentX) = 1
                End Select
            Next _currentX
            ' Load the SV array elements with the column locations
            Call ColumnWriter.LoadColumnLocations(_analysis.Store, _notes, _rulerList)
            ' A failure is reported by copying the message to the analysis and clearing it on the
            ' store, so a later call does not see a stale error; the method then stops without
            ' further setup.
            If Len(.ErrStr) > 0 Then
                _analysis.ErrorText = .ErrStr
                .ErrStr = ""
                Exit Sub
            End If
        End With

    End Sub

    ' This subroutine stores the analysis data
    '   in the next blank row of the spreadsheet.
    Private Sub BuildSurvivalSection()

        ' NumSVC is the count the paging below compares against, so with zero there is nothing to
        ' list and no header is printed.
        If _analysis.Store.NumSVC = 0 Then Exit Sub
        _linesOnPage = 0
        _colIndex = 0
        ' _colIndex counts index rows written in the first loop and is reused as a column counter
        ' in the second loop.
        _header.FirstSectionTitle = 1
        For _currentX = 1 To _analysis.Store.NumSV
            ' Check stopping condition...
            With _analysis.Store
                With .SV(_currentX)
                    If .Active = 1 Then

                        ' Check stopping condition
                        If _linesOnPage = 0 Then
                            ' _linesOnPage = 0 means a fresh page, so the full header is printed
                            ' before the next row; with NumSVC = 3, the output width becomes 10.
                            ReportSettings.PageLayout.OutputWidth = 7 + _analysis.Store.NumSVC
                            _header.TitleRuler = _rulers(4)
                            Call ReportPrinter.WriteTitleBlock(_header)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            Call ReportPrinter.ApplyFormatting(_header, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(582578), 0, _header)
                            Call ReportPrinter.WriteBlankLine(_header)
                            Call ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sections)
                            Call ReportPrinter.ApplyTabStops(_rulers(12), _header)
                            Call ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, _header)
                            Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, _header)
                            ' The header just written is counted as five lines, so the page-limit
                            ' test below includes it.
                            _linesOnPage = 5
                            Call ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If

                        ' Store data here
                        ReDim _rowValues(3)
                        ' The ReDim above clears all three cells each time, so a one-column
                        ' variable leaves the third cell empty and does not repeat the previous
                        ' variable's last column.
                        _rowValues(1) = .Name
                        _rowValues(2) = ReportSettings.Columns(.FCol)
                        ' The last column is shown only for multi-column variables; when LCol
                        ' equals FCol, the one letter in cell two is enough.
                        If .LCol > .FCol Then
                            _rowValues(3) = ReportSettings.Columns(.LCol)
                        End If
                        Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _header)
                        _linesOnPage = _linesOnPage + 1
                        ' A full page forces a new header only while rows remain; for example,
                        ' with PageLimit 60, the header's 5 lines plus 55 rows trigger it, unless
                        ' that row was the last one.
                        _colIndex = _colIndex + 1

                        ' Check end points
                        If _linesOnPage >= ReportSettings.PageLayout.PageLimit _
                                And _colIndex < _analysis.Store.NumSVC Then _linesOnPage = 0
                    End If
                End With
            End With
        Next _currentX
        ' The closing line and section breaks end the index before the data cells are written.
        Call ReportPrinter.WriteCells(StringTable.GetString(958593), 0, _header)
        Call ReportPrinter.WriteSectionBreaks(_header)

        ' Fill in the values
        For _lineWidth = 1 To _analysis.RecordCount
            ' Keep screen active
            If _lineWidth Mod 50 = 0 Then Call ProgressReporter.DoEvents()
            ' _lineWidth serves here only as the record index; calling DoEvents every 50 records
            ' keeps the UI responsive during long runs.
            With _records(_lineWidth)
                _rowIndex2 = .Row
                ' Records with no positive row have no place on the sheet and are skipped
                ' entirely.
                If _rowIndex2 > 0 Then

                    ' Store X's 
                    For _currentX = 1 To _analysis.Store.NumSV
                        If _analysis.Store.SV(_currentX).Active = 1 Then
                            Select Case _currentX
                                Case 1
                                    ' Vector variables write element k to column FCol + k - 1, so
                                    ' with FCol = 20 and three columns they fill 20, 21 and 22.
                                    For _colIndex = 1 To _analysis.Store.SV(_currentX).NCols
                                        Call CellWriter.WriteNumber(.Xd(_colIndex), _rowIndex2, _analysis.Store.SV(_currentX).FCol + _colIndex - 1)
                                    Next _colIndex
                                Case 2 ' Xb
                                    Call CellWriter.WriteNumber(.Xb, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 3 ' ExpXb
                                    Call CellWriter.WriteNumber(.ExpXB, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 4 ' ExpXbR
                                    Call CellWriter.WriteNumber(.ExpXBR, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 5 ' H0
                                    Call CellWriter.WriteNumber(.H0, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 6 ' H0*expxb
                                    ' The product is written only when both factors are present;
                                    ' otherwise the missing marker passes through instead of a
                                    ' meaningless product of sentinels.
                                    If .H0 <> -1.7E+308 And .ExpXB <> -1.7E+308 Then
                                        _sheetValue = .H0 * .ExpXB
                                    Else
                                        _sheetValue = -1.7E+308
                                    End If
                                    Call CellWriter.WriteNumber(_sheetValue, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 7 ' S0
                                    Call CellWriter.WriteNumber(.S0, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 8 ' S0^expxb
                                    ' S0^expxb is computed as exp(-H0·ExpXB); for example, H0 =
                                    ' 0.5 and ExpXB = 2 give exp(-1) ≈ 0.368.
                                    If .H0 <> -1.7E+308 And .ExpXB <> -1.7E+308 Then
                                        _sheetValue = -.H0 * .ExpXB
                                        ' Exponents of 690 or more are treated as missing because
                                        ' Math.Exp nears the Double limit (about exp(709.78)) and
                                        ' would overflow to infinity.
                                        If _sheetValue < 690 Then
                                            _sheetValue = Math.Exp(_sheetValue)
                                        Else
                                            _sheetValue = -1.7E+308
                                        End If
                                    Else
                                        _sheetValue = -1.7E+308
                                    End If
                                    Call CellWriter.WriteNumber(_sheetValue, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 9 ' ResidC
                                    Call CellWriter.WriteNumber(.ResidC, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 10 ' ResidM
                                    Call CellWriter.WriteNumber(.ResidM, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 11 ' ResidM0
                                    Call CellWriter.WriteNumber(.ResidM0, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 12 ' ResidD
                                    Call CellWriter.WriteNumber(.ResidD, _rowIndex2, _analysis.Store.SV(_currentX).FCol)
                                Case 13 ' ResidS
                                    ' The S residual columns are filled only for records with
                                    ' Censor = 1; all other rows leave those cells blank.
                                    If .Censor = 1 Then
                                        For _colIndex = 1 To _analysis.Store.SV(_currentX).NCols
                                            Call CellWriter.WriteNumber(.ResidS(_colIndex), _rowIndex2, _analysis.Store.SV(_currentX).FCol + _colIndex - 1)
                                        Next _colIndex
                                    End If
                                Case 14 ' ResidSS
                                    If .Censor = 1 Then
                                        For _colIndex = 1 To _analysis.Store.SV(_currentX).NCols
                                            Call CellWriter.WriteNumber(.ResidSS(_colIndex), _rowIndex2, _analysis.Store.SV(_currentX).FCol + _colIndex - 1)
                                        Next _colIndex
                                    End If
                                Case 15 ' Alpha
                                    ' The Alpha branch is the last one; any other active variable
                                    ' number writes nothing for the row.
                                    Call CellWriter.WriteNumber(.Alpha, _rowIndex2, _analysis.Store.SV(_currentX).FCol)

                            End Select
                        End If
                    Next _currentX
                End If
            End With
        Next _lineWidth

    End Sub

End Class
End Namespace
