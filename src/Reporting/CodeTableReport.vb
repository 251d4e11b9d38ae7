Namespace Reporting

''' <summary>
''' Fractional factorial design (procedure 29): the two-level design of the factors of cell 1 in
''' the runs of cell 2 (2^m, a power of 2). The first m factors form the full factorial in
''' standard order (the first changing fastest); each further factor is the product of a word of
''' them, the words chosen together to make the shortest words of the defining relation as long,
''' then as few, as can be (the longest words tried first). The design goes to the data sheet from
''' the column of cell 4, in random order where cell 3 is checked; its generators and defining
''' relation are reported as the two-level analysis (procedure 27) finds them from the design.
''' </summary>
Friend NotInheritable Class CodeTableReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildTable(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        On Error GoTo Failed
        ValueTools.LoadLabels(procedureId, Labels)
        Dim factors As Integer = CInt(MathHelper.ReadDouble(cells(1).Values(0)))
        Dim runs As Integer = CInt(MathHelper.ReadDouble(cells(2).Values(0)))
        Dim m As Integer = 1
        Do While 2 ^ m < runs
            m += 1
        Loop
        If 2 ^ m <> runs OrElse factors < m OrElse factors >= runs OrElse factors > 26 Then
            MsgBox("The runs must be a power of 2 greater than the number of factors (at most 26) and no more than 2 to that number.")
            Exit Sub
        End If
        Dim words(factors) As Integer, best(factors) As Integer
        ChooseWords(m + 1, runs - 1, words, New List(Of Integer), Integer.MaxValue, 0, best, -1, 0, 100000)
        words = best
        Dim signs(runs, factors) As Integer
        Dim names(factors) As String
        Dim design(runs, factors) As Object
        For j As Integer = 1 To factors
            names(j) = ProcedureSteps.FactorLetter(j)
            Dim word As Integer = If(j <= m, 1 << (j - 1), words(j))
            For run As Integer = 1 To runs
                signs(run, j) = If(BitCount((run - 1) And word) Mod 2 = BitCount(word) Mod 2, 1, -1)
                design(run, j) = signs(run, j)
            Next
        Next
        If CInt(cells(3).Values(0)) <> 0 Then ProcedureSteps.ShuffleRuns(design)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "Runs " & runs, "Factors " & factors, HeData, Rulers)
        ProcedureSteps.WriteDesign(names, design, SpecParser.ReadFirstValue(0, CStr(cells(4).Values(0))), HeData)
        Call New ExperimentReport().WriteAliasStructure(procedureId, signs, runs, factors, HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' Tries each word of two or more base factors (below the word of the factor before) for
    ''' factor j and on to the last, keeping in best the words whose defining relation has the
    ''' longest, then fewest, shortest words (the first found of equals); a choice whose relation so
    ''' far has shorter or as many shortest words as the best found is not followed, and after the
    ''' given number of choices (where many factors share few runs) the best found so far is kept.
    ''' </summary>
    Private Shared Sub ChooseWords(ByVal j As Integer, ByVal last As Integer, ByVal words() As Integer, ByVal relation As List(Of Integer), ByVal shortest As Integer, ByVal count As Integer, ByVal best() As Integer, ByRef bestLength As Integer, ByRef bestCount As Integer, ByRef choices As Integer)
        If j = words.Length Then
            words.CopyTo(best, 0)
            bestLength = shortest
            bestCount = count
            Exit Sub
        End If
        For word As Integer = last To 3 Step -1
            If BitCount(word) < 2 Then Continue For
            choices -= 1
            If choices < 0 AndAlso bestLength >= 0 Then Exit Sub
            Dim generator As Integer = word Or 1 << (j - 1)
            Dim added As List(Of Integer) = relation.Select(Function(w) w Xor generator).Concat({generator}).ToList()
            Dim length As Integer = shortest, number As Integer = count
            For Each w As Integer In added
                If BitCount(w) < length Then
                    length = BitCount(w)
                    number = 0
                End If
                If BitCount(w) = length Then number += 1
            Next
            If length < bestLength OrElse (length = bestLength AndAlso number >= bestCount) Then Continue For
            words(j) = word
            ChooseWords(j + 1, word - 1, words, relation.Concat(added).ToList(), length, number, best, bestLength, bestCount, choices)
        Next
    End Sub

    Private Shared Function BitCount(ByVal value As Integer) As Integer
        Dim count As Integer = 0
        Do While value <> 0
            count += value And 1
            value >>= 1
        Loop
        Return count
    End Function

End Class

End Namespace
