' Writes the column header for one of three odds-ratio report sections, and writes it at most once
' per section. A per-section flag in the shared ReportOptions records that the header has been
' written. The header is a title block, a ruler and tab stops built from fixed weights, the
' section title, a blank line, and three stacked rows of seven column captions.
Namespace Reporting
Partial Module OddsRatioCalculator

    ''' <summary>
    ''' Report state is carried through options and report, which both persist between calls. That
    ''' is why a later call for the same sectionType writes nothing.
    ''' </summary>
    Sub WriteSectionTitles(ByVal sectionType As Integer, ByVal index As Integer, ByRef options As CategoryModels.ReportOptions, ByRef boot As BootSettings.BootType, ByRef report As ReportTypes.HeType)
        Dim printHeader As Integer = 0
        Dim rowLabel As String
        Dim valueLabel As String
        Dim columnLabel As String
        Dim title As String = ""
        rowLabel = ""
        valueLabel = ""
        columnLabel = ""
        ' Only sectionType values 0, 1 and 2 pick captions. Each case sets its SectionNPrinted
        ' flag to 1, so a second call with the same type leaves printHeader at 0.
        Select Case sectionType
            Case 0
                If options.Section1Printed = 0 Then
                    title = StringTable.GetString(730853)
                    rowLabel = StringTable.GetString(1194660)
                    valueLabel = StringTable.GetString(1197361)
                    columnLabel = StringTable.GetString(808044)
                    options.Section1Printed = 1
                    printHeader = 1
                End If
            Case 1
                If options.Section2Printed = 0 Then
                    title = StringTable.GetString(732779)
                    rowLabel = StringTable.GetString(1195959)
                    valueLabel = StringTable.GetString(1195970)
                    columnLabel = StringTable.GetString(824648)
                    options.Section2Printed = 1
                    printHeader = 1
                End If
            Case 2
                If options.Section3Printed = 0 Then
                    title = StringTable.GetString(733629)
                    rowLabel = StringTable.GetString(1197158)
                    valueLabel = StringTable.GetString(1197169)
                    columnLabel = StringTable.GetString(237591)
                    options.Section3Printed = 1
                    printHeader = 1
                End If
        End Select
        ' printHeader stays 0 for any other sectionType and for sections already written.
        If printHeader Then
            Dim weights() As Double = {0, 0.5, 2.2, 0.9, 0.9, 0.9, 0.9, 0.9, 0.5, 0.6}
            ReportSettings.PageLayout.OutputWidth = options.OutputWidth
            ReportPrinter.WriteTitleBlock(report)
            ' The ruler is built from the ten weights first, so ApplyTabStops then gets that same
            ' options.Ruler.
            ReportPrinter.ApplyRulerPreset(0, weights, options.Ruler)
            ReportPrinter.ApplyTabStops(options.Ruler, report)
            ' Formatting is switched on here and back off after the third row, bracketing the
            ' title and all caption rows.
            ReportPrinter.ApplyFormatting(report, 1, 1)
            ReportPrinter.WriteSection(title, "", 0, report)
            ReportPrinter.WriteBlankLine(report)
            ' The fifth and sixth captions append options.ConfidenceText, so those column headings
            ' carry the confidence wording.
            ReportPrinter.WriteRow(StringTable.GetString(840363), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, StringTable.GetString(416322) + options.ConfidenceText, 0, StringTable.GetString(416393) + options.ConfidenceText, 0, StringTable.GetString(840363), 0, report)
            ReportPrinter.WriteRow(StringTable.GetString(1195885), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, columnLabel, 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195906), 0, StringTable.GetString(1195921), 0, report)
            ' valueLabel appears under both the fifth and sixth columns, matching the paired
            ' headings written in the first row.
            ReportPrinter.WriteRow(StringTable.GetString(1195938), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, rowLabel, 0, valueLabel, 0, valueLabel, 0, StringTable.GetString(105117), 0, report)
            ReportPrinter.ApplyFormatting(report, 0, 0)
        End If
    End Sub

End Module
End Namespace
