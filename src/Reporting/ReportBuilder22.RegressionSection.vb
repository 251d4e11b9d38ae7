' Writes the regression part of a report into a shared document. It produces a per-predictor
' summary table, an eigenvalue table and the heading block for a note section. The two table
' routines first append a string to the panel's notes box and register their section with
' AddSectionEntry. They then lay out columns with a ruler and finish with WriteSectionBreaks. All
' three routines read precomputed figures from Results and Results.Mat and share class state such
' as _document, _rulers, LinesOnPage and the row fields.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

#Region "Regression Section"

    ''' <summary>
    ''' Emits one row per entry of Results.i, from position 0 to Nax, and repaginates as it goes. A
    ''' mapped index of 0 produces the whole-model row with RSquare and Mse. Any other index
    ''' produces that predictor's label plus statistics derived from LastSS, TvBeta, TpBeta and vif.
    ''' </summary>
    Private Sub WriteSummaryTable()
        'Regression Section
        Dim ruler As ReportTypes.RulerType


        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865430))
        End With

        ReportSettings.PageLayout.OutputWidth = 8 + ColumnOffset
        ' Starting at 0 forces the first loop pass to write the headings.
        LinesOnPage = 0
        ' Residual degrees of freedom: N = 50 with Nax = 3 gives df = 46, and the per-predictor
        ' mean square below divides by df + 1 = 47.
        Results.df = Results.N - Results.Nax - 1


        ReportPrinter.AddSectionEntry(147, 72, _sectionCount, _sections)
        _document.FirstSectionTitle = 1

        ' The spacing array and the width array are read pairwise and both hold nine entries, so
        ' adding a column means extending both.
        ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, New Double() _
        {0, 0.5, 2, 1, 1, 1, 1, 0.5, 0.5}, New Integer() {0, Results.FmtV(0), Results.FmtV(2), Results.FmtV(6), Results.FmtV(12), Results.FmtV(8), Results.FmtV(8), Results.FmtV(8), Results.FmtV(8)})

        For RowIndex = 0 To Results.Nax
            _rowIndex = Results.i(RowIndex)
            ' Headings are rewritten whenever LinesOnPage is 0, which happens on the first row and
            ' again after each reset below, so every page opens with the title block and three
            ' heading lines.
            If LinesOnPage = 0 Then
                _document.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865430), 0, _document)
                ReportPrinter.ApplyTabStops(ruler, _document)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1113277), 0, _document)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(650404), 0, StringTable.GetString(838557), 0, StringTable.GetString(862744), 0, StringTable.GetString(899426), 0, StringTable.GetString(1165619), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(1165642), 0, StringTable.GetString(799954), 0, StringTable.GetString(1165661), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(853160), 0, StringTable.GetString(799963), 0, StringTable.GetString(1165686), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If

            LinesOnPage = LinesOnPage + 1

            ' A fresh array each row means cells not set below stay Nothing and print blank; slot
            ' 0 is never filled.
            _rowValues = New Object(6) {}
            If _rowIndex = 0 Then
                _rowValues(2) = ValueFormatter.FormatValue(Results.RSquare, Results.Fmt(2))
                _rowValues(3) = ValueFormatter.FormatValue(Results.Mse, Results.Fmt(6))
                _rowValues(1) = StringTable.GetString(862792)
            Else
                _rowValues(1) = Results.Mdl.XLab(_rowIndex)
                ' Statistics are written only when MissingFlag reports 0 for this predictor's
                ' LastSS; otherwise the row shows just its label.
                If MathHelper.MissingFlag(Results.Mat.LastSS(_rowIndex)) = 0 Then
                    ' Model sum of squares minus LastSS, over the total sum of squares: SSModel =
                    ' 80, LastSS = 60 and SSTotal = 100 give 0.2.
                    _rowValues(2) = ValueFormatter.FormatValue((Results.SSModel - Results.Mat.LastSS(_rowIndex)) / Results.SSTotal, Results.Fmt(2))
                    ' Residual sum of squares plus LastSS, divided by df + 1: with the numbers
                    ' above the numerator is 100 - 80 + 60 = 80, and with df = 46 the cell is 80 /
                    ' 47.
                    _rowValues(3) = ValueFormatter.FormatValue((Results.SSTotal - Results.SSModel + Results.Mat.LastSS(_rowIndex)) / (Results.df + 1), Results.Fmt(6))
                    If Results.Mse > 0 Then
                        ' Filled only when Mse is positive; the value is Nax - 1 plus the squared
                        ' TvBeta.
                        _rowValues(4) = ValueFormatter.FormatValue(Results.Nax - 1 + (Results.Mat.TvBeta(_rowIndex) * Results.Mat.TvBeta(_rowIndex)), Results.Fmt(12))
                    End If
                    _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.TpBeta(_rowIndex), Results.Fmt(8))
                    ' Because VIF = 1 / (1 - R²), 1 - 1/vif recovers the R² of this predictor on
                    ' the others, so a vif of 4 gives 0.75; a non-positive vif leaves the cell
                    ' blank and avoids dividing by zero.
                    If Results.Mat.vif(_rowIndex) > 0 Then _rowValues(6) = ValueFormatter.FormatValue(1 - 1 / Results.Mat.vif(_rowIndex), Results.Fmt(8))
                End If
            End If


            ReportPrinter.WriteCellRow(6, Results.SkipChars, _rowValues, BlankSpan, _document)
            ' Resetting LinesOnPage makes the next row rewrite the headings; this happens on the
            ' page-limit check or on the last row.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Results.Nax Then
                LinesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_document) ' start new page if too many rows
            End If


        Next

        ReportPrinter.WriteSectionBreaks(_document)

    End Sub

    ''' <summary>
    ''' Builds an eigenvalue table for MatrixPrinter.PrintMatrix: each eigenvalue, its percent of
    ''' the sum, the running percent, and the first eigenvalue divided by it. ReportMode 1 takes Nax
    ''' values from CorrEv; any other mode takes Nax + 1 from AxxEv.
    ''' </summary>
    Private Sub WriteEvidenceTable()
        'Correlation Section
        Dim ruler As ReportTypes.RulerType

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(608804))
        End With
        ReportSettings.PageLayout.OutputWidth = 4 + Results.NaxPlusOne

        MatrixPrinter.ResetPrintType(PrintFormat)
        PrintFormat.Page = _document.Ptt

        If ReportMode = 1 Then
            ActiveCount = Results.Nax
            PrintFormat.SectionTitle = StringTable.GetString(862864)

            ReportPrinter.AddSectionEntry(86, 73, _sectionCount, _sections)
        Else
            PrintFormat.SectionTitle = Labels(160)
            ReportPrinter.AddSectionEntry(87, 160, _sectionCount, _sections)
            ActiveCount = Results.Nax + 1
        End If
        PrintFormat.NumRows = ActiveCount
        PrintFormat.Dbl = BlankSpan
        PrintFormat.NumColumns = 4
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintFormat.MaxColumns = 4
        PrintFormat.ColFormat(1) = Results.Fmt(3)
        PrintFormat.ColFormat(2) = Results.Fmt(7)
        PrintFormat.ColFormat(3) = Results.Fmt(7)
        PrintFormat.ColFormat(4) = Results.Fmt(7)
        PrintFormat.NumHeaders = 2
        PrintFormat.BoldHeaders = True
        PrintFormat.UnderlineHeaders = True
        PrintFormat.MatFormat = 1
        ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)

        PrintFormat.LabelRuler = ruler
        PrintFormat.DataRuler = ruler
        PrintFormat.CornerText2 = StringTable.GetString(808514)

        ' Both arrays hold five slots filled from index 1 or 2, so index 0 and _topHeaders(1) stay
        ' Nothing.
        _topHeaders = New String(4) {}
        SecondaryLabels = New String(4) {}
        _topHeaders(2) = StringTable.GetString(821283)
        _topHeaders(3) = StringTable.GetString(802546)
        _topHeaders(4) = StringTable.GetString(852012)
        SecondaryLabels(1) = StringTable.GetString(805030)
        SecondaryLabels(2) = StringTable.GetString(804509)
        SecondaryLabels(3) = StringTable.GetString(804509)
        SecondaryLabels(4) = StringTable.GetString(131302)

        ' Row 0 and column 0 are unused; data sits in rows 1 to ActiveCount and columns 1 to 4,
        ' matching NumRows and NumColumns.
        RowLabels = New String(ActiveCount) {}
        ResultTable = New Double(ActiveCount, 4) {}

        _axisLabelSize = 0
        ' The first pass sums the eigenvalues into _axisLabelSize, which the second pass needs as
        ' the percent denominator.
        For _rowIndex = 1 To ActiveCount
            If ReportMode = 1 Then
                _axisLabelSize = _axisLabelSize + Results.Mat.CorrEv(_rowIndex)
            Else
                _axisLabelSize = _axisLabelSize + Results.Mat.AxxEv(_rowIndex)
            End If
        Next

        '        sum for cumulative and casewise eigens
        '        ComputerPercent for eigen values for cum. %
        _cumulativePercent = 0
        ' Tracks the largest column-4 ratio, starting from 1.
        _confidenceLevel = 1
        For _rowIndex = 1 To ActiveCount
            RowLabels(_rowIndex) = Format(_rowIndex, "")

            'eigenvalues
            If ReportMode = 1 Then
                ResultTable(_rowIndex, 1) = Results.Mat.CorrEv(_rowIndex)
            Else
                ResultTable(_rowIndex, 1) = Results.Mat.AxxEv(_rowIndex)
            End If

            'percent
            If _axisLabelSize > 0 Then
                ' Eigenvalues 3, 1.5 and 0.5 sum to 5, giving percents 60, 30 and 10 and running
                ' totals 60, 90 and 100; a sum of zero or less skips both columns, leaving them 0.
                ResultTable(_rowIndex, 2) = ResultTable(_rowIndex, 1) / _axisLabelSize * 100

                'sumEv
                _cumulativePercent = _cumulativePercent + ResultTable(_rowIndex, 2)
                ResultTable(_rowIndex, 3) = _cumulativePercent
            End If

            'condition index
            If ResultTable(_rowIndex, 1) > 0 Then
                ' Depends on row 1 being filled earlier in this same loop: the example gives
                ' ratios 1, 2 and 6. A non-positive eigenvalue gets 9999.9999 instead, which also
                ' pushes the footer into the top band.
                ResultTable(_rowIndex, 4) = ResultTable(1, 1) / ResultTable(_rowIndex, 1)
            Else
                ResultTable(_rowIndex, 4) = 9999.9999
            End If
            If ResultTable(_rowIndex, 4) > _confidenceLevel Then
                _confidenceLevel = ResultTable(_rowIndex, 4)
            End If

        Next
        ' The footer is picked from the largest ratio: 1000 or more, 100 up to 1000, or below 100.
        ' The example peaks at 6 and takes the last branch.
        If _confidenceLevel >= 1000 Then
            PrintFormat.Footer1 = StringTable.GetString(852388)
        ElseIf _confidenceLevel >= 100 Then
            PrintFormat.Footer1 = StringTable.GetString(852232)
        Else
            PrintFormat.Footer1 = StringTable.GetString(852086)
        End If
        '        end of statistics
        MatrixPrinter.PrintMatrix(0, PrintFormat, ResultTable, RowLabels, _topHeaders, SecondaryLabels, _document)
        ReportPrinter.WriteSectionBreaks(_document)

    End Sub

    ''' <summary>
    ''' Writes only the headings of a note section, with no data rows. It outputs the shared title
    ''' block, then the given title and a blank line, then a cell line and a five-column row on a
    ''' ruler set here. The title and column headings sit between ApplyFormatting(1, 1) and
    ''' ApplyFormatting(0, 0).
    ''' </summary>
    Private Sub BuildNoteSection(ByVal title As String)
        'Title for the regression section
        Dim ruler As ReportTypes.RulerType

        ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7, 0, 1, 0, 1, 1, 1, 1)
        _document.TitleRuler = _rulers(2)
        ReportPrinter.WriteTitleBlock(_document)
        ReportPrinter.ApplyTabStops(_rulers(1), _document)
        ReportPrinter.ApplyFormatting(_document, 1, 1)
        ReportPrinter.WriteSectionTitle(title, 0, _document)
        ReportPrinter.WriteBlankLine(_document)
        ReportPrinter.ApplyTabStops(ruler, _document)
        ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, _document)
        ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, _document)
        ReportPrinter.ApplyFormatting(_document, 0, 0)

    End Sub

#End Region

End Class
End Namespace
