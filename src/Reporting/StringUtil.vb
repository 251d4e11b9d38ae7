Namespace Reporting
''' <summary>Cell means of two-level designs and the words of fractional factorial designs.</summary>
Module StringUtil

    ''' <summary>
    ''' The mean of cell (a, b): sums over counts. An empty cell gives 0 and adds one to
    ''' emptyCells, so a caller writes its table only while emptyCells stays 0.
    ''' </summary>
    Sub CellMean(ByVal a As Integer, ByVal b As Integer, ByRef sums(,) As Double, ByRef counts(,) As Integer, ByRef emptyCells As Integer, ByRef mean As Double)
        If counts(a, b) = 0 Then
            emptyCells += 1
            mean = 0
        Else
            mean = sums(a, b) / counts(a, b)
        End If
    End Sub

    ''' <summary>CellMean for cell (a, b, c) of a three-factor design.</summary>
    Sub ComputeCellMean(ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, ByRef sums(,,) As Double, ByRef counts(,,) As Integer, ByRef emptyCells As Integer, ByRef mean As Double)
        If counts(a, b, c) = 0 Then
            emptyCells += 1
            mean = 0
        Else
            mean = sums(a, b, c) / counts(a, b, c)
        End If
    End Sub

    ''' <summary>
    ''' Reduces a product of factor letters: a letter twice cancels (A times A is the identity),
    ''' and the letters left are put in order, so "BAC" times "A" gives "BC".
    ''' </summary>
    Sub Normalize(ByRef word As String)
        Dim odd As New SortedSet(Of Char)
        For Each c As Char In If(word, "")
            If Not odd.Remove(c) Then odd.Add(c)
        Next
        word = New String(odd.ToArray())
    End Sub

    Sub ReduceWord(ByRef word As String)
        Normalize(word)
    End Sub

End Module
End Namespace
