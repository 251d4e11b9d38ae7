' Writes a paged table of per-factor statistics (label, value, mean, standard error and the two
' confidence limits) for every level of every section, after sizing the output width from the
' level and factor counts. Headings are rewritten whenever the page line counter is reset, and a
' variable heading precedes each level's first factor. _linesOnPage, _rowValues and _rowCounter
' carry state across rows, and the routine ends with mode lines and section breaks.
#Region "Imports"
Imports System
Imports System.Windows.Forms
#End Region

Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

    Private Sub WriteTable()
        Dim MaxColI As Integer
        MaxColI = 0
        ' With no levels in section 0, nothing is written at all, not even the notes text.
        If _sections2(0).NumLevels = 0 Then
            Exit Sub
        End If
        Dim iT As Integer = 0
        Dim iL As Integer
        Dim j As Integer
        Dim TabRuler As ReportTypes.RulerType
        ' Every section index adds section 0's level layout: two columns per level plus its factor
        ' count. With two sections and levels of 3 and 1 factors, MaxColI is 2 × (5 + 3) = 16.
        For iG As Integer = iT To _lastSectionIndex
            For iL = 1 To _sections2(0).NumLevels
                MaxColI = MaxColI + 2 + _sections2(0).DetailLevel(iL).NumFactors
            Next
        Next
        If _lastSectionIndex > 0 Then
            ' Adds three columns per section minus one, so the example gives 16 + 5 = 21 and a
            ' base width of 29.
            MaxColI = MaxColI + (3 * (_lastSectionIndex + 1)) - 1
        End If
        ReportSettings.PageLayout.OutputWidth = 8 + MaxColI
        If _options.NumNXVars > 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        If _sections2(0).Frequency Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 5
        ' Zero lines marks a fresh page, so the first factor row always gets the heading block.
        _linesOnPage = 0
        _document.FirstSectionTitle = 1
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(900032))
        For iG As Integer = iT To _lastSectionIndex
            Dim DispGroup As Boolean = _lastSectionIndex > 0
            For iL = 1 To _sections2(iG).NumLevels
                With _sections2(iG).DetailLevel(iL)
                    For j = 1 To .NumFactors
                        ' Near the page limit the counter is reset, which forces the heading block
                        ' to be rewritten before this row.
                        If (ReportSettings.PageLayout.CurrentPage + 3) >= ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
                        If _linesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_document)
                            ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            ReportPrinter.ApplyFormatting(_document, 1, 1)
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(655687), "", 0, _document)
                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                            ' The heading cell carries the denominator degrees of freedom of the
                            ' factor that starts the page.
                            ReportPrinter.WriteCells(StringTable.GetString(899843), 0, .Factor(j).Stats.DenDF, 0, _document)
                            WriteGroupHeader()
                            ReportPrinter.WriteBlankLine(_document)
                            ReportPrinter.SetRulerSevenTabStops(TabRuler, 8L, 0.5, 2.2, 3.3, 4.4, 5.5, 6.6, 7.1, 7.4, 0, 1, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(TabRuler, _document)
                            ReportPrinter.ApplyFormatting(_document, 1, 0)
                            ' Three header rows build the column captions; the confidence-limit
                            ' captions embed the configured confidence level text.
                            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(900000), 0, "", 0, StringTable.GetString(416322) & _options.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _options.ConfLevelStr & StringTable.GetString(29085), 0, _document)
                            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(799939), 0, StringTable.GetString(128886), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(340974), 0, StringTable.GetString(900085), 0, StringTable.GetString(900085), 0, _document)
                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                            ' Re-arms the group label so that a new page repeats the section name
                            ' when there are several sections.
                            DispGroup = _lastSectionIndex > 0
                        End If
                        ' The variable heading appears at a level's first factor or after a page
                        ' break, except for report kind 428 when the level's SubHead is Blank.
                        If (j = 1 Or _linesOnPage = 0) AndAlso (_reportKind <> 428 Or .SubHead <> CategoryModels.CellKind.Blank) Then
                            ReportPrinter.WriteBlankLine(_document)
                            ReportPrinter.ApplyFormatting(_document, 1, 0)
                            If DispGroup Then
                                ReportPrinter.WriteCells(FormatRowText(iG, 0), 0, _document)
                                ReportPrinter.WriteBlankLine(_document)
                                DispGroup = False
                            End If
                            ReportPrinter.WriteCells(.Variable, 0, _document)
                            ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        ' Gives a fresh array indexed 0 to 6; slot 0 stays unused and slots 1 to 6
                        ' are the six cells.
                        ReDim _rowValues(6)
                        _rowValues(1) = .Factor(j).Stats.Label
                        _rowValues(2) = .Factor(j).Value
                        _rowValues(3) = ValueFormatter.FormatValue(.Factor(j).Stats.Mean, _options.Fmt(5))
                        _rowValues(4) = ValueFormatter.FormatValue(.Factor(j).Stats.SE, _options.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(.Factor(j).Stats.LCL, _options.Fmt(5))
                        _rowValues(6) = ValueFormatter.FormatValue(.Factor(j).Stats.UCL, _options.Fmt(5))
                        ReportPrinter.WriteCellRow(6, _options.SkipChars, _rowValues, _rowCounter, _document)
                    Next
                End With
            Next
            ' Separates sections with a blank line but adds none after the last one.
            If _lastSectionIndex > 0 And iG < _lastSectionIndex Then ReportPrinter.WriteBlankLine(_document)
        Next
        WriteModeLines()
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

End Class
End Namespace
