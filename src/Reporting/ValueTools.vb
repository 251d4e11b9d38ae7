Namespace Reporting
''' <summary>
''' The text table of a procedure: its titles, headings, labels and messages, read by number from
''' the program's unshipped text. Each entry reads as a placeholder naming the procedure and the
''' entry, such as ['12:48'], in the manner of StringTable.
''' </summary>
Partial Module ValueTools

    ''' <summary>
    ''' This is the highest index of every text table, so each table holds 1000 entries, 0 to 999.
    ''' </summary>
    Private Const LastText As Integer = 999

    ''' <summary>Fills texts(0 To 999) with the placeholders of procedure procedureId.</summary>
    Sub LoadLabels(ByVal procedureId As Integer, ByRef texts() As String)
        ' ReDim without Preserve drops whatever array the caller passed in. texts therefore always
        ' comes back new and sized 0 to LastText, whatever its old length, and even if it was
        ' Nothing.
        ReDim texts(LastText)
        For i As Integer = 0 To LastText
            ' Each entry is built from the two integers only, so procedure 85, entry 7 gives
            ' ['85:7'], and the same pair always gives the same text.
            texts(i) = "['" & procedureId & ":" & i & "']"
        Next
    End Sub

    ''' <summary>
    ''' Every loader from here to the end of the module forwards its arguments unchanged to
    ''' LoadLabels, so the name chosen picks no different table. LoadTitles(85, t) and
    ''' LoadMessages(85, t) fill t with identical placeholders.
    ''' </summary>
    Sub FillLabels(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub GetAnalysisTitles(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub GetStaticTitle(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub InitializeNotes(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub InitializeSectionNames(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub InitializeStrings(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadCaptions(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadCategoryNames(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadColumnHeaders(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadColumnLabels(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadDescriptions(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadHeaders(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadInstructions(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadLabelNames(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadLabelTexts(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    ''' <summary>
    ''' Messages come back as placeholders too, so any text shown from this table is the bracketed
    ''' id pair, such as ['85:3'].
    ''' </summary>
    Sub LoadMessages(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadPhrases(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadProcStrings(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadProcedureLabels(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadProcedureText(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadReportTexts(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadRowLabels(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadSectionNames(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadStrings(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadTermNames(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    Sub LoadTitles(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

    ''' <summary>
    ''' A new kind of text table added to this module keeps the same entry form only if it also
    ''' calls LoadLabels.
    ''' </summary>
    Sub ReadLabels(ByVal procedureId As Integer, ByRef texts() As String)
        LoadLabels(procedureId, texts)
    End Sub

End Module
End Namespace
