' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module PathRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 370
                    Throw New NotImplementedException("layout 370 (PathRecordParser) is not in this build")
                Case 371
                    Throw New NotImplementedException("layout 371 (PathRecordParser) is not in this build")
                Case 372
                    Throw New NotImplementedException("layout 372 (PathRecordParser) is not in this build")
                Case 373
                    Throw New NotImplementedException("layout 373 (PathRecordParser) is not in this build")
                Case 374
                    Throw New NotImplementedException("layout 374 (PathRecordParser) is not in this build")
                Case 375
                    Throw New NotImplementedException("layout 375 (PathRecordParser) is not in this build")
                Case 376
                    Throw New NotImplementedException("layout 376 (PathRecordParser) is not in this build")
                Case 377
                    Throw New NotImplementedException("layout 377 (PathRecordParser) is not in this build")
                Case 378
                    Throw New NotImplementedException("layout 378 (PathRecordParser) is not in this build")
                Case 379
                    Throw New NotImplementedException("layout 379 (PathRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
