' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module LayoutRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 330
                    Throw New NotImplementedException("layout 330 (LayoutRecordParser) is not in this build")
                Case 331
                    Throw New NotImplementedException("layout 331 (LayoutRecordParser) is not in this build")
                Case 333
                    Throw New NotImplementedException("layout 333 (LayoutRecordParser) is not in this build")
                Case 334
                    Throw New NotImplementedException("layout 334 (LayoutRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
