' Writes a table into the paginated report with one row for each nonzero-size column in each
' section row from Mode + 1 through Order. The title block, section title, tab ruler and two
' caption rows are written before the first data row. They are written again before the next row
' once the current page reaches the page limit. Each row's fields come from the section row's
' sequence, the column tag and that column's spot values. Note lines follow when Width is nonzero.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder

    Private Sub WriteGroupRows()

        ' Width grows with Channels times Group; for example, 2 channels and 3 groups give 12 + 6
        ' = 18.
        ReportSettings.PageLayout.OutputWidth = 12 + _dataSet.Channels * _dataSet.Group
        _titleWritten = 0
        _pageHeader.FirstSectionTitle = 1

        ' If Mode is not below Order, no rows or header are written, only the trailing lines.
        For _groupRow = _dataSet.Mode + 1 To _dataSet.Order
            For _columnIndex = 1 To _dataSet.Group
                ' Zero-size columns produce no row and do not trigger the header.
                If _dataSet.Sizes(_columnIndex) <> 0 Then

                    'Enter Title Page data in the table and then print it
                    If _titleWritten = 0 Then
                        _titleWritten = 1
                        _pageHeader.TitleRuler = _rulers(1)
                        Call ReportPrinter.WriteTitleBlock(_pageHeader)

                        Call ReportPrinter.ApplyTabStops(_rulers(1), _pageHeader)
                        Call ReportPrinter.ApplyFormatting(_pageHeader, 1, 1)

                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1125532), 0, _pageHeader)

                        Call ReportPrinter.AddSectionEntry(33, 33, _rulerIndex, _sectionLists)
                        Call ReportPrinter.WriteBlankLine(_pageHeader)

                        ' Ruler 2 sets the column stops for the caption and data rows, while ruler
                        ' 1 serves only the title block.
                        Call ReportPrinter.SetRulerSixTabStops(_rulers(2), _
                                                          7, 0.5, 1.75, 3.75, 4.35, 5.2, 5.75, 6.75, 0, 0, _
                                                          1, 1, 1, 1, 1)
                        Call ReportPrinter.ApplyTabStops(_rulers(2), _pageHeader)

                        '   Put all parameter values in the header
                        If _dataSet.Channels <= 1 Then
                            ' A single channel gets a fixed caption; otherwise the caption is the
                            ' variable name of the factor at index Retries.
                            _groupCaption = StringTable.GetString(143770)
                        Else
                            _groupCaption = _dataSet.Factors(_dataSet.Retries).VarName
                        End If

                        Call ReportPrinter.WriteRow("", 0, StringTable.GetString(728665), 0, StringTable.GetString(1125605), 0, "", 0, StringTable.GetString(799954), 0, _pageHeader)

                        Call ReportPrinter.WriteRow(_groupCaption, 0, StringTable.GetString(1006349), 0, StringTable.GetString(561774), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _pageHeader)

                        Call ReportPrinter.ApplyFormatting(_pageHeader, 0, 0)
                    End If

                    ' A fresh array is built per row, and only slots 1 through 5 are filled.
                    _outputFields = New Object(7) {}
                    With _sectionRows(_groupRow)
                        _outputFields(1) = .Sequence
                        _outputFields(2) = _dataSet.Tags(_columnIndex)
                        _outputFields(3) = ValueFormatter.FormatValue(.Spots(_columnIndex).Intensity, _dataSet.Path)
                        ' Background uses a format from the string table, unlike intensity and
                        ' noise, which use the data set's Path.
                        _outputFields(4) = ValueFormatter.FormatValue(.Spots(_columnIndex).Background, StringTable.GetString(5586))
                        _outputFields(5) = ValueFormatter.FormatValue(.Spots(_columnIndex).Noise, _dataSet.Path)
                    End With

                    Call ReportPrinter.WriteRow(_outputFields(1), 0, _outputFields(2), _dataSet.Rows, _outputFields(3), _dataSet.Rows, _outputFields(4), _dataSet.Rows, _outputFields(5), _dataSet.Rows, _pageHeader)

                    ' Clearing the flag makes the next written row repeat the header block.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        _titleWritten = 0
                    End If
                End If
            Next
        Next

        Call ReportPrinter.WriteBlankLine(_pageHeader)

        ' Four note lines and a blank line are added only when Width is nonzero.
        If _dataSet.Width <> 0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(1125624), 0, _pageHeader)
            Call ReportPrinter.WriteCells(StringTable.GetString(1125794), 0, _pageHeader)
            Call ReportPrinter.WriteCells(StringTable.GetString(1125956), 0, _pageHeader)
            Call ReportPrinter.WriteCells(StringTable.GetString(1126140), 0, _pageHeader)
            Call ReportPrinter.WriteBlankLine(_pageHeader)
        End If

        Call ReportPrinter.WriteBlankLine(_pageHeader)

    End Sub

End Class
End Namespace
