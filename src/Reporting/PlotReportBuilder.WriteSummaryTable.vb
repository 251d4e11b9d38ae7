' Writes a summary table onto the report page. It sets the output width, prints a title block and
' a section title, and registers a section entry. It then switches to a second ruler with its own
' tab stops and prints a header row plus six label/value rows drawn from the data set. Every row
' reuses the four-slot _outputFields buffer, which is refilled and passed to WriteCells in slot
' order. An optional note line follows when Width is set.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder

    Private Sub WriteSummaryTable()
        ReportSettings.PageLayout.OutputWidth = 15
        ' The title ruler is assigned first because WriteTitleBlock and ApplyTabStops both read
        ' _pageHeader.
        _pageHeader.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_pageHeader)
        ReportPrinter.ApplyTabStops(_rulers(1), _pageHeader)
        ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)
        _pageHeader.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle((StringTable.GetString(857271)), 0, _pageHeader)
        ReportPrinter.AddSectionEntry(31, 31, _rulerIndex, _sectionLists)
        ReportPrinter.WriteBlankLine(_pageHeader)
        ' The table ruler's tab stops are set before being applied so that the four cells of each
        ' following row line up.
        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 2.3, 4.2, 5.7, 5.6, 5.9, 6.8, 0, 0, 0, 0, 0, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(2), _pageHeader)
        ReportPrinter.WriteCells((StringTable.GetString(796405)), 0, (StringTable.GetString(340963)), 0, (StringTable.GetString(796405)), 0, (StringTable.GetString(340963)), 0, _pageHeader)
        ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
        ' A bound of 4 gives slots 0 to 4, but only 1 to 4 are filled, one per cell.
        ReDim _outputFields(4)
        _outputFields(1) = (StringTable.GetString(1124652))
        _outputFields(2) = _dataSet.Factors(1).VarName
        _outputFields(3) = (StringTable.GetString(898254))
        _outputFields(4) = _dataSet.Mode
        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)
        _outputFields(1) = (StringTable.GetString(1124697))
        _outputFields(2) = _dataSet.Factors(2).VarName
        _outputFields(3) = (StringTable.GetString(1124742))
        _outputFields(4) = _dataSet.Channels
        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)
        _outputFields(1) = (StringTable.GetString(1124769))
        _outputFields(2) = _dataSet.Factors(3).VarName
        _outputFields(3) = (StringTable.GetString(1124814))
        _outputFields(4) = _dataSet.Scale
        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)
        _outputFields(1) = (StringTable.GetString(1124837))
        _outputFields(2) = _dataSet.Factors(4).VarName
        ' Blanking slots 3 and 4 stops the previous row's Scale value from reappearing in this
        ' two-item row.
        _outputFields(3) = ("")
        _outputFields(4) = ("")
        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)

        _outputFields(1) = (StringTable.GetString(1124882))
        ' Precision serves as an index into Factors, so a value of 2 prints Factors(2).VarName and
        ' zero prints the fallback text.
        If _dataSet.Precision > 0 Then
            _outputFields(2) = _dataSet.Factors(_dataSet.Precision).VarName
        Else
            _outputFields(2) = (StringTable.GetString(165885))
        End If

        _outputFields(3) = ("")
        _outputFields(4) = ("")

        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)

        _outputFields(1) = (StringTable.GetString(608988))
        If _dataSet.Retries > 0 Then
            _outputFields(2) = _dataSet.Factors(_dataSet.Retries).VarName
        Else
            _outputFields(2) = (StringTable.GetString(165885))
        End If
        _outputFields(3) = ("")
        _outputFields(4) = ("")

        ReportPrinter.WriteCells(_outputFields(1), 0, _outputFields(2), 0, _outputFields(3), 0, _outputFields(4), 0, _pageHeader)

        ReportPrinter.WriteBlankLine(_pageHeader)

        ' Under Option Strict Off, Width is evaluated as a Boolean, so any nonzero numeric value
        ' prints the note and its blank line.
        If _dataSet.Width Then
            ReportPrinter.WriteCells((StringTable.GetString(1124919)), 0, _pageHeader)
            ReportPrinter.WriteBlankLine(_pageHeader)
        End If

        ' This final blank line is written whether or not the note was printed.
        ReportPrinter.WriteBlankLine(_pageHeader)
    End Sub

End Class
End Namespace
