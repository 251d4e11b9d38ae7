' Fills the import form's encoding/format combo box from string table entries, and scans a source
' file to size and name the variable rows before import. LoadFileData reads the file through
' _reader in groups of SourceFile.LinesPerObs lines. It tracks the widest field count at each line
' position and in each group. It then resizes Rows and names each entry from the first group's
' fields or with a generated name. Failures are reported through HasError and a message box, and
' no exception leaves the method.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
    Inherits System.Windows.Forms.Form

#Region "Class Variables"

#End Region

#Region "External Access Variables"

#End Region

#Region "Temporary Access Constants"
#End Region


    ''' <summary>
    ''' Entries go in at fixed positions, so ReportSettings.DefaultFormatIndex is a zero-based
    ''' position in this list; a value below -1 or past the last entry makes the SelectedIndex
    ''' assignment throw.
    ''' </summary>
    Private Sub FillFormatList()
        'Add to proper combo box
        Dim sListValues() As String = {StringTable.GetString(477881), StringTable.GetString(477942), _
            StringTable.GetString(477983), StringTable.GetString(478026), StringTable.GetString(478061), _
            StringTable.GetString(478098), StringTable.GetString(478143), StringTable.GetString(478184), _
            StringTable.GetString(478221), StringTable.GetString(478254), StringTable.GetString(478295), _
            StringTable.GetString(478344), StringTable.GetString(478385), StringTable.GetString(478446), _
            StringTable.GetString(478489), StringTable.GetString(478542), StringTable.GetString(478601), _
            StringTable.GetString(478650), StringTable.GetString(478713), StringTable.GetString(478758), _
            StringTable.GetString(478795), StringTable.GetString(478838), StringTable.GetString(478873), _
            StringTable.GetString(478918), StringTable.GetString(478965), StringTable.GetString(479016), _
            StringTable.GetString(479069), StringTable.GetString(479114), StringTable.GetString(479169), _
            StringTable.GetString(479218), StringTable.GetString(479275), StringTable.GetString(479322), _
            StringTable.GetString(479387), StringTable.GetString(479440), StringTable.GetString(479505), _
            StringTable.GetString(479562), StringTable.GetString(479597), StringTable.GetString(479642), _
            StringTable.GetString(479683), StringTable.GetString(479714), StringTable.GetString(479739), _
            StringTable.GetString(479768), StringTable.GetString(479809), StringTable.GetString(479850), _
            StringTable.GetString(479905), StringTable.GetString(479934), StringTable.GetString(479971), _
            StringTable.GetString(480006), StringTable.GetString(480047), StringTable.GetString(480088), _
            StringTable.GetString(480133), StringTable.GetString(480168), StringTable.GetString(480207), _
            StringTable.GetString(480258), StringTable.GetString(480301), StringTable.GetString(480334), _
            StringTable.GetString(480371), StringTable.GetString(480410), StringTable.GetString(480453), _
            StringTable.GetString(480486), StringTable.GetString(480523), StringTable.GetString(480554), _
            StringTable.GetString(480615), StringTable.GetString(480670), StringTable.GetString(480731)}
        Combo_Encoding.Items.AddRange(sListValues)
        Combo_Encoding.SelectedIndex = ReportSettings.DefaultFormatIndex
    End Sub
    Private Sub LoadFileData()
        Dim i As String
        Dim sTemp() As String
        Dim nTemp As Integer
        Dim j As Integer, k As Integer
        Dim n As Integer
        Dim Count As Double
        Dim bIgnoreHeader As Boolean
        Dim bHeaderRead As Boolean
        Dim nNamesPerLine() As Integer
        Dim sNames() As String

        ' Both arrays are used from index 1 to LinesPerObs, and slot 0 is unused; sTemp keeps the
        ' raw lines of the first observation read, and nNamesPerLine keeps the largest field count
        ' seen at each line position.
        ReDim sTemp(SourceFile.LinesPerObs)
        ReDim nNamesPerLine(SourceFile.LinesPerObs)

        bHeaderRead = False
        bIgnoreHeader = False

        Try
            Call _reader.OpenFile(FileHelper.FileMode.Input, _filePath, False)

            Count = 0
            ReDim Rows(1)
            ' The names row is reached by discarding whole observations, e.g. VarNamesRow 3 with
            ' LinesPerObs 2 skips 4 lines; a VarNamesRow of 0 or 1 skips nothing.
            If SourceFile.VarNamesRow > 1 Then
                For j = 1 To SourceFile.VarNamesRow - 1   'Skip all header lines that don't have numbered variables names
                    For k = 1 To SourceFile.LinesPerObs
                        Call _reader.GetLine(i)    'Skip this line
                    Next
                Next
            End If
            ReDim sNames(1)
            Do
                Count = 0
                For j = 1 To SourceFile.LinesPerObs
                    If Not _reader.EOF() Then
                        ' bIgnoreHeader only turns True at the first non-empty line, so blank
                        ' lines are skipped only before it; later blank lines are read and parsed
                        ' as they are.
                        If Not bIgnoreHeader Then
                            Do
                                Call _reader.GetLine(i)
                            Loop Until i <> "" Or _reader.EOF()
                            If i <> "" Then bIgnoreHeader = True
                        Else
                            Call _reader.GetLine(i)
                        End If

                        ' bHeaderRead is set after the first pass, so sTemp holds only the first
                        ' observation's lines, which are split again for names below.
                        If Not bHeaderRead Then
                            sTemp(j) = i
                        End If
                        ' When the delimiter equals this string table entry, the line is split
                        ' into words instead; the naming step repeats the same choice so field
                        ' counts and names line up.
                        If SourceFile.Delimiter <> StringTable.GetString(50054) Then
                            nTemp = StringSplitter.ParseDelimited(i, SourceFile.Delimiter, sNames)
                        Else
                            nTemp = StringSplitter.ParseWords(i, sNames)
                        End If
                        If nTemp > nNamesPerLine(j) Then nNamesPerLine(j) = nTemp
                        Count = Count + nTemp
                    End If
                Next
                ' _varCount keeps the widest observation, summed over its lines, and is not reset
                ' here, so it starts from the field's earlier value.
                If Count > _varCount Then
                    _varCount = CInt(Count)
                End If

                bHeaderRead = True


            Loop Until _reader.EOF()

            ' Rows gets at least the sum of per-line maxima, which exceeds _varCount when
            ' observations peak on different lines: records of 3+1 and 1+2 fields give _varCount 4
            ' but n 5.
            If _varCount > 0 Then
                n = 0
                For j = 1 To SourceFile.LinesPerObs
                    n = n + nNamesPerLine(j)
                Next
                If n < _varCount Then n = _varCount
                ReDim Preserve Rows(n)
                n = 0
                If SourceFile.VarNamesRow > 0 Then
                    For j = 1 To SourceFile.LinesPerObs
                        If SourceFile.Delimiter <> StringTable.GetString(50054) Then
                            nTemp = StringSplitter.ParseDelimited(sTemp(j), SourceFile.Delimiter, sNames)
                        Else
                            nTemp = StringSplitter.ParseWords(sTemp(j), sNames)
                        End If
                        ' Names are numbered across lines, and fields missing from the first
                        ' observation get a generated name with their overall position; with
                        ' maxima 3 and 2 and first-record fields a, b, c, d, entry 5 gets the
                        ' generated name.
                        For k = 1 To nNamesPerLine(j)
                            n = n + 1
                            If k <= nTemp Then
                                'Added to handle blanks
                                Call ValueFormatter.TrimText(sNames(k), StringTable.GetString(428182))
                                Rows(n).Name = Trim(sNames(k))
                            Else
                                Rows(n).Name = StringTable.GetString(2586) & n    'Give this variable a name
                            End If
                        Next
                    Next
                Else
                    ' Without a names row, only the first _varCount entries get generated names,
                    ' even when Rows was sized larger.
                    For j = 1 To _varCount
                        Rows(j).Name = StringTable.GetString(2586) & j
                    Next
                End If
            Else

                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                HasError = True
                ' The file is closed here because Exit Sub skips the CloseFile after the Try
                ' block.
                Call _reader.CloseFile()
                Call MsgBox(ReportSettings.MessageTexts(481), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

        Catch ex As Exception
            ' Any exception while opening or reading restores the cursor, shows the error number
            ' and its text, and sets HasError; execution then falls through to the CloseFile
            ' below.
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            Call MsgBox(ReportSettings.MessageTexts(484) & _
                StringTable.GetString(327846) & Format(Err().Number) & StringTable.GetString(50054) & ErrorToString(Err.Number), MsgBoxStyle.OkOnly)
            HasError = True
        End Try

        Call _reader.CloseFile()
    End Sub
End Class
End Namespace
