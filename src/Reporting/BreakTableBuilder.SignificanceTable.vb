' Writes one significance-table section of a report through ReportPrinter, with every call styling
' the shared Header object. It sets the output width, writes the title block and section title,
' then a two-row column heading, then either result rows or a single note depending on IsDirty.
' Call order matters, because ApplyFormatting and ApplyTabStops change Header state that the
' writes after them use.
Namespace Reporting
Partial Friend NotInheritable Class BreakTableBuilder

    Private Sub BuildReport()
        ' When IsDirty is set the output width is 11, otherwise 6.
        If IsDirty Then
            ReportSettings.PageLayout.OutputWidth = 11
        Else
            ReportSettings.PageLayout.OutputWidth = 6
        End If
        Header.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(Header)
        ReportPrinter.ApplyFormatting(Header, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(1), Header)
        Header.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(736429), SectionTreeTitle, 0, Header)
        Header.Color = System.Drawing.Color.FromArgb(ReportSettings.TitleColor)
        If ReportSettings.PrintTitle <> 0 Then ReportPrinter.WriteCells(StringTable.GetString(37189) & SectionTreeTitle & StringTable.GetString(36888), 0, Header)

        ' Clearing Color keeps the title colour from reaching the cells written below.
        Header.Color = Nothing
        ReportPrinter.ApplyFormatting(Header, 0, 0)
        If IsDirty Then
            ' Both conditions must hold for the first pair of notes; otherwise the second pair is
            ' written.
            If Order = 2 And Rank = 2 Then
                ReportPrinter.WriteCells(StringTable.GetString(1338507), 0, Header)
                ReportPrinter.WriteCells(StringTable.GetString(1338534), 0, Header)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1338561), 0, Header)
                ReportPrinter.WriteCells(StringTable.GetString(1338632), 0, Header)
            End If
        End If
        ' Ruler 11 replaces ruler 1, so the heading and data rows use their own tab stops.
        ReportPrinter.ApplyTabStops(_rulers(11), Header)
        ReportPrinter.ApplyFormatting(Header, 1, 0)
        ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(893770), 0, StringTable.GetString(362985), 0, StringTable.GetString(119935), 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, Header)
        ' Bandwidth is embedded in the sixth heading cell, the same value the captions below
        ' compare against.
        ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(487539), 0, StringTable.GetString(947637), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) & CStr(Bandwidth) & StringTable.GetString(233983), 0, Header)
        ReportPrinter.ApplyFormatting(Header, 0, 0)
        If IsDirty Then
            ' Cells run from index 1 to 6 to match the six arguments of WriteRow; index 0 is never
            ' read.
            ReDim _rowValues(6)
            _rowValues(1) = StringTable.GetString(1338711)
            _rowValues(2) = StringTable.GetString(946714)
            _rowValues(3) = ValueFormatter.FormatValue(X, Source)
            _rowValues(4) = ValueFormatter.FormatValue(Y, CStr(0))
            _rowValues(5) = ValueFormatter.FormatValue(Z, Category)
            ' When Z is -1.7E+308, cell 6 stays Nothing. Otherwise the strict comparison picks the
            ' caption: with Bandwidth 0.05, Z of 0.03 gives string 199614 and Z of 0.05 gives
            ' 199621.
            If Z <> -1.7E+308 Then
                Caption = If(Z < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                _rowValues(6) = Caption
            End If
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)

            ' Re-dimensioning discards the first row's cells, so any cell not set below is
            ' Nothing.
            ReDim _rowValues(6)
            _rowValues(1) = StringTable.GetString(947608)
            ' Only when Y is at most 1 and Order is 2 is a ScaleX row written. Otherwise the label
            ' gets a suffix, cells 2 to 6 stay Nothing, and a note follows.
            If Y <= 1 And Order = 2 Then
                _rowValues(2) = StringTable.GetString(946714)
                _rowValues(3) = ""
                _rowValues(4) = ""
                _rowValues(5) = ValueFormatter.FormatValue(ScaleX, Category)
                If ScaleX <> -1.7E+308 Then
                    Caption = If(ScaleX < Bandwidth, StringTable.GetString(199614), StringTable.GetString(199621))
                    _rowValues(6) = Caption
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)
            Else
                _rowValues(1) &= StringTable.GetString(193246)
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, Header)
                ReportPrinter.WriteBlankLine(Header)
                ReportPrinter.WriteCells(StringTable.GetString(1338754), 0, Header)
            End If
        Else
            ' Without IsDirty, no data rows are written, only a note.
            ReportPrinter.WriteBlankLine(Header)
            ReportPrinter.WriteCells(StringTable.GetString(1338827), 0, Header)
        End If

        ReportPrinter.WriteSectionBreaks(Header)
    End Sub

End Class
End Namespace
