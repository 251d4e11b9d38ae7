' Computes a tie-corrected Kruskal-Wallis H statistic, and builds the label, truth-table and
' formula arrays that describe the terms of a factorial model, along with small index helpers for
' walking its cells. BuildLabelTable fills labels and a truth table of character codes, and
' DeriveFormulas then reads that table and releases it. ComputeCombinations builds its own labels,
' degrees of freedom and formulas from the bit patterns of term numbers, and ResolveLabelIndex
' looks up a formula's stem among those formulas. The weighted-sum, radix-decomposition and
' counter routines convert between cell positions and flat indices, and the two Update routines
' collect distinct factor values from data rows through FindValue. All state passes through ByRef
' arrays that are mostly 1-based, with column 0 of labels holding the term name.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Module TableBuilder

    ''' <summary>
    ''' Pools every group's values and ranks them, with tied values sharing the mean of their
    ''' positions. It returns H = 12/(N(N+1)) times the sum over groups of (R - n(N+1)/2)^2/n,
    ''' divided by 1 - sum(t^3 - t)/(N^3 - N). Example: groups {1,2} and {3,3} give ranks 1, 2, 3.5
    ''' and 3.5, so the rank sums are 3 and 7 against an expected 5 each. That gives 12/20 times (2
    ''' + 2) = 2.4, and the tie of two gives 1 - 6/60 = 0.9, so H is about 2.667.
    ''' </summary>
    Public Sub KruskalWallisStatistic(ByRef groupCount As Integer, ByRef values(,) As Double, ByRef groupSizes() As Double, ByRef statistic As Double)

        Dim i, j As Integer

        ' Element 0 accumulates the total N, while elements 1 to groupCount hold each group's size
        ' as an integer.
        Dim counts(groupCount) As Integer
        Dim tieSum As Double, k, total As Integer, prevValue As Double
        Dim tieCount As Integer, tieGroups As Integer
        Dim rankSums() As Double
        Dim ranks() As Double, order() As Integer, groupOf() As Integer
        Dim totalPlusOne As Integer, rankSum As Double, pooled() As Double
        Dim denominator As Double
        For i = 1 To groupCount
            counts(i) = CInt(groupSizes(i))
            counts(0) = counts(0) + groupSizes(i)
        Next i
        ' The order of values inside a group has no effect on the rank sums below, because every
        ' value is ranked against the whole pool.
        MatrixPrinter.SortRowValues(groupCount, counts, values)
        ' These three parallel arrays are indexed by pooled position 1..N: the value, a
        ' permutation that RankIndices reorders, and the group the value came from.
        ReDim pooled(counts(0))
        ReDim order(counts(0))
        ReDim groupOf(counts(0))
        total = 0
        For i = 1 To groupCount
            For j = 1 To counts(i)
                total = total + 1
                pooled(total) = values(i, j)
                order(total) = total
                groupOf(total) = i
            Next j
        Next i
        ' The loop after this treats order(i) as the pooled position of the i-th smallest value,
        ' so rank i is assigned to position order(i).
        ArraySorter.RankIndices(total, pooled, order)
        ReDim ranks(total)
        ' Starting one below the smallest value makes the first comparison fail, which opens the
        ' first run with tieCount 1 and rankSum 1. Before that, tieCount and rankSum rely on their
        ' default of zero.
        prevValue = pooled(order(1)) - 1
        tieSum = 0
        tieGroups = 0
        For i = 1 To total
            j = order(i)
            ranks(j) = i
            ' A value equal to the previous one extends the current run, and rankSum collects the
            ' positions; a run at positions 3 and 4 sums to 7 and averages 3.5.
            If pooled(j) = prevValue Then
                tieCount = tieCount + 1
                rankSum = rankSum + i
                ' A run still open at the last position never meets a new value, so it is closed
                ' here. The run covers positions i back to i - tieCount + 1, which is why k starts
                ' at 0.
                If i = total Then
                    If tieCount > 1 Then
                        rankSum = rankSum / tieCount
                        For k = 0 To tieCount - 1
                            ranks(order(i - k)) = rankSum
                        Next k
                        tieGroups = tieGroups + 1
                        ' Each tied run of size t adds t^3 - t, written as t(t^2 - 1); a run of 2
                        ' adds 6 and a run of 3 adds 24.
                        tieSum = tieSum + tieCount * (tieCount * tieCount - 1.0)
                    End If
                End If
            Else
                ' A new value closes the previous run, which occupies positions i - 1 back to i -
                ' tieCount; a run of one keeps its plain rank.
                If tieCount > 1 Then
                    rankSum = rankSum / tieCount
                    For k = 1 To tieCount
                        ranks(order(i - k)) = rankSum
                    Next k
                    tieSum = tieSum + tieCount * (tieCount * tieCount - 1.0)
                    tieGroups = tieGroups + 1
                End If
                tieCount = 1
                prevValue = pooled(j)
                rankSum = i
            End If
        Next i
        ReDim rankSums(groupCount)
        statistic = 0
        totalPlusOne = total + 1
        ' This is N^3 - N, the largest possible tie sum, which is reached only when all N values
        ' are equal.
        denominator = total * (total * total - 1.0)
        For i = 1 To total
            rankSums(groupOf(i)) = rankSums(groupOf(i)) + ranks(i)
        Next i
        For i = 1 To groupCount
            ' Each group adds the squared gap between its rank sum and the expected n(N+1)/2,
            ' scaled by 1/n, so groupSizes must be nonzero.
            statistic = statistic + (rankSums(i) - groupSizes(i) * totalPlusOne / 2) ^ 2 / groupSizes(i)
        Next i
        statistic = statistic * 12 / total / totalPlusOne
        ' When every value ties, the correction factor is zero, so H is set to 0 instead of being
        ' divided by it. Otherwise H is divided by the factor, which raises it when ties exist.
        If Math.Abs(tieSum - denominator) > 0.0001 Then
            statistic = statistic / (1 - tieSum / denominator)
        Else
            statistic = 0
        End If

    End Sub

    ''' <summary>
    ''' Builds term labels by doubling: each new factor letter is added as its own row and then
    ''' appended to every earlier row, so factors A, B and C give A, B, AB, C, AC, BC, ABC. A factor
    ''' named by nestedFactors adds a single row instead, with the previous label placed between the
    ''' string-table delimiters 37189 and 36888. A final row after rowCount gets a residual label.
    ''' truthTable then receives, for each row and column, a character code for 1, 0 or a lowercase
    ''' factor letter.
    ''' </summary>
    Public Sub BuildLabelTable(ByRef factorCount As Integer, ByRef columnCount As Integer, ByRef rowCount As Integer, ByRef lastRow As Integer, ByRef truthTable(,) As Integer, ByRef labels(,) As String, ByRef nestedFactors() As Integer, ByRef flags() As Integer, ByRef factors() As Factors.FactorType)

        '^^^^^^^^^^^
        '    This subroutine generates the truth table

        Dim ch As String
        Dim row As Integer
        Dim term As String
        Dim part As String
        Dim factorIndex As Integer
        Dim letter As String
        Dim labelRow, pos, inside As Integer
        Dim openPos, letterPos, closePos, k, length As Integer

        '^^^^^^^^^^^^^^^^
        '    CALCULATE THE NUMBER OF RECORDS FOR THE BOOLEAN TRUTH TABLE
        rowCount = CInt(2 ^ factorCount)
        ' Sized for 2^factorCount rows plus a spare. rowCount is overwritten below with the number
        ' of rows actually made, which is smaller when nested factors add single rows.
        ReDim truthTable(rowCount + 1, columnCount)
        ReDim labels(rowCount + 1, 0)
        '^^^^^^^^^^^^^^^^^^^^^
        '    GENERATE BOOLEAN EXPRESSIONS FOR EACH VARIABLE
        row = 0
        ' Do...Loop While runs the body at least once, so a factorCount of 0 still yields the
        ' single row A; factorIndex starts at its default of 0, which maps to A.
        Do
            row = row + 1
            term = CStr(Chr(factorIndex + Asc("A")))
            labels(row, 0) = term
            ' nestedFactors holds 1-based factor numbers, and adding Asc of the character before A
            ' maps 1 to A. With nestedFactors(1) = 2, the letter B wraps the preceding label A in
            ' the two delimiters.
            If term = CStr(Chr(nestedFactors(1) + Asc("@"))) Then
                term = term & StringTable.GetString(37189) & labels(row - 1, 0) & StringTable.GetString(36888)
                labels(row, 0) = term
            ElseIf term = CStr(Chr(nestedFactors(2) + Asc("@"))) Then
                part = labels(row - 1, 0)
                ArraySorter.SortText(part)
                letter = StringTable.GetString(36888)
                ValueFormatter.TrimText(part, letter)
                letter = StringTable.GetString(37189)
                ValueFormatter.TrimText(part, letter)
                term = term & StringTable.GetString(37189) & part & StringTable.GetString(36888)
                labels(row, 0) = term
            Else
                ' The bound row - 1 is evaluated once, before the loop, so rows appended inside
                ' the loop are not revisited. Example: with A, B and AB present, row 4 holds C and
                ' this loop adds rows 5 to 7 as AC, BC and ABC.
                For k = 1 To row - 1
                    row = row + 1
                    labels(row, 0) = labels(k, 0) & term
                Next k
            End If
            factorIndex = factorIndex + 1
        Loop While factorIndex < factorCount

        ' lastRow is an extra row after the model terms, and it is labeled below with the residual
        ' term.
        rowCount = row
        lastRow = row + 1
        ReDim flags(lastRow)
        ' Labels with a delimited group are reordered so that plain letters come first and the
        ' delimited part, delimiters included, comes last. A label of B, a delimited A, then C
        ' becomes BC followed by the delimited A.
        For labelRow = 1 To rowCount
            If InStr(labels(labelRow, 0), StringTable.GetString(37189)) > 0 Then
                length = Len(labels(labelRow, 0))
                part = ""
                term = ""
                inside = 0
                For pos = 1 To length
                    ch = Mid(labels(labelRow, 0), pos, 1)
                    If ch = StringTable.GetString(37189) Then
                        inside = 1
                        term = term & ch
                    ElseIf ch = StringTable.GetString(36888) Then
                        term = term & ch
                        inside = 0
                    ElseIf inside = 0 Then
                        part = part & ch
                    Else
                        term = term & ch
                    End If
                Next pos
                labels(labelRow, 0) = part & term
            End If
        Next labelRow
        ' The residual label starts from the last term's label, which is reordered by SortText and
        ' passed through TrimText with each delimiter. It is then wrapped between string-table
        ' entry 907272 and the closing delimiter.
        part = labels(rowCount, 0)
        ArraySorter.SortText(part)
        letter = StringTable.GetString(36888)
        ValueFormatter.TrimText(part, letter)
        letter = StringTable.GetString(37189)
        ValueFormatter.TrimText(part, letter)
        term = StringTable.GetString(907272) & part & StringTable.GetString(36888)
        labels(lastRow, 0) = term
        ' Columns 1 to columnCount - 1 test factor letters. The last column tests string-table
        ' entry 180486, the entry ComputeCombinations uses as the residual label, and it reads
        ' factors(columnCount), so factors must extend that far.
        For row = 1 To lastRow
            For factorIndex = 1 To columnCount
                If factorIndex < columnCount Then
                    letter = Chr(factorIndex + Asc("@"))
                Else
                    letter = StringTable.GetString(180486)
                End If
                openPos = InStr(labels(row, 0), StringTable.GetString(37189))
                letterPos = InStr(labels(row, 0), letter)
                closePos = InStr(labels(row, 0), StringTable.GetString(36888))
                ' A letter inside the delimited part, or one whose factor has Fixed of 1 or -1, is
                ' coded as 1, and other present letters as 0. With no delimiters, both delimiter
                ' positions are 0, so the first test fails and Fixed decides.
                If letterPos <> 0 Then
                    If openPos < letterPos And letterPos < closePos Then
                        truthTable(row, factorIndex) = Asc("1")
                    ElseIf Math.Abs(factors(factorIndex).Fixed) = 1 Then
                        truthTable(row, factorIndex) = Asc("1")
                    Else
                        truthTable(row, factorIndex) = Asc("0")
                    End If
                Else
                    ' An absent letter is stored as its lowercase character code, because ASCII
                    ' lowercase letters sit 32 above uppercase. DeriveFormulas later turns these
                    ' codes back into characters.
                    truthTable(row, factorIndex) = 32 + Asc(letter)
                End If
            Next factorIndex
        Next row

    End Sub

    ''' <summary>
    ''' Steps current like an odometer over the active factors, with the highest-numbered factor
    ''' turning fastest. The last active position below its level is incremented, and every later
    ''' position is reset to 1 if active or 0 if not. Example: levels (2, 3) and current (1, 3)
    ''' become (2, 1). When no position can advance, current is left unchanged, so the caller has to
    ''' detect the final combination itself.
    ''' </summary>
    Public Sub AdvanceCombination(ByRef model As Factors.AnalysisModel, ByRef levels() As Integer, ByRef current() As Integer, ByRef active() As Integer)
        Dim j As Integer

        For j = model.FactorCount To 1 Step -1
            If active(j) > 0 Then
                If current(j) < levels(j) Then
                    current(j) = current(j) + 1
                    Dim k As Integer
                    For k = j + 1 To model.FactorCount
                        If active(k) > 0 Then
                            current(k) = 1
                        Else
                            current(k) = 0
                        End If
                    Next k
                    ' Setting the loop variable to 0 ends the For after this pass, because Next
                    ' then steps it below 1.
                    j = 0
                End If
            End If
        Next j

    End Sub

    ''' <summary>
    ''' Folds per-factor offsets into one flat index: offsets(1) plus multipliers(k) * offsets(k)
    ''' for k from 2, and multipliers(1) is never read. Example: offsets 2, 1 and 3 with multipliers
    ''' 4 and 12 for factors 2 and 3 give 2 + 4 + 36 = 42.
    ''' </summary>
    Public Sub ComputeWeightedSum(ByRef count As Integer, ByRef offsets() As Integer, ByRef multipliers() As Integer, ByRef result As Integer)
        Dim k As Integer

        result = offsets(1)
        If count >= 2 Then
            For k = 2 To count
                result = result + multipliers(k) * offsets(k)
            Next k
        End If

    End Sub

    ''' <summary>
    ''' Forms the same sum as ComputeWeightedSum and adds multipliers(1) once, but only when count
    ''' is at least 2; with a single factor the result is just offsets(1).
    ''' </summary>
    Public Sub ComputeWeightedSumWithFirst(ByRef count As Integer, ByRef offsets() As Integer, ByRef multipliers() As Integer, ByRef result As Integer)
        Dim k As Integer

        result = offsets(1)
        If count >= 2 Then
            For k = 2 To count
                result = result + multipliers(k) * offsets(k)
            Next k
            result = result + multipliers(1)
        End If

    End Sub

    '- FROM THE INDEX, EXTRACT THE INDICES OF THE VARIABLES AT EACH DIMENSION

    Public Sub DecomposeIndexByRadix(ByRef index As Integer, ByRef cellCount As Double, ByRef model As Factors.AnalysisModel, ByRef levels() As Integer, ByRef positions() As Integer, ByRef factors() As Factors.FactorType)

        Dim quotient As Double
        Dim k As Integer
        Dim stride As Double

        Dim remainder As Double
        ' Splits the 0-based index into 0-based positions, with the first factor fastest. Each
        ' factor with Fixed above -1 is a digit of radix levels + 1, and cellCount must equal the
        ' product of those radices. Factors with Fixed of -1 or below get 0 and take no share of
        ' cellCount. Example: radices 2 and 3, cellCount 6 and index 4 give remainder 5. Stride 2
        ' then gives position 2 with remainder 1, stride 1 gives position 0, and 0 + 2 * 2 = 4.
        remainder = index + 1
        stride = cellCount
        For k = model.FactorCount To 1 Step -1
            If factors(k).Fixed > -1 Then
                stride = stride / (levels(k) + 1)
                quotient = remainder / stride
                ' Int floors and Math.Sign adds 1 when a fraction remains, so this is the ceiling
                ' of a positive quotient: 2.5 becomes 3 and 2 stays 2.
                positions(k) = CInt(Int(quotient))
                positions(k) = positions(k) + Math.Sign(quotient - positions(k))
                ' Removes the whole strides below this digit, leaving a 1-based remainder for the
                ' next factor, and then the digit is made 0-based.
                remainder = remainder - (positions(k) - 1) * stride
                positions(k) = positions(k) - 1
            Else
                positions(k) = 0
            End If
        Next k

    End Sub

    ''' <summary>
    ''' Works like DecomposeIndexByRadix, but covers every factor with radix levels(k) and uses
    ''' model.CellCount; it takes a 1-based value and gives 1-based positions. Example: levels (2,
    ''' 3), CellCount 6 and value 4 give quotient 2 and position 2 at stride 2, leaving remainder 2,
    ''' then position 2 at stride 1. The check is (2 - 1) + (2 - 1) * 2 + 1 = 4.
    ''' </summary>
    Public Sub DecomposeValueByRadix(ByRef value As Integer, ByRef model As Factors.AnalysisModel, ByRef levels() As Integer, ByRef positions() As Integer)

        Dim quotient As Double
        Dim k As Integer
        Dim stride As Double

        Dim remainder As Double
        remainder = value
        stride = model.CellCount
        For k = model.FactorCount To 1 Step -1
            stride = stride / levels(k)
            quotient = remainder / stride
            positions(k) = CInt(Int(quotient))
            positions(k) = positions(k) + Math.Sign(quotient - positions(k))
            remainder = remainder - (positions(k) - 1) * stride
        Next k

    End Sub

    ''' <summary>
    ''' Cuts the formula at its last separator (string-table entry 433444) and keeps the text before
    ''' it, or keeps the whole formula when there is none. It then searches formulas 1 to termCount
    ''' from the top down, so the highest matching index wins. On a match, label becomes that term's
    ''' name from labels column 0. Otherwise labelIndex stays 0 and label becomes string-table entry
    ''' 907277.
    ''' </summary>
    Public Sub ResolveLabelIndex(ByRef formulaIndex As Integer, ByRef termCount As Integer, ByRef formulas() As String, ByRef labels(,) As String, ByRef labelIndex As Integer, ByRef label As String)
        Dim k As Integer

        label = formulas(formulaIndex)
        For k = Len(label) To 1 Step -1
            If Mid(label, k, 1) = StringTable.GetString(433444) Then
                label = Left(label, k - 1)
                ' Setting k = 0 stops the backward scan at the first separator found, which is the
                ' last one in the string.
                k = 0
            End If
        Next k
        labelIndex = 0
        For k = termCount To 1 Step -1
            If label = formulas(k) Then
                labelIndex = k
                k = 0
                label = labels(labelIndex, 0)
            End If
        Next k
        If labelIndex = 0 Then
            label = StringTable.GetString(907277)
        End If

    End Sub

    ''' <summary>
    ''' Computes ComputeWeightedSum with count taken from model.FactorCount; multipliers(1) is not
    ''' used.
    ''' </summary>
    Public Sub ComputeWeightedSumOfModel(ByRef model As Factors.AnalysisModel, ByRef offsets() As Integer, ByRef multipliers() As Integer, ByRef result As Integer)
        Dim k As Integer

        result = offsets(1)
        If model.FactorCount >= 2 Then
            For k = 2 To model.FactorCount
                result = result + multipliers(k) * offsets(k)
            Next k
        End If

    End Sub

    ''' <summary>
    ''' Adds the row's values for factors 1 and 2 to one shared list in values row 1, counted by
    ''' valueCounts(1). Values already present are skipped, as judged by FindValue with each
    ''' factor's own data type. The second value is checked after the first is added, so equal
    ''' values are stored once. The list grows in steps of 100, and capacity is returned to the
    ''' caller.
    ''' </summary>
    Public Sub UpdateTwoVariableValues(ByRef factorCount As Integer, ByRef capacity As Integer, ByRef factors() As Factors.FactorType, ByRef valueCounts() As Integer, ByRef row() As Object, ByRef values(,) As Object)

        Dim count, found1, found2 As Integer

        Dim first As Object
        Dim second As Object
        first = row(factors(1).Var.VarNo)
        second = row(factors(2).Var.VarNo)
        count = valueCounts(1)
        If count > 0 Then
            found1 = FindValue(first, count, 1, factors(1).Var.DataType, values)
            If found1 = 0 Then
                count = count + 1
                If count > capacity Then
                    capacity = capacity + 100
                    ' ReDim Preserve can only resize the last dimension, so the row bound stays at
                    ' 1 and existing entries survive.
                    ReDim Preserve values(1, capacity)
                End If
                values(1, count) = first
                valueCounts(1) = count
            End If
        Else
            valueCounts(1) = 1
            values(1, 1) = first
            count = 1
        End If
        If count > 0 Then
            found2 = FindValue(second, count, 1, factors(2).Var.DataType, values)
            If found2 = 0 Then
                count = count + 1
                If count > capacity Then
                    capacity = capacity + 100
                    ReDim Preserve values(1, capacity)
                End If
                values(1, count) = second
                valueCounts(1) = count
            End If
        Else
            valueCounts(1) = 1
            values(1, 1) = first
        End If
    End Sub

    ''' <summary>
    ''' For each factor k, adds the row's value to values row k unless FindValue already finds it
    ''' there. Each row thus collects the distinct values seen so far, and valueCounts(k) holds
    ''' their number. All rows share one capacity, which grows by 20 whenever any row outgrows it.
    ''' </summary>
    Public Sub UpdateVariableValues(ByRef factorCount As Integer, ByRef capacity As Integer, ByRef factors() As Factors.FactorType, ByRef valueCounts() As Integer, ByRef row() As Object, ByRef values(,) As Object)

        Dim k, count, found As Integer
        Dim value As Object

        For k = 1 To factorCount
            value = row(factors(k).Var.VarNo)
            count = valueCounts(k)
            If count > 0 Then
                found = FindValue(value, count, k, factors(k).Var.DataType, values)
                If found = 0 Then
                    count = count + 1
                    If count > capacity Then
                        capacity = capacity + 20
                        ' Preserve keeps the first dimension at factorCount and extends every row
                        ' together.
                        ReDim Preserve values(factorCount, capacity)
                    End If
                    values(k, count) = value
                    valueCounts(k) = count
                End If
            Else
                valueCounts(k) = 1
                values(k, 1) = value
            End If
        Next k

    End Sub

    '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
    '    GENERATE THE DIAGNOSTIC EQUATIONS FROM AN ESSENTIAL PRIME IMPLICANT

    Public Sub DeriveFormulas(ByRef model As Factors.AnalysisModel, ByRef factors() As Factors.FactorType, ByRef rowCount As Integer, ByRef factorCount As Integer, ByRef essential() As Integer, ByRef labels(,) As String, ByRef formulas() As String, ByRef flags() As Integer, ByRef truthTable(,) As Integer)

        '^^^^^^^^^^
        '    This subroutine generates the equations of the diagnostic implicants
        Dim text, ch As String
        Dim term As Integer
        Dim k, inside, pos As Integer
        Dim letter As String
        Dim position, factorIndex, length, charPos, missing, other As Integer
        ' One formula per truth-table row; only rows marked 1 in essential receive text, and the
        ' rest stay empty.
        ReDim formulas(rowCount)
        For term = 1 To rowCount
            If essential(term) = 1 Then
                length = Len(labels(term, 0))
                ' Every essential row, term itself included, is scanned from the last row down. A
                ' row whose label contains every non-delimiter character of term's label
                ' contributes to term's formula.
                For other = rowCount To 1 Step -1
                    If essential(other) = 1 Then
                        missing = 0
                        For charPos = length To 1 Step -1
                            letter = Mid(labels(term, 0), charPos, 1)
                            If InStr(letter, StringTable.GetString(37189)) + InStr(letter, StringTable.GetString(36888)) = 0 Then
                                If InStr(labels(other, 0), letter) = 0 Then
                                    missing = 1
                                End If
                            End If
                        Next charPos
                        If missing = 0 Then
                            text = ""
                            ' For each factor absent from term's label, the other row's
                            ' truth-table code is turned back into a character: 1, 0 or a
                            ' lowercase letter.
                            For k = 1 To factorCount
                                If InStr(labels(term, 0), CStr(Chr(k + Asc("@")))) = 0 Then
                                    text = text & CStr(Chr(truthTable(other, k)))
                                End If
                            Next k
                            ' A code string containing string-table entry 5586 drops this row.
                            ' Otherwise the codes pass through TrimText with entry 28070 and are
                            ' followed by the other row's plain letters, with delimited parts
                            ' skipped, and a separator.
                            If InStr(text, StringTable.GetString(5586)) > 0 Then
                                text = ""
                            Else
                                ValueFormatter.TrimText(text, StringTable.GetString(28070))
                                formulas(term) = formulas(term) & text
                                text = labels(other, 0)
                                letter = ""
                                inside = 0
                                pos = 0
                                ' inside is set on the opening delimiter and cleared on the
                                ' closing one, and the delimiters are never copied, so only
                                ' letters outside the delimited part are kept.
                                Do
                                    pos = pos + 1
                                    ch = Mid(text, pos, 1)
                                    If ch = StringTable.GetString(37189) Then
                                        inside = 1
                                    ElseIf ch = StringTable.GetString(36888) Then
                                        inside = 0
                                    End If
                                    If inside = 0 Then
                                        If ch <> StringTable.GetString(36888) And ch <> StringTable.GetString(37189) Then
                                            letter = letter & ch
                                        End If
                                    End If
                                Loop Until pos >= Len(text)
                                ' A label that is wholly delimited leaves letter empty, and then
                                ' no name or separator is appended.
                                If letter > "" Then
                                    formulas(term) = formulas(term) & letter & StringTable.GetString(433444)
                                End If
                            End If
                        End If
                    End If
                Next other
                ' Removes the separator left after the last contributing row.
                If Len(formulas(term)) > 0 Then formulas(term) = Left(formulas(term), Len(formulas(term)) - 1)
            End If
        Next term
        ' flags(rowCount) is always set. Other terms are flagged when their label has a delimited
        ' part, or has a letter whose factor's Fixed is nonzero, which reads as True under Option
        ' Strict Off.
        ReDim flags(rowCount)
        flags(rowCount) = 1
        For term = 1 To model.TermCount
            If labels(term, 0) > "" Then
                If InStr(labels(term, 0), StringTable.GetString(37189)) = 0 Then
                    model.TermLength = Len(labels(term, 0))
                    For position = 1 To model.TermLength
                        factorIndex = Asc(Mid(labels(term, 0), position, 1)) - 64
                        If factors(factorIndex).Fixed Then
                            flags(term) = 1
                            Exit For
                        End If
                    Next position
                Else
                    flags(term) = 1
                End If
            End If
        Next term
        ' This shrinks the caller's truth table through ByRef, so BuildLabelTable must rebuild it
        ' before this runs again.
        ReDim truthTable(0, 0)
    End Sub

    ''' <summary>
    ''' Treats each term number t from 1 to TermCount - 1 as a bit mask, with factor k taking part
    ''' when bit k - 1 is set. This gives each term's letters in factor order and its degrees of
    ''' freedom as the product of levels - 1. Row TermCount is the residual, which keeps what is
    ''' left of ObservationCount - 1. Example: levels 3 and 4, TermCount 4 and 24 observations give
    ''' A 2, B 3, AB 6 and residual 23 - 11 = 12. Each term's formula is then built from the terms
    ''' that contain it.
    ''' </summary>
    Public Sub ComputeCombinations(ByRef model As Factors.AnalysisModel, ByRef factors() As Factors.FactorType, ByRef labels(,) As String, ByRef formulas() As String, ByRef degrees() As Integer, ByRef fixedCounts() As Integer, ByRef inTerm() As Integer, ByRef inOther() As Integer, ByRef levels() As Integer)

        Dim size, t, other, k, factorIndex, otherIndex, otherLength As Integer
        Dim lastColumn As Integer
        lastColumn = model.FactorCount + 1
        model.ErrorDF = model.ObservationCount - 1
        ReDim labels(model.TermCount, lastColumn)
        ReDim formulas(model.TermCount)
        ReDim degrees(model.TermCount)
        ReDim fixedCounts(model.TermCount)
        ' The residual row's count starts at 1 here. Other terms start at 0 and gain one for each
        ' of their factors whose Fixed is nonzero.
        fixedCounts(model.TermCount) = 1
        For t = 1 To model.TermCount - 1
            labels(t, lastColumn) = StringTable.GetString(352839)
        Next t
        For k = 1 To lastColumn
            labels(model.TermCount, k) = StringTable.GetString(28070)
        Next k
        Dim text, label As String
        Dim contained As Integer
        text = ""
        For t = 1 To model.TermCount - 1
            size = 1
            For k = 1 To model.FactorCount
                ' 2 ^ (k - 1) is a Double, and under Option Strict Off the And works on converted
                ' integers; t = 5 selects factors 1 and 3.
                If (t And 2 ^ (k - 1)) > 0 Then
                    size = size * (levels(k) - 1)
                    text = text & CStr(Chr(64 + k))
                End If
            Next k
            model.ErrorDF = model.ErrorDF - size
            degrees(t) = size
            labels(t, 0) = text
            text = ""
        Next t
        degrees(model.TermCount) = model.ErrorDF
        labels(model.TermCount, 0) = StringTable.GetString(180486)
        For t = 1 To model.TermCount - 1
            label = labels(t, 0)
            model.TermLength = Len(label)
            For k = 1 To model.TermLength
                factorIndex = Asc(Mid(label, k, 1)) - 64
                ' Columns of factors in the term get entry 5586 when Fixed is 0 and entry 28070
                ' otherwise. Columns of absent factors are filled with lowercase letters by the
                ' next loop.
                Select Case factors(factorIndex).Fixed
                    Case 0
                        labels(t, factorIndex) = StringTable.GetString(5586)
                    Case Else
                        labels(t, factorIndex) = StringTable.GetString(28070)
                        fixedCounts(t) = fixedCounts(t) + 1
                End Select
            Next k
        Next t
        For t = 1 To model.TermCount - 1
            For k = 1 To model.FactorCount
                If labels(t, k) = "" Then
                    ' Chr(96 + k) is the lowercase letter of factor k, so factor 1 gets a.
                    labels(t, k) = Chr(96 + k)
                End If
            Next k
        Next t
        For t = 1 To model.TermCount - 1
            label = labels(t, 0)
            model.TermLength = Len(label)
            For k = 1 To lastColumn
                inTerm(k) = 0
                inOther(k) = 0
            Next k
            For k = 1 To model.TermLength
                factorIndex = Asc(Mid(label, k, 1)) - 64
                inTerm(factorIndex) = 1
            Next k
            formulas(t) = ""
            ' Each term is compared with itself and with every later term down to the residual.
            ' The residual always counts as containing it, and other terms count only if they
            ' include every factor of term t.
            For other = model.TermCount To t Step -1
                contained = 1
                If other < model.TermCount Then
                    otherLength = Len(labels(other, 0))
                    For k = 1 To model.FactorCount
                        inOther(k) = 0
                    Next k
                    For k = 1 To otherLength
                        otherIndex = Asc(Mid(labels(other, 0), k, 1)) - 64
                        inOther(otherIndex) = 1
                    Next k
                    For k = 1 To model.FactorCount
                        If inTerm(k) = 1 And inOther(k) = 0 Then
                            contained = 0
                        End If
                    Next k
                End If
                text = ""
                If contained = 1 Then
                    ' The other term's cells outside term t, including the last column, are
                    ' joined, skipping cells equal to entry 28070. Any 5586 cell left in the
                    ' result excludes that term from the formula.
                    For k = 1 To lastColumn
                        If inTerm(k) <> 1 Then
                            If labels(other, k) <> StringTable.GetString(28070) Then
                                text = text & labels(other, k)
                            End If
                        End If
                    Next k
                    If InStr(text, StringTable.GetString(5586)) = 0 Then
                        formulas(t) = formulas(t) & text & labels(other, 0) & StringTable.GetString(433444)
                    End If
                End If
            Next other
            ' Removes the trailing separator; a formula of one character or less is left as is.
            If Len(formulas(t)) > 1 Then
                formulas(t) = Left(formulas(t), Len(formulas(t)) - 1)
            End If
        Next t
        ' The residual row's formula is taken unchanged from model.ErrorFormula.
        formulas(model.TermCount) = model.ErrorFormula
    End Sub

    ''' <summary>
    ''' Performs the same odometer step as AdvanceCombination, with the number of positions given by
    ''' count instead of model.FactorCount.
    ''' </summary>
    Public Sub AdvanceCounter(ByRef count As Integer, ByRef levels() As Integer, ByRef current() As Integer, ByRef active() As Integer)
        Dim j As Integer

        For j = count To 1 Step -1
            If active(j) > 0 Then
                If current(j) < levels(j) Then
                    current(j) = current(j) + 1
                    Dim k As Integer
                    For k = j + 1 To count
                        If active(k) > 0 Then
                            current(k) = 1
                        Else
                            current(k) = 0
                        End If
                    Next k
                    j = 0
                End If
            End If
        Next j

    End Sub

    ''' <summary>
    ''' Packs the positive entries into a bit mask, using bit k - 1 for bits(k), which reverses the
    ''' t And 2 ^ (k - 1) test in ComputeCombinations. Example: bits (1, 0, 1) give 5.
    ''' </summary>
    Public Sub ConvertBitsToInt(ByRef count As Integer, ByRef bits() As Integer, ByRef result As Integer)

        Dim k As Integer

        result = 0
        For k = 1 To count
            If bits(k) > 0 Then
                result = result + 2 ^ (k - 1)
            End If
        Next k

    End Sub

    ''' <summary>
    ''' The position (1 to count) of value among values(row, 1 to count), or 0 when it is not there.
    ''' Number columns compare as numbers, all others as text.
    ''' </summary>
    Public Function FindValue(ByVal value As Object, ByVal count As Integer, ByVal row As Integer, ByVal dataType As DataTypes.DataKind, ByVal values(,) As Object) As Integer
        ' Returns the first match. The numeric test needs both sides to be numeric, so under
        ' Number the value 2 matches "2.0". In text rows, or with non-numeric entries, values
        ' compare as strings, where 2 and "2.0" do not match.
        For j As Integer = 1 To count
            If dataType = DataTypes.DataKind.Number AndAlso IsNumeric(value) AndAlso IsNumeric(values(row, j)) Then
                If CDbl(value) = CDbl(values(row, j)) Then Return j
            ElseIf CStr(value) = CStr(values(row, j)) Then
                Return j
            End If
        Next j
        Return 0
    End Function

    ''' <summary>Shows text (such as the expanded model) in the panel's text box of control index.</summary>
    Public Sub SetPanelText(ByVal index As Integer, ByVal text As String, ByRef panel As FENBEFEN.PanelFrm)
        panel.Textbox1(index).Text = text
    End Sub

End Module
End Namespace
