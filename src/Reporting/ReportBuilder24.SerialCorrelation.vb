' Writes a report's serial-correlation section. It first writes a table of autocorrelations for
' lags 1 to 24, with a significance limit below it. It then writes a Durbin-Watson table. Each
' table fills a format array and a width array, builds a ruler from them and applies its tab stops
' before writing rows through ReportPrinter into the shared _header. Values come from
' _modelResults. The Durbin-Watson statistics are computed by ModelInitializer only after a
' sample-size check passes; otherwise the method returns early.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

    Private Sub WriteSerialCorrelation()

        Dim fmth() As Integer
        Dim wmth() As Double
        Dim Ncooh As Integer
        Dim Ruler1 As ReportTypes.RulerType
        Dim Ruler2 As ReportTypes.RulerType

        'Create The Heading for this report'
        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164530))
        End With
        Dim HeadingVPos As Integer = 154
        Dim HeadingHPos As Integer = 129
        ReportPrinter.AddSectionEntry(HeadingVPos, HeadingHPos, _sectionIndex, _sectionLists)
        ReportSettings.PageLayout.OutputWidth = 24

        _header.FirstSectionTitle = 1
        ' Slot 0 of fmth and wmth is zero. Slots 1, 3 and 5 take the lag-column format FmtV(0),
        ' and slots 2, 4 and 6 take the value-column format FmtV(2), matching the six cells each
        ' table row writes.
        ReDim fmth(8)
        fmth(0) = 0
        fmth(1) = _modelResults.FmtV(0)
        fmth(2) = _modelResults.FmtV(2)
        fmth(3) = _modelResults.FmtV(0)
        fmth(4) = _modelResults.FmtV(2)
        fmth(5) = _modelResults.FmtV(0)
        fmth(6) = _modelResults.FmtV(2)
        fmth(7) = _modelResults.FmtV(0)
        fmth(8) = _modelResults.FmtV(0)

        ReDim wmth(8)
        wmth(0) = 0.0#
        wmth(1) = 0.5
        wmth(2) = 1.4
        wmth(3) = 0.7
        wmth(4) = 1.0
        wmth(5) = 0.7
        wmth(6) = 1.0
        wmth(7) = 0.7
        wmth(8) = 1.0

        ReportPrinter.BuildRulerFromSpacing(Ruler1, DecimalPlaces, wmth, fmth)
        ' The title block is laid out with the shared ruler at _rulers(2). Ruler1 only governs the
        ' table once ApplyTabStops is called below.
        _header.TitleRuler = _rulers(2)

        ReportPrinter.WriteTitleBlock(_header)
        ReportPrinter.ApplyFormatting(_header, 1, 1)

        ReportPrinter.WriteSectionTitle(StringTable.GetString(1164581), 0, _header)

        ReportPrinter.ApplyTabStops(Ruler1, _header)
        ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _header)
        ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _header)


        ReportPrinter.ApplyFormatting(_header, 0, 0)

        ' Each row prints three lag/value pairs, so row r shows lags r, r+8 and r+16; row 3 shows
        ' lags 3, 11 and 19. SerialCorr must therefore hold entries up to index 24. _rowIndex is a
        ' class field, not a local.
        For _rowIndex = 1 To 8
            ReportPrinter.WriteRow(_rowIndex, DecimalPlaces, ValueFormatter.FormatValue(_modelResults.Mat.SerialCorr(_rowIndex), _modelResults.Fmt(2)), DecimalPlaces, _rowIndex + 8, DecimalPlaces, ValueFormatter.FormatValue(_modelResults.Mat.SerialCorr(_rowIndex + 8), _modelResults.Fmt(2)), DecimalPlaces, _rowIndex + 16, DecimalPlaces, ValueFormatter.FormatValue(_modelResults.Mat.SerialCorr(_rowIndex + 16), _modelResults.Fmt(2)), DecimalPlaces, _header)
        Next _rowIndex
        ' SerialCorrelationCutoff stays as the limit when no non-missing residuals exist, so the square root of
        ' zero is never divided into.
        _defaultValue = ReportSettings.SerialCorrelationCutoff
        ' The limit is 2 divided by the square root of the count, formatted like the correlations.
        ' With 100 non-missing residuals it is 2/10 = 0.2.
        If (_modelResults.NumNoMissResid > 0) Then
            _defaultValue = ValueFormatter.FormatValue(2.0 / Math.Sqrt(_modelResults.NumNoMissResid), _modelResults.Fmt(2))
        End If

        ReportPrinter.WriteCells(StringTable.GetString(1164644) & _defaultValue, 0, _header)
        ReportPrinter.WriteSectionBreaks(_header)
        ReportPrinter.ApplyFormatting(_header, 1, 1)

        _header.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _header)
        ReportPrinter.WriteBlankLine(_header)

        ' When N exceeds MaxN, this exits before ModelInitializer.ComputeDurbinWatson runs, so no
        ' Durbin-Watson values are written, only the notes about the limit.
        _modelResults.DW.MaxN = ReportSettings.MaxDurbinWatsonN
        ' Only an N strictly greater than the limit takes the early exit; an N equal to the limit
        ' is still computed.
        If (_modelResults.DW.MaxN < _modelResults.N) Then
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(953873) + CStr(ReportSettings.MaxDurbinWatsonN) + StringTable.GetString(953978), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954163) + CStr(_modelResults.N), 0, _header)
            ReportPrinter.WriteBlankLine(_header)
            Exit Sub
        End If
        ' Fills the DW, PosProb and NegProb fields that are formatted below, so it must run before
        ' any of them are read.
        ModelInitializer.ComputeDurbinWatson(0, _modelResults)

        'Place the statistics into the table.
        Ncooh = _modelResults.FmtV(12)
        ' The statistic column's width is zero when either FmtV(8) or FmtV(12) is zero, and
        ' otherwise the larger of the two; for example, 4 and 3 give 4.
        If (_modelResults.FmtV(8) = 0) Then
            Ncooh = 0
        ElseIf (_modelResults.FmtV(12) = 0) Then
            Ncooh = 0
        Else
            Ncooh = _modelResults.FmtV(12)
            If (_modelResults.FmtV(8) > _modelResults.FmtV(12)) Then Ncooh = _modelResults.FmtV(8)
        End If

        ReDim fmth(8)
        fmth(0) = 0
        fmth(1) = _modelResults.FmtV(0)
        fmth(2) = Ncooh
        fmth(3) = _modelResults.FmtV(0)
        fmth(4) = _modelResults.FmtV(0)
        fmth(5) = _modelResults.FmtV(0)
        fmth(6) = _modelResults.FmtV(0)
        fmth(7) = _modelResults.FmtV(0)
        fmth(8) = _modelResults.FmtV(0)

        ReDim wmth(8)
        wmth(0) = 0.0#
        wmth(1) = 0.5
        ' The label column gets weight 3.5 here, against 1.4 in the first table, widening it
        ' relative to the other columns.
        wmth(2) = 3.5
        wmth(3) = 0.7
        wmth(4) = 1.0
        wmth(5) = 0.7
        wmth(6) = 1.0
        wmth(7) = 0.7
        wmth(8) = 1.0

        ReportPrinter.BuildRulerFromSpacing(Ruler2, DecimalPlaces, wmth, fmth)
        ReportPrinter.ApplyTabStops(Ruler2, _header)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, StringTable.GetString(800326), 0, _header)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(899391), 0, StringTable.GetString(1164498), 0, _header)
        ' The third header row appends AlphaAssumptionsStr to its last cell, so that column's
        ' heading includes the alpha text used in the comparisons below.
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(1164806), 0, _modelResults.AlphaAssumptionsStr + StringTable.GetString(898819), 0, _header)

        ReportPrinter.ApplyFormatting(_header, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_modelResults.DW.DW, _modelResults.Fmt(12)), DecimalPlaces, _header)
        ' _exportFileName holds the third cell's text: empty for a negative probability, one
        ' string when the probability is below AlphaAssumptions, another otherwise. Cases are
        ' tested in order, so a negative value never reaches the alpha test.
        Select Case _modelResults.DW.PosProb
            Case Is < 0.0#
                _exportFileName = ""
            Case Is < _modelResults.AlphaAssumptions
                _exportFileName = StringTable.GetString(199614)
            Case Else
                _exportFileName = StringTable.GetString(199621)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_modelResults.DW.PosProb, _modelResults.Fmt(8)), DecimalPlaces, _exportFileName, 0, _header)
        ' NegProb is compared with AlphaAssumptions, as PosProb is above.
        Select Case _modelResults.DW.NegProb
            Case Is < 0.0#
                _exportFileName = ""
            Case Is < _modelResults.AlphaAssumptions
                _exportFileName = StringTable.GetString(199614)
            Case Else
                _exportFileName = StringTable.GetString(199621)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_modelResults.DW.NegProb, _modelResults.Fmt(8)), DecimalPlaces, _exportFileName, 0, _header)

        ReportPrinter.WriteBlankLine(_header)

    End Sub

End Class
End Namespace
