Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder5

        ''' <summary>
        ''' The run summary section: response, counts of rows, R-squared, mean square error and the
        ''' fit status, as its twin ReportBuilder6 writes it (WriteDiagnostics).
        ''' </summary>
        Private Sub WriteRegressionReport()

            'Set rich text box
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(582549))
            ' The output width is set before the section entry and header are built, and each
            ' section uses its own width (15 here, 10 for the normality tests).
            ReportSettings.PageLayout.OutputWidth = 15
            ReportPrinter.AddSectionEntry(140, 140, _sectionCount, _sectionLists)
            ' This is set again in each section before BuildReportHeader is called.
            _header.FirstSectionTitle = 1
            RegressionEngine2.BuildReportHeader(14, 0, _header, _rulers, _captions, _model)

            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _model.Mdl.VLab(_model.YPos), 0, StringTable.GetString(898254), 0, _model.NumRows.Total, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(1164363), 0, _model.Nax, 0, StringTable.GetString(898296), 0, _model.NumRows.Filtered, 0, _header)

            ' A FreqPos of zero or below means there is no frequency variable, so a string-table
            ' label is shown instead of a model variable label.
            If _model.FreqPos > 0 Then
                _defaultFormat = _model.Mdl.VLab(_model.FreqPos)
            Else
                _defaultFormat = StringTable.GetString(165885)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(614148), 0, _defaultFormat, 0, StringTable.GetString(898370), 0, _model.NumRows.XMissing, 0, _header)

            ReportPrinter.WriteCells(StringTable.GetString(836215), 0, ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2)), _sectionNumber, StringTable.GetString(1164406), 0, _model.NumRows.FMissing, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(1166710), 0, ValueFormatter.FormatValue(_model.RBar, _model.Fmt(2)), _sectionNumber, StringTable.GetString(898331), 0, _model.NumRows.YMissing, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(851393), 0, ValueFormatter.FormatValue(_model.CV, _model.Fmt(2)), _sectionNumber, StringTable.GetString(898450), 0, _model.NumRows.Used, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, ValueFormatter.FormatValue(_model.MSE, _model.Fmt(6)), _sectionNumber, StringTable.GetString(1088117), 0, ValueFormatter.FormatValue(_model.SumWeights, _model.Fmt(12)), _sectionNumber, _header)

            ' _defaultFormat is reused here as the status cell, so the frequency label shown above is
            ' already written and is not needed again.
            _defaultFormat = StringTable.GetString(898157) 'initialize
            If Len(_model.Warning) > 0 Then _defaultFormat = StringTable.GetString(898192)
            ' This runs after the warning check, so a form error takes precedence over a warning,
            ' which takes precedence over the default text.
            If Len(_model.FormError) > 0 Then _defaultFormat = StringTable.GetString(898223)
            ReportPrinter.WriteCells(StringTable.GetString(898413), 0, ValueFormatter.FormatValue(_model.RootMSE, _model.Fmt(6)), _sectionNumber, StringTable.GetString(898532), 0, _defaultFormat, 0, _header)

            ' Empty strings keep the right-hand pair blank on this last IdX, so the two-column
            ' layout stays the same.
            ReportPrinter.WriteCells(StringTable.GetString(898497), 0, ValueFormatter.FormatValue(_model.AAPError, _model.Fmt(12)), _sectionNumber, "", 0, "", 0, _header)

            ReportPrinter.WriteSectionBreaks(_header)

        End Sub

    End Class
End Namespace
