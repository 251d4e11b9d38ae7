' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module BorderRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 340
                    Throw New NotImplementedException("layout 340 (BorderRecordParser) is not in this build")
                Case 341
                    Throw New NotImplementedException("layout 341 (BorderRecordParser) is not in this build")
                Case 342
                    Throw New NotImplementedException("layout 342 (BorderRecordParser) is not in this build")
                Case 343
                    Throw New NotImplementedException("layout 343 (BorderRecordParser) is not in this build")
                Case 344
                    Throw New NotImplementedException("layout 344 (BorderRecordParser) is not in this build")
                Case 345
                    Throw New NotImplementedException("layout 345 (BorderRecordParser) is not in this build")
                Case 346
                    Throw New NotImplementedException("layout 346 (BorderRecordParser) is not in this build")
                Case 347
                    Throw New NotImplementedException("layout 347 (BorderRecordParser) is not in this build")
                Case 348
                    Throw New NotImplementedException("layout 348 (BorderRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
