' Builds one report section, a per-predictor table of F tests with page headers and footers, and
' then the histogram notes that follow it. WriteFirstTable walks the predictors in the order given
' by _model.i and writes one row for each. AppendNoteBlocks reuses the shared _rowIndex2 and
' _rowIndex fields with the same mapping, so the histograms come out in the same predictor order.
' Both routines write into shared builder state such as _document, _panel and PictureCount.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

#Region "Reports"
    '+++++++++++++++++++++++++ REPORTS +++++++++++++++++++++++++++++++++++++
    Private Sub WriteFirstTable()
        ' Slot 0 of Col and WD is zero and unused. Slots 1 to 8 pair a display code from FmtV with
        ' a column width, and the format indices 2, 12 and 8 match the Fmt indices used for the
        ' cells below.
        Dim Col(8) As Integer
        Dim WD(8) As Double
        Dim Ruler As ReportTypes.RulerType

        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163328))
        ' The page width is the label column width plus 7.
        ReportSettings.PageLayout.OutputWidth = 7 + _labelWidth
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(29, 89, _sectionIndex, _sectionLists)
        _document.FirstSectionTitle = 1

        Col(0) = 0
        Col(1) = _model.FmtV(0)
        Col(2) = _model.FmtV(2)
        Col(3) = _model.FmtV(12)
        Col(4) = _model.FmtV(8)
        Col(5) = _model.FmtV(2)
        Col(6) = _model.FmtV(12)
        Col(7) = _model.FmtV(8)
        Col(8) = _model.FmtV(0)


        WD(0) = 0
        WD(1) = 0.5
        WD(2) = 2.0
        WD(3) = 0.9
        WD(4) = 0.9
        WD(5) = 0.9
        WD(6) = 0.8
        WD(7) = 0.8
        WD(8) = 0.7

        ReportPrinter.BuildRulerFromSpacing(Ruler, DoubleSpaced, WD, Col)

        ' _rowIndex2 is the position in the table, and _model.i maps it to the model's predictor
        ' index.
        For _rowIndex2 = 1 To _model.NAX
            _rowIndex = _model.i(_rowIndex2)
            ' ReDim gives each row a fresh array, and only slots 1 to 7 are filled.
            ReDim _rowValues(7)
            ' _linesOnPage is reset to 0 at the end of each page, so the title and both header
            ' rows are written again before the next row.
            If _linesOnPage = 0 Then
                _document.TitleRuler = Ruler
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865479), 0, _document)
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.ApplyTabStops(Ruler, _document)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _linesOnPage += 1
            _rowValues(1) = _model.Mdl.XLab(_rowIndex)

            _numeratorDf = _rowIndex2
            ' For example, with N = 50, NoInt = 0, NAX = 3 and _rowIndex2 = 1, this gives 48 and
            ' the increment degrees of freedom are 2. On the last row, _incrementDf is 0, so the
            ' increment F test is skipped.
            _denominatorDf = _model.N + _model.Mdl.NoInt - _rowIndex2 - 1
            _incrementDf = _model.NAX - _rowIndex2
            _errorDf = _model.DFe
            ' Each statistic stays at this sentinel value unless its degrees of freedom and its
            ' denominator are positive.
            _partialF = -1.7E+308
            _partialPValue = -1.7E+308
            _incrementF = -1.7E+308
            _incrementPValue = -1.7E+308
            If (_numeratorDf > 0.0# AndAlso _denominatorDf > 0.0#) Then
                If ((1.0# - _model.Mat.Sqr2(_rowIndex)) > 0.0#) Then
                    ' For example, with Sqr2 = 0.2, 1 and 48 degrees of freedom, F = 0.2 / 1 /
                    ' (0.8 / 48) = 12.
                    _partialF = _model.Mat.Sqr2(_rowIndex) / _numeratorDf / ((1.0# - _model.Mat.Sqr2(_rowIndex)) / _denominatorDf)
                    ' The p-value is one minus what FCdf returns for this F and its two
                    ' degrees of freedom.
                    _partialPValue = 1.0# - NormalDistribution.FCdf(_partialF, _numeratorDf, _denominatorDf)
                End If
            End If
            If ((_incrementDf > 0.0#) AndAlso (_errorDf > 0.0#)) Then
                If ((1.0# - _model.RSquare) > 0.0#) Then
                    ' The increment is the model's RSquare minus this row's Sqr2, tested on the
                    ' increment and error degrees of freedom.
                    _incrementF = (_model.RSquare - _model.Mat.Sqr2(_rowIndex)) / _incrementDf / ((1.0# - _model.RSquare) / _errorDf)
                    _incrementPValue = 1.0# - NormalDistribution.FCdf(_incrementF, _incrementDf, _errorDf)
                End If
            End If
            _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Sqr2(_rowIndex), _model.Fmt(2))
            _rowValues(3) = ValueFormatter.FormatValue(_partialF, _model.Fmt(12))
            _rowValues(4) = ValueFormatter.FormatValue(_partialPValue, _model.Fmt(8))
            _rowValues(5) = ValueFormatter.FormatValue(_model.RSquare - _model.Mat.Sqr2(_rowIndex), _model.Fmt(2))
            _rowValues(6) = ValueFormatter.FormatValue(_incrementF, _model.Fmt(12))
            _rowValues(7) = ValueFormatter.FormatValue(_incrementPValue, _model.Fmt(8))
            ReportPrinter.WriteCellRow(7, _model.SkipChars, _rowValues, DoubleSpaced, _document)

            ' The page is closed near the page limit or after the last predictor. Zeroing
            ' _linesOnPage forces new headers on the next row, and the three footer lines are
            ' written each time.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 3 Or _rowIndex2 = _model.NAX Then
                _linesOnPage = 0
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, _document)
                ReportPrinter.WriteCells(StringTable.GetString(863273), 0, _document)
                ReportPrinter.WriteCells(StringTable.GetString(863439), 0, _document)
                ReportPrinter.WriteSectionBreaks(_document)
            End If
        Next

    End Sub

    Private Sub AppendNoteBlocks()
        ' PictureCount starts from zero for this block of histograms.
        PictureCount = 0
        If _annotationItems(3).Values(0) <> 0 Then
            ' Histograms are drawn only when annotation item 3 is nonzero and BT.Active is
            ' nonzero.
            If _model.BT.Active <> 0.0# Then

                ' When NoInt is 0, the coefficient at index 0 gets its own histogram first.
                If (_model.Mdl.NoInt = 0) Then
                    Dim extention As String = ""
                    PlotRenderer.CreateHistogram(extention, _annotationItems(270).Values(0), CInt(_annotationItems(271).Values(0)), _annotationItems(270).Precision, PictureCount, Footnotes, _model.BT.Nb, _model.BT.MRB.B(0).X, StringTable.GetString(39112), StringTable.GetString(1163377), _panel)
                End If

                For _rowIndex2 = 1 To _model.NAX
                    _rowIndex = _model.i(_rowIndex2)
                    ' Each call receives a new empty extension string.
                    Dim extention As String = ""
                    PlotRenderer.CreateHistogram(extention, _annotationItems(270).Values(0), CInt(_annotationItems(271).Values(0)), _annotationItems(270).Precision, PictureCount, Footnotes, _model.BT.Nb, _model.BT.MRB.B(_rowIndex).X, StringTable.GetString(39112), StringTable.GetString(1163406) & _model.Mdl.XLab(_rowIndex) & StringTable.GetString(36888), _panel)
                Next
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
