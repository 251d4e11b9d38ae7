' Three routines each add a note to the notes box, register a section entry, set the page output
' width and write one section into the shared `_document`, then close it with section breaks.
' `BuildFirstPage` writes a per-variable table row by row and handles its own page breaks. The
' other two fill the shared `PrintFormat` and pass a matrix and label arrays to
' `MatrixPrinter.PrintMatrix`. All three reuse the class-level `_rowIndex` counter, so none may
' run while another is looping. `BuildObservationsPage` returns after its note, writing nothing,
' when the observation count exceeds `ReportSettings.MaxRows`.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    Private Sub BuildFirstPage()

        Dim ruler As ReportTypes.RulerType
        Dim labelWidth As Integer
        Dim currentMat() As Double

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(576077))


        labelWidth = RegressionSolver.GetCount(Results.MC, 1, Results.Mdl.XLab, Results.SkipChars)

        ' Width is the label width plus a fixed 7, so a label width of 12 gives 19.
        ReportSettings.PageLayout.OutputWidth = 7 + labelWidth

        ReportPrinter.AddSectionEntry(144, 6, _sectionCount, _sections)
        LinesOnPage = 0

        _document.FirstSectionTitle = 1
        Dim rulers(8) As Integer
        ' Slot 3 takes the width for format 5 and slot 4 the width for format 9, the same format
        ' indexes used below for the mean and deviation cells.
        rulers(0) = 0 : rulers(1) = Results.FmtV(0) : rulers(2) = Results.FmtV(0) : rulers(3) = Results.FmtV(5) : rulers(4) = Results.FmtV(9) : rulers(5) = Results.FmtV(0) : rulers(6) = Results.FmtV(0) : rulers(7) = Results.FmtV(0) : rulers(8) = Results.FmtV(0)
        Dim x(8) As Double
        x(0) = 0.0R : x(1) = 0.5R : x(2) = 1.8R : x(3) = 0.9R : x(4) = 0.9R
        x(5) = 0.9R : x(6) = 0.9R : x(7) = 0.9R : x(8) = 0.7R
        ' The spacing in `x` and the widths in `rulers` together build the local ruler used for
        ' the column headings and every data row.
        ReportPrinter.BuildRulerFromSpacing(ruler, BlankSpan, x, rulers)
        For _rowIndex = 1 To Results.MC
            ' The array is recreated for each row; only indexes 1 to 6 are filled and printed.
            ReDim _rowValues(6) 'Dim print objects
            ' Headings are written before the first row and again after each reset of
            ' `LinesOnPage` below.
            If LinesOnPage = 0 Then
                ' Write Headings
                _document.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _document)
                ReportPrinter.ApplyTabStops(ruler, _document)
                ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _document)


                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, _
                                     StringTable.GetString(811639), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)

            End If

            _rowValues(1) = Results.Mdl.XLab(_rowIndex)
            _rowValues(2) = Results.N


            currentMat = Results.Mat.Mean
            _rowValues(3) = ValueFormatter.FormatValue(currentMat(_rowIndex), Results.Fmt(5))

            ' These map the diagonal position of the current variable into the storage indexes of
            ' `AX`.
            MappedIndex = Results.IR(_rowIndex, _rowIndex)
            ColumnIndex = Results.IC(_rowIndex, _rowIndex)

            ' The value is the square root of the diagonal entry over N-1, so an entry of 36 with
            ' N = 10 gives 2. The N > 1 test keeps the division away from zero, and a non-positive
            ' entry stores -1.7E+308 instead.
            If Results.Mat.AX(MappedIndex, ColumnIndex) > 0 And Results.N > 1 Then

                _rowValues(4) = ValueFormatter.FormatValue(System.Math.Sqrt(System.Math.Abs(Results.Mat.AX(MappedIndex, ColumnIndex) / (Results.N - 1))), Results.Fmt(9))
            Else
                _rowValues(4) = -1.7E+308
            End If


            _rowValues(5) = Results.Mat.MinHold(_rowIndex)
            _rowValues(6) = Results.Mat.MaxHold(_rowIndex)

            ReportPrinter.WriteCellRow(6, Results.SkipChars, _rowValues, BlankSpan, _document)

            LinesOnPage = LinesOnPage + 1
            ' A break is inserted only while rows remain, so the last row never leaves a page
            ' holding only headings.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _rowIndex < Results.MC Then
                LinesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_document)
            End If
        Next
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub

    Private Sub BuildObservationsPage()

        Dim ruler As ReportTypes.RulerType

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1164833))


        ' This exits after the note is added, so no section entry or section breaks are written.
        If Results.Nobs > ReportSettings.MaxRows Then Exit Sub
        ReportPrinter.AddSectionEntry(155, 115, _sectionCount, _sections)
        ReportSettings.PageLayout.OutputWidth = 4 + Results.Nobs
        ' The reset clears settings left by the other matrix page, since `PrintFormat` is shared.
        MatrixPrinter.ResetPrintType(PrintFormat)
        PrintFormat.Page = _document.Ptt
        PrintFormat.SectionTitle = StringTable.GetString(1164864)
        PrintFormat.Dbl = BlankSpan
        ' Formats are set for columns 1 to 6 although `MaxColumns` is 5.
        For _rowIndex = 1 To 6 : PrintFormat.ColFormat(_rowIndex) = Results.Fmt(1) : Next
        PrintFormat.NumHeaders = 2
        PrintFormat.BoldHeaders = True
        PrintFormat.UnderlineHeaders = True
        PrintFormat.MatFormat = 1
        PrintFormat.NumRows = Results.Nobs
        PrintFormat.NumColumns = Results.NAX1 - Results.Mdl.NoInt
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        ProgressReporter.DoEvents()
        PrintFormat.MaxColumns = 5
        ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5R, 1.75R, 3.0R, 4.25R, 5.5R, _
                            6.75R, 7.0R, 0, 1, 1, 1, 1, 1, 1)
        PrintFormat.LabelRuler = ruler
        PrintFormat.DataRuler = ruler
        PrintFormat.CornerText2 = StringTable.GetString(553675)

        ' Index 0 is left unused; each label is the absolute value of the used row number.
        ReDim LabelNames(Results.Nobs)
        For _rowIndex = 1 To Results.Nobs
            LabelNames(_rowIndex) = Format(System.Math.Abs(Results.A.RowUsed(_rowIndex)), "")
        Next

        ReDim SecondaryLabels(Results.NAX1)
        ReDim RowLabels(Results.NAX1)

        ' `Results.i` maps each output position to its variable index for both label arrays.
        For RowIndex = 1 To Results.NAX
            _rowIndex = Results.i(RowIndex)
            SecondaryLabels(RowIndex) = Results.Mdl.XLab1(_rowIndex)
            RowLabels(RowIndex) = Results.Mdl.XLab2(_rowIndex)
        Next


        ' The final slot, `NAX1`, gets a fixed string from the table rather than a variable label.
        SecondaryLabels(Results.NAX1) = StringTable.GetString(387269)

        MatrixPrinter.PrintMatrix(0, PrintFormat, _coefficientMatrix, LabelNames, RowLabels, SecondaryLabels, _document)
        ReportPrinter.WriteSectionBreaks(_document)

    End Sub
    Private Sub BuildCorrelationPage()

        Dim ruler As ReportTypes.RulerType


        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(625506))

        ReportPrinter.AddSectionEntry(156, 12, _sectionCount, _sections)
        ReportSettings.PageLayout.OutputWidth = 4 + Results.MC

        MatrixPrinter.ResetPrintType(PrintFormat)
        PrintFormat.Page = _document.Ptt
        PrintFormat.SectionTitle = StringTable.GetString(607769)
        PrintFormat.SkipBlankLineAfterTitle = 1
        PrintFormat.Dbl = BlankSpan
        PrintFormat.MaxColumns = 4
        ' Only columns 1 to `MaxColumns` (4) get format 2.
        For _rowIndex = 1 To PrintFormat.MaxColumns : PrintFormat.ColFormat(_rowIndex) = Results.Fmt(2) : Next
        PrintFormat.NumHeaders = 2
        PrintFormat.BoldHeaders = True
        PrintFormat.UnderlineHeaders = True
        PrintFormat.MatFormat = 0
        ' The correlation matrix is square, `MC` by `MC`, with the same labels used as in the
        ' first page.
        PrintFormat.NumRows = Results.MC
        PrintFormat.NumColumns = Results.MC
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5R, 3.0R, 4.25R, 5.5R, 6.75R, _
                            7.0R, 7.5R, 0, 1, 1, 1, 1, 1, 1)
        PrintFormat.LabelRuler = ruler
        PrintFormat.DataRuler = ruler
        MatrixPrinter.PrintMatrix(0, PrintFormat, Results.Mat.Corr, Results.Mdl.XLab, Results.Mdl.XLab2, Results.Mdl.XLab1, _document)
        ReportPrinter.WriteSectionBreaks(_document)


    End Sub
End Class
End Namespace
