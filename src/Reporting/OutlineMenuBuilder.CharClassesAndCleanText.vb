' Sets MissingCode on each entry of ReportSettings.Procs by index, and rewrites markup tokens in
' text into control characters. The two routines share no state and can be called in either order.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports System.Math

Namespace Reporting
Partial Module OutlineMenuBuilder

    Public Sub Warmup()
    End Sub


    Public Sub InitializeCharClasses()
        Dim TotRec As Integer

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Set missing codes
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        For TotRec = 1 To ReportSettings.ProcCount
            ' Indices 264 to 281 and 283 to 285 get 2, index 90 gets 1 and all others get 0, so
            ' 282 gets 0. A ProcCount below 1 runs no iterations.
            Select Case TotRec
                Case 264 To 281, 283 To 285
                    ReportSettings.Procs(TotRec).MissingCode = 2
                Case 90
                    ReportSettings.Procs(TotRec).MissingCode = 1
                Case Else
                    ReportSettings.Procs(TotRec).MissingCode = 0
            End Select
        Next TotRec

    End Sub

    ''' <summary>
    ''' Replacements run in order, case-sensitively (Binary), on every occurrence. Because "~" is
    ''' removed before "{}" is handled, "{~}" ends as ", ", and "a|b%%c" becomes a, carriage return,
    ''' b, tab, c. Quote pairs go first, so "'''" keeps one quote.
    ''' </summary>
    Friend Function CleanText(ByVal text As String) As String
        Dim result As String
        result = _
        Replace(text, "[BR]", Chr(13), 1, -1, CompareMethod.Binary)
        result = _
        Replace(result, "<BR>", Chr(13), 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "<br>", Chr(13), 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "''", "", 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "|", Chr(13), 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "~", "", 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "{}", ", ", 1, -1, CompareMethod.Binary)

        result = _
        Replace(result, "%%", Chr(9), 1, -1, CompareMethod.Binary)

        CleanText = result
    End Function

End Module
End Namespace
