' Works out the effect structure of a two-level design whose columns sit in Matrix, passing
' results between methods through shared class fields. ValidateParameters sets DefaultLevels,
' which BuildEffectTable reads. BuildEffectTable labels every product of the base columns with a
' letter word and finds which product each remaining column repeats, storing those words in Names.
' CollectWords reads Names and CellLimit. Any failure stores a string-table message in
' ErrorMessage and leaves the method early.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

#Region " Private Variables "
#End Region

#Region " MCAR "

    Private Sub BuildEffectTable()
        ' With one replicate the base count comes from ValidateParameters; otherwise every one of
        ' the Offset columns is a base column and CellLimit becomes zero.
        If Replicates = 1 Then
            EffectiveLevels = DefaultLevels
        Else
            EffectiveLevels = Offset
        End If
        CellLimit = Offset - EffectiveLevels
        ' The number of non-empty products of the base columns, e.g. 3 base levels give 2^3 - 1 =
        ' 7 terms.
        TotalColumns = ( _
                      CInt(Math.Pow(2.0R, CDbl(EffectiveLevels)) - 1.0R))
        Codes = New String(TotalColumns + 1) {}

        CharIndex = 0
        RowCounter = 0
        Codes(0) = StringTable.GetString(50054)
        ' Builds the words in binary order, so that the letters of Codes(k) are the set bits of k:
        ' A, B, AB, C, AC, BC, ABC. Each new letter is stored and then appended to every word made
        ' before it.
        Do
            If RowCounter Mod 20 = 0 Then
                ProgressReporter.DoEvents()
            End If
            RowCounter = RowCounter + 1
            '        the kth bit is represented as 2^(k-1), i.e. 1,2,4,...
            Token = Chr(CharIndex + 65)
            Codes(RowCounter) = Token
            ' The upper bound is evaluated once on entry, so the rising RowCounter only extends
            ' the list and does not lengthen this loop.
            For SignIndex = 1 To RowCounter - 1
                RowCounter = RowCounter + 1
                Codes(RowCounter) = Codes(SignIndex) & Token
            Next
            CharIndex = CharIndex + 1
        Loop While RowCounter < TotalColumns
        Weights = New Double(RowCountN) {}
        LevelNames = New String(CellLimit) {}
        Names = New String(CellLimit) {}
        Adjusted = New Double(LastIndex) {}
        Projections = New Double(TotalColumns) {}
        Sums = New Double(Offset) {}
        Selected = New Integer(TotalColumns) {}
        If TrialCount > 1 Then
            BuildDesignMatrix(HighestBit, Interaction)
        End If

        Coefficients = New Double(RowCountN, TotalColumns) {}
        For RowCounter = 1 To RowCountN
            If RowCounter Mod 10 = 0 Then
                ProgressReporter.DoEvents()
            End If
            ' Each row gets a random weight, so that a weighted column sum acts as a fingerprint
            ' of the whole column.
            Weights(RowCounter) = RandomSource.NextRandom()
            For TermIndex = 1 To TotalColumns
                SignIndex = 1
                WordLength = Len(Codes(TermIndex))
                For CharIndex = 1 To WordLength
                    ' Maps letter A to column 1, B to column 2, and so on. Each -1 in a named
                    ' column flips the sign, giving the product of those columns for this row.
                    Labels = Asc(Mid(Codes(TermIndex), CharIndex, 1)) - 64
                    If Matrix(RowCounter, Labels) = -1 Then
                        SignIndex = -SignIndex
                    End If
                Next
                Coefficients(RowCounter, TermIndex) = SignIndex
                Projections(TermIndex) = Projections(TermIndex) + SignIndex * Weights(RowCounter)
            Next
            For CharIndex = 1 To Offset
                Sums(CharIndex) = Sums(CharIndex) + Weights(RowCounter) * Matrix(RowCounter, CharIndex)
            Next
            If TrialCount > 1 Then
                For CharIndex = 1 To LastIndex
                    SignIndex = Interaction(GroupIndex(RowCounter), CharIndex)
                    Adjusted(CharIndex) = Adjusted(CharIndex) + SignIndex * Weights(RowCounter)
                Next
            End If
        Next
        For CaseIndex = 1 To CellLimit
            CharIndex = CaseIndex + EffectiveLevels
            For TermIndex = 1 To TotalColumns
                ' A column that agrees with a term in every row, or is its negation in every row,
                ' is summed with the same weights in the same order, so its absolute total equals
                ' the term's exactly.
                If Math.Abs(Projections(TermIndex)) = Math.Abs(Sums(CharIndex)) Then
                    ' The matched word plus the column's own letter forms its defining word, e.g.
                    ' "ABC" & "D" gives "ABCD".
                    Names(CaseIndex) = Codes(TermIndex) & Chr(CharIndex + 64)
                    TermIndex = TotalColumns + 10
                End If
            Next
            ' A match leaves TermIndex at TotalColumns + 11, while an unmatched search ends at
            ' TotalColumns + 1.
            If TermIndex < TotalColumns + 10 Then
                ErrorMessage = StringTable.GetString(1020631)
                Exit Sub
            End If
        Next

        Report = ""

        If TrialCount > 1 Then
            Covariances = New Double(RowCountN, RowCountN) {}
            Norms = New Double(LastIndex) {}
            For RowCounter = 1 To RowCountN
                If RowCounter Mod 10 = 0 Then
                    ProgressReporter.DoEvents()
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1020722) & RowCounter)
                    End With
                End If
                For TermIndex = 1 To LastIndex
                    Norms(TermIndex) = Norms(TermIndex) + Interaction(GroupIndex(RowCounter), TermIndex) ^ 2
                Next
            Next

            For RowCounter = 1 To RowCountN
                If RowCounter Mod 2 = 0 Then
                    ProgressReporter.DoEvents()
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1020755) & RowCounter)
                    End With
                End If
                For Index = 1 To RowCountN
                    For TermIndex = 1 To LastIndex
                        ' Sums the products of the two rows' Interaction values over every term,
                        ' each product scaled by that term's squared column total from Norms.
                        Covariances(RowCounter, Index) = Covariances(RowCounter, Index) + CDbl(Interaction(GroupIndex(RowCounter), TermIndex)) * CDbl(Interaction(GroupIndex(Index), TermIndex)) / Norms(TermIndex)
                    Next
                Next
            Next

            Selected = New Integer(TotalColumns) {}
            Flagged = New Integer(TotalColumns) {}
            SelectedCount = 0
            '  figure out which ones conform with the test
            For TermIndex = 1 To TotalColumns
                ProgressReporter.DoEvents()
                With Panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1020788) & TermIndex & StringTable.GetString(325985) & TotalColumns)
                End With
                Correlation = 0.0R
                For RowCounter = 1 To RowCountN
                    For Index = 1 To RowCountN
                        ' Evaluates the quadratic form c'Vc of the term's sign column against
                        ' Covariances.
                        Correlation = Correlation + Coefficients(RowCounter, TermIndex) * Coefficients(Index, TermIndex) * Covariances(RowCounter, Index)
                    Next
                Next
                ' Terms above the threshold are packed into Selected(1..SelectedCount), and
                ' Flagged marks them by term index.
                If Correlation > ReportSettings.Epsilon Then
                    SelectedCount = SelectedCount + 1
                    Selected(SelectedCount) = TermIndex
                    Flagged(TermIndex) = 1
                End If
            Next
        End If
    End Sub

    Private Sub CollectWords()
        ' Sized for every non-empty combination of the CellLimit words, e.g. 3 words allow up to 7
        ' entries.
        Capacity = ( _
            CInt(Math.Pow(2.0R, CDbl(CellLimit)) - 1.0R))
        LevelNames = _
            New String(Capacity) {}
        MaxParts = 0
        For TermIndex = 1 To CellLimit
            If TermIndex Mod 20 = 0 Then
                ProgressReporter.DoEvents()
            End If
            MaxParts = MaxParts + 1
            LevelNames(MaxParts) = Names(TermIndex)
            If MaxParts <= 1 Then
            Else
                ' Only the words that existed before the current name are combined with it, so
                ' each new name yields products with all earlier words and their combinations.
                LoopIndex = MaxParts - 1
                For RowIndex = 1 To LoopIndex
                    Word = _
                        LevelNames(RowIndex) & _
                        Names(TermIndex)
                    StringUtil.Normalize(Word)
                    DataRows = 0
                    ' Looks for the normalized word among all entries so far; setting Stride to
                    ' the bound stops the scan at the first hit.
                    For Stride = 1 To MaxParts
                        If LevelNames(Stride) <> Word Then Continue For
                        DataRows = 1
                        Stride = MaxParts
                    Next
                    ' The Integer flag is treated as a Boolean here: a nonzero value means the
                    ' word is already stored, so it is skipped.
                    If DataRows Then Continue For
                    MaxParts = MaxParts + 1
                    LevelNames(MaxParts) = Word
                Next
            End If
        Next
    End Sub

    Private Sub ValidateParameters()
        DefaultLevels = 0
        ' Finds the k with 2^k equal to runs per replicate. The / is floating division, so a
        ' non-integral ratio never matches, e.g. 16 runs and 2 replicates give 8, so k = 3.
        For CharIndex = 0 To Offset + HighestBit
            If _
                Math.Pow(2.0R, CDbl(CharIndex)) = _
                RowCountN / Replicates Then
                DefaultLevels = CharIndex
                CharIndex = Offset + HighestBit
            End If
        Next
        ' A ratio of 1 yields k = 0, so it is rejected along with the no-match case.
        If DefaultLevels = 0 Then
            ErrorMessage = StringTable.GetString(1020821)
            Exit Sub
        End If
        If CheckCount = 1 Then
            ErrorMessage = StringTable.GetString(1020898)
            Exit Sub
        End If
        If ThirdFactorCount > 0 AndAlso HighestBit = 0 Then
            ErrorMessage = StringTable.GetString(1020989)
            Exit Sub
        End If
    End Sub

#End Region

End Class
End Namespace
