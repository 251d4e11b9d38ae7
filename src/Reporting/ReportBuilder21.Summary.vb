' Writes the summary and detailed-table sections of a report onto the shared Sheet through
' ReportPrinter, one row at a time. WriteSummary lists label and percent pairs from
' _backComponents, then optional date lines and four count lines. WriteDataRows lists six-column
' rows from Records and calls WriteTitleBlock to write the column headers. Both reset the shared
' IsBlockStart and FooterWritten flags at the start. IsBlockStart goes back to 0 whenever the
' current page passes the page limit, so the next row gets a fresh header. RowValues is a shared
' row buffer that is re-dimensioned before each row.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports Nevron.System
Imports Nevron.Presentation
Imports Nevron.Chart


Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21


    ''' <summary>
    ''' Short, one-page table. Each row is a label and its percent, followed by date and count
    ''' footer lines.
    ''' </summary>
    Private Sub WriteSummary()

        '------------------------------------------------------------------------------
        '        Work for small table capable of being on one page
        '------------------------------------------------------------------------------

        IsBlockStart = 0
        FooterWritten = 0

        Sheet.FirstSectionTitle = 1

        'NOT in IC50 laucher format, just put out whatever
        If _tableRows = 0 Then

            ' IsBlockStart was just cleared, so BuildRuler runs here before the single placeholder
            ' line.
            If IsBlockStart = 0 Then
                BuildRuler()
            End If

            ReportPrinter.WriteCells(StringTable.GetString(898006), 0, StringTable.GetString(898006), 0, Sheet)

            FooterWritten = 1

        Else

            ' _lineStyle is a shared field used as the loop counter, so it holds the last row
            ' index after the loop ends.
            For _lineStyle = 1 To _tableRows

                If IsBlockStart = 0 Then
                    BuildRuler()
                End If

                ' ReDim without Preserve clears every slot. This keeps text from the previous row
                ' out of the current one.
                ReDim RowValues(9)
                With _backComponents(_lineStyle)
                    RowValues(1) = .Label
                    RowValues(2) = .PercentLabel
                End With

                ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Sheet)

                ' Once the page limit is passed, clearing IsBlockStart makes the next iteration
                ' call BuildRuler again.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                    IsBlockStart = 0
                End If

                FooterWritten = 1

            Next

        End If

        ' The blank separator is written only when at least one of the two date lines below will
        ' follow.
        If _partitionCount <> 0 Or _sectionRowCount <> 0 Then
            ReportPrinter.WriteBlankLine(Sheet)
        End If
        ' _meanValue and _deviation are OLE Automation date numbers. Date.FromOADate throws if a
        ' value is outside the range it accepts.
        If _partitionCount <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1289538) & Date.FromOADate(_meanValue).ToString(DateFormat) & StringTable.GetString(1289597), 0, Sheet)
        End If
        If _sectionRowCount <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1289710) & Date.FromOADate(_deviation).ToString(DateFormat) & StringTable.GetString(1289597), 0, Sheet)
        End If

        ReportPrinter.WriteBlankLine(Sheet)

        ' Ruler 7 sets the tab stops for the label and count pairs that follow.
        ReportPrinter.ApplyTabStops(_rulers(7), Sheet)

        ReportPrinter.WriteCells(StringTable.GetString(1289767), 0, _panelIndex, 0, Sheet)

        ReportPrinter.WriteCells(StringTable.GetString(1289822), 0, LabelCount, 0, Sheet)

        ' This count is what remains after removing the other two. For example, _panelIndex 10,
        ' LabelCount 3 and _groupIndex 2 give 5.
        ReportPrinter.WriteCells(StringTable.GetString(1289881), 0, _panelIndex - LabelCount - _groupIndex, 0, Sheet)

        ReportPrinter.WriteCells(StringTable.GetString(1289940), 0, _groupIndex, 0, Sheet)

        ReportPrinter.WriteBlankLine(Sheet)
        ReportPrinter.WriteBlankLine(Sheet)

    End Sub

    ''' <summary>
    ''' Writes the column header for the long table. While FooterWritten is 0, a title block and a
    ''' section title come first; otherwise a blank line is written instead.
    ''' </summary>
    Private Sub WriteTitleBlock()

        If FooterWritten = 0 Then

            ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
            Sheet.TitleRuler = _rulers(1)
            ' OutputWidth is set before ReportPrinter.WriteTitleBlock, which runs next.
            ReportSettings.PageLayout.OutputWidth = 20

            ReportPrinter.WriteTitleBlock(Sheet)
            ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
            ReportPrinter.ApplyFormatting(Sheet, 1, 1)

            ' With more than one label, the section title gets the first label of the current data
            ' type appended; otherwise a fixed title is used.
            If LabelCount > 1 Then

                FooterLine = StringTable.GetString(1290003) + DataTypes(LabelIndex).Label(0)
            Else
                FooterLine = StringTable.GetString(753154)
            End If

            ReportPrinter.WriteSectionTitle(FooterLine, 0, Sheet)
            ReportPrinter.WriteBlankLine(Sheet)
        Else
            ReportPrinter.WriteBlankLine(Sheet)
        End If

        ' Ruler 4 lays out the six data columns. The two header rows are written with formatting
        ' on, and formatting is turned off for the body rows.
        ReportPrinter.ApplyTabStops(_rulers(4), Sheet)

        ReportPrinter.ApplyFormatting(Sheet, 1, 1)

        ReportPrinter.WriteRow(StringTable.GetString(1290086), 0, "", 0, "", 0, StringTable.GetString(128886), 0, "", 0, StringTable.GetString(913405), 0, Sheet)

        ReportPrinter.WriteRow(StringTable.GetString(608678), 0, StringTable.GetString(809229), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(413761), 0, StringTable.GetString(1290107), 0, Sheet)

        ReportPrinter.ApplyFormatting(Sheet, 0, 0)

        ' Marks the header as written, so WriteDataRows skips it until a page overflow clears the
        ' flag.
        IsBlockStart = 1


    End Sub

    ''' <summary>
    ''' Long table that can span pages. Each record is one six-column row, and the header is
    ''' repeated after each page overflow.
    ''' </summary>
    Private Sub WriteDataRows()

        '------------------------------------------------------------------------------
        '        Work for big table to be broken on page
        '------------------------------------------------------------------------------

        IsBlockStart = 0
        FooterWritten = 0

        Sheet.FirstSectionTitle = 1

        For RecordIndex = 1 To DateXSimIndex

            If IsBlockStart = 0 Then
                WriteTitleBlock()
            End If

            ReDim RowValues(9)
            With Records(RecordIndex)
                RowValues(1) = .Label
                RowValues(2) = .Description

                ' When the date column is on, only the final record is shown as dates. Column 3
                ' holds its XValue as a date, column 5 is blank, and column 6 holds DateValue plus
                ' an optional note marker.
                If UseDateColumn <> 0 Then
                    If RecordIndex = DateXSimIndex Then
                        RowValues(3) = Date.FromOADate(.XValue).ToString(DateFormat)
                        RowValues(5) = ""
                        If HasNote <> 0 Then
                            NoteSuffix = StringTable.GetString(193246)
                        Else
                            NoteSuffix = ""
                        End If
                        RowValues(6) = Date.FromOADate(DateValue).ToString(DateFormat) & NoteSuffix
                    Else
                        RowValues(3) = ValueFormatter.FormatValue(.XValue, ReportSettings.NumberFormats(FirstColumnIndex))
                        RowValues(5) = ValueFormatter.FormatValue(.ZValue, ReportSettings.NumberFormats(LabelColumnIndex))
                        RowValues(6) = DataTypes(LabelIndex).XSim(RecordIndex)
                    End If
                Else
                    RowValues(3) = ValueFormatter.FormatValue(.XValue, ReportSettings.NumberFormats(FirstColumnIndex))
                    RowValues(5) = ValueFormatter.FormatValue(.ZValue, ReportSettings.NumberFormats(LabelColumnIndex))
                    RowValues(6) = DataTypes(LabelIndex).XSim(RecordIndex)
                End If

                ' Column 4 is formatted the same way for every record.
                RowValues(4) = ValueFormatter.FormatValue(.YValue, ReportSettings.NumberFormats(ValueColumnIndex))
            End With

            ' Each of the six cells is passed with the same flag, 2.
            ReportPrinter.WriteRow(RowValues(1), 2, RowValues(2), 2, RowValues(3), 2, RowValues(4), 2, RowValues(5), 2, RowValues(6), 2, Sheet)

            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                IsBlockStart = 0
            End If

        Next

        ' The note line is written only when the final row carried the note marker.
        If UseDateColumn <> 0 AndAlso HasNote <> 0 Then
            ReportPrinter.WriteBlankLine(Sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1290124) & ExportNote & StringTable.GetString(557114), 0, Sheet)
        End If

        ReportPrinter.WriteBlankLine(Sheet)
        ReportPrinter.WriteBlankLine(Sheet)

    End Sub


End Class
End Namespace
