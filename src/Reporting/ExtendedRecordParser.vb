' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ExtendedRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 11
                    Throw New NotImplementedException("layout 11 (ExtendedRecordParser) is not in this build")
                Case 12
                    Throw New NotImplementedException("layout 12 (ExtendedRecordParser) is not in this build")
                Case 13
                    Throw New NotImplementedException("layout 13 (ExtendedRecordParser) is not in this build")
                Case 14
                    Throw New NotImplementedException("layout 14 (ExtendedRecordParser) is not in this build")
                Case 15
                    Throw New NotImplementedException("layout 15 (ExtendedRecordParser) is not in this build")
                Case 16
                    Throw New NotImplementedException("layout 16 (ExtendedRecordParser) is not in this build")
                Case 17
                    Throw New NotImplementedException("layout 17 (ExtendedRecordParser) is not in this build")
                Case 18
                    Throw New NotImplementedException("layout 18 (ExtendedRecordParser) is not in this build")
                Case 19
                    Throw New NotImplementedException("layout 19 (ExtendedRecordParser) is not in this build")
                Case 20
                    Throw New NotImplementedException("layout 20 (ExtendedRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
