' Builds two report sections from the model results. The first is an eigenvalue table that shows
' each variable's squared components, divided by their eigenvalues, as percentages. The second is
' a paged list of R² values with the rise from each row to the next. Each method first appends a
' note to the panel's notes box, sets the page output width and registers a section-list entry. It
' then fills class-level state such as PrintFormat, the label arrays and the line counter. The
' eigenvalue table goes out in one PrintMatrix call, while the R² list is written row by row
' through ReportPrinter.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder24

        ''' <summary>
        ''' Mode 1 uses the CorrEv/CorrEvC data and sizes the table by NAX; any other mode uses
        ''' AxxEv/AxxEvC and sizes it by NAX1.
        ''' </summary>
        Private Sub WriteEigenvalueTable()
            Dim ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(611415))

            ReportSettings.PageLayout.OutputWidth = 4 + _modelResults.NAX1
            MatrixPrinter.ResetPrintType(PrintFormat)

            If _reportMode = 1 Then
                SectionCount = _modelResults.NAX
                PrintFormat.SectionTitle = StringTable.GetString(862937)
                ReportPrinter.AddSectionEntry(158, 79, _sectionIndex, _sectionLists)
            Else
                PrintFormat.SectionTitle = StringTable.GetString(864673)
                SectionCount = _modelResults.NAX1
                ReportPrinter.AddSectionEntry(159, 157, _sectionIndex, _sectionLists)
            End If

            PrintFormat.Page = _header.Ptt
            PrintFormat.Dbl = DecimalPlaces
            ' FixedColumn 1 reserves table column 1 for the eigenvalue, and the fill loop below
            ' offsets the percentage columns by it.
            PrintFormat.FixedColumn = 1
            PrintFormat.FixedColumnLabel2 = StringTable.GetString(805030)
            PrintFormat.FixedColumnFormat = _modelResults.Fmt(3)
            PrintFormat.NumRows = SectionCount
            PrintFormat.NumColumns = SectionCount
            PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
            PrintFormat.MaxColumns = 3
            PrintFormat.ColFormat(1) = _modelResults.Fmt(4)
            PrintFormat.ColFormat(2) = _modelResults.Fmt(4)
            PrintFormat.ColFormat(3) = _modelResults.Fmt(4)
            PrintFormat.ColFormat(4) = _modelResults.Fmt(4)
            PrintFormat.ColFormat(5) = _modelResults.Fmt(4)
            PrintFormat.NumHeaders = 2
            PrintFormat.BoldHeaders = -1
            PrintFormat.UnderlineHeaders = -1
            PrintFormat.MatFormat = 1
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2, 3.25, 4.5, 5.75, 7, 7.5, 0, 1, 1, 1, 1, 1, 1)
            PrintFormat.LabelRuler = ruler
            PrintFormat.DataRuler = ruler
            PrintFormat.CornerText2 = StringTable.GetString(808514)

            ' Only indices from 1 up are used. ReDim without Preserve also resets every
            ' CorrelationTable cell to its default, and cells for non-positive eigenvalues keep
            ' that default.
            ReDim ColumnLabels(SectionCount)
            ReDim RowSubLabels(SectionCount)
            ReDim RowLabels(SectionCount)
            ReDim CorrelationTable(SectionCount, SectionCount + 1)

            ' Each pass handles one variable. Its labels go on row OuterIndex, but its percentages
            ' are written down column OuterIndex + 1, so the table is transposed: rows are
            ' components and columns are variables.
            For OuterIndex = 1 To SectionCount
                RowIndex = _modelResults.i(OuterIndex)
                ' The entry at position NAX1 gets a fixed label from the string table and no
                ' sub-label, instead of model labels.
                If OuterIndex = _modelResults.NAX1 Then
                    RowLabels(OuterIndex) = StringTable.GetString(387269)
                Else
                    RowLabels(OuterIndex) = _modelResults.Mdl.XLab1(RowIndex)
                    RowSubLabels(OuterIndex) = _modelResults.Mdl.XLab2(RowIndex)
                End If
                ColumnLabels(OuterIndex) = Format(OuterIndex, "")

                If _reportMode = 1 Then
                    CorrelationTable(OuterIndex, 1) = _modelResults.Mat.CorrEv(OuterIndex)
                Else
                    CorrelationTable(OuterIndex, 1) = _modelResults.Mat.AxxEv(OuterIndex)
                End If

                ' EigenSum totals component² / eigenvalue for this variable over every component
                ' whose eigenvalue is positive; zero or negative eigenvalues are skipped so
                ' nothing is divided by them.
                EigenSum = 0
                For ColumnCounter = 1 To SectionCount
                    If _reportMode = 1 Then
                        If _modelResults.Mat.CorrEv(ColumnCounter) > 0 Then
                            EigenSum = EigenSum + _modelResults.Mat.CorrEvC(OuterIndex, ColumnCounter) ^ 2 / _modelResults.Mat.CorrEv(ColumnCounter)
                        End If
                    ElseIf _modelResults.Mat.AxxEv(ColumnCounter) > 0 Then
                        EigenSum = EigenSum + _modelResults.Mat.AxxEvC(OuterIndex, ColumnCounter) ^ 2 / _modelResults.Mat.AxxEv(ColumnCounter)
                    End If
                Next

                ' Each component's share of EigenSum is stored as a percentage, so a variable's
                ' column adds to 100. For example, eigenvalues 2 and 0.5 with components 0.6 and
                ' 0.8 give 0.18 and 1.28, a sum of 1.46, and shares of 12.3 and 87.7. If EigenSum
                ' is 0, the whole column is set to 0.
                For ColumnCounter = 1 To SectionCount
                    If EigenSum > 0 Then
                        If _reportMode = 1 Then
                            If _modelResults.Mat.CorrEv(ColumnCounter) > 0 Then
                                CorrelationTable(ColumnCounter, OuterIndex + PrintFormat.FixedColumn) = _modelResults.Mat.CorrEvC(OuterIndex, ColumnCounter) ^ 2 / _modelResults.Mat.CorrEv(ColumnCounter) / EigenSum * 100
                            End If
                        ElseIf _modelResults.Mat.AxxEv(ColumnCounter) > 0 Then
                            CorrelationTable(ColumnCounter, OuterIndex + PrintFormat.FixedColumn) = _modelResults.Mat.AxxEvC(OuterIndex, ColumnCounter) ^ 2 / _modelResults.Mat.AxxEv(ColumnCounter) / EigenSum * 100
                        End If
                    Else
                        CorrelationTable(ColumnCounter, OuterIndex + PrintFormat.FixedColumn) = 0
                    End If
                Next
            Next

            MatrixPrinter.PrintMatrix(0, PrintFormat, CorrelationTable, ColumnLabels, RowSubLabels, RowLabels, _header)
            ReportPrinter.WriteBlankLine(_header)

            ' Only the label arrays are cleared; CorrelationTable keeps its values until the next
            ' ReDim.
            Array.Clear(RowSubLabels, 0, RowSubLabels.Length)
            Array.Clear(ColumnLabels, 0, ColumnLabels.Length)
            Array.Clear(RowLabels, 0, RowLabels.Length)
        End Sub

        ''' <summary>
        ''' Lists each PS entry's term count, X count, R² and the R² gain over the previous entry,
        ''' and repeats the header block at the top of each page.
        ''' </summary>
        Private Sub WriteSumOfSquaresSection()
            Dim ruler As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164893))

            ReportSettings.PageLayout.OutputWidth = 7 + _modelResults.SSMaxVars
            ' A line count of 0 makes the first pass write the title and header rows.
            _linesOnPage = 0

            ReportPrinter.AddSectionEntry(211, 211, _sectionIndex, _sectionLists)

            ' Starting from 0 makes the first row's gain equal its own R². _previousR2 is not
            ' reset at page breaks, so gains stay continuous across pages; for example, R² values
            ' of 0.40 then 0.55 give gains of 0.40 and 0.15.
            _previousR2 = 0

            _header.FirstSectionTitle = 1
            ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.5, 6.5, 0, 1, 1, 1, 1, 1, 1)

            For _rowIndex = 1 To _modelResults.SSMaxVars
                If _linesOnPage = 0 Then
                    ' The title block uses the class-level _rulers(1). The local six-stop ruler is
                    ' applied only after the section title, for the header and data rows.
                    _header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _header)
                    ReportPrinter.ApplyTabStops(ruler, _header)

                    ReportPrinter.WriteCells(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(650404), 0, StringTable.GetString(650404), 0, _header)

                    ReportPrinter.WriteCells(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1
                ' Reallocating for each row clears the values left from the previous row.
                ReDim _rowValues(5)

                _rowValues(1) = _modelResults.PS(_rowIndex).NumTerms
                _rowValues(2) = _modelResults.PS(_rowIndex).NumXs
                _rowValues(3) = ValueFormatter.FormatValue(_modelResults.PS(_rowIndex).R2, _modelResults.Fmt(2))
                _gammaLevel = _modelResults.PS(_rowIndex).R2 - _previousR2
                _previousR2 = _modelResults.PS(_rowIndex).R2

                _rowValues(4) = ValueFormatter.FormatValue(_gammaLevel, _modelResults.Fmt(2))
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _header)

                ' After PageLimit rows or after the last row, a blank line is written and the
                ' counter is reset, so the next row starts with a fresh header block.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _modelResults.SSMaxVars Then
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_header)
                End If
            Next
        End Sub

    End Class
End Namespace
