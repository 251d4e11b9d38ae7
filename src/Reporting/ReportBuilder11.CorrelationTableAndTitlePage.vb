' Prints two report pieces that share the class's report state. The first adds a note and fills
' the shared matrix print settings with a four-column table: each eigenvalue, its percent of the
' total, the cumulative percent, and the first eigenvalue divided by it. A footer is picked from
' the largest of those ratios, then the table goes out through _header. The second writes a title
' block and the given title, then a row of four cells and a row of five at six custom tab stops.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder11

        Private Sub BuildCorrelationTable()
            Dim ruler As ReportTypes.RulerType
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(608804))
            ' The output width grows with NaxPlusOne, so the page is sized from the regression
            ' result before the table layout is set.
            ReportSettings.PageLayout.OutputWidth = 4 + _regressionResult.NaxPlusOne
            MatrixPrinter.ResetPrintType(_matrixPrint)
            _matrixPrint.Page = _header.Ptt
            ' Mode 1 prints Nax rows from CorrEv. Any other mode prints Nax + 1 rows from AxxEv,
            ' with a different section entry and title.
            If _analysisMode = 1 Then
                _matrixRows = _regressionResult.Nax
                _matrixPrint.SectionTitle = StringTable.GetString(862864)
                ReportPrinter.AddSectionEntry(86, 73, _sectionIndex, _sections)
            Else
                _matrixPrint.SectionTitle = _labels2(160)
                ReportPrinter.AddSectionEntry(87, 160, _sectionIndex, _sections)
                _matrixRows = _regressionResult.Nax + 1
            End If
            _matrixPrint.NumRows = _matrixRows
            _matrixPrint.Dbl = _zeroIndex
            _matrixPrint.NumColumns = 4
            _matrixPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            _matrixPrint.MaxColumns = 4
            _matrixPrint.ColFormat(1) = _regressionResult.Fmt(3)
            _matrixPrint.ColFormat(2) = _regressionResult.Fmt(7)
            _matrixPrint.ColFormat(3) = _regressionResult.Fmt(7)
            _matrixPrint.ColFormat(4) = _regressionResult.Fmt(7)
            _matrixPrint.NumHeaders = 2
            _matrixPrint.BoldHeaders = -1
            _matrixPrint.UnderlineHeaders = -1
            _matrixPrint.MatFormat = 1
            ' One ruler with six tab stops serves both the label and data areas, so headers and
            ' values line up.
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)
            _matrixPrint.LabelRuler = ruler
            _matrixPrint.DataRuler = ruler
            _matrixPrint.CornerText2 = StringTable.GetString(808514)
            ' The arrays are sized to 4 so indices 1 to 4 can be used. Index 0 and _lines(1) are
            ' never filled here.
            ReDim _lines(4)
            ReDim _columnLabels(4)
            _lines(2) = StringTable.GetString(821283)
            _lines(3) = StringTable.GetString(802546)
            _lines(4) = StringTable.GetString(852012)
            _columnLabels(1) = StringTable.GetString(805030)
            _columnLabels(2) = StringTable.GetString(804509)
            _columnLabels(3) = StringTable.GetString(804509)
            _columnLabels(4) = StringTable.GetString(131302)
            ReDim _indexLabels(_matrixRows)
            ReDim _outputTable(_matrixRows, 4)
            ' The total is summed in its own pass because the second loop needs it before it can
            ' work out any percent.
            _eigenvalueSum = 0
            For _rowIndex = 1 To _matrixRows
                If _analysisMode = 1 Then
                    _eigenvalueSum += _regressionResult.Mat.CorrEv(_rowIndex)
                Else
                    _eigenvalueSum += _regressionResult.Mat.AxxEv(_rowIndex)
                End If
            Next
            _cumulativePercent = 0
            _intercept = 1
            For _rowIndex = 1 To _matrixRows
                _indexLabels(_rowIndex) = Format(_rowIndex, "")
                If _analysisMode = 1 Then
                    _outputTable(_rowIndex, 1) = _regressionResult.Mat.CorrEv(_rowIndex)
                Else
                    _outputTable(_rowIndex, 1) = _regressionResult.Mat.AxxEv(_rowIndex)
                End If
                ' When the total is not positive, columns 2 and 3 are not set for any row. For
                ' eigenvalues 6, 3 and 1 the total is 10, so the percents are 60, 30 and 10 and
                ' the cumulative values are 60, 90 and 100.
                If _eigenvalueSum > 0 Then
                    _outputTable(_rowIndex, 2) = _outputTable(_rowIndex, 1) / _eigenvalueSum * 100
                    _cumulativePercent += _outputTable(_rowIndex, 2)
                    _outputTable(_rowIndex, 3) = _cumulativePercent
                End If
                ' Column 4 divides the first eigenvalue by this row's, so the same example gives
                ' 1, 2 and 6. A zero or negative eigenvalue gets 9999.9999 instead of a division.
                If _outputTable(_rowIndex, 1) > 0 Then
                    _outputTable(_rowIndex, 4) = _outputTable(1, 1) / _outputTable(_rowIndex, 1)
                Else
                    _outputTable(_rowIndex, 4) = 9999.9999
                End If
                ' _intercept starts at 1 and keeps the largest column 4 value. In the example it
                ' ends at 6, which selects the last footer.
                If _outputTable(_rowIndex, 4) > _intercept Then
                    _intercept = _outputTable(_rowIndex, 4)
                End If
            Next
            ' A 9999.9999 entry always lands in the 1000-or-more band.
            If _intercept >= 1000 Then
                _matrixPrint.Footer1 = StringTable.GetString(852388)
            ElseIf _intercept >= 100 Then
                _matrixPrint.Footer1 = StringTable.GetString(852232)
            Else
                _matrixPrint.Footer1 = StringTable.GetString(852086)
            End If
            MatrixPrinter.PrintMatrix(0, _matrixPrint, _outputTable, _indexLabels, _lines, _columnLabels, _header)
            ReportPrinter.WriteBlankLine(_header)
        End Sub

        Private Sub BuildTitlePage(ByVal title As String)
            Dim ruler As ReportTypes.RulerType
            ' This local ruler is only used for the two cell rows, while the title block and title
            ' use _rulers(2) and _rulers(1).
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7.0, 0, 1, 0, 1, 1, 1, 1)
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)
            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(title, 0, _header)
            ReportPrinter.WriteBlankLine(_header)
            ReportPrinter.ApplyTabStops(ruler, _header)
            ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _header)
            ' Formatting is reset after the rows, so later output does not carry this page's
            ' settings.
            ReportPrinter.ApplyFormatting(_header, 0, 0)
        End Sub
    End Class
End Namespace
