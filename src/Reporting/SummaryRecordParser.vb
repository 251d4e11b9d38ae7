' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout the first commit lacks and that is not yet written throws NotImplementedException naming it.
Namespace Reporting

    Module SummaryRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 151
                    Throw New NotImplementedException("layout 151 (SummaryRecordParser) is not in this build")
                Case 153
                    Throw New NotImplementedException("layout 153 (SummaryRecordParser) is not in this build")
                Case 154
                    Throw New NotImplementedException("layout 154 (SummaryRecordParser) is not in this build")
                Case 155
                    Throw New NotImplementedException("layout 155 (SummaryRecordParser) is not in this build")
                Case 156
                    Throw New NotImplementedException("layout 156 (SummaryRecordParser) is not in this build")
                Case 157
                    Throw New NotImplementedException("layout 157 (SummaryRecordParser) is not in this build")
                Case 158
                    Throw New NotImplementedException("layout 158 (SummaryRecordParser) is not in this build")
                Case 159
                    Throw New NotImplementedException("layout 159 (SummaryRecordParser) is not in this build")
                Case 160
                    Throw New NotImplementedException("layout 160 (SummaryRecordParser) is not in this build")
                Case 427
                    Throw New NotImplementedException("layout 427 (SummaryRecordParser) is not in this build")
                Case 428
                    Throw New NotImplementedException("layout 428 (SummaryRecordParser) is not in this build")
                Case 429
                    Throw New NotImplementedException("layout 429 (SummaryRecordParser) is not in this build")
                Case 430
                    Throw New NotImplementedException("layout 430 (SummaryRecordParser) is not in this build")
            End Select
        End Sub
    End Module

End Namespace
