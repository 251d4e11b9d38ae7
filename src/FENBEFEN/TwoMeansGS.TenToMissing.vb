' Replaces an input of exactly 10 or -10 with -1.7E+308 and returns any other value unchanged.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ' --------------------------------------------------------------------------------------------
    ' TenToMissing Function
    '
    ' This function changes ten to the missing value.
    ' --------------------------------------------------------------------------------------------
    '
    Public Function TenToMissing(ByRef ZValue As Double) As Double

        ' The comparison is exact, so a value such as 9.9999 is returned unchanged.
        If ZValue = 10.0 Or ZValue = -10.0 Then
            TenToMissing = -1.7E+308
        Else
            ' ZValue is only read, so the caller's variable stays unchanged despite ByRef.
            TenToMissing = ZValue
        End If

    End Function

End Class
End Namespace
