' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module FooterRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 393
                    Throw New NotImplementedException("layout 393 (FooterRecordParser) is not in this build")
                Case 397
                    Throw New NotImplementedException("layout 397 (FooterRecordParser) is not in this build")
                Case 424
                    Throw New NotImplementedException("layout 424 (FooterRecordParser) is not in this build")
                Case 425
                    Throw New NotImplementedException("layout 425 (FooterRecordParser) is not in this build")
                Case 426
                    Throw New NotImplementedException("layout 426 (FooterRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
