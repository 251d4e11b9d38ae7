' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ImageDataRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 410
                    Throw New NotImplementedException("layout 410 (ImageDataRecordParser) is not in this build")
                Case 411
                    Throw New NotImplementedException("layout 411 (ImageDataRecordParser) is not in this build")
                Case 412
                    Throw New NotImplementedException("layout 412 (ImageDataRecordParser) is not in this build")
                Case 413
                    Throw New NotImplementedException("layout 413 (ImageDataRecordParser) is not in this build")
                Case 414
                    Throw New NotImplementedException("layout 414 (ImageDataRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
