' Writes the serial-correlation section of the report: a note line, a three-column table of 24
' serial correlations with a limit derived from the residual count, and then a Durbin-Watson
' block. Each table is laid out the same way: column widths and decimal places build a ruler, its
' tab stops are applied to _document, and header and data rows follow. When the model's N exceeds
' the configured maximum, a message replaces the Durbin-Watson figures and a jump to the end skips
' their computation and the closing section breaks.
Imports System.Math

Namespace Reporting
Partial NotInheritable Class ReportBuilder14

    Private Sub WriteSerialCorrelation()

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164530))
        End With
        ReportPrinter.AddSectionEntry(154, 129, _sectionIndex, _sectionLists)

        'Output Heading
        ReportSettings.PageLayout.OutputWidth = 24
        _document.FirstSectionTitle = 1

        'Output data table
        Dim FmtV(8) As Integer
        ' Index 0 is a zero-width leading column. Columns 1, 3 and 5 show lag numbers and use
        ' FmtV(0), and columns 2, 4 and 6 show correlations and use FmtV(2).
        FmtV(0) = 0 : FmtV(1) = _model.FmtV(0) : FmtV(2) = _model.FmtV(2)
        FmtV(3) = _model.FmtV(0) : FmtV(4) = _model.FmtV(2)
        FmtV(5) = _model.FmtV(0) : FmtV(6) = _model.FmtV(2)
        FmtV(7) = _model.FmtV(0) : FmtV(8) = _model.FmtV(0)
        Dim Wid(8) As Double
        Dim Col, T As ReportTypes.RulerType
        Wid(0) = 0
        Wid(1) = 0.5 : Wid(2) = 1.4
        Wid(3) = 0.8 : Wid(4) = 1 : Wid(5) = 0.8 : Wid(6) = 1 : Wid(7) = 0.8 : Wid(8) = 1
        ' The title block below uses _rulers(2), so Col only takes effect when its tab stops are
        ' applied before the header rows.
        ReportPrinter.BuildRulerFromSpacing(Col, DoubleSpaced, Wid, FmtV)
        _document.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1164581), 0, _document)

        'Actual data table
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyTabStops(Col, _document)
        ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _document)
        ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' Each row shows three lags side by side, for example row 3 shows lags 3, 11 and 19, so
        ' the table covers lags 1 to 24. _rowIndex is a field and holds 9 after the loop.
        For _rowIndex = 1 To 8
            ReportPrinter.WriteRow(_rowIndex, DoubleSpaced, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex), _model.Fmt(2)), DoubleSpaced, _rowIndex + 8, DoubleSpaced, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex + 8), _model.Fmt(2)), DoubleSpaced, _rowIndex + 16, DoubleSpaced, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex + 16), _model.Fmt(2)), DoubleSpaced, _document)
        Next

        'Messages
        _correlationLimitText = ReportSettings.ValueNotAvailable
        ' For example, 100 non-missing residuals give 2 / Sqrt(100) = 0.2. With a count of zero
        ' the division is skipped and the text stays ValueNotAvailable.
        If _model.NumNoMissResid > 0 Then _correlationLimitText = ValueFormatter.FormatValue(2 / Sqrt(_model.NumNoMissResid), _model.Fmt(2))
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.WriteCells(StringTable.GetString(1164644) & _correlationLimitText, 0, _document)
        ReportPrinter.WriteSectionBreaks(_document)

        ReportPrinter.ApplyFormatting(_document, 1, 1)
        _document.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(769160), 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ' MaxN is set from the settings before the comparison. If N is larger, three message lines
        ' are written and the jump bypasses the calculation and the section breaks.
        _model.DW.MaxN = ReportSettings.MaxDurbinWatsonN
        If _model.DW.MaxN < _model.N Then 'Report the problem
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(953873) & ReportSettings.MaxDurbinWatsonN & StringTable.GetString(953978), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(954163) & _model.N, 0, _document)
            ReportPrinter.WriteBlankLine(_document)
            GoTo Line1470
        End If
        ' This call fills _model.DW.DW, PosProb and NegProb, which the rows below read.
        ModelInitializer.ComputeDurbinWatson(0, _model)
        Dim NumDecP As Integer = _model.FmtV(12) 'Do (12) and (8) with same number of decimal places
        ' Everything after Else belongs to the Else branch, so the result is 0 if either setting
        ' is 0 and otherwise the larger of the two. For example, 3 and 4 give 4. Only column 2 of
        ' the new ruler uses it.
        If _model.FmtV(8) = 0 Then NumDecP = 0 Else If _model.FmtV(12) = 0 Then NumDecP = 0 Else NumDecP = _model.FmtV(12) : If _model.FmtV(8) > _model.FmtV(12) Then NumDecP = _model.FmtV(8)
        ' ReDim without Preserve clears both arrays, so no width or format from the correlation
        ' table carries into the new ruler T.
        ReDim FmtV(8)
        FmtV(0) = 0 : FmtV(1) = _model.FmtV(0) : FmtV(2) = NumDecP
        FmtV(3) = _model.FmtV(0) : FmtV(4) = _model.FmtV(0)
        FmtV(5) = _model.FmtV(0) : FmtV(6) = _model.FmtV(0)
        FmtV(7) = _model.FmtV(0) : FmtV(8) = _model.FmtV(0)
        ReDim Wid(8)
        Wid(0) = 0
        Wid(1) = 0.5 : Wid(2) = 3.5
        Wid(3) = 0.7 : Wid(4) = 1 : Wid(5) = 0.7 : Wid(6) = 1 : Wid(7) = 0.7 : Wid(8) = 1
        ReportPrinter.BuildRulerFromSpacing(T, DoubleSpaced, Wid, FmtV)
        ReportPrinter.ApplyTabStops(T, _document)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, StringTable.GetString(800326), 0, _document)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(899391), 0, StringTable.GetString(1164498), 0, _document)
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(1164806), 0, _model.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_model.DW.DW, _model.Fmt(12)), DoubleSpaced, _document)
        ' A negative probability leaves the label blank. A value below AlphaAssumptions takes one
        ' label and any other value takes the second.
        If _model.DW.PosProb < 0 Then LineText = "" Else If _model.DW.PosProb < _model.AlphaAssumptions Then LineText = StringTable.GetString(199614) Else LineText = StringTable.GetString(199621)
        ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_model.DW.PosProb, _model.Fmt(8)), DoubleSpaced, LineText, 0, _document)
        ' NegProb is compared against AlphaAssumptions.
        If _model.DW.NegProb < 0 Then LineText = "" Else If _model.DW.NegProb < _model.AlphaAssumptions Then LineText = StringTable.GetString(199614) Else LineText = StringTable.GetString(199621)
        ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_model.DW.NegProb, _model.Fmt(8)), DoubleSpaced, LineText, 0, _document)
        ReportPrinter.WriteSectionBreaks(_document)

        'Exit here
Line1470:
    End Sub

End Class
End Namespace
