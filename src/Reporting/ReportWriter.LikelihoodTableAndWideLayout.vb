' Writes two report sections, each a titled table whose rows are computed from the _model and
' _subModel values. Both methods run the same sequence against ReportPrinter and the shared
' Header: set the output width, reset _linesOnPage, register the section, write the title block on
' ruler 1, apply heading formatting and the section title, switch to a table ruler for the column
' headings, reset the formatting, write the data rows and close with section breaks. The computed
' figures are stored in class fields rather than locals, so they stay set after each method
' returns.
Namespace Reporting
    Partial Friend NotInheritable Class ReportWriter

        ''' <summary>
        ''' Prints the Report, given the essential data has been saved.
        ''' </summary>
        Private Sub WriteLikelihoodTable()
            'Set up some general styles
            ReportSettings.PageLayout.OutputWidth = 14

            ' Line counting restarts at zero for this section, so any paging driven by
            ' _linesOnPage begins fresh here.
            _linesOnPage = 0

            Dim TextCount As Integer = 3
            Dim PictureCount As Integer = 3
            ' The section is registered with a count of 3 for both text and pictures before
            ' anything is printed.
            Call ReportPrinter.AddSectionEntry(TextCount, PictureCount, _sectionCount, _sections)

            'First, we add the sections to the contents 
            Header.TitleRuler = _rulers(1) 'The frame will use the title's ruler.
            ReportPrinter.WriteTitleBlock(Header)

            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyTabStops(_rulers(1), Header)

            Call ReportPrinter.ApplyFormatting(Header, 1, 1)
            Header.FirstSectionTitle = 1

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(601858), 0, Header)

            Call ReportPrinter.WriteBlankLine(Header)

            ' Ruler 4 replaces the title's ruler so the heading and data rows below line up on the
            ' table's tab stops.
            Call ReportPrinter.ApplyTabStops(_rulers(4), Header)

            ' Heading cells pass a width of 0, while the data rows below pass FieldWidth for their
            ' numeric cells.
            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(584088), 0, StringTable.GetString(340974), 0, StringTable.GetString(843027), 0, "", 0, "", 0, StringTable.GetString(824216), 0, Header)

            Call ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(797856), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950567), 0, StringTable.GetString(1135969), 0, StringTable.GetString(650404), 0, Header)
            ' This resets the formatting set by ApplyFormatting(Header, 1, 1), so the data rows do
            ' not inherit the heading style.
            Call ReportPrinter.ApplyFormatting(Header, 0, 0)

            ' For example, Sigma = 100, Variance = 60 and Lower = 70 give _leftPadding = 80 and
            ' _pivotValue = 60.
            _leftPadding = 2 * (_model.Sigma - _model.Variance)
            _pivotValue = 2 * (_model.Sigma - _model.Lower)
            ' The third row always prints 0 for this column, so its sixth column is just 2 *
            ' Kappa.
            _extraGap = 0
            _startOffset = 0
            UpperLimit2 = 1

            ' The division is only done when the denominator is positive; otherwise -1.7E+308 is
            ' printed. With the numbers above, LowerLimit2 = (70 - 60) / 40 = 0.25.
            If _model.Sigma - _model.Variance > 0 Then
                LowerLimit2 = (_model.Lower - _model.Variance) / (_model.Sigma - _model.Variance)
            Else
                LowerLimit2 = -1.7E+308
            End If

            'List the settings
            ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1, FieldWidth, _model.Kappa - 1, 0, ValueFormatter.FormatValue(_model.Variance, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_leftPadding, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_leftPadding + 2, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_startOffset, _formatStrings(13)), FieldWidth, Header)

            ReportPrinter.WriteRow(StringTable.GetString(584088), 0, _subModel.NumActiveXs, FieldWidth, _model.Kappa - _subModel.NumActiveXs, 0, ValueFormatter.FormatValue(_model.Lower, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_pivotValue, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_pivotValue + 2 * _subModel.NumActiveXs, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(LowerLimit2, _formatStrings(13)), FieldWidth, Header)

            ' The second numeric column here is always 0 because Kappa - Kappa is written out
            ' directly.
            ReportPrinter.WriteRow(StringTable.GetString(81903), 0, _model.Kappa, FieldWidth, _model.Kappa - _model.Kappa, 0, ValueFormatter.FormatValue(_model.Sigma, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_extraGap, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(_extraGap + 2 * _model.Kappa, _formatStrings(6)), FieldWidth, ValueFormatter.FormatValue(UpperLimit2, _formatStrings(13)), FieldWidth, Header)


            ' Section breaks close the table, so every row must be written before this call.
            Call ReportPrinter.WriteSectionBreaks(Header)


        End Sub

        ''' <summary>
        ''' Builds a second section with two data rows plus a closing label-only row, using ruler 7
        ''' and four columns.
        ''' </summary>
        Private Sub BuildWideLayout()
            'Set up some general styles
            ReportSettings.PageLayout.OutputWidth = 14

            _linesOnPage = 0

            Dim TextCount As Integer = 5
            Dim PictureCount As Integer = 5
            Call ReportPrinter.AddSectionEntry(TextCount, PictureCount, _sectionCount, _sections)


            'First, we add the sections to the contents 
            Header.TitleRuler = _rulers(1) 'The frame will use the title's ruler.
            ReportPrinter.WriteTitleBlock(Header)

            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyTabStops(_rulers(1), Header)

            Call ReportPrinter.ApplyFormatting(Header, 1, 1)
            Header.FirstSectionTitle = 1

            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(654016), 0, Header)

            Call ReportPrinter.ApplyTabStops(_rulers(7), Header)

            ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(1184329), 0, StringTable.GetString(799954), 0, Header)

            ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(797856), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, Header)

            Call ReportPrinter.ApplyFormatting(Header, 0, 0)

            ' Both data rows use this same value, which is also printed in their second column.
            DegreesOfFreedom = _model.Kappa - _subModel.NumActiveXs
            ' The stored value is one minus ChiSquareCdf evaluated at Mean with DegreesOfFreedom.
            _thresholdValue = 1 - NormalDistribution.ChiSquareCdf(_model.Mean, DegreesOfFreedom)

            ' Threshold is doubled by adding it to itself; the same doubled figure is printed in
            ' the next row beside this result.
            _scaleParameter = 1 - NormalDistribution.ChiSquareCdf(_model.Threshold + _model.Threshold, DegreesOfFreedom)

            ReportPrinter.WriteCells(StringTable.GetString(803074), 0, _model.Kappa - _subModel.NumActiveXs, FieldWidth, ValueFormatter.FormatValue(_model.Mean, _formatStrings(3)), FieldWidth, ValueFormatter.FormatValue(_thresholdValue, _formatStrings(5)), FieldWidth, Header)

            ReportPrinter.WriteCells(StringTable.GetString(1183960), 0, _model.Kappa - _subModel.NumActiveXs, FieldWidth, ValueFormatter.FormatValue(_model.Threshold + _model.Threshold, _formatStrings(3)), FieldWidth, ValueFormatter.FormatValue(_scaleParameter, _formatStrings(5)), FieldWidth, Header)

            ' This row carries only a label and no numeric cells.
            ReportPrinter.WriteCells(StringTable.GetString(1183983), 0, Header)

            Call ReportPrinter.WriteSectionBreaks(Header)

        End Sub
    End Class
End Namespace
