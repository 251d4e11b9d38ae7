Namespace Reporting
Partial Module AnalysisHelpers

    ''' <summary>
    ''' Reads a panel entry as a number from minimum to maximum, each end allowed when its flag is
    ''' 1. errorCount is 0 when the entry was taken, and 1 when it is no number or lies outside,
    ''' which leaves value as it was.
    ''' </summary>
    Public Sub ReadBoundedValue(ByVal entry As Object, ByVal includeMinimum As Integer, ByVal includeMaximum As Integer, ByVal minimum As Double, ByVal maximum As Double, ByRef value As Double, ByRef errorCount As Integer)
        errorCount = 1
        If Not IsNumeric(entry) Then Exit Sub
        Dim number As Double = CDbl(entry)
        If number < minimum Or (number = minimum And includeMinimum = 0) Then Exit Sub
        If number > maximum Or (number = maximum And includeMaximum = 0) Then Exit Sub
        value = number
        errorCount = 0
    End Sub

End Module
End Namespace
