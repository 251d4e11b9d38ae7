' Imports a fixed-width text file into the active spreadsheet, or reads its first records into a
' preview buffer, and draws the preview aids around the source text box. Each record spans
' LinesPerObs text lines, and each line holds ValuesPerLine fields located by FieldStarts and
' FieldLengths. The variable-names record is highlighted by line number, with line numbers painted
' beside the text. Character offsets are found by counting line feeds in the text box.
Namespace Reporting
Partial Friend NotInheritable Class ImportForm
  Inherits Form

  ''' <summary>
  ''' bReadVarNames False imports every record into the grid, and True fills _cellValues with at
  ''' most DefaultPreviewRows records. Both modes first skip VarNamesRow whole records, which is
  ''' VarNamesRow times LinesPerObs lines, so reading starts after the names record.
  ''' </summary>
  Private Sub LoadValueTable(ByVal bReadVarNames As Boolean)
    Dim strBuf As String
    Dim ColNo As Integer
    Dim i As Integer, ObjNo As Integer, ItmNo As Integer, VarOffset As Integer
    Dim FirstLineObjItm As Integer, StartCol As Integer, j As Integer, c As Integer, LineNumber As Integer

    Try
    If bReadVarNames = False Then
      ' Resuming layout and pumping messages lets the grid show pending changes before layout is
      ' suspended for the bulk writes.
      AppContext.ActiveDocument.Spreadsheet.Grid.ResumeLayout()
      ProgressReporter.DoEvents()
      AppContext.ActiveDocument.Spreadsheet.Grid.SuspendLayout()
      Me._reader.OpenFile(FileHelper.FileMode.Input, Me._filePath, False)
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
      For c = 1 To Me.SourceFile.VarNamesRow
        For j = 1 To Me.SourceFile.LinesPerObs
          Me._reader.ReadLine(strBuf)
        Next j
      Next c

      LineNumber = 0
      AppContext.ActiveDocument.Spreadsheet.EnsureColumnCount(Me._varCount, 256)

      Do
        LineNumber = LineNumber + 1
        AppContext.ActiveDocument.Spreadsheet.EnsureRowCount(LineNumber, 1000)
        If LineNumber Mod 20 = 0 Then
          Me.ShowStatus(Me._progressText & StringTable.GetString(480786) & LineNumber)
        End If

        StartCol = 1
        VarOffset = 0

        For ObjNo = 1 To Me.SourceFile.LinesPerObs
          Me._reader.ReadLine(strBuf)

          For ItmNo = 1 To ValuesPerLine(ObjNo)
            ' The variable number is the item number offset by the value counts of all earlier
            ' lines of the record.
            i = ItmNo + VarOffset

            If Me.SourceFile.ImportVar.Contains(i) Then
              ' Only variables listed in ImportVar are written, and each goes to the column equal
              ' to its position in that array, so unselected variables leave no gaps.
              StartCol = Array.IndexOf(Me.SourceFile.ImportVar, i)
              CellWriter.SetCell(Trim(Mid(strBuf, FieldStarts(ObjNo, ItmNo), FieldLengths(ObjNo, ItmNo))), LineNumber, StartCol)
            End If
          Next ItmNo
          VarOffset = VarOffset + ValuesPerLine(ObjNo)

          ' A file that ends partway through a record stops here, and the rest of that record's
          ' variables are left unwritten.
          If Me._reader.EndOfFile() Then Exit For
        Next ObjNo
      Loop Until Me._reader.EndOfFile()

      ReDim Rows(1)

    Else
      Me._reader.OpenFile(FileHelper.FileMode.Input, Me._filePath, False)
      ReDim _cellValues(DefaultPreviewRows, Me._varCount)
      For ObjNo = 1 To Me.SourceFile.VarNamesRow
        For j = 1 To Me.SourceFile.LinesPerObs
          Me._reader.ReadLine(strBuf)
        Next j
      Next ObjNo
      LineNumber = 0
      Do
        LineNumber = LineNumber + 1
        ColNo = 1
        For ItmNo = 1 To Me.SourceFile.LinesPerObs
          Me._reader.ReadLine(strBuf)
          For FirstLineObjItm = 1 To ValuesPerLine(ItmNo)
            ' Preview mode stores every field in consecutive columns, ignoring ImportVar.
            Me._cellValues(LineNumber, ColNo) = Trim(Mid(strBuf, FieldStarts(ItmNo, FirstLineObjItm), FieldLengths(ItmNo, FirstLineObjItm)))
            ColNo = ColNo + 1
          Next FirstLineObjItm
          If Me._reader.EndOfFile() Then Exit For
        Next ItmNo
      Loop Until Me._reader.EndOfFile() Or LineNumber = DefaultPreviewRows
      ' Holds the number of records actually read, which is less than DefaultPreviewRows for short
      ' files.
      LoadedRows = LineNumber
    End If
    Catch ex As System.Exception
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      Dim dr As MsgBoxResult = MsgBox(ReportSettings.MessageTexts(484) & StringTable.GetString(327846) & Format(Err.Number) & ErrorToString(Err.Number))
      Me.HasError = True
    End Try
    ' This runs after the Catch as well, so the file is closed even when reading fails.
    Me._reader.CloseFile()
  End Sub
  Private Sub HighlightSelectedLine()
    Dim NewObsStart As Integer, NewObsEnd As Integer
    Dim NewObsStartChar As Integer, NewObsEndChar As Integer, LineLen As Integer

    Me.DocumentBox.SelectAll()
    Me.DocumentBox.SelectionColor = Me.DocumentBox.ForeColor

    If Me.SourceFile.VarNamesRow > 0 Then
      NewObsStart = Me.SourceFile.LinesPerObs * (Me.SourceFile.VarNamesRow - 1) + 1
      NewObsEnd = NewObsStart + Me.SourceFile.LinesPerObs - 1

      ' When the record reaches the last text line, the next line's offset is not a true end, so
      ' the length of the last line is added.
      If (NewObsEnd >= Me._lineCount) And (NewObsStart <= Me._lineCount) Then
        NewObsStartChar = Me.GetCharIndexOfLine(NewObsStart, 0)
        NewObsEndChar = Me.GetCharIndexOfLine(NewObsEnd + 1, 0)
        LineLen = NewObsEndChar - NewObsStartChar + Me.GetLineLength(Me._lineCount)
      Else
        NewObsStartChar = Me.GetCharIndexOfLine(NewObsStart, 0)
        NewObsEndChar = Me.GetCharIndexOfLine(NewObsEnd + 1, 0)
        LineLen = NewObsEndChar - NewObsStartChar
      End If

      Me.DocumentBox.SelectionStart = NewObsStartChar
      Me.DocumentBox.SelectionLength = LineLen

      Me.DocumentBox.SelectionColor = System.Drawing.Color.Red
      ' The gray range runs from offset 0 to the start of the names record, or covers all text
      ' when that record lies beyond the last line.
      If Me.SourceFile.VarNamesRow > 1 Then
        If NewObsStart <= Me._lineCount Then
          Me.DocumentBox.SelectionStart = 0
          Me.DocumentBox.SelectionLength = Me.GetCharIndexOfLine(NewObsStart, 0)
        Else
          Me.DocumentBox.SelectAll()
        End If
        Me.DocumentBox.SelectionColor = System.Drawing.Color.LightGray
      End If
    End If

  End Sub
  Private Sub HandleLineNumbersPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LogoPicture.Paint
    Me.DrawLineNumbers(e.Graphics)
  End Sub
  ''' <summary>
  ''' Line spacing is the vertical distance between the second and third lines, so text with fewer
  ''' lines makes the Try fail and nothing is drawn.
  ''' </summary>
  Private Sub DrawLineNumbers(ByRef Graphics As System.Drawing.Graphics)
    Dim LineSpacing As Single
    Dim FirstChar As Integer

    'get height of a single line.
    With Me.DocumentBox
      Try 'sometimes errors for whacko sizes
        LineSpacing = .GetPositionFromCharIndex(.GetFirstCharIndexFromLine(2)).Y - .GetPositionFromCharIndex(.GetFirstCharIndexFromLine(1)).Y
      Catch ex As Exception
        Exit Sub
      End Try

      If LineSpacing <= 0 Then Exit Sub 'probably overlap

      'get the line number of first character shown
      FirstChar = .GetCharIndexFromPosition(New System.Drawing.Point(0, Graphics.VisibleClipBounds.Y + LineSpacing / 3))
      Dim FirstLineShown As Integer = .GetLineFromCharIndex(FirstChar)
      'get the position of first line
      Dim FirstLineYPos As Integer = .GetPositionFromCharIndex(FirstChar).Y

      'loop through all lines shown and get the line no and paint it.
      Dim My_GetPositionFromCharIndexY As Single

      Graphics.Clear(Me.HeadingPanel.BackColor)

      Dim LineNumber As Integer = FirstLineShown
      Do While My_GetPositionFromCharIndexY < Graphics.VisibleClipBounds.Y + Graphics.VisibleClipBounds.Height And LineNumber <= Me._lastLineRead
        ' Because of the -1, zero-based line n's label n sits one row higher, on zero-based line
        ' n-1, so the numbers shown are 1-based. Labels are right-aligned to the picture width.
        My_GetPositionFromCharIndexY = FirstLineYPos + LineSpacing * (LineNumber - FirstLineShown - 1)
        Graphics.DrawString(LineNumber.ToString(), .Font, System.Drawing.Brushes.DarkBlue, Me.LogoPicture.Width - Graphics.MeasureString(LineNumber.ToString(), .Font).Width, My_GetPositionFromCharIndexY)
        LineNumber += 1
      Loop
    End With
  End Sub
  ''' <summary>
  ''' LineNo is 1-based and ColNo is 0-based. The scan counts only line feeds and stops once the
  ''' target column of the target line is reached. For "ab" LF "cd", LineNo 2 and ColNo 0 stop at
  ''' index 3 and return 3.
  ''' </summary>
  Private Function GetCharIndexOfLine(ByVal LineNo As Integer, ByVal ColNo As Integer) As Integer
    Dim Ch As Char, sb As System.Text.StringBuilder
    Dim assemblyName As String, pos As Integer, Lines As Integer, CharCount As Integer

    assemblyName = Me.Text
    sb = New System.Text.StringBuilder(Me.DocumentBox.Text)

    For i As Integer = 0 To sb.Length - 1
      Ch = sb.Chars(i)
      If Lines = LineNo - 1 AndAlso CharCount = ColNo Then Exit For

      If Ch.Equals(ControlChars.Lf) Then
        pos += CharCount + 1
        Lines += 1
        CharCount = 0
      Else
        CharCount += 1
      End If
    Next

    Return pos + ColNo
  End Function
  ''' <summary>
  ''' LineNo is 1-based. A line beyond the end gives the Integer default of 0.
  ''' </summary>
  Private Function GetLineLength(ByVal LineNo As Integer) As Integer
    Dim Lines As Integer
    Lines = Me.DocumentBox.Lines.Length
    If LineNo <= Lines And Lines > 0 Then
      Return Me.DocumentBox.Lines(LineNo - 1).Length
    End If
  End Function

  ''' <summary>
  ''' Returns the type of the first special entry whose SDTNewVarNo equals i, or Number when none
  ''' match.
  ''' </summary>
  Private Function GetSpecialDataType(ByVal i As Integer) As DataTypes.DataKind
    Dim index As Integer
    GetSpecialDataType = DataTypes.DataKind.Number
    For index = 1 To Me.SourceFile.NumSpecialDataTypes
      If (i = Me.SourceFile.SDTNewVarNo(index)) Then Return Me.SourceFile.SDTDataType(index)
    Next index

  End Function
  ''' <summary>
  ''' Writes to the form's progress label and repaints it when _trimValues is False, and otherwise
  ''' sends the text to CellWriter.WriteStatus.
  ''' </summary>
  Private Sub ShowStatus(ByVal s As String)
    If Me._trimValues = False Then
      Me.Label_ImportProgress.Text = s
      SeriesBuilder.ShowWaitCursor()
      ProgressReporter.DoEvents()
      Me.Label_ImportProgress.Refresh()
      Me.ProgressBar2.Refresh()
    Else
      CellWriter.WriteStatus(s, True, True)
    End If
  End Sub
End Class
End Namespace
