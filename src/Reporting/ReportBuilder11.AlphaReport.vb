' Prints two report sections from one regression result: a table of confidence limits for the
' intercept and each predictor at several alpha levels, with extra limits for rows whose Y is
' missing, and a collinearity table with one row per predictor. Both sections page by hand through
' the shared field _lineCount. When it is 0, a title block and headers are written before the next
' row, so resetting it is how a new page is started. Predictors are printed in display order, and
' _regressionResult.i maps each display index to its model column. The confidence section then
' writes a method summary, resets the footnotes for AppendSectionNotes, and adds a picture section
' when pictures exist.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

    Private Sub PrintAlphaReport()
        Dim Title$ = StringTable.GetString(1165711)
        Dim Lab1$
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1165778))
        ' _rowStep is at least 6 and serves as the number of lines a row is expected to take when
        ' checking whether the next row still fits on the page.
        _rowStep = MathHelper.Max(6, _regressionResult.BT.NAlphas)
        ' The width grows with the columns shown: with _rowStep 2, an intercept and one missing Y,
        ' 4 + 2 * (3 + 1 + 1) = 14 is passed to Max.
        ReportSettings.PageLayout.OutputWidth = MathHelper.Max(22, 4 + _rowStep * (3 + (1 - _regressionResult.Mdl.NoInt) + _regressionResult.NumRows.YMissing))
        Dim TW1% = 213, TW2% = 213
        Call ReportPrinter.AddSectionEntry(TW1, TW2, _sectionIndex, _sections)
        _header.FirstSectionTitle = 1
        _lineCount = 0
        ' Labs runs from index 0 to NAlphas, and index 0 is never filled by this loop.
        Dim Labs#(_regressionResult.BT.NAlphas)
        For _columnIndex2 = 1 To _regressionResult.BT.NAlphas
            ' An alpha strictly between 0 and 1 becomes a confidence percentage, so alpha 0.05
            ' gives (1 - 0.05) * 100 = 95. Any other alpha gets a very large negative value
            ' instead.
            If _regressionResult.BT.Alpha(_columnIndex2) > 0 And _regressionResult.BT.Alpha(_columnIndex2) < 1 Then
                Labs(_columnIndex2) = (1 - _regressionResult.BT.Alpha(_columnIndex2)) * 100
            Else
                Labs(_columnIndex2) = -1.7E+308
            End If
        Next _columnIndex2
        ' Index 0 is the intercept row, and indexes 1 to NAX are the predictors.
        For _rowIndex2 = 0 To _regressionResult.NAX
            If _lineCount = 0 Then
                Call BuildTitlePage(Title)
                ' This check only runs when a title page is being started. When Trouble is set,
                ' two messages are written and the sub returns, so the missing-Y rows, the
                ' summary, the notes and the pictures are all skipped.
                If _regressionResult.BT.Trouble <> 0 Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _header)
                    Call ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _header)
                    Call ReportPrinter.WriteBlankLine(_header)
                    Exit Sub
                End If
            End If
            If _rowIndex2 = 0 Then
                If _regressionResult.BT.NoInt = 0 Then
                    Lab1 = StringTable.GetString(387269)
                    Call RegressionMethods.WriteDetailRows(Lab1, _regressionResult.Fmt(1), _regressionResult.Fmt(8), _regressionResult.Fmt(7), _regressionResult.BT.MRB.B(0), _regressionResult.BT.NAlphas, Labs, _zeroIndex, _header)
                    _lineCount = _lineCount + 1
                    ' If the rows already on the page plus _rowStep would pass PageLimit, the
                    ' counter is reset so that the next row opens a fresh title page.
                    If ReportSettings.PageLayout.CurrentPage + _rowStep > ReportSettings.PageLayout.PageLimit Then _lineCount = 0
                Else
                    ' The title page is already written, so the first predictor continues on it.
                    _lineCount = 1
                End If
            Else
                ' _rowIndex is the model column, used for both the label and the coefficient.
                _rowIndex = _regressionResult.i(_rowIndex2)
                StatusText = StringTable.GetString(1165811) & _regressionResult.Mdl.XLab(_rowIndex) & StringTable.GetString(36888)
                Call RegressionMethods.WriteDetailRows(StatusText, _regressionResult.Fmt(1), _regressionResult.Fmt(8), _regressionResult.Fmt(7), _regressionResult.BT.MRB.B(_rowIndex), _regressionResult.BT.NAlphas, Labs, _zeroIndex, _header)
                _lineCount = _lineCount + 1
                If ReportSettings.PageLayout.CurrentPage + _rowStep > ReportSettings.PageLayout.PageLimit Then _lineCount = 0
            End If
        Next _rowIndex2
        Call ReportPrinter.WriteBlankLine(_header)
        ' Each row with a missing Y gets two blocks under a separate title: first the YCL limits,
        ' then the YPL limits. Resetting the counter here forces that title to be written before
        ' the first row.
        If _regressionResult.NumRows.YMissing > 0 Then
            _lineCount = 0
            Title = StringTable.GetString(1165816)
            For _columnIndex2 = 1 To _regressionResult.NumRows.YMissing
                If _lineCount = 0 Then Call BuildTitlePage(Title)
                StatusText = StringTable.GetString(928655) & _regressionResult.Mdl.VLab(_regressionResult.YPos) & StringTable.GetString(1165891) & CStr(_regressionResult.A.RowNY(_columnIndex2))
                Call RegressionMethods.WriteDetailRows(StatusText, _regressionResult.Fmt(14), _regressionResult.Fmt(8), _regressionResult.Fmt(7), _regressionResult.BT.MRB.YCL(_columnIndex2), _regressionResult.BT.NAlphas, Labs, _zeroIndex, _header)
                _lineCount = _lineCount + 1
                If ReportSettings.PageLayout.CurrentPage + _rowStep > ReportSettings.PageLayout.PageLimit Then _lineCount = 0
            Next _columnIndex2
            ' The counter is not reset here, so the YPL block continues on the same page as the
            ' YCL block.
            For _columnIndex2 = 1 To _regressionResult.NumRows.YMissing
                If _lineCount = 0 Then Call BuildTitlePage(Title)
                StatusText = StringTable.GetString(955900) & _regressionResult.Mdl.VLab(_regressionResult.YPos) & StringTable.GetString(1165891) & CStr(_regressionResult.A.RowNY(_columnIndex2))
                Call RegressionMethods.WriteDetailRows(StatusText, _regressionResult.Fmt(14), _regressionResult.Fmt(8), _regressionResult.Fmt(7), _regressionResult.BT.MRB.YPL(_columnIndex2), _regressionResult.BT.NAlphas, Labs, _zeroIndex, _header)
                _lineCount = _lineCount + 1
                If ReportSettings.PageLayout.CurrentPage + _rowStep > ReportSettings.PageLayout.PageLimit Then _lineCount = 0
            Next _columnIndex2
            Call ReportPrinter.WriteBlankLine(_header)
        End If
        If _regressionResult.BT.Method = 0 Then
            StatusText = StringTable.GetString(842862)
        Else
            StatusText = StringTable.GetString(57007)
        End If
        If _regressionResult.BT.CL_Type = 0 Then
            _clTypeText = StringTable.GetString(147311)
        Else
            _clTypeText = StringTable.GetString(928832)
        End If
        ' These pieces combine into one sentence that names the method, the interval type and Nb.
        StatusText = StringTable.GetString(928853) & StatusText & StringTable.GetString(928890) & _clTypeText & StringTable.GetString(928943) & CStr(_regressionResult.BT.Nb) & StringTable.GetString(198807)
        Call ReportPrinter.WriteCells(StatusText, 0, _header)
        ' The shared text fields are cleared so that later sections do not pick up this summary.
        StatusText = ""
        _clTypeText = ""
        Call ReportPrinter.WriteBlankLine(_header)
        ' This creates five fresh, empty footnote slots. AppendSectionNotes fills them, and the
        ' picture section then receives them.
        ReDim _footnotes(4)
        AppendSectionNotes()
        If _pictureCount > 0 Then
            _header.PictureSizeFlag = _regressionResult.PictureSizeFlag
            _header.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_pictureCount, StringTable.GetString(651719), 212, 212, 3, _
                _footnotes, _sectionIndex, _labels2, _
                _rulers, _sections, _header)
        End If
    End Sub

    Private Sub WriteCollinearityTable()
        Dim Widths%()
        Dim Spacing#()
        Dim Ruler As ReportTypes.RulerType = Nothing
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(865318))
        ' In the calls below, _rulers(2) sets the title ruler and _rulers(1) sets the tab stops
        ' for the section title.
        Call ReportPrinter.AddSectionEntry(148, 52, _sectionIndex, _sections)
        ReportSettings.PageLayout.OutputWidth = 7 + Offset
        _lineCount = 0
        _header.FirstSectionTitle = 1
        ' Widths and Spacing pair up position by position when the column ruler is built, and
        ' their index 0 is a placeholder entry.
        Widths = New Integer() {0, _regressionResult.FmtV(0), _regressionResult.FmtV(8), _regressionResult.FmtV(2), _regressionResult.FmtV(2), _regressionResult.FmtV(13), _regressionResult.FmtV(0), _regressionResult.FmtV(0), _regressionResult.FmtV(0)}
        Spacing = New Double() {0, 0.5, 2, 1, 1, 1.1, 1, 0.5, 0.5}
        Call ReportPrinter.BuildRulerFromSpacing(Ruler, _zeroIndex, Spacing, Widths)
        ' The loop starts at 1 because the intercept has no collinearity row.
        For _rowIndex2 = 1 To _regressionResult.NAX
            _rowIndex = _regressionResult.i(_rowIndex2)
            If _lineCount = 0 Then
                _header.TitleRuler = _rulers(2)
                Call ReportPrinter.WriteTitleBlock(_header)
                Call ReportPrinter.ApplyTabStops(_rulers(1), _header)
                Call ReportPrinter.ApplyFormatting(_header, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(865318), 0, _header)
                Call ReportPrinter.ApplyTabStops(Ruler, _header)
                Call ReportPrinter.WriteRow("", 0, StringTable.GetString(463147), 0, StringTable.GetString(650404), 0, "", 0, StringTable.GetString(863924), 0, _header)
                Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(851827), 0, StringTable.GetString(1165916), 0, "", 0, StringTable.GetString(1027440), 0, _header)
                Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(817933), 0, StringTable.GetString(1165686), 0, StringTable.GetString(851871), 0, StringTable.GetString(1165929), 0, _header)
                Call ReportPrinter.ApplyFormatting(_header, 0, 0)
            End If
            _lineCount = _lineCount + 1
            ' ReDim clears the previous row's values, so columns 3 and 4 stay blank whenever the
            ' VIF is not positive.
            ReDim _rowValues(6)
            _rowValues(1) = _regressionResult.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_regressionResult.Mat.vif(_rowIndex), _regressionResult.Fmt(8))
            If _regressionResult.Mat.vif(_rowIndex) > 0 Then
                ' The positive-VIF guard prevents division by zero. A VIF of 4 gives 1 - 1/4 =
                ' 0.75 here, and the next line gives the complement, 0.25.
                _rowValues(3) = ValueFormatter.FormatValue(1 - 1 / _regressionResult.Mat.vif(_rowIndex), _regressionResult.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(1 - (1 - 1 / _regressionResult.Mat.vif(_rowIndex)), _regressionResult.Fmt(2))
            End If
            _rowValues(5) = ValueFormatter.FormatValue(_regressionResult.Mat.InvDiag(_rowIndex), _regressionResult.Fmt(13))
            Call ReportPrinter.WriteCellRow(5, _regressionResult.SkipChars, _rowValues, _zeroIndex, _header)
            ' The counter resets when the page is full or after the last predictor, so headers
            ' repeat on the next page and a page break is inserted if one is needed.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _regressionResult.NAX Then
                _lineCount = 0
                Call ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next _rowIndex2
        Call ReportPrinter.WriteBlankLine(_header)
    End Sub
End Class
End Namespace
