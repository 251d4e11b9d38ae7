' Stand-in for an outside library that cannot be had (the file-import engine, a Windows library):
' own code written from this program's calls only. It reads Excel workbooks (.xls and .xlsx, through
' the NuGet package ExcelDataReader) into memory, one table per sheet, and hands them on sheet by
' sheet, row by row and field by field as text. Other kinds of file it reports it cannot read.
Imports System.IO

Namespace ImportEngine

    Public Module Engine

        ''' <summary>One sheet: its name and its rows of cells as text; the first row may hold the names.</summary>
        Private NotInheritable Class Sheet
            Public Name As String
            Public Rows As New List(Of String())
            Public Width As Integer
        End Class

        ''' <summary>The file a handle has open and where reading stands.</summary>
        Private NotInheritable Class Session
            Public Sheets As New List(Of Sheet)
            Public Current As Sheet
            ''' <summary>Index in Current.Rows of the row read last.</summary>
            Public Row As Integer
            Public HasHeader As Boolean = True
            Public MaxLength As Integer = Integer.MaxValue
            Public Encoding As String = ""
            Public Message As String = ""
            Public LastError As Integer
        End Class

        Private ReadOnly Sessions As New Dictionary(Of Integer, Session)
        Private LastHandle As Integer

        Public Function CreateHandle() As Integer
            LastHandle += 1
            Sessions(LastHandle) = New Session
            Return LastHandle
        End Function

        Public Sub FreeHandle(ByVal handle As Integer)
            Sessions.Remove(handle)
        End Sub

        ''' <summary>
        ''' Reads the file path of the given kind (the program's codes: 6 an Excel 97-2003 workbook,
        ''' 7 an Excel workbook) and selects its first sheet; 0 when it could, else -1 with a message.
        ''' </summary>
        Public Function OpenFile(ByVal handle As Integer, ByVal kind As Integer, ByVal path As String) As Integer
            Dim s As Session = Sessions(handle)
            s.Sheets.Clear()
            s.Current = Nothing
            Try
                If kind <> 6 AndAlso kind <> 7 Then Throw New NotSupportedException("The import engine reads Excel workbooks only; it cannot read " & IO.Path.GetFileName(path) & ".")
                Dim options As New ExcelDataReader.ExcelReaderConfiguration
                If s.Encoding <> "" Then options.FallbackEncoding = Text.Encoding.GetEncoding(s.Encoding)
                Using stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                      reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream, options)
                    Do
                        Dim sheet As New Sheet With {.Name = reader.Name}
                        Do While reader.Read()
                            Dim cells(reader.FieldCount - 1) As String
                            For i As Integer = 0 To reader.FieldCount - 1
                                cells(i) = If(reader.IsDBNull(i), "", CStr(reader.GetValue(i)))
                                If cells(i) <> "" Then sheet.Width = Math.Max(sheet.Width, i + 1)
                            Next
                            sheet.Rows.Add(cells)
                        Loop
                        s.Sheets.Add(sheet)
                    Loop While reader.NextResult()
                End Using
                SelectSheet(handle, 0)
                s.LastError = 0
                Return 0
            Catch ex As Exception
                s.Message = ex.Message
                s.LastError = -1
                Return -1
            End Try
        End Function

        Public Function CloseFile(ByVal handle As Integer) As Integer
            Sessions(handle).Sheets.Clear()
            Sessions(handle).Current = Nothing
            Return 0
        End Function

        ''' <summary>The message of the last failure; returns its length.</summary>
        Public Function GetErrorText(ByVal handle As Integer, ByRef text As String) As Integer
            text = Sessions(handle).Message
            Return Len(text)
        End Function

        Public Function GetLastError(ByVal handle As Integer) As Integer
            Return Sessions(handle).LastError
        End Function

        ''' <summary>Option 25 names the encoding of text the file does not mark itself.</summary>
        Public Sub SetOption(ByVal handle As Integer, ByVal code As Integer, ByVal text As String)
            If code = 25 Then Sessions(handle).Encoding = text
        End Sub

        Public Sub SetMaxLength(ByVal handle As Integer, ByVal length As Integer)
            Sessions(handle).MaxLength = length
        End Sub

        ''' <summary>1 when the first row of a sheet holds the column names (the start), else 0.</summary>
        Public Function GetHeaderStatus(ByVal handle As Integer) As Integer
            Return If(Sessions(handle).HasHeader, 1, 0)
        End Function

        Public Sub SetHeaderStatus(ByVal handle As Integer, ByVal status As Integer)
            Sessions(handle).HasHeader = (status <> 0)
            GoTop(handle)
        End Sub

        ''' <summary>Workbooks hold sheets, not tables: 0.</summary>
        Public Function HasTables(ByVal handle As Integer) As Integer
            Return 0
        End Function

        Public Function GetSheetCount(ByVal handle As Integer) As Integer
            Return Sessions(handle).Sheets.Count
        End Function

        Public Function GetSheetName(ByVal handle As Integer, ByVal index As Integer, ByRef name As String) As Integer
            name = Sessions(handle).Sheets(index).Name
            Return 0
        End Function

        ''' <summary>Selects the sheet at index (from 0) and goes to its top; -1 when there is none.</summary>
        Public Function SelectSheet(ByVal handle As Integer, ByVal index As Integer) As Integer
            Dim s As Session = Sessions(handle)
            If index < 0 OrElse index >= s.Sheets.Count Then Return -1
            s.Current = s.Sheets(index)
            GoTop(handle)
            Return index
        End Function

        Public Function SelectSheetByName(ByVal handle As Integer, ByVal name As String) As Integer
            Return SelectSheet(handle, Sessions(handle).Sheets.FindIndex(Function(sheet) String.Equals(sheet.Name, name, StringComparison.OrdinalIgnoreCase)))
        End Function

        Public Function GetColumnCount(ByVal handle As Integer) As Integer
            Dim s As Session = Sessions(handle)
            Return If(s.Current Is Nothing, 0, s.Current.Width)
        End Function

        ''' <summary>Writes the name of column (from 0) into buffer; returns its length in bytes.</summary>
        Public Function GetColumnName(ByVal handle As Integer, ByVal column As Integer, ByVal buffer() As Byte) As Integer
            Dim s As Session = Sessions(handle)
            If Not s.HasHeader OrElse s.Current.Rows.Count = 0 Then Return 0
            Return Encode(s, s.Current.Rows(0), column, buffer)
        End Function

        ''' <summary>Goes back to before the first row of data.</summary>
        Public Sub GoTop(ByVal handle As Integer)
            Dim s As Session = Sessions(handle)
            s.Row = If(s.HasHeader, 0, -1)
        End Sub

        ''' <summary>The number (from 1) of the sheet row that holds the first data.</summary>
        Public Function GetFirstRow(ByVal handle As Integer) As Integer
            Return If(Sessions(handle).HasHeader, 2, 1)
        End Function

        ''' <summary>The number (from 1) of the data row the next read gives.</summary>
        Public Function GetRecordNumber(ByVal handle As Integer) As Integer
            Dim s As Session = Sessions(handle)
            Return s.Row + If(s.HasHeader, 1, 2)
        End Function

        ''' <summary>Moves to the next row: 0 when there was one, -1 at the end.</summary>
        Public Function ReadNext(ByVal handle As Integer) As Integer
            Dim s As Session = Sessions(handle)
            If s.Current Is Nothing OrElse s.Row + 1 >= s.Current.Rows.Count Then Return -1
            s.Row += 1
            Return 0
        End Function

        ''' <summary>Writes the text of field column (from 0) of the current row into buffer; returns its length in bytes.</summary>
        Public Function GetFieldBytes(ByVal handle As Integer, ByVal column As Integer, ByVal buffer() As Byte) As Integer
            Dim s As Session = Sessions(handle)
            If s.Current Is Nothing OrElse s.Row < 0 OrElse s.Row >= s.Current.Rows.Count Then Return 0
            Return Encode(s, s.Current.Rows(s.Row), column, buffer)
        End Function

        ''' <summary>UTF-8 bytes of cells(column), cut to the session's and the buffer's length.</summary>
        Private Function Encode(ByVal s As Session, ByVal cells() As String, ByVal column As Integer, ByVal buffer() As Byte) As Integer
            If column < 0 OrElse column >= cells.Length Then Return 0
            Dim value As String = cells(column)
            If value.Length > s.MaxLength Then value = value.Substring(0, s.MaxLength)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(value)
            Dim length As Integer = Math.Min(bytes.Length, buffer.Length)
            Array.Copy(bytes, buffer, length)
            Return length
        End Function

    End Module

End Namespace
