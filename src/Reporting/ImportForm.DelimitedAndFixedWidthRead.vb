' Reads a text data file for an import form in two ways: LoadPreview splits each observation on a
' delimiter, and ParseFixedWidthFile turns a fixed-column layout spec into per-line start and
' width tables and reads the variable names from the file. Both take their settings from
' SourceFile, read through the shared _reader, and report failure by setting HasError after
' showing a message. The fixed-width tables (ValuesPerLine, FieldStarts, FieldLengths), Rows and
' _varCount are form state left for other code to use. LoadPreview keeps _varCount in step with
' the widest row it meets, so column counts can grow while reading.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits Form

    ''' <summary>
    ''' With setup False every observation is written into the active document's grid and _rowCount
    ''' is set; with setup True at most DefaultPreviewRows observations go into _cellValues and
    ''' LoadedRows is set. Arrays here are used from index 1.
    ''' </summary>
    Private Sub LoadPreview(ByVal setup As Boolean)
        'This procedure reads the data of a delimited file, either all of it
        'into the data window or the first rows into the preview array.
        Dim line As String, t As Boolean, total As Integer
        Dim field() As String, k As Integer, n As Integer, idx As Integer
        Dim varr() As String, klc As Integer, c As Integer, ibit As Integer, j As Integer
        Dim notBlank As Boolean, atEnd As Boolean

        Try
            If Not setup Then
                ' The grid's layout is resumed and pending messages are processed, then layout is
                ' suspended again before the row-by-row cell writes below.
                AppContext.ActiveDocument.GetDataWindow().GetGrid().ResumeLayout()
                ProgressReporter.DoEvents()
                AppContext.ActiveDocument.GetDataWindow().GetGrid().SuspendLayout()
                _reader.OpenFile(FileHelper.FileMode.Input, _filePath, False)
                AppContext.ActiveDocument.GetDataWindow().EnsureColumnCount(_varCount, 256)
                ' Skips VarNamesRow whole observations, each LinesPerObs lines, so reading starts
                ' at the first data observation; with VarNamesRow 0 nothing is skipped.
                For klc = 1 To SourceFile.VarNamesRow
                    For j = 1 To SourceFile.LinesPerObs
                        _reader.LineInput(line)
                    Next
                Next
                total = 0
                ReDim varr(1)
                Do
                    total = total + 1
                    AppContext.ActiveDocument.GetDataWindow().EnsureRows(total, 1000)
                    If (total Mod 20 = 0) Then
                        'it is possible that an alpha variable in the worksheet
                        'contains a return or eol. This will only cause a miniscule
                        'error in our count of the number of obs. Display every
                        '20th line.
                        ShowStatus(_progressText & StringTable.GetString(480786) & CStr(total))
                    End If
                    n = 0
                    ' field is resized for each observation, so values from the previous row never
                    ' carry over.
                    ReDim field(_varCount)
                    For klc = 1 To SourceFile.LinesPerObs
                        'Skip blank lines until the first data line is found
                        If (Not t) Then
                            Do
                                _reader.LineInput(line)
                                notBlank = (line <> "")
                                atEnd = _reader.EndOfFile()
                            Loop Until (notBlank Or atEnd)
                            If (line <> "") Then
                                t = True
                            End If
                        Else
                            _reader.LineInput(line)
                        End If
                        ' The split is done by SepLines with the chosen delimiter, or by SepLinesT
                        ' when the delimiter equals the string-table entry 50054.
                        If (SourceFile.Delimiter <> StringTable.GetString(50054)) Then
                            k = StringSplitter.SepLines(line, SourceFile.Delimiter, varr)
                        Else
                            k = StringSplitter.SepLinesT(line, varr)
                        End If
                        For c = 1 To k
                            n = n + 1
                            ' A row wider than any seen so far grows _varCount by one per extra
                            ' value, e.g. _varCount 3 and a row of 5 values gives 4 and then 5, so
                            ' later rows keep the wider count.
                            If (n > _varCount) Then
                                _varCount = _varCount + 1
                                ReDim Preserve field(n)
                            End If
                            ValueFormatter.TrimText(varr(c), StringTable.GetString(428182))
                            field(n) = Trim(varr(c))
                        Next
                        ' At end of file the observation is stored with whatever values were read,
                        ' even if fewer than LinesPerObs lines remained.
                        If (_reader.EndOfFile()) Then
                            Exit For
                        End If
                    Next klc
                    For ibit = 1 To _varCount
                        ' Only file columns listed in SourceFile.ImportVar are written; the grid
                        ' column is that entry's position in ImportVar, not the file column
                        ' number.
                        If SourceFile.ImportVar.Contains(ibit) Then
                            idx = Array.IndexOf(SourceFile.ImportVar, ibit)
                            CellWriter.WriteText(field(ibit), total, idx)
                        End If
                    Next ibit
                Loop Until _reader.EndOfFile()

                _rowCount = total

            Else
                'Now read the data
                _reader.OpenFile(FileHelper.FileMode.Input, _filePath, False)
                ReDim _cellValues(DefaultPreviewRows, _varCount)
                For klc = 1 To SourceFile.VarNamesRow
                    For j = 1 To SourceFile.LinesPerObs
                        _reader.LineInput(line)
                    Next
                Next
                total = 0
                ReDim varr(1)
                'Read the data one observation at a time
                Do
                    total = total + 1
                    n = 0
                    ReDim field(_varCount)
                    For klc = 1 To SourceFile.LinesPerObs
                        'Skip blank lines until the first data line is found
                        If (Not t) Then
                            Do
                                _reader.LineInput(line)
                                notBlank = (line <> "")
                                atEnd = _reader.EndOfFile()
                            Loop Until (notBlank Or atEnd)
                            If (line <> "") Then
                                t = True
                            End If
                        Else
                            _reader.LineInput(line)
                        End If
                        If (SourceFile.Delimiter <> StringTable.GetString(50054)) Then
                            k = StringSplitter.SepLines(line, SourceFile.Delimiter, varr)
                        Else
                            k = StringSplitter.SepLinesT(line, varr)
                        End If
                        For c = 1 To k
                            n = n + 1
                            If (n > _varCount) Then
                                _varCount = _varCount + 1
                                ReDim Preserve field(n)
                                ' ReDim Preserve can only change the last dimension, so the
                                ' preview array widens by columns while its row count stays
                                ' DefaultPreviewRows.
                                ReDim Preserve _cellValues(DefaultPreviewRows, _varCount)
                            End If
                            ValueFormatter.TrimText(varr(c), StringTable.GetString(428182))
                            field(n) = Trim(varr(c))
                        Next
                        If (_reader.EndOfFile()) Then
                            Exit For
                        End If
                    Next klc
                    For ibit = 1 To _varCount
                        'put [total] rows x number of cols in a big array
                        _cellValues(total, ibit) = field(ibit)
                    Next
                Loop Until (_reader.EndOfFile() Or total = DefaultPreviewRows)
                LoadedRows = total
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox(ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number, "") & ErrorToString(Err.Number), MsgBoxStyle.OkOnly)
            HasError = True
        End Try
        ' The file is closed after the Try block, so it runs on both the success and the error
        ' paths.
        _reader.CloseFile()
    End Sub


    ''' <summary>
    ''' Builds the column layout from SourceFile.FixedTextFileFormat, sets _varCount, then fills
    ''' Rows with names read from the file or generated. Exit Sub inside the Try still runs the
    ''' Finally, so the file is always closed.
    ''' </summary>
    Private Sub ParseFixedWidthFile()
        'This procedure reads the fixed column format of the file
        'and the variable names from the file
        Dim fieldToken As Integer
        Dim m As Integer, fieldNum As Integer, spec As String
        Dim r As Integer, col As Integer, maxFields As Integer, specLines As Integer
        Dim FieldLines As Integer, fieldCount As Integer, position As Integer
        Dim InsertAt As Integer, OutputPlace As Integer
        Dim trecord() As String, fields() As String
        Dim j As Integer, i As Integer, k As Integer, b As Integer

        Try
            _reader.OpenFile(FileHelper.FileMode.Input, _filePath, False)

            spec = UCase(SourceFile.FixedTextFileFormat)
            _encodingName = spec
            ValueFormatter.TrimText(spec, StringTable.GetString(50054))
            ReDim trecord(1)
            ' Each piece of the uppercased spec describes one physical line of an observation, so
            ' the piece count must equal LinesPerObs.
            FieldLines = StringSplitter.SepLines(spec, StringTable.GetString(233980), trecord)
            If (FieldLines = 0 Or Len(spec) = 0) Then
                HasError = True
                Cursor.Current = Cursors.Default
                MsgBox(StringTable.GetString(480821), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            specLines = FieldLines
            If (SourceFile.LinesPerObs <> specLines) Then
                Cursor.Current = Cursors.Default
                MsgBox(ReportSettings.MessageTexts(473) & StringTable.GetString(327846) & ReportSettings.MessageTexts(474), MsgBoxStyle.OkOnly)
                HasError = True
                Exit Sub
            End If
            maxFields = 1
            ReDim ValuesPerLine(SourceFile.LinesPerObs)
            ReDim FieldStarts(SourceFile.LinesPerObs, maxFields)
            ReDim FieldLengths(SourceFile.LinesPerObs, maxFields)
            ReDim fields(1)
            _varCount = 0 'column counter, total # of columns in file
            For j = 1 To SourceFile.LinesPerObs
                ' Each line's spec is split into field expressions; col counts fields and position
                ' tracks the current character column, both restarting at 1 for every line.
                fieldCount = StringSplitter.SepLines(trecord(j), StringTable.GetString(37148), fields)
                col = 0
                position = 1
                For i = 1 To fieldCount
                    spec = fields(i)
                    InsertAt = 0
                    OutputPlace = 0
                    ' m becomes the index (1 to 3) of the first marker character from string
                    ' 480904 that appears in the expression; if none appears, the loop ends with m
                    ' at 4 and the expression falls to Case Else.
                    For m = 1 To 3
                        If (InStr(spec, Mid(StringTable.GetString(480904), m, 1)) > 0) Then
                            SpecParser.ParseBoundedPair(spec, Mid(StringTable.GetString(480904), m, 1), 1, 999, InsertAt, OutputPlace, fieldToken)
                            Exit For
                        End If
                    Next
                    'Need to determine, is it a text field, a filler field, or both
                    If ((InsertAt + OutputPlace) = 0) Then
                        m = 0
                    End If
                    Select Case m
                        Case 1
                            ' Case 1 defines InsertAt consecutive fields of width OutputPlace,
                            ' e.g. position 1, InsertAt 3, width 5 gives starts 1, 6 and 11 and
                            ' leaves position at 16.
                            ValuesPerLine(j) = ValuesPerLine(j) + InsertAt
                            If (ValuesPerLine(j) > maxFields) Then
                                'Find max # of fields
                                maxFields = ValuesPerLine(j)
                                ' The start and length tables widen only in their last dimension,
                                ' to the most fields found on any one line.
                                ReDim Preserve FieldStarts(SourceFile.LinesPerObs, maxFields)
                                ReDim Preserve FieldLengths(SourceFile.LinesPerObs, maxFields)
                            End If
                            For r = 1 To InsertAt
                                'InsertAt is # of fields in this expression
                                'OutputPlace is width of each field
                                col = col + 1
                                'starting location of the field
                                FieldStarts(j, col) = position
                                'field width of field
                                FieldLengths(j, col) = OutputPlace
                                position = position + OutputPlace
                                _varCount = _varCount + 1
                            Next r
                        ' Case 2 jumps to the absolute column OutputPlace.
                        Case 2
                            position = OutputPlace
                        ' Case 3 skips InsertAt times OutputPlace characters, e.g. position 16
                        ' with 2 and 4 moves to 24.
                        Case 3
                            position = position + InsertAt * OutputPlace
                        Case Else
                            Cursor.Current = Cursors.Default
                            MsgBox(ReportSettings.MessageTexts(472), MsgBoxStyle.OkOnly)
                            HasError = True
                            Exit Sub
                    End Select
                Next
            Next
            'No point in wasting the time to finish if an error has occurred
            If (_varCount < 1) Then HasError = True
            ' Stops before touching names when no field was defined or an earlier step failed.
            If (HasError) Then Exit Sub

            'Now read the next lines of ignored text so that the file
            'is ready to be read at the top of the variable name field
            If (SourceFile.VarNamesRow > 1) Then
                ' Skips VarNamesRow minus one observations, so the next line read is the first
                ' line of the names row.
                For k = 1 To SourceFile.VarNamesRow - 1
                    For b = 1 To SourceFile.LinesPerObs
                        _reader.LineInput(spec)
                    Next
                Next
            End If

            'At this point, all the positions of the various fields should have been
            'isolated.  Now we can isolate the field names.
            ReDim Rows(_varCount)

            ' With no names row, each variable gets the string-table prefix 2586 followed by its
            ' number, e.g. the third becomes that prefix plus 3.
            If (SourceFile.VarNamesRow = 0) Then
                For i = 1 To _varCount
                    Rows(i).Name = StringTable.GetString(2586) & CStr(i)
                Next i
            Else
                fieldNum = 0
                For j = 1 To SourceFile.LinesPerObs 'number of lines per observation
                    _reader.LineInput(spec)
                    ' Names are cut from the header lines using the same start and width as the
                    ' data, and fieldNum runs across all lines so the names follow column order.
                    For r = 1 To ValuesPerLine(j) 'number of fields on a line
                        fieldNum = fieldNum + 1
                        Rows(fieldNum).Name = Trim(Mid(spec, FieldStarts(j, r), FieldLengths(j, r)))
                    Next
                Next
            End If

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox(ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number, "") & StringTable.GetString(50054) & ErrorToString(Err.Number), MsgBoxStyle.OkOnly)
            HasError = True
        Finally
            _reader.CloseFile()
        End Try

    End Sub


End Class
End Namespace
