' Maintains the active document's named value-label lists and turns raw values into labels. Lists
' live in the grid form's ValueLabelLists array, used from index 1. They are named by the caller
' or by GenerateLabelName through the case-insensitive name checks. LookupValueLabel resolves a
' variable's label definition to inline text parsed by ParseKeyValuePairs, a stored list, or a
' delimited file, and returns the first matching label.
Namespace Reporting
Module ValueLabelManager
Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As System.Text.StringBuilder) As Integer

    ''' <summary>
    ''' The count is raised before the resize, so the new list lands at the index equal to the new
    ''' count while ReDim Preserve keeps earlier lists.
    ''' </summary>
    Sub AddValueLabel(Optional ByVal d As String = "")
        Dim i As Integer
        Dim g() As ImportModels.ValueLabelListType
        With AppContext.ActiveDocument.GetGridForm()
            .ValueLabels.NumValueLabelLists = .ValueLabels.NumValueLabelLists + 1
            ReDim Preserve .ValueLabels.ValueLabelLists(.ValueLabels.NumValueLabelLists)
        End With
        g = AppContext.ActiveDocument.GetGridForm().ValueLabels.ValueLabelLists
        i = AppContext.ActiveDocument.GetGridForm().ValueLabels.NumValueLabelLists
        If d <> "" Then
            g(i).Name = d
        Else
            g(i).Name = GenerateLabelName()
        End If
    End Sub

    ''' <summary>
    ''' Compares names ignoring case against lists 1 to the count, skipping index e; the default 0
    ''' skips none. With lists A and B, checking a against index 1 returns True.
    ''' </summary>
    Function IsLabelNameUnique(ByVal d As String, Optional ByVal e As Integer = 0) As Boolean
        Dim g As Integer
        With AppContext.ActiveDocument.GetGridForm()
            For g = 1 To .ValueLabels.NumValueLabelLists
                If g <> e Then
                    If UCase(.ValueLabels.ValueLabelLists(g).Name) = UCase(d) Then
                        IsLabelNameUnique = False
                        Exit Function
                    End If
                End If
            Next g
        End With
        IsLabelNameUnique = True
    End Function

    ''' <summary>
    ''' Equivalent to Not IsLabelNameUnique(e, d), with the skipped index passed first.
    ''' </summary>
    Friend Function HasDuplicateLabelName(ByVal d As Integer, ByVal e As String) As Boolean
        Dim g As Integer
        With AppContext.ActiveDocument.GetGridForm()
            For g = 1 To .ValueLabels.NumValueLabelLists
                If g <> d Then
                    If UCase(.ValueLabels.ValueLabelLists(g).Name) = UCase(e) Then
                        HasDuplicateLabelName = True
                        Exit Function
                    End If
                End If
            Next
        End With
        HasDuplicateLabelName = False
    End Function

    ''' <summary>
    ''' Appends 1, 2, 3 and so on to a string-table prefix until IsLabelNameUnique accepts the name;
    ''' with the first two names taken, the third is returned.
    ''' </summary>
    Function GenerateLabelName() As String
        Dim d As Integer
        Dim e As String
        Dim i As Boolean
        e = ""
        d = 1
        Do
            e = StringTable.GetString(468130) & CStr(d)
            i = IsLabelNameUnique(e, 0)
            If i Then
                GenerateLabelName = e
                Exit Do
            End If
            d = d + 1
        Loop
    End Function

    Function CreateTempFileName() As String
        Dim d As Integer
        Dim e As String
        e = ""
        Do
            e = ReportSettings.TempDirectory & StringTable.GetString(1351250) & CStr(CInt(Fix(RandomSource.NextNumber()))) & StringTable.GetString(543972)
            d = FileHelper.FileExists(e)
        Loop Until Not d
        CreateTempFileName = e
    End Function

    ''' <summary>
    ''' A read failure shows a message naming the file, sets e to True and returns empty text; a
    ''' missing file assigns neither, so Nothing comes back.
    ''' </summary>
    Function ReadFileText(ByVal d As String, Optional ByRef e As Boolean = False) As String
        Dim g As System.IO.StreamReader = Nothing
        If FileHelper.FileExists(d) Then
            Try
                g = New System.IO.StreamReader(d)
                ReadFileText = g.ReadToEnd()
                e = False
            Catch i As Exception
                e = True
                ReadFileText = ""
                MsgBox(StringTable.GetString(428016) & ValueFormatter.FormatFileName(d, False) & StringTable.GetString(198807))
            End Try
            If g IsNot Nothing Then g.Close()
        End If
    End Function

    ''' <summary>
    ''' Returns the pair count and fills 1-based key and value arrays; the text is cleaned and given
    ''' four string-table substitutions before being split into entries and fields.
    ''' </summary>
    Friend Function ParseKeyValuePairs(ByVal d As String, ByRef e() As String, ByRef g() As String) As Integer
        Dim i, j, k, m As Integer
        Dim o(0), n(0) As String
        d = CellWriter.CleanText(d, "")
        d = Replace(d, StringTable.GetString(1344647), StringTable.GetString(233992))
        d = Replace(d, StringTable.GetString(339476), StringTable.GetString(233989))
        d = Replace(d, StringTable.GetString(249297), StringTable.GetString(37189))
        d = Replace(d, StringTable.GetString(428013), StringTable.GetString(36888))
        i = StringSplitter.SplitText(d, StringTable.GetString(339479), o)
        ReDim e(i), g(i)
        m = 0
        For j = 1 To i
            k = StringSplitter.SplitText(o(j), StringTable.GetString(565941), n)
            If k = 2 Then
                Dim q As Integer
                For q = 1 To 2
                    ' A leading delimiter character is stripped, and a trailing one only when a
                    ' leading one was.
                    If Left(n(q), 1) = StringTable.GetString(428182) Then
                        n(q) = Right(n(q), Len(n(q)) - 1)
                        If Right(n(q), 1) = StringTable.GetString(428182) Then n(q) = Left(n(q), Len(n(q)) - 1)
                    End If
                Next q
                ' Only two-field entries with a non-empty key and value count, packed from index
                ' 1: five entries with one three-field and one empty value give 3, and the arrays
                ' are cut back to index 3.
                If (n(1) <> "") And (n(2) <> "") Then
                    m = m + 1
                    e(m) = n(1)
                    g(m) = n(2)
                End If
            End If
        Next j
        ReDim Preserve e(m), g(m)
        ParseKeyValuePairs = m
    End Function

    ''' <summary>
    ''' Non-string values are compared as their Format text, and matching follows the variable's
    ''' data type. The first match wins; an empty string returns when nothing matches or the source
    ''' is none of the three handled.
    ''' </summary>
    Function LookupValueLabel(ByRef d As Object, ByRef e As Factors.FactorType) As Object
        Dim g(0) As String
        Dim i, j As String
        Dim m, n(0) As String
        Dim k, o, r As Integer
        Dim x As Object
        Dim y As ImportModels.VarInfoType
        If VarType(d) = VariantType.String Then
            x = d
        Else
            x = Format(d)
        End If
        CellWriter.GetVarInfo(ImportModels.ChartColumnCodes.Labels, e.Var.VarNo, y)
        Select Case AppContext.ActiveDocument.GetLabelResolver().ResolveValueLabel(y.ValueLabel, m)
            Case ImportModels.ValueLabelSource.Inline
                r = ParseKeyValuePairs(m, g, n)
                For o = 1 To r
                    If DataTypeComparer.ValuesMatch(e.Var.DataType, x, g(o)) Then
                        LookupValueLabel = n(o)
                        Exit Function
                    End If
                Next o
            ' Every list named m, ignoring case, is searched, so a second list with that name is
            ' tried when the first has no match.
            Case ImportModels.ValueLabelSource.List
                With AppContext.ActiveDocument.GetGridForm()
                    For k = 1 To .ValueLabels.NumValueLabelLists
                        If UCase(m) = UCase(.ValueLabels.ValueLabelLists(k).Name) Then
                            Dim u As Integer
                            For u = 1 To .ValueLabels.ValueLabelLists(k).NumValueLabels
                                If DataTypeComparer.ValuesMatch(e.Var.DataType, x, .ValueLabels.ValueLabelLists(k).Values(u)) Then
                                    LookupValueLabel = .ValueLabels.ValueLabelLists(k).Labels(u)
                                    Exit Function
                                End If
                            Next u
                        End If
                    Next k
                End With
            Case ImportModels.ValueLabelSource.File
                If m <> "" Then
                    Dim v, z, ab As String
                    FileHelper.SplitPath(m, v, z)
                    ' A bare file name goes under the default file directory, or DefaultDirectory
                    ' when that is empty.
                    If v = "" Then
                        If ReportSettings.FileDefaults.Directory <> "" Then
                            ab = ReportSettings.FileDefaults.Directory & StringTable.GetString(162435) & z
                        Else
                            ab = ReportSettings.DefaultDirectory & StringTable.GetString(162435) & z
                        End If
                    Else
                        ab = m
                    End If
                    j = StringTable.GetString(327389)
                    Dim ac As FileListReader
                    ac = New FileListReader()
                    If ac.Open(FileHelper.FileMode.Read, ab, True) Then
                        Do Until ac.AtEnd()
                            i = ac.ReadLine()
                            o = StringSplitter.SplitText(i, j, n)
                            If o = 2 Then
                                n(1) = StringSplitter.CleanField(n(1))
                                If DataTypeComparer.ValuesMatch(e.Var.DataType, x, n(1)) Then
                                    n(2) = StringSplitter.CleanField(n(2))
                                    ' A match with an empty label is skipped and scanning
                                    ' continues; an unopenable file yields the empty result.
                                    If Len(n(2)) > 0 Then
                                        ac.Close()
                                        LookupValueLabel = n(2)
                                        Exit Function
                                    End If
                                End If
                            End If
                        Loop
                        ac.Close()
                    End If
                End If
        End Select
        LookupValueLabel = ""
    End Function
End Module
End Namespace
