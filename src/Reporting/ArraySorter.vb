Namespace Reporting
''' <summary>
''' Sorting for the program's 1-based arrays: element 0 is left alone and a count n means elements 1
''' to n. The order routines leave the data in place and fill an index array, order(i) being the
''' subscript of the i-th smallest entry; ties keep their original order.
''' </summary>
Module ArraySorter

    ''' <summary>Sorts values(1..n) ascending in place.</summary>
    Sub Sort(ByVal n As Integer, ByRef values() As Double)
        If n > 1 Then Array.Sort(values, 1, n)
    End Sub

    ''' <summary>Sorts strings(1..n) in place, by character code.</summary>
    Sub Sort(ByVal n As Integer, ByRef strings() As String)
        SortStrings(n, strings)
    End Sub

    ''' <summary>
    ''' Fills order(first..last) with the subscripts of items(first..last) in ascending order,
    ''' compared as numbers for kind 0 (DataTypes.DataKind.Number) and as text otherwise.
    ''' </summary>
    Sub Sort(ByVal first As Integer, ByVal last As Integer, ByVal items() As Object, ByRef order() As Integer, ByVal kind As Integer)
        Dim subscripts As IEnumerable(Of Integer) = Enumerable.Range(first, last - first + 1)
        Dim sorted() As Integer
        If kind = 0 Then
            sorted = subscripts.OrderBy(Function(i) CDbl(items(i))).ToArray()
        Else
            sorted = subscripts.OrderBy(Function(i) CStr(items(i)), StringComparer.CurrentCultureIgnoreCase).ToArray()
        End If
        If order Is Nothing OrElse UBound(order) < last Then ReDim Preserve order(last)
        For i As Integer = 0 To sorted.Length - 1
            order(first + i) = sorted(i)
        Next
    End Sub

    ''' <summary>Fills order(1..n) with the subscripts of values(1..n) in ascending order.</summary>
    Sub RankIndices(ByVal n As Integer, ByVal values() As Double, ByRef order() As Integer)
        FillOrder(n, Function(i) values(i), order)
    End Sub

    ''' <summary>Fills order(1..n) with the subscripts of the integer keys(1..n) in ascending order; mode is not used.</summary>
    Sub SortIndices(ByVal mode As Integer, ByVal n As Integer, ByVal keys() As Integer, ByRef order() As Integer)
        FillOrder(n, Function(i) keys(i), order)
    End Sub

    Private Sub FillOrder(ByVal n As Integer, ByVal key As Func(Of Integer, Double), ByRef order() As Integer)
        If order Is Nothing OrElse UBound(order) < n Then ReDim Preserve order(Math.Max(n, 0))
        Dim sorted() As Integer = Enumerable.Range(1, Math.Max(n, 0)).OrderBy(key).ToArray()
        For i As Integer = 1 To n
            order(i) = sorted(i - 1)
        Next
    End Sub

    ''' <summary>Fills order(1..n) by the first key and then the second, as the tab order and the field layout need.</summary>
    Private Sub FillOrder(ByVal n As Integer, ByVal first() As Double, ByVal second() As Double, ByRef order() As Integer)
        If order Is Nothing OrElse UBound(order) < n Then ReDim Preserve order(Math.Max(n, 0))
        Dim sorted() As Integer = Enumerable.Range(1, Math.Max(n, 0)).OrderBy(Function(i) first(i)).ThenBy(Function(i) second(i)).ToArray()
        For i As Integer = 1 To n
            order(i) = sorted(i - 1)
        Next
    End Sub

    ''' <summary>Order of Kaplan-Meier rows by time, then by the second key (the negated censor flag).</summary>
    Sub TurboSort(ByVal n As Integer, ByVal times() As Double, ByVal secondKey() As Double, ByRef order() As Integer)
        FillOrder(n, times, secondKey, order)
    End Sub

    ''' <summary>Tab order of the visible fields: by column, then by vertical position.</summary>
    Sub TabOrderNextPrevious(ByVal n As Integer, ByVal columns() As Double, ByVal tops() As Double, ByRef order() As Integer)
        FillOrder(n, columns, tops, order)
    End Sub

    ''' <summary>Layout order of a tab's fields: by sort key, then by top position.</summary>
    Sub SortFieldsByTop(ByVal n As Integer, ByVal tops() As Double, ByVal keys() As Double, ByRef order() As Integer)
        FillOrder(n, keys, tops, order)
    End Sub

    ''' <summary>Fills order(1..n) with the subscripts of names(1..n) in alphabetical order; mode is not used.</summary>
    Sub ShellSort(ByVal mode As Integer, ByVal n As Integer, ByVal names() As String, ByRef order() As Integer)
        If order Is Nothing OrElse UBound(order) < n Then ReDim Preserve order(Math.Max(n, 0))
        Dim sorted() As Integer = Enumerable.Range(1, Math.Max(n, 0)).OrderBy(Function(i) names(i), StringComparer.CurrentCultureIgnoreCase).ToArray()
        For i As Integer = 1 To n
            order(i) = sorted(i - 1)
        Next
    End Sub

    Sub SortWithIndex(ByVal mode As Integer, ByVal n As Integer, ByVal names() As String, ByRef order() As Integer)
        ShellSort(mode, n, names, order)
    End Sub

    ''' <summary>Sorts strings(1..n) in place, by character code.</summary>
    Sub SortStrings(ByVal n As Integer, ByRef strings() As String)
        If n > 1 Then Array.Sort(strings, 1, n, StringComparer.Ordinal)
    End Sub

    ''' <summary>Puts the characters of text in order, so the same letters in any order read alike.</summary>
    Sub SortText(ByRef text As String)
        Dim letters() As Char = text.ToCharArray()
        Array.Sort(letters)
        text = New String(letters)
    End Sub

    Sub SortValues(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub SortArray(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub SortNumber(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub SortAscending(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub Qsort(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub Sort1Darray(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub QuickSort(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

    Sub SortAscend(ByVal n As Integer, ByRef values() As Double)
        Sort(n, values)
    End Sub

End Module
End Namespace
