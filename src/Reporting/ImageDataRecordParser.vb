' Panel layouts that ButtonMetrics.DispatchRecord hands to this module, one Case a procedure id.
' A layout this program lacks throws NotImplementedException naming it.
Namespace Reporting

    ''' <summary>
    ''' Maps a record type to a margin-test panel. Types 410 to 413 pass MarginTestPanel a design
    ''' and hypothesis pair, and 414 builds a two-sample margin panel with a fixed caption. Any
    ''' other type matches no Case here, so text, count and lines come back unchanged.
    ''' </summary>
    Module ImageDataRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Select Case recordType
                Case 410
                    ' 410 is the only paired design here; 411 to 413 share the one-sample design
                    ' and differ only in hypothesis.
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.Paired, MarginTTests.Hypothesis.Superiority, text, count, lines, calculator)
                Case 411
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.NonInferiority, text, count, lines, calculator)
                Case 412
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Superiority, text, count, lines, calculator)
                Case 413
                    ScriptRecordParser.MarginTestPanel(MarginTTests.Design.OneSample, MarginTTests.Hypothesis.Equivalence, text, count, lines, calculator)
                Case 414
                    ScriptRecordParser.TwoSampleMarginPanel("Margin above zero", text, count, lines, calculator)
            End Select
        End Sub
    End Module

End Namespace
