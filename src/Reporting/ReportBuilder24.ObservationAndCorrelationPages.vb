Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder24

        '                        OUTPUT PRODUCTION SECTION

        Private Sub BuildPageRows()

            'This subroutine prints the parameter means.

            'Declarations
            Dim Ruler As ReportTypes.RulerType
            Dim FmtV() As Integer
            Dim ColV() As Double
            Dim LineCount As Integer

            'Record title
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(576077))
            End With

            'Calculate the number of lines that page one of this will take.
            LineCount = RegressionSolver.GetCount(_modelResults.MC, 1, _modelResults.Mdl.XLab, _modelResults.SkipChars)
            ' The output width is seven plus whatever RegressionSolver.GetCount returns for the MC
            ' parameters. A count of 10, for example, gives a width of 17.
            ReportSettings.PageLayout.OutputWidth = 7 + LineCount

            'Set report parameters
            ReportPrinter.AddSectionEntry(144, 6, _sectionIndex, _sectionLists)
            ' Resetting the line count to 0 makes the first pass of the row loop write the title
            ' block and the column headings.
            _linesOnPage = 0
            _header.FirstSectionTitle = 1

            'Set up the ruler
            ReDim FmtV(8)
            ' FmtV holds column widths and ColV the matching spacing factors, paired by position.
            ' Both have nine slots, and slot 0 is a zero tab. BuildRulerFromSpacing turns the two
            ' arrays into Ruler.
            FmtV(0) = 0
            FmtV(1) = _modelResults.FmtV(0)
            FmtV(2) = _modelResults.FmtV(0)
            FmtV(3) = _modelResults.FmtV(5)
            FmtV(4) = _modelResults.FmtV(9)
            FmtV(5) = _modelResults.FmtV(0)
            FmtV(6) = _modelResults.FmtV(0)
            FmtV(7) = _modelResults.FmtV(0)
            FmtV(8) = _modelResults.FmtV(0)
            ReDim ColV(8)
            ColV(0) = 0
            ColV(1) = 0.5
            ColV(2) = 1.8
            ColV(3) = 0.9
            ColV(4) = 0.9
            ColV(5) = 0.9
            ColV(6) = 0.9
            ColV(7) = 0.9
            ColV(8) = 0.7
            ReportPrinter.BuildRulerFromSpacing(Ruler, DecimalPlaces, ColV, FmtV)

            ' _rowIndex is a class field rather than a local, so it is reused as the loop variable
            ' here and in the other builders.
            For _rowIndex = 1 To _modelResults.MC
                'Set up row
                ReDim _rowValues(6)

                ' The headings are written whenever the line count is 0. That happens on the first
                ' row and again after each page break.
                If _linesOnPage = 0 Then
                    'Set up the Title
                    _header.TitleRuler = _rulers(2)
                    ReportPrinter.WriteTitleBlock(_header)
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _header)
                    ReportPrinter.ApplyTabStops(Ruler, _header)
                    ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If

                'First column is the text label ..
                'Put the remaining means in the other columns ..
                _rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
                _rowValues(2) = _modelResults.N
                _rowValues(3) = ValueFormatter.FormatValue(_modelResults.Mat.Mean(_rowIndex), _modelResults.Fmt(5))
                ' IR and IC map the diagonal position of this parameter to the row and column of
                ' AX that hold its entry.
                RowIndex = _modelResults.IR(_rowIndex, _rowIndex)
                ColumnIndex = _modelResults.IC(_rowIndex, _rowIndex)
                ' The standard deviation is sqrt(AX / (N - 1)). For example, AX = 36 with N = 10
                ' gives 2. It is computed only when AX is positive and N is above 1, so N - 1 is
                ' never zero. Otherwise the cell gets the -1.7E+308 marker.
                If _modelResults.Mat.AX(RowIndex, ColumnIndex) > 0 And _modelResults.N > 1 Then
                    _rowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_modelResults.Mat.AX(RowIndex, ColumnIndex) / (_modelResults.N - 1))), _modelResults.Fmt(9))
                Else
                    _rowValues(4) = -1.7E+308
                End If
                _rowValues(5) = _modelResults.Mat.MinHold(_rowIndex)
                _rowValues(6) = _modelResults.Mat.MaxHold(_rowIndex)
                ReportPrinter.WriteCellRow(6, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

                _linesOnPage = _linesOnPage + 1

                'Do we need a page eject?
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _rowIndex < _modelResults.MC Then
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next _rowIndex
            ReportPrinter.WriteSectionBreaks(_header)

        End Sub

        Private Sub BuildObservationPage()

            'This subroutine prints a matrix with one row per observation.
            'Declarations
            Dim Ruler As ReportTypes.RulerType

            'Record title
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164833))
            End With

            'Now print
            If _modelResults.Nobs > ReportSettings.MaxRows Then
                ' When there are more observations than MaxRows, the method returns right after
                ' the note is added. No section entry, width or matrix is written in that case.
                Exit Sub
            End If

            ReportPrinter.AddSectionEntry(155, 115, _sectionIndex, _sectionLists)
            ' The output width is four plus one per observation.
            ReportSettings.PageLayout.OutputWidth = 4 + _modelResults.Nobs
            MatrixPrinter.ResetPrintType(PrintFormat)

            PrintFormat.Page = _header.Ptt
            PrintFormat.SectionTitle = StringTable.GetString(1164864)
            PrintFormat.Dbl = DecimalPlaces
            ' Column formats 1 to 6 all use Fmt(1). The label loop further down overwrites
            ' _rowIndex again.
            For _rowIndex = 1 To 6
                PrintFormat.ColFormat(_rowIndex) = _modelResults.Fmt(1)
            Next _rowIndex
            PrintFormat.NumHeaders = 2
            PrintFormat.BoldHeaders = True
            PrintFormat.UnderlineHeaders = True
            PrintFormat.MatFormat = 1
            PrintFormat.NumRows = _modelResults.Nobs
            ' There is one column per fitted term, so the count drops by one when NoInt is 1. For
            ' example, NAX1 = 5 with NoInt = 1 gives 4 columns.
            PrintFormat.NumColumns = _modelResults.NAX1 - _modelResults.Mdl.NoInt
            PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
            ProgressReporter.DoEvents()

            PrintFormat.MaxColumns = 5

            'Ruler
            ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
            PrintFormat.LabelRuler = Ruler
            PrintFormat.DataRuler = Ruler
            PrintFormat.CornerText2 = StringTable.GetString(553675)
            'Set Up Print Lab Vectors
            ReDim RowLabels(_modelResults.Nobs)
            For _rowIndex = 1 To _modelResults.Nobs
                ' Each observation label is the absolute value of its RowUsed entry, formatted as
                ' text.
                RowLabels(_rowIndex) = Format(Math.Abs(_modelResults.A.RowUsed(_rowIndex)), "")
            Next _rowIndex
            ReDim RowSubLabels(_modelResults.NAX1)
            ReDim ColumnLabels(_modelResults.NAX1)
            ' i() maps each loop position to a predictor index, and that predictor's XLab1 and
            ' XLab2 supply the labels. Slot NAX1 of RowSubLabels gets its own string after the
            ' loop, while slot NAX1 of ColumnLabels is left empty.
            For LoopIndex = 1 To _modelResults.NAX
                _rowIndex = _modelResults.i(LoopIndex)
                RowSubLabels(LoopIndex) = _modelResults.Mdl.XLab1(_rowIndex)
                ColumnLabels(LoopIndex) = _modelResults.Mdl.XLab2(_rowIndex)
            Next LoopIndex
            RowSubLabels(_modelResults.NAX1) = StringTable.GetString(387269)

            ' The matrix printed is _coefficientMatrix, a field of this class rather than a member
            ' of _modelResults. It must be filled before this method runs.
            MatrixPrinter.PrintMatrix(0, PrintFormat, _coefficientMatrix, RowLabels, ColumnLabels, RowSubLabels, _header)
            ReportPrinter.WriteBlankLine(_header)

        End Sub

        Private Sub BuildCorrelationPage()

            'This subroutine prints the correlation matrix of the
            '   estimates.
            'Declarations
            Dim Ruler As ReportTypes.RulerType

            'Record title
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(625506))
            End With

            ReportPrinter.AddSectionEntry(156, 2 * 6, _sectionIndex, _sectionLists)
            ' The output width is four plus one per parameter, MC.
            ReportSettings.PageLayout.OutputWidth = 4 + _modelResults.MC

            MatrixPrinter.ResetPrintType(PrintFormat)
            PrintFormat.Page = _header.Ptt
            PrintFormat.SectionTitle = StringTable.GetString(607769)
            PrintFormat.SkipBlankLineAfterTitle = 1
            PrintFormat.Dbl = DecimalPlaces
            ' Only the first four column formats are set, each to Fmt(2), because MaxColumns
            ' limits the columns per block to four.
            PrintFormat.MaxColumns = 4
            For _rowIndex = 1 To PrintFormat.MaxColumns
                PrintFormat.ColFormat(_rowIndex) = _modelResults.Fmt(2)
            Next _rowIndex
            PrintFormat.NumHeaders = 2
            PrintFormat.BoldHeaders = True
            PrintFormat.UnderlineHeaders = True
            PrintFormat.MatFormat = 0
            ' The correlation matrix is square, MC by MC. It uses MatFormat 0, where the
            ' observation page uses 1.
            PrintFormat.NumRows = _modelResults.MC
            PrintFormat.NumColumns = _modelResults.MC
            PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit

            'Set up the ruler
            ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 3, 4.25, 5.5, 6.75, 7, 7.5, 0, 1, 1, 1, 1, 1, 1)
            PrintFormat.LabelRuler = Ruler
            PrintFormat.DataRuler = Ruler
            'Print the correlation matrix
            MatrixPrinter.PrintMatrix(0, PrintFormat, _modelResults.Mat.Corr, _modelResults.Mdl.XLab, _modelResults.Mdl.XLab2, _modelResults.Mdl.XLab1, _header)
            ReportPrinter.WriteSectionBreaks(_header)

        End Sub

    End Class

End Namespace
