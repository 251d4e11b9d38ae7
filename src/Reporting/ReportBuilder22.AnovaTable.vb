' Writes the analysis-of-variance table for a regression model into the report document. The table
' has two header rows, an intercept row, a model row, one row per term that owns at least one
' model column, an error row and a total row. Statistics come from RegressionData and its Model2,
' and each row goes to _document through ReportPrinter with the rulers and tab stops set up at the
' start. Class fields such as _power, _criticalF, _rowValues and LinesOnPage carry values between
' steps. When LinesOnPage is set back to 0, the term loop reprints the title block and headers
' before the next row.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    Private Sub WriteAnovaTable()
        Dim RT As ReportTypes.RulerType
        RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(1163947))
        ' Width grows with the number of terms, for example 4 terms give 13 + 6 = 19 columns.
        ReportSettings.PageLayout.ColumnCount = CInt(13.0 + RegressionData.Model2.NumTerms * 1.5)
        ReportPrinter.AddSectionEntry(152, 2, _sectionCount, _sections)
        _document.FirstSectionTitle = 1
        ' Format values (A) and spacing factors (B) are paired by index, and BuildRulerFromSpacing
        ' turns them into the table ruler RT.
        Dim A() As Integer = {0, RegressionData.FmtV(0), RegressionData.FmtV(0), RegressionData.FmtV(2), RegressionData.FmtV(6), RegressionData.FmtV(6), RegressionData.FmtV(12), RegressionData.FmtV(8), RegressionData.FmtV(8)}
        Dim B() As Double = {0.0, 0.5, 1.4, 0.8, 1.0, 1.0, 0.8, 0.7, 0.7}
        ' The title ruler must be assigned before WriteTitleBlock, then tab stops switch to
        ' _rulers(1) for the section title.
        ReportPrinter.BuildRulerFromSpacing(RT, BlankSpan, B, A) : _document.TitleRuler = _rulers(2) : ReportPrinter.WriteTitleBlock(_document) : ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1166655), 0, _document)
        ReportPrinter.ApplyTabStops(RT, _document)
        ' Two header rows; the last column of the second row has the alpha level inserted into its
        ' label.
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, ResourceStrings.GetText(799926), 0, ResourceStrings.GetText(204463), 0, "", 0, ResourceStrings.GetText(799954), 0, ResourceStrings.GetText(797452), 0, _document)
        ReportPrinter.WriteRow(ResourceStrings.GetText(799228), 0, ResourceStrings.GetText(797856), 0, ResourceStrings.GetText(650404), 0, ResourceStrings.GetText(799939), 0, ResourceStrings.GetText(800021), 0, ResourceStrings.GetText(799438), 0, ResourceStrings.GetText(799963),
                       0, ResourceStrings.GetText(37189) & RegressionData.AlphaTestsStr & ResourceStrings.GetText(920129), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)
        ' The intercept row is written only when the model has an intercept, with df 1 - 0 = 1, so
        ' SSMean serves as both sum of squares and mean square.
        If RegressionData.Model2.NoInt = 0 Then ReportPrinter.WriteRow(ResourceStrings.GetText(387269), 0, 1 - RegressionData.Model2.NoInt, BlankSpan, "", 0, NumberFormatter.FormatValue(RegressionData.SSMean, RegressionData.Fmt(6)), BlankSpan, NumberFormatter.FormatValue(RegressionData.SSMean, RegressionData.Fmt(6)), BlankSpan, _document)
        ' -1.7E+308 marks "no value" and stays in place when FRatio is itself that marker or the
        ' error df is not positive.
        _power = -1.7E+308
        If RegressionData.FRatio <> -1.7E+308 Then
            _modelDf = RegressionData.Nax : _errorDf = RegressionData.DFe
            ' Power is the chance a noncentral F exceeds the critical F at 1 - alpha, with
            ' noncentrality df × F, for example 3 × 4.0 = 12.
            If _errorDf > 0.0 Then _criticalF = NormalDistribution.FInverse(1.0 - RegressionData.AlphaTests, _modelDf, _errorDf) : _power = 1.0 - NormalDistribution.NoncentralFProb(_criticalF, _modelDf, _errorDf, _modelDf * RegressionData.FRatio)
        End If
        ReportPrinter.WriteRow(ResourceStrings.GetText(584088), 0, RegressionData.Nax, BlankSpan, NumberFormatter.FormatValue(RegressionData.RSquare, RegressionData.Fmt(2)), BlankSpan, NumberFormatter.FormatValue(RegressionData.SSModel, RegressionData.Fmt(6)), BlankSpan,
                       NumberFormatter.FormatValue(RegressionData.MSModel, RegressionData.Fmt(6)), BlankSpan, NumberFormatter.FormatValue(RegressionData.FRatio, RegressionData.Fmt(12)), BlankSpan,
                       NumberFormatter.FormatValue(RegressionData.FFProb, RegressionData.Fmt(8)), BlankSpan, NumberFormatter.FormatValue(_power, RegressionData.Fmt(8)), BlankSpan, _document)
        ' Starting at 1 rather than 0 keeps the first term row from reprinting the header just
        ' written.
        LinesOnPage = 1
        ' Starts at term 2 when the model has an intercept (NoInt = 0), at term 1 otherwise.
        For _rowIndex = 2 - RegressionData.Model2.NoInt To RegressionData.Model2.NumTerms
            RichTextHelper.AppendNote(_panelForm.RichTextBox_Notes, ResourceStrings.GetText(1164037) & CStr(_rowIndex) & ResourceStrings.GetText(325985) & CStr(RegressionData.Model2.NumTerms))
            ' Used here as a found flag, set to 1 when any model column maps to the current term.
            _bootstrapReps = 0
            For _columnIndex = 1 To RegressionData.Nax
                ' Shifts the column index by one when the intercept is present so it lines up with
                ' the df array.
                _columnValue = RegressionData.i(_columnIndex) + 1 - RegressionData.Model2.NoInt
                If RegressionData.Model2.df(_columnValue).Term = _rowIndex Then _bootstrapReps = 1 : Exit For
            Next
            If _bootstrapReps = 1 Then
                ' After a page reset, repeats the title block, section title, blank line and both
                ' header rows.
                If LinesOnPage = 0 Then _document.TitleRuler = _rulers(2) : ReportPrinter.WriteTitleBlock(_document) : ReportPrinter.ApplyTabStops(_rulers(1), _document) : ReportPrinter.ApplyFormatting(_document, 1, 1) : ReportPrinter.WriteSectionTitle(ResourceStrings.GetText(1166655), 0, _document) : ReportPrinter.WriteBlankLine(_document) : ReportPrinter.ApplyTabStops(RT, _document) : ReportPrinter.WriteRow("", 0, "", 0, "", 0, ResourceStrings.GetText(799926), 0, ResourceStrings.GetText(204463), 0, "", 0, ResourceStrings.GetText(799954), 0, ResourceStrings.GetText(797452), 0, _document) : ReportPrinter.WriteRow(ResourceStrings.GetText(799228), 0, ResourceStrings.GetText(797856), 0, ResourceStrings.GetText(650404), 0, ResourceStrings.GetText(799939), 0, ResourceStrings.GetText(800021), 0, ResourceStrings.GetText(799438), 0, ResourceStrings.GetText(799963), 0, ResourceStrings.GetText(37189) & RegressionData.AlphaTestsStr & ResourceStrings.GetText(920129), 0, _document) : ReportPrinter.ApplyFormatting(_document, 0, 0)

                ' Term SS is the model SS minus the term's R2 times Sst, clamped at 0; for example
                ' 50 - 0.3 × 100 = 20.
                _termSumOfSquares = RegressionData.SSModel - RegressionData.Model2.Terms(_rowIndex).R2 * RegressionData.Sst : If _termSumOfSquares < 0.0 Then _termSumOfSquares = 0.0
                ' Share of the total sum of squares, or 0 when the total is not positive.
                If RegressionData.SSTotal > 0.0 Then _termShare = _termSumOfSquares / RegressionData.SSTotal Else _termShare = 0.0
                _termDf = RegressionData.Model2.Terms(_rowIndex).NumDF : _termMeanSquare = _termSumOfSquares / _termDf
                If RegressionData.MSError > 0.0 Then
                    _termF = _termMeanSquare / RegressionData.MSError : _termProbability = 1.0 - StatMath.ComputeRatio(_termF, _termDf, RegressionData.DFe)
                    If RegressionData.DFe > 0.0 Then _criticalF = NormalDistribution.FInverse(1.0 - RegressionData.AlphaTests, _termDf, RegressionData.DFe) : _power = 1.0 - NormalDistribution.NoncentralFProb(_criticalF, _termDf, RegressionData.DFe, _termDf * _termF)
                Else
                    ' Without a positive error mean square, F, probability and power are all set
                    ' to the marker value.
                    _termF = -1.7E+308 : _termProbability = -1.7E+308 : _power = -1.7E+308
                End If

                ' Index 0 is left unused, and columns 1 to 8 match the eight header columns.
                ReDim _rowValues(8) : _rowValues(1) = RegressionData.Model2.Terms(_rowIndex).NameCase : _rowValues(2) = _termDf : _rowValues(3) = NumberFormatter.FormatValue(_termShare, RegressionData.Fmt(2)) : _rowValues(4) = NumberFormatter.FormatValue(_termSumOfSquares, RegressionData.Fmt(6)) : _rowValues(5) = NumberFormatter.FormatValue(_termMeanSquare, RegressionData.Fmt(6)) : _rowValues(6) = NumberFormatter.FormatValue(_termF, RegressionData.Fmt(12)) : _rowValues(7) = NumberFormatter.FormatValue(_termProbability, RegressionData.Fmt(8)) : _rowValues(8) = NumberFormatter.FormatValue(_power, RegressionData.Fmt(8))

                ReportPrinter.WriteCellRow(8, RegressionData.SkipChars, _rowValues, BlankSpan, _document) : LinesOnPage += 1
                ' A reset to 0 makes the next written term repeat the headers.
                If ReportSettings.PageLayout.RowsPerPage > ReportSettings.PageLayout.MaxRowsPerPage Then LinesOnPage = 0
            End If
        Next
        ' Reuses _rowValues as scratch and shows the error share as 1 - R², or blank when R² is
        ' negative.
        If RegressionData.RSquare >= 0.0 Then _rowValues(3) = NumberFormatter.FormatValue(1.0 - RegressionData.RSquare, RegressionData.Fmt(2)) Else _rowValues(3) = ""
        ReportPrinter.WriteRow(ResourceStrings.GetText(340974), 0, RegressionData.DFe, BlankSpan, _rowValues(3), BlankSpan, NumberFormatter.FormatValue(RegressionData.SSError, RegressionData.Fmt(6)), BlankSpan, NumberFormatter.FormatValue(RegressionData.MSError, RegressionData.Fmt(6)), BlankSpan, _document)
        ' The total row label depends on whether the intercept is present.
        If RegressionData.Model2.NoInt = 0 Then _rowValues(3) = ResourceStrings.GetText(851282) Else _rowValues(3) = ResourceStrings.GetText(553682)
        ' Total df is N - 1 with an intercept and N without, and the share is always 1.
        ReportPrinter.WriteRow(_rowValues(3), 0, RegressionData.N + RegressionData.Model2.NoInt - 1, BlankSpan, NumberFormatter.FormatValue(1, RegressionData.Fmt(2)), BlankSpan, NumberFormatter.FormatValue(RegressionData.SSTotal, RegressionData.Fmt(6)), BlankSpan, NumberFormatter.FormatValue(RegressionData.MSTotal, RegressionData.Fmt(6)), BlankSpan, _document)
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

End Class
End Namespace
