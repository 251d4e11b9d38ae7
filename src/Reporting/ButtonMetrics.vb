' Saves a report's cell records to a sequential item file, loads them back, and fills a panel's
' recent-files menu. WriteChunkedRecords writes a header and then each record's payload in a
' layout chosen by the record's Kind. ProcessRecords reads the file back in the same order, but
' takes each Kind from the caller's array rather than from the file, so writer and reader only
' line up when the array describes the same records. After loading it derives each record's
' Selection. CollectPageNames gathers up to 20 remembered paths from per-user settings, and
' PopulateButtons shows them with labels from ExtractDate.
Imports System.IO

Namespace Reporting
Partial Module ButtonMetrics

    ''' <summary>
    ''' Loads a file written by WriteChunkedRecords into records. Element 0 receives the header, and
    ''' elements 1 to recordCount receive the payloads. Each record's Kind and Values array must
    ''' already be set up, because only the outer array is ever resized. If the file is missing,
    ''' fileName is cleared for the caller.
    ''' </summary>
    Public Sub ProcessRecords(ByRef fileName As String, ByRef maxIndex As Integer, ByRef procIndex As Integer, ByRef records() As ReportTypes.CellRecord)
        Dim filePath As String
        Dim reader As New FileListReader
        Dim recordCount As Integer, valueCount As Integer, headerCount As Integer, chunkCount As Integer
        Dim joined As String, item As String, chunk As String
        Dim headerIndex As Integer
        Dim recordIndex As Integer, valueIndex As Integer, chunkIndex As Integer
        Dim allIndex As Integer
        Dim stateIndex As Integer

        Try
            If Len(fileName) > 0 Then

                ' A name matching the string-table entry is turned into a per-panel file in the
                ' work folder, built the same way as the writer's default-mode path. Any other
                ' name is used as a full path.
                Select Case True
                    Case UCase(fileName) = StringTable.GetString(545585)
                        filePath = ReportSettings.WorkFolder + StringTable.GetString(162435) + fileName + StringTable.GetString(162553) + Trim(CType(procIndex, String))
                    Case Else
                        filePath = fileName
                End Select

                If FileHelper.FileExists(filePath) <> 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    Call reader.Open(FileHelper.FileMode.Input, filePath, False)
                    ' The first item the writer puts out is its version number, 3, so it is read
                    ' here as the header count. The three items after it (prefix, interaction
                    ' symbol, save time) land in records(0).Values(1) to Values(3).
                    FileHelper.ReadItem(reader, headerCount)
                    ReDim records(0).Values(headerCount)
                    For headerIndex = 1 To headerCount

                        FileHelper.ReadItem(reader, records(0).Values(headerIndex))
                    Next

                    FileHelper.ReadItem(reader, recordCount)
                    ' The array only grows, and only when the file holds more records than
                    ' maxIndex. Growing keeps the existing entries.
                    If recordCount > maxIndex Then ReDim Preserve records(recordCount)

                    For recordIndex = 1 To recordCount
                        FileHelper.ReadItem(reader, valueCount)
                        ' Each branch reads exactly the items the writer's matching branch wrote,
                        ' in the same order. valueCount is read for every record, even for Kinds
                        ' that then ignore it.
                        Select Case records(recordIndex).Kind
                            ' Same layout as the writer's default branch, Values(0) then
                            ' Values(1..valueCount), except that Values(0) is trimmed.
                            Case 45
                                FileHelper.ReadItem(reader, records(recordIndex).Values(0))
                                item = Trim(CType(records(recordIndex).Values(0), String))
                                records(recordIndex).Values(0) = item
                                For valueIndex = 1 To valueCount

                                    FileHelper.ReadItem(reader, records(recordIndex).Values(valueIndex))
                                Next
                            ' The text arrives as chunkCount pieces of at most 10000 characters.
                            ' They are joined back together and decoded. A count of 0 leaves
                            ' joined empty, so the empty string is decoded.
                            Case 46, 47, 50, 52, 53, 54, 56 To 75, 77 To 86, 94 To 96, 103 To 107
                                FileHelper.ReadItem(reader, chunkCount)
                                joined = ""
                                For chunkIndex = 1 To chunkCount

                                    FileHelper.ReadItem(reader, chunk)
                                    joined = joined & chunk
                                    chunk = ""
                                Next

                                records(recordIndex).Values(0) = TextFormatter.Decode(joined)
                                joined = ""
                            Case 48

                                FileHelper.ReadItem(reader, item)
                                records(recordIndex).Values(0) = TextFormatter.Decode(item)
                            ' The panel's Layout is cleared before this record's text is loaded.
                            Case 101
                                ReportSettings.PanelForms(procIndex).Layout = Nothing
                                FileHelper.ReadItem(reader, item)
                                records(recordIndex).Values(0) = TextFormatter.Decode(item)
                            Case 102
                                FileHelper.ReadItem(reader, item)
                                records(recordIndex).Values(0) = TextFormatter.Decode(item)
                            Case Else
                                For allIndex = 0 To valueCount

                                    FileHelper.ReadItem(reader, records(recordIndex).Values(allIndex))
                                Next
                        End Select
                    Next

                    ' records(0).Values(1) holds the placeholder prefix that was current when the
                    ' file was saved. Labels are rewritten only when it differs from today's
                    ' prefix.
                    If ReportSettings.PlaceholderPrefix <> records(0).Values(1) Then Call ReplaceLabelTokens(recordCount, records)

                    ' Derives Selection from the loaded value. Records with Position <= 0 or Kind
                    ' -1 are skipped, and so are Kinds not listed here.
                    For stateIndex = 1 To recordCount
                        Select Case True
                            Case records(stateIndex).Position <= 0
                            Case records(stateIndex).Kind = -1
                                'do nothing
                            Case records(stateIndex).Kind = 0 Or records(stateIndex).Kind = 3 Or records(stateIndex).Kind = 5 Or records(stateIndex).Kind = 8 Or records(stateIndex).Kind = 9 Or records(stateIndex).Kind = 10 Or records(stateIndex).Kind = 11 Or records(stateIndex).Kind = 12 Or records(stateIndex).Kind = 13 Or records(stateIndex).Kind = 15 Or records(stateIndex).Kind = 30 Or records(stateIndex).Kind = 31 Or records(stateIndex).Kind = 32 Or records(stateIndex).Kind = 33 Or records(stateIndex).Kind = 49 Or records(stateIndex).Kind = 98 Or records(stateIndex).Kind = 99 Or records(stateIndex).Kind = 102
                                ' Text-like kinds: a non-blank value gives Selection 2, and a
                                ' blank or spaces-only value gives 1.
                                If Len(Trim(CType(records(stateIndex).Values(0), String))) > 0 Then
                                    records(stateIndex).Selection = 2
                                Else
                                    records(stateIndex).Selection = 1
                                End If
                            Case records(stateIndex).Kind = 1 Or records(stateIndex).Kind = 2 Or records(stateIndex).Kind = 14 Or records(stateIndex).Kind = 21 Or records(stateIndex).Kind = 25 Or records(stateIndex).Kind = 29 Or records(stateIndex).Kind = 38 Or records(stateIndex).Kind = 40 Or records(stateIndex).Kind = 42 Or records(stateIndex).Kind = 100
                                ' The stored value is zero-based and Selection is one-based. For
                                ' example, a stored 0 gives Selection 1, and a stored 2 gives 3.
                                records(stateIndex).Selection = records(stateIndex).Values(0) + 1
                            Case records(stateIndex).Kind = 4 Or records(stateIndex).Kind = 41 Or records(stateIndex).Kind = 43 Or records(stateIndex).Kind = 44 Or records(stateIndex).Kind = 45
                                Call SeriesBuilder.UpdateCellState(records(stateIndex))
                        End Select
                    Next
                Else
                    ' Clearing the ByRef name tells the caller that nothing was loaded.
                    fileName = ""
                End If
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Dim answer As MsgBoxResult = MsgBox(StringTable.GetString(1361608))
        End Try
        ' Runs on every path, including when the reader was never opened because fileName was
        ' empty. The cursor is restored afterwards for the same reason.
        Dim closed As Boolean = reader.Close()
        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Writes recordCount records to a file chosen by mode, and sets result to 1 only when every
    ''' write succeeded. Mode 0 drives the wait cursor and shows every message. Mode 1 shows no
    ''' error message.
    ''' </summary>
    Public Sub WriteChunkedRecords(ByRef result As Integer, ByRef mode As Integer, ByRef fileName As String, ByRef recordCount As Integer, ByRef records() As ReportTypes.CellRecord, ByRef procIndex As Integer)
        Dim filePath As String
        Dim writer As New FileListReader
        Dim lastLength As Integer
        Dim version As Integer
        Dim chunkCount As Integer
        Dim ratio As Double
        Dim chunkSize As Integer
        Dim part As String, encoded As String
        Dim recordIndex As Integer, chunkIndex As Integer
        Dim valueIndex As Integer

        Try
            result = 0
            If mode = 0 Then
                Cursor.Current = Cursors.WaitCursor
            End If
            If Len(fileName) > 0 Then


                ' Modes 0 and 2 take the name as a full path. Mode 3 appends the separator and
                ' procIndex, and remembers the result in LastSavedFile. Every other mode builds
                ' the same work-folder path that ProcessRecords builds for its special name.
                Select Case mode
                    Case 0, 2
                        filePath = fileName
                    Case 3
                        filePath = fileName & StringTable.GetString(162553) & Trim(Str(procIndex))
                        ReportSettings.LastSavedFile = filePath
                    Case Else
                        filePath = ReportSettings.WorkFolder + StringTable.GetString(162435) + fileName + StringTable.GetString(162553) + Trim(CType(procIndex, String))
                End Select

                Call writer.Open(FileHelper.FileMode.Output, filePath, False)

                ' ProcessRecords reads this value as its header count, so it must equal the number
                ' of header items written after it, which is three.
                version = 3

                FileHelper.WriteItem(writer, version)

                FileHelper.WriteItem(writer, ReportSettings.PlaceholderPrefix)

                FileHelper.WriteItem(writer, DataTypes.InteractionSymbol)

                FileHelper.WriteItem(writer, Date.Now)

                FileHelper.WriteItem(writer, recordCount)

                For recordIndex = 1 To recordCount

                    ' ValueCount is written before every payload, matching the read of valueCount
                    ' at the start of each record in ProcessRecords.
                    FileHelper.WriteItem(writer, records(recordIndex).ValueCount)
                    Select Case records(recordIndex).Kind
                        ' Long text is split into 10000-character chunks after encoding.
                        Case 46, 47, 50, 52, 53, 54, 56 To 75, 77 To 86, 94 To 96, 103 To 107
                            chunkSize = 10000
                            encoded = TextFormatter.Encode(records(recordIndex).Values(0))
                            ratio = CDbl(encoded.Length) / chunkSize
                            ' For example, 25000 characters gives ratio 2.5, which is 3 chunks,
                            ' with the last one 25000 - 2*10000 = 5000 long. Mid starts the chunks
                            ' at 1, 10001 and 20001. Empty text gives 0 chunks, so the loop writes
                            ' nothing.
                            chunkCount = Math.Ceiling(ratio)
                            lastLength = encoded.Length - (chunkCount - 1) * chunkSize
                            FileHelper.WriteItem(writer, chunkCount)
                            For chunkIndex = 1 To chunkCount
                                If chunkIndex = chunkCount Then
                                    part = Mid(encoded, (chunkIndex - 1) * chunkSize + 1, lastLength)
                                Else
                                    part = Mid(encoded, (chunkIndex - 1) * chunkSize + 1, chunkSize)
                                End If
                                FileHelper.WriteItem(writer, part)
                            Next
                            encoded = ""
                            part = ""
                        Case 48
                            encoded = CType(records(recordIndex).Values(0), String)
                            encoded = TextFormatter.Encode(encoded)
                            FileHelper.WriteItem(writer, encoded)
                        Case 101
                            encoded = CType(records(recordIndex).Values(0), String)
                            encoded = TextFormatter.Encode(encoded)
                            FileHelper.WriteItem(writer, encoded)
                        Case 102
                            encoded = CType(records(recordIndex).Values(0), String)
                            encoded = TextFormatter.Encode(encoded)
                            FileHelper.WriteItem(writer, encoded)
                        Case Else
                            ' Writes Values(0) through Values(ValueCount), so the array must hold
                            ' at least ValueCount + 1 entries.
                            For valueIndex = 0 To records(recordIndex).ValueCount
                                FileHelper.WriteItem(writer, records(recordIndex).Values(valueIndex))
                            Next
                    End Select
                Next

                ' Only interactive saves (mode 0) and per-panel saves (mode 3) are added to the
                ' recent list.
                If mode = 0 Or mode = 3 Then
                    Call AddRecent(filePath, procIndex)
                End If
                result = 1
            Else
                Cursor.Current = Cursors.Default
                ' With an empty name nothing is written and result stays 0. Only mode 0 reports
                ' this.
                If mode = 0 Then
                    Dim emptyAnswer As MsgBoxResult = MsgBox(StringTable.GetString(1361667))
                End If
            End If

        Catch ex As Exception
            Cursor.Current = Cursors.Default

            ' Mode 1 fails silently. The caller can tell only because result is still 0.
            If mode <> 1 Then
                Dim errorAnswer As MsgBoxResult = MsgBox(StringTable.GetString(1361720))
            End If
        End Try

        Dim closed As Boolean = writer.Close()

        If mode = 0 Then
            Cursor.Current = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' Appends to pageNames the remembered paths that still exist on disk, and adds one to count
    ''' for each. count is not reset here, so a caller expecting slots 1 onward passes 0. The array
    ''' is redimensioned to 21 slots on every call.
    ''' </summary>
    Public Sub CollectPageNames(ByRef count As Integer,
                                ByRef pageNames() As String,
                                ByVal procIndex As Integer)
        ReDim pageNames(20)
        Dim entry As String
        Dim total As Integer
        Dim index As Integer
        Dim store As DpiScaler.ConfigStore = DpiScaler.ConfigStore.CurrentUser
        Dim part1 As String = StringTable.GetString(1361932) + CType(procIndex, String)
        Dim part2 As String = StringTable.GetString(191240)
        Dim part3 As String = StringTable.GetString(5586)
        ' Val turns a missing or non-numeric setting into 0, which skips the loop. The cap keeps
        ' the total within the 20 slots.
        total = Val(DpiScaler.ReadValue(store, part1, part2, part3, 500))
        If total > 20 Then
            total = 20
        End If

        For index = 1 To total
            store = DpiScaler.ConfigStore.CurrentUser
            part3 = StringTable.GetString(1361932) + CType(procIndex, String)
            part2 = StringTable.GetString(253749) + CType(index, String)
            part1 = ""
            entry = DpiScaler.ReadValue(store, part3, part2, part1, 500)
            ' Entries whose files no longer exist are skipped, so the survivors pack together. For
            ' example, with three entries where the second is gone, slots 1 and 2 get entries 1
            ' and 3, and count becomes 2.
            If FileHelper.FileExists(entry) <> 0 Then
                count = count + 1
                pageNames(count) = DpiScaler.ReadValue(DpiScaler.ConfigStore.CurrentUser, StringTable.GetString(1361932) + CType(procIndex, String), StringTable.GetString(253749) + CType(index, String), "", 500)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a menu label for a saved path. A file inside the panel's folder whose name carries a
    ''' date part and a time part, each splitting into three numbers, becomes a prefix plus the
    ''' short date and long time. Otherwise the name is returned without its extension.
    ''' </summary>
    Public Function ExtractDate(ByVal fileName As String, ByVal procIndex As Integer) As String
        Dim label As String
        Dim original As String
        Dim folder As String

        original = fileName
        Try
            fileName = UCase(fileName)
            ' Default label: the original-case name without extension, used when the path is
            ' outside the panel folder.
            label = Path.GetFileNameWithoutExtension(original)
            folder = UCase(
                    Path.Combine(
                        ReportSettings.BaseFolder,
                        ReportSettings.Procs(procIndex).FolderName + StringTable.GetString(1361941)))
            ' The comparison ignores case because both sides are upper-cased. In this branch the
            ' label is therefore built from the upper-case path.
            If InStr(fileName, folder) > 0 Then
                Select Case True
                    Case Else
                        label = Trim(Replace(fileName, folder, ""))
                        label = Path.GetFileNameWithoutExtension(label)
                        Dim stampParts(0) As String
                        Dim fieldParts(0) As String
                        ' The name must split into exactly two pieces. The code reads the pieces
                        ' from index 1 up to the returned count, and any other count leaves the
                        ' label as the upper-case name.
                        Dim stampCount As Integer = StringSplitter.SplitText(label, StringTable.GetString(341362), stampParts)

                        If stampCount = 2 Then
                            Dim fieldCount As Integer = StringSplitter.SplitText(stampParts(1), StringTable.GetString(77094), fieldParts)

                            If fieldCount = 3 Then
                                Dim yearPart As Integer = CInt(fieldParts(1))
                                Dim monthPart As Integer = CInt(fieldParts(2))
                                Dim dayPart As Integer = CInt(fieldParts(3))

                                fieldCount = StringSplitter.SplitText(stampParts(2), StringTable.GetString(77094), fieldParts)

                                If fieldCount = 3 Then
                                    Dim hourPart As Integer = CInt(fieldParts(1))
                                    Dim minutePart As Integer = CInt(fieldParts(2))
                                    Dim secondPart As Integer = CInt(fieldParts(3))

                                    ' The Date constructor throws on an impossible date such as
                                    ' month 13, and CInt throws on non-numeric parts. Both land in
                                    ' the Catch.
                                    Dim stamp As New Date(yearPart, monthPart, dayPart, hourPart, minutePart, secondPart)
                                    label = StringTable.GetString(1361966) & stamp.ToShortDateString & StringTable.GetString(233818) & stamp.ToLongTimeString
                                End If
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any failure falls back to the full original path, not the shortened name.
            label = original
        End Try
        ExtractDate = label
    End Function

    ''' <summary>
    ''' Shows the first count paths as menu items, labelled by ExtractDate with the full path as
    ''' tooltip, and hides the rest of the 20 slots. count must not exceed 20.
    ''' </summary>
    Public Sub PopulateButtons(ByVal count As Integer, ByVal pageNames() As String, ByVal procIndex As Integer)
        Dim shownIndex As Integer
        Dim hiddenIndex As Integer

        With ReportSettings.PanelForms(procIndex)

            For shownIndex = 1 To count
                .ProcMenuItems(shownIndex).Text = ExtractDate(pageNames(shownIndex), procIndex)
                .ProcMenuItems(shownIndex).ToolTipText = pageNames(shownIndex)
                .ProcMenuItems(shownIndex).Visible = True
            Next

            ' Hiding slots up to 20 clears entries left visible by an earlier, longer list.
            For hiddenIndex = count + 1 To 20
                .ProcMenuItems(hiddenIndex).Visible = False

            Next

            ' The recent menu itself is shown only when at least one path survived.
            .GetRecentMenu().Visible = (count > 0)
        End With
    End Sub


End Module
End Namespace
