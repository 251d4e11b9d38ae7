' Emits odds-ratio report rows for ten groups of numbered sections, each row controlled by a
' per-section flag on Profile. Every group runs the same sequence. It clears Profile.TableOpen,
' loads the group's flags into the _sectionIndices field and sets Profile.LineCount from them. It
' then calls OddsRatioCalculator.FillReportRow once per nonzero flag, passing that section's
' number. Last, it calls ReportPrinter.WriteSectionBreaks on _heModel if TableOpen is 1. Groups
' run in a fixed source order that is not numeric: 70 to 79, 82 to 84, 87 to 89, 92 to 94, 159 to
' 162, 175 to 178, 127 to 130, 143 to 146, 111 to 114, then 101 to 104.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    ''' <summary>
    ''' Groups run strictly one after another, and each group sets TableOpen and LineCount before
    ''' its first FillReportRow call, so every row call receives Profile with the values for its own
    ''' group.
    ''' </summary>
    Private Sub RunChecks()
        ' Fixed offset added to every group's LineCount; for a group whose flags SumElements
        ' totals to 3, the count becomes 8 + 3 = 11.
        Dim nSkip As Integer = 8
        Dim reportId As Integer

        ' Reset before each group. Within this method, only the FillReportRow calls, which receive
        ' Profile, sit between this reset and the check for 1 at the group's end. A group whose
        ' flags are all zero makes no calls, so TableOpen stays 0 and no section breaks are
        ' written for it.
        Profile.TableOpen = 0
        ' The array lists 76 and 77 ahead of 70 to 75, matching the If blocks below, so this
        ' group's rows come out in that order rather than by number. The field is replaced for
        ' each group, so after the method it holds the flags of the last group, 101 to 104.
        _sectionIndices = New Integer() {Profile.Section76, Profile.Section77, Profile.Section70, Profile.Section71, Profile.Section72, Profile.Section73, Profile.Section74, Profile.Section75, Profile.Section78, Profile.Section79}
        ' LineCount is built from the flag values through SumElements, while the If tests below
        ' only ask for nonzero. A flag other than 1 still yields a single row but may change the
        ' count by its own value.
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        ' Each literal passed as reportId matches the number in the flag's name that guards it;
        ' keep the two in step when adding or moving a section.
        If Profile.Section76 <> 0 Then
            reportId = 76
            ' The same _bootModel and _heModel go to every row call, so only reportId and whatever
            ' Profile holds at that moment differ from one call to the next.
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section77 <> 0 Then
            reportId = 77
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section70 <> 0 Then
            reportId = 70
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section71 <> 0 Then
            reportId = 71
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section72 <> 0 Then
            reportId = 72
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section73 <> 0 Then
            reportId = 73
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section74 <> 0 Then
            reportId = 74
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section75 <> 0 Then
            reportId = 75
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section78 <> 0 Then
            reportId = 78
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section79 <> 0 Then
            reportId = 79
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        ' WriteSectionBreaks receives only _heModel, not Profile, and runs at most once per group,
        ' after all of that group's rows.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        '================================================================
        Profile.TableOpen = 0
        ' Three-section group; if SumElements totals the flags, all three set to 1 give LineCount
        ' = 8 + 3 = 11.
        _sectionIndices = New Integer() {Profile.Section82, Profile.Section83, Profile.Section84}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section82 <> 0 Then
            reportId = 82
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section83 <> 0 Then
            reportId = 83
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section84 <> 0 Then
            reportId = 84
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        ' Same closing rule as the first group: breaks only if a row call left TableOpen at 1.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        '================================================================
        Profile.TableOpen = 0
        ' Another three-section group, 87 to 89, with the same reset, count, fill and break steps.
        _sectionIndices = New Integer() {Profile.Section87, Profile.Section88, Profile.Section89}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section87 <> 0 Then
            reportId = 87
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section88 <> 0 Then
            reportId = 88
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section89 <> 0 Then
            reportId = 89
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        '================================================================
        Profile.TableOpen = 0
        ' Three-section group for 92 to 94; its rows follow 87 to 89 in the output.
        _sectionIndices = New Integer() {Profile.Section92, Profile.Section93, Profile.Section94}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section92 <> 0 Then
            reportId = 92
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section93 <> 0 Then
            reportId = 93
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section94 <> 0 Then
            reportId = 94
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        '=================================================================
        Profile.TableOpen = 0
        ' From here each group has four sections. Ids jump to 159 to 162 before later groups drop
        ' back to lower numbers, because output follows this source order.
        _sectionIndices = New Integer() {Profile.Section159, Profile.Section160, Profile.Section161, Profile.Section162}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section159 <> 0 Then
            reportId = 159
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section160 <> 0 Then
            reportId = 160
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section161 <> 0 Then
            reportId = 161
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section162 <> 0 Then
            reportId = 162
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        ' Breaks for 159 to 162 are written before any row of the next group starts.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        Profile.TableOpen = 0
        ' Four-section group; with flags 1, 0, 1, 1 and SumElements totaling them, LineCount is 8
        ' + 3 = 11 and three rows are filled, skipping 176.
        _sectionIndices = New Integer() {Profile.Section175, Profile.Section176, Profile.Section177, Profile.Section178}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section175 <> 0 Then
            reportId = 175
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section176 <> 0 Then
            reportId = 176
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section177 <> 0 Then
            reportId = 177
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section178 <> 0 Then
            reportId = 178
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        Profile.TableOpen = 0
        ' Group 127 to 130 runs after the higher-numbered groups above, so its rows appear after
        ' theirs.
        _sectionIndices = New Integer() {Profile.Section127, Profile.Section128, Profile.Section129, Profile.Section130}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section127 <> 0 Then
            reportId = 127
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section128 <> 0 Then
            reportId = 128
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section129 <> 0 Then
            reportId = 129
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section130 <> 0 Then
            reportId = 130
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        Profile.TableOpen = 0
        ' Group 143 to 146 follows the same reset, count, fill and break pattern.
        _sectionIndices = New Integer() {Profile.Section143, Profile.Section144, Profile.Section145, Profile.Section146}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section143 <> 0 Then
            reportId = 143
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section144 <> 0 Then
            reportId = 144
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section145 <> 0 Then
            reportId = 145
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section146 <> 0 Then
            reportId = 146
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        Profile.TableOpen = 0
        ' Group 111 to 114 comes after 143 to 146 in the output.
        _sectionIndices = New Integer() {Profile.Section111, Profile.Section112, Profile.Section113, Profile.Section114}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section111 <> 0 Then
            reportId = 111
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section112 <> 0 Then
            reportId = 112
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section113 <> 0 Then
            reportId = 113
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section114 <> 0 Then
            reportId = 114
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        Profile.TableOpen = 0
        ' Last group, 101 to 104; its flags are what _sectionIndices still holds when the method
        ' ends.
        _sectionIndices = New Integer() {Profile.Section101, Profile.Section102, Profile.Section103, Profile.Section104}
        Profile.LineCount = nSkip + SumElements(_sectionIndices)
        If Profile.Section101 <> 0 Then
            reportId = 101
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section102 <> 0 Then
            reportId = 102
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section103 <> 0 Then
            reportId = 103
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        If Profile.Section104 <> 0 Then
            reportId = 104
            Reporting.OddsRatioCalculator.FillReportRow(reportId, Profile, _bootModel, _heModel)
        End If
        ' Final break check; this method does not reset TableOpen again before returning, so it
        ' keeps whatever the last group's calls left.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

    End Sub
End Class
End Namespace
