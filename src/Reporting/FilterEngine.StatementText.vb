' Turns filter conditions into statement text and provides helpers that scan such text one
' character at a time. BuildStatement joins the completed conditions of a filter into its
' Statement field and wraps each joined part in parentheses. CollapseGroups and SplitTopLevel
' track single-quoted runs the same way, so characters inside a run are copied unchanged while
' grouping symbols or term separators outside it are rewritten. StripOuterParentheses and
' CollapseGroups both treat "(", "[" and "]" as openers and ")", "}" and "~" as closers.
' ReplaceOperatorWords rewrites certain quoted tokens to a quoted "~".
Namespace Reporting
Partial Module FilterEngine

    ''' <summary>
    ''' ByRef, so the Statement written here lands on the caller's filter. Conditions are read from
    ''' index 1 to NumConditions, so the array is used 1-based.
    ''' </summary>
    Sub BuildStatement(ByRef filter As ImportModels.FilterType)

        'this sub builds a statement based on a set of defined conditions
        Dim i As Integer
        Dim count As Integer
        Dim combineWord As String
        ' The join word depends only on ConditionCombineType: Union gives "AND" and Intersect
        ' gives "OR".
        If filter.ConditionCombineType = ImportModels.CombineMode.Union Then
            combineWord = "AND"
        ElseIf filter.ConditionCombineType = ImportModels.CombineMode.Intersect Then
            combineWord = "OR"
        End If

        ' Cleared first, so a filter with no complete conditions ends with an empty statement.
        filter.Statement = ""
        For i = 1 To filter.NumConditions

            ' Incomplete conditions are skipped and do not advance count, so the first complete
            ' one is used bare even when earlier entries are incomplete.
            If filter.Conditions(i).ConditionComplete Then
                count = count + 1
                If count = 1 Then
                    filter.Statement = filter.Conditions(i).ConditionString
                Else
                    ' The first part is wrapped only when a second one arrives, so a single
                    ' condition stays unwrapped. Example with complete A, B, C and Union: "A",
                    ' then "(A)AND(B)", then "(A)AND(B)AND(C)". The join word goes in with no
                    ' spaces.
                    If count = 2 Then
                        filter.Statement = "(" + filter.Statement + ")"
                    End If
                    filter.Statement = filter.Statement + combineWord + "(" + filter.Conditions(i).ConditionString + ")"
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Removes one leading opener and one trailing closer from text longer than two characters;
    ''' shorter text is returned as it is.
    ''' </summary>
    Function StripOuterParentheses(ByVal text As String) As String

        Dim length As Integer
        Dim result As String
        Dim ch As String
        Dim openChar As String
        Dim closeChar As String
        Dim wasBalanced As Boolean

        result = text
        length = result.Length
        If length > 2 Then
            ' The balance of the untouched text is recorded first, so the stripping can be undone
            ' when it would break the balance.
            wasBalanced = FormulaParser2.HasBalancedBrackets(result, True)
            ch = Microsoft.VisualBasic.Left(result, 1)
            If ch = "(" Or ch = "[" Or ch = "]" Then
                openChar = ch
                result = Microsoft.VisualBasic.Right(result, length - 1)
            End If
            ch = Microsoft.VisualBasic.Right(result, 1)
            length = result.Length
            ' "~" counts as a closer here, and it is the same symbol that ReplaceOperatorWords
            ' writes for its operator tokens.
            If ch = ")" Or ch = "}" Or ch = "~" Then
                closeChar = ch
                result = Microsoft.VisualBasic.Left(result, length - 1)
            End If
            ' If the input was balanced but the stripped text is not, the removed characters are
            ' put back. An unset openChar or closeChar is Nothing and adds no characters when
            ' concatenated, so only what was actually removed is restored.
            If wasBalanced Then
                If FormulaParser2.HasBalancedBrackets(result, False) = False Then
                    result = openChar + result
                    result = result + closeChar
                End If
            End If
        End If
        Return result

    End Function

    Function CollapseGroups(ByVal text As String) As String

        Dim length As Integer
        Dim ch As String
        Dim bracketDepth As Integer
        Dim quoteCount As Integer
        Dim result As String
        Dim position As Integer
        Dim hasContent As Boolean
        Dim inQuote As Boolean


        result = ""

        length = text.Length
        For position = 1 To length
            ch = Microsoft.VisualBasic.Mid(text, position, 1)
            ' A single quote opens a run. Further quotes before any content raise quoteCount,
            ' quotes after content lower it, and the run ends at zero. Example: "''x''" opens,
            ' rises to 2, then falls to 1 and 0 on the last two quotes. Every single quote is
            ' copied.
            If ch = Chr(39) Then
                If inQuote Then
                    If hasContent = False Then
                        quoteCount = quoteCount + 1
                    Else
                        quoteCount = quoteCount - 1
                    End If
                    If quoteCount = 0 Then
                        inQuote = False
                    End If
                Else
                    inQuote = True
                    quoteCount = 1
                    hasContent = False
                End If
                result = result + Chr(39)
            ElseIf ch = Chr(34) Then
                ' Since bracketDepth stays at zero in this function, double quotes survive only
                ' inside a quoted run.
                If inQuote Or bracketDepth > 0 Then
                    result = result + ch
                End If
            ElseIf ch = "(" Or ch = "[" Or ch = "]" Then
                If inQuote Then
                    result = result + ch
                Else
                    result = result + "@"
                End If
            ElseIf ch = ")" Or ch = "}" Or ch = "~" Then
                If inQuote Then
                    result = result + ch
                Else
                    result = result

                End If
            Else
                If inQuote Then
                    hasContent = True
                    result = result + ch
                Else
                    result = result + ch

                End If
            End If
        Next position

        Return result

    End Function

    ''' <summary>
    ''' Splits text at each DataTypes.TermSeparator that lies outside a single-quoted run, using the
    ''' same quote tracking as CollapseGroups; separators inside quotes stay in the text. The return
    ''' value is the count reported by StringSplitter.ChrSplit, which also fills parts.
    ''' </summary>
    Function SplitTopLevel(ByVal text As String, ByRef parts As String()) As Integer

        Dim length As Integer
        Dim position As Integer
        Dim ch As String
        Dim count As Integer
        Dim quoteCount As Integer
        Dim inQuote As Boolean
        Dim hasContent As Boolean
        Dim result As String

        result = ""


        length = text.Length
        For position = 1 To length
            ch = Microsoft.VisualBasic.Mid(text, position, 1)
            If ch = Chr(39) Then
                If inQuote Then
                    If hasContent = False Then
                        quoteCount = quoteCount + 1
                    Else
                        quoteCount = quoteCount - 1
                    End If
                    If quoteCount = 0 Then
                        inQuote = False
                    End If
                Else
                    inQuote = True
                    quoteCount = 1
                    hasContent = False
                End If
                result = result + Chr(39)
            ElseIf ch = DataTypes.TermSeparator Then
                If inQuote Then
                    result = result + ch
                Else
                    ' The marker is the literal six-letter text vbCrLf, not a line break, and
                    ' ChrSplit is asked to split on that same text.
                    result = result + "vbCrLf"
                End If
            Else
                If inQuote Then
                    hasContent = True
                    result = result + ch
                Else
                    result = result + ch
                End If
            End If
        Next position

        count = StringSplitter.ChrSplit(result, "vbCrLf", parts)
        SplitTopLevel = count
    End Function

    ''' <summary>
    ''' Each token below is built from character codes and matched together with its surrounding
    ''' single quotes, so only a whole quoted token is replaced, and each one becomes a quoted "~".
    ''' The replacements run in order, each on the result of the one before, and Replace compares
    ''' case-sensitively by default.
    ''' </summary>
    Function ReplaceOperatorWords(ByVal text As String) As String

        Dim notEqualText As String
        Dim operatorText As String
        'replace the connected not equals, not equal to, not equals, and not equalto with differunt symbols
        notEqualText = Chr(39) + Chr(61) + Chr(60) + Chr(62) + Chr(39)
        text = Replace(text, notEqualText, Chr(39) + "~" + Chr(39))
        notEqualText = Chr(39) + Chr(33) + Chr(61) + Chr(39)
        text = Replace(text, notEqualText, Chr(39) + "~" + Chr(39))
        notEqualText = Chr(39) + Chr(60) + Chr(62) + Chr(39)
        text = Replace(text, notEqualText, Chr(39) + "~" + Chr(39))
        notEqualText = Chr(39) + Chr(60) + Chr(62) + Chr(61) + Chr(39)
        text = Replace(text, notEqualText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(61) + Chr(60) + Chr(62) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(33) + Chr(61) + Chr(60) + Chr(62) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(105) + Chr(115) + Chr(32) + Chr(110) + Chr(111) + Chr(116) + Chr(32) + Chr(101) + Chr(113) + Chr(117) + Chr(97) + Chr(108) + Chr(32) + Chr(116) + Chr(111) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(105) + Chr(115) + Chr(32) + Chr(110) + Chr(111) + Chr(116) + Chr(32) + Chr(101) + Chr(113) + Chr(117) + Chr(97) + Chr(108) + Chr(32) + Chr(116) + Chr(111) + Chr(61) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(115) + Chr(109) + Chr(97) + Chr(108) + Chr(108) + Chr(32) + Chr(116) + Chr(104) + Chr(97) + Chr(110) + Chr(32) + Chr(61) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(115) + Chr(109) + Chr(97) + Chr(108) + Chr(108) + Chr(32) + Chr(116) + Chr(104) + Chr(97) + Chr(110) + Chr(111) + Chr(114) + Chr(101) + Chr(113) + Chr(117) + Chr(97) + Chr(108) + Chr(116) + Chr(111) + Chr(61) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        operatorText = Chr(39) + Chr(108) + Chr(101) + Chr(115) + Chr(115) + Chr(32) + Chr(116) + Chr(104) + Chr(97) + Chr(110) + Chr(32) + Chr(61) + Chr(39)
        text = Replace(text, operatorText, Chr(39) + "~" + Chr(39))
        Return text

    End Function

End Module
End Namespace
