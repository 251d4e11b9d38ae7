' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module GroupRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 72
                    Throw New NotImplementedException("layout 72 (GroupRecordParser) is not in this build")
                Case 74
                    Throw New NotImplementedException("layout 74 (GroupRecordParser) is not in this build")
                Case 75
                    Throw New NotImplementedException("layout 75 (GroupRecordParser) is not in this build")
                Case 76
                    Throw New NotImplementedException("layout 76 (GroupRecordParser) is not in this build")
                Case 78
                    Throw New NotImplementedException("layout 78 (GroupRecordParser) is not in this build")
                Case 79
                    Throw New NotImplementedException("layout 79 (GroupRecordParser) is not in this build")
            End Select
        End Sub

        Public Sub FillLayout(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 110
                    Throw New NotImplementedException("layout 110 (GroupRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
