' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module MetaRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 300
                    Throw New NotImplementedException("layout 300 (MetaRecordParser) is not in this build")
                Case 301
                    Throw New NotImplementedException("layout 301 (MetaRecordParser) is not in this build")
                Case 302
                    Throw New NotImplementedException("layout 302 (MetaRecordParser) is not in this build")
                Case 303
                    Throw New NotImplementedException("layout 303 (MetaRecordParser) is not in this build")
                Case 304
                    Throw New NotImplementedException("layout 304 (MetaRecordParser) is not in this build")
                Case 305
                    Throw New NotImplementedException("layout 305 (MetaRecordParser) is not in this build")
                Case 306
                    Throw New NotImplementedException("layout 306 (MetaRecordParser) is not in this build")
                Case 307
                    Throw New NotImplementedException("layout 307 (MetaRecordParser) is not in this build")
                Case 308
                    Throw New NotImplementedException("layout 308 (MetaRecordParser) is not in this build")
                Case 309
                    Throw New NotImplementedException("layout 309 (MetaRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
