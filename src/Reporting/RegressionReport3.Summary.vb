Namespace Reporting
Partial NotInheritable Class RegressionReport3

    ''' <summary>
    ''' The run summary: the responses, the candidate terms, the variables forced into every model,
    ''' the largest model searched and the rows read, a labelled line each.
    ''' </summary>
    Private Sub WriteResidualReport()
        Call ReportPrinter.AddSectionEntry(6, 6, _columnCount, _sectionTypes)
        _textFormat.TitleRuler = _rulers(6)
        Call ReportPrinter.WriteTitleBlock(_textFormat)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _textFormat)
        Call ReportPrinter.ApplyFormatting(_textFormat, 1, 1)
        _textFormat.FirstSectionTitle = 1
        Call ReportPrinter.WriteSectionTitle(_messages(6), 0, _textFormat)
        Call ReportPrinter.ApplyFormatting(_textFormat, 0, 0)
        Call ReportPrinter.WriteCells(_messages(8), 0, _textBuffer, 0, _textFormat)
        Call ReportPrinter.WriteCells(_messages(9), 0, JoinHeaders(_varCount + 1, _varCount + _termCount), 0, _textFormat)
        If _predictorCount > 0 Then
            Call ReportPrinter.WriteCells(_messages(15), 0, JoinHeaders(_varCount + _termCount + 1, _variableCount), 0, _textFormat)
        End If
        Call ReportPrinter.WriteCells(_messages(16), 0, _order, 0, _textFormat)
        Call ReportPrinter.WriteCells(_messages(18), 0, _lastSample - _firstSample + 1, 0, _textFormat)
        Call ReportPrinter.WriteSectionBreaks(_textFormat)
    End Sub

    ''' <summary>The column headers first to last, separated as the coefficient table separates terms.</summary>
    Private Function JoinHeaders(ByVal first As Integer, ByVal last As Integer) As String
        Dim text As String = ""
        For k As Integer = first To last
            If k > first Then text &= StringTable.GetString(191313)
            text &= _columnHeaders(k)
        Next k
        Return text
    End Function

End Class
End Namespace
