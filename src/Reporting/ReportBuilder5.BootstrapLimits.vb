' Writes two report sections into the shared state of ReportBuilder5. WriteBootstrapLimits prints
' one row of limits per coefficient and, when Y values are missing, two rows for each missing row.
' It starts a new title page whenever its page check resets _linesOnPage to 0, then writes a
' summary line, notes and a picture section. BuildReport writes a table for each predictor, laid
' out by its own column ruler. Both methods use fields such as _header, _linesOnPage, _rowIndex
' and _sectionNumber, which they share with the rest of the class, and both reset _linesOnPage to
' 0 before writing.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder5

''' <summary>
''' Every WriteDetailRows call gets the same A1 array and BT.NAlphas, so each row prints one value
''' per alpha level in the same order.
''' </summary>
Private Sub WriteBootstrapLimits()

    Dim A1() As Double
    Dim TempStr As String
    Dim RowLabel As String

    ' TempStr is the title that WriteTitlePage repeats on each new page of the coefficient rows;
    ' it is replaced before the missing-Y rows.
    TempStr = StringTable.GetString(1165711)

    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1165778))

    _itemCount = MathHelper.Max(6, _model.BT.NAlphas)
    ' The width grows with the number of columns. For example, with _itemCount 6, Mdl.NoInt 0 and
    ' two missing Y rows, it is 4 + 6 * (3 + 1 + 2) = 40, which is above the floor of 22.
    ReportSettings.PageLayout.OutputWidth = MathHelper.MaxOf(22, 4 + _itemCount * (3 + (1 - _model.Mdl.NoInt) + _model.NumRows.YMissing))

    ReportPrinter.AddSectionEntry(213, 213, _sectionCount, _sectionLists)

    _header.FirstSectionTitle = 1

    _linesOnPage = 0

    ' Index 0 of A1 is never filled, so the alpha values sit at indexes 1 to NAlphas, matching the
    ' loop below.
    ReDim A1(_model.BT.NAlphas)

    For _alphaIndex = 1 To _model.BT.NAlphas
        If _model.BT.Alpha(_alphaIndex) > 0.0# And _model.BT.Alpha(_alphaIndex) < 1.0# Then

            ' An alpha inside the open range 0 to 1 becomes a percentage; for example, 0.05 gives
            ' 95. Other values are not converted.
            A1(_alphaIndex) = (1.0# - _model.BT.Alpha(_alphaIndex)) * 100.0#
        Else
            A1(_alphaIndex) = -1.7E+308
        End If

    Next _alphaIndex

    ' Index 0 is the intercept row. Indexes 1 to NAX are mapped through _model.i to the rows of
    ' the predictors.
    For _rowIndex2 = 0 To _model.NAX


        ' The title page is written before the Trouble check. A failed bootstrap therefore still
        ' gets a title and two message lines, but skips every later section, the notes and
        ' WritePictureSection.
        If _linesOnPage = 0 Then
            WriteTitlePage(TempStr)
            If _model.BT.Trouble <> 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                Exit Sub
            End If
        End If

        If _rowIndex2 = 0 Then

            If _model.BT.NoInt = 0.0 Then
                RowLabel = StringTable.GetString(387269)
                Call RegressionMethods.WriteDetailRows(RowLabel, _model.Fmt(1), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.B(0), _model.BT.NAlphas, A1, _sectionNumber, _header)

                _linesOnPage = _linesOnPage + 1

                ' Resetting _linesOnPage to 0 makes the next pass write a fresh title page before
                ' its row.
                If ReportSettings.PageLayout.CurrentPage + _itemCount > ReportSettings.PageLayout.PageLimit Then
                    _linesOnPage = 0
                End If

            Else
                ' The title page is already written, so the first predictor continues on it.
                _linesOnPage = 1
            End If
        Else
            ' _rowIndex picks the label and coefficient row, so the printed order follows _model.i
            ' and not the raw index.
            _rowIndex = _model.i(_rowIndex2)
            _defaultFormat = StringTable.GetString(1165811) & _model.Mdl.XLab(_rowIndex) & StringTable.GetString(36888)
            Call RegressionMethods.WriteDetailRows(_defaultFormat, _model.Fmt(1), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.B(_rowIndex), _model.BT.NAlphas, A1, _sectionNumber, _header)

            _linesOnPage = _linesOnPage + 1

            If ReportSettings.PageLayout.CurrentPage + _itemCount > ReportSettings.PageLayout.PageLimit Then
                _linesOnPage = 0
            End If

        End If 'If _rowIndex2 = 0 Then

    Next _rowIndex2

    ReportPrinter.WriteBlankLine(_header)

    ' Setting _linesOnPage to 0 forces a title page with the new TempStr before the first
    ' missing-Y row.
    If _model.NumRows.YMissing > 0 Then

        _linesOnPage = 0
        TempStr = StringTable.GetString(1165816)


        ' _alphaIndex is reused here as a counter over missing Y rows. A1 is already filled, so
        ' the reuse does not disturb the alpha levels.
        For _alphaIndex = 1 To _model.NumRows.YMissing

            If _linesOnPage = 0 Then
                WriteTitlePage(TempStr)
            End If

            _defaultFormat = StringTable.GetString(928655) & _model.Mdl.VLab(_model.YPos) & StringTable.GetString(1165891) & _model.A.RowNY(_alphaIndex)

            Call RegressionMethods.WriteDetailRows(_defaultFormat, _model.Fmt(14), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.YCL(_alphaIndex), _model.BT.NAlphas, A1, _sectionNumber, _header)

            _linesOnPage = _linesOnPage + 1

            If ReportSettings.PageLayout.CurrentPage + _itemCount > ReportSettings.PageLayout.PageLimit Then
                _linesOnPage = 0
            End If

        Next _alphaIndex

        ' The second pass walks the same missing rows again and prints YPL values under a
        ' different label. It keeps the page state that the first pass left.
        For _alphaIndex = 1 To _model.NumRows.YMissing

            If _linesOnPage = 0 Then
                WriteTitlePage(TempStr)
            End If

            _defaultFormat = StringTable.GetString(955900) & _model.Mdl.VLab(_model.YPos) & StringTable.GetString(1165891) & _model.A.RowNY(_alphaIndex)

            Call RegressionMethods.WriteDetailRows(_defaultFormat, _model.Fmt(14), _model.Fmt(8), _model.Fmt(7), _model.BT.MRB.YPL(_alphaIndex), _model.BT.NAlphas, A1, _sectionNumber, _header)

            _linesOnPage = _linesOnPage + 1

            If ReportSettings.PageLayout.CurrentPage + _itemCount > ReportSettings.PageLayout.PageLimit Then
                _linesOnPage = 0
            End If

        Next _alphaIndex

        ReportPrinter.WriteBlankLine(_header)

    End If  ' If _model.NumRows.YMissing > 0 Then

    If _model.BT.Method = 0 Then
        _defaultFormat = StringTable.GetString(842862)
    Else
        _defaultFormat = StringTable.GetString(57007)
    End If

    If _model.BT.CL_Type = 0 Then
        _clTypeText = StringTable.GetString(147311)
    Else
        _clTypeText = StringTable.GetString(928832)
    End If

    ' The summary line joins the method text, the limit type text and BT.Nb into one sentence.
    _defaultFormat = StringTable.GetString(928853) & _defaultFormat & StringTable.GetString(928890) & _clTypeText & StringTable.GetString(928943) & _model.BT.Nb & StringTable.GetString(198807)

    ReportPrinter.WriteCells(_defaultFormat, 0, _header)

    ' These fields are cleared after use, so no later code sees text left over from this section.
    _defaultFormat = ""
    _clTypeText = ""

    ReportPrinter.WriteBlankLine(_header)
    ' This resizes _errors to five empty slots, 0 to 4, before the notes and WritePictureSection use
    ' it.
    ReDim _errors(4)

    AppendBtNotes()

    ' WritePictureSection runs only when at least one row was recorded.
    If _lastRow > 0 Then
        ' The picture section takes the model's picture flag and starts again from the first
        ' section title.
        _header.PictureSizeFlag = _model.PictureSizeFlag
        _header.FirstSectionTitle = 1
        ReportPrinter.WritePictureSection(_lastRow, StringTable.GetString(651719), 212, 212, 3, _errors, _sectionCount, _captions, _rulers, _sectionLists, _header)
    End If


End Sub

''' <summary>
''' Writes the variance inflation table with a predictor label, VIF, R-squared (1 - 1/VIF),
''' 1 - R-squared and the inverse's diagonal for each predictor. There is no intercept row.
''' </summary>
Private Sub BuildReport()

    Dim iRofV() As Integer
    Dim rRofV() As Double
    Dim TitleRuler As ReportTypes.RulerType = Nothing

    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(865318))

    ReportPrinter.AddSectionEntry(148, 52, _sectionCount, _sectionLists)

    ' The width is fixed at 7 plus _baseOffset, whatever the number of predictors.
    ReportSettings.PageLayout.OutputWidth = 7 + _baseOffset

    _linesOnPage = 0


    _header.FirstSectionTitle = 1
    ' iRofV and rRofV are paired by index from 0 to 8 and give the column formats and spacings.
    ' They are built into TitleRuler once, before the loop.
    ReDim iRofV(8)
    iRofV(0) = 0
    iRofV(1) = _model.FmtV(0)
    iRofV(2) = _model.FmtV(8)
    iRofV(3) = _model.FmtV(2)
    iRofV(4) = _model.FmtV(2)
    iRofV(5) = _model.FmtV(13)
    iRofV(6) = _model.FmtV(0)
    iRofV(7) = _model.FmtV(0)
    iRofV(8) = _model.FmtV(0)
    ReDim rRofV(8)
    rRofV(0) = 0.0#
    rRofV(1) = 0.5#
    rRofV(2) = 2.4#
    rRofV(3) = 1.1#
    rRofV(4) = 1.0#
    rRofV(5) = 1.3#
    rRofV(6) = 1.0#
    rRofV(7) = 0.5#
    rRofV(8) = 0.5#
    ReportPrinter.BuildRulerFromSpacing(TitleRuler, _sectionNumber, rRofV, iRofV)
    ' If NAX is 0, the loop never runs. No title or headers are written, and only the section
    ' breaks follow.
    For _rowIndex2 = 1 To _model.NAX

        _rowIndex = _model.i(_rowIndex2)

        If _linesOnPage = 0 Then

            ' The page title uses _rulers(2) and _rulers(1), while the three header rows use the
            ' TitleRuler built above.
            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)

            ReportPrinter.ApplyTabStops(_rulers(1), _header)
            ReportPrinter.ApplyFormatting(_header, 1, 1)

            ReportPrinter.WriteSectionTitle(StringTable.GetString(865318), 0, _header)

            ReportPrinter.WriteBlankLine(_header)

            ReportPrinter.ApplyTabStops(TitleRuler, _header)

            ReportPrinter.WriteRow("", 0, StringTable.GetString(463147), 0, StringTable.GetString(650404), 0, "", 0, StringTable.GetString(863924), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(851827), 0, StringTable.GetString(1165916), 0, "", 0, StringTable.GetString(1027440), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(817933), 0, StringTable.GetString(1165686), 0, StringTable.GetString(851871), 0, StringTable.GetString(1165929), 0, _header)

            ReportPrinter.ApplyFormatting(_header, 0, 0)
        End If
        _linesOnPage = _linesOnPage + 1

        ' A fresh array for each row keeps the previous predictor's values from showing in columns
        ' 3 and 4 when this row's VIF is not positive.
        ReDim _rowValues(6)

        _rowValues(1) = _model.Mdl.XLab(_rowIndex)

        _rowValues(2) = ValueFormatter.FormatValue(_model.Mat.vif(_rowIndex), _model.Fmt(8))

        ' A VIF at or below zero would divide by zero or give a meaningless value. For example,
        ' VIF 4 gives R-squared 0.75 and 1 - R-squared 0.25; the last column is the diagonal of
        ' the inverse.
        If _model.Mat.vif(_rowIndex) > 0.0# Then
            _rowValues(3) = ValueFormatter.FormatValue((1.0# - 1.0# / _model.Mat.vif(_rowIndex)), _model.Fmt(2))
            _rowValues(4) = ValueFormatter.FormatValue(1.0# / _model.Mat.vif(_rowIndex), _model.Fmt(2))
        End If
        _rowValues(5) = ValueFormatter.FormatValue(_model.Mat.InvDiag(_rowIndex), _model.Fmt(13))

        ReportPrinter.WriteCellRow(5, _model.SkipChars, _rowValues, _sectionNumber, _header)

        ' A page break is considered when the page reaches its limit and always after the last
        ' predictor. _linesOnPage goes back to 0, so a following row gets a new title block.
        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex2 = _model.NAX Then
            _linesOnPage = 0
            ReportPrinter.InsertPageBreakIfNeeded(_header)

        End If

    Next _rowIndex2

    ReportPrinter.WriteSectionBreaks(_header)

End Sub
End Class
End Namespace
