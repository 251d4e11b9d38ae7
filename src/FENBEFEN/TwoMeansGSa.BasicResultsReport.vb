' Writes a basic-results table for look d into _report through the ReportPrinter helpers, with one
' data row for each stratum from 1 to _sectionCount2. Before the first row, a header block is
' written: the title block, ruler and tab stops, section title, three summary lines and three
' heading rows. The same header is written again whenever the page limit is reached. Through e,
' the caller gets back the number of rows written since the last header. The values come from
' _looks(d), except the alternative-hypothesis line, which reads _looks(0).
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

#Region " Class ------------------------------------------------------------------"

#Region " Data Members "

#End Region

#Region " Private Methods "

    '! --- -----------------------------------------------------------------------
    '! Name:		BuildReport
    '! Purpose:	Displays the TXTextControl report of basic results, etc.
    '! --- -----------------------------------------------------------------------
    Private Sub BuildReport(ByVal d As Integer, ByRef e As Integer)

        ' ObsCnt only changes from 0 to 1, after the first header, so together with e it forces
        ' the header on the first pass.
        Dim ObsCnt As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim p1 As String()
        Dim p2 As String()
        Dim ph As String()
        Dim MainRuler As ReportTypes.RulerType

        Dim VS1 As Double
        Dim VS2 As Double

        '------------------------------------------------------ Initialize Variables
        ObsCnt = 0
        ' e also serves as a row counter for the current page, and zero means the next row needs a
        ' new header block.
        e = 0

        '--------------------------------------------------- Set Range for First Text
        _report.FirstSectionTitle = 1
        ReportSettings.PageLayout.PageBreakFlag = -1

        '-------------------------------------------------- Increment Through Strata
        For ii = 1 To _sectionCount2
            ' Example: with three strata and the page limit never reached, the header is written
            ' once and e ends at 3. If the limit is reached after row 2, e resets to 0 and row 3
            ' starts under a new header.
            If (e = 0 Or ObsCnt = 0) Then

                ObsCnt = 1
                '-------------------------------------------------- Table Header
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                VS1 = 0.8
                VS2 = 1.0
                ' Ten ruler positions are passed to ApplyRulerPreset, which is given MainRuler,
                ' and MainRuler's tab stops are then applied to the report. The rows below write
                ' nine cells.
                Dim RulTab() As Double = {0, 0.5, 1.3, VS2, VS1, VS1, VS2, VS2, VS2, 0.01}
                ReportPrinter.ApplyRulerPreset(0, RulTab, MainRuler)
                ReportPrinter.ApplyTabStops(MainRuler, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' Formatting 1,1 is used for the section title and the heading rows, and it is set
                ' back to 0,0 for the summary lines and the data rows.
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1324532) & _looks(d).InfoTitle, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)

                ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(d).InfoValMax, _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)

                ReportPrinter.WriteCells(StringTable.GetString(1322668) & ValueFormatter.FormatValue(_alphaLevel, _spentFormat), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ' Each heading array holds twelve entries, but only the first nine are written,
                ' one for each cell of WriteRow.
                p1 = {StringTable.GetString(553478), StringTable.GetString(553478), StringTable.GetString(553478), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(802546), "", StringTable.GetString(50054), StringTable.GetString(50054), StringTable.GetString(50054)}
                p2 = {StringTable.GetString(553478), StringTable.GetString(191267), StringTable.GetString(191267), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(119935), StringTable.GetString(576102), "", StringTable.GetString(50054), StringTable.GetString(50054), StringTable.GetString(50054)}
                ph = {StringTable.GetString(191256), StringTable.GetString(1324249), StringTable.GetString(1324856), StringTable.GetString(1236333), StringTable.GetString(1236338), StringTable.GetString(1316788), StringTable.GetString(1316793), StringTable.GetString(1324879), "", StringTable.GetString(50054), StringTable.GetString(50054), StringTable.GetString(50054)}
                ' For any look other than look 0, headings six and seven, which sit over the two
                ' Sig columns, are replaced with other text.
                If d > 0 Then
                    ph(5) = StringTable.GetString(1324505)
                    ph(6) = StringTable.GetString(1324510)
                End If
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteRow(p1(0), 0, p1(1), 0, p1(2), 0, p1(3), 0, p1(4), 0, p1(5), 0, p1(6), 0, p1(7), 0, p1(8), 0, _report)
                ReportPrinter.WriteRow(p2(0), 0, p2(1), 0, p2(2), 0, p2(3), 0, p2(4), 0, p2(5), 0, p2(6), 0, p2(7), 0, p2(8), 0, _report)
                ReportPrinter.WriteRow(ph(0), 0, ph(1), 0, ph(2), 0, ph(3), 0, ph(4), 0, ph(5), 0, ph(6), 0, ph(7), 0, ph(8), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            '------------------------------------------------------------- Data Table
            ReDim _rowValues(10)
            j = 0
            With _looks(d)
                j = j + 1
                _rowValues(j) = ii.ToString()
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.InfoPropsAct(ii), _infoFractionFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.InfoVal(ii), _valueFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.N1(ii), _countFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.N2(ii), _countFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.Sig1Stg(ii), StdDevFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.Sig2Stg(ii), StdDevFormat)
                j = j + 1
                _rowValues(j) = ValueFormatter.FormatValue(.BE.LoSpentCum(ii), _spentFormat)
            End With
            ' The row is counted before it is written, so e already includes it when the page
            ' check runs.
            e = e + 1
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)
            ' Once the current page reaches PageLimit, setting e to zero makes the next iteration
            ' repeat the header block.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then e = 0
        Next ii
        ' Section breaks are written once, after the rows for all strata.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

#End Region

#End Region

End Class

End Namespace
