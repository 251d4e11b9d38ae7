' Builds a report out of ten sections of numbered items, where each item is switched on or off by
' a ShowItemN flag on Profile. Every section follows the same sequence. It clears
' Profile.TableOpen and copies the section's flags into an Integer array stored in
' _sectionIndices. It sets Profile.TableRows from that array and calls
' Reporting.OddsRatioCalculator.FillReportRow once per non-zero flag. Finally it calls
' Reporting.ReportPrinter.WriteSectionBreaks(_heModel) if TableOpen ended at 1. Profile carries
' TableOpen and TableRows between this method and the calls it makes. The sections run in a fixed,
' non-numeric order: items 1-10, 11-22, 23-29, 30-36, 147-152, 163-168, 115-120, 131-136, 37-42,
' 55-60.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014
    ''' <summary>
    ''' Takes no arguments and returns nothing. Every row uses the Profile, _bootModel and _heModel
    ''' held at call time. Item numbers that appear in none of the ten sections, such as 43 to 54 or
    ''' 61 to 114, are never passed to FillReportRow by this method.
    ''' </summary>
    Private Sub EvaluateGroups()
        ' Fixed allowance added to every section's count. With rowBase 8, a SumElements result of
        ' 3 gives TableRows = 8 + 3 = 11. The same 8 applies to every section regardless of how
        ' many flags it has.
        Dim rowBase As Integer = 8

        ' Resetting TableOpen at the start of each section means a 1 seen at the section's end
        ' cannot be left over from an earlier section. Nothing in this method sets it to 1, so
        ' only the FillReportRow calls in between can raise it.
        Profile.TableOpen = 0
        ' Ten slots (upper bound 9) hold this section's flags in the same order as the calls
        ' below, with items 7 and 6 placed ahead of 1 to 5.
        Dim items1(9) As Integer
        items1(0) = Profile.ShowItem7
        items1(1) = Profile.ShowItem6
        items1(2) = Profile.ShowItem1
        items1(3) = Profile.ShowItem2
        items1(4) = Profile.ShowItem3
        items1(5) = Profile.ShowItem4
        items1(6) = Profile.ShowItem5
        items1(7) = Profile.ShowItem8
        items1(8) = Profile.ShowItem9
        items1(9) = Profile.ShowItem10
        ' _sectionIndices is a class field and is replaced for every section. Arrays are reference
        ' types, so this stores the array itself rather than a copy of its values.
        _sectionIndices = items1
        ' TableRows is set before any row of the section is filled. Each FillReportRow call
        ' receives Profile, so it sees this section's count rather than the previous section's.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        ' One variable is reused for every call. It only ever holds the literal item number of the
        ' flag just tested, and it matches that flag's numeric suffix.
        Dim itemId As Integer
        ' Any non-zero flag value counts as shown, not just 1. A zero flag skips the call
        ' entirely, along with anything that call could have done to TableOpen.
        If Profile.ShowItem7 <> 0 Then
            itemId = 7
            ' Calls run strictly in this source order, which matches the array above. Reordering
            ' these blocks changes the order of the calls but not the TableRows value already set.
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem6 <> 0 Then
            itemId = 6
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem1 <> 0 Then
            itemId = 1
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem2 <> 0 Then
            itemId = 2
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem3 <> 0 Then
            itemId = 3
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem4 <> 0 Then
            itemId = 4
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem5 <> 0 Then
            itemId = 5
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem8 <> 0 Then
            itemId = 8
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem9 <> 0 Then
            itemId = 9
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem10 <> 0 Then
            itemId = 10
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' If every flag is 0, no FillReportRow call runs, TableOpen stays 0 and no break is
        ' written. The test is for exactly 1, so any other value left in TableOpen also skips the
        ' break.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Second section: items 11 to 22, in plain numeric order.
        Profile.TableOpen = 0
        ' Twelve slots (upper bound 11), the largest section in this method, so its TableRows is 8
        ' plus the SumElements result over twelve flags.
        Dim items2(11) As Integer
        items2(0) = Profile.ShowItem11
        items2(1) = Profile.ShowItem12
        items2(2) = Profile.ShowItem13
        items2(3) = Profile.ShowItem14
        items2(4) = Profile.ShowItem15
        items2(5) = Profile.ShowItem16
        items2(6) = Profile.ShowItem17
        items2(7) = Profile.ShowItem18
        items2(8) = Profile.ShowItem19
        items2(9) = Profile.ShowItem20
        items2(10) = Profile.ShowItem21
        items2(11) = Profile.ShowItem22
        ' The field now refers to this section's array and no longer to the first section's.
        _sectionIndices = items2
        ' Recomputed from this section's flags alone; the first section's count is overwritten
        ' rather than added to.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        ' Each block reads the flag property again instead of the array element. The two agree as
        ' long as the ShowItem properties do not change between the copy above and this test.
        If Profile.ShowItem11 <> 0 Then
            itemId = 11
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem12 <> 0 Then
            itemId = 12
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem13 <> 0 Then
            itemId = 13
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem14 <> 0 Then
            itemId = 14
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem15 <> 0 Then
            itemId = 15
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem16 <> 0 Then
            itemId = 16
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem17 <> 0 Then
            itemId = 17
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem18 <> 0 Then
            itemId = 18
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem19 <> 0 Then
            itemId = 19
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem20 <> 0 Then
            itemId = 20
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem21 <> 0 Then
            itemId = 21
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem22 <> 0 Then
            itemId = 22
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Closes the second section. The value tested is whatever the calls for items 11 to 22
        ' left in TableOpen.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Third section covers items 23 to 29.
        Profile.TableOpen = 0
        ' Seven slots (upper bound 6) for items 23 to 29.
        Dim items3(6) As Integer
        items3(0) = Profile.ShowItem23
        items3(1) = Profile.ShowItem24
        items3(2) = Profile.ShowItem25
        items3(3) = Profile.ShowItem26
        items3(4) = Profile.ShowItem27
        items3(5) = Profile.ShowItem28
        items3(6) = Profile.ShowItem29
        _sectionIndices = items3
        ' A SumElements result of 0 for this array leaves TableRows at exactly rowBase, 8, even
        ' though no row of the section will be filled.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem23 <> 0 Then
            itemId = 23
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem24 <> 0 Then
            itemId = 24
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem25 <> 0 Then
            itemId = 25
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem26 <> 0 Then
            itemId = 26
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem27 <> 0 Then
            itemId = 27
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem28 <> 0 Then
            itemId = 28
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem29 <> 0 Then
            itemId = 29
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' A break is written only when a call in this section left TableOpen at 1. A section with
        ' no shown items adds nothing to the output here.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Fourth section: items 30 to 36, again seven flags.
        Profile.TableOpen = 0
        Dim items4(6) As Integer
        items4(0) = Profile.ShowItem30
        items4(1) = Profile.ShowItem31
        items4(2) = Profile.ShowItem32
        items4(3) = Profile.ShowItem33
        items4(4) = Profile.ShowItem34
        items4(5) = Profile.ShowItem35
        items4(6) = Profile.ShowItem36
        ' Only this array's seven flags feed the next TableRows value. Flags from earlier sections
        ' have no effect on it.
        _sectionIndices = items4
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem30 <> 0 Then
            itemId = 30
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem31 <> 0 Then
            itemId = 31
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem32 <> 0 Then
            itemId = 32
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem33 <> 0 Then
            itemId = 33
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem34 <> 0 Then
            itemId = 34
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem35 <> 0 Then
            itemId = 35
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem36 <> 0 Then
            itemId = 36
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' The break check runs after the last item of the section, so any break comes after all of
        ' that section's rows.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Fifth section jumps to items 147 to 152. From here on, each section has six flags (upper
        ' bound 5).
        Profile.TableOpen = 0
        Dim items5(5) As Integer
        ' Array positions and the literal itemId values below are kept paired by hand, with no
        ' shared table linking them. Adding an item means changing the array size, adding an
        ' element and adding an If block with a matching number, all together.
        items5(0) = Profile.ShowItem147
        items5(1) = Profile.ShowItem148
        items5(2) = Profile.ShowItem149
        items5(3) = Profile.ShowItem150
        items5(4) = Profile.ShowItem151
        items5(5) = Profile.ShowItem152
        _sectionIndices = items5
        ' Same count rule as the earlier sections: 8 plus the SumElements result for these six
        ' flags.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem147 <> 0 Then
            itemId = 147
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem148 <> 0 Then
            itemId = 148
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem149 <> 0 Then
            itemId = 149
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem150 <> 0 Then
            itemId = 150
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem151 <> 0 Then
            itemId = 151
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem152 <> 0 Then
            itemId = 152
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Ends the 147 to 152 group; TableOpen is cleared again at the next line before the next
        ' group begins.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Sixth section: items 163 to 168, which come before 115 to 120 in call order.
        Profile.TableOpen = 0
        Dim items6(5) As Integer
        items6(0) = Profile.ShowItem163
        items6(1) = Profile.ShowItem164
        items6(2) = Profile.ShowItem165
        items6(3) = Profile.ShowItem166
        items6(4) = Profile.ShowItem167
        items6(5) = Profile.ShowItem168
        _sectionIndices = items6
        ' Set before items 163 to 168 are filled, following the same ordering rule as every other
        ' section.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem163 <> 0 Then
            itemId = 163
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem164 <> 0 Then
            itemId = 164
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem165 <> 0 Then
            itemId = 165
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem166 <> 0 Then
            itemId = 166
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem167 <> 0 Then
            itemId = 167
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem168 <> 0 Then
            itemId = 168
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Ends the 163 to 168 group under the same TableOpen test.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Seventh section: items 115 to 120.
        Profile.TableOpen = 0
        Dim items7(5) As Integer
        items7(0) = Profile.ShowItem115
        items7(1) = Profile.ShowItem116
        items7(2) = Profile.ShowItem117
        items7(3) = Profile.ShowItem118
        items7(4) = Profile.ShowItem119
        items7(5) = Profile.ShowItem120
        _sectionIndices = items7
        ' The six flags for 115 to 120 decide this section's count independently of the
        ' higher-numbered groups already processed.
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem115 <> 0 Then
            itemId = 115
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem116 <> 0 Then
            itemId = 116
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem117 <> 0 Then
            itemId = 117
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem118 <> 0 Then
            itemId = 118
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem119 <> 0 Then
            itemId = 119
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem120 <> 0 Then
            itemId = 120
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Ends the 115 to 120 group.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Eighth section: items 131 to 136.
        Profile.TableOpen = 0
        Dim items8(5) As Integer
        items8(0) = Profile.ShowItem131
        items8(1) = Profile.ShowItem132
        items8(2) = Profile.ShowItem133
        items8(3) = Profile.ShowItem134
        items8(4) = Profile.ShowItem135
        items8(5) = Profile.ShowItem136
        _sectionIndices = items8
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem131 <> 0 Then
            itemId = 131
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem132 <> 0 Then
            itemId = 132
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem133 <> 0 Then
            itemId = 133
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem134 <> 0 Then
            itemId = 134
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem135 <> 0 Then
            itemId = 135
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem136 <> 0 Then
            itemId = 136
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Ends the 131 to 136 group. TableOpen from this group is discarded by the reset that
        ' follows.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Ninth section returns to low item numbers, 37 to 42, after the groups numbered above
        ' 100.
        Profile.TableOpen = 0
        Dim items9(5) As Integer
        items9(0) = Profile.ShowItem37
        items9(1) = Profile.ShowItem38
        items9(2) = Profile.ShowItem39
        items9(3) = Profile.ShowItem40
        items9(4) = Profile.ShowItem41
        items9(5) = Profile.ShowItem42
        _sectionIndices = items9
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        ' Item 37 is the first call of this section, matching position 0 of the array above.
        If Profile.ShowItem37 <> 0 Then
            itemId = 37
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem38 <> 0 Then
            itemId = 38
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem39 <> 0 Then
            itemId = 39
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem40 <> 0 Then
            itemId = 40
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem41 <> 0 Then
            itemId = 41
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem42 <> 0 Then
            itemId = 42
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' Ends the 37 to 42 group.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)

        ' Last section: items 55 to 60.
        Profile.TableOpen = 0
        Dim items10(5) As Integer
        items10(0) = Profile.ShowItem55
        items10(1) = Profile.ShowItem56
        items10(2) = Profile.ShowItem57
        items10(3) = Profile.ShowItem58
        items10(4) = Profile.ShowItem59
        items10(5) = Profile.ShowItem60
        ' This is the final assignment, so the array for items 55 to 60 is what _sectionIndices
        ' holds once the method returns.
        _sectionIndices = items10
        Profile.TableRows = rowBase + SumElements(_sectionIndices)
        If Profile.ShowItem55 <> 0 Then
            itemId = 55
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem56 <> 0 Then
            itemId = 56
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem57 <> 0 Then
            itemId = 57
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem58 <> 0 Then
            itemId = 58
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem59 <> 0 Then
            itemId = 59
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        If Profile.ShowItem60 <> 0 Then
            itemId = 60
            Reporting.OddsRatioCalculator.FillReportRow(itemId, Profile, _bootModel, _heModel)
        End If
        ' The final break follows the same exact-1 rule. The method then returns with TableRows
        ' holding the last section's count and TableOpen holding whatever the last calls left.
        If Profile.TableOpen = 1 Then Reporting.ReportPrinter.WriteSectionBreaks(_heModel)
    End Sub

End Class
End Namespace
