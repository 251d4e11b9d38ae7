Namespace Reporting
''' <summary>
''' Turns the program's numbers, settings and names into report text. A format is a .NET number
''' format the program builds ("0.000") or takes from a setting; -1.7E+308, the missing number,
''' prints as nothing.
''' </summary>
Partial Module ValueFormatter

    ''' <summary>
    ''' The text of a value under format. A number prints with the format (general when there is
    ''' none) and the missing number as ""; text prints as it is. Called with a precision flag
    ''' (a number) in place of the format and a setting as the value, it gives the format that the
    ''' setting names (GetFormat); called with True or False, it quotes the value (Quote).
    ''' </summary>
    Function FormatValue(ByVal value As Object, Optional ByVal format As Object = Nothing) As String
        If TypeOf format Is Boolean Then Return Quote(CStr(value), CBool(format))
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If TypeOf value Is String Then
            If format IsNot Nothing AndAlso Not TypeOf format Is String AndAlso IsNumeric(format) Then Return GetFormat(value, CInt(format))
            Return CStr(value)
        End If
        If TypeOf value Is Boolean OrElse TypeOf value Is Date OrElse Not IsNumeric(value) Then Return CStr(value)
        Dim x As Double = CDbl(value)
        If x = -1.7E+308 Then Return ""
        Dim pattern As String = If(format Is Nothing, "", CStr(format))
        ' A format hidden in the string table reads as its placeholder, which would print no
        ' digits; the number takes the general format instead.
        If pattern = "" OrElse StringTable.IsPlaceholder(pattern) Then Return Microsoft.VisualBasic.Format(value)
        Return Microsoft.VisualBasic.Format(value, pattern)
    End Function

    ''' <summary>
    ''' The number format a decimals setting names ("3" gives "0.000", 0 gives "0"); any other
    ''' setting is a format already. The precision flag (0 double, 2 single) leaves it as it is.
    ''' </summary>
    Function GetFormat(ByVal setting As Object, ByVal precision As Integer) As String
        Return ReportTypes.NumberFormatFor(CStr(If(setting, "")))
    End Function

    Function FormatSetting(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function GetFormatString(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function GetNumberFormat(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function DecimalFormat(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function BuildFormat(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function GetFormatCode(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function FormatOption(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    Function FormatCode(ByVal setting As Object, ByVal precision As Integer) As String
        Return GetFormat(setting, precision)
    End Function

    ''' <summary>FormatValue with a flag: a precision flag gives a format, True or False quotes.</summary>
    Function FormatLabel(ByVal value As Object, ByVal flag As Object) As String
        Return FormatValue(value, flag)
    End Function

    Function FormatText(ByVal value As Object, ByVal flag As Object) As String
        Return FormatValue(value, flag)
    End Function

    ''' <summary>The format setting in cells(index) as a format.</summary>
    Sub FindVarSetting(ByVal index As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef format As String)
        format = GetFormat(cells(index).Values(0), 0)
    End Sub

    Sub ReadFormat(ByVal index As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef format As String)
        FindVarSetting(index, cells, format)
    End Sub

    '---------------------------------------------------------------- numbers in report cells

    ''' <summary>A number under format, or in scientific notation once its size reaches limit.</summary>
    Function FormatNumber(ByVal limit As Double, ByVal value As Double, ByVal format As String) As String
        If value <> -1.7E+308 AndAlso Math.Abs(value) >= limit Then Return Microsoft.VisualBasic.Format(value, "0.000E+00")
        Return FormatValue(value, format)
    End Function

    Function FormatScaled(ByVal limit As Double, ByVal value As Double, ByVal format As String) As String
        Return FormatNumber(limit, value, format)
    End Function

    ''' <summary>
    ''' A bar of asterisks for a size (an absolute residual): width long for the largest size in
    ''' range (the larger of |Min| and |Max|) and in proportion below it.
    ''' </summary>
    Function FormatBar(ByVal value As Double, ByRef range As CategoryModels.MinMaxType, ByVal width As Integer) As String
        Dim largest As Double = Math.Max(Math.Abs(range.Min), Math.Abs(range.Max))
        If largest <= 0 OrElse value = -1.7E+308 Then Return ""
        Return New String("*"c, CInt(Math.Max(0, Math.Min(width, Math.Round(width * value / largest)))))
    End Function

    Function FormatMagnitude(ByVal value As Double, ByRef range As CategoryModels.MinMaxType, ByVal width As Integer) As String
        Return FormatBar(value, range, width)
    End Function

    ''' <summary>
    ''' A value with its percent of total: pctValue is the percent, pctText the value under the
    ''' format numbered valueFormat and the percent under percentFormat, in brackets.
    ''' </summary>
    Sub ComputePercent(ByVal total As Double, ByVal value As Double, ByVal decimals As Integer, ByVal valueFormat As Integer, ByVal percentFormat As Integer, ByRef pctValue As Double, ByRef pctText As String)
        pctValue = If(total <> 0 AndAlso value <> -1.7E+308, 100 * value / total, -1.7E+308)
        Dim percent As String = If(pctValue = -1.7E+308, "", Math.Round(pctValue, Math.Max(0, decimals)).ToString() & "%")
        pctText = FormatValue(value, ReportSettings.FormatStrings(valueFormat)) & If(percent = "", "", " " & StringTable.GetString(49370) & percent & StringTable.GetString(36888))
    End Sub

    ''' <summary>The text of a category value; labelOption 0 gives it in general format.</summary>
    Function FormatCategory(ByVal labelOption As Integer, ByVal value As Object) As String
        Return Trim(FormatValue(value))
    End Function

    '---------------------------------------------------------------- quoting

    ''' <summary>Text in double quotes, or in single quotes with singleQuotes.</summary>
    Function Quote(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Dim mark As String = If(singleQuotes, "'", ChrW(34))
        Return mark & text & mark
    End Function

    Function QuoteText(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatName(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatFileName(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatMessage(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatTerm(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatCount(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatNumberText(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function FormatPath(ByVal text As String, ByVal singleQuotes As Boolean) As String
        Return Quote(text, singleQuotes)
    End Function

    Function QuoteNumber(ByVal value As Double, ByVal singleQuotes As Boolean) As String
        Return Quote(FormatValue(value), singleQuotes)
    End Function

    '---------------------------------------------------------------- replacing and joining text

    ''' <summary>Replaces every find in text by replacement, in text itself too, and returns the result.</summary>
    Function ReplaceText(ByRef text As String, ByVal find As String, ByVal replacement As String) As String
        If text Is Nothing Then text = ""
        If find <> "" Then text = Replace(text, find, If(replacement, ""), 1, -1, CompareMethod.Binary)
        Return text
    End Function

    Function ReplaceAll(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
        Return ReplaceText(text, find, replacement)
    End Function

    Function ReplaceWord(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
        Return ReplaceText(text, find, replacement)
    End Function

    Function ReplaceString(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
        Return ReplaceText(text, find, replacement)
    End Function

    Function ReplaceSymbol(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
        Return ReplaceText(text, find, replacement)
    End Function

    ''' <summary>Removes every occurrence of remove from text.</summary>
    Sub TrimText(ByRef text As String, ByVal remove As String)
        ReplaceText(text, remove, "")
    End Sub

    Function StripMarkers(ByVal text As String, ByVal openMark As String, ByVal closeMark As String) As String
        ReplaceText(text, openMark, "")
        Return ReplaceText(text, closeMark, "")
    End Function

    ''' <summary>
    ''' A label with token replaced by replacement: the variable name in a transformation such as
    ''' log(X). An empty token stands for X.
    ''' </summary>
    Function ResolveLabel(ByVal start As Integer, ByVal label As String, ByVal token As String, ByVal replacement As String) As String
        Return ReplaceText(label, If(token = "", "X", token), replacement)
    End Function

    Function JoinText(ByVal text As String, ByVal label As String, ByVal value As String, Optional ByVal suffix As String = "") As String
        Return text & label & value & suffix
    End Function

    ''' <summary>Text without separator at its start or end.</summary>
    Function TrimSeparator(ByVal separator As String, ByVal text As String) As String
        If separator = "" OrElse text Is Nothing Then Return text
        Do While text.StartsWith(separator) : text = text.Substring(separator.Length) : Loop
        Do While text.EndsWith(separator) : text = text.Substring(0, text.Length - separator.Length) : Loop
        Return text
    End Function

    ''' <summary>How often target occurs in text.</summary>
    Sub CountOccurrences(ByVal text As String, ByVal target As String, ByRef count As Integer)
        count = 0
        If target = "" OrElse text Is Nothing Then Exit Sub
        Dim at As Integer = InStr(text, target)
        Do While at > 0
            count += 1
            at = InStr(at + Len(target), text, target)
        Loop
    End Sub

    '---------------------------------------------------------------- splitting labels and lines

    ''' <summary>
    ''' Splits a label for two heading lines: after the first separator when one is given and
    ''' found, else after the last blank in its first 12 characters (or at the 12th).
    ''' </summary>
    Sub SplitLabel(ByVal separator As String, ByVal label As String, ByRef part1 As String, ByRef part2 As String)
        Dim at As Integer = If(separator <> "", InStr(label, separator), 0)
        If at > 0 Then
            part1 = Left(label, at + Len(separator) - 1)
        Else
            at = InStrRev(Left(label, 12), " ")
            part1 = Left(label, If(at > 1, at - 1, 12))
        End If
        part2 = Trim(Mid(label, Len(part1) + 1))
    End Sub

    ''' <summary>Splits a column heading in two at the blank nearest its middle; one word stays in part1.</summary>
    Sub SplitHeader(ByVal label As String, ByRef part1 As String, ByRef part2 As String)
        Dim text As String = Trim(label)
        Dim best As Integer = 0
        For i As Integer = 1 To Len(text)
            If Mid(text, i, 1) = " " AndAlso (best = 0 OrElse Math.Abs(i - Len(text) / 2) < Math.Abs(best - Len(text) / 2)) Then best = i
        Next
        If best = 0 Then part1 = text : part2 = "" : Exit Sub
        part1 = Trim(Left(text, best - 1))
        part2 = Trim(Mid(text, best + 1))
    End Sub

    ''' <summary>Wraps text into lines(1 To count) of at most width characters, breaking at blanks.</summary>
    Sub SplitString(ByVal width As Integer, ByVal text As String, ByRef count As Integer, ByRef lines() As String)
        Dim found As New List(Of String)
        Dim rest As String = RTrim(If(text, ""))
        width = Math.Max(1, width)
        Do While Len(rest) > width
            Dim cut As Integer = InStrRev(Left(rest, width + 1), " ")
            If cut <= 1 Then cut = width + 1
            found.Add(RTrim(Left(rest, cut - 1)))
            rest = LTrim(Mid(rest, cut))
        Loop
        If rest <> "" OrElse found.Count = 0 Then found.Add(rest)
        count = found.Count
        ReDim lines(count)
        For i As Integer = 1 To count
            lines(i) = found(i - 1)
        Next
    End Sub

    Sub WrapText(ByVal width As Integer, ByVal text As String, ByRef count As Integer, ByRef lines() As String)
        SplitString(width, text, count, lines)
    End Sub

    Sub SplitText(ByVal width As Integer, ByVal text As String, ByRef count As Integer, ByRef lines() As String)
        SplitString(width, text, count, lines)
    End Sub

    '---------------------------------------------------------------- lists of variables

    ''' <summary>The names of the variables varNos(1 To count) in a list.</summary>
    Function VarName(ByVal count As Integer, ByRef varNos() As Integer) As String
        Return CellWriter.BuildVariableList(count, varNos, 0, 0, 0)
    End Function

    ''' <summary>The names(selected(i) + 1) for i from 0 to count - 1, joined as a variable list.</summary>
    Function BuildListString(ByVal count As Integer, ByRef names() As String, ByRef selected() As Integer, ByVal quoteNames As Boolean, ByVal singleQuotes As Boolean) As String
        Dim parts As New List(Of String)
        For i As Integer = 0 To count - 1
            Dim name As String = names(selected(i) + 1)
            parts.Add(If(quoteNames, Quote(name, singleQuotes), name))
        Next
        Return String.Join(StringTable.GetString(50054), parts)
    End Function

End Module

''' <summary>The formatting that regression messages call under this name.</summary>
Module NumberFormatter

    Function FormatValue(ByVal value As Object, ByVal format As Object) As String
        Return ValueFormatter.FormatValue(value, format)
    End Function

    Function JoinText(ByVal text As String, ByVal label As String, ByVal value As String, ByVal suffix As String) As String
        Return ValueFormatter.JoinText(text, label, value, suffix)
    End Function

End Module

''' <summary>Notes on an analysis panel.</summary>
Module RichTextHelper

    Sub AppendNote(ByVal box As RichTextBox, ByVal text As String)
        NoteWriter.AppendText(box, text)
    End Sub

End Module
End Namespace
