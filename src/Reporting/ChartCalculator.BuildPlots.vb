' Writes the report's plot sections: it appends heading notes, then follows one of two layout
' modes chosen by CombinationCount, with 2 putting all plots on one page and 1 giving each layout
' its own page. In the one-page mode, each enabled plot type is built under group 1 and a single
' picture section covers them. Then, for each layout from 1 to BraceCount, a row-range label is
' composed into InputPath and per-layout sections are written. Shared fields such as GirderCount,
' OutputPath, InputPath and the SectionElement flags must be set before each call that writes a
' section. Section slots are reserved last, after every section exists.
Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator

    Private Sub BuildPlots()
        Dim S() As String

        ' Cleared first so that no page-break state from an earlier report carries into the first
        ' section written here.
        ReportSettings.PageLayout.PageBreakFlag = 0
        '---------------------------- Start Formatting ----------------------------
        '   Report Headings
        NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(33))

        NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(46))


        '      ------------------------ Execute Analysis  --------------------------
        If CombinationCount = 2 Then  ' all plots on one page

            ' Each enabled plot type builds its lines under GirderCount 1, the group the first
            ' picture section reports.
            If Parameters.ShowXBARplot <> 0 Then
                GirderCount = 1
                Call BuildChartLines()
            End If
            If Parameters.ShowRplot <> 0 Then
                GirderCount = 1
                Call BuildPlotLines()
            End If

            ' Reset to 1 whether or not either plot ran, so the group 1 picture section below
            ' always sees group 1.
            GirderCount = 1
            ' A picture section is written only when group 1 has a positive segment count; zero or
            ' negative skips it.
            If (SegmentRows(1) > 0) Then

                NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(138))

                SectionElement.PictureSizeFlag = 1
                ' With InputType 1, the label is a row range built from ChartRows First and Last,
                ' and OutputFormat is added only when RowKeepMethod is nonzero; any other input
                ' type uses OutputFormat alone.
                If (Parameters.InputType = 1) Then
                    If (Parameters.CalcRows.RowKeepMethod = 0) Then
                        OutputPath = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last
                    Else
                        OutputPath = StringTable.GetString(987166) & Parameters.ChartRows.First & StringTable.GetString(920361) & Parameters.ChartRows.Last & OutputFormat
                    End If
                Else
                    OutputPath = OutputFormat
                End If
                ' These SectionElement flags are read by WritePictureSection, so they must be set
                ' before the call.
                SectionElement.FirstSectionTitle = 1
                Call ReportPrinter.WritePictureSection(SegmentRows(1), WarningMessages(129) & OutputPath, 129, 130, 7, ElementLabels, SectionListCount, WarningMessages, _rulers, SectionList, SectionElement)
            End If
        End If

        For LayoutRows = 1 To BraceCount

            ' In separate-pages mode, the label is rebuilt for each layout from that layout's
            ' rFirst and RLast entries.
            If (CombinationCount = 1) Then  ' separate pages
                If (Parameters.InputType = 1) Then
                    If (Parameters.CalcRows.RowKeepMethod = 0) Then
                        '  Use existing row number
                        InputPath = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(LayoutRows) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(LayoutRows)
                    Else
                        '  Use new row number
                        InputPath = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(LayoutRows) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(LayoutRows) & OutputFormat
                    End If
                ElseIf (Parameters.StageType = 1) Then
                    ' The layout number is appended, so layout 3 ends in "3".
                    InputPath = OutputFormat & StringTable.GetString(920774) & LayoutRows
                Else
                    InputPath = OutputFormat
                End If
                ' A chart section is written only when LayoutColumns is nonzero.
                If (LayoutColumns <> 0) Then Call WriteChartSection()

            End If

            ' Set to 2 on every pass in either mode, so group 2 governs the per-layout sections.
            GirderCount = 2

            If (CombinationCount = 2) Then  ' all plots on one page
                If (Parameters.InputType = 1) Then
                    If (Parameters.CalcRows.RowKeepMethod = 0) Then
                        '  Use existing row number
                        InputPath = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(LayoutRows) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(LayoutRows)
                    Else
                        '  Use new row number
                        InputPath = StringTable.GetString(987166) & Parameters.CalcRows.rFirst(LayoutRows) & StringTable.GetString(920361) & Parameters.CalcRows.RLast(LayoutRows) & OutputFormat
                    End If
                ElseIf (Parameters.StageType = 1) Then
                    InputPath = OutputFormat & StringTable.GetString(920774) & LayoutRows
                Else
                    InputPath = OutputFormat
                End If

                If (SegmentRows(2) > 0) Then

                    NoteWriter.AppendText(Panel.RichTextBox_Notes, WarningMessages(138))


                    SectionElement.PictureSizeFlag = 1
                    ' ReDim S(1) gives indices 0 and 1, and only index 1 is filled, which keeps
                    ' the one-based label layout.
                    ReDim S(1)

                    ' Only layouts up to SegmentRows(2) get a picture, so a value of 3 with
                    ' BraceCount 5 writes pictures for layouts 1 to 3.
                    If (SegmentRows(2) >= LayoutRows) Then
                        S(1) = NodeLabels(LayoutRows)
                        SectionElement.FirstSectionTitle = 1
                        Call ReportPrinter.WritePictureSection(1, WarningMessages(131) & InputPath, 131, 132, 7, S, SectionListCount, WarningMessages, _rulers, SectionList, SectionElement)
                    End If
                End If
                If (LayoutSpacing <> 0) Then Call WriteExceptionRows()

            End If
        Next LayoutRows

        ' Runs after the loop so the reservation takes in every section written above.
        Call ReportPrinter.ReserveSectionSlots(PlotStep, SectionListCount, SectionList, WarningMessages)

    End Sub

End Class
End Namespace
