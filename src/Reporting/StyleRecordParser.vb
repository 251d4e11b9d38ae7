' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module StyleRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 320
                    Throw New NotImplementedException("layout 320 (StyleRecordParser) is not in this build")
                Case 321
                    Throw New NotImplementedException("layout 321 (StyleRecordParser) is not in this build")
                Case 322
                    Throw New NotImplementedException("layout 322 (StyleRecordParser) is not in this build")
                Case 323
                    Throw New NotImplementedException("layout 323 (StyleRecordParser) is not in this build")
                Case 324
                    Throw New NotImplementedException("layout 324 (StyleRecordParser) is not in this build")
                Case 325
                    Throw New NotImplementedException("layout 325 (StyleRecordParser) is not in this build")
                Case 326
                    Throw New NotImplementedException("layout 326 (StyleRecordParser) is not in this build")
                Case 327
                    Throw New NotImplementedException("layout 327 (StyleRecordParser) is not in this build")
                Case 328
                    Throw New NotImplementedException("layout 328 (StyleRecordParser) is not in this build")
                Case 329
                    Throw New NotImplementedException("layout 329 (StyleRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
