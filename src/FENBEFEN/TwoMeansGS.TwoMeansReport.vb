' Writes one report section as a table with one row per stage in _looks. Each row shows three
' probabilities for each of two groups and two probabilities that compare the groups. Any
' probability below _probabilityThreshold is shown in red. BuildReport counts the lines it writes
' and reprints the title block and column headers whenever that count is reset at a page limit. It
' works through the shared fields _report, _rowValues and _looks. ResetState and Shutdown have
' empty bodies.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Reporting
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region "    Procedures for TwoMean"

    Private Sub BuildReport()

        ' This arrangement of this procedure is due to my

        ' frustration with how HTML and rtf order the

        ' cells within a row. Basically, the result is

        ' that every row must be present but that only

        ' some subset of the cells need appear.

        Dim NumTests As Integer

        Dim WHRuler As ReportTypes.RulerType
        Dim TestColors() As Color

        Dim i, j As Integer

        Dim Color As Color

        Call ReportPrinter.AddSectionEntry(71, 65, TitleRow, _sectionLists)

        NumTests = 0
        ' The table width grows with the stage count, so five stages give an output width of 12.
        ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages
        ' Entry 0 of _looks only supplies NumStages; the stage results are read from entries 1
        ' through NumStages.
        For i = 1 To _looks(0).NumStages

            ' A zero count means this is either the first stage or a new page after the limit was
            ' reached, so the title and header block is written before the row.
            If NumTests = 0 Then

                With _report
                    .FirstSectionTitle = 1
                    ' The break note is added to the title only when break parameters define at
                    ' least one break.
                    If _breakParams.NumBreaks > 0 Then
                        .Ptt.Line1a = StringTable.GetString(340341)
                        .Ptt.Line1b = _breakNote
                    End If

                    .TitleRuler = _rulers(1)

                    ReportPrinter.WriteTitleBlock(_report)

                    Dim Col As Double = 0.85
                    ' These ten widths line up with the ten cells passed to each WriteRow call
                    ' below.
                    Dim SizeArr() As Double = {0, 0.5, 1.1, Col, Col, Col, Col, Col, Col, Col}
                    Call ReportPrinter.ApplyRulerPreset(0, SizeArr, WHRuler)

                    Call ReportPrinter.ApplyTabStops(WHRuler, _report)

                    Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1320766), 0, _report)

                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)

                    Call ReportPrinter.WriteCells(StringTable.GetString(1320825) & ValueFormatter.FormatValue(_probabilityThreshold, PValueFormat), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                    Call ReportPrinter.WriteBlankLine(_report)

                    ' These three header rows each pass ten cells, each paired with a 0 argument,
                    ' in the same order as the data rows.
                    Call ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320890), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320909), 0, StringTable.GetString(1320928), 0, StringTable.GetString(1320947), 0, _report)
                    Call ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(1320966), 0, StringTable.GetString(1320985), 0, StringTable.GetString(1321004), 0, StringTable.GetString(1320966), 0, StringTable.GetString(1320985), 0, StringTable.GetString(1321004), 0, StringTable.GetString(1321023), 0, StringTable.GetString(1321023), 0, _report)
                    Call ReportPrinter.WriteRow(StringTable.GetString(339539), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, _
                                   StringTable.GetString(1321042), 0, StringTable.GetString(1321042), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                    ' The header block is counted as seven lines against the page limit.
                    NumTests = NumTests + 7
                End With
            End If


            ' ReDim without Preserve clears the previous stage's values, so a column skipped below
            ' prints as empty rather than repeating old numbers. Index 0 is never used.
            ReDim _rowValues(9)
            ReDim TestColors(9)
            For j = 1 To 9
                TestColors(j) = Color.Black
            Next j

            _rowValues(1) = CStr(i)

            With _looks(i)

                ' Group 1 needs at least three observations; with fewer, columns 2 to 4 stay blank
                ' and black.
                If .M1.N >= 3 Then
                    _rowValues(2) = ValueFormatter.FormatValue(.Nt1.Sb1Prob, PValueFormat)
                    ' A value is red only if it is nonnegative and below the threshold. With a
                    ' threshold of 0.05, a value of 0.03 turns red, while 0.07 or any negative
                    ' value stays black.
                    If .Nt1.Sb1Prob < _probabilityThreshold And .Nt1.Sb1Prob >= 0 Then _
                     TestColors(2) = Color.Red
                    _rowValues(3) = ValueFormatter.FormatValue(.Nt1.B2prob, PValueFormat)
                    If .Nt1.B2prob < _probabilityThreshold And .Nt1.B2prob >= 0 Then _
                     TestColors(3) = Color.Red
                    _rowValues(4) = ValueFormatter.FormatValue(.Nt1.OmniProb, PValueFormat)
                    If .Nt1.OmniProb < _probabilityThreshold And .Nt1.OmniProb >= 0 Then _
                     TestColors(4) = Color.Red
                End If

                If .M2.N >= 3 Then
                    _rowValues(5) = ValueFormatter.FormatValue(.Nt2.Sb1Prob, PValueFormat)
                    If .Nt2.Sb1Prob < _probabilityThreshold And .Nt2.Sb1Prob >= 0 Then _
                     TestColors(5) = Color.Red
                    _rowValues(6) = ValueFormatter.FormatValue(.Nt2.B2prob, PValueFormat)
                    If .Nt2.B2prob < _probabilityThreshold And .Nt2.B2prob >= 0 Then _
                     TestColors(6) = Color.Red
                    _rowValues(7) = ValueFormatter.FormatValue(.Nt2.OmniProb, PValueFormat)
                    If .Nt2.OmniProb < _probabilityThreshold And .Nt2.OmniProb >= 0 Then _
                     TestColors(7) = Color.Red
                End If

                ' The two between-group probabilities are filled only when both groups have at
                ' least three observations.
                If .M1.N >= 3 And .M2.N >= 3 Then
                    _rowValues(8) = ValueFormatter.FormatValue(.TT.FProb, PValueFormat)
                    If .TT.FProb < _probabilityThreshold And .TT.FProb >= 0 Then _
                     TestColors(8) = Color.Red
                    _rowValues(9) = ValueFormatter.FormatValue(.LT.FProb, PValueFormat)
                    If .LT.FProb < _probabilityThreshold And .LT.FProb >= 0 Then _
                        TestColors(9) = Color.Red

                End If
                NumTests = NumTests + 1


                Call ReportPrinter.WriteColoredRow(_rowValues(1), 0, TestColors(1), _rowValues(2), 0, TestColors(2), _rowValues(3), 0, _
                               TestColors(3), _rowValues(4), 0, TestColors(4), _rowValues(5), 0, TestColors(5), _
                               _rowValues(6), 0, TestColors(6), _rowValues(7), 0, TestColors(7), _rowValues(8), 0, _
                               TestColors(8), _rowValues(9), 0, TestColors(9), _report)

                ' With a PageLimit of 50, the 7 header lines plus 43 stage rows reach the limit,
                ' and the next stage starts again with a header. The reset is skipped after the
                ' last stage, so no header is left pending.
                If NumTests >= ReportSettings.PageLayout.PageLimit And i < _looks(0).NumStages Then NumTests = 0
            End With

        Next i

        Color = Color.Black

        ' A legend follows the table. The first text is written in black, and the next line is
        ' written in red to explain the red cells.
        Call ReportPrinter.WriteBlankLine(_report)
        Call ReportPrinter.WriteStyled(StringTable.GetString(1321061), 0, Color, _report)

        Color = Color.Red

        Call ReportPrinter.WriteStyledLine(StringTable.GetString(1307198), 0, Color, _report)

        ' Section breaks are written last, after the table and legend.
        Call ReportPrinter.WriteSectionBreaks(_report)

    End Sub

    ''' <summary>
    ''' The body is empty, so calling it leaves _rowValues and the other fields unchanged.
    ''' </summary>
    Private Sub ResetState()

    End Sub

    ''' <summary>
    ''' The body is empty, so calling it releases nothing and writes nothing to _report.
    ''' </summary>
    Private Sub Shutdown()

    End Sub


#End Region

End Class
End Namespace
