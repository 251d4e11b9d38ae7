' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ArrayRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 21
                    Throw New NotImplementedException("layout 21 (ArrayRecordParser) is not in this build")
                Case 23
                    Throw New NotImplementedException("layout 23 (ArrayRecordParser) is not in this build")
                Case 24
                    Throw New NotImplementedException("layout 24 (ArrayRecordParser) is not in this build")
                Case 27
                    Throw New NotImplementedException("layout 27 (ArrayRecordParser) is not in this build")
                Case 28
                    Throw New NotImplementedException("layout 28 (ArrayRecordParser) is not in this build")
                Case 29
                    Throw New NotImplementedException("layout 29 (ArrayRecordParser) is not in this build")
                Case 30
                    Throw New NotImplementedException("layout 30 (ArrayRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
