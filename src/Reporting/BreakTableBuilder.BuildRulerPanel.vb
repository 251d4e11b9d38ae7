' Writes one report panel for result number d: a title block and section title, then either a
' small three-row results table with a summary line, or a short fallback message when SampleSize
' is off. The panel is drawn through ReportPrinter calls on the shared Header object, so the order
' of ruler, formatting and color changes decides which lines they affect. Row cells are staged in
' the shared _rowValues array and passed to WriteRow six text/flag pairs at a time. The table's
' data comes from ResultItems(d).
Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder

    ''' <summary>
    ''' The argument d selects both the ResultItems entry that is shown and the section title and
    ''' header texts; only 1, 2 and 3 have their own title and headers.
    ''' </summary>
    Private Sub BuildRulerPanel(ByVal d As Integer)

        ' The output width is set before anything is written: 13 when SampleSize is on, whatever d
        ' is, and 6 otherwise.
        If SampleSize Then
            If d = 1 Then
                ReportSettings.PageLayout.OutputWidth = 13
            ElseIf d = 2 Then
                ReportSettings.PageLayout.OutputWidth = 13
            Else
                ReportSettings.PageLayout.OutputWidth = 13
            End If
        Else
            ReportSettings.PageLayout.OutputWidth = 6
        End If

        ' Ruler 1 sets the title layout; it is applied before the title and section title are
        ' written.
        Header.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(Header)
        ReportPrinter.ApplyFormatting(Header, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(1), Header)
        Header.FirstSectionTitle = 1
        ' For a d other than 1, 2 or 3, no section title is written, but the rest of the panel
        ' still reads ResultItems(d).
        If d = 1 Then
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1337786), SectionTreeTitle, 0, Header)
        ElseIf d = 2 Then
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1337841), SectionTreeTitle, 0, Header)
        ElseIf d = 3 Then
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1337950), SectionTreeTitle, 0, Header)
        End If

        ' The title color is set only around the optional title line and then cleared, so later
        ' lines use the default color.
        Header.Color = Drawing.Color.FromArgb(ReportSettings.TitleColor)
        If ReportSettings.ShowTitle Then ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, Header)
        Header.Color = Nothing

        ReportPrinter.ApplyFormatting(Header, 0, 0)

        If SampleSize Then
            ReportPrinter.WriteCells(StringTable.GetString(1338023), 0, Header)

            ReportPrinter.WriteBlankLine(Header)
            ' Ruler 7 replaces ruler 1 so that the six-column table lines up on its own tab stops.
            ReportPrinter.ApplyTabStops(_rulers(7), Header)
            ReportPrinter.ApplyFormatting(Header, 1, 0)

            ' The two header rows for each d differ only in their second column; the last cell of
            ' the second row includes the current Bandwidth value.
            If d = 1 Then
                ReportPrinter.WriteRow( _
                    StringTable.GetString(797597), 0, _
                    StringTable.GetString(892831), 0, _
                    StringTable.GetString(128886), 0, _
                    StringTable.GetString(50054), 0, _
                    StringTable.GetString(892861), 0, _
                    StringTable.GetString(796544), 0, Header)

                ReportPrinter.WriteRow( _
                    StringTable.GetString(1338094), 0, _
                    StringTable.GetString(895106), 0, _
                    StringTable.GetString(951429), 0, _
                    StringTable.GetString(387208), 0, _
                    StringTable.GetString(799963), 0, _
                StringTable.GetString(913744) & Bandwidth & StringTable.GetString(233983), 0, Header)

            ElseIf d = 2 Then

                ReportPrinter.WriteRow( _
                    StringTable.GetString(797597), 0, _
                    StringTable.GetString(915714), 0, _
                    StringTable.GetString(128886), 0, _
                    StringTable.GetString(50054), 0, _
                    StringTable.GetString(892861), 0, _
                    StringTable.GetString(796544), 0, Header)

                ReportPrinter.WriteRow( _
                    StringTable.GetString(1338094), 0, _
                    StringTable.GetString(1338117), 0, _
                    StringTable.GetString(951429), 0, _
                    StringTable.GetString(387208), 0, _
                    StringTable.GetString(799963), 0, _
                StringTable.GetString(913744) & Bandwidth & StringTable.GetString(233983), 0, Header)

            ElseIf d = 3 Then

                ReportPrinter.WriteRow( _
                    StringTable.GetString(797597), 0, _
                    StringTable.GetString(895106), 0, _
                    StringTable.GetString(128886), 0, _
                    StringTable.GetString(50054), 0, _
                    StringTable.GetString(892861), 0, _
                    StringTable.GetString(796544), 0, Header)

                ReportPrinter.WriteRow( _
                    StringTable.GetString(1338094), 0, _
                    StringTable.GetString(1338138), 0, _
                    StringTable.GetString(951429), 0, _
                    StringTable.GetString(387208), 0, _
                    StringTable.GetString(799963), 0, _
                StringTable.GetString(913744) & Bandwidth & StringTable.GetString(233983), 0, Header)

            End If

            ReportPrinter.ApplyFormatting(Header, 0, 0)

            ' ReDim clears every slot to Nothing. If the first probability fails its check, column
            ' 6 of the first row is therefore left empty.
            ReDim _rowValues(6)

            _rowValues(1) = StringTable.GetString(1338157)

            ' Columns 2 to 4 are filled once and then reused unchanged by all three rows. Only the
            ' label and columns 5 and 6 change between rows.
            _rowValues(2) = ResultItems(d).SupportData

            _rowValues(3) = ValueFormatter.FormatValue(ResultItems(d).Statistic, Suffix)

            _rowValues(4) = ValueFormatter.FormatValue(ResultItems(d).Estimate, Source)

            _rowValues(5) = ValueFormatter.FormatValue(ResultItems(d).Probability, Category)


            ' A caption is chosen only when the value differs from -1.7E+308. For example, with
            ' Probability 0.03 and Bandwidth 0.05, string 199614 is used; with 0.08, string 199621
            ' is used.
            If ResultItems(d).Probability <> -1.7E+308 Then
                Caption = If(ResultItems(d).Probability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                _rowValues(6) = Caption
            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)


            ' The second and third rows set column 6 explicitly in both branches, so a caption
            ' from the row before cannot carry over.
            _rowValues(1) = StringTable.GetString(1338198)

            _rowValues(5) = ValueFormatter.FormatValue(ResultItems(d).SecondProbability, Category)

            If ResultItems(d).SecondProbability <> -1.7E+308 Then
                Caption = If(ResultItems(d).SecondProbability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                _rowValues(6) = Caption
            Else
                _rowValues(6) = Nothing
            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)


            _rowValues(1) = StringTable.GetString(1338239)

            _rowValues(5) = ValueFormatter.FormatValue(ResultItems(d).ThirdProbability, Category)

            If ResultItems(d).ThirdProbability <> -1.7E+308 Then
                Caption = If(ResultItems(d).ThirdProbability < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                _rowValues(6) = Caption
            Else
                _rowValues(6) = Nothing
            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)

            ReportPrinter.WriteBlankLine(Header)

            ' A summary line follows the table. It is built from the item's Label and from its
            ' Measure, which is formatted by QuoteNumber.
            ReportPrinter.WriteCells(StringTable.GetString(1338266) & ResultItems(d).Label & StringTable.GetString(567839) & ValueFormatter.QuoteNumber(ResultItems(d).Measure, False) & StringTable.GetString(198807), 0, Header)

            ' Only panel 2 adds a line showing half of Total. Because "/" does not truncate, a
            ' Total of 7 is shown as 3.5.
            If d = 2 Then
                ReportPrinter.WriteCells(StringTable.GetString(1338307) & CStr(ResultItems(d).Total / 2), 0, Header)
            End If

        Else

            ' When SampleSize is off, no table is written, only a blank line and one fixed
            ' message.
            ReportPrinter.WriteBlankLine(Header)
            ReportPrinter.WriteCells(StringTable.GetString(1338386), 0, Header)

        End If

        ' Section breaks close the panel on both paths.
        ReportPrinter.WriteSectionBreaks(Header)
    End Sub

End Class
End Namespace
