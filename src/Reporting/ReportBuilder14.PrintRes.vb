' Writes two table sections of a report: a variance breakdown with model, error and total rows
' plus a computed test power, and a two-column comparison of residual measures. Both methods
' follow the same order: note the section in the panel's notes box, register the section, build a
' column ruler from spacing and format widths, write the title block and the formatted header
' rows, reset formatting, then write the data rows and section breaks. They share the fields
' _document, _rulers, _rowValues and _model.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

#Region " Report Definition "

    Private Sub PopulateMainSection()
        Dim formats() As Integer
        Dim spacing() As Double
        Dim ruler As ReportTypes.RulerType

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164092))
            ReportSettings.PageLayout.OutputWidth = 12
            ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sectionLists)
            _document.FirstSectionTitle = 1

            formats = New Integer() {0, _model.FmtV(0), _model.FmtV(0), _model.FmtV(2), _model.FmtV(6), _model.FmtV(6), _model.FmtV(12), _model.FmtV(8), _model.FmtV(8)}
            spacing = New Double() {0, 0.5, 1.6, 0.9, 1, 1, 0.8, 0.8, 0.8}
            ' Each of the nine spacing entries pairs with the format width at the same index. Slot
            ' 0 is 0 in both arrays, leaving eight usable columns to match the eight cells of the
            ' model row.
            ReportPrinter.BuildRulerFromSpacing(ruler, DoubleSpaced, spacing, formats)
            ' TitleRuler must be set before WriteTitleBlock, which writes the title on the
            ' document. The section title uses _rulers(1), and the table then switches to the
            ' local ruler.
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ' Header rows are written between ApplyFormatting(…, 1, 1) and the reset to (0, 0), so
            ' only they get the header style.
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(655586), 0, _document)
            ReportPrinter.ApplyTabStops(ruler, _document)
            ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, _document)
            ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(797452), 0, _document)
            ' The eighth heading wraps _model.AlphaTestsStr, so the power column names the alpha
            ' level used at the quantile step.
            ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, StringTable.GetString(37189) & _model.AlphaTestsStr & StringTable.GetString(920129), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ' _rowValues is resized fresh each call, and only index 3 is used, as scratch for the
            ' second-column text of several rows.
            ReDim _rowValues(8)
            If _model.Mdl.NoInt = 0 Then
                ' This row has df 1 - NoInt, which is 1 inside this branch. The same formatted
                ' SSMean fills both the sum and mean-square columns.
                ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - _model.Mdl.NoInt, DoubleSpaced, "", 0, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), DoubleSpaced, _document)
            End If
            ' _power is reset on every call so a value from an earlier report can't leak in. It
            ' keeps this value, the same one FRatio is checked against, whenever the power step is
            ' skipped.
            _power = -1.7E+308
            If _model.FRatio <> -1.7E+308 Then
                _modelDf = _model.NAX
                _dfeValue = _model.DFe
                ' The quantile needs a positive denominator df. With DFe at 0, _power stays at its
                ' reset value.
                If _dfeValue > 0.0# Then
                    _fCritical = NormalDistribution.QuanF(1.0# - _model.AlphaTests, _modelDf, _dfeValue)
                    ' Power is the upper tail of a noncentral F at the critical value, with
                    ' noncentrality NAX * FRatio. For example, NAX = 3 and FRatio = 4 give
                    ' noncentrality 12.
                    _power = 1.0# - NormalDistribution.NcFProb(_fCritical, _modelDf, _dfeValue, _modelDf * _model.FRatio)
                End If
            End If

            ' A negative RSquare leaves the share column blank rather than printing a negative
            ' fraction.
            If _model.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2))
            Else
                _rowValues(3) = ""
            End If

            ReportPrinter.WriteRow(SectionTitles(19), 0, _model.NAX, DoubleSpaced, _rowValues(3), DoubleSpaced, ValueFormatter.FormatValue(_model.SSModel, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.MSModel, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.FRatio, _model.Fmt(12)), DoubleSpaced, ValueFormatter.FormatValue(_model.FFProb, _model.Fmt(8)), DoubleSpaced, ValueFormatter.FormatValue(_power, _model.Fmt(8)), DoubleSpaced, _document)

            ' The error row shows the complement 1 - RSquare. For example, RSquare 0.82 prints
            ' 0.18.
            If _model.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(1 - _model.RSquare, _model.Fmt(2))
            Else
                _rowValues(3) = ""
            End If

            ReportPrinter.WriteRow(StringTable.GetString(340974), 0, _model.DFe, DoubleSpaced, _rowValues(3), DoubleSpaced, ValueFormatter.FormatValue(_model.SSError, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.MSError, _model.Fmt(6)), DoubleSpaced, _document)

            If _model.Mdl.NoInt = 0 Then
                _rowValues(3) = StringTable.GetString(851282)
            Else
                _rowValues(3) = StringTable.GetString(553682)
            End If

            ' Total df is N + NoInt - 1. With N = 20, this is 19 when NoInt is 0 and 20 when NoInt
            ' is 1.
            ReportPrinter.WriteRow(_rowValues(3), 0, _model.N + _model.Mdl.NoInt - 1, DoubleSpaced, "", DoubleSpaced, ValueFormatter.FormatValue(_model.SSTotal, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.MSTotal, _model.Fmt(6)), DoubleSpaced, _document)
        End With
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

    Private Sub PopulateSecondarySection()
        Dim formats() As Integer
        Dim spacing() As Double
        Dim columnWidth As Integer
        Dim ruler As ReportTypes.RulerType

        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164133))
            ReportPrinter.AddSectionEntry(32, 32, _sectionIndex, _sectionLists)
            ReportSettings.PageLayout.OutputWidth = 9
            _document.FirstSectionTitle = 1

            ' If either format value is zero, the width is 0 and Max is not called.
            If _model.FmtV(6) = 0 Or _model.FmtV(2) = 0 Then
                columnWidth = 0
            Else
                ' Columns 2 and 3 show both Fmt(6) values (Press, SSError) and Fmt(2) values
                ' (PressR2, RSquare), so they take the wider of the two widths.
                columnWidth = MathHelper.Max(_model.FmtV(2), _model.FmtV(6))
            End If

            formats = New Integer() {0, _model.FmtV(0), columnWidth, columnWidth, _model.FmtV(0), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0)}
            spacing = New Double() {0, 0.5, 2.8, 1.1, 0.7, 0.7, 0.7, 0.7, 1}
            ReportPrinter.BuildRulerFromSpacing(ruler, DoubleSpaced, spacing, formats)
            _document.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)
            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1164158), 0, _document)
            ReportPrinter.ApplyTabStops(ruler, _document)
            ' Three header rows of three cells each stack the column headings. The first cell is
            ' blank on the top two rows.
            ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _document)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_model.Press, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.SSError, _model.Fmt(6)), DoubleSpaced, _document)
            ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_model.PressAbs, _model.Fmt(6)), DoubleSpaced, ValueFormatter.FormatValue(_model.SumAbsResid, _model.Fmt(6)), DoubleSpaced, _document)
            ' Each row sets a measure in the second column beside its counterpart in the third,
            ' with both formatted alike.
            ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(_model.PressR2, _model.Fmt(2)), DoubleSpaced, ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2)), DoubleSpaced, _document)
        End With
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub
#End Region

End Class
End Namespace
