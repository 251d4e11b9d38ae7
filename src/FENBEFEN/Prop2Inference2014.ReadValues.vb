' Copies numbered entries of Records into Profile fields, converting the first ParagraphValues
' element of each entry with CInt. LoadBaseStats writes its fields unconditionally.
' ReadPrimaryValues and ReadSecondaryValues first test a selector entry for each group, then send
' the same source entries into one of two field sets whose numbers differ by 16, and leave the
' other set unchanged. The three methods write disjoint fields and read nothing back from Profile,
' so their call order does not change the result.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    ''' <summary>
    ''' Each of the three groups has its own selector entry: 415, 461 and 471. A selector of exactly
    ''' zero sends values to the lower-numbered fields, and any other value sends them to the fields
    ''' 16 higher. For example, with entry 415 at 0, entry 344 lands in ShowItem147; with it at 1,
    ''' entry 344 lands in ShowItem163 and ShowItem147 keeps its earlier value.
    ''' </summary>
    Private Sub ReadPrimaryValues()
        ' The test uses the raw value, not the CInt result. If the value can be fractional, 0.4
        ' takes the Else branch even though CInt would give 0.
        If Records(415).ParagraphValues(0) = 0 Then
            ' CInt rounds fractional values to the nearest integer, with halves going to the even
            ' neighbour, so 2.5 gives 2 and 3.5 gives 4. Values outside the Int32 range raise
            ' OverflowException, which stops the method with the earlier fields already written.
            Profile.ShowItem147 = CInt(Records(344).ParagraphValues(0))
            Profile.ShowItem148 = CInt(Records(345).ParagraphValues(0))
            Profile.ShowItem149 = CInt(Records(346).ParagraphValues(0))
            Profile.ShowItem150 = CInt(Records(347).ParagraphValues(0))
            Profile.ShowItem151 = CInt(Records(348).ParagraphValues(0))
            Profile.ShowItem152 = CInt(Records(349).ParagraphValues(0))
        Else
            Profile.ShowItem163 = CInt(Records(344).ParagraphValues(0))
            Profile.ShowItem164 = CInt(Records(345).ParagraphValues(0))
            Profile.ShowItem165 = CInt(Records(346).ParagraphValues(0))
            Profile.ShowItem166 = CInt(Records(347).ParagraphValues(0))
            Profile.ShowItem167 = CInt(Records(348).ParagraphValues(0))
            Profile.ShowItem168 = CInt(Records(349).ParagraphValues(0))
        End If
        If Records(461).ParagraphValues(0) = 0 Then
            Profile.Report153 = CInt(Records(354).ParagraphValues(0))
            Profile.Report154 = CInt(Records(355).ParagraphValues(0))
            Profile.Report155 = CInt(Records(356).ParagraphValues(0))
            Profile.Report156 = CInt(Records(357).ParagraphValues(0))
            Profile.Report157 = CInt(Records(358).ParagraphValues(0))
            Profile.Report158 = CInt(Records(359).ParagraphValues(0))
        Else
            Profile.Report169 = CInt(Records(354).ParagraphValues(0))
            Profile.Report170 = CInt(Records(355).ParagraphValues(0))
            Profile.Report171 = CInt(Records(356).ParagraphValues(0))
            Profile.Report172 = CInt(Records(357).ParagraphValues(0))
            Profile.Report173 = CInt(Records(358).ParagraphValues(0))
            Profile.Report174 = CInt(Records(359).ParagraphValues(0))
        End If
        ' This group moves only the four entries 364 to 367, so either Section159 to Section162 or
        ' Section175 to Section178 are written.
        If Records(471).ParagraphValues(0) = 0 Then
            Profile.Section159 = CInt(Records(364).ParagraphValues(0))
            Profile.Section160 = CInt(Records(365).ParagraphValues(0))
            Profile.Section161 = CInt(Records(366).ParagraphValues(0))
            Profile.Section162 = CInt(Records(367).ParagraphValues(0))
        Else
            Profile.Section175 = CInt(Records(364).ParagraphValues(0))
            Profile.Section176 = CInt(Records(365).ParagraphValues(0))
            Profile.Section177 = CInt(Records(366).ParagraphValues(0))
            Profile.Section178 = CInt(Records(367).ParagraphValues(0))
        End If
    End Sub

    ''' <summary>
    ''' The routing matches ReadPrimaryValues, using selectors 417, 467 and 473, and the alternate
    ''' fields again sit 16 higher. For example, entry 196 goes to ShowItem115 or ShowItem131.
    ''' </summary>
    Private Sub ReadSecondaryValues()
        If Records(417).ParagraphValues(0) = 0 Then
            Profile.ShowItem115 = CInt(Records(196).ParagraphValues(0))
            Profile.ShowItem116 = CInt(Records(197).ParagraphValues(0))
            Profile.ShowItem117 = CInt(Records(198).ParagraphValues(0))
            Profile.ShowItem118 = CInt(Records(199).ParagraphValues(0))
            Profile.ShowItem119 = CInt(Records(200).ParagraphValues(0))
            Profile.ShowItem120 = CInt(Records(201).ParagraphValues(0))
        Else
            Profile.ShowItem131 = CInt(Records(196).ParagraphValues(0))
            Profile.ShowItem132 = CInt(Records(197).ParagraphValues(0))
            Profile.ShowItem133 = CInt(Records(198).ParagraphValues(0))
            Profile.ShowItem134 = CInt(Records(199).ParagraphValues(0))
            Profile.ShowItem135 = CInt(Records(200).ParagraphValues(0))
            Profile.ShowItem136 = CInt(Records(201).ParagraphValues(0))
        End If
        ' Selector 467 governs entries 307 to 312, which are separate from the 196 to 201 range
        ' above, so each group's selector affects only its own block.
        If Records(467).ParagraphValues(0) = 0 Then
            Profile.Report121 = CInt(Records(307).ParagraphValues(0))
            Profile.Report122 = CInt(Records(308).ParagraphValues(0))
            Profile.Report123 = CInt(Records(309).ParagraphValues(0))
            Profile.Report124 = CInt(Records(310).ParagraphValues(0))
            Profile.Report125 = CInt(Records(311).ParagraphValues(0))
            Profile.Report126 = CInt(Records(312).ParagraphValues(0))
        Else
            Profile.Report137 = CInt(Records(307).ParagraphValues(0))
            Profile.Report138 = CInt(Records(308).ParagraphValues(0))
            Profile.Report139 = CInt(Records(309).ParagraphValues(0))
            Profile.Report140 = CInt(Records(310).ParagraphValues(0))
            Profile.Report141 = CInt(Records(311).ParagraphValues(0))
            Profile.Report142 = CInt(Records(312).ParagraphValues(0))
        End If
        If Records(473).ParagraphValues(0) = 0 Then
            Profile.Section127 = CInt(Records(317).ParagraphValues(0))
            Profile.Section128 = CInt(Records(318).ParagraphValues(0))
            Profile.Section129 = CInt(Records(319).ParagraphValues(0))
            Profile.Section130 = CInt(Records(320).ParagraphValues(0))
        Else
            Profile.Section143 = CInt(Records(317).ParagraphValues(0))
            Profile.Section144 = CInt(Records(318).ParagraphValues(0))
            Profile.Section145 = CInt(Records(319).ParagraphValues(0))
            Profile.Section146 = CInt(Records(320).ParagraphValues(0))
        End If
    End Sub

    ''' <summary>
    ''' There is no selector here, so these fields are overwritten on every call.
    ''' </summary>
    Private Sub LoadBaseStats()
        Profile.ShowItem37 = CInt(Records(193).ParagraphValues(0))
        Profile.ShowItem38 = CInt(Records(194).ParagraphValues(0))
        Profile.ShowItem39 = CInt(Records(195).ParagraphValues(0))
        ' ShowItem40 to ShowItem42 take entries 61 to 63 rather than continuing at 196, which
        ' ReadSecondaryValues reads instead.
        Profile.ShowItem40 = CInt(Records(61).ParagraphValues(0))
        Profile.ShowItem41 = CInt(Records(62).ParagraphValues(0))
        Profile.ShowItem42 = CInt(Records(63).ParagraphValues(0))
        ' Report105 to Report110 map one to one onto entries 289 to 294.
        Profile.Report105 = CInt(Records(289).ParagraphValues(0))
        Profile.Report106 = CInt(Records(290).ParagraphValues(0))
        Profile.Report107 = CInt(Records(291).ParagraphValues(0))
        Profile.Report108 = CInt(Records(292).ParagraphValues(0))
        Profile.Report109 = CInt(Records(293).ParagraphValues(0))
        Profile.Report110 = CInt(Records(294).ParagraphValues(0))
        ' Records 295 to 297 are skipped, so Section111 comes from record 298, not 295.
        Profile.Section111 = CInt(Records(298).ParagraphValues(0))
        Profile.Section112 = CInt(Records(299).ParagraphValues(0))
        Profile.Section113 = CInt(Records(300).ParagraphValues(0))
        Profile.Section114 = CInt(Records(301).ParagraphValues(0))
    End Sub

End Class
End Namespace
