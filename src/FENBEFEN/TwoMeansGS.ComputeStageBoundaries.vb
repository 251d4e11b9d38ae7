' Writes the heading section of one stage report for a two-means group-sequential design. The
' caller passes ReportNum as the stage to report, and it indexes both _looks and InfoMaxVal.
' _looks(0) supplies the design-wide facts: stage count, design code, boundary names and skip
' counts. _looks(ReportNum) supplies that stage's values. Output goes in a fixed order: title
' block, ruler and tab stops, section title, header pair, label/value rows, then section breaks.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS
    ''' <summary>
    ''' RowsPrinted is ByRef and is set to zero on entry. No step below adds to it, so the caller
    ''' always gets zero back from this method.
    ''' </summary>
    Private Sub ComputeStageBoundaries(ByVal ReportNum As Integer, ByRef RowsPrinted As Integer)
        Dim TitleRuler As ReportTypes.RulerType
        RowsPrinted = 0

        'top title lines

        Dim TitleCopy As Integer
        Dim cData() As Double
        Dim PoweredEscapeLine As Integer = 0
        ' Resets the first cumulative spent entry of the lower boundary for this stage. This
        ' changes shared state that later code can read, not just the printed output.
        _looks(ReportNum).BE.LoSpentCum(0) = 0.0#
        _report.FirstSectionTitle = 1
        ' Initialize
        TitleCopy = ReportNum
        PoweredEscapeLine = 1
        ' The first stored ruler must be on _report before WriteTitleBlock runs, because the title
        ' block is written from _report's current settings.
        _report.TitleRuler = _rulers(1)
        ReportPrinter.WriteTitleBlock(_report)

        Dim HypTextBox() As String
        ' With ColWidth at 0.01, the array below holds 0, 0.5, 2.5, four columns of 0.01, then
        ' 0.11, 0.21 and 0.01. That is ten values in all.
        Dim ColWidth As Double = 0.01

        ' Set the columns
        cData = New Double() {0.0#, 0.5, 2.5, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth + 0.1, ColWidth + 0.2, 0.01}

        ' Builds TitleRuler from preset 1 and the ten widths in cData. ApplyTabStops then copies
        ' it onto _report, so the two calls must stay in this order.
        ReportPrinter.ApplyRulerPreset(1, cData, TitleRuler)
        ReportPrinter.ApplyTabStops(TitleRuler, _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, _report)

        ' Insert the Header line
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ' The first header pair is written after a blank line and under the formatting set just
        ' above. Formatting then switches to arguments 0,0 for every label/value row that follows.
        HypTextBox = New String() {StringTable.GetString(485590), StringTable.GetString(340963)}
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteCells(HypTextBox(0), 0, HypTextBox(1), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ' Each WriteCells call emits one label/value row: the label text comes from StringTable,
        ' and the value is its third argument.
        ReportPrinter.WriteCells(StringTable.GetString(1321759), 0, _looks(0).NumStages.ToString, 0, _report)

        ' Adds a row for a boundary only when that boundary has skipped looks. Each boundary has a
        ' fixed plot template: BE uses 58, BH 59, BFE 60 and BFH 61. Designs 3 and 6 label BE with
        ' a different string than designs 1, 2, 4 and 5. Designs 6 and 9 label BFE differently
        ' from 4, 5, 7 and 8. A design code outside 1 to 9 adds no row.
        Select Case _looks(0).GSDesign
            Case 1
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321830), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
            Case 2
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321830), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
            Case 3
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321883), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
                If _looks(0).BH.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321940), 0, PlotTemplates(59).ParagraphValues(0), 0, _report)
            Case 4
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321830), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321997), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
            Case 5
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321830), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321997), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
            Case 6
                If _looks(0).BE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321883), 0, PlotTemplates(58).ParagraphValues(0), 0, _report)
                If _looks(0).BH.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321940), 0, PlotTemplates(59).ParagraphValues(0), 0, _report)
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1322050), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
                If _looks(0).BFH.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1322107), 0, PlotTemplates(61).ParagraphValues(0), 0, _report)
            Case 7
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321997), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
            Case 8
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1321997), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
            Case 9
                If _looks(0).BFE.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1322050), 0, PlotTemplates(60).ParagraphValues(0), 0, _report)
                If _looks(0).BFH.NumSkipped > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1322107), 0, PlotTemplates(61).ParagraphValues(0), 0, _report)
        End Select
        ' Prints the stage number of this report, followed by the alternative-hypothesis text held
        ' on _looks(0).
        ReportPrinter.WriteCells(StringTable.GetString(1322164), 0, ReportNum.ToString, 0, _report)
        ReportPrinter.WriteCells(StringTable.GetString(1321639), 0, _looks(0).AltHypoStr, 0, _report)

        ' When Variant is 0, one row per boundary of the design gives the boundary's name. Any
        ' other Variant prints a single fixed pair of strings instead.
        If [Variant] = 0 Then
            Select Case _looks(0).GSDesign
                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                Case 2
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                Case 3
                    ReportPrinter.WriteCells(StringTable.GetString(1322246), 0, _looks(0).BE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322323), 0, _looks(0).BH.Name, 0, _report)
                Case 4
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
                Case 5
                    ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
                Case 6
                    ReportPrinter.WriteCells(StringTable.GetString(1322246), 0, _looks(0).BE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322449), 0, _looks(0).BFE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322323), 0, _looks(0).BH.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322524), 0, _looks(0).BFH.Name, 0, _report)
                Case 7
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
                Case 8
                    ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
                Case 9
                    ReportPrinter.WriteCells(StringTable.GetString(1322449), 0, _looks(0).BFE.Name, 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1322524), 0, _looks(0).BFH.Name, 0, _report)
            End Select

        Else
            ReportPrinter.WriteCells(StringTable.GetString(784333), 0, StringTable.GetString(1322599), 0, _report)
        End If

        ' Runs whatever the Variant is. It uses the same label and name pairs per design as the
        ' Variant 0 branch above, so a design code outside 1 to 9 again writes nothing.
        Select Case _looks(0).GSDesign
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
            Case 2
                ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
            Case 3
                ReportPrinter.WriteCells(StringTable.GetString(1322246), 0, _looks(0).BE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322323), 0, _looks(0).BH.Name, 0, _report)
            Case 4
                ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
            Case 5
                ReportPrinter.WriteCells(StringTable.GetString(1322195), 0, _looks(0).BE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
            Case 6
                ReportPrinter.WriteCells(StringTable.GetString(1322246), 0, _looks(0).BE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322449), 0, _looks(0).BFE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322323), 0, _looks(0).BH.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322524), 0, _looks(0).BFH.Name, 0, _report)
            Case 7
                ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
            Case 8
                ReportPrinter.WriteCells(StringTable.GetString(1322400), 0, _looks(0).BFE.Name, 0, _report)
            Case 9
                ReportPrinter.WriteCells(StringTable.GetString(1322449), 0, _looks(0).BFE.Name, 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1322524), 0, _looks(0).BFH.Name, 0, _report)
        End Select

        ' The baseline is formatted with PowerFormat, while the information values below use
        ' _valueFormat.
        ReportPrinter.WriteCells(StringTable.GetString(1322668), 0, ValueFormatter.FormatValue(_baseline, PowerFormat), 0, _report)

        ' On the last stage, both the design-wide value _looks(0).InfoMaxVal(ReportNum) and this
        ' stage's own value are shown. Earlier stages show only their own value, under another
        ' label. For example, with NumStages 3, report 3 prints two rows, while report 2 prints
        ' one row from _looks(2).InfoMaxVal(2).
        If ReportNum = _looks(0).NumStages Then
            ReportPrinter.WriteCells(StringTable.GetString(1322683), 0, ValueFormatter.FormatValue(_looks(0).InfoMaxVal(ReportNum), _valueFormat), 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1322744), 0, ValueFormatter.FormatValue(_looks(ReportNum).InfoMaxVal(ReportNum), _valueFormat), 0, _report)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(1321596), 0, ValueFormatter.FormatValue(_looks(ReportNum).InfoMaxVal(ReportNum), _valueFormat), 0, _report)
        End If

        ' Closes the section. Anything the caller writes after this lands beyond the breaks.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub
End Class
End Namespace
