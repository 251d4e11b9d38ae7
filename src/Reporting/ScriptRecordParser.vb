' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ScriptRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 310
                    Throw New NotImplementedException("layout 310 (ScriptRecordParser) is not in this build")
                Case 311
                    Throw New NotImplementedException("layout 311 (ScriptRecordParser) is not in this build")
                Case 312
                    Throw New NotImplementedException("layout 312 (ScriptRecordParser) is not in this build")
                Case 313
                    Throw New NotImplementedException("layout 313 (ScriptRecordParser) is not in this build")
                Case 314
                    Throw New NotImplementedException("layout 314 (ScriptRecordParser) is not in this build")
                Case 315
                    Throw New NotImplementedException("layout 315 (ScriptRecordParser) is not in this build")
                Case 316
                    Throw New NotImplementedException("layout 316 (ScriptRecordParser) is not in this build")
                Case 317
                    Throw New NotImplementedException("layout 317 (ScriptRecordParser) is not in this build")
                Case 318
                    Throw New NotImplementedException("layout 318 (ScriptRecordParser) is not in this build")
                Case 319
                    Throw New NotImplementedException("layout 319 (ScriptRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
