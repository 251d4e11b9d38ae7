' Writes three report sections from results already held in the class's fields: a table with one
' row per step, a table with one row per index up to _model.Window, and the fitted equation text.
' Both tables page the same way, using _linesOnPage as a row counter that is set back to zero at
' the page limit or the last row, so the next row is preceded by the title block and two heading
' rows. Both tables also compute the same ratio from _model.Variance and _model.Sigma. Each
' section registers with AddSectionEntry first and ends with WriteSectionBreaks.
Namespace Reporting
    Partial Friend NotInheritable Class ReportWriter

        ''' <summary>
        ''' Writes one row per step from _detailRows(1) to _detailRows(_stepCount). Headings
        ''' repeat each time _linesOnPage is zero.
        ''' </summary>
        Private Sub WriteDetailReport()
            ReportSettings.PageLayout.OutputWidth = 7 + _stepCount
            ' Starting at zero makes the first pass of the loop write the headings.
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sections)
            Header.FirstSectionTitle = 1
            For ActiveIndex = 1 To _stepCount
                If _linesOnPage = 0 Then
                    Header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Header)
                    ReportPrinter.ApplyFormatting(Header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, Header)
                    ReportPrinter.WriteBlankLine(Header)
                    ReportPrinter.ApplyTabStops(_rulers(10), Header)
                    ' WriteRow takes value and width pairs followed by Header; the empty cells
                    ' here leave gaps so this first heading line sits above the second heading
                    ' line.
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, Header)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Header)
                    ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If
                _linesOnPage += 1
                ' A fresh array is made for each row, so RowValues(8) stays empty for rows where
                ' Action is 1 and no value from the previous row is carried over.
                ReDim RowValues(8)
                If (ActiveIndex <> 0) Then
                    RowValues(1) = ActiveIndex
                    If _detailRows(ActiveIndex).Action = 1 Then
                        RowValues(2) = StringTable.GetString(521946)
                    Else
                        RowValues(2) = StringTable.GetString(951267)
                    End If
                    RowValues(3) = _detailRows(ActiveIndex).NumTerms
                    RowValues(4) = _detailRows(ActiveIndex).MX
                    RowValues(5) = ValueFormatter.FormatValue(_detailRows(ActiveIndex).LogLike, _formatStrings(6))
                    ' When Sigma is not above Variance the ratio is shown as 0, which avoids
                    ' dividing by zero or by a negative span. For example, Variance 10, Sigma 20
                    ' and LogLike 15 give (15 - 10) / (20 - 10) = 0.5.
                    If _model.Sigma > _model.Variance Then
                        _improvementRatio = (_detailRows(ActiveIndex).LogLike - _model.Variance) / (_model.Sigma - _model.Variance)
                    Else
                        _improvementRatio = 0
                    End If
                    RowValues(6) = ValueFormatter.FormatValue(_improvementRatio, _formatStrings(13))
                    RowValues(7) = _model.ModelType.Terms(_detailRows(ActiveIndex).Varin).NameCase
                    ' Only rows whose Action is not 1 get a value in the last column.
                    If _detailRows(ActiveIndex).Action <> 1 Then RowValues(8) = _model.ModelType.Terms(_detailRows(ActiveIndex).VarOut).NameCase
                End If
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), 0, RowValues(6), FieldWidth, RowValues(7), 0, RowValues(8), 0, Header)
                ' With a PageLimit of 3 and 7 steps, the counter resets after rows 3, 6 and 7, so
                ' headings appear before rows 1, 4 and 7.
                If (_linesOnPage = ReportSettings.PageLayout.PageLimit) Or (ActiveIndex = _stepCount) Then _linesOnPage = 0
            Next
            ReportPrinter.WriteSectionBreaks(Header)
        End Sub

        ''' <summary>
        ''' Writes one summary row per index from 1 to _model.Window from _poissonSummaries, using
        ''' the same paging, heading pattern and ratio as WriteDetailReport.
        ''' </summary>
        Private Sub WriteSummaryReport()
            ReportSettings.PageLayout.OutputWidth = 9 + _subModel.NumActiveXs
            _linesOnPage = 0
            ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sections)
            Header.FirstSectionTitle = 1
            For ActiveIndex = 1 To _model.Window
                If _linesOnPage = 0 Then
                    Header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(Header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), Header)
                    ReportPrinter.ApplyFormatting(Header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, Header)
                    ReportPrinter.WriteBlankLine(Header)
                    ReportPrinter.ApplyTabStops(_rulers(8), Header)
                    ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, "", 0, "", 0, "", 0, Header)
                    ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(950567), 0, StringTable.GetString(1135969), 0, Header)
                    ReportPrinter.ApplyFormatting(Header, 0, 0)
                End If
                _linesOnPage += 1
                ReDim RowValues(7)
                RowValues(1) = ActiveIndex
                RowValues(2) = ValueFormatter.FormatValue(_poissonSummaries(ActiveIndex).LogLike, _formatStrings(6))
                If _model.Sigma > _model.Variance Then
                    _improvementRatio = (_poissonSummaries(ActiveIndex).LogLike - _model.Variance) / (_model.Sigma - _model.Variance)
                Else
                    _improvementRatio = 0
                End If
                ' For example, Sigma 20 and LogLike 15 give a pivot of 2 * (20 - 15) = 10.
                _pivotValue = 2 * (_model.Sigma - _poissonSummaries(ActiveIndex).LogLike)
                RowValues(3) = ValueFormatter.FormatValue(_improvementRatio, _formatStrings(13))
                RowValues(4) = ValueFormatter.FormatValue(_pivotValue, _formatStrings(6))
                ' This column adds twice the row index to the pivot, so the row at index 3 with a
                ' pivot of 10 shows 16.
                RowValues(5) = ValueFormatter.FormatValue(_pivotValue + ActiveIndex + ActiveIndex, _formatStrings(6))
                ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, RowValues(5), FieldWidth, Header)
                If (_linesOnPage = ReportSettings.PageLayout.PageLimit) Or (ActiveIndex = _model.Window) Then _linesOnPage = 0
            Next
            ReportPrinter.WriteSectionBreaks(Header)
        End Sub

        ''' <summary>
        ''' Builds the equation text from _subModel.Beta and the labels of the active terms, then
        ''' writes it as a short section without paging.
        ''' </summary>
        Private Sub BuildCoefficientLabels()
            _betaText = ""
            For ActiveIndex = 1 To _subModel.NumActiveXs
                ' When the model has an intercept, the first coefficient is written as a bare
                ' number with no label.
                If (ActiveIndex = 1) And (_model.ModelType.Intercept = 1) Then
                    _betaText = Trim(CStr(_subModel.Beta(ActiveIndex)))
                Else
                    ' An empty text means this is the first term written, so no joining string is
                    ' placed before it.
                    If (Len(_betaText) = 0) Then
                        _betaText = Trim(CStr(_subModel.Beta(ActiveIndex))) & StringTable.GetString(193246) & _model.ModelType.df(_subModel.IXD(ActiveIndex)).Label
                    Else
                        ' The extra string is added only before non-negative coefficients, because
                        ' CStr already starts a negative value with a minus sign.
                        If _subModel.Beta(ActiveIndex) >= 0 Then _betaText = _betaText & StringTable.GetString(959485)
                        _betaText = _betaText & StringTable.GetString(50054) & Trim(CStr(_subModel.Beta(ActiveIndex))) & StringTable.GetString(193246) & _model.ModelType.df(_subModel.IXD(ActiveIndex)).Label
                    End If
                End If
            Next
            ' The width is fixed here rather than growing with the number of terms, as the two
            ' tables do.
            ReportSettings.PageLayout.OutputWidth = 9
            Header.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(Header)
            ReportPrinter.ApplyTabStops(_rulers(1), Header)
            ReportPrinter.ApplyFormatting(Header, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865697), 0, Header)
            ReportPrinter.WriteBlankLine(Header)
            ReportPrinter.ApplyFormatting(Header, 0, 0)
            ReportPrinter.WriteCells(_model.ModelType.VLab(_model.Attempts) + StringTable.GetString(512827), 0, Header)
            ' The prefix and suffix are added only after every term has been joined, so the loop
            ' above never sees them.
            _betaText = StringTable.GetString(959490) + _betaText + StringTable.GetString(561758)
            ReportPrinter.WriteCells(_betaText, 0, Header)
            ReportPrinter.WriteBlankLine(Header)
            ReportPrinter.WriteCells(StringTable.GetString(959501), 0, Header)
            ReportPrinter.WriteCells(StringTable.GetString(959542), 0, Header)
            ReportPrinter.WriteCells(StringTable.GetString(959754), 0, Header)
            ReportPrinter.WriteCells(StringTable.GetString(959952), 0, Header)
            ReportPrinter.WriteSectionBreaks(Header)
            ' The text is cleared so that a later call starts from an empty string and nothing is
            ' carried over.
            _betaText = ""
        End Sub

    End Class
End Namespace
