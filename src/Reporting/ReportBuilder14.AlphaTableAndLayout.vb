' Writes two report sections for the regression results in _model: a table of coefficient limits
' across several alpha levels, and a per-predictor table of variance values. Both sections page
' the same way. _linesOnPage at zero means the next row must first write a page heading, and after
' each row the page counters in ReportSettings.PageLayout decide whether to reset it. Each routine
' first logs a notes line to the panel, registers its section with AddSectionEntry and sets the
' output width before writing rows into _document. PrintAlphaTable also appends footnote blocks
' and an optional picture section at its end.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14
#Region "Members"
#End Region

#Region "Alpha Table"
    ''' <summary>
    ''' Prints one row per coefficient, with the intercept first when present, then rows for
    ''' observations with missing Y, then a method summary line; every row carries one value per
    ''' alpha level through the shared PVal array.
    ''' </summary>
    Private Sub PrintAlphaTable()
        Dim T As String
        Dim PVal() As Double

        T = StringTable.GetString(1165711)
        With _panel : NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1165778))
        End With
        ' At least six columns are reserved even with fewer alpha levels, so 3 alphas still gives
        ' RowsPerPage 6.
        RowsPerPage = MathHelper.Max(6, _model.BT.NAlphas)
        ' With NoInt 0 and YMissing 2 this is 4 + RowsPerPage * 6 before Max is applied.
        ReportSettings.PageLayout.OutputWidth = MathHelper.Max(22, 4 + RowsPerPage * (3 + (1 - _model.Mdl.NoInt) + _model.NumRows.YMissing))
        ReportPrinter.AddSectionEntry(213, 213, _sectionIndex, _sectionLists)
        _document.FirstSectionTitle = 1
        _linesOnPage = 0
        ' PVal is filled from index 1 to NAlphas; slot 0 is left unused.
        ReDim PVal(_model.BT.NAlphas)
        For CurrentAlpha = 1 To _model.BT.NAlphas
            ' Only alphas strictly between 0 and 1 become confidence percentages, so 0.05 gives
            ' 95; any other value is replaced by a very large negative number.
            If _model.BT.Alpha(CurrentAlpha) > 0 And _model.BT.Alpha(CurrentAlpha) < 1.0# Then
                PVal(CurrentAlpha) = (1.0# - _model.BT.Alpha(CurrentAlpha)) * 100.0#
            Else
                PVal(CurrentAlpha) = -1.7E+308
            End If
        Next

        For _rowIndex2 = 0 To _model.NAX
            ' _linesOnPage is zero on the first pass, so the Trouble check runs before any data
            ' row is written and again on every new page.
            If _linesOnPage = 0 Then
                BuildTitlePage(T)
                If _model.BT.Trouble Then
                    ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _document)
                    ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _document)
                    ReportPrinter.WriteBlankLine(_document)
                    ' Exit Sub skips everything below, including the missing-Y rows, the summary
                    ' line, the footnotes and the pictures.
                    Exit Sub
                End If
            End If
            If _rowIndex2 = 0 Then
                If _model.BT.NoInt = 0 Then
                    Call RegressionMethods.WriteDetailRows(StringTable.GetString(387269), _model.Fmt(1), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.B(0), _model.BT.NAlphas, PVal, DoubleSpaced, _document)
                    _linesOnPage = _linesOnPage + 1
                    ' Looks ahead: if another RowsPerPage lines would pass the page limit, the
                    ' next row starts a fresh title page.
                    If ReportSettings.PageLayout.CurrentPage + RowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
                Else
                    ' The title page is already written, so the first predictor continues on it.
                    _linesOnPage = 1
                End If
            Else
                ' _model.i maps the display position to the predictor index used for the label and
                ' the coefficient.
                _rowIndex = _model.i(_rowIndex2)
                LineText = StringTable.GetString(1165811) + _model.Mdl.XLab(_rowIndex) + StringTable.GetString(36888)
                Call RegressionMethods.WriteDetailRows(LineText, _model.Fmt(1), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.B(_rowIndex), _model.BT.NAlphas, PVal, DoubleSpaced, _document)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + RowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            End If
        Next
        ReportPrinter.WriteBlankLine(_document)
        If _model.NumRows.YMissing > 0 Then
            ' Forcing zero makes the missing-Y rows start under their own title T.
            _linesOnPage = 0
            T = StringTable.GetString(1165816)
            ' CurrentAlpha is reused here as a counter over missing-Y observations, not as an
            ' alpha index. The first pass writes YCL values and the second writes YPL values, both
            ' labelled with the Y variable name and the RowNY row number.
            For CurrentAlpha = 1 To _model.NumRows.YMissing
                If _linesOnPage = 0 Then BuildTitlePage(T)
                LineText = StringTable.GetString(928655) + _model.Mdl.VLab(_model.YPos) + StringTable.GetString(1165891) & _model.A.RowNY(CurrentAlpha)
                Call RegressionMethods.WriteDetailRows(LineText, _model.Fmt(14), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.YCL(CurrentAlpha), _model.BT.NAlphas, PVal, DoubleSpaced, _document)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + RowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            Next
            For CurrentAlpha = 1 To _model.NumRows.YMissing
                If _linesOnPage = 0 Then BuildTitlePage(T)
                LineText = StringTable.GetString(955900) + _model.Mdl.VLab(_model.YPos) + StringTable.GetString(1165891) & _model.A.RowNY(CurrentAlpha)
                Call RegressionMethods.WriteDetailRows(LineText, _model.Fmt(14), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.YPL(CurrentAlpha), _model.BT.NAlphas, PVal, DoubleSpaced, _document)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + RowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            Next
            ReportPrinter.WriteBlankLine(_document)
        End If

        ' Method and CL_Type each choose between two texts, one for zero and one for any nonzero
        ' value.
        If _model.BT.Method = 0 Then
            LineText = StringTable.GetString(842862)
        Else
            LineText = StringTable.GetString(57007)
        End If
        If _model.BT.CL_Type = 0 Then
            ClassText = StringTable.GetString(147311)
        Else
            ClassText = StringTable.GetString(928832)
        End If
        LineText = StringTable.GetString(928853) + LineText + StringTable.GetString(928890) + ClassText + StringTable.GetString(928943) & _model.BT.Nb & StringTable.GetString(198807)
        ReportPrinter.WriteCells(LineText, 0, _document)

        LineText = "" : ClassText = ""                           'Release Memory
        ReportPrinter.WriteBlankLine(_document)

        ' Footnotes gets five slots, 0 to 4, before AppendNoteBlocks fills it for the picture
        ' section.
        ReDim Footnotes(4)
        AppendNoteBlocks()
        If PictureCount > 0 Then
            _document.PictureSizeFlag = _model.PictureSizeFlag
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(PictureCount, StringTable.GetString(651719), 212, 212, 3, Footnotes, _sectionIndex, SectionTitles, _rulers, _sectionLists, _document)
        End If
    End Sub
#End Region

#Region "Layout"
    ''' <summary>
    ''' Writes one row per predictor, with no intercept row because the loop starts at 1, and
    ''' repeats a three-line header at each page start.
    ''' </summary>
    Private Sub BuildLayout()
        Dim FAF As ReportTypes.RulerType

        With _panel : NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865318))
        End With
        ReportPrinter.AddSectionEntry(148, 52, _sectionIndex, _sectionLists)
        ReportSettings.PageLayout.OutputWidth = 7 + _labelWidth
        _linesOnPage = 0
        _document.FirstSectionTitle = 1
        ' iArray and dArray are paired by position, nine entries each, giving each column's format
        ' width and spacing for ruler FAF.
        Dim iArray() As Integer = {0, _model.FmtV(0), _model.FmtV(8), _model.FmtV(2), _model.FmtV(2), _model.FmtV(13), _model.FmtV(0), _model.FmtV(0), _model.FmtV(0)}
        Dim dArray() As Double = {0.0#, 0.5#, 2.0#, 1.0#, 1.0#, 1.3#, 1.0#, 0.5#, 0.5#}
        ReportPrinter.BuildRulerFromSpacing(FAF, DoubleSpaced, dArray, iArray)


        For _rowIndex2 = 1 To _model.NAX
            _rowIndex = _model.i(_rowIndex2)
            If _linesOnPage = 0 Then
                ' The page heading uses rulers 2 and 1, then switches to FAF for the column
                ' headers; ApplyFormatting is set to 1,1 for the title and headers and back to 0,0
                ' before the data rows.
                _document.TitleRuler = _rulers(2) : ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865318), 0, _document)
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.ApplyTabStops(FAF, _document)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(463147), 0, StringTable.GetString(650404), 0, "", 0, StringTable.GetString(863924), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(851827), 0, StringTable.GetString(1165916), 0, "", 0, StringTable.GetString(1027440), 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(817933), 0, StringTable.GetString(1165686), 0, StringTable.GetString(851871), 0, StringTable.GetString(1165929), 0, _document)
                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            _linesOnPage = _linesOnPage + 1
            ' ReDim without Preserve clears every cell, so columns 3 and 4 stay empty when vif is
            ' zero or negative instead of keeping the previous row's text.
            ReDim _rowValues(6)
            _rowValues(1) = _model.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.vif(_rowIndex), _model.Fmt(8))
            If _model.Mat.vif(_rowIndex) > 0 Then
                ' For vif 4 these give 1 - 0.25 = 0.75 and 0.25; the test above prevents division
                ' by zero.
                _rowValues(3) = ValueFormatter.FormatValue(1.0# - 1.0# / _model.Mat.vif(_rowIndex), _model.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(1.0# - (1.0# - 1.0# / _model.Mat.vif(_rowIndex)), _model.Fmt(2))
            End If
            _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.InvDiag(_rowIndex), _model.Fmt(13))
            ReportPrinter.WriteCellRow(5, _model.SkipChars, _rowValues, DoubleSpaced, _document)
            ' Resetting at the page limit or after the final row makes the next predictor repeat
            ' the header; the last-row case also runs the page-break check before the section
            ' breaks.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then _linesOnPage = 0 : ReportPrinter.InsertPageBreakIfNeeded(_document)
        Next
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub
#End Region

End Class
End Namespace
