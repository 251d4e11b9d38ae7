' Writes a paged table of per-stage results for the look scheme indexed by TM. A heading block
' carries a section title, the maximum info value, the alternative-hypothesis text and the
' baseline. It is followed by three header rows and then one row per stage from 1 to _sampleCount.
' ROW counts the rows written since the last heading. When the page limit is reached, ROW goes
' back to zero so the heading is printed again before the next stage. All output goes through the
' shared _report object and ReportPrinter, using the class's format fields.
Option Strict Off
Option Explicit On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' ROW is passed ByRef, so the caller receives the number of rows written since the last
    ''' heading.
    ''' </summary>
    Private Sub WriteStageReport(ByVal TM As Integer, ByRef ROW As Integer)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim TABRU As ReportTypes.RulerType

        ' Starting ROW at zero makes the first stage print the heading block.
        ROW = 0
        _report.FirstSectionTitle = 1

        ReportSettings.PageLayout.PageBreakFlag = -1
        Dim STARTROW As Integer = 1
        ' If _sampleCount is below 1 the loop body never runs, so no heading or rows appear and
        ' only section breaks are written.
        For K = STARTROW To _sampleCount
            ' J starts at 0, so the first pass always writes the heading. After that J stays 1,
            ' and only a ROW reset at a page limit reprints it.
            If ROW = 0 Or J = 0 Then
                ' PAR is rebuilt at each heading and handed to ApplyRulerPreset with preset 0 to
                ' fill TABRU. TABRU then sets the tab stops for the table. LO3 and HI3 are
                ' repeated across slots 3 to 8.
                Dim PAR(9) As Double
                J = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                Dim LO3 As Double
                Dim HI3 As Double
                LO3 = 0.8
                HI3 = 1.0
                PAR(0) = 0.0
                PAR(1) = 0.5
                PAR(2) = 1.3
                PAR(3) = HI3
                PAR(4) = LO3
                PAR(5) = LO3
                PAR(6) = HI3
                PAR(7) = HI3
                PAR(8) = HI3
                PAR(9) = 0.01
                ReportPrinter.ApplyRulerPreset(0, PAR, TABRU)
                ReportPrinter.ApplyTabStops(TABRU, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1324532) + _looks(TM).InfoTitle, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(1321596) + ValueFormatter.FormatValue(_looks(TM).InfoValMax, _valueFormat), 0, _report)
                ' The alternative-hypothesis text is read from look 0 whatever TM is.
                ReportPrinter.WriteCells(StringTable.GetString(1321639) + _looks(0).AltHypoStr, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322668) + ValueFormatter.FormatValue(_baseline, PowerFormat), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                Dim TB(11) As String
                Dim TC(11) As String
                Dim TA(11) As String
                TB(0) = StringTable.GetString(553478)
                TB(1) = StringTable.GetString(553478)
                TB(2) = StringTable.GetString(553478)
                TB(3) = StringTable.GetString(119935)
                TB(4) = StringTable.GetString(119935)
                TB(5) = StringTable.GetString(119935)
                TB(6) = StringTable.GetString(119935)
                TB(7) = StringTable.GetString(802546)
                TB(8) = ""
                TB(9) = StringTable.GetString(50054)
                TB(10) = StringTable.GetString(50054)
                TB(11) = StringTable.GetString(50054)
                TC(0) = StringTable.GetString(553478)
                TC(1) = StringTable.GetString(191267)
                TC(2) = StringTable.GetString(191267)
                TC(3) = StringTable.GetString(119935)
                TC(4) = StringTable.GetString(119935)
                TC(5) = StringTable.GetString(119935)
                TC(6) = StringTable.GetString(119935)
                TC(7) = StringTable.GetString(576102)
                TC(8) = ""
                TC(9) = StringTable.GetString(50054)
                TC(10) = StringTable.GetString(50054)
                TC(11) = StringTable.GetString(50054)
                TA(0) = StringTable.GetString(191256)
                TA(1) = StringTable.GetString(1324249)
                TA(2) = StringTable.GetString(1324856)
                TA(3) = StringTable.GetString(1236333)
                TA(4) = StringTable.GetString(1236338)
                TA(5) = StringTable.GetString(1316788)
                TA(6) = StringTable.GetString(1316793)
                TA(7) = StringTable.GetString(1324879)
                TA(8) = ""
                TA(9) = StringTable.GetString(50054)
                TA(10) = StringTable.GetString(50054)
                TA(11) = StringTable.GetString(50054)
                ' For any look scheme other than 0, the sixth and seventh column labels of the
                ' third header row are replaced.
                If TM > 0 Then
                    TA(5) = StringTable.GetString(1324505)
                    TA(6) = StringTable.GetString(1324510)
                End If
                ReportPrinter.WriteBlankLine(_report)
                ' Each header row writes array entries 0 to 8, giving nine cells, with the ninth
                ' blank.
                ReportPrinter.WriteRow(TB(0), 0, TB(1), 0, TB(2), 0, TB(3), 0, TB(4), 0, TB(5), 0, TB(6), 0, TB(7), 0, TB(8), 0, _report)
                ReportPrinter.WriteRow(TC(0), 0, TC(1), 0, TC(2), 0, TC(3), 0, TC(4), 0, TC(5), 0, TC(6), 0, TC(7), 0, TC(8), 0, _report)
                ReportPrinter.WriteRow(TA(0), 0, TA(1), 0, TA(2), 0, TA(3), 0, TA(4), 0, TA(5), 0, TA(6), 0, TA(7), 0, TA(8), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' ReDim without Preserve gives a fresh, empty eleven-slot array for every stage. Slot
            ' 0 is skipped and slots 1 to 8 are filled below. Slot 9 is written while still empty,
            ' which matches the blank ninth header cell.
            ReDim _rowValues(10)
            I = 0

            With _looks(TM)
                I = I + 1
                _rowValues(I) = K.ToString
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.InfoPropsAct(K), PropsFormat)
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.InfoVal(K), _valueFormat)
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.N1(K), _countFormat)
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.N2(K), _countFormat)
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.Sig1Stg(K), _stdDevFormat)
                I = I + 1
                _rowValues(I) = ValueFormatter.FormatValue(.Sig2Stg(K), _stdDevFormat)
                I = I + 1
                ' The last filled column is the cumulative spent value for stage K, taken from BE
                ' and shown in PowerFormat.
                _rowValues(I) = ValueFormatter.FormatValue(.BE.LoSpentCum(K), PowerFormat)

                ' ROW is counted before the write, so it includes the row just printed.
                ROW = ROW + 1
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)
                ' The page check comes after the row is written. For example, if stage 12 fills
                ' the last allowed page, ROW becomes 0 and stage 13 starts with a new heading
                ' block.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    ROW = 0
                End If
            End With
        Next K
        ' Section breaks are written once, after every stage has been printed.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

End Class
End Namespace
