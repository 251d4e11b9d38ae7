' Writes two regression report sections: a model, error and total breakdown with degrees of
' freedom, R-squared share, sums and mean squares, F ratio and probability, then a table setting
' PRESS figures beside ordinary residual figures. Both methods follow one order: append a note,
' register the section, set output width, build a ruler from per-column widths and indent starts,
' write title block and section title, then switch to that ruler for headings and rows. Formatting
' set before headings is reset to 0, 0 before data rows.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

	Private Sub WriteModelSummary()
        Dim R0 As ReportTypes.RulerType
		With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164092))
		End With
		ReportSettings.PageLayout.OutputWidth = 12
		ReportPrinter.AddSectionEntry(152, 2, _sectionCount, _sectionLists)
		_header.FirstSectionTitle = 1
        ' Nine entries, paired index by index with DefaultIndStart; widths come from the model's
        ' format widths so each column fits its formatted numbers.
        Dim DefaultTabWidth() As Integer = {0, _model.FmtV(0), _model.FmtV(0), _model.FmtV(2), _model.FmtV(6), _model.FmtV(6), _model.FmtV(12), _model.FmtV(8), _model.FmtV(8)}
        Dim DefaultIndStart() As Double = {0.0, 0.5, 1.6, 0.9, 1.0, 1.0, 0.8, 0.8, 0.8}
		ReportPrinter.BuildRulerFromSpacing(R0, _sectionNumber, DefaultIndStart, DefaultTabWidth)
		_header.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(_rulers(1), _header)
		ReportPrinter.ApplyFormatting(_header, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _header)
		ReportPrinter.ApplyTabStops(R0, _header)
		ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, _header)
		ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, "", 0, _header)
		ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, _header)
		ReportPrinter.ApplyFormatting(_header, 0, 0)
		' Only slot 3 is used below, as a scratch cell reused for each row's R-squared share.
		_rowValues = New Object(8) {}
		' Written only when the model has an intercept; its degrees of freedom, 1 - NoInt, are
		' then 1, and both sum and mean square show SSMean.
		If _model.Mdl.NoInt = 0 Then
            ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _model.Mdl.NoInt, _sectionNumber, "", 0, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), _sectionNumber, _header)
		End If
		' Reset first so it keeps this value when FRatio holds the same value or error degrees of
		' freedom are not positive.
		_betaValue = -1.7E+308
		If _model.FRatio <> -1.7E+308 Then
			_maxValue = _model.NAX
			_dfeValue = _model.DFe
			If _dfeValue > 0 Then
                ' Critical F at level AlphaTests with NAX and DFe degrees of freedom; power is one
                ' minus the noncentral F distribution there, with noncentrality NAX times FRatio.
                _adjustedAlpha = NormalDistribution.FQuantile(1 - _model.AlphaTests, _maxValue, _dfeValue)
                _betaValue = 1 - NormalDistribution.NoncentralFDist(_adjustedAlpha, _maxValue, _dfeValue, _maxValue * _model.FRatio)
			End If
		End If
		' A negative RSquare leaves the share column blank.
		If _model.RSquare >= 0 Then
            _rowValues(3) = ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2))
		Else
			_rowValues(3) = ""
		End If
        ReportPrinter.WriteRow(_captions(19), 0, _model.NAX, _sectionNumber, _rowValues(3), _sectionNumber, ValueFormatter.FormatValue(_model.SSModel, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSModel, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.FRatio, _model.Fmt(12)), _sectionNumber, ValueFormatter.FormatValue(_model.FFProb, _model.Fmt(8)), _sectionNumber, _header)

		If _model.RSquare >= 0 Then
			' Error share is the complement, e.g. RSquare 0.85 prints 0.15.
			_rowValues(3) = ValueFormatter.FormatValue(1 - _model.RSquare, _model.Fmt(2))
		Else
			_rowValues(3) = ""
        End If
        ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _model.DFe, _sectionNumber, _rowValues(3), _sectionNumber, ValueFormatter.FormatValue(_model.SSError, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSError, _model.Fmt(6)), _sectionNumber, _header)
		If _model.Mdl.NoInt = 0 Then
			_rowValues(3) = StringTable.GetString(851282)
		Else
			_rowValues(3) = StringTable.GetString(553682)
        End If
        ' Total degrees of freedom are N - 1 with an intercept and N without, e.g. N = 20 gives 19
        ' or 20.
        ReportPrinter.WriteRow(_rowValues(3), 0, _model.N + _model.Mdl.NoInt - 1, _sectionNumber, "", _sectionNumber, ValueFormatter.FormatValue(_model.SSTotal, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSTotal, _model.Fmt(6)), _sectionNumber, _header)
		ReportPrinter.WriteSectionBreaks(_header)
	End Sub

	Private Sub WritePressSection()
        Dim R0 As ReportTypes.RulerType
		With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164133))
		End With
		ReportPrinter.AddSectionEntry(32, 32, _sectionCount, _sectionLists)
		ReportSettings.PageLayout.OutputWidth = 9
		_header.FirstSectionTitle = 1
        Dim PressRSQ As Integer
        ' Both value columns take the wider of formats 2 and 6 so R-squared or sums of squares
        ' fit, e.g. widths 4 and 7 give 7; a zero in either gives zero.
        If _model.FmtV(6) = 0 Or _model.FmtV(2) = 0 Then PressRSQ = 0 Else PressRSQ = MathHelper.Max(_model.FmtV(2), _model.FmtV(6))
        Dim DefaultTabWidth() As Integer = {0, _model.FmtV(0), PressRSQ, PressRSQ, _model.FmtV(0), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0)}
        Dim DefaultIndStart() As Double = {0.0, 0.5, 2.8, 1.1, 0.7, 0.7, 0.7, 0.7, 1.0}
		ReportPrinter.BuildRulerFromSpacing(R0, _sectionNumber, DefaultIndStart, DefaultTabWidth)
		_header.TitleRuler = _rulers(2)
		ReportPrinter.WriteTitleBlock(_header)
		ReportPrinter.ApplyTabStops(_rulers(1), _header)
		ReportPrinter.ApplyFormatting(_header, 1, 1)
		ReportPrinter.WriteSectionTitle(StringTable.GetString(1164158), 0, _header)
		ReportPrinter.ApplyTabStops(R0, _header)
		ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _header)
		ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _header)
		ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _header)
		ReportPrinter.ApplyFormatting(_header, 0, 0)
        ' Each row pairs a PRESS statistic with its ordinary counterpart: PRESS with SSError,
        ' absolute PRESS with summed absolute residuals, PRESS R-squared with RSquare.
        ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_model.Press, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.SSError, _model.Fmt(6)), _sectionNumber, _header)
        ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_model.PressAbs, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.SumAbsResid, _model.Fmt(6)), _sectionNumber, _header)
        ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(_model.PressR2, _model.Fmt(2)), _sectionNumber, ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2)), _sectionNumber, _header)
		ReportPrinter.WriteSectionBreaks(_header)
	End Sub
End Class

End Namespace
