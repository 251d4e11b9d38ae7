' Writes two tables into the shared report document. The first has one row per model term, built
' from values in _model.Mat plus a label chosen against AlphaTests and an optional TTestPower
' result. The second has one row per _model.Rob iteration. Each builder appends a note to the
' panel, sets the page output width, registers a section entry and sets tab stops, then loops over
' its rows. Title block, section title and column headings are written whenever the class field
' _linesOnPage is zero, so resetting it at a page break repeats them. Row data passes through
' class-level fields (_rowIndex, _rowValues, _power, _dataLabel), which both builders overwrite.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder14

#Region "Reports"

        ''' <summary>
        ''' Rows run from _model.Mdl.NoInt to _model.Nax inclusive. Each loop value is mapped
        ''' through _model.i to the index actually read, so the printed order follows _model.i. If
        ''' NoInt exceeds Nax the loop body never runs and no headings are written.
        ''' </summary>
        Private Sub BuildFirstTable()
            Dim iFmt() As Integer
            Dim dLen() As Double
            Dim SectionRuler As ReportTypes.RulerType
            Dim sTitle As String

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164977))

            ReportSettings.PageLayout.OutputWidth = 8 + _labelWidth

            ' _model.df is set to DFe just below, and TTestPower in the row loop reads _model.df, so
            ' that assignment has to stay ahead of the loop.
            _linesOnPage = 0

            'Create Title Bar
            _model.df = _model.DFe

            ReportPrinter.AddSectionEntry(145, 13, _sectionIndex, _sectionLists)

            ' _betaText is cleared here, and nothing in this method sets it again.
            _betaText = ""
            _document.FirstSectionTitle = 1

            ' Nine format codes, slot 0 included, are passed with the nine dLen spacing entries to
            ' BuildRulerFromSpacing.
            iFmt = New Integer() {0, _model.FmtV(0), _model.FmtV(1), _model.FmtV(10), _
                                  _model.FmtV(2), _model.FmtV(12), _
                                  _model.FmtV(8), _model.FmtV(0), _model.FmtV(8) _
                                 }

            ' With _includeFitStats the spacing entries total 7.6, with the second entry at 2.
            ' Without it they total 6.9. In the fit-stats case the last heading and power cells
            ' are blank, but the spacing still keeps that column.
            If (_includeFitStats) Then
                dLen = New Double() {0.0, 0.5, 2, 1.0, 1.0, 0.9, 0.8, 0.7, 0.7}
            Else
                dLen = New Double() {0.0, 0.5, 1.8, 0.9, 0.9, 0.8, 0.7, 0.6, 0.7}
            End If

            Call ReportPrinter.BuildRulerFromSpacing(SectionRuler, DoubleSpaced, dLen, iFmt)

            For _rowIndex2 = _model.Mdl.NoInt To _model.Nax

                _rowIndex = _model.i(_rowIndex2)

                ' _linesOnPage is zero on the first row and again after every page break, so the
                ' headings are rewritten at the top of each page.
                If (_linesOnPage = 0) Then

                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)

                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)

                    sTitle = StringTable.GetString(1165030)
                    Call ReportPrinter.WriteSectionTitle(sTitle, 0, _document)

                    Call ReportPrinter.WriteBlankLine(_document)

                    Call ReportPrinter.ApplyTabStops(SectionRuler, _document)

                    ' Three WriteRow calls stack the column headings, each with eight text/format
                    ' pairs. The eighth heading is blank when _includeFitStats is set, matching
                    ' the blank power cell written below.
                    Call ReportPrinter.WriteRow("", 0, _
                                   StringTable.GetString(201726), 0, _
                                   StringTable.GetString(128886), 0, _
                                   StringTable.GetString(1165093), 0, _
                                   StringTable.GetString(899368), 0, _
                                   "", 0, _
                                   StringTable.GetString(800326), 0, _
                                   If(_includeFitStats, "", StringTable.GetString(797452)), 0, _document)

                    Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, _
                                   StringTable.GetString(821983), 0, _
                                   StringTable.GetString(340974), 0, _
                                   StringTable.GetString(1165112), 0, _
                                   StringTable.GetString(899391), 0, _
                                   StringTable.GetString(799954), 0, _
                                   StringTable.GetString(1164498), 0, _
                                   If(_includeFitStats, "", StringTable.GetString(1165121)), 0, _document)

                    ' _model.AlphaTestsStr is built into the last two headings, which carry the
                    ' alpha passed as AlphaTests to TTestPower and used in the label test below.
                    Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, _
                                   StringTable.GetString(899406), 0, _
                                   StringTable.GetString(899415), 0, _
                                   StringTable.GetString(821983), 0, _
                                   StringTable.GetString(899426), 0, _
                                   StringTable.GetString(799963), 0, _
                                   _model.AlphaTestsStr & StringTable.GetString(898819), 0, _
                                   If(_includeFitStats, "", StringTable.GetString(898812) & _model.AlphaTestsStr & StringTable.GetString(29085)), 0, _document)

                    ' Undoes the ApplyFormatting(1, 1) call above, so that setting covers only the
                    ' heading block and not the data rows.
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1

                ' Cleared first, so a row whose TvBeta equals -1.7E+308 gets an empty label
                ' instead of the previous row's.
                _dataLabel = ""
                If (_model.Mat.TvBeta(_rowIndex) <> -1.7E+308) Then
                    _power = NormalDistribution.TTestPower(0, _model.Mat.TvBeta(_rowIndex), _model.df, _model.AlphaTests)

                    ' A TpBeta at or below AlphaTests picks the first label. For example, with
                    ' AlphaTests 0.05, a TpBeta of 0.05 picks it and 0.051 picks the second.
                    If (_model.Mat.TpBeta(_rowIndex) <= _model.AlphaTests) Then
                        _dataLabel = StringTable.GetString(199614)
                    Else
                        _dataLabel = StringTable.GetString(199621)
                    End If
                Else
                    ' Power takes the same -1.7E+308 value and is passed to FormatValue like any
                    ' other number.
                    _power = -1.7E+308
                End If

                ' New Object(8) has slots 0 to 8. Slot 0 is never filled, and 8 is passed to
                ' WriteCellRow.
                _rowValues = New Object(8) {}
                _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.Beta(_rowIndex), _model.Fmt(1))
                _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.SeBeta(_rowIndex), _model.Fmt(10))
                _rowValues(4) = ValueFormatter.FormatValue(_model.Mat.StdBeta(_rowIndex), _model.Fmt(2))
                _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.TvBeta(_rowIndex), _model.Fmt(12))
                _rowValues(6) = ValueFormatter.FormatValue(_model.Mat.TpBeta(_rowIndex), _model.Fmt(8))
                _rowValues(7) = _dataLabel
                _rowValues(8) = If(_includeFitStats, "", ValueFormatter.FormatValue(_power, _model.Fmt(8)))

                Call ReportPrinter.WriteCellRow(8, _model.SkipChars, _rowValues, DoubleSpaced, _document)

                ' A page ends when CurrentPage equals PageLimit or at the last row, Nax. Both
                ' operands of Or are evaluated. Resetting _linesOnPage makes the next row rewrite
                ' the headings.
                If ((ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_rowIndex2 = _model.Nax)) Then
                    Call ReportPrinter.WriteSectionBreaks(_document)

                    _linesOnPage = 0

                    Call ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If

            Next _rowIndex2

        End Sub

        ''' <summary>
        ''' One row is written per index from 0 to _model.Rob.iter - 1. OutputWidth is 7 plus iter,
        ''' so 25 iterations give 32. With iter 0 the loop is skipped and nothing follows the note
        ''' and section entry. The closing blank line is skipped too, because _linesOnPage stays 0.
        ''' </summary>
        Private Sub BuildSecondTable()
            Dim iFmt() As Integer
            Dim dLen() As Double
            Dim SectionRuler As ReportTypes.RulerType

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165136))

            ReportSettings.PageLayout.OutputWidth = 7 + _model.Rob.iter

            _linesOnPage = 0

            'Create Title Bar
            Call ReportPrinter.AddSectionEntry(8, 3, _sectionIndex, _sectionLists)

            _document.FirstSectionTitle = 1

            iFmt = New Integer() {0, _model.FmtV(0), _model.FmtV(12), _model.FmtV(14), _
                                  _model.FmtV(14), _model.FmtV(14), _model.FmtV(14), _model.FmtV(0), _model.FmtV(0) _
                                 }

            dLen = New Double() {0.0, 0.5, 2, 1.0, 1.0, 1.1, 1.0, 0.5, 0.5}

            ' Column positions are given directly as seven values from 0.5 to 7.25. The gaps are
            ' 1.5, then 0.25, then 1.25 each.
            Call ReportPrinter.SetRulerSixTabStops(SectionRuler, 7, 0.5, 2.0, 2.25, 3.5, 4.75, 6.0, 7.25, 0, 1, 0, 0, 0, 0, 0)

            For _rowIndex = 0 To _model.Rob.iter - 1

                If (_linesOnPage = 0) Then

                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1165183), 0, _document)
                    Call ReportPrinter.ApplyTabStops(SectionRuler, _document)

                    ' A three-cell line sits above the six-column heading row. Unlike the first
                    ' table, no blank line separates the section title from the headings.
                    Call ReportPrinter.WriteCells(StringTable.GetString(841897), 0, _
                                   StringTable.GetString(841908), 0, _
                                   StringTable.GetString(1165246), 0, _document)

                    Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, _
                                   StringTable.GetString(1165410), 0, _
                                   StringTable.GetString(1165433), 0, _
                                   StringTable.GetString(1165442), 0, _
                                   StringTable.GetString(1165451), 0, _
                                   StringTable.GetString(1165460), 0, _document)

                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)

                End If

                _linesOnPage = _linesOnPage + 1

                _rowValues = New Object(6) {}
                ' Slot 1 holds the raw integer index, not a formatted string, so the printed
                ' iteration numbers start at 0.
                _rowValues(1) = _rowIndex
                _rowValues(2) = ValueFormatter.FormatValue(_model.Rob.MaxChange(_rowIndex), _model.Fmt(12))
                _rowValues(3) = ValueFormatter.FormatValue(_model.Rob.R25(_rowIndex), _model.Fmt(14))
                _rowValues(4) = ValueFormatter.FormatValue(_model.Rob.R50(_rowIndex), _model.Fmt(14))
                _rowValues(5) = ValueFormatter.FormatValue(_model.Rob.R75(_rowIndex), _model.Fmt(14))
                _rowValues(6) = ValueFormatter.FormatValue(_model.Rob.R100(_rowIndex), _model.Fmt(14))

                ' Each data cell is paired with DoubleSpaced, while the heading rows above pass 0.
                Call ReportPrinter.WriteRow(_rowValues(1), DoubleSpaced, _
                                _rowValues(2), DoubleSpaced, _
                                _rowValues(3), DoubleSpaced, _
                                _rowValues(4), DoubleSpaced, _
                                _rowValues(5), DoubleSpaced, _
                                _rowValues(6), DoubleSpaced, _document)

                ' Reaching PageLimit resets _linesOnPage so the headings repeat after the page
                ' break. Unlike the first table, no section breaks are written here.
                If ((ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_rowIndex = _model.Rob.iter)) Then
                    _linesOnPage = 0
                    Call ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next _rowIndex

            ' A blank line closes the table only if rows were written since the last reset. If the
            ' final row triggered a page break, _linesOnPage is 0 and no blank line follows.
            If (_linesOnPage <> 0) Then
                'Bottom
                Call ReportPrinter.WriteBlankLine(_document)
            End If

        End Sub

#End Region

        ''' <summary>
        ''' The body is empty, so calling it has no effect.
        ''' </summary>
        Private Sub Finish()

        End Sub

    End Class
End Namespace
