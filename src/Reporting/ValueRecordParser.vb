' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ValueRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 81
                    Throw New NotImplementedException("layout 81 (ValueRecordParser) is not in this build")
                Case 82
                    Throw New NotImplementedException("layout 82 (ValueRecordParser) is not in this build")
                Case 83
                    Throw New NotImplementedException("layout 83 (ValueRecordParser) is not in this build")
                Case 84
                    Throw New NotImplementedException("layout 84 (ValueRecordParser) is not in this build")
                Case 85
                    Throw New NotImplementedException("layout 85 (ValueRecordParser) is not in this build")
                Case 86
                    Throw New NotImplementedException("layout 86 (ValueRecordParser) is not in this build")
                Case 87
                    Throw New NotImplementedException("layout 87 (ValueRecordParser) is not in this build")
                Case 88
                    Throw New NotImplementedException("layout 88 (ValueRecordParser) is not in this build")
                Case 89
                    Throw New NotImplementedException("layout 89 (ValueRecordParser) is not in this build")
                Case 387
                    Throw New NotImplementedException("layout 387 (ValueRecordParser) is not in this build")
                Case 388
                    Throw New NotImplementedException("layout 388 (ValueRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
