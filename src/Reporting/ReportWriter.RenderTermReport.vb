' Renders a table with one row per model term plus two summary rows, sending each row to
' ReportPrinter under a three-line column header. `_model.Maximum` is computed before the loop
' because the summary row at NumTerms+1 and column 5 of each ordinary term row both use it.
' `_linesOnPage` drives paging: when it is 0, the title block and header are written again. A note
' line is added only when the model has no intercept, and section breaks always close the output.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportWriter

    Private Sub RenderTermReport()
        ReportPrinter.AddSectionEntry((37), (37), _sectionCount, _sections)
        ' Width grows with the term count; for example, 4 terms give a width of 11.
        ReportSettings.PageLayout.OutputWidth = 7 + _model.ModelType.NumTerms
        _linesOnPage = 0
        ' Maximum is |Variance−Lower| / |Sigma−Variance| only when Lower exceeds Variance, and 0
        ' otherwise; for example, Variance 10, Lower 16 and Sigma 40 give 6/30 = 0.2.
        If _model.Variance < _model.Lower Then
            _model.Maximum = Math.Abs(_model.Variance - _model.Lower) / Math.Abs(_model.Sigma - _model.Variance)
        Else
            _model.Maximum = 0
        End If
        Header.FirstSectionTitle = 1
        ' The loop runs two steps past NumTerms, so NumTerms+1 and NumTerms+2 produce the summary
        ' rows. With an intercept, index 1 takes the intercept branch instead of the ordinary term
        ' branch.
        For TermIndex = 1 To _model.ModelType.NumTerms + 2
            If _linesOnPage = 0 Then
                With Header
                    .TitleRuler = _rulers(14)
                End With
                ReportPrinter.WriteTitleBlock(Header)
                ReportPrinter.ApplyTabStops(_rulers(14), Header)
                ReportPrinter.ApplyFormatting(Header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867053), 0, Header)
                ReportPrinter.ApplyFormatting(Header, 1, 1)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, StringTable.GetString(959441), 0, StringTable.GetString(959441), 0, Header)
                ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(1087155), 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, Header)
                ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(1111404), 0, StringTable.GetString(1113288), 0, Header)
                ReportPrinter.ApplyFormatting(Header, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' Re-dimensioning clears the previous row, so columns this branch does not set print
            ' empty.
            ReDim RowValues((6))
            If TermIndex = 1 And _model.ModelType.Intercept = 1 Then
                DegreesOfFreedom = _model.ModelType.Terms(TermIndex).NumDF
                RowValues((1)) = StringTable.GetString(352854)
                RowValues((2)) = DegreesOfFreedom
                RowValues((3)) = ValueFormatter.FormatValue(_model.Variance, _formatStrings(6))
                RowValues((4)) = ValueFormatter.FormatValue(0#, _formatStrings(13))
            ElseIf TermIndex = _model.ModelType.NumTerms + 2 Then
                RowValues((1)) = StringTable.GetString(1113313)
                RowValues((2)) = _model.Kappa
                RowValues((3)) = ValueFormatter.FormatValue(_model.Sigma, _formatStrings(6))
                RowValues((4)) = ValueFormatter.FormatValue(1#, _formatStrings(13))
                RowValues((6)) = ValueFormatter.FormatValue(0#, _formatStrings(13))
            ElseIf TermIndex = _model.ModelType.NumTerms + 1 Then
                RowValues((1)) = StringTable.GetString(951032)
                DegreesOfFreedom = _subModel.NumActiveXs
                RowValues((2)) = DegreesOfFreedom
                RowValues((3)) = ValueFormatter.FormatValue(_model.Lower, _formatStrings(6))
                RowValues((4)) = ValueFormatter.FormatValue(_model.Maximum, _formatStrings(13))
                RowValues((5)) = ValueFormatter.FormatValue(0#, _formatStrings(13))
                RowValues((6)) = ValueFormatter.FormatValue(1 - _model.Maximum, _formatStrings(13))
            Else
                DegreesOfFreedom = _model.ModelType.Terms(TermIndex).NumDF
                RowValues((1)) = _model.ModelType.Terms(TermIndex).NameCase
                RowValues((2)) = DegreesOfFreedom
                RowValues((3)) = ValueFormatter.FormatValue(_model.ModelType.Terms(TermIndex).LogLike, _formatStrings(6))
                ' The ratio is measured on the same scale as Maximum; for example, LogLike 22,
                ' Variance 10 and Sigma 40 give 12/30 = 0.4. Column 5 is then 0.2−0.4 = −0.2 and
                ' column 6 is 0.6.
                If _model.Variance < _model.ModelType.Terms(TermIndex).LogLike Then
                    _improvementRatio = Math.Abs(_model.Variance - _model.ModelType.Terms(TermIndex).LogLike) / Math.Abs(_model.Sigma - _model.Variance)
                Else
                    ' A term whose log-likelihood does not exceed Variance gets -1.7E+308 instead
                    ' of a ratio, and columns 5 and 6 are left empty.
                    _improvementRatio = -1.7E+308
                End If
                RowValues((4)) = ValueFormatter.FormatValue(_improvementRatio, _formatStrings(13))
                If _improvementRatio <> -1.7E+308 Then
                    RowValues((5)) = ValueFormatter.FormatValue(_model.Maximum - _improvementRatio, _formatStrings(13))
                    RowValues((6)) = ValueFormatter.FormatValue(1 - _improvementRatio, _formatStrings(13))
                End If
            End If
            ' Names longer than `_model.Levels` get a line of their own, and the values follow on
            ' the next row with an empty first cell.
            If Len(RowValues((1))) > _model.Levels Then
                ReportPrinter.WriteCells(RowValues((1)), 0, Header)
                ReportPrinter.WriteRow("", 0, RowValues((2)), 0, RowValues((3)), FieldWidth, RowValues((4)), FieldWidth, RowValues((5)), FieldWidth, RowValues((6)), FieldWidth, Header)
            Else
                ReportPrinter.WriteRow(RowValues((1)), 0, RowValues((2)), FieldWidth, RowValues((3)), FieldWidth, RowValues((4)), FieldWidth, RowValues((5)), FieldWidth, RowValues((6)), FieldWidth, Header)
            End If
            ' The reset happens only while TermIndex < NumTerms, so the last term and both summary
            ' rows stay under the same header.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit And TermIndex < _model.ModelType.NumTerms Then _linesOnPage = 0
        Next TermIndex
        ' Without an intercept, a blank line and an extra text line follow the table.
        If _model.ModelType.Intercept = 0 Then
            ReportPrinter.WriteBlankLine(Header)
            RowValues((1)) = StringTable.GetString(1072945)
            ReportPrinter.WriteCells(RowValues((1)), 0, Header)
        End If
        ReportPrinter.WriteSectionBreaks(Header)
    End Sub
End Class
End Namespace
