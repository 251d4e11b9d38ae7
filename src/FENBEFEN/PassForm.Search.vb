' Builds per-procedure lists of searchable tokens and runs the category search box on the form.
' ParseParts and ExpandEntry fill a CategoryItem's Message array, read from index 1 onward. The
' tokens come from a message, the procedure title and the keywords of each category rule that
' lists the procedure. ParseParts resets the array and ExpandEntry appends to it, so ParseParts
' must run first on an item. RunSearch scans those arrays in _categoryItems, collects matching
' procedure indexes into _currentProcedure, sets _currentPath and selects node "0". The remaining
' handlers keep the search box placeholder and the hover buttons coloured to match focus and
' pointer position.
Imports Microsoft
Imports TXTextControl
Imports FarPoint.Win.Spread
Imports System.Math
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports Nevron
Imports System.Drawing.Printing
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PassForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces m.Message with three token sets taken from Msg, in order: the pieces between
    ''' separator strings, the words of a copy given an extra replacement, and the words of Msg
    ''' itself after the ReplaceText calls. Each loop continues counting in k, so the sets follow
    ''' one another with no gaps and index 0 stays empty.
    ''' </summary>
    Private Sub ParseParts(ByRef m As ConfidenceLimits.CategoryItem, ByVal Msg As String)

        Dim a() As String
        Dim b() As String
        Dim c() As String
        Dim nwords As Integer
        Dim i As Integer
        Dim k As Integer
        Dim n As Integer
        Dim o As Integer
        Dim WorkString As String

        nwords = StringSplitter.GetWords(Msg, StringTable.GetString(37148), a)
        ' This size is only slack, for example a bound of 6 for 3 pieces; later ReDim Preserve
        ' calls grow the array as each set is added.
        ReDim m.Message(nwords + nwords)
        k = 0
        For i = 1 To nwords
            k = k + 1
            m.Message(k) = a(i)
        Next

        ValueFormatter.ReplaceText(Msg, StringTable.GetString(36888), "")
        ValueFormatter.ReplaceText(Msg, StringTable.GetString(37189), "")
        WorkString = Msg
        ' Only WorkString gets this replacement, so the parse of Msg below can split words
        ' differently from this one.
        ValueFormatter.ReplaceText(WorkString, StringTable.GetString(341362), StringTable.GetString(50054))
        o = StringSplitter.ParseWords(WorkString, b)
        ReDim Preserve m.Message(k + o)
        For i = 1 To o
            k = k + 1
            m.Message(k) = b(i)
        Next

        n = StringSplitter.ParseWords(Msg, c)
        ReDim Preserve m.Message(k + o + n)
        For i = 1 To n
            k = k + 1
            m.Message(k) = c(i)
        Next

        ' Trims the array to exactly k entries; for example 3 pieces, 4 words and 5 words give a
        ' bound of 12.
        ReDim Preserve m.Message(k)

    End Sub

    ''' <summary>
    ''' Appends to item.Message, after its current last entry, the title with one substitution
    ''' applied, the title's words after two more replacements, and keyword tokens from every rule
    ''' whose ProcIds contains procIndex.
    ''' </summary>
    Private Sub ExpandEntry(ByVal procIndex As Integer, ByRef item As ConfidenceLimits.CategoryItem)

        Dim k As Integer = item.Message.GetUpperBound(0)
        Dim n As Integer
        Dim o As Integer
        Dim r As Integer = _categoryRules.GetUpperBound(0)
        Dim Parts(0) As String
        Dim Words(0) As String
        Dim i As Integer
        Dim ri As Integer
        Dim j As Integer
        Dim l As Integer

        ReDim Preserve item.Message(k + 1)
        Dim Title As String = ReportSettings.Procs(procIndex).Title
        Title = Replace(Title, StringTable.GetString(199626), StringTable.GetString(199631))
        k = k + 1
        item.Message(k) = Title
        Title = Replace(Title, StringTable.GetString(352894), StringTable.GetString(50054))
        Title = Replace(Title, StringTable.GetString(1743), StringTable.GetString(50054))
        n = StringSplitter.ParseWords(Title, Parts)

        If n >= 1 Then
            ReDim Preserve item.Message(k + n)
            For i = 1 To n
                k = k + 1
                item.Message(k) = Parts(i)
            Next
        End If

        ' Rules are read from index 1, and the scan stops at the first rule whose Id is zero or
        ' negative, so later entries are never considered.
        For ri = 1 To r
            With _categoryRules(ri)
                If .Id <= 0 Then Exit For
                If .ProcIds.Contains(procIndex) Then
                    n = StringSplitter.GetWords(.Keywords, StringTable.GetString(233992), Parts)
                    If n >= 1 Then
                        o = StringSplitter.ParseWords(.Keywords, Words)
                        ' Space is reserved for the word count and the part count of the keyword
                        ' string plus five, which leaves room for the two marker entries.
                        ReDim Preserve item.Message(k + o + n + 5)
                        ' Marker entries are added before the rule's own tokens when its keyword
                        ' string contains the matching text.
                        If InStr(.Keywords, StringTable.GetString(351409)) > 0 Then
                            k = k + 1
                            item.Message(k) = StringTable.GetString(352901)
                        End If
                        If InStr(.Keywords, StringTable.GetString(130226)) > 0 Then
                            k = k + 1
                            item.Message(k) = StringTable.GetString(352912)
                        End If
                        ' A part containing one separator is split on another string, a part
                        ' containing a second separator is split on a third, and any other part is
                        ' kept whole; every token is trimmed.
                        For j = 1 To n
                            If InStr(Parts(j), StringTable.GetString(352894)) > 0 Then
                                o = StringSplitter.GetWords(Parts(j), StringTable.GetString(233980), Words)
                                ReDim Preserve item.Message(item.Message.GetUpperBound(0) + o)
                                For l = 1 To o
                                    k = k + 1
                                    item.Message(k) = Trim(Words(l))
                                Next
                            ElseIf InStr(Parts(j), StringTable.GetString(1743)) > 0 Then
                                o = StringSplitter.GetWords(Parts(j), StringTable.GetString(341362), Words)
                                ReDim Preserve item.Message(item.Message.GetUpperBound(0) + o)
                                For l = 1 To o
                                    k = k + 1
                                    item.Message(k) = Trim(Words(l))
                                Next
                            Else
                                k = k + 1
                                item.Message(k) = Trim(Parts(j))
                            End If
                        Next
                    End If
                End If
            End With
        Next

        ' Cuts the array back to the last written entry, so its upper bound equals the token
        ' count.
        ReDim Preserve item.Message(k)

    End Sub

    ''' <summary>
    ''' Focuses the combo box and runs the search for its current text.
    ''' </summary>
    Private Sub OnSearchBoxEnter(ByVal sender As Object, ByVal e As EventArgs) Handles btnTextSearch.Click

        CboNavigateCats.Focus()
        RunSearch()

    End Sub

    Private Sub RunSearch()
        ' Text equal to _lastPath is what the box shows as its placeholder, so nothing is searched
        ' and the previous results stay.
        If Trim(CboNavigateCats.Text) = _lastPath Then Exit Sub

        ClearButtons()

        Dim Ws() As String
        Dim NMatches As Integer = 0
        _currentProcedure = ""
        ' ButtonCats and _currentProcedure are reset so that an earlier search leaves nothing
        ' behind.
        ReDim ButtonCats(0)

        Dim nwords As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Match As Integer
        Dim GoTo_ As Integer 'Navigate Cats
        Dim Key As String

        If Trim(CboNavigateCats.Text) <> "" Then
            For i = 1 To ReportSettings.ProcCount
                ' A length above 1 means there is at least one token beyond the unused slot 0.
                If _categoryItems(i).Message.Length > 1 Then
                    Match = 0

                    'Trace Match
                    For j = 1 To _categoryItems(i).Message.Length - 1
                        ' In the first pass, a procedure matches if the whole trimmed query
                        ' appears, ignoring case, inside any one token; for example "alp" matches
                        ' a token "Alpha".
                        If InStr(UCase(_categoryItems(i).Message(j)), UCase(Trim(CboNavigateCats.Text))) > 0 Then
                            Match = 1
                            NMatches = NMatches + 1
                            ' After the first match each index is preceded by a separator from the
                            ' string table, giving a list of procedure numbers.
                            _currentProcedure = _currentProcedure + If(NMatches > 1, StringTable.GetString(37148), "") + CStr(i)
                            Exit For
                        End If
                    Next

                    ' In the second pass, every query word must equal some token exactly, ignoring
                    ' case: "alpha beta" matches the tokens "ALPHA" and "Beta", but it fails as
                    ' soon as one word has no equal token.
                    If Match = 0 Then
                        nwords = StringSplitter.ParseWords(Trim(CboNavigateCats.Text), Ws)
                        For j = 1 To nwords
                            Match = 0
                            For k = 1 To _categoryItems(i).Message.Length - 1
                                If UCase(Ws(j)) = UCase(_categoryItems(i).Message(k)) Then
                                    Match = 1
                                    Exit For
                                End If
                            Next
                            If Match = 0 Then Exit For
                        Next
                        If Match = 1 Then
                            NMatches = NMatches + 1
                            _currentProcedure = _currentProcedure + If(NMatches > 1, StringTable.GetString(37148), "") + CStr(i)
                        End If
                    End If
                End If
            Next
        End If

        Try
            Key = Trim(CboNavigateCats.Text)

            ' A one- or two-character prefix equal to a string-table value is dropped, so a number
            ' typed after it is still read as a procedure index.
            If UCase(Strings.Left(Key, 1)) = StringTable.GetString(352842) Then
                Key = Strings.Right(Key, Key.Length - 1)
            ElseIf UCase(Strings.Left(Key, 2)) = StringTable.GetString(352925) Then
                Key = Strings.Right(Key, Key.Length - 2)
            End If

            ' A numeric key adds that procedure when its Title is set. If CInt or the Procs lookup
            ' throws, the empty Catch keeps only the text matches and the search still finishes.
            If IsNumeric(Key) Then
                GoTo_ = CInt(Key)
                If ReportSettings.Procs(GoTo_).Title IsNot Nothing Then
                    NMatches = NMatches + 1
                    _currentProcedure = _currentProcedure + If(NMatches > 1, StringTable.GetString(37148), "") + CStr(GoTo_)
                End If

            End If

        Catch Ex As Exception

        End Try

        ' The path text wraps the trimmed query in one of two string-table prefixes, depending on
        ' whether anything matched.
        If NMatches > 0 Then
            _currentPath = StringTable.GetString(352930) & Trim(CboNavigateCats.Text) & StringTable.GetString(198336)
        Else
            _currentPath = StringTable.GetString(352971) & Trim(CboNavigateCats.Text) & StringTable.GetString(198336)
        End If

        ' The tree selection is cleared before SelectNode("0") so that no earlier node stays
        ' selected.
        TV1.SelectedNode = Nothing
        ExportMenuItem.Text = StringTable.GetString(352042)
        With Me
            .SelectNode(CStr(0))
        End With
    End Sub

    ''' <summary>
    ''' Focus and hover both turn a button's text black; the other handlers turn it white again once
    ''' the matching condition ends.
    ''' </summary>
    Private Sub OnButtonGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, Button).ForeColor = Color.Black
    End Sub

    Private Sub OnButtonLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' The text stays black while the button still holds focus.
        If Not CType(sender, Button).Focused Then
            CType(sender, Button).ForeColor = Color.White
        End If
    End Sub

    Private Sub OnButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, Button).ForeColor = Color.Black
    End Sub

    Private Sub OnButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs)

        Dim Rctngl As Rectangle = CType(sender, Button).Bounds
        ' Bounds is in the parent's client coordinates, so the cursor is converted to the same
        ' space, and the text stays black while the pointer is still over the button.
        If Not Rctngl.Contains(CType(sender, Button).Parent.PointToClient(Cursor.Position)) Then
            CType(sender, Button).ForeColor = Color.White
        End If

    End Sub

    ''' <summary>
    ''' On leaving, empty text or text equal to _lastPath is shown as _lastPath in the dimmed
    ''' colour, acting as a placeholder.
    ''' </summary>
    Private Sub ShowPlaceholderIfEmpty(ByVal sender As Object, ByVal e As EventArgs) Handles CboNavigateCats.Leave

        If CboNavigateCats.Text = "" Or Trim(CboNavigateCats.Text) = _lastPath Then
            CboNavigateCats.Text = _lastPath
            CboNavigateCats.ForeColor = SystemColors.ControlDark
        Else
            CboNavigateCats.ForeColor = SystemColors.ControlText
        End If

    End Sub

    Private Sub UpdatePlaceholderColor(sender As Object, e As EventArgs) Handles CboNavigateCats.Enter, CboNavigateCats.TextChanged

        ' The dimmed colour is used only while the text equals _lastPath and the box lacks focus;
        ' typing or entering the box switches to normal text colour.
        If CboNavigateCats.Text = _lastPath And Not CboNavigateCats.Focused Then
            CboNavigateCats.ForeColor = SystemColors.ControlDark
        Else
            CboNavigateCats.ForeColor = SystemColors.ControlText
        End If
    End Sub

    ''' <summary>
    ''' Members start at 1, so a variable left at its default of 0 holds none of them.
    ''' </summary>
    Private Enum SettingsState
        Primary = 1
        Secondary = 2
        Tertiary = 3
    End Enum

End Class
End Namespace
