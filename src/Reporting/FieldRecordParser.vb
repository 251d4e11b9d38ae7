' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module FieldRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 111
                    Throw New NotImplementedException("layout 111 (FieldRecordParser) is not in this build")
                Case 112
                    Throw New NotImplementedException("layout 112 (FieldRecordParser) is not in this build")
                Case 113
                    Throw New NotImplementedException("layout 113 (FieldRecordParser) is not in this build")
                Case 114
                    Throw New NotImplementedException("layout 114 (FieldRecordParser) is not in this build")
                Case 115
                    Throw New NotImplementedException("layout 115 (FieldRecordParser) is not in this build")
                Case 116
                    Throw New NotImplementedException("layout 116 (FieldRecordParser) is not in this build")
                Case 117
                    Throw New NotImplementedException("layout 117 (FieldRecordParser) is not in this build")
                Case 118
                    Throw New NotImplementedException("layout 118 (FieldRecordParser) is not in this build")
                Case 119
                    Throw New NotImplementedException("layout 119 (FieldRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
