Namespace Reporting
''' <summary>
''' Comparison of cell values by the data kind of their column (0 number, 1 yes/no and 2 date
''' compare as values, text as text), and searches of 1-based lists and cumulative counts.
''' </summary>
Module DataTypeComparer

    ''' <summary>True when two cell values are the same value of a column of the given data kind.</summary>
    Function AreEqual(ByVal kind As Integer, ByVal first As Object, ByVal second As Object) As Boolean
        Dim firstText As String = If(first Is Nothing, "", CStr(first))
        Dim secondText As String = If(second Is Nothing, "", CStr(second))
        Select Case kind
            Case 0, 1
                If IsNumeric(first) AndAlso IsNumeric(second) Then Return CDbl(first) = CDbl(second)
            Case 2
                If IsDate(first) AndAlso IsDate(second) Then Return CDate(first) = CDate(second)
                If IsNumeric(first) AndAlso IsNumeric(second) Then Return CDbl(first) = CDbl(second)
        End Select
        Return String.Equals(firstText, secondText, StringComparison.Ordinal)
    End Function

    Function CompareFactorData(ByVal kind As Integer, ByVal first As Object, ByVal second As Object) As Boolean
        Return AreEqual(kind, first, second)
    End Function

    Function ValuesEqual(ByVal kind As Integer, ByVal first As Object, ByVal second As Object) As Boolean
        Return AreEqual(kind, first, second)
    End Function

    Function ValuesMatch(ByVal kind As Integer, ByVal first As Object, ByVal second As Object) As Boolean
        Return AreEqual(kind, first, second)
    End Function

    ''' <summary>
    ''' The first i in first..last whose cumulative count, counted from first, reaches target
    ''' (counts(i) - counts(first - 1) &gt;= target); last when none does.
    ''' </summary>
    Function FindCumulativeIndex(ByVal first As Integer, ByVal last As Integer, ByVal counts() As Integer, ByVal target As Integer) As Integer
        For i As Integer = first To last
            If counts(i) - counts(first - 1) >= target Then Return i
        Next
        Return last
    End Function

    ''' <summary>How many of the ascending cumulative limits(1..count) lie below position.</summary>
    Function FindLimitIndex(ByVal count As Integer, ByVal limits() As Double, ByVal position As Double) As Integer
        Dim below As Integer = 0
        While below < count AndAlso limits(below + 1) < position
            below += 1
        End While
        Return below
    End Function

    ''' <summary>The subscript of value in list(1..count), or 0 when it is not there.</summary>
    Function FindIndex(ByVal count As Integer, ByVal list() As Double, ByVal value As Double) As Integer
        For i As Integer = 1 To count
            If list(i) = value Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The median of values(1..n), which are left in their order.</summary>
    Function FindMedian(ByVal n As Integer, ByVal values() As Double) As Double
        Dim sorted(n - 1) As Double
        Array.Copy(values, 1, sorted, 0, n)
        Array.Sort(sorted)
        If n Mod 2 = 1 Then Return sorted(n \ 2)
        Return (sorted(n \ 2 - 1) + sorted(n \ 2)) / 2
    End Function

End Module
End Namespace
