' Writes the boundary table for one design as a section of the report, one row for each stage from
' 1 to _sampleCount. A heading block is written before the first row and again after any row that
' leaves the current page at or past the page limit. nPieces carries that state, and resetting it
' to zero requests a new heading. The design type in _looks(0).GSDesign and the alternative
' hypothesis choose a list of column indices. That one list picks both the header texts and the
' row values, so the header arrays and _rowValues share the same index layout. Stages up to the
' reported design and the actual stage count also get the test statistic and a result text, which
' comes from comparing the statistic with the effective bounds.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Math
Imports RENLEVO1.cGlobals
Imports RENLEVO1.RptLayouts
Imports RENLEVO1.cEPS
Imports RENLEVO1.NVOUT
Imports RENLEVO1.NVOut2
Imports RENLEVO1.newcdf
Imports RENLEVO1.DirectoryServices
Imports TXTextControl
Imports Microsoft.Win32
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports RENLEVO1.nwcs
Imports Nevron.Presentation
Imports System.Drawing.Font
Imports System.Drawing
Imports Nevron.Chart.VectorImageSupport
Imports System.IO.Stream
Imports System.Drawing.GraphicsUnit
Imports RENLEVO1.NVOUT3
Imports Reporting


Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " Generate "

    ' ---------------------------------------------------------------------
    '  NAME: WriteSectionReport
    '
    '  DESC: Writes the table of boundaries, one row for each stage. The
    '        heading is written again whenever the page limit is reached.
    '  PARAMS:
    '        Input
    '              col      Index of the design being reported.
    '        Output
    '              nPieces  Rows written since the last heading.
    ' ---------------------------------------------------------------------
    Private Sub WriteSectionReport(ByVal col As Integer, ByRef nPieces As Integer)
        Dim headerRows As Integer
        Dim ruler As ReportTypes.RulerType
        ' nPieces starts at zero, and this alone makes the first pass write the heading. After
        ' that, the counter is the only link between the page check at the bottom of the loop and
        ' the heading test at the top.
        nPieces = 0
        Dim started As Integer = 0
        ' Both settings are made once per call, before the first heading is written.
        _looks(col).BE.LoSpentCum(0) = 0
        _report.FirstSectionTitle = 1
        Dim columns() As Integer
        Dim stage As Integer
        Dim headerLine1(), headerLine2(), headerLine3(), headerLine4(), headerLine5() As String
        Dim resultText As String
        ' Until one of the design cases below replaces it, only index 0 (the stage number) is
        ' selected. A design or hypothesis value that no case below matches leaves the previous
        ' selection in place.
        columns = New Integer() {0}
        ' If _sampleCount is below 1, the loop body never runs: no heading or rows are written,
        ' nPieces stays 0 and only the section breaks are emitted.
        For stage = 1 To _sampleCount
            ' A heading is written on the first stage and after each page-limit reset. started
            ' covers the first pass independently of nPieces.
            If nPieces = 0 Or started = 0 Then
                '  First time through print the headings
                started = 1
                ' Each repeated heading starts again from the title ruler. Formatting is switched
                ' to 1,1 for the titles and header lines and back to 0,0 for the plain lines and
                ' the rows.
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' The section title is the looked-up text followed by the design index; for
                ' example, col 3 appends "3".
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1322809) & col.ToString(), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The maximum information value is read from the reported design's entry at index
                ' col and formatted with _valueFormat. The hypothesis text always comes from entry
                ' 0.
                ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(col).InfoMaxVal(col), _valueFormat), 0, _report)
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                '  Set the table entries.
                headerLine5 = New String() {
                    StringTable.GetString(553478),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(915714),
                    StringTable.GetString(915714),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(556896),
                    StringTable.GetString(340985),
                    StringTable.GetString(913449)}
                ' The five header lines are parallel arrays of 14 entries, indices 0 to 13,
                ' sharing the index layout of _rowValues. Index 0 is the stage, 1 to 8 are the low
                ' and high bounds of BE, BH, BFE and BFH, 11 is the statistic, 12 the information
                ' proportion and 13 the result.
                headerLine4 = New String() {
                    StringTable.GetString(553478),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(1324110),
                    StringTable.GetString(1324131),
                    StringTable.GetString(1320664),
                    StringTable.GetString(1320681),
                    StringTable.GetString(913449),
                    StringTable.GetString(913449),
                    StringTable.GetString(556896),
                    StringTable.GetString(340985),
                    StringTable.GetString(913449)}
                headerLine3 = New String() {
                    StringTable.GetString(553478),
                    StringTable.GetString(1320664),
                    StringTable.GetString(1320681),
                    StringTable.GetString(1320664),
                    StringTable.GetString(1320681),
                    StringTable.GetString(1324152),
                    StringTable.GetString(1324152),
                    StringTable.GetString(183110),
                    StringTable.GetString(183110),
                    StringTable.GetString(1320664),
                    StringTable.GetString(1320681),
                    StringTable.GetString(556896),
                    StringTable.GetString(340985),
                    StringTable.GetString(913449)}
                headerLine2 = New String() {
                    StringTable.GetString(553478),
                    StringTable.GetString(183066),
                    StringTable.GetString(183066),
                    StringTable.GetString(1324173),
                    StringTable.GetString(1324173),
                    StringTable.GetString(1324190),
                    StringTable.GetString(1324190),
                    StringTable.GetString(1324211),
                    StringTable.GetString(1324211),
                    StringTable.GetString(183110),
                    StringTable.GetString(183110),
                    StringTable.GetString(585775),
                    StringTable.GetString(191267),
                    StringTable.GetString(913449)}
                headerLine1 = New String() {
                    StringTable.GetString(191256),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(1324228),
                    StringTable.GetString(1324228),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(879567),
                    StringTable.GetString(363750),
                    StringTable.GetString(1324249),
                    StringTable.GetString(805212)}
                ReportPrinter.WriteBlankLine(_report)

                ' Each design sets the header depth, a ruler preset and the index list. The depth
                ' is 3 for designs 1 to 3 and 4 for designs 4 to 9. The preset number follows the
                ' column count: 13 for five columns, 14 for six, 16 for eight.
                Select Case _looks(0).GSDesign
                    Case 1
                        headerRows = 3
                        ' The preset number and the width list build the local ruler, which is
                        ' then applied to _report.
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(13, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        ' For example, design 1 shows index 1 (the BE low bound) for hypothesis 1
                        ' and index 2 (the BE high bound) for hypothesis 2. This matches the
                        ' one-sided checks in the result text below.
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 2, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 1, 12, 13}
                        End Select
                    Case 2
                        headerRows = 3
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(14, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        columns = New Integer() {0, 11, 1, 2, 12, 13}
                    Case 3
                        headerRows = 3
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(14, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 3, 2, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 1, 4, 12, 13}
                        End Select
                    Case 4
                        headerRows = 4
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(14, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 5, 2, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 1, 6, 12, 13}
                        End Select
                    Case 5
                        headerRows = 4
                        ' Designs 5 and 6 print eight columns, so they use preset 16 with twelve
                        ' widths.
                        Dim widths() As Double = {0, 0.5, 1.3, 0.9, 0.9, 0.9, 0.9, 1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(16, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        columns = New Integer() {0, 11, 1, 2, 5, 6, 12, 13}
                    Case 6
                        headerRows = 4
                        Dim widths() As Double = {0, 0.5, 1.3, 0.9, 0.9, 0.9, 0.9, 1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(16, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 3, 2, 5, 8, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 1, 4, 7, 6, 12, 13}
                        End Select
                    Case 7
                        headerRows = 4
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(13, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 9, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 10, 12, 13}
                        End Select
                    Case 8
                        headerRows = 4
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(14, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        columns = New Integer() {0, 11, 9, 10, 12, 13}
                    Case 9
                        headerRows = 4
                        Dim widths() As Double = {0, 0.5, 1.3, 1, 1, 1.1, 0.2, 0.1, 0.1, 0.1, 0.1, 0.1}
                        ReportPrinter.ApplyRulerPreset(14, widths, ruler)
                        ReportPrinter.ApplyTabStops(ruler, _report)
                        Select Case _looks(0).AlternativeHypo
                            Case 2
                                columns = New Integer() {0, 11, 5, 8, 12, 13}
                            Case 1
                                columns = New Integer() {0, 11, 7, 6, 12, 13}
                        End Select
                End Select

                ' The same columns list is used here and for every row below, so a header cell and
                ' a row cell line up whenever they share an index.
                ApplyOperationsByWidth(headerRows, columns, headerLine1, headerLine2, headerLine3, headerLine4, headerLine5, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' ReDim without Preserve gives a fresh 21-entry array at each stage. Any index not set
            ' below, such as 11 and 13 on bound-only rows, holds Nothing rather than the previous
            ' stage's text.
            ReDim _rowValues(20)
            With _looks(col)
                _rowValues(0) = stage.ToString()
                ' A row gets bounds only when reporting design 0, or when the stage lies past the
                ' reported design or past the actual stage count. Example: col 3, _actualStages 5
                ' and _sampleCount 5 give full rows for stages 1 to 3 and bound-only rows for
                ' stages 4 and 5.
                If col = 0 Or stage > col Or stage > _actualStages Then
                    _rowValues(1) = ValueFormatter.FormatValue(.BE.LoBndZ(stage), Pattern)
                    _rowValues(2) = ValueFormatter.FormatValue(.BE.HiBndZ(stage), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(.BH.LoBndZ(stage), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(.BH.HiBndZ(stage), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(.BFE.LoBndZ(stage), Pattern)
                    _rowValues(6) = ValueFormatter.FormatValue(.BFE.HiBndZ(stage), Pattern)
                    _rowValues(7) = ValueFormatter.FormatValue(.BFH.LoBndZ(stage), Pattern)
                    _rowValues(8) = ValueFormatter.FormatValue(.BFH.HiBndZ(stage), Pattern)
                    _rowValues(12) = ValueFormatter.FormatValue(.InfoPropsAct(stage), PropsFormat)
                Else
                    ' The statistic cell is filled only when Z of the reported design differs from
                    ' -1.7E+308. The printed value is Z from the entry indexed by stage, formatted
                    ' with _zFormat.
                    If .Z <> -1.7E+308 Then
                        _rowValues(11) = ValueFormatter.FormatValue(_looks(stage).Z, _zFormat)
                    End If
                    _rowValues(1) = ValueFormatter.FormatValue(.BE.LoBndZ(stage), Pattern)
                    _rowValues(2) = ValueFormatter.FormatValue(.BE.HiBndZ(stage), Pattern)
                    _rowValues(3) = ValueFormatter.FormatValue(.BH.LoBndZ(stage), Pattern)
                    _rowValues(4) = ValueFormatter.FormatValue(.BH.HiBndZ(stage), Pattern)
                    _rowValues(5) = ValueFormatter.FormatValue(.BFE.LoBndZ(stage), Pattern)
                    _rowValues(6) = ValueFormatter.FormatValue(.BFE.HiBndZ(stage), Pattern)
                    _rowValues(7) = ValueFormatter.FormatValue(.BFH.LoBndZ(stage), Pattern)
                    _rowValues(8) = ValueFormatter.FormatValue(.BFH.HiBndZ(stage), Pattern)
                    _rowValues(12) = ValueFormatter.FormatValue(.InfoPropsAct(stage), PropsFormat)
                    ' The result starts as the default text; the checks below may replace it, and
                    ' later checks win.
                    resultText = StringTable.GetString(1321688)
                    ' Here stage never exceeds col or _sampleCount, so this holds only for stage
                    ' equal to _sampleCount, which already implies col is at least _sampleCount.
                    If col >= _sampleCount And stage >= _sampleCount Then
                        resultText = StringTable.GetString(796525)
                    End If
                    ' The hypothesis selects which effective bounds of the reported delta entry
                    ' are tested at this stage: 0 tests both, 1 only the low bound, 2 only the
                    ' high bound, and any other value keeps the default. The comparisons are
                    ' strict, so a Z equal to a bound keeps the earlier text. Example: with
                    ' hypothesis 0, low -2.1 and up 2.1, a Z of 2.3 gives the upper-crossing text,
                    ' while -1.0 keeps the default.
                    Select Case _looks(0).AlternativeHypo
                        Case 0
                            If _looks(stage).Z < .Del(.iDelRptId).EffBndLow(stage) Then
                                resultText = StringTable.GetString(1321705)
                            End If
                            ' Under hypothesis 0 the upper test runs second, so its text would win
                            ' if both tests held.
                            If _looks(stage).Z > .Del(.iDelRptId).EffBndUp(stage) Then
                                resultText = StringTable.GetString(1321732)
                            End If
                        Case 1
                            If _looks(stage).Z < .Del(.iDelRptId).EffBndLow(stage) Then
                                resultText = StringTable.GetString(1321705)
                            End If
                        Case 2
                            If _looks(stage).Z > .Del(.iDelRptId).EffBndUp(stage) Then
                                resultText = StringTable.GetString(1321732)
                            End If
                    End Select
                    ' Only full rows set the result cell; bound-only rows leave index 13 empty.
                    _rowValues(13) = resultText
                End If
            End With

            ' The count is made before the page check, so after the loop nPieces holds the rows
            ' written since the last heading, or 0 if the last row reached the limit.
            nPieces = nPieces + 1
            ' A row goes through the same writer as the heading, with depth 1 and _rowValues in
            ' all five line slots, picked by the current columns list.
            ApplyOperationsByWidth(1, columns, _rowValues, _rowValues, _rowValues, _rowValues, _rowValues, _report)

            ' The check runs after the row is written, so a new heading comes before the next
            ' stage's row and a heading is never left without a row beneath it.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                nPieces = 0 ' page is full, write the heading again
            End If
        Next
        ' The breaks close the table once, after every stage has been written, whether or not any
        ' rows were written.
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

#End Region

End Class
End Namespace
