' Writes the regression coefficient output: a one-line fitted equation and a table of coefficient
' statistics. BuildPlainNotes walks the terms in the order given by _model.i, joins each
' coefficient and its label into _accumulatedText, and prints that under a title and the dependent
' variable's label. FillPrimaryTable walks the same terms and writes one row per term. It rewrites
' the three-line column header whenever _linesOnPage is zero, and resets that counter after each
' section break. Both routines share the class fields _rowIndex, _rowIndex2, _header and
' _linesOnPage.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5
#Region "Output"
    '------------------------------------------------------------------------------------------
    Private Sub BuildPlainNotes()
        Dim Style() As Integer
        Dim Width() As Double
        Dim Ruler As ReportTypes.RulerType
        Dim txt As String

        ' Cleared so the length test below can tell that no term has been written yet; the first
        ' term is then added without a leading sign string.
        _accumulatedText = ""

        ' _model.i maps each position from NoInt to NAX to a coefficient index. Index 0 replaces
        ' the text with the bare coefficient, so terms appended before it would be lost.
        For _rowIndex2 = _model.Mdl.NoInt To _model.NAX
            _rowIndex = _model.i(_rowIndex2)
            If _rowIndex = 0 Then
                _accumulatedText = CStr(_model.Mat.Beta(_rowIndex))
            ElseIf Len(_accumulatedText) = 0 Then
                _accumulatedText = _model.Mat.Beta(_rowIndex).ToString() & StringTable.GetString(193246) & _model.Mdl.XLab(_rowIndex)
            ElseIf _model.Mat.Beta(_rowIndex) >= 0 Then
                _accumulatedText &= StringTable.GetString(433444) & _model.Mat.Beta(_rowIndex).ToString() & _
                    StringTable.GetString(193246) & _model.Mdl.XLab(_rowIndex)
            Else
                ' The sign is carried by the joining string and the number is printed as its
                ' absolute value. For coefficients 2 (index 0) and -1.5, the text becomes "2",
                ' then the 341362 string, then "1.5", then the 193246 string and the label.
                _accumulatedText &= StringTable.GetString(341362) & Math.Abs(_model.Mat.Beta(_rowIndex)).ToString() & _
                    StringTable.GetString(193246) & _model.Mdl.XLab(_rowIndex)
            End If
        Next

        txt = StringTable.GetString(755655)
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, txt)

        ReportSettings.PageLayout.OutputWidth = 8
        ' Registers this block in the section lists and advances _sectionCount.
        ReportPrinter.AddSectionEntry(153, 173, _sectionCount, _sectionLists)

        _header.FirstSectionTitle = 1
        _header.TitleRuler = _rulers(2)
        ' Reset so the block starts counting lines from a fresh page state.
        _linesOnPage = 0

        'Set output for rulers
        ReDim Style(8)
        ' Slots 1 to 8 hold one format code per column; slot 0 is left at zero, matching Width(0).
        Style(1) = (_model.FmtV(0))
        Style(2) = (_model.FmtV(1))
        Style(3) = (_model.FmtV(10))
        Style(4) = (_model.FmtV(2))
        Style(5) = (_model.FmtV(12))
        Style(6) = (_model.FmtV(8))
        Style(7) = (_model.FmtV(0))
        Style(8) = (_model.FmtV(8))

        ReDim Width(8)
        Width(0) = 0
        Width(1) = 0.5
        Width(2) = 1.8
        Width(3) = 0.9
        Width(4) = 0.9
        Width(5) = 0.8
        Width(6) = 0.7
        Width(7) = 0.6
        Width(8) = 0.7

        ' Fills the local Ruler from the column widths and styles.
        ReportPrinter.BuildRulerFromSpacing(Ruler, _sectionNumber, Width, Style)

        ReportPrinter.WriteTitleBlock(_header)
        ReportPrinter.ApplyTabStops(_rulers(1), _header)
        ' Formatting is switched to (1, 1) for the title and the dependent-variable line, and back
        ' to (0, 0) for the lines that follow each of them.
        ReportPrinter.ApplyFormatting(_header, 1, 1)
        ReportPrinter.WriteSectionTitle(txt, 0, _header)
        ReportPrinter.ApplyFormatting(_header, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(1081252), 0, _header)
        ReportPrinter.WriteCells(StringTable.GetString(1081462), 0, _header)
        ReportPrinter.WriteBlankLine(_header)
        ReportPrinter.ApplyFormatting(_header, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(1166565) & _model.Mdl.VLab(_model.YPos) & StringTable.GetString(1166648), 0, _header)
        ReportPrinter.ApplyFormatting(_header, 0, 0)
        ' The whole equation is written as a single cell line.
        ReportPrinter.WriteCells(_accumulatedText, 0, _header)
        ReportPrinter.WriteSectionBreaks(_header)

        ' Cleared so later routines that use _accumulatedText start from an empty string.
        _accumulatedText = ""
    End Sub
    '------------------------------------------------------------------------------------------
    Private Sub FillPrimaryTable()
        Dim Style() As Integer
        Dim Width() As Double
        Dim Ruler As ReportTypes.RulerType
        Dim txt As String

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164977))

        ' The table is wider than the equation block by _baseOffset.
        ReportSettings.PageLayout.OutputWidth = 8 + _baseOffset

        _linesOnPage = 0
        ' The error degrees of freedom must be in df before TTestPower reads _model.df below.
        _model.df = _model.DFe

        ReportPrinter.AddSectionEntry(145, 13, _sectionCount, _sectionLists)

        _accumulatedText = ""
        _header.FirstSectionTitle = 1

        'Set output for rulers
        ReDim Style(8)
        Style(1) = _model.FmtV(0)
        Style(2) = _model.FmtV(1)
        Style(3) = _model.FmtV(10)
        Style(4) = _model.FmtV(2)
        Style(5) = _model.FmtV(12)
        Style(6) = _model.FmtV(8)
        Style(7) = _model.FmtV(0)
        Style(8) = _model.FmtV(8)

        ReDim Width(8)
        Width(0) = 0
        Width(1) = 0.5
        ' The alternate layout narrows the label column from 2.3 to 2 and widens column 7 from 0.6
        ' to 0.7. Its power column is left blank.
        If _isAlternate = True Then
            Width(2) = 2
            Width(3) = 1
            Width(4) = 1
            Width(5) = 0.9
            Width(6) = 0.8
            Width(7) = 0.7
            Width(8) = 0.7
        Else
            Width(2) = 2.3
            Width(3) = 1
            Width(4) = 1
            Width(5) = 0.9
            Width(6) = 0.8
            Width(7) = 0.6
            Width(8) = 0.7
        End If

        ReportPrinter.BuildRulerFromSpacing(Ruler, _sectionNumber, Width, Style)

        For _rowIndex2 = _model.Mdl.NoInt To _model.NAX

            _rowIndex = _model.i(_rowIndex2)

            ' Zero at the first term and again after each section break, so every section opens
            ' with the title and the three header rows.
            If _linesOnPage = 0 Then
                'Set output type

                _header.TitleRuler = _rulers(2)

                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                txt = StringTable.GetString(1165030)
                ReportPrinter.WriteSectionTitle(txt, 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                ' The column ruler replaces _rulers(1) only after the title lines, so the header
                ' rows and data rows line up on it.
                ReportPrinter.ApplyTabStops(Ruler, _header)
                ' The standardized coefficient's column follows the standard error, and the power
                ' at the test level closes the row, blank in the alternate layout.
                ReportPrinter.WriteRow("", 0, _
                    StringTable.GetString(201726), 0, _
                    StringTable.GetString(128886), 0, _
                    StringTable.GetString(1165093), 0, _
                    StringTable.GetString(899368), 0, _
                    "", 0, _
                    StringTable.GetString(800326), 0, _
                    If(_isAlternate, "", StringTable.GetString(797452)), 0, _
                    _header)

                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, _
                    StringTable.GetString(821983), 0, _
                    StringTable.GetString(340974), 0, _
                    StringTable.GetString(1165112), 0, _
                    StringTable.GetString(899391), 0, _
                    "", 0, _
                    StringTable.GetString(1164498), 0, _
                    If(_isAlternate, "", StringTable.GetString(1165121)), 0, _
                    _header)

                ' The third header row embeds the test level string in the column 7 and column 8
                ' headings.
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, _
                    StringTable.GetString(899406), 0, _
                    StringTable.GetString(899415), 0, _
                    StringTable.GetString(821983), 0, _
                    StringTable.GetString(899426), 0, _
                    StringTable.GetString(817308), 0, _
                    _model.AlphaTestsStr & StringTable.GetString(898819), 0, _
                    If(_isAlternate, "", StringTable.GetString(898812) & _model.AlphaTestsStr & StringTable.GetString(29085)), 0, _
                    _header)

                ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If

            _linesOnPage = _linesOnPage + 1
            _labelText = ""

            ' -1.7E+308 marks a missing t value. In that case power is not computed, the sentinel
            ' is passed on to the power cell, and the significance label stays empty.
            If _model.Mat.TvBeta(_rowIndex) <> -1.7E+308 Then
                _betaValue = NormalDistribution.TTestPower(0, _model.Mat.TvBeta(_rowIndex), _model.df, _model.AlphaTests)
                ' A p value equal to the test level counts as significant. With AlphaTests 0.05, p
                ' 0.05 gives the 199614 label and p 0.08 gives the 199621 label.
                If (_model.Mat.TpBeta(_rowIndex) <= _model.AlphaTests) Then
                    _labelText = StringTable.GetString(199614)
                Else
                    _labelText = StringTable.GetString(199621)
                End If
            Else
                _betaValue = -1.7E+308
            End If

            'Output
            ReDim _rowValues(8)

            _rowValues(1) = _model.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex), _model.Fmt(1))
            _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.SeBeta(_rowIndex), _model.Fmt(10))
            _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.StdBeta(_rowIndex), _model.Fmt(2))
            _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.TvBeta(_rowIndex), _model.Fmt(12))
            _rowValues(6) = ValueFormatter.FormatValue(_model.Mat.TpBeta(_rowIndex), _model.Fmt(8))
            _rowValues(7) = _labelText
            ' The power cell is blank in the alternate layout, matching its blank header.
            _rowValues(8) = If(_isAlternate, "", ValueFormatter.FormatValue(_betaValue, _model.Fmt(8)))

            ReportPrinter.WriteCellRow(8, _model.SkipChars, _rowValues, _sectionNumber, _header)

            ' A section closes when the page limit is reached or after the last term. Because
            ' _linesOnPage is then reset to zero, the next term starts under a new header.
            If ((ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_rowIndex2 = _model.NAX)) Then
                ReportPrinter.WriteSectionBreaks(_header)
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next
    End Sub
#End Region
End Class
End Namespace
