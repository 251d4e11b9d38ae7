Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    ''' <summary>
    ''' Reads element 0 at fixed record indexes, so Records must reach index 471 and each
    ''' ParagraphValues must hold at least one item, or the lookup throws. CInt rounds fractions,
    ''' halves to even, and throws OverflowException outside the Integer range.
    ''' </summary>
    Private Sub ReadPrimaryValues()
        ' Only a zero switch selects the Default fields; any other value, negative included, sends
        ' the same six records to the Alternate fields. The set not chosen is left untouched, so
        ' it keeps whatever the profile already held.
        If Records(415).ParagraphValues(0) = 0 Then
            Profile.PrimaryFirstDefault1 = CInt(Records(344).ParagraphValues(0))
            Profile.PrimaryFirstDefault2 = CInt(Records(345).ParagraphValues(0))
            Profile.PrimaryFirstDefault3 = CInt(Records(346).ParagraphValues(0))
            Profile.PrimaryFirstDefault4 = CInt(Records(347).ParagraphValues(0))
            Profile.PrimaryFirstDefault5 = CInt(Records(348).ParagraphValues(0))
            Profile.PrimaryFirstDefault6 = CInt(Records(349).ParagraphValues(0))
        Else
            Profile.PrimaryFirstAlternate1 = CInt(Records(344).ParagraphValues(0))
            Profile.PrimaryFirstAlternate2 = CInt(Records(345).ParagraphValues(0))
            Profile.PrimaryFirstAlternate3 = CInt(Records(346).ParagraphValues(0))
            Profile.PrimaryFirstAlternate4 = CInt(Records(347).ParagraphValues(0))
            Profile.PrimaryFirstAlternate5 = CInt(Records(348).ParagraphValues(0))
            Profile.PrimaryFirstAlternate6 = CInt(Records(349).ParagraphValues(0))
        End If
        ' Same switch rule, with record 461 routing records 354 to 359.
        If Records(461).ParagraphValues(0) = 0 Then
            Profile.PrimarySecondDefault1 = CInt(Records(354).ParagraphValues(0))
            Profile.PrimarySecondDefault2 = CInt(Records(355).ParagraphValues(0))
            Profile.PrimarySecondDefault3 = CInt(Records(356).ParagraphValues(0))
            Profile.PrimarySecondDefault4 = CInt(Records(357).ParagraphValues(0))
            Profile.PrimarySecondDefault5 = CInt(Records(358).ParagraphValues(0))
            Profile.PrimarySecondDefault6 = CInt(Records(359).ParagraphValues(0))
        Else
            Profile.PrimarySecondAlternate1 = CInt(Records(354).ParagraphValues(0))
            Profile.PrimarySecondAlternate2 = CInt(Records(355).ParagraphValues(0))
            Profile.PrimarySecondAlternate3 = CInt(Records(356).ParagraphValues(0))
            Profile.PrimarySecondAlternate4 = CInt(Records(357).ParagraphValues(0))
            Profile.PrimarySecondAlternate5 = CInt(Records(358).ParagraphValues(0))
            Profile.PrimarySecondAlternate6 = CInt(Records(359).ParagraphValues(0))
        End If
        ' The third group carries four values, records 364 to 367, not six.
        If Records(471).ParagraphValues(0) = 0 Then
            Profile.PrimaryThirdDefault1 = CInt(Records(364).ParagraphValues(0))
            Profile.PrimaryThirdDefault2 = CInt(Records(365).ParagraphValues(0))
            Profile.PrimaryThirdDefault3 = CInt(Records(366).ParagraphValues(0))
            Profile.PrimaryThirdDefault4 = CInt(Records(367).ParagraphValues(0))
        Else
            Profile.PrimaryThirdAlternate1 = CInt(Records(364).ParagraphValues(0))
            Profile.PrimaryThirdAlternate2 = CInt(Records(365).ParagraphValues(0))
            Profile.PrimaryThirdAlternate3 = CInt(Records(366).ParagraphValues(0))
            Profile.PrimaryThirdAlternate4 = CInt(Records(367).ParagraphValues(0))
        End If
    End Sub

    ''' <summary>
    ''' Needs Records up to index 473, the highest index read here; the same CInt rounding and
    ''' overflow rules apply.
    ''' </summary>
    Private Sub ReadSecondaryValues()
        ' Record 417 is a switch of its own, separate from the primary switches; zero fills
        ' Default and anything else fills Alternate.
        If Records(417).ParagraphValues(0) = 0 Then
            Profile.SecondaryFirstDefault1 = CInt(Records(196).ParagraphValues(0))
            Profile.SecondaryFirstDefault2 = CInt(Records(197).ParagraphValues(0))
            Profile.SecondaryFirstDefault3 = CInt(Records(198).ParagraphValues(0))
            Profile.SecondaryFirstDefault4 = CInt(Records(199).ParagraphValues(0))
            Profile.SecondaryFirstDefault5 = CInt(Records(200).ParagraphValues(0))
            Profile.SecondaryFirstDefault6 = CInt(Records(201).ParagraphValues(0))
        Else
            Profile.SecondaryFirstAlternate1 = CInt(Records(196).ParagraphValues(0))
            Profile.SecondaryFirstAlternate2 = CInt(Records(197).ParagraphValues(0))
            Profile.SecondaryFirstAlternate3 = CInt(Records(198).ParagraphValues(0))
            Profile.SecondaryFirstAlternate4 = CInt(Records(199).ParagraphValues(0))
            Profile.SecondaryFirstAlternate5 = CInt(Records(200).ParagraphValues(0))
            Profile.SecondaryFirstAlternate6 = CInt(Records(201).ParagraphValues(0))
        End If
        If Records(467).ParagraphValues(0) = 0 Then
            Profile.SecondarySecondDefault1 = CInt(Records(307).ParagraphValues(0))
            Profile.SecondarySecondDefault2 = CInt(Records(308).ParagraphValues(0))
            Profile.SecondarySecondDefault3 = CInt(Records(309).ParagraphValues(0))
            Profile.SecondarySecondDefault4 = CInt(Records(310).ParagraphValues(0))
            Profile.SecondarySecondDefault5 = CInt(Records(311).ParagraphValues(0))
            Profile.SecondarySecondDefault6 = CInt(Records(312).ParagraphValues(0))
        Else
            Profile.SecondarySecondAlternate1 = CInt(Records(307).ParagraphValues(0))
            Profile.SecondarySecondAlternate2 = CInt(Records(308).ParagraphValues(0))
            Profile.SecondarySecondAlternate3 = CInt(Records(309).ParagraphValues(0))
            Profile.SecondarySecondAlternate4 = CInt(Records(310).ParagraphValues(0))
            Profile.SecondarySecondAlternate5 = CInt(Records(311).ParagraphValues(0))
            Profile.SecondarySecondAlternate6 = CInt(Records(312).ParagraphValues(0))
        End If
        ' Four values again, records 317 to 320.
        If Records(473).ParagraphValues(0) = 0 Then
            Profile.SecondaryThirdDefault1 = CInt(Records(317).ParagraphValues(0))
            Profile.SecondaryThirdDefault2 = CInt(Records(318).ParagraphValues(0))
            Profile.SecondaryThirdDefault3 = CInt(Records(319).ParagraphValues(0))
            Profile.SecondaryThirdDefault4 = CInt(Records(320).ParagraphValues(0))
        Else
            Profile.SecondaryThirdAlternate1 = CInt(Records(317).ParagraphValues(0))
            Profile.SecondaryThirdAlternate2 = CInt(Records(318).ParagraphValues(0))
            Profile.SecondaryThirdAlternate3 = CInt(Records(319).ParagraphValues(0))
            Profile.SecondaryThirdAlternate4 = CInt(Records(320).ParagraphValues(0))
        End If
    End Sub

    ''' <summary>
    ''' There is no switch here, so every base field is overwritten on each call.
    ''' </summary>
    Private Sub LoadBaseStats()
        Profile.BaseValue1 = CInt(Records(193).ParagraphValues(0))
        Profile.BaseValue2 = CInt(Records(194).ParagraphValues(0))
        Profile.BaseValue3 = CInt(Records(195).ParagraphValues(0))
        ' After records 193 to 195 the list jumps back to records 61 to 63, so field numbers
        ' follow this list, not ascending record order.
        Profile.BaseValue4 = CInt(Records(61).ParagraphValues(0))
        Profile.BaseValue5 = CInt(Records(62).ParagraphValues(0))
        Profile.BaseValue6 = CInt(Records(63).ParagraphValues(0))
        Profile.BaseValue7 = CInt(Records(289).ParagraphValues(0))
        Profile.BaseValue8 = CInt(Records(290).ParagraphValues(0))
        Profile.BaseValue9 = CInt(Records(291).ParagraphValues(0))
        Profile.BaseValue10 = CInt(Records(292).ParagraphValues(0))
        Profile.BaseValue11 = CInt(Records(293).ParagraphValues(0))
        Profile.BaseValue12 = CInt(Records(294).ParagraphValues(0))
        ' Records 295 to 297 are skipped, so BaseValue13 comes from record 298, not 295.
        Profile.BaseValue13 = CInt(Records(298).ParagraphValues(0))
        Profile.BaseValue14 = CInt(Records(299).ParagraphValues(0))
        Profile.BaseValue15 = CInt(Records(300).ParagraphValues(0))
        Profile.BaseValue16 = CInt(Records(301).ParagraphValues(0))
    End Sub

End Class
End Namespace
