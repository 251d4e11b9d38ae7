' Writes two sections of a regression report. BuildResultsReport writes B rows for a list of
' alphas, extra YCL and YPL rows when responses are missing, a method note and, when _fontSize is
' above 0, a picture section. BuildSections tabulates vif-derived values and InvDiag for each
' predictor. Both register their section with AddSectionEntry and set OutputWidth before writing
' any rows. Paging state lives in shared fields: _linesOnPage at 0 means the next row first writes
' a title, so code that sets it to 0 forces a new title.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

    Private Sub BuildResultsReport()
        Dim xtemp As String
        Dim xtemp2 As String
        Dim NR1 As Integer
        Dim NR2 As Integer
        Dim dt() As Double

        xtemp = StringTable.GetString(1165711)
        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1165778))
        End With

        ' The row count is never below 6. With 3 alphas it is 6, and with 8 alphas it is 8.
        _rowsPerPage = MathHelper.Max(6, _modelResults.BT.NAlphas)
        ' With 6 rows, NoInt 0 and YMissing 2, the width is 4 + 6*(3+1+2) = 40. The value never
        ' falls below 22.
        ReportSettings.PageLayout.OutputWidth = MathHelper.MaxOf(22, 4 + _rowsPerPage * (3 + (1 - _modelResults.Mdl.NoInt) + _modelResults.NumRows.YMissing))
        NR1 = 213
        NR2 = 213
        ReportPrinter.AddSectionEntry(NR1, NR2, _sectionIndex, _sectionLists)

        _header.FirstSectionTitle = 1
        _linesOnPage = 0
        ' dt gets NAlphas+1 slots. Slot 0 is never filled because the loop starts at 1, which
        ' matches the 1-based Alpha list.
        ReDim dt(_modelResults.BT.NAlphas)
        For _alphaIndex = 1 To _modelResults.BT.NAlphas
            If _modelResults.BT.Alpha(_alphaIndex) > 0# And _modelResults.BT.Alpha(_alphaIndex) < 1# Then
                ' An alpha of 0.05 becomes 95, so each valid alpha is passed to WriteDetailRows as
                ' a percentage.
                dt(_alphaIndex) = (1# - _modelResults.BT.Alpha(_alphaIndex)) * 100#
            Else
                ' An alpha of 0, 1 or outside that range is passed as this very large negative
                ' value instead of a percentage.
                dt(_alphaIndex) = -1.7E+308
            End If
        Next _alphaIndex
        ' Index 0 stands for B(0). Indexes 1 to NAX are predictors, mapped to model rows through
        ' i.
        For LoopIndex = 0 To _modelResults.NAX
            If _linesOnPage = 0 Then
                ShowTitle(xtemp)
                ' This check runs only when a page title has just been written. Exit Sub then
                ' skips the method note, the section breaks and WritePictureSection as well as the
                ' rows.
                If _modelResults.BT.Trouble Then
                    ReportPrinter.WriteCells(StringTable.GetString(928400), 0, _header)
                    ReportPrinter.WriteCells(StringTable.GetString(928523), 0, _header)
                    ReportPrinter.WriteBlankLine(_header)
                    Exit Sub
                End If
            End If

            If LoopIndex = 0 Then
                ' The B(0) row is written only when BT.NoInt is 0.
                If _modelResults.BT.NoInt = 0 Then
                    xtemp2 = StringTable.GetString(387269)
                    RegressionMethods.WriteDetailRows(xtemp2, _modelResults.Fmt(1), _modelResults.Fmt(8), _modelResults.Fmt(7), _modelResults.BT.MRB.B(0), _modelResults.BT.NAlphas, dt, DecimalPlaces, _header)
                    _linesOnPage = _linesOnPage + 1
                    ' When the rows still to come would pass PageLimit, the counter is reset so
                    ' the next row starts under a new title.
                    If ReportSettings.PageLayout.CurrentPage + _rowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
                Else
                    ' The title page is already written, so the first predictor continues on it.
                    _linesOnPage = 1
                End If
            Else
                ' _rowIndex picks both the label and the B value for this predictor, so the two
                ' stay aligned.
                _rowIndex = _modelResults.i(LoopIndex)
                _exportFileName = StringTable.GetString(1165811) & _modelResults.Mdl.XLab(_rowIndex) & StringTable.GetString(36888)

                RegressionMethods.WriteDetailRows(_exportFileName, _modelResults.Fmt(1), _modelResults.Fmt(8), _modelResults.Fmt(7), _modelResults.BT.MRB.B(_rowIndex), _modelResults.BT.NAlphas, dt, DecimalPlaces, _header)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + _rowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            End If
        Next LoopIndex
        ReportPrinter.WriteBlankLine(_header)

        ' Missing responses get two passes, YCL then YPL. Both share one title and one paging
        ' counter, and _alphaIndex is reused here as the row counter.
        If _modelResults.NumRows.YMissing > 0 Then

            ' The reset forces a new title before the first missing-response row, even if the page
            ' has room.
            _linesOnPage = 0
            xtemp = StringTable.GetString(1165816)
            For _alphaIndex = 1 To _modelResults.NumRows.YMissing
                If _linesOnPage = 0 Then ShowTitle(xtemp)
                _exportFileName = StringTable.GetString(928655) & _modelResults.Mdl.VLab(_modelResults.YPos) & StringTable.GetString(1165891) & CStr(_modelResults.A.RowNY(_alphaIndex))

                RegressionMethods.WriteDetailRows(_exportFileName, _modelResults.Fmt(14), _modelResults.Fmt(8), _modelResults.Fmt(7), _modelResults.BT.MRB.YCL(_alphaIndex), _modelResults.BT.NAlphas, dt, DecimalPlaces, _header)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + _rowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            Next _alphaIndex

            ' The counter is not reset here, so the YPL rows continue on the page where the YCL
            ' rows stopped.
            For _alphaIndex = 1 To _modelResults.NumRows.YMissing

                If _linesOnPage = 0 Then ShowTitle(xtemp)
                _exportFileName = StringTable.GetString(955900) & _modelResults.Mdl.VLab(_modelResults.YPos) & StringTable.GetString(1165891) & CStr(_modelResults.A.RowNY(_alphaIndex))

                RegressionMethods.WriteDetailRows(_exportFileName, _modelResults.Fmt(14), _modelResults.Fmt(8), _modelResults.Fmt(7), _modelResults.BT.MRB.YPL(_alphaIndex), _modelResults.BT.NAlphas, dt, DecimalPlaces, _header)
                _linesOnPage = _linesOnPage + 1
                If ReportSettings.PageLayout.CurrentPage + _rowsPerPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            Next _alphaIndex

            ReportPrinter.WriteBlankLine(_header)
        End If

        ' Any nonzero Method or CL_Type picks the second text, so the note only tells zero apart
        ' from nonzero.
        If _modelResults.BT.Method = 0 Then
            _exportFileName = StringTable.GetString(842862)
        Else
            _exportFileName = StringTable.GetString(57007)
        End If
        If _modelResults.BT.CL_Type = 0 Then
            _methodText = StringTable.GetString(147311)
        Else
            _methodText = StringTable.GetString(928832)
        End If
        ' The note joins the method text, the CL_Type text and the Nb count into a single cell.
        _exportFileName = StringTable.GetString(928853) & _exportFileName & StringTable.GetString(928890) & _methodText & StringTable.GetString(928943) & CStr(_modelResults.BT.Nb) & StringTable.GetString(198807)

        ReportPrinter.WriteCells(_exportFileName, 0, _header)
        ' Both fields are shared with other code and are cleared so that later use starts empty.
        _exportFileName = ""
        _methodText = ""
        ReportPrinter.WriteSectionBreaks(_header)

        ' ReDim without Preserve gives five empty labels (0 to 4) before AppendSectionNotes runs.
        ReDim _extraLabels(4)

        AppendSectionNotes()

        If _fontSize > 0 Then
            _header.PictureSizeFlag = _modelResults.PictureSizeFlag
            _header.FirstSectionTitle = 1

            ReportPrinter.WritePictureSection(_fontSize, StringTable.GetString(651719), 212, 212, 3, _extraLabels, _sectionIndex, _labelTexts, _rulers, _sectionLists, _header)
        End If
    End Sub

    Private Sub BuildSections()

        Dim NR1 As Integer
        Dim NR2 As Integer
        Dim ix() As Integer
        Dim fctr() As Double
        Dim RTL As ReportTypes.RulerType

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(865318))
        End With


        NR1 = 148
        NR2 = 52
        ReportPrinter.AddSectionEntry(NR1, NR2, _sectionIndex, _sectionLists)

        ' The width of this section depends only on ColumnOffset, not on the model.
        ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset
        _linesOnPage = 0

        _header.FirstSectionTitle = 1


        ' ix and fctr are parallel arrays of nine entries each. Entry i pairs a FmtV width with a
        ' spacing factor, and BuildRulerFromSpacing turns them into RTL. Entry 0 is 0 in both
        ' arrays.
        ix = {0, _modelResults.FmtV(0), _modelResults.FmtV(8), _modelResults.FmtV(2), _modelResults.FmtV(2), _modelResults.FmtV(13), _modelResults.FmtV(0), _modelResults.FmtV(0), _modelResults.FmtV(0)}
        fctr = {0#, 0.5, 2.0, 1.0, 1.0, 1.1, 1.0, 0.5, 0.5}
        ReportPrinter.BuildRulerFromSpacing(RTL, DecimalPlaces, fctr, ix)

        For LoopIndex = 1 To _modelResults.NAX
            _rowIndex = _modelResults.i(LoopIndex)
            ' On a fresh page the title block goes out under _rulers(2), the section title under
            ' _rulers(1), and three header rows under RTL.
            If _linesOnPage = 0 Then

                _header.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_header)
                ReportPrinter.ApplyTabStops(_rulers(1), _header)
                ReportPrinter.ApplyFormatting(_header, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(865318), 0, _header)
                ReportPrinter.ApplyTabStops(RTL, _header)

                ReportPrinter.WriteRow("", 0, StringTable.GetString(463147), 0, StringTable.GetString(650404), 0, "", 0, StringTable.GetString(863924), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(851827), 0, StringTable.GetString(1165916), 0, "", 0, StringTable.GetString(1027440), 0, _header)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(817933), 0, StringTable.GetString(1165686), 0, StringTable.GetString(851871), 0, StringTable.GetString(1165929), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)

            End If

            _linesOnPage = _linesOnPage + 1
            ' The ReDim clears every cell on each row, so cells 3 and 4 stay empty when vif is not
            ' above 0.
            ReDim _rowValues(6)
            _rowValues(1) = _modelResults.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(_modelResults.Mat.vif(_rowIndex), _modelResults.Fmt(8))
            If _modelResults.Mat.vif(_rowIndex) > 0# Then
                ' With vif 4, this cell is 0.75 and the next one is 1 - 0.75 = 0.25. The guard
                ' prevents dividing by zero.
                _rowValues(3) = ValueFormatter.FormatValue(1.0# - 1.0# / _modelResults.Mat.vif(_rowIndex), _modelResults.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(1.0# - (1.0# - 1.0# / _modelResults.Mat.vif(_rowIndex)), _modelResults.Fmt(2))
            End If
            _rowValues(5) = ValueFormatter.FormatValue(_modelResults.Mat.InvDiag(_rowIndex), _modelResults.Fmt(13))
            ' Cells 1 to 5 are written, and cell 0 is left empty.
            ReportPrinter.WriteCellRow(5, _modelResults.SkipChars, _rowValues, DecimalPlaces, _header)

            ' This check uses equality with PageLimit, unlike the greater-than checks above. The
            ' last predictor also resets the counter, so a page break may follow the final row.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or LoopIndex = _modelResults.NAX Then
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next LoopIndex
        ReportPrinter.WriteBlankLine(_header)


    End Sub

End Class
End Namespace
