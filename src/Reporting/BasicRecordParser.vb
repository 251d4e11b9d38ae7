' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module BasicRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 1
                    Throw New NotImplementedException("layout 1 (BasicRecordParser) is not in this build")
                Case 2
                    Throw New NotImplementedException("layout 2 (BasicRecordParser) is not in this build")
                Case 3
                    Throw New NotImplementedException("layout 3 (BasicRecordParser) is not in this build")
                Case 4
                    Throw New NotImplementedException("layout 4 (BasicRecordParser) is not in this build")
                Case 5
                    Throw New NotImplementedException("layout 5 (BasicRecordParser) is not in this build")
                Case 6
                    Throw New NotImplementedException("layout 6 (BasicRecordParser) is not in this build")
                Case 7
                    Throw New NotImplementedException("layout 7 (BasicRecordParser) is not in this build")
                Case 8
                    Throw New NotImplementedException("layout 8 (BasicRecordParser) is not in this build")
                Case 9
                    Throw New NotImplementedException("layout 9 (BasicRecordParser) is not in this build")
                Case 10
                    Throw New NotImplementedException("layout 10 (BasicRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
