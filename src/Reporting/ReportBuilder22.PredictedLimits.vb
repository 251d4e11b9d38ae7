' Writes two report sections into the shared _document: a table of bootstrap tolerance limits at
' each alpha, and a matrix of variance inflation factors. Both methods walk the model rows through
' the Results.i index map and write each row through ReportPrinter or RegressionMethods. They use
' the class-level LinesOnPage counter as a header trigger: whenever it is zero, the section header
' is written before the next row, and it is set back to zero when the page is about to fill. The
' loop counters are fields shared by both methods, so each method re-initializes them before use.
Imports Microsoft.VisualBasic.ControlChars

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    ''' <summary>
    ''' LinesOnPage is zero whenever a header is due before the next row. AlphaIndex also serves as
    ''' the row counter in the missing-Y loops. _rowIndex holds the variable index that Results.i
    ''' maps from RowIndex.
    ''' </summary>
    Dim RowIndex,
        AlphaIndex,
        LinesOnPage,
        _rowIndex As Integer

    Private Sub WriteBootstrapLimits()
        Dim s, TStr As String

        ' s labels both the note section header and the picture section title.
        s = "Alphas"

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, Tab & "Tolerance Probability")
        End With

        'Initialize the variables
        RowSpacing = MathHelper.Max(6, Results.BT.NAlphas)

        ' Width grows with the columns per row: 3 fixed, one more when Mdl.NoInt is 0, and one per
        ' missing-Y row, each RowSpacing wide. For example, 5 alphas give RowSpacing 6, and with
        ' an intercept and 2 missing Y the width is 4 + 6*6 = 40, above the floor of 22.
        ReportSettings.PageLayout.OutputWidth = MathHelper.Max(22, 4 + RowSpacing _
                * (3 + (1 - Results.Mdl.NoInt) + Results.NumRows.YMissing))
        ReportPrinter.AddSectionEntry(213, 213, _sectionCount, _sections)
        _document.FirstSectionTitle = 1
        LinesOnPage = 0

        ' TD holds one percentage per alpha and leaves index 0 unused. For example, alpha 0.05
        ' gives 95. An alpha outside (0,1) gets -1.7E308, close to the most negative Double,
        ' instead of a percentage.
        Dim TD(Results.BT.NAlphas) As Double
        For AlphaIndex = 1 To Results.BT.NAlphas
            If (Results.BT.Alpha(AlphaIndex) > 0 And Results.BT.Alpha(AlphaIndex) < 1) Then
                TD(AlphaIndex) = (1 - Results.BT.Alpha(AlphaIndex)) * 100
            Else
                TD(AlphaIndex) = -1.7 * 10 ^ 308
            End If
        Next

        ' Row 0 is the intercept; rows 1 to NAX are the X variables.
        For RowIndex = 0 To Results.NAX

            '*************************************************************************************
            '** Header information
            If (LinesOnPage = 0) Then
                Call BuildNoteSection(s)
                ' This check runs only when a header is due, which on the first pass is row 0, so
                ' trouble exits before any data row. Exit Sub also skips the Y limits, the table
                ' title, the notes and the pictures.
                If Results.BT.Trouble Then
                    ReportPrinter.WriteCells((Tab & Tab & Tab & "For all tolerance probabilities"), 0, _document)
                    ReportPrinter.WriteCells((Tab & Tab & Tab & "the tolerance limit could not be found."), 0, _document)
                    Call ReportPrinter.WriteBlankLine(_document)
                    Exit Sub
                End If

            End If

            If (RowIndex = 0) Then
                ' The intercept row is written only when BT.NoInt is 0.
                If (Results.BT.NoInt = 0) Then
                    TStr = Tab & Tab & Tab & "                Beta0"
                    RegressionMethods.WriteDetailRows(TStr, Results.Fmt(1), Results.Fmt(8), Results.Fmt(7), Results.BT.MRB.B(0), Results.BT.NAlphas, TD, BlankSpan, _document)
                    LinesOnPage = LinesOnPage + 1
                    ' If another block of RowSpacing lines would pass PageLimit, the counter
                    ' resets so the next row reprints the header.
                    If (ReportSettings.PageLayout.CurrentPage + RowSpacing > ReportSettings.PageLayout.PageLimit) Then
                        LinesOnPage = 0
                    End If
                Else
                    ' No intercept row is printed, so the header just written serves row 1.
                    LinesOnPage = LinesOnPage + 1
                End If
            Else
                '*************************************************************************************
                '** X variable information
                _rowIndex = Results.i(RowIndex)
                ' The label and coefficient B both use the mapped _rowIndex, which keeps the name
                ' and the value paired.
                LineText = Tab & Tab & Tab _
                    & Results.Mdl.XLab(_rowIndex) & Tab
                RegressionMethods.WriteDetailRows(LineText, Results.Fmt(1), Results.Fmt(8), Results.Fmt(7), Results.BT.MRB.B(_rowIndex), Results.BT.NAlphas, TD, BlankSpan, _document)
                LinesOnPage = LinesOnPage + 1
                If (ReportSettings.PageLayout.CurrentPage + RowSpacing > ReportSettings.PageLayout.PageLimit) Then
                    LinesOnPage = 0
                End If

            End If
        Next RowIndex
        Call ReportPrinter.WriteBlankLine(_document)

        ' Y-limit rows appear only when some rows have a missing response. Resetting the counter
        ' forces a fresh header before the first of them.
        If (Results.NumRows.YMissing > 0) Then
            LinesOnPage = 0

            'Print 1-sided intervals for Lower Y limits
            TStr = Tab & Tab & Tab & "Lower One-Sided Limit"

            ' Each missing-Y row k is labelled VLab(YPos) & " at " & RowNY(k) and shows YCL(k). It
            ' is formatted with Fmt(14) rather than Fmt(1).
            For AlphaIndex = 1 To Results.NumRows.YMissing
                If (LinesOnPage = 0) Then
                    Call BuildNoteSection(TStr)
                End If
                LineText = Tab & Tab & Tab _
                    & Results.Mdl.VLab(Results.YPos) _
                    & " at " & Results.A.RowNY(AlphaIndex)

                RegressionMethods.WriteDetailRows(LineText, Results.Fmt(14), Results.Fmt(8), Results.Fmt(7), Results.BT.MRB.YCL(AlphaIndex), Results.BT.NAlphas, TD, BlankSpan, _document)
                LinesOnPage = LinesOnPage + 1
                If (ReportSettings.PageLayout.CurrentPage + RowSpacing > ReportSettings.PageLayout.PageLimit) Then
                    LinesOnPage = 0
                End If
            Next AlphaIndex

            'Print 1-sided intervals for Upper Y limits
            For AlphaIndex = 1 To Results.NumRows.YMissing
                ' The upper loop shares LinesOnPage with the lower one, so its header appears only
                ' if the page turned. It reuses the TStr set above.
                If (LinesOnPage = 0) Then
                    Call BuildNoteSection(TStr)
                End If
                LineText = Tab & Tab & Tab _
                    & Results.Mdl.VLab(Results.YPos) _
                    & " at " & Results.A.RowNY(AlphaIndex)
                ' Same row layout as the lower loop, but the value comes from YPL(k).
                RegressionMethods.WriteDetailRows(LineText, Results.Fmt(14), Results.Fmt(8), Results.Fmt(7), Results.BT.MRB.YPL(AlphaIndex), Results.BT.NAlphas, TD, BlankSpan, _document)
                LinesOnPage = LinesOnPage + 1
                If (ReportSettings.PageLayout.CurrentPage + RowSpacing > ReportSettings.PageLayout.PageLimit) Then
                    LinesOnPage = 0
                End If
            Next AlphaIndex

            Call ReportPrinter.WriteBlankLine(_document)
        End If

        'Print title for table
        If (Results.BT.Method = 0) Then
            LineText = Tab & "Tolerance Probability Coverage A" & Tab
        Else
            LineText = Tab & "Tolerance Probability Coverage B" & Tab
        End If
        If (Results.BT.CL_Type = 0) Then
            TypeText = Tab & "LOWER" & Tab
        Else
            TypeText = Tab & "UPPER" & Tab
        End If
        ' The title combines the method letter (A when Method is 0), the side (LOWER when CL_Type
        ' is 0) and the Nb comparison count.
        LineText = "" & LineText & "One-Sided Limits at " & TypeText & " Values of alpha" & Tab & Results.BT.Nb & " Individual Comparisons"
        ReportPrinter.WriteCells(LineText, 0, _document)

        ' Clears the shared LineText and TypeText so later sections do not pick up this title.
        LineText = ""
        TypeText = ""

        Call ReportPrinter.WriteBlankLine(_document)

        ' ReDim without Preserve gives AppendNotes and the picture section a fresh, empty Headers
        ' array with indexes 0 to 4.
        ReDim Headers(4)
        Call AppendNotes()


        'New table
        If (PictureCount > 0) Then
            Dim TStrn As String

            ' The picture section is written only when PictureCount is above zero, and it titles
            ' itself with s.
            _document.PictureSizeFlag = Results.PictureSizeFlag
            _document.FirstSectionTitle = 1
            TStrn = Tab & "Tolerance Limits for " & s
            Call ReportPrinter.WritePictureSection(PictureCount, TStrn, 212, 212, 3, Headers, _sectionCount, Labels, _rulers, _sections, _document)
        End If


    End Sub

    ''' <summary>
    ''' Writes one VIF row per X variable and repeats the title and the three-line column header at
    ''' the top of each page.
    ''' </summary>
    Private Sub BuildSummaryReport()
        Dim MCWidth() As Integer
        Dim ColWidth() As Double
        Dim T1rC As ReportTypes.RulerType

        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, Tab & "Matrix of Variance Inflation Factors (VIF's)")
        End With

        ReportPrinter.AddSectionEntry(148, 52, _sectionCount, _sections)
        ReportSettings.PageLayout.OutputWidth = 8 + ColumnOffset
        LinesOnPage = 0

        _document.FirstSectionTitle = 1
        ' MCWidth and ColWidth line up by index, with index 0 unused. T1rC is built from them here
        ' and later applied as the tab stops for the header rows.
        MCWidth = New Integer() {0, Results.FmtV(0), Results.FmtV(8), Results.FmtV(2), Results.FmtV(2), Results.FmtV(13), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0)}
        ColWidth = New Double() {0, 0.5, 2, 1, 1, 1.1, 1, 0.5, 0.5}
        ReportPrinter.BuildRulerFromSpacing(T1rC,
                                            BlankSpan,
                                            ColWidth,
                                            MCWidth)

        For RowIndex = 1 To Results.NAX
            _rowIndex = Results.i(RowIndex)

            If (LinesOnPage = 0) Then
                ' The title block uses _rulers(2) and the section title uses _rulers(1).
                ' Formatting is switched on for the header and switched off after the third header
                ' row.
                _document.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(Tab & "Matrix of Variance Inflation Factors (VIF's)", 0, _document)
                ReportPrinter.WriteBlankLine(_document)

                '                    {this sets up the dimension and displays the header}
                ReportPrinter.ApplyTabStops(T1rC, _document)

                ReportPrinter.WriteRow("", 0, Tab & "Variable", 0, Tab & Tab, 0, "", 0,
                                        Tab & Tab & Tab, 0, _document)

                ReportPrinter.WriteRow("Variance", 0, Tab & "Variance", 0,
                    "Maximum Change in Standard Errors", 0, "", 0, "", 0, _document)

                ReportPrinter.WriteRow("Effects", 0, Tab & "Inflation", 0, Tab & " When Observations (i,j)" _
                                        , 0, Tab & "Are Deleted", 0, Tab & "Inverse" & Tab, 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If

            LinesOnPage = LinesOnPage + 1
            ' ReDim on every row clears the previous values, so when vif is not positive, cells 3
            ' and 4 stay empty instead of repeating the last row's numbers.
            ReDim _rowValues(6)
            _rowValues(1) = Results.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(Results.Mat.vif(_rowIndex), Results.Fmt(8))
            If (Results.Mat.vif(_rowIndex) > 0) Then
                ' Cell 3 is 1 - 1/vif and cell 4 reduces to 1/vif. For example, vif 4 gives 0.75
                ' and 0.25. The vif > 0 guard keeps the division away from zero.
                _rowValues(3) = ValueFormatter.FormatValue(1 - (1 / Results.Mat.vif(_rowIndex)), Results.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(1 - (1 - (1 / Results.Mat.vif(_rowIndex))), Results.Fmt(2))
            End If
            _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.InvDiag(_rowIndex), Results.Fmt(13))

            ReportPrinter.WriteCellRow(5, Results.SkipChars, _rowValues,
                BlankSpan, _document)

            ' At the page limit or after the last variable, the counter resets and a page break is
            ' inserted if needed, so the header repeats on the next page.
            If (
                    ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) _
                            Or (RowIndex = Results.NAX) Then
                LinesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_document)
            End If
        Next RowIndex

        ' Section breaks close the VIF table after all rows are written.
        ReportPrinter.WriteSectionBreaks(_document)
    End Sub


End Class
End Namespace
