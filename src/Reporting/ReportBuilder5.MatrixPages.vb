' Writes three report sections from the fitted model into a shared header and output stream. The
' sections are a paged per-variable summary table, a prediction-limits table over the observations
' and a Pearson correlation matrix. Each section first appends a string-table note to the notes
' box, then sets the output width, and finishes with WriteSectionBreaks. The first section writes
' its rows itself; the other two fill the shared _materialPrint settings and pass their grids to
' MatrixPrinter.PrintMatrix. Loop counters such as _rowIndex are class fields, so each method
' overwrites them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting

	Partial Friend NotInheritable Class ReportBuilder5

		''' <summary>
		''' Writes one summary row per variable 1.._model.MC and repeats the title and column
		''' headings whenever _linesOnPage is 0.
		''' </summary>
		Private Sub BuildPageRows()
            Dim Pitch() As Integer
            Dim Lengths() As Double
            Dim F As ReportTypes.RulerType
            Dim NumLabels As Integer

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(576077))

            NumLabels = RegressionSolver.GetCount(_model.MC, 1, _model.Mdl.XLab, _model.SkipChars)
            ' Width grows with the label count, so three labels give 7 + 3 = 10.
            ReportSettings.PageLayout.OutputWidth = 7 + NumLabels

            ReportPrinter.AddSectionEntry(144, 6, _sectionCount, _sectionLists)
            ' Starting at zero makes the first loop pass write the headings.
            _linesOnPage = 0

            _header.FirstSectionTitle = 1

            ' Pitch and Lengths are paired index by index for entries 1 to 8 when ruler F is
            ' built, and index 0 is zeroed. The Lengths entries sum to 0.5 + 2 + 4 × 1.1 + 0.9 +
            ' 0.7 = 8.5.
            ReDim Pitch(8)
            Pitch(0) = 0
            Pitch(1) = _model.FmtV(0)
            Pitch(2) = _model.FmtV(0)
            Pitch(3) = _model.FmtV(5)
            Pitch(4) = _model.FmtV(9)
            Pitch(5) = _model.FmtV(0)
            Pitch(6) = _model.FmtV(0)
            Pitch(7) = _model.FmtV(0)
            Pitch(8) = _model.FmtV(0)


            ReDim Lengths(8)
            Lengths(0) = 0
            Lengths(1) = 0.5
            Lengths(2) = 2
            Lengths(3) = 1.1
            Lengths(4) = 1.1
            Lengths(5) = 1.1
            Lengths(6) = 1.1
            Lengths(7) = 0.9
            Lengths(8) = 0.7


            ReportPrinter.BuildRulerFromSpacing(F, _sectionNumber, Lengths, Pitch)

            For _rowIndex = 1 To _model.MC

                ' Re-dimensioning on every pass clears the previous row, and only elements 1 to 6
                ' are written.
                ReDim _rowValues(6)

                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _header)
                    ReportPrinter.ApplyTabStops(F, _header)
                    ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _rowValues(1) = _model.Mdl.XLab(_rowIndex)
                _rowValues(2) = _model.N
                _rowValues(3) = ValueFormatter.FormatValue(_model.Mat.Mean(_rowIndex), _model.Fmt(5))
                ' IR and IC give the row and column of this variable's diagonal cell in AX.
                _labelIndex = _model.IR(_rowIndex, _rowIndex)
                _currentColumn = _model.IC(_rowIndex, _rowIndex)
                ' The spread is Sqrt(Abs(AX / (N - 1))). For example, AX = 18 and N = 3 give
                ' Sqrt(9) = 3. The N > 1 test keeps the division away from zero.
                If _model.Mat.AX(_labelIndex, _currentColumn) > 0 And _model.N > 1 Then
                    _rowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_model.Mat.AX(_labelIndex, _currentColumn) / (_model.N - 1))), _model.Fmt(9))
                Else
                    ' This extreme negative value is placed in the cell when the spread cannot be
                    ' computed.
                    _rowValues(4) = -1.7E+308
                End If
                _rowValues(5) = _model.Mat.MinHold(_rowIndex)
                _rowValues(6) = _model.Mat.MaxHold(_rowIndex)

                ReportPrinter.WriteCellRow(6, _model.SkipChars, _rowValues, _sectionNumber, _header)

                _linesOnPage = _linesOnPage + 1
                ' A break is inserted only while rows remain. Resetting _linesOnPage makes the
                ' next pass write the headings again.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _rowIndex < _model.MC Then
                    _linesOnPage = 0 : ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next _rowIndex

            ReportPrinter.WriteSectionBreaks(_header)
        End Sub

		''' <summary>
		''' Describes the prediction-limits table for every observation through MatrixPrinter, with
		''' one labelled row per case.
		''' </summary>
		Private Sub BuildObservationsTable()
            Dim F As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164833))


            ' The note has already been appended even when the table is skipped because there are
            ' too many observations.
            If _model.Nobs > ReportSettings.MaxRows Then Exit Sub
            ReportPrinter.AddSectionEntry(155, 115, _sectionCount, _sectionLists)

            ReportSettings.PageLayout.OutputWidth = 4 + _model.Nobs
            MatrixPrinter.ResetPrintType(_materialPrint)


            _materialPrint.Page = _header.Ptt
            _materialPrint.SectionTitle = " PREDICTION LIMITS"
            _materialPrint.Dbl = _sectionNumber
            ' _rowIndex here only counts the format slots 1 to 6.
            For _rowIndex = 1 To 6
                _materialPrint.ColFormat(_rowIndex) = _model.Fmt(1)
            Next _rowIndex
            _materialPrint.NumHeaders = 2
            _materialPrint.BoldHeaders = -1
            _materialPrint.UnderlineHeaders = -1
            _materialPrint.MatFormat = 1
            _materialPrint.NumRows = _model.Nobs
            ' One fewer column is counted when the model's NoInt value is 1.
            _materialPrint.NumColumns = _model.NAX1 - _model.Mdl.NoInt
            _materialPrint.MaxRows = ReportSettings.PageLayout.PageLimit
            ProgressReporter.DoEvents()

            _materialPrint.MaxColumns = 5

            ReportPrinter.SetRulerSixTabStops(F, 7.0#, _
            0.5#, 1.75#, 3.0#, 4.25#, _
            5.5#, 6.75#, 7.0#, 0, 1, 1, _
            1, 1, 1, 1)
            'Define F

            _materialPrint.LabelRuler = F
            _materialPrint.DataRuler = F
            _materialPrint.CornerText2 = "Case#"

            ' Row labels are the absolute RowUsed numbers, and index 0 stays unused.
            ReDim _exportNames(_model.Nobs)
            For _rowIndex = 1 To _model.Nobs
                _exportNames(_rowIndex) = VB.Format(Math.Abs(_model.A.RowUsed(_rowIndex)), "")
            Next _rowIndex

            ReDim _columnLabels(_model.NAX1)
            ReDim _indexLabels(_model.NAX1)

            ' _model.i maps each output column to its variable, and _rowIndex holds that mapped
            ' index.
            For _rowIndex2 = 1 To _model.NAX
                _rowIndex = _model.i(_rowIndex2)
                _columnLabels(_rowIndex2) = _model.Mdl.XLab1(_rowIndex)
                _indexLabels(_rowIndex2) = _model.Mdl.XLab2(_rowIndex)
            Next _rowIndex2

            ' The extra slot NAX1 labels the standard-error column.
            _columnLabels(_model.NAX1) = "Std.Err.Pred."

            ' The index labels and column labels fill the same argument positions that
            ' BuildCorrelationTable uses for XLab2 and XLab1.
            MatrixPrinter.PrintMatrix(0, _materialPrint, _valueGrid, _exportNames, _indexLabels, _columnLabels, _header)

            ReportPrinter.WriteSectionBreaks(_header)
        End Sub

		''' <summary>
		''' Prints the MC × MC correlation grid from _model.Mat.Corr in pages limited by PageLimit.
		''' </summary>
		Private Sub BuildCorrelationTable()

            Dim F As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(625506))

            ReportSettings.PageLayout.OutputWidth = 4 + _model.MC
            MatrixPrinter.ResetPrintType(_materialPrint)
            _materialPrint.Page = _header.Ptt
            _materialPrint.SectionTitle = "  MATRIX CORRELATION TABLE (PEARSON)"
            _materialPrint.SkipBlankLineAfterTitle = 1
            _materialPrint.Dbl = _sectionNumber
            _materialPrint.MaxColumns = 4
            ' The loop bound reads MaxColumns, so MaxColumns must be set first, and only those
            ' four formats are filled.
            For _rowIndex = 1 To _materialPrint.MaxColumns
                _materialPrint.ColFormat(_rowIndex) = _model.Fmt(2)
            Next _rowIndex
            _materialPrint.NumHeaders = 2
            _materialPrint.BoldHeaders = -1
            _materialPrint.UnderlineHeaders = -1
            _materialPrint.MatFormat = 0
            _materialPrint.NumRows = _model.MC
            _materialPrint.NumColumns = _model.MC
            _materialPrint.MaxRows = ReportSettings.PageLayout.PageLimit

            ReportPrinter.SetRulerSixTabStops(F, 7.0#, _
            0.5#, 3.0#, 4.25#, 5.5#, _
            6.75#, 7.0#, 7.5#, 0, 1, 1, _
            1, 1, 1, 1)

            _materialPrint.LabelRuler = F
            _materialPrint.DataRuler = F

            ' XLab supplies the row names, and XLab2 and XLab1 supply the header rows for the
            ' grid.
            MatrixPrinter.PrintMatrix(0, _materialPrint, _model.Mat.Corr, _model.Mdl.XLab, _model.Mdl.XLab2, _model.Mdl.XLab1, _header)

            ReportPrinter.WriteSectionBreaks(_header)
		End Sub

	End Class

End Namespace
