' Writes the heading part of an analysis report through ReportPrinter calls aimed at HeTestKind: a
' title block, a note in the notes box, a section header picked by the model type, a blank line,
' and then column heading rows whose layout also depends on the model type. Each heading branch
' applies its own ruler from _rulers, refills the shared class-level arrays Entries, Options,
' Attributes and Parameters, writes the rows in index order, and then calls ApplyFormatting with
' 0, 0. No row cell is taken from index 0 of any array; cells start at index 1.
Namespace Reporting

Partial Friend NotInheritable Class AnalysisReport

    ''' <summary>
    ''' The steps run in a fixed order: title, note, section header, blank line, column headings.
    ''' Model types 11, 12 and 13, and any value outside the listed cases, match neither Select
    ''' block, so only the title, the note and the blank line are written.
    ''' </summary>
    Private Sub BuildReport()
        ' The title ruler is set on HeTestKind before WriteTitleBlock receives it; the body tab
        ' stops from _rulers(1) are applied only afterwards.
        HeTestKind.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(HeTestKind)
        ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        ' The note goes to the notes box of _panelForm through NoteWriter, not through
        ' ReportPrinter into the report.
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(831158))
        ' Each model type has its own header string; types 8, 9 and 10 also name the target
        ' variable and the last row label.
        Select Case Parameters2.ModelType
            Case 1
                ReportPrinter.WriteSectionHeader(StringTable.GetString(866611), "", 0, HeTestKind)
            Case 2
                ReportPrinter.WriteSectionHeader(StringTable.GetString(609880), "", 0, HeTestKind)
            Case 3
                ReportPrinter.WriteSectionHeader(StringTable.GetString(866662), "", 0, HeTestKind)
            Case 4
                ReportPrinter.WriteSectionHeader(StringTable.GetString(866753), "", 0, HeTestKind)
            Case 5
                ReportPrinter.WriteSectionHeader(StringTable.GetString(866818), "", 0, HeTestKind)
            Case 6
                ReportPrinter.WriteSectionHeader(StringTable.GetString(866889), "", 0, HeTestKind)
            Case 7
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109014), "", 0, HeTestKind)
            Case 8
                ' The header joins a prefix, the target variable label from VLab at
                ' TargetVarIndex, a separator string shared by types 8 to 10, and _rowLabels at
                ' MaxRows, so both indexes must be within their arrays.
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109047) & Parameters2.ReportData.VLab(Parameters2.TargetVarIndex) & StringTable.GetString(567839) & _rowLabels(MaxRows), "", 0, HeTestKind)
            Case 9
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109086) & Parameters2.ReportData.VLab(Parameters2.TargetVarIndex) & StringTable.GetString(567839) & _rowLabels(MaxRows), "", 0, HeTestKind)
            Case 10
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109153) & Parameters2.ReportData.VLab(Parameters2.TargetVarIndex) & StringTable.GetString(567839) & _rowLabels(MaxRows), "", 0, HeTestKind)
            Case 14
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109218), "", 0, HeTestKind)
            Case 15
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109263), "", 0, HeTestKind)
            Case 16
                ReportPrinter.WriteSectionHeader(StringTable.GetString(1109340), "", 0, HeTestKind)
        End Select
        ReportPrinter.WriteBlankLine(HeTestKind)
        Select Case Parameters2.ModelType
            Case 1, 2, 3
                ReportPrinter.ApplyTabStops(_rulers(5), HeTestKind)
                ' Indexes 0 to 6 exist, but only 1 to 4 are filled, and only when GroupCount is 2;
                ' for any other group count those four cells reach WriteRow as Nothing.
                Entries = New Object(6) {}
                If Parameters2.GroupCount = 2 Then
                    ' The two entries share the confidence text and the closing string and differ
                    ' only in their leading string.
                    Entries(1) = StringTable.GetString(416322) & Parameters2.ConfidenceText & StringTable.GetString(29085)
                    Entries(2) = StringTable.GetString(416393) & Parameters2.ConfidenceText & StringTable.GetString(29085)
                    Entries(3) = StringTable.GetString(840363)
                    Entries(4) = StringTable.GetString(823061)
                End If
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(844446), 0, Entries(1), 0, Entries(2), 0, HeTestKind)
                ' Entries(3) and Entries(4) each fill both of the last two columns, so those two
                ' columns carry the same second and third row text.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(844446), 0, Parameters2.ReportData.VLab(Parameters2.TargetVarIndex), 0, Entries(3), 0, Entries(3), 0, HeTestKind)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, Parameters2.ReportData.VLab(Parameters2.TargetVarIndex), 0, Parameters2.ReportData.VLab(Parameters2.TargetVarIndex), 0, StringTable.GetString(351974), 0, Entries(4), 0, Entries(4), 0, HeTestKind)
                ' Every heading branch ends with ApplyFormatting 0, 0, after the 1, 1 call made
                ' before the section header.
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            Case 4, 5, 6, 14, 15, 16
                ReportPrinter.ApplyTabStops(_rulers(9), HeTestKind)
                ' Arrays hold indexes 0 to 7 and the rows write 1 to 7; columns 1 and 2 get fixed
                ' labels and the loop fills from column 3 upward.
                Parameters = New Object(7) {}
                Options = New Object(7) {}
                Entries = New Object(7) {}
                Attributes = New Object(7) {}
                Attributes(1) = StringTable.GetString(553675)
                Entries(2) = StringTable.GetString(804620)
                Attributes(2) = Parameters2.ReportData.VLab(Parameters2.TargetVarIndex)
                ' PageSize is the column counter: it starts at 2 and is raised before each fill,
                ' so successive values land in columns 3, 4 and onward. With BottomMargin 1 and
                ' Penalty 3, columns 3, 4 and 5 get categories 1 to 3, and columns 6 and 7 stay
                ' Nothing. The arrays end at 7, so the range may span at most five values; an
                ' empty range leaves columns 3 to 7 empty.
                PageSize = 2 : For IterationCount = BottomMargin To Penalty : PageSize = PageSize + 1
                    Parameters(PageSize) = ""
                    ' Types 4, 5 and 6 are below 10 and get one pair of heading strings; types 14,
                    ' 15 and 16 get the other pair.
                    If Parameters2.ModelType < 10 Then
                        Options(PageSize) = StringTable.GetString(844446)
                        Entries(PageSize) = StringTable.GetString(1109435)
                    Else
                        Options(PageSize) = StringTable.GetString(57007)
                        Entries(PageSize) = StringTable.GetString(1109452)
                    End If
                    ' The bottom row names each column after category IterationCount of the first
                    ' category set, Cat(0).
                    Attributes(PageSize) = Parameters2.ReportData.Cat(0).C(IterationCount)
                Next IterationCount
                ' Options(1), Options(2) and Entries(1) are never assigned in this branch, so
                ' those cells go to WriteRow as Nothing.
                ReportPrinter.WriteRow(Options(1), 0, Options(2), 0, Options(3), 0, Options(4), 0, Options(5), 0, Options(6), 0, Options(7), 0, HeTestKind)
                ReportPrinter.WriteRow(Entries(1), 0, Entries(2), 0, Entries(3), 0, Entries(4), 0, Entries(5), 0, Entries(6), 0, Entries(7), 0, HeTestKind)
                ReportPrinter.WriteRow(Attributes(1), 0, Attributes(2), 0, Attributes(3), 0, Attributes(4), 0, Attributes(5), 0, Attributes(6), 0, Attributes(7), 0, HeTestKind)
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            Case 7
                ReportPrinter.ApplyTabStops(_rulers(10), HeTestKind)
                ' This layout has eight columns under _rulers(10) and writes only two rows;
                ' Entries cells 1, 4, 6 and 8 and Attributes cells 4, 6 and 8 stay Nothing.
                Parameters = New Object(8) {}
                Options = New Object(8) {}
                Entries = New Object(8) {}
                Attributes = New Object(8) {}
                Attributes(1) = StringTable.GetString(553675)
                Entries(2) = StringTable.GetString(804620)
                Attributes(2) = Parameters2.ReportData.VLab(Parameters2.TargetVarIndex)
                Entries(3) = StringTable.GetString(803074)
                Attributes(3) = StringTable.GetString(57007)
                Entries(5) = StringTable.GetString(950567)
                Attributes(5) = StringTable.GetString(57007)
                Entries(7) = StringTable.GetString(81903)
                Attributes(7) = StringTable.GetString(864486)
                ReportPrinter.WriteRow(Entries(1), 0, Entries(2), 0, Entries(3), 0, Entries(4), 0, Entries(5), 0, Entries(6), 0, Entries(7), 0, Entries(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Attributes(1), 0, Attributes(2), 0, Attributes(3), 0, Attributes(4), 0, Attributes(5), 0, Attributes(6), 0, Attributes(7), 0, Attributes(8), 0, HeTestKind)
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            Case 8
                ReportPrinter.ApplyTabStops(_rulers(10), HeTestKind)
                Parameters = New Object(8) {}
                Options = New Object(8) {}
                Entries = New Object(8) {}
                Attributes = New Object(8) {}
                Attributes(1) = StringTable.GetString(553675)
                Entries(2) = StringTable.GetString(804620)
                Attributes(2) = Parameters2.ReportData.VLab(Parameters2.TargetVarIndex)
                ' PageSize starts at 1 and rises by 2 before each fill, so the first three values
                ' of the range from RightMargin to Mode go to columns 3, 5 and 7, with columns 4,
                ' 6 and 8 left empty between them. A fourth value would reach index 9, past the
                ' end of the arrays, so the range may span at most three values.
                PageSize = 1 : For IterationCount = RightMargin To Mode : PageSize = PageSize + 2
                    Parameters(PageSize) = ""
                    Options(PageSize) = ""
                    Entries(PageSize) = StringTable.GetString(1109475)
                    ' Each column names the df entry chosen by ActiveIndex(IterationCount) of
                    ' _subModel. A label of up to ten characters is used as it stands; a longer
                    ' one is replaced by a fixed prefix and the index minus Intercept. Subtraction
                    ' binds tighter than &, so ActiveIndex 5 with Intercept 1 gives the prefix
                    ' followed by 4.
                    If Len(Parameters2.ReportData.df(_subModel.ActiveIndex(IterationCount)).Label) <= 10 Then
                        Attributes(PageSize) = Parameters2.ReportData.df(_subModel.ActiveIndex(IterationCount)).Label
                    Else
                        Attributes(PageSize) = StringTable.GetString(2606) & _subModel.ActiveIndex(IterationCount) - Parameters2.ReportData.Intercept
                    End If
                Next IterationCount
                ReportPrinter.WriteRow(Entries(1), 0, Entries(2), 0, Entries(3), 0, Entries(4), 0, Entries(5), 0, Entries(6), 0, Entries(7), 0, Entries(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Attributes(1), 0, Attributes(2), 0, Attributes(3), 0, Attributes(4), 0, Attributes(5), 0, Attributes(6), 0, Attributes(7), 0, Attributes(8), 0, HeTestKind)
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            Case 9
                ReportPrinter.ApplyTabStops(_rulers(10), HeTestKind)
                ' Cases 9 and 10 write three rows of fixed text with no loop. They share columns 1
                ' and 2 with cases 7 and 8, share column 3 with each other, and differ from each
                ' other at columns 5 and 7.
                Options = New Object(8) {}
                Entries = New Object(8) {}
                Attributes = New Object(8) {}
                Attributes(1) = StringTable.GetString(553675)
                Entries(2) = StringTable.GetString(804620)
                Attributes(2) = Parameters2.ReportData.VLab(Parameters2.TargetVarIndex)
                Entries(3) = StringTable.GetString(863917)
                Attributes(3) = StringTable.GetString(863924)
                ' Here columns 5 and 7 share their top and middle strings and differ only in the
                ' bottom row.
                Options(5) = StringTable.GetString(1109488)
                Entries(5) = StringTable.GetString(807881)
                Attributes(5) = StringTable.GetString(1006224)
                Options(7) = StringTable.GetString(1109488)
                Entries(7) = StringTable.GetString(807881)
                Attributes(7) = StringTable.GetString(1109501)
                ReportPrinter.WriteRow(Options(1), 0, Options(2), 0, Options(3), 0, Options(4), 0, Options(5), 0, Options(6), 0, Options(7), 0, Options(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Entries(1), 0, Entries(2), 0, Entries(3), 0, Entries(4), 0, Entries(5), 0, Entries(6), 0, Entries(7), 0, Entries(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Attributes(1), 0, Attributes(2), 0, Attributes(3), 0, Attributes(4), 0, Attributes(5), 0, Attributes(6), 0, Attributes(7), 0, Attributes(8), 0, HeTestKind)
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)

            Case 10
                ReportPrinter.ApplyTabStops(_rulers(10), HeTestKind)
                Options = New Object(8) {}
                Entries = New Object(8) {}
                Attributes = New Object(8) {}
                Attributes(1) = StringTable.GetString(553675)
                Entries(2) = StringTable.GetString(804620)
                Attributes(2) = Parameters2.ReportData.VLab(Parameters2.TargetVarIndex)
                Entries(3) = StringTable.GetString(863917)
                Attributes(3) = StringTable.GetString(863924)
                ' Here columns 5 and 7 share only the middle string; their top and bottom strings
                ' differ.
                Options(5) = StringTable.GetString(950567)
                Entries(5) = StringTable.GetString(247822)
                Attributes(5) = StringTable.GetString(1109514)
                Options(7) = StringTable.GetString(362985)
                Entries(7) = StringTable.GetString(247822)
                Attributes(7) = StringTable.GetString(1109529)
                ReportPrinter.WriteRow(Options(1), 0, Options(2), 0, Options(3), 0, Options(4), 0, Options(5), 0, Options(6), 0, Options(7), 0, Options(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Entries(1), 0, Entries(2), 0, Entries(3), 0, Entries(4), 0, Entries(5), 0, Entries(6), 0, Entries(7), 0, Entries(8), 0, HeTestKind)
                ReportPrinter.WriteRow(Attributes(1), 0, Attributes(2), 0, Attributes(3), 0, Attributes(4), 0, Attributes(5), 0, Attributes(6), 0, Attributes(7), 0, Attributes(8), 0, HeTestKind)
                ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
        End Select

    End Sub

End Class
End Namespace
