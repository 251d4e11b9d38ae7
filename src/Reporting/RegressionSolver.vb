Namespace Reporting
''' <summary>
''' Category coding of the regression models (ModelBuilder2.SetCategoryCoding), and the
''' regression reports' extra page width for their term labels: labels longer than the
''' 12 characters the standard layout holds widen the page by one inch per 10 further characters,
''' up to the SkipChars limit beyond which a label takes a line of its own.
''' </summary>
Module RegressionSolver

    Private Function LabelWidth(ByVal longest As Integer, ByVal skipChars As Integer) As Integer
        If skipChars > 0 AndAlso longest > skipChars Then longest = skipChars
        If longest <= 12 Then Return 0
        Return CInt(Math.Ceiling((longest - 12) / 10.0#))
    End Function

    ''' <summary>Width for the labels 1 to count of labels.</summary>
    Function GetCount(ByVal count As Integer, ByVal first As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Dim longest As Integer = 0
        If labels IsNot Nothing Then
            For k As Integer = first To Math.Min(count, labels.Length - 1)
                longest = Math.Max(longest, Len(labels(k)))
            Next
        End If
        Return LabelWidth(longest, skipChars)
    End Function

    ''' <summary>Width for the labels of the model's terms index(0) (the intercept, unless noInt) to index(count).</summary>
    Function GetDimension(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Dim longest As Integer = 0
        If index IsNot Nothing AndAlso labels IsNot Nothing Then
            For k As Integer = If(noInt <> 0, 1, 0) To Math.Min(count, index.Length - 1)
                If index(k) >= 0 AndAlso index(k) < labels.Length Then longest = Math.Max(longest, Len(labels(index(k))))
            Next
        End If
        Return LabelWidth(longest, skipChars)
    End Function

    Function SkipRows(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Return GetDimension(count, noInt, index, labels, skipChars)
    End Function

    Function GetColumnOffset(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Return GetDimension(count, noInt, index, labels, skipChars)
    End Function

    Function NumericScale(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Return GetDimension(count, noInt, index, labels, skipChars)
    End Function

    Function GetBaseOffset(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Return GetDimension(count, noInt, index, labels, skipChars)
    End Function

    Function NewFormatVersion(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Return GetDimension(count, noInt, index, labels, skipChars)
    End Function

    Sub SetCategoryLevels(ByVal first As Integer, ByVal numNumeric As Integer, ByVal numCategorical As Integer, ByVal position As Integer, ByRef coding As CategoryModels.MLCatType, ByRef model As CategoryModels.MdlModelType)
        ModelBuilder2.SetCategoryCoding(first, numNumeric, numCategorical, position, coding, model)
    End Sub

End Module
End Namespace
