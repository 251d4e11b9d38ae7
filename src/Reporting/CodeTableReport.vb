Namespace Reporting

''' <summary>
''' Fractional factorial design (procedure 29): the two-level design of the factors of cell 1 in
''' the runs of cell 2 (2^m, a power of 2). The first m factors form the full factorial in
''' standard order (the first changing fastest); each further factor is the product of a word of
''' them, chosen in turn to make the shortest words of the defining relation as long, then as few,
''' as can be (the longest words tried first). The design goes to the data sheet from the column of
''' cell 4, in random order where cell 3 is checked; its generators and defining relation are
''' reported as the two-level analysis (procedure 27) finds them from the design.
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
        Dim words(factors) As Integer
        For j As Integer = m + 1 To factors
            Dim bestLength As Integer = -1, bestCount As Integer = 0
            For word As Integer = runs - 1 To 3 Step -1
                If BitCount(word) < 2 OrElse Array.IndexOf(words, word) >= 0 Then Continue For
                words(j) = word
                Dim shortest As Integer = Integer.MaxValue, count As Integer = 0
                For subset As Integer = 1 To CInt(2 ^ (j - m)) - 1
                    Dim product As Integer = 0
                    For k As Integer = 0 To j - m - 1
                        If (subset >> k And 1) = 1 Then product = product Xor words(m + 1 + k) Xor (1 << (m + k))
                    Next
                    Dim length As Integer = BitCount(product)
                    If length < shortest Then
                        shortest = length
                        count = 0
                    End If
                    If length = shortest Then count += 1
                Next
                If shortest > bestLength OrElse (shortest = bestLength AndAlso count < bestCount) Then
                    bestLength = shortest
                    bestCount = count
                    words(0) = word
                End If
            Next
            words(j) = words(0)
        Next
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
