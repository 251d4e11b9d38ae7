' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module LineRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 361
                    Throw New NotImplementedException("layout 361 (LineRecordParser) is not in this build")
                Case 362
                    Throw New NotImplementedException("layout 362 (LineRecordParser) is not in this build")
                Case 363
                    Throw New NotImplementedException("layout 363 (LineRecordParser) is not in this build")
                Case 364
                    Throw New NotImplementedException("layout 364 (LineRecordParser) is not in this build")
                Case 365
                    Throw New NotImplementedException("layout 365 (LineRecordParser) is not in this build")
                Case 366
                    Throw New NotImplementedException("layout 366 (LineRecordParser) is not in this build")
                Case 367
                    Throw New NotImplementedException("layout 367 (LineRecordParser) is not in this build")
                Case 368
                    Throw New NotImplementedException("layout 368 (LineRecordParser) is not in this build")
                Case 369
                    Throw New NotImplementedException("layout 369 (LineRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
