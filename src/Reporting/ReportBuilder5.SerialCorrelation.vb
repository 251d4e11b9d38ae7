' Writes a report section of serial correlation coefficients, then a Durbin-Watson section,
' through ReportPrinter calls that all share _header. Each table is laid out by filling a spacing
' array and a width array, turning them into a ruler with BuildRulerFromSpacing, and applying that
' ruler's tab stops before any rows are written. The class fields _rowIndex, _lastValue and
' _defaultFormat hold loop and cell values while the section is written. The Durbin-Watson part
' needs DW.MaxN set before CalcDurbinWatson runs, and it reads DW, PosProb and NegProb only after
' that call.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

    ''' <summary>
    ''' Writes the serial correlation table for lags 1 to 24 and then the Durbin-Watson test, which
    ''' stops early when the sample exceeds ReportSettings.MaxDurbinWatsonN.
    ''' </summary>
    Private Sub BuildLayout()

        Dim TextWidthV() As Integer

        Dim JR As ReportTypes.RulerType
        Dim JR2 As ReportTypes.RulerType

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164530)) 'Serial Correlation Analysis
        End With
        ReportPrinter.AddSectionEntry(154, 129, _sectionCount, _sectionLists) 'Set up the Section Index
        ReportSettings.PageLayout.OutputWidth = 24

        _header.FirstSectionTitle = 1
        ' Both arrays have nine slots, and slot 0 is zero in each. Slots 1 to 6 form three pairs:
        ' odd slots take FmtV(0) for the lag columns and even slots take FmtV(2) for the
        ' coefficient columns, which are formatted with Fmt(2).
        ReDim TextWidthV(8)

        TextWidthV(0) = 0
        TextWidthV(1) = _model.FmtV(0)
        TextWidthV(2) = _model.FmtV(2)
        TextWidthV(3) = _model.FmtV(0)
        TextWidthV(4) = _model.FmtV(2)
        TextWidthV(5) = _model.FmtV(0)
        TextWidthV(6) = _model.FmtV(2)
        TextWidthV(7) = _model.FmtV(0)
        TextWidthV(8) = _model.FmtV(0)

        Dim FormatV() As Double

        ReDim FormatV(8)

        FormatV(0) = 0.0#
        FormatV(1) = 0.5

        ' The first coefficient column gets a spacing of 1.4, wider than the 0.8 and 1.0 used by
        ' the later pairs.
        FormatV(2) = 1.4


        FormatV(3) = 0.8
        FormatV(4) = 1.0#
        FormatV(5) = 0.8
        FormatV(6) = 1.0#
        FormatV(7) = 0.8
        FormatV(8) = 1.0#

        Call ReportPrinter.BuildRulerFromSpacing(JR, _sectionNumber, FormatV, TextWidthV)
        ' The title block is laid out with the stored ruler at index 2. JR only takes effect once
        ' ApplyTabStops runs for the column headings.
        _header.TitleRuler = _rulers(2)

        ReportPrinter.WriteTitleBlock(_header)

        ReportPrinter.ApplyFormatting(_header, 1, 1)

        ReportPrinter.WriteSectionTitle(StringTable.GetString(1164581), 0, _header) 'Serial Correlation Coefficients
        ReportPrinter.WriteBlankLine(_header)

        ReportPrinter.ApplyTabStops(JR, _header)
        ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0, _header)
        ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _header)
        ReportPrinter.ApplyFormatting(_header, 0, 0)

        ' Row r shows lags r, r+8 and r+16, so eight rows cover lags 1 to 24. For example, row 3
        ' shows lags 3, 11 and 19. SerialCorr must therefore be indexable up to 24.
        For _rowIndex = 1 To 8
            ReportPrinter.WriteRow(_rowIndex, _sectionNumber, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex), _model.Fmt(2)), _sectionNumber, _rowIndex + 8, _sectionNumber, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex + 8), _model.Fmt(2)), _sectionNumber, _rowIndex + 16, _sectionNumber, ValueFormatter.FormatValue(_model.Mat.SerialCorr(_rowIndex + 16), _model.Fmt(2)), _sectionNumber, _header)
        Next _rowIndex


        ' The printed bound is 2 divided by the square root of the non-missing residual count, so
        ' 100 residuals give 0.2. When the count is zero, MissingValue is printed instead and no
        ' division is done.
        _lastValue = ReportSettings.MissingValue
        If _model.NumNoMissResid > 0 Then
            _lastValue = ValueFormatter.FormatValue(2.0 / Math.Sqrt(_model.NumNoMissResid), _model.Fmt(2))
        End If
        ReportPrinter.WriteBlankLine(_header)

        ReportPrinter.WriteCells(StringTable.GetString(1164644) & _lastValue, 0, _header)
        ReportPrinter.WriteSectionBreaks(_header)

        ReportPrinter.ApplyFormatting(_header, 1, 1)
        _header.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(769160), 0, _header) 'Durbin Watson test.
        ReportPrinter.WriteBlankLine(_header)

        ' DW.MaxN is set before the size check. When N exceeds it, three lines are written with
        ' the limit and N, and the method returns before any Durbin-Watson calculation.
        _model.DW.MaxN = ReportSettings.MaxDurbinWatsonN 'Maximum number of rows to calculate
        If _model.DW.MaxN < _model.N Then
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(953873) & ReportSettings.MaxDurbinWatsonN & StringTable.GetString(953978), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954163) & _model.N, 0, _header)
            ReportPrinter.WriteBlankLine(_header)
            Exit Sub
        End If

        ' This call fills DW.DW, DW.PosProb and DW.NegProb, which the rows below read.
        ModelInitializer.CalcDurbinWatson(0, _model)

        Dim MaxForm As Integer

        MaxForm = _model.FmtV(12)

        ' The shared width is zero if either FmtV(8) or FmtV(12) is zero, and otherwise the larger
        ' of the two. So 4 and 6 give 6, while 0 and 6 give 0.
        If _model.FmtV(8) = 0 Then
            MaxForm = 0
        ElseIf _model.FmtV(12) = 0 Then
            MaxForm = 0
        Else
            MaxForm = _model.FmtV(12)
            If (_model.FmtV(8) > _model.FmtV(12)) Then MaxForm = _model.FmtV(8)
        End If

        ReDim TextWidthV(8)

        TextWidthV(0) = 0
        TextWidthV(1) = _model.FmtV(0)
        ' Column 2 holds the statistic formatted with Fmt(12) and the probabilities formatted with
        ' Fmt(8), so it takes the combined width MaxForm.
        TextWidthV(2) = MaxForm

        TextWidthV(3) = _model.FmtV(0)
        TextWidthV(4) = _model.FmtV(0)
        TextWidthV(5) = _model.FmtV(0)
        TextWidthV(6) = _model.FmtV(0)
        TextWidthV(7) = _model.FmtV(0)
        TextWidthV(8) = _model.FmtV(0)

        ReDim FormatV(8)

        FormatV(0) = 0.0#
        FormatV(1) = 0.5
        FormatV(2) = 3.5
        FormatV(3) = 0.7
        FormatV(4) = 1.0#
        FormatV(5) = 0.7
        FormatV(6) = 1.0#
        FormatV(7) = 0.7
        FormatV(8) = 1.0#
        Call ReportPrinter.BuildRulerFromSpacing(JR2, _sectionNumber, FormatV, TextWidthV)

        ReportPrinter.ApplyTabStops(JR2, _header)

        ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, StringTable.GetString(800326), 0, _header)
        ReportPrinter.WriteCells("", 0, StringTable.GetString(899391), 0, StringTable.GetString(1164498), 0, _header)
        ' The third heading cell joins the text form of the alpha level with a fixed string.
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(1164806), 0, _model.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _header)
        ReportPrinter.ApplyFormatting(_header, 0, 0)

        ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_model.DW.DW, _model.Fmt(12)), _sectionNumber, _header)
        ' A negative probability gets a blank tag. A value below AlphaAssumptions gets one string,
        ' and a value equal to or above it gets the other. With alpha 0.05, a PosProb of 0.01
        ' takes the first string and 0.3 takes the second.
        If _model.DW.PosProb < 0.0# Then
            _defaultFormat = ""
        ElseIf _model.DW.PosProb < _model.AlphaAssumptions Then
            _defaultFormat = StringTable.GetString(199614)
        Else
            _defaultFormat = StringTable.GetString(199621)
        End If
        ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_model.DW.PosProb, _model.Fmt(8)), _sectionNumber, _defaultFormat, 0, _header)
        ' NegProb is tagged by the same three-way rule, reusing _defaultFormat.
        If _model.DW.NegProb < 0.0# Then
            _defaultFormat = ""
        ElseIf _model.DW.NegProb < _model.AlphaAssumptions Then
            _defaultFormat = StringTable.GetString(199614)
        Else
            _defaultFormat = StringTable.GetString(199621)
        End If
        ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_model.DW.NegProb, _model.Fmt(8)), _sectionNumber, _defaultFormat, 0, _header)

        ReportPrinter.WriteSectionBreaks(_header)


    End Sub


End Class
End Namespace
