' Writes the regression analysis of variance table into the report, with a row for the intercept,
' the model, each fitted term, the error and the total. Column layout comes first: DecPlaces and
' BlankLines feed BuildRulerFromSpacing, which fills the ruler TB used as tab stops for every data
' row. Each term row shares the class fields _rowValues, _linesOnPage and _betaValue with the
' later rows, and _rowValues(3) is reused as scratch for the error and total labels. The title
' block and header rows are written once and written again whenever _linesOnPage has been reset to
' 0 after a page overflow.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

    'Regression Analysis
    Private Sub WriteAnovaTable()

        'This routine prints the Regression Analysis section
        Dim LL As Integer

        ' Width grows with the term count and CInt rounds to the nearest integer, e.g. 10 terms
        ' give 12 + 15 = 27.
        ReportSettings.PageLayout.OutputWidth = CInt(12 + _model.Mdl.NumTerms * 1.5)

        Dim DecPlaces() As Integer
        Dim BlankLines() As Double

        LL = 152

        AddSectionEntry(LL, 2, _sectionCount, _sectionLists)
        _header.FirstSectionTitle = 1

        ' Index 0 is the label column with no decimals; indices 1 to 8 take the column formats
        ' from FmtV.
        ReDim DecPlaces(8)
        DecPlaces(0) = 0
        DecPlaces(1) = _model.FmtV(0)
        DecPlaces(2) = _model.FmtV(0)
        DecPlaces(3) = _model.FmtV(2)
        DecPlaces(4) = _model.FmtV(6)
        DecPlaces(5) = _model.FmtV(6)
        DecPlaces(6) = _model.FmtV(12)
        DecPlaces(7) = _model.FmtV(8)
        DecPlaces(8) = _model.FmtV(8)

        ' The two spacing sets differ only in column 2 (1.8 against 1.6) and the last column (0.01
        ' against 0.8).
        If _isAlternate Then
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(576021))
                ReDim BlankLines(8)
                BlankLines(0) = 0
                BlankLines(1) = 0.5
                BlankLines(2) = 1.8
                BlankLines(3) = 0.9
                BlankLines(4) = 1
                BlankLines(5) = 1
                BlankLines(6) = 0.8
                BlankLines(7) = 0.8
                BlankLines(8) = 0.01
            End With
        Else
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163947))
                ReDim BlankLines(8)
                BlankLines(0) = 0
                BlankLines(1) = 0.5
                BlankLines(2) = 1.6
                BlankLines(3) = 0.9
                BlankLines(4) = 1
                BlankLines(5) = 1
                BlankLines(6) = 0.8
                BlankLines(7) = 0.8
                BlankLines(8) = 0.8
            End With
        End If

        Dim TB As ReportTypes.RulerType

        ' TB must be filled here, before ApplyTabStops(TB, ...) lays out the column header rows
        ' and the data rows.
        BuildRulerFromSpacing(TB, _sectionNumber, BlankLines, DecPlaces)


        _header.TitleRuler = _rulers(2)
        WriteTitleBlock(_header)
        ApplyTabStops(_rulers(1), _header)
        ApplyFormatting(_header, 1, 1)
        WriteSectionTitle(StringTable.GetString(655586) + If(Not _isAlternate, StringTable.GetString(1163986), ""), 0, _header)
        ApplyTabStops(TB, _header)
        WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, "", 0, _header)
        WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, "", 0, _header)
        WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, _header)
        ApplyFormatting(_header, 0, 0)

        ' The intercept row appears only when the model has an intercept (NoInt = 0); its degrees
        ' of freedom, 1 - NoInt, is then always 1.
        If _model.Mdl.NoInt = 0 Then WriteRow(StringTable.GetString(387269), 0, 1 - _model.Mdl.NoInt, _sectionNumber, "", 0, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.SSMean, _model.Fmt(6)), _sectionNumber, _header)

        ' -1.7E+308 serves as the "no value" marker that the FRatio test below and the MSError
        ' branch also use.
        _betaValue = -1.7E+308

        ' Power is computed only when an F ratio exists and the error degrees of freedom are
        ' positive; otherwise _betaValue keeps the marker.
        If _model.FRatio <> -1.7E+308 Then
            _maxValue = _model.NAX
            _dfeValue = _model.DFe
            If _dfeValue > 0 Then
                ' Power is 1 minus the noncentral F probability at the critical F, with
                ' noncentrality df times the observed F.
                _adjustedAlpha = NormalDistribution.CriticalF(1 - _model.AlphaTests, _maxValue, _dfeValue)
                _betaValue = 1 - NormalDistribution.NoncentralFProb(_adjustedAlpha, _maxValue, _dfeValue, _maxValue * _model.FRatio)
            End If
        End If

        WriteRow(StringTable.GetString(584088), 0, _model.NAX, _sectionNumber, ValueFormatter.FormatValue(_model.RSquare, _model.Fmt(2)), _sectionNumber, ValueFormatter.FormatValue(_model.SSModel, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSModel, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.FRatio, _model.Fmt(12)), _sectionNumber, ValueFormatter.FormatValue(_model.FFProb, _model.Fmt(8)), _sectionNumber, _header)

        ' Counting starts at 1 because the page already holds the header and model rows, so no
        ' header is repeated before the first term.
        _linesOnPage = 1

        ' With an intercept the loop starts at term 2, because term 1 has its own row above;
        ' without one it starts at term 1.
        For _rowIndex = 2 - _model.Mdl.NoInt To _model.Mdl.NumTerms

            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164037) & CStr(_rowIndex) & StringTable.GetString(325985) & CStr(_model.Mdl.NumTerms))
            End With

            'See if on a variable
            _gridColumns = 0
            ' A term gets a row only if at least one predictor index maps onto it; the mapping
            ' shifts indices by one when an intercept is present.
            For _xIndex = 1 To _model.NAX
                _markerSize = _model.i(_xIndex) + (1 - _model.Mdl.NoInt)
                If _model.Mdl.df(_markerSize).Term = _rowIndex Then
                    _gridColumns = 1
                    Exit For
                End If
            Next

            If _gridColumns = 1 Then
                ' A reset counter means the page limit was passed, so the title and the three
                ' header rows are written again before this row.
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(2)
                    WriteTitleBlock(_header)
                    ApplyTabStops(_rulers(1), _header)
                    ApplyFormatting(_header, 1, 1)
                    WriteSectionTitle(StringTable.GetString(655586) + If(Not _isAlternate, StringTable.GetString(1163986), ""), 0, _header)
                    ApplyTabStops(TB, _header)
                    WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0, "", 0, "", 0, "", 0, "", 0, "", 0, _header)
                    WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0, "", 0, _header)
                    WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0, StringTable.GetString(817308), 0, _header)
                    ApplyFormatting(_header, 0, 0)
                End If

                ' The term's sum of squares is SSModel minus R2 times SST, clamped at zero, e.g.
                ' 50 - 0.4 * 100 = 10.
                _xOffset = _model.SSModel - _model.Mdl.Terms(_rowIndex).R2 * _model.SST

                If _xOffset < 0 Then _xOffset = 0

                ' The share of the total sum of squares falls back to 0 when SSTotal is not
                ' positive, e.g. 10 / 100 = 0.1.
                If _model.SSTotal > 0 Then
                    _minRange = CDbl(_xOffset / _model.SSTotal)
                Else
                    _minRange = 0
                End If

                _minValue = _model.Mdl.Terms(_rowIndex).NumDF

                ' The mean square is the sum of squares divided by the term's degrees of freedom,
                ' e.g. 10 / 2 = 5.
                _thickness = _xOffset / _minValue

                ' F is the term mean square over MSError, e.g. 5 / 2.5 = 2, and the p-value is 1 -
                ' FProb(2, 2, DFe). With MSError not positive, all three values take the marker
                ' instead.
                If _model.MSError > 0 Then
                    _topMargin = _thickness / _model.MSError
                    _rightMargin = 1 - NormalDistribution.FProb(_topMargin, _minValue, _model.DFe)
                    If _model.DFe > 0 Then
                        _adjustedAlpha = NormalDistribution.CriticalF(1 - _model.AlphaTests, _minValue, _model.DFe)
                        _betaValue = 1 - NormalDistribution.NoncentralFProb(_adjustedAlpha, _minValue, _model.DFe, _minValue * _topMargin)
                    End If
                Else
                    _topMargin = -1.7E+308
                    _rightMargin = -1.7E+308
                    _betaValue = -1.7E+308
                End If

                ' Slot 0 is unused; WriteCellRow receives 7 cells, namely the name, df and five
                ' formatted statistics.
                ReDim _rowValues(7)

                _rowValues(1) = _model.Mdl.Terms(_rowIndex).NameCase
                _rowValues(2) = _minValue

                _rowValues(3) = ValueFormatter.FormatValue(_minRange, _model.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(_xOffset, _model.Fmt(6))
                _rowValues(5) = ValueFormatter.FormatValue(_thickness, _model.Fmt(6))
                _rowValues(6) = ValueFormatter.FormatValue(_topMargin, _model.Fmt(12))
                _rowValues(7) = ValueFormatter.FormatValue(_rightMargin, _model.Fmt(8))
                WriteCellRow(7, _model.SkipChars, _rowValues, _sectionNumber, _header)
                _linesOnPage = _linesOnPage + 1

                ' When the page limit is passed, the counter goes to 0, so the next printed term
                ' restarts the header.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            End If

        Next

        ' The error row's R-squared share is 1 - RSquare, left blank when RSquare is negative.
        If _model.RSquare >= 0 Then
            _rowValues(3) = ValueFormatter.FormatValue(1 - _model.RSquare, _model.Fmt(2))
        Else
            _rowValues(3) = ""
        End If

        WriteRow(StringTable.GetString(340974), 0, _model.DFe, _sectionNumber, _rowValues(3), _sectionNumber, ValueFormatter.FormatValue(_model.SSError, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSError, _model.Fmt(6)), _sectionNumber, _header)

        ' The total label depends on the intercept because the total degrees of freedom below do:
        ' N - 1 with an intercept, N without, e.g. 19 or 20 for N = 20.
        If _model.Mdl.NoInt = 0 Then
            _rowValues(3) = StringTable.GetString(851282)
        Else
            _rowValues(3) = StringTable.GetString(553682)
        End If

        WriteRow(_rowValues(3), 0, _model.N + _model.Mdl.NoInt - 1, _sectionNumber, "", _sectionNumber, ValueFormatter.FormatValue(_model.SSTotal, _model.Fmt(6)), _sectionNumber, ValueFormatter.FormatValue(_model.MSTotal, _model.Fmt(6)), _sectionNumber, _header)

        ' Closes the section after the total row, which is the table's last row.
        WriteSectionBreaks(_header)

    End Sub

End Class
End Namespace
