' Writes one report section through ReportPrinter, with Header as the target that every call
' receives. It sets the output width, writes a title block, a section title and an optional
' colored heading. It then writes either a five-column table of estimate, standard error and
' limits for three style objects, plus an auxiliary row and a footnote line, or a single message
' line. It ends with section breaks. Order matters: tab stops and formatting are applied before
' the rows they govern, and formatting is reset to (0, 0) after the title and header rows.
Namespace Reporting
    Partial Friend NotInheritable Class BreakTableBuilder

        Private Sub BuildRulerLayout()

            ' Width is 12 when IsBusy is set and 6 otherwise; the same IsBusy test later chooses
            ' between the table and the single message line.
            If IsBusy Then
                ReportSettings.PageLayout.OutputWidth = 12
            Else
                ReportSettings.PageLayout.OutputWidth = 6
            End If

            ' Ruler 1 is stored on Header before WriteTitleBlock and is also passed to
            ' ApplyTabStops, so the title block and section title use the same ruler.
            Header.TitleRuler = _rulers(1)
            Call ReportPrinter.WriteTitleBlock(Header)
            Call ReportPrinter.ApplyFormatting(Header, 1, 1)
            Call ReportPrinter.ApplyTabStops(_rulers(1), Header)
            Header.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1338969), SectionTreeTitle, 0, Header)

            ' Header.Color is set only around the optional heading and cleared to Nothing
            ' afterward, so it is set only while that heading may be written.
            Header.Color = Color.FromArgb(ReportSettings.TitleColor)
            ' The heading is written only when ShowSectionHeading is nonzero; SectionTreeTitle is
            ' placed between two table strings.
            If ReportSettings.ShowSectionHeading <> 0 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, Header)
            End If
            Header.Color = Nothing

            Call ReportPrinter.ApplyFormatting(Header, 0, 0)

            If IsBusy Then
                ' Ruler 8 provides the tab stops for the table. Both header rows pass flag 0 for
                ' all five cells, and Quality is converted with CStr and put in front of two
                ' column titles.
                Call ReportPrinter.ApplyTabStops(_rulers(8), Header)
                Call ReportPrinter.ApplyFormatting(Header, 1, 0)
                Call ReportPrinter.WriteRow(StringTable.GetString(892831), 0,
                                          StringTable.GetString(553478), 0,
                                          StringTable.GetString(811881), 0,
                                          CStr(Quality) & StringTable.GetString(912599), 0,
                                          CStr(Quality) & StringTable.GetString(912614), 0,
                                          Header)
                Call ReportPrinter.WriteRow(StringTable.GetString(340278), 0,
                                          StringTable.GetString(340963), 0,
                                          StringTable.GetString(804524), 0,
                                          StringTable.GetString(847078), 0,
                                          StringTable.GetString(847078), 0,
                                          Header)
                Call ReportPrinter.ApplyFormatting(Header, 0, 0)

                ' ReDim without Preserve discards earlier contents and allows indices 0 to 5; only
                ' 1 to 5 are used.
                ReDim _rowValues(5)

                _rowValues(1) = StringTable.GetString(1339002)
                _rowValues(2) = ValueFormatter.FormatValue(PrimaryStyle.Estimate, Suffix)
                _rowValues(3) = ValueFormatter.FormatValue(PrimaryStyle.StandardError, Suffix)
                _rowValues(4) = ValueFormatter.FormatValue(PrimaryStyle.LowerLimit, Suffix)
                _rowValues(5) = ValueFormatter.FormatValue(PrimaryStyle.UpperLimit, Suffix)
                ' The label column gets flag 0 and each value column gets DoubleFlag; the next two
                ' rows follow the same layout.
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag,
                                          _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, Header)

                _rowValues(1) = StringTable.GetString(1339013)
                _rowValues(2) = ValueFormatter.FormatValue(SecondaryStyle.Estimate, Suffix)
                _rowValues(3) = ValueFormatter.FormatValue(SecondaryStyle.StandardError, Suffix)
                _rowValues(4) = ValueFormatter.FormatValue(SecondaryStyle.LowerLimit, Suffix)
                _rowValues(5) = ValueFormatter.FormatValue(SecondaryStyle.UpperLimit, Suffix)
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag,
                                          _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, Header)

                _rowValues(1) = StringTable.GetString(1339060)
                _rowValues(2) = ValueFormatter.FormatValue(TertiaryStyle.Estimate, Suffix)
                _rowValues(3) = ValueFormatter.FormatValue(TertiaryStyle.StandardError, Suffix)
                _rowValues(4) = ValueFormatter.FormatValue(TertiaryStyle.LowerLimit, Suffix)
                _rowValues(5) = ValueFormatter.FormatValue(TertiaryStyle.UpperLimit, Suffix)
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag,
                                          _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, Header)

                ' Columns 3 to 5 are cleared to empty strings because _rowValues is reused;
                ' without this the tertiary row's values would print again in this row.
                _rowValues(1) = StringTable.GetString(1339113)
                _rowValues(2) = ValueFormatter.FormatValue(PrimaryStyle.AuxiliaryValue, Suffix)
                _rowValues(3) = ""
                _rowValues(4) = ""
                _rowValues(5) = ""
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), DoubleFlag, _rowValues(3), DoubleFlag,
                                          _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, Header)

                Call ReportPrinter.WriteBlankLine(Header)

                ' The footnote label and formatted value are joined into a single string and
                ' written as one cell with WriteCells rather than as a row.
                _rowValues(1) = StringTable.GetString(1339160) & ValueFormatter.FormatValue(PrimaryStyle.FootnoteValue, Suffix)
                Call ReportPrinter.WriteCells(_rowValues(1), 0, Header)
            Else
                Call ReportPrinter.WriteBlankLine(Header)
                Call ReportPrinter.WriteCells(StringTable.GetString(1339265), 0, Header)
            End If

            ' Section breaks are written in both branches.
            Call ReportPrinter.WriteSectionBreaks(Header)

        End Sub

    End Class
End Namespace
