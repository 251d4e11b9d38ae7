Namespace Reporting
''' <summary>
''' Splits the text typed on panels and read from files. Every split fills parts from index 1
''' (index 0 stays empty) and returns the number of parts.
''' </summary>
Partial Module StringSplitter

    Private Function Fill(ByVal found As IList(Of String), ByRef parts() As String) As Integer
        ReDim parts(Math.Max(1, found.Count))
        For i As Integer = 1 To found.Count
            parts(i) = found(i - 1)
        Next
        Return found.Count
    End Function

    '---------------------------------------------------------------- at a separator

    ''' <summary>Splits text at every separator, keeping empty parts; empty text gives none.</summary>
    Function SplitText(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        If text Is Nothing OrElse text = "" Then Return Fill(New String() {}, parts)
        If separator Is Nothing OrElse separator = "" Then Return Fill(New String() {text}, parts)
        Return Fill(Strings.Split(text, separator), parts)
    End Function

    Function Split(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function SplitBy(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function SplitString(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function GetWords(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function LoadList(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function SplitOn(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function SepLines(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function ParseDelimited(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function Desplit(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function GetSubStr(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function SplitToArray(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    Function Tab_NumCalculate(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Return SplitText(text, separator, parts)
    End Function

    ''' <summary>SplitText where the separator may be given by name ("vbCrLf", "vbTab").</summary>
    Function ChrSplit(ByVal text As String, ByVal separator As String, ByRef parts() As String) As Integer
        Select Case separator
            Case "vbCrLf" : separator = vbCrLf
            Case "vbTab" : separator = vbTab
            Case "vbLf" : separator = vbLf
        End Select
        Return SplitText(text, separator, parts)
    End Function

    ''' <summary>
    ''' SplitText that makes parts at least minimum long (from base) so the fixed fields a caller
    ''' reads exist; the extra fields are "".
    ''' </summary>
    Function SplitFields(ByVal text As String, ByVal separator As String, ByRef parts() As String, ByVal minimum As Integer, ByVal base As Integer) As Integer
        Dim count As Integer = SplitText(text, separator, parts)
        If UBound(parts) < minimum Then ReDim Preserve parts(minimum)
        For i As Integer = count + 1 To UBound(parts)
            If parts(i) Is Nothing Then parts(i) = ""
        Next
        Return count
    End Function

    '---------------------------------------------------------------- at blanks

    ''' <summary>
    ''' Splits text into words at blanks, tabs, commas and the list separator; quoted text stays
    ''' one word (without its quotes).
    ''' </summary>
    Function SplitWords(ByVal text As String, ByRef parts() As String) As Integer
        Dim found As New List(Of String)
        Dim work As String = If(text, "").Replace(StringTable.GetString(50054), " ")
        Dim current As New Text.StringBuilder
        Dim quoted As Boolean
        For Each c As Char In work
            If c = """"c Then
                quoted = Not quoted
            ElseIf Not quoted AndAlso (c = " "c OrElse c = ","c OrElse c = vbTab) Then
                If current.Length > 0 Then found.Add(current.ToString()) : current.Clear()
            Else
                current.Append(c)
            End If
        Next
        If current.Length > 0 Then found.Add(current.ToString())
        Return Fill(found, parts)
    End Function

    Function ParseWords(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitTerms(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitFields(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitItems(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitList(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitNames(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitBlanks(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SepLinesT(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitBounds(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    Function SplitValues(ByVal text As String, ByRef parts() As String) As Integer
        Return SplitWords(text, parts)
    End Function

    '---------------------------------------------------------------- numbers

    ''' <summary>
    ''' Reads the numbers of a list into values(1 To n) and returns n. Words that are not numbers
    ''' and numbers outside minimum..maximum are left out; with sorted set the numbers come back
    ''' in ascending order.
    ''' </summary>
    Function ParseNumberList(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Dim words() As String = Nothing
        Dim found As New List(Of Double)
        For i As Integer = 1 To SplitWords(text, words)
            If IsNumeric(words(i)) Then
                Dim x As Double = CDbl(words(i))
                If x >= minimum AndAlso x <= maximum Then found.Add(x)
            End If
        Next
        If sorted <> 0 Then found.Sort()
        ReDim values(Math.Max(1, found.Count))
        For i As Integer = 1 To found.Count
            values(i) = found(i - 1)
        Next
        Return found.Count
    End Function

    Function ParseList(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function ParseNumbers(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function ParseValues(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function SplitValues(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function SplitNumbers(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function GetNumberList(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function GetValueList(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    Function ListSelectionsR(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double, ByVal minimum As Double, ByVal maximum As Double) As Integer
        Return ParseNumberList(sorted, text, values, minimum, maximum)
    End Function

    ''' <summary>Custom contrast weights: every number of the list, in order.</summary>
    Function ParseCustom(ByVal sorted As Integer, ByVal text As String, ByRef values() As Double) As Integer
        Return ParseNumberList(sorted, text, values, Double.MinValue, Double.MaxValue)
    End Function

    ''' <summary>
    ''' Reads the numbers of a list split at separator into values(1 To count). A part that is not
    ''' a number, or lies outside minimum..maximum, stops the reading with errorText naming it.
    ''' </summary>
    Sub SplitNumbers(ByVal text As String, ByVal separator As String, ByVal minimum As Double, ByVal maximum As Double, ByRef count As Integer, ByRef values() As Double, ByRef errorText As String)
        Dim parts() As String = Nothing
        Dim n As Integer = If(Trim(text) = "", 0, SplitText(text, separator, parts))
        count = 0
        errorText = ""
        ReDim values(Math.Max(1, n))
        For i As Integer = 1 To n
            Dim part As String = Trim(parts(i))
            If Not IsNumeric(part) OrElse CDbl(part) < minimum OrElse CDbl(part) > maximum Then
                errorText = ValueFormatter.Quote(part, False)
                Exit Sub
            End If
            count += 1
            values(count) = CDbl(part)
        Next
    End Sub

    ''' <summary>
    ''' Reads the information proportions of stages 1 to stages: increasing numbers in (0, 1],
    ''' the last one 1. error is 1 for a part that is not a number, 2 for a count other than
    ''' stages, 3 for proportions that do not rise to 1; 0 when they are read.
    ''' </summary>
    Sub ParseInfoProportions(ByVal stages As Integer, ByVal text As String, ByRef proportions() As Double, ByRef [error] As Integer)
        Dim words() As String = Nothing
        Dim n As Integer = SplitWords(text, words)
        [error] = 0
        For i As Integer = 1 To n
            If Not IsNumeric(words(i)) Then [error] = 1 : Exit Sub
        Next
        If n <> stages Then [error] = 2 : Exit Sub
        ReDim proportions(stages)
        For i As Integer = 1 To n
            proportions(i) = CDbl(words(i))
            If proportions(i) <= If(i = 1, 0, proportions(i - 1)) OrElse proportions(i) > 1 Then [error] = 3 : Exit Sub
        Next
        If proportions(stages) <> 1 Then [error] = 3
    End Sub

    '---------------------------------------------------------------- replacing

    ''' <summary>Replaces find by replacement where it stands outside every openMark...closeMark pair.</summary>
    Function ReplaceOutside(ByVal text As String, ByVal find As String, ByVal replacement As String, ByVal openMark As String, ByVal closeMark As String) As String
        Return ReplaceByDepth(text, find, replacement, openMark, closeMark, False)
    End Function

    Function ReplaceTokens(ByVal text As String, ByVal find As String, ByVal replacement As String, ByVal openMark As String, ByVal closeMark As String) As String
        Return ReplaceOutside(text, find, replacement, openMark, closeMark)
    End Function

    Function ReplaceAround(ByVal text As String, ByVal find As String, ByVal replacement As String, ByVal openMark As String, ByVal closeMark As String) As String
        Return ReplaceOutside(text, find, replacement, openMark, closeMark)
    End Function

    ''' <summary>
    ''' Protects find inside every openMark...closeMark pair (a label) by a no-break space, so a
    ''' split at find leaves the label whole.
    ''' </summary>
    Function ReplaceBetween(ByVal text As String, ByVal find As String, ByVal openMark As String, ByVal closeMark As String) As String
        Return ReplaceByDepth(text, find, ChrW(160), openMark, closeMark, True)
    End Function

    Function ReplaceWithin(ByVal text As String, ByVal find As String, ByVal openMark As String, ByVal closeMark As String) As String
        Return ReplaceBetween(text, find, openMark, closeMark)
    End Function

    Private Function ReplaceByDepth(ByVal text As String, ByVal find As String, ByVal replacement As String, ByVal openMark As String, ByVal closeMark As String, ByVal inside As Boolean) As String
        If text Is Nothing OrElse find = "" Then Return text
        Dim result As New Text.StringBuilder
        Dim depth As Integer = 0
        Dim i As Integer = 0
        While i < text.Length
            If openMark <> "" AndAlso String.CompareOrdinal(text, i, openMark, 0, openMark.Length) = 0 Then
                depth += 1 : result.Append(openMark) : i += openMark.Length
            ElseIf closeMark <> "" AndAlso depth > 0 AndAlso String.CompareOrdinal(text, i, closeMark, 0, closeMark.Length) = 0 Then
                depth -= 1 : result.Append(closeMark) : i += closeMark.Length
            ElseIf String.CompareOrdinal(text, i, find, 0, find.Length) = 0 AndAlso (depth > 0) = inside Then
                result.Append(replacement) : i += find.Length
            Else
                result.Append(text(i)) : i += 1
            End If
        End While
        Return result.ToString()
    End Function

    '---------------------------------------------------------------- names and buffers

    ''' <summary>
    ''' Finds name among list(1 To count): count becomes its index less one, or -1 when it is not
    ''' there (so count + 1 is the variable number, 0 for none).
    ''' </summary>
    Sub FindIndex(ByRef list() As String, ByRef count As Integer, ByVal name As String)
        Dim last As Integer = Math.Min(count, If(list Is Nothing, 0, UBound(list)))
        For i As Integer = 1 To last
            If list(i) = name Then count = i - 1 : Exit Sub
        Next
        count = -1
    End Sub

    ''' <summary>The first count variable names of the data sheet (all of them when count is 0 or less).</summary>
    Function GetVariableNames(ByVal count As Integer, ByRef names() As String) As Integer
        CellWriter.RefreshNames()
        Dim n As Integer = If(count > 0, Math.Min(count, ReportSettings.SheetColumnCount), ReportSettings.SheetColumnCount)
        ReDim names(Math.Max(1, n))
        For i As Integer = 1 To n
            names(i) = ReportSettings.Columns(i)
        Next
        Return n
    End Function

    ''' <summary>A fixed-length buffer filled by a file reader, cut at its first null and trimmed.</summary>
    Function TrimBuffer(ByVal buffer As String) As String
        If buffer Is Nothing Then Return ""
        Dim cut As Integer = buffer.IndexOf(ChrW(0))
        Return Trim(If(cut >= 0, buffer.Substring(0, cut), buffer))
    End Function

    Function cEvalGeneralEngineReturnMessage(ByVal buffer As String) As String
        Return TrimBuffer(buffer)
    End Function

    ''' <summary>A field of a value-label file: trimmed, without the quotes around it.</summary>
    Function CleanField(ByVal field As String) As String
        Dim text As String = Trim(If(field, ""))
        If Len(text) >= 2 AndAlso text.StartsWith("""") AndAlso text.EndsWith("""") Then text = Mid(text, 2, Len(text) - 2)
        Return text
    End Function

    ''' <summary>Shows the error that sent the running procedure to its handler.</summary>
    Sub ShowFatalError()
        MsgBox(Err.Number & ": " & Err.Description, MsgBoxStyle.Critical)
    End Sub

End Module
End Namespace
