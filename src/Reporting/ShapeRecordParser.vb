' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module ShapeRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 352
                    Throw New NotImplementedException("layout 352 (ShapeRecordParser) is not in this build")
                Case 353
                    Throw New NotImplementedException("layout 353 (ShapeRecordParser) is not in this build")
                Case 354
                    Throw New NotImplementedException("layout 354 (ShapeRecordParser) is not in this build")
                Case 355
                    Throw New NotImplementedException("layout 355 (ShapeRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
