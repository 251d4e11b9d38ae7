Namespace Reporting
''' <summary>Checks the parameters of a nonlinear model formula.</summary>
Module TemplateExpander

    ''' <summary>
    ''' Checks that every parameter name (parameters(1 To parameterCount)) appears in the formula
    ''' and is no function name (functions(1 To functionCount)), and gives the formula as the
    ''' report shows it in label. Returns "" when it is sound, else the message naming the
    ''' parameter.
    ''' </summary>
    Function ExpandTemplate(ByVal parameterCount As Integer, ByRef parameters() As String, ByVal functionCount As Integer, ByRef functions() As String, ByRef formula As String, ByRef label As String) As String
        label = formula
        For i As Integer = 1 To parameterCount
            Dim name As String = UCase(Trim(parameters(i)))
            Dim isFunction As Boolean = False
            For f As Integer = 1 To functionCount
                If UCase(Trim(functions(f))) = name Then isFunction = True
            Next
            If isFunction OrElse InStr(UCase(formula), name) = 0 Then Return ValueFormatter.Quote(parameters(i), False) & StringTable.GetString(1169587)
        Next
        Return ""
    End Function

End Module
End Namespace
