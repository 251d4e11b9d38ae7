' Writes two report pages from shared builder state: an analysis-of-variance table and a three-row
' comparison of PRESS statistics with the matching ordinary-fit statistics. Both pages follow the
' same order: add a note, set the output width, register a section entry, build a column ruler,
' write the title block and heading ruler, write the title and column headings, reset alignment,
' then write the data rows. They read `_modelResults` and write through `_header`, `_rulers`,
' `_rowValues` and `_sectionLists`. The first page also stores `_power`, `_criticalF`, `_modelDf`
' and `_savedDfe` as it runs.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder24

        Private Sub FillFirstPage()
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164092))
            ReportSettings.PageLayout.OutputWidth = 12
            ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sectionLists)

            _header.FirstSectionTitle = 1
            ' Per-column format widths taken from `_modelResults.FmtV`. Slot 0 is zero for the
            ' label column. `BuildRulerFromSpacing` pairs each slot with the margin at the same
            ' index in `XP`.
            Dim XP1(8) As Integer
            XP1(0) = 0
            XP1(1) = _modelResults.FmtV(0)
            XP1(2) = _modelResults.FmtV(0)
            XP1(3) = _modelResults.FmtV(2)
            XP1(4) = _modelResults.FmtV(6)
            XP1(5) = _modelResults.FmtV(6)
            XP1(6) = _modelResults.FmtV(12)
            XP1(7) = _modelResults.FmtV(8)
            XP1(8) = _modelResults.FmtV(8)

            Dim XP(8) As Double '** Column margins
            XP(0) = 0.0#
            XP(1) = 0.5
            XP(2) = 1.4
            XP(3) = 0.8
            XP(4) = 1.0
            XP(5) = 1.0
            XP(6) = 0.8
            XP(7) = 0.7
            XP(8) = 0.7
            Dim R As ReportTypes.RulerType
            ' `R` becomes the column-heading ruler at the first `ApplyTabStops(R, ...)` call, so
            ' it has to be built first.
            ReportPrinter.BuildRulerFromSpacing(R, DecimalPlaces, XP, XP1)
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)                 '## HEADING RULER
            ReportPrinter.ApplyFormatting(_header, 1, 1)       '## Reset Alignment
            ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _header)       '### Title Row
            ReportPrinter.ApplyTabStops(R, _header)                                 '## COL HEADINGS RULER
            ' Upper line of the two-line column headings. Only cells 4, 5, 7 and 8 carry text; the
            ' empty cells keep the remaining columns aligned.
            ReportPrinter.WriteRow("", 0, "", 0, _
                        "", 0, StringTable.GetString(799926), 0, _
                        StringTable.GetString(204463), 0, "", 0, _
                        StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _header)

            ' The last heading joins the alpha level text between two strings, so the power column
            ' shows the significance level it was computed at.
            ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(650404), 0, StringTable.GetString(799939), 0, _
                            StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, (StringTable.GetString(37189) + _modelResults.AlphaTestsStr + StringTable.GetString(920129)), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)                    '## RESET ALIGNMENT

            ReDim _rowValues(8)
            ' This row is written only when the model has an intercept. Its df, `1 - NoInt`, is
            ' then 1, so `SSMean` fills both the sum-of-squares and mean-square columns.
            If _modelResults.Mdl.NoInt = 0 Then
                ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _modelResults.Mdl.NoInt, DecimalPlaces, "", 0, ValueFormatter.FormatValue(_modelResults.SSMean, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SSMean, _modelResults.Fmt(6)), DecimalPlaces, _header)
            End If
            ' -1.7E+308 serves as the "no value" marker. Power stays at the marker unless an F
            ' ratio exists and the error df is positive.
            _power = -1.7E+308
            If _modelResults.FRatio <> -1.7E+308 Then
                _modelDf = _modelResults.Nax
                _savedDfe = _modelResults.DFe
                If _savedDfe > 0 Then
                    ' The critical F is the upper `1 - alpha` quantile for (`Nax`, `DFe`) degrees
                    ' of freedom. Power is the probability above it under a noncentral F with
                    ' noncentrality `df_model * F`. For example, `Nax = 3` and `F = 4` give a
                    ' noncentrality of 12.
                    _criticalF = NormalDistribution.FDistInverse(1.0# - _modelResults.AlphaTests, _modelDf, _savedDfe)
                    _power = 1 - NormalDistribution.NoncentralFDist(_criticalF, _modelDf, _savedDfe, _modelDf * _modelResults.FRatio)
                End If
            End If
            ' A negative `RSquare` is treated as unavailable, and the fraction cell is left blank.
            If _modelResults.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(_modelResults.RSquare, _modelResults.Fmt(2))
            Else
                _rowValues(3) = ""
            End If
            ReportPrinter.WriteRow(_labelTexts(19), 0, _modelResults.Nax, DecimalPlaces, _rowValues(3), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SSModel, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.MSModel, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.FRatio, _modelResults.Fmt(12)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.FFProb, _modelResults.Fmt(8)), DecimalPlaces, ValueFormatter.FormatValue(_power, _modelResults.Fmt(8)), DecimalPlaces, _header)
            ' The error row shows the unexplained fraction `1 - R²`; for example, R² 0.82 gives
            ' 0.18.
            If _modelResults.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(1.0# - _modelResults.RSquare, _modelResults.Fmt(2))
            Else
                _rowValues(3) = ""
            End If
            ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _modelResults.DFe, DecimalPlaces, _rowValues(3), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SSError, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.MSError, _modelResults.Fmt(6)), DecimalPlaces, _header)
            ' The total row label depends on whether the model has an intercept.
            If _modelResults.Mdl.NoInt = 0 Then
                _rowValues(3) = StringTable.GetString(851282)
            Else
                _rowValues(3) = StringTable.GetString(553682)
            End If
            ' Total df is `N + NoInt - 1`: with an intercept, N = 20 gives 19; without one it
            ' gives 20. The fraction column is fixed at 1.
            ReportPrinter.WriteRow(_rowValues(3), 0, _modelResults.N + _modelResults.Mdl.NoInt - 1, DecimalPlaces, ValueFormatter.FormatValue(1, _modelResults.Fmt(2)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SSTotal, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.MSTotal, _modelResults.Fmt(6)), DecimalPlaces, _header)
            ReportPrinter.WriteSectionBreaks(_header)        '## BOTTOM LINE
        End Sub

        Private Sub FillSecondPage()
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164133))

            ReportPrinter.AddSectionEntry(32, 32, _sectionIndex, _sectionLists)
            ReportSettings.PageLayout.OutputWidth = 9
            _header.FirstSectionTitle = 1
            Dim Col3Width As Integer
            ' Both value columns share one width, so figures formatted with `Fmt(6)` and with
            ' `Fmt(2)` line up. If either width is zero, the shared width is zero; otherwise it is
            ' the larger one, so 8 and 6 give 8.
            If _modelResults.FmtV(6) = 0 Or _modelResults.FmtV(2) = 0 Then
                Col3Width = 0
            Else
                Col3Width = MathHelper.Max(_modelResults.FmtV(2), _modelResults.FmtV(6))
            End If

            ' Only the label column and two value columns are written. The remaining slots still
            ' give the ruler nine columns, the same shape as the first page.
            Dim XP1(8) As Integer
            XP1(0) = 0
            XP1(1) = _modelResults.FmtV(0)
            XP1(2) = Col3Width
            XP1(3) = Col3Width
            XP1(4) = _modelResults.FmtV(0)
            XP1(5) = _modelResults.FmtV(0)
            XP1(6) = _modelResults.FmtV(0)
            XP1(7) = _modelResults.FmtV(0)
            XP1(8) = _modelResults.FmtV(0)

            Dim XP(8) As Double '** Column margins
            XP(0) = 0.0#
            XP(1) = 0.5
            XP(2) = 2.8
            XP(3) = 1.1
            XP(4) = 0.7
            XP(5) = 0.7
            XP(6) = 0.7
            XP(7) = 0.7
            XP(8) = 1.0

            Dim R As ReportTypes.RulerType
            ReportPrinter.BuildRulerFromSpacing(R, DecimalPlaces, XP, XP1)
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)                 '## HEADING RULER
            ReportPrinter.ApplyFormatting(_header, 1, 1)       '## Reset Alignment
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1164158), 0, _header)                        '### Title Row

            ReportPrinter.ApplyTabStops(R, _header)                                 '## COL HEADINGS RULER
            ' Three heading rows, one over the label column and two over the value columns. The
            ' two value columns share the same top line.
            ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _header)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)                    '## RESET ALIGNMENT
            ' Each row sets a PRESS-based figure beside its ordinary-fit counterpart: PRESS
            ' against `SSError`, absolute PRESS against `SumAbsResid`, and PRESS R² against
            ' `RSquare`.
            ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_modelResults.Press, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SSError, _modelResults.Fmt(6)), DecimalPlaces, _header)
            ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_modelResults.PressAbs, _modelResults.Fmt(6)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.SumAbsResid, _modelResults.Fmt(6)), DecimalPlaces, _header)
            ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(_modelResults.PressR2, _modelResults.Fmt(2)), DecimalPlaces, ValueFormatter.FormatValue(_modelResults.RSquare, _modelResults.Fmt(2)), DecimalPlaces, _header)
            ' This page ends with a blank line, whereas the first page ends with
            ' `WriteSectionBreaks`.
            ReportPrinter.WriteBlankLine(_header)        '## BOTTOM LINE
        End Sub

    End Class
End Namespace
