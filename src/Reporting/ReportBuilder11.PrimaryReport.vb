' Writes a per-variable table of two F ratios and their p-values to the report, and, when enabled,
' adds histogram pictures for each coefficient. BuildPrimaryReport visits the variables in the
' order given by _regressionResult.i. It repeats the title block and headings whenever _lineCount
' is back at zero. AppendSectionNotes uses the same order. Both methods overwrite shared class
' fields such as _rowIndex and _rowIndex2 as loop state.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

    Private Sub BuildPrimaryReport()
        With _panel
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1163328))
        End With

        ReportSettings.PageLayout.OutputWidth = 7 + Offset
        _lineCount = 0

        Call ReportPrinter.AddSectionEntry(29, 89, _sectionIndex, _sections)
        _header.FirstSectionTitle = 1

        ' Index 0 of both arrays is unused. The statistic columns take their widths from the same
        ' FmtV slots (2, 12, 8) whose Fmt entries format the values below.
        Dim LenPrInterval() As Integer = {0, _regressionResult.FmtV(0), _regressionResult.FmtV(2), _regressionResult.FmtV(12), _regressionResult.FmtV(8), _regressionResult.FmtV(2), _regressionResult.FmtV(12), _regressionResult.FmtV(8), _regressionResult.FmtV(0)}
        Dim ColSpace() As Double = {0.0, 0.5, 2.0, 0.9, 0.9, 0.9, 0.8, 0.8, 0.7}

        Dim Ruler1 As ReportTypes.RulerType
        ReportPrinter.BuildRulerFromSpacing(Ruler1, _zeroIndex, ColSpace, LenPrInterval)


        ' Loop Through The Variables
        For _rowIndex2 = 1 To _regressionResult.NAX

            ' _rowIndex2 is the position in the printed order, while _rowIndex is the variable's
            ' own index used for its label and Sqr2.
            _rowIndex = _regressionResult.i(_rowIndex2)
            _rowValues = New Object(7) {}
            ' This block runs on the first row and after each page break, so the headings repeat
            ' on every page.
            If _lineCount = 0 Then
                _header.TitleRuler = Ruler1
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865479), 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                ReportPrinter.ApplyTabStops(Ruler1, _header)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(863256), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, StringTable.GetString(650404), 0, StringTable.GetString(799438), 0, StringTable.GetString(845474), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If
            _lineCount += 1
            _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
            _minimumY = _rowIndex2
            ' For rowIndex2 = 2, N = 30 and NoInt = 0, the denominator degrees of freedom are 30 +
            ' 0 - 2 - 1 = 27.
            _residualDf = _regressionResult.N + _regressionResult.Mdl.NoInt - _rowIndex2 - 1
            _maximumY = _regressionResult.NAX - _rowIndex2
            _errorDf = _regressionResult.DFe
            ' The sentinels remain when a degree of freedom is not positive or when 1 minus the
            ' share is not above zero, which avoids dividing by zero.
            _partialF = -1.7E+308
            _partialPValue = -1.7E+308
            _rSquareF = -1.7E+308
            _rSquarePValue = -1.7E+308
            If _minimumY > 0 AndAlso _residualDf > 0 Then
                If 1 - _regressionResult.Mat.Sqr2(_rowIndex) > 0 Then
                    ' For example, Sqr2 = 0.6 gives (0.6 / 2) / (0.4 / 27) = 20.25. The p-value is
                    ' the upper tail, 1 - FCdf.
                    _partialF = (_regressionResult.Mat.Sqr2(_rowIndex) / _minimumY) / ((1 - _regressionResult.Mat.Sqr2(_rowIndex)) / _residualDf)
                    _partialPValue = 1 - NormalDistribution.FCdf(_partialF, _minimumY, _residualDf)
                End If
            End If
            If _maximumY > 0 AndAlso _errorDf > 0 Then
                If 1 - _regressionResult.RSquare > 0 Then
                    ' This tests RSquare - Sqr2 spread over the NAX - rowIndex2 later variables.
                    ' With RSquare = 0.7, Sqr2 = 0.6, NAX = 3 and DFe = 26, it gives (0.1 / 1) /
                    ' (0.3 / 26) ≈ 8.67. The last row has _maximumY = 0, so it always keeps the
                    ' sentinel.
                    _rSquareF = ((_regressionResult.RSquare - _regressionResult.Mat.Sqr2(_rowIndex)) / _maximumY) / ((1 - _regressionResult.RSquare) / _errorDf)
                    _rSquarePValue = 1 - NormalDistribution.FCdf(_rSquareF, _maximumY, _errorDf)
                End If
            End If

            _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.Sqr2(_rowIndex), _regressionResult.Fmt(2))
            _rowValues(3) = ValueFormatter.FormatValue(_partialF, _regressionResult.Fmt(12))
            _rowValues(4) = ValueFormatter.FormatValue(_partialPValue, _regressionResult.Fmt(8))
            _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.RSquare - _regressionResult.Mat.Sqr2(_rowIndex), _regressionResult.Fmt(2))
            _rowValues(6) = ValueFormatter.FormatValue(_rSquareF, _regressionResult.Fmt(12))
            _rowValues(7) = ValueFormatter.FormatValue(_rSquarePValue, _regressionResult.Fmt(8))

            ReportPrinter.WriteCellRow(7, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
            ' The page is closed when it is within three of the limit or after the last variable.
            ' Resetting _lineCount makes the next row reprint the headings.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 3 Or _rowIndex2 = _regressionResult.NAX Then
                _lineCount = 0

                ReportPrinter.WriteCells(StringTable.GetString(37796), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(863273), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(863439), 0, _header)
                ReportPrinter.WriteSectionBreaks(_header)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Histograms are drawn only when grid cell 3 and BT are both active. When NoInt is 0, one is
    ''' drawn from B(0), and then one per variable in table order, titled around its label.
    ''' </summary>
    Private Sub AppendSectionNotes()
        _pictureCount = 0
        If _gridCells(3).ParagraphValues(0) <> 0 Then
            If _regressionResult.BT.Active <> 0 Then

                If _regressionResult.Mdl.NoInt = 0 Then
                    PlotRenderer.CreateHistogram("", _gridCells(270).ParagraphValues(0), CInt(_gridCells(271).ParagraphValues(0)), _gridCells(270).DecLen, _pictureCount, _footnotes, _regressionResult.BT.Nb, _regressionResult.BT.MRB.B(0).X, StringTable.GetString(39112), StringTable.GetString(1163377), _panel)
                End If

                For _rowIndex2 = 1 To _regressionResult.NAX
                    _rowIndex = _regressionResult.i(_rowIndex2)

                    PlotRenderer.CreateHistogram("", _gridCells(270).ParagraphValues(0), CInt(_gridCells(271).ParagraphValues(0)), _gridCells(270).DecLen, _pictureCount, _footnotes, _regressionResult.BT.Nb, _regressionResult.BT.MRB.B(_rowIndex).X, StringTable.GetString(39112), StringTable.GetString(1163406) + _regressionResult.Mdl.XLab(_rowIndex) + StringTable.GetString(36888), _panel)
                Next
            End If
        End If
    End Sub

End Class
End Namespace
