Namespace Reporting
Partial Friend NotInheritable Class StateFlagger

    ''' <summary>
    ''' Raises one flag per output section when any count that section depends on is nonzero. Flags
    ''' are only ever set to 1 here and never cleared. A flag left at 1 by an earlier call stays 1
    ''' even when all its counts are now zero, and with every count zero the method changes nothing.
    ''' No test reads a Flag field, so the blocks are independent and their order does not matter.
    ''' </summary>
    Private Sub ComputeFlags()
        ' With integer counts, Or-ing them and comparing with zero is true exactly when at least
        ' one is nonzero. For example, 0 Or 3 Or 0 = 3 raises the flag, while 0 Or 0 Or 0 = 0 does
        ' not. Unlike a sum, this cannot overflow or cancel out: 5 and -5 add to 0, but 5 Or -5 is
        ' -1, which is nonzero.
        If (_flagSet.Count001 Or _flagSet.Count002 Or _flagSet.Count003) <> 0 Then
            ' Example with one count: Count002 = 4 and the rest zero gives 0 Or 4 Or 0 = 4, so
            ' Flag01 becomes 1 here and Flag22 becomes 1 in the last group; a single nonzero count
            ' usually raises several flags in one call.
            _flagSet.Flag01 = 1
        End If
        ' Flag02 tests only Count004 and Count005, so those are the only counts that raise it.
        ' Each of them also feeds one of Flag21 and Flag22 in the last group, and no flag from
        ' Flag04 to Flag20.
        If (_flagSet.Count004 Or _flagSet.Count005) <> 0 Then
            _flagSet.Flag02 = 1
        End If
        If (_flagSet.Count006 Or _flagSet.Count007 Or _flagSet.Count008) <> 0 Then
            ' Count006 to Count008 appear in no flag from Flag04 to Flag20, since those test only
            ' 009 onward; a nonzero Count008 raises Flag03 and Flag23 and nothing else.
            _flagSet.Flag03 = 1
        End If
        ' Flag01 to Flag06 test contiguous, non-overlapping ranges covering Count001 through
        ' Count166: 001-003, 004-005, 006-008, 009-029, 030-094 and 095-166. Any nonzero count
        ' therefore raises exactly one of them, and a new count needs to extend one of these
        ' ranges.
        If (_flagSet.Count009 Or _flagSet.Count010 Or _flagSet.Count011 Or _flagSet.Count012 Or _flagSet.Count013 Or _flagSet.Count014 Or
            _flagSet.Count015 Or _flagSet.Count016 Or _flagSet.Count017 Or _flagSet.Count018 Or _flagSet.Count019 Or _flagSet.Count020 Or
            _flagSet.Count021 Or _flagSet.Count022 Or _flagSet.Count023 Or _flagSet.Count024 Or _flagSet.Count025 Or _flagSet.Count026 Or
            _flagSet.Count027 Or _flagSet.Count028 Or _flagSet.Count029) <> 0 Then
            ' Counts 009 to 029 reach only Flag04 and one of the last three flags: 009-015 feed
            ' Flag21, 016-021 Flag22 and 022-029 Flag23, so Count025 = 1 raises exactly Flag04 and
            ' Flag23.
            _flagSet.Flag04 = 1
        End If
        ' Flag05's range 030-094 is split again below: Flag07 takes 030-040 and 057-062, Flag08
        ' takes 041-048 and 063-094, and Flag12 takes 049-056, so each count here also raises
        ' exactly one of those three.
        If (_flagSet.Count030 Or _flagSet.Count031 Or _flagSet.Count032 Or _flagSet.Count033 Or _flagSet.Count034 Or _flagSet.Count035 Or
            _flagSet.Count036 Or _flagSet.Count037 Or _flagSet.Count038 Or _flagSet.Count039 Or _flagSet.Count040 Or _flagSet.Count041 Or
            _flagSet.Count042 Or _flagSet.Count043 Or _flagSet.Count044 Or _flagSet.Count045 Or _flagSet.Count046 Or _flagSet.Count047 Or
            _flagSet.Count048 Or _flagSet.Count049 Or _flagSet.Count050 Or _flagSet.Count051 Or _flagSet.Count052 Or _flagSet.Count053 Or
            _flagSet.Count054 Or _flagSet.Count055 Or _flagSet.Count056 Or _flagSet.Count057 Or _flagSet.Count058 Or _flagSet.Count059 Or
            _flagSet.Count060 Or _flagSet.Count061 Or _flagSet.Count062 Or _flagSet.Count063 Or _flagSet.Count064 Or _flagSet.Count065 Or
            _flagSet.Count066 Or _flagSet.Count067 Or _flagSet.Count068 Or _flagSet.Count069 Or _flagSet.Count070 Or _flagSet.Count071 Or
            _flagSet.Count072 Or _flagSet.Count073 Or _flagSet.Count074 Or _flagSet.Count075 Or _flagSet.Count076 Or _flagSet.Count077 Or
            _flagSet.Count078 Or _flagSet.Count079 Or _flagSet.Count080 Or _flagSet.Count081 Or _flagSet.Count082 Or _flagSet.Count083 Or
            _flagSet.Count084 Or _flagSet.Count085 Or _flagSet.Count086 Or _flagSet.Count087 Or _flagSet.Count088 Or _flagSet.Count089 Or
            _flagSet.Count090 Or _flagSet.Count091 Or _flagSet.Count092 Or _flagSet.Count093 Or _flagSet.Count094) <> 0 Then
            ' Worked count: a nonzero Count050 raises Flag05 here, Flag12 (049-056), Flag14
            ' (second position of its block) and Flag21 (049-051), and no other flag.
            _flagSet.Flag05 = 1
        End If
        ' Flag06's range 095-166 is split the same way: Flag07 takes 095-109 and 126-134, Flag08
        ' takes 110-117 and 135-166, and Flag12 takes 118-125.
        If (_flagSet.Count095 Or _flagSet.Count096 Or _flagSet.Count097 Or _flagSet.Count098 Or _flagSet.Count099 Or _flagSet.Count099 Or
            _flagSet.Count100 Or _flagSet.Count101 Or _flagSet.Count102 Or _flagSet.Count103 Or _flagSet.Count104 Or _flagSet.Count105 Or
            _flagSet.Count106 Or _flagSet.Count107 Or _flagSet.Count108 Or _flagSet.Count109 Or _flagSet.Count110 Or _flagSet.Count111 Or
            _flagSet.Count112 Or _flagSet.Count113 Or _flagSet.Count114 Or _flagSet.Count115 Or _flagSet.Count116 Or _flagSet.Count117 Or
            _flagSet.Count118 Or _flagSet.Count119 Or _flagSet.Count120 Or _flagSet.Count121 Or _flagSet.Count122 Or _flagSet.Count123 Or
            _flagSet.Count124 Or _flagSet.Count125 Or _flagSet.Count126 Or _flagSet.Count127 Or _flagSet.Count128 Or _flagSet.Count129 Or
            _flagSet.Count130 Or _flagSet.Count131 Or _flagSet.Count132 Or _flagSet.Count133 Or _flagSet.Count134 Or _flagSet.Count135 Or
            _flagSet.Count136 Or _flagSet.Count137 Or _flagSet.Count138 Or _flagSet.Count139 Or _flagSet.Count140 Or _flagSet.Count141 Or
            _flagSet.Count142 Or _flagSet.Count143 Or _flagSet.Count144 Or _flagSet.Count145 Or _flagSet.Count146 Or _flagSet.Count147 Or
            _flagSet.Count148 Or _flagSet.Count149 Or _flagSet.Count150 Or _flagSet.Count151 Or _flagSet.Count152 Or _flagSet.Count153 Or
            _flagSet.Count154 Or _flagSet.Count155 Or _flagSet.Count156 Or _flagSet.Count157 Or _flagSet.Count158 Or _flagSet.Count159 Or
            _flagSet.Count160 Or _flagSet.Count161 Or _flagSet.Count162 Or _flagSet.Count163 Or _flagSet.Count164 Or _flagSet.Count165 Or
            _flagSet.Count166) <> 0 Then
            ' Worked count: a nonzero Count100 raises Flag06, then Flag07 and Flag09 (both hold
            ' 095-101) and Flag21 (095-112); it lies in no block of Flag13 to Flag20.
            _flagSet.Flag06 = 1
        End If
        ' Flag07 draws on both the Flag05 and Flag06 ranges (095-109, 030-040, 126-134, 057-062).
        ' One nonzero count here raises Flag07 as well as one of those two.
        If (_flagSet.Count095 Or _flagSet.Count096 Or _flagSet.Count097 Or _flagSet.Count098 Or _flagSet.Count099 Or _flagSet.Count100 Or
            _flagSet.Count101 Or _flagSet.Count030 Or _flagSet.Count031 Or _flagSet.Count032 Or _flagSet.Count033 Or _flagSet.Count034 Or
            _flagSet.Count102 Or _flagSet.Count103 Or _flagSet.Count104 Or _flagSet.Count105 Or _flagSet.Count035 Or _flagSet.Count036 Or
            _flagSet.Count037 Or _flagSet.Count106 Or _flagSet.Count107 Or _flagSet.Count108 Or _flagSet.Count109 Or _flagSet.Count038 Or
            _flagSet.Count039 Or _flagSet.Count040 Or _flagSet.Count126 Or _flagSet.Count057 Or _flagSet.Count127 Or _flagSet.Count128 Or
            _flagSet.Count060 Or _flagSet.Count129 Or _flagSet.Count058 Or _flagSet.Count130 Or _flagSet.Count131 Or _flagSet.Count061 Or
            _flagSet.Count132 Or _flagSet.Count059 Or _flagSet.Count133 Or _flagSet.Count134 Or _flagSet.Count062) <> 0 Then
            ' Flag07, Flag08 and Flag12 together test every count from 030 to 166 exactly once.
            ' Flag07's set is also the union of three disjoint pieces: the Flag09 counts 095-101,
            ' 030-034, 126-128, 057 and 060, the Flag10 counts 102-105, 035-037, 058, 061 and
            ' 129-131, and the Flag11 counts 106-109, 038-040, 059, 062 and 132-134.
            _flagSet.Flag07 = 1
        End If
        ' Flag08 (110-117, 041-048, 063-094, 135-166) and Flag12 below (118-125, 049-056) share no
        ' count.
        If (_flagSet.Count110 Or _flagSet.Count111 Or _flagSet.Count112 Or _flagSet.Count041 Or _flagSet.Count042 Or _flagSet.Count043 Or
            _flagSet.Count113 Or _flagSet.Count114 Or _flagSet.Count115 Or _flagSet.Count044 Or _flagSet.Count045 Or _flagSet.Count046 Or
            _flagSet.Count116 Or _flagSet.Count117 Or _flagSet.Count047 Or _flagSet.Count048 Or _flagSet.Count063 Or _flagSet.Count064 Or
            _flagSet.Count065 Or _flagSet.Count066 Or _flagSet.Count067 Or _flagSet.Count068 Or _flagSet.Count069 Or _flagSet.Count070 Or
            _flagSet.Count071 Or _flagSet.Count072 Or _flagSet.Count073 Or _flagSet.Count074 Or _flagSet.Count075 Or _flagSet.Count076 Or
            _flagSet.Count077 Or _flagSet.Count078 Or _flagSet.Count079 Or _flagSet.Count080 Or _flagSet.Count081 Or _flagSet.Count082 Or
            _flagSet.Count083 Or _flagSet.Count084 Or _flagSet.Count085 Or _flagSet.Count086 Or _flagSet.Count087 Or _flagSet.Count088 Or
            _flagSet.Count089 Or _flagSet.Count090 Or _flagSet.Count091 Or _flagSet.Count092 Or _flagSet.Count093 Or _flagSet.Count094 Or
            _flagSet.Count135 Or _flagSet.Count136 Or _flagSet.Count137 Or _flagSet.Count138 Or _flagSet.Count139 Or _flagSet.Count140 Or
            _flagSet.Count141 Or _flagSet.Count142 Or _flagSet.Count143 Or _flagSet.Count144 Or _flagSet.Count145 Or _flagSet.Count146 Or
            _flagSet.Count147 Or _flagSet.Count148 Or _flagSet.Count149 Or _flagSet.Count150 Or _flagSet.Count151 Or _flagSet.Count152 Or
            _flagSet.Count153 Or _flagSet.Count154 Or _flagSet.Count155 Or _flagSet.Count156 Or _flagSet.Count157 Or _flagSet.Count158 Or
            _flagSet.Count159 Or _flagSet.Count160 Or _flagSet.Count161 Or _flagSet.Count162 Or _flagSet.Count163 Or _flagSet.Count164 Or
            _flagSet.Count165 Or _flagSet.Count166) <> 0 Then
            ' Flag08's set is likewise the rest of Flag09 (110-117, 041-048), Flag10 (063-070,
            ' 079-086, 135-142, 151-158) and Flag11 (071-078, 087-094, 143-150, 159-166), so
            ' Flag07 and Flag08 between them split each of those three flags.
            _flagSet.Flag08 = 1
        End If
        ' Flag09 overlaps Flag07 on 095-101, 030-034, 126-128, 057 and 060, and overlaps Flag08 on
        ' 110-117 and 041-048.
        If (_flagSet.Count095 Or _flagSet.Count096 Or _flagSet.Count097 Or _flagSet.Count098 Or _flagSet.Count099 Or _flagSet.Count100 Or
            _flagSet.Count101 Or _flagSet.Count030 Or _flagSet.Count031 Or _flagSet.Count032 Or _flagSet.Count033 Or _flagSet.Count034 Or
            _flagSet.Count110 Or _flagSet.Count111 Or _flagSet.Count112 Or _flagSet.Count041 Or _flagSet.Count042 Or _flagSet.Count043 Or
            _flagSet.Count126 Or _flagSet.Count057 Or _flagSet.Count113 Or _flagSet.Count114 Or _flagSet.Count115 Or _flagSet.Count044 Or
            _flagSet.Count045 Or _flagSet.Count046 Or _flagSet.Count116 Or _flagSet.Count117 Or _flagSet.Count047 Or _flagSet.Count048 Or
            _flagSet.Count127 Or _flagSet.Count128 Or _flagSet.Count060) <> 0 Then
            ' Flag09, Flag10, Flag11 and Flag12 form a second partition of 030-166: every count in
            ' that range is tested by exactly one of the four. A nonzero Count060, for one, raises
            ' Flag09 and Flag07 but neither Flag10 nor Flag11.
            _flagSet.Flag09 = 1
        End If
        ' Flag10 and Flag11 mirror each other and share no count. Flag10 takes 063-070, 079-086,
        ' 135-142 and 151-158, and Flag11 takes the next eight of each: 071-078, 087-094, 143-150
        ' and 159-166. A count added to one side usually needs its counterpart checked on the
        ' other.
        If (_flagSet.Count102 Or _flagSet.Count103 Or _flagSet.Count104 Or _flagSet.Count105 Or _flagSet.Count035 Or _flagSet.Count036 Or
            _flagSet.Count037 Or _flagSet.Count129 Or _flagSet.Count058 Or _flagSet.Count130 Or _flagSet.Count131 Or _flagSet.Count061 Or
            _flagSet.Count063 Or _flagSet.Count064 Or _flagSet.Count065 Or _flagSet.Count066 Or _flagSet.Count067 Or _flagSet.Count068 Or
            _flagSet.Count069 Or _flagSet.Count070 Or _flagSet.Count079 Or _flagSet.Count080 Or _flagSet.Count081 Or _flagSet.Count082 Or
            _flagSet.Count083 Or _flagSet.Count084 Or _flagSet.Count085 Or _flagSet.Count086 Or _flagSet.Count135 Or _flagSet.Count136 Or
            _flagSet.Count137 Or _flagSet.Count138 Or _flagSet.Count139 Or _flagSet.Count140 Or _flagSet.Count141 Or _flagSet.Count142 Or
            _flagSet.Count151 Or _flagSet.Count152 Or _flagSet.Count153 Or _flagSet.Count154 Or _flagSet.Count155 Or _flagSet.Count156 Or
            _flagSet.Count157 Or _flagSet.Count158) <> 0 Then
            ' Flag10 also tests 102-105, 035-037, 058, 061 and 129-131, its share of Flag07.
            ' Worked count: a nonzero Count066 raises Flag05, Flag08, Flag10, Flag16 and Flag22.
            _flagSet.Flag10 = 1
        End If
        If (_flagSet.Count106 Or _flagSet.Count107 Or _flagSet.Count108 Or _flagSet.Count109 Or _flagSet.Count038 Or _flagSet.Count039 Or
            _flagSet.Count040 Or _flagSet.Count132 Or _flagSet.Count059 Or _flagSet.Count133 Or _flagSet.Count134 Or _flagSet.Count062 Or
            _flagSet.Count071 Or _flagSet.Count072 Or _flagSet.Count073 Or _flagSet.Count074 Or _flagSet.Count075 Or _flagSet.Count076 Or
            _flagSet.Count077 Or _flagSet.Count078 Or _flagSet.Count087 Or _flagSet.Count088 Or _flagSet.Count089 Or _flagSet.Count090 Or
            _flagSet.Count091 Or _flagSet.Count092 Or _flagSet.Count093 Or _flagSet.Count094 Or _flagSet.Count143 Or _flagSet.Count144 Or
            _flagSet.Count145 Or _flagSet.Count146 Or _flagSet.Count147 Or _flagSet.Count148 Or _flagSet.Count149 Or _flagSet.Count150 Or
            _flagSet.Count159 Or _flagSet.Count160 Or _flagSet.Count161 Or _flagSet.Count162 Or _flagSet.Count163 Or _flagSet.Count164 Or
            _flagSet.Count165 Or _flagSet.Count166) <> 0 Then
            ' Flag11's extra counts mirror Flag10's one for one: 106-109 for 102-105, 038-040 for
            ' 035-037, 059 for 058, 062 for 061 and 132-134 for 129-131. A nonzero Count134 raises
            ' Flag06, Flag07, Flag11 and Flag23.
            _flagSet.Flag11 = 1
        End If
        If (_flagSet.Count118 Or _flagSet.Count119 Or _flagSet.Count120 Or _flagSet.Count049 Or _flagSet.Count050 Or _flagSet.Count051 Or
            _flagSet.Count121 Or _flagSet.Count122 Or _flagSet.Count123 Or _flagSet.Count052 Or _flagSet.Count053 Or _flagSet.Count054 Or
            _flagSet.Count124 Or _flagSet.Count125 Or _flagSet.Count055 Or _flagSet.Count056) <> 0 Then
            ' Among Flag07 to Flag12 only Flag12 tests 049-056 and 118-125, so those counts raise
            ' none of Flag07 to Flag11; a nonzero Count120 raises just Flag06, Flag12 and Flag21.
            _flagSet.Flag12 = 1
        End If
        ' Flag13 to Flag20 each take the same position in six eight-count blocks. Flag13 tests
        ' 041, 079, 087, 063, 071 and 049, and each following flag adds one to every index, ending
        ' with 048, 086, 094, 070, 078 and 056 for Flag20. A count added to one of these blocks
        ' needs a matching test in the flag for its position.
        If (_flagSet.Count041 Or _flagSet.Count079 Or _flagSet.Count087 Or _flagSet.Count063 Or _flagSet.Count071 Or _flagSet.Count049) <> 0 Then
            ' Flag13 to Flag20 test only 041-056 and 063-094, each of those counts in exactly one
            ' of the eight; counts 001-040, 057-062 and 095-166 reach none of them. Block 049-056
            ' belongs to Flag12 and the other blocks to Flag08, so these flags can be raised from
            ' either.
            _flagSet.Flag13 = 1
        End If
        If (_flagSet.Count042 Or _flagSet.Count080 Or _flagSet.Count088 Or _flagSet.Count064 Or _flagSet.Count072 Or _flagSet.Count050) <> 0 Then
            ' Worked count: Count088 is the second of block 087-094, so it raises Flag14 here,
            ' together with Flag05, Flag08, Flag11 and Flag21.
            _flagSet.Flag14 = 1
        End If
        If (_flagSet.Count043 Or _flagSet.Count081 Or _flagSet.Count089 Or _flagSet.Count065 Or _flagSet.Count073 Or _flagSet.Count051) <> 0 Then
            ' The first three positions, tested by Flag13 to Flag15, all lie in Flag21's set, so
            ' raising any of these three always goes with raising Flag21 in the same call.
            _flagSet.Flag15 = 1
        End If
        If (_flagSet.Count044 Or _flagSet.Count082 Or _flagSet.Count090 Or _flagSet.Count066 Or _flagSet.Count074 Or _flagSet.Count052) <> 0 Then
            ' Positions four to six, tested by Flag16 to Flag18, all lie in Flag22's set, so in
            ' one call each of these three is raised only together with Flag22.
            _flagSet.Flag16 = 1
        End If
        If (_flagSet.Count045 Or _flagSet.Count083 Or _flagSet.Count091 Or _flagSet.Count067 Or _flagSet.Count075 Or _flagSet.Count053) <> 0 Then
            ' Worked count: a nonzero Count053 (fifth of block 049-056) raises Flag05, Flag12,
            ' Flag17 and Flag22.
            _flagSet.Flag17 = 1
        End If
        If (_flagSet.Count046 Or _flagSet.Count084 Or _flagSet.Count092 Or _flagSet.Count068 Or _flagSet.Count076 Or _flagSet.Count054) <> 0 Then
            ' Worked count: a nonzero Count046 raises Flag05, Flag08, Flag09, Flag18 and Flag22;
            ' it lies in Flag09's 041-048, not in Flag10 or Flag11.
            _flagSet.Flag18 = 1
        End If
        If (_flagSet.Count047 Or _flagSet.Count085 Or _flagSet.Count093 Or _flagSet.Count069 Or _flagSet.Count077 Or _flagSet.Count055) <> 0 Then
            ' Positions seven and eight, tested by Flag19 and Flag20, all lie in Flag23's set, so
            ' in one call each is raised only together with Flag23.
            _flagSet.Flag19 = 1
        End If
        If (_flagSet.Count048 Or _flagSet.Count086 Or _flagSet.Count094 Or _flagSet.Count070 Or _flagSet.Count078 Or _flagSet.Count056) <> 0 Then
            ' Worked count: a nonzero Count070, last of block 063-070, raises Flag05, Flag08,
            ' Flag10, Flag20 and Flag23.
            _flagSet.Flag20 = 1
        End If
        ' Flag21, Flag22 and Flag23 cut across all the ranges above. Flag21 tests 001, 004 and
        ' 006, Flag22 tests 002, 005 and 007, and Flag23 tests 003 and 008. Their sets do not
        ' overlap, so one count raises at most one of these three flags.
        If (_flagSet.Count030 Or _flagSet.Count031 Or _flagSet.Count032 Or _flagSet.Count033 Or _flagSet.Count034 Or _flagSet.Count035 Or
            _flagSet.Count036 Or _flagSet.Count037 Or _flagSet.Count038 Or _flagSet.Count039 Or _flagSet.Count040 Or _flagSet.Count041 Or
            _flagSet.Count042 Or _flagSet.Count043 Or _flagSet.Count049 Or _flagSet.Count050 Or _flagSet.Count051 Or _flagSet.Count063 Or
            _flagSet.Count064 Or _flagSet.Count065 Or _flagSet.Count071 Or _flagSet.Count072 Or _flagSet.Count073 Or _flagSet.Count079 Or
            _flagSet.Count080 Or _flagSet.Count081 Or _flagSet.Count087 Or _flagSet.Count088 Or _flagSet.Count089 Or _flagSet.Count095 Or
            _flagSet.Count096 Or _flagSet.Count097 Or _flagSet.Count098 Or _flagSet.Count099 Or _flagSet.Count099 Or _flagSet.Count100 Or
            _flagSet.Count101 Or _flagSet.Count102 Or _flagSet.Count103 Or _flagSet.Count104 Or _flagSet.Count105 Or _flagSet.Count106 Or
            _flagSet.Count107 Or _flagSet.Count108 Or _flagSet.Count109 Or _flagSet.Count110 Or _flagSet.Count111 Or _flagSet.Count112 Or
            _flagSet.Count118 Or _flagSet.Count119 Or _flagSet.Count120 Or _flagSet.Count135 Or _flagSet.Count136 Or _flagSet.Count137 Or
            _flagSet.Count144 Or _flagSet.Count145 Or _flagSet.Count151 Or _flagSet.Count152 Or _flagSet.Count143 Or
            _flagSet.Count153 Or _flagSet.Count159 Or _flagSet.Count160 Or _flagSet.Count161 Or _flagSet.Count009 Or _flagSet.Count010 Or
            _flagSet.Count011 Or _flagSet.Count012 Or _flagSet.Count013 Or _flagSet.Count014 Or _flagSet.Count015 Or _flagSet.Count001 Or
            _flagSet.Count004 Or _flagSet.Count006) <> 0 Then
            ' Flag21's full set is 001, 004, 006, 009-015, 030-043, 049-051, 095-112 and 118-120,
            ' plus the first three counts of the blocks starting at 063, 071, 079, 087, 135, 143,
            ' 151 and 159.
            _flagSet.Flag21 = 1
        End If
        If (_flagSet.Count044 Or _flagSet.Count045 Or _flagSet.Count046 Or _flagSet.Count052 Or _flagSet.Count053 Or _flagSet.Count054 Or
            _flagSet.Count057 Or _flagSet.Count058 Or _flagSet.Count059 Or _flagSet.Count066 Or _flagSet.Count067 Or _flagSet.Count068 Or
            _flagSet.Count074 Or _flagSet.Count075 Or _flagSet.Count076 Or _flagSet.Count082 Or _flagSet.Count083 Or _flagSet.Count084 Or
            _flagSet.Count090 Or _flagSet.Count091 Or _flagSet.Count092 Or _flagSet.Count113 Or _flagSet.Count114 Or _flagSet.Count115 Or
            _flagSet.Count121 Or _flagSet.Count122 Or _flagSet.Count123 Or _flagSet.Count126 Or _flagSet.Count129 Or _flagSet.Count132 Or
            _flagSet.Count138 Or _flagSet.Count139 Or _flagSet.Count140 Or _flagSet.Count146 Or _flagSet.Count147 Or _flagSet.Count148 Or
            _flagSet.Count154 Or _flagSet.Count155 Or _flagSet.Count156 Or _flagSet.Count162 Or _flagSet.Count163 Or _flagSet.Count164 Or
            _flagSet.Count016 Or _flagSet.Count017 Or _flagSet.Count018 Or _flagSet.Count019 Or _flagSet.Count020 Or _flagSet.Count021 Or
            _flagSet.Count002 Or _flagSet.Count005 Or _flagSet.Count007) <> 0 Then
            ' Flag22's full set is 002, 005, 007, 016-021, 044-046, 052-054, 057-059, 113-115,
            ' 121-123, 126, 129 and 132, plus positions four to six of the blocks starting at 063,
            ' 071, 079, 087, 135, 143, 151 and 159.
            _flagSet.Flag22 = 1
        End If
        If (_flagSet.Count047 Or _flagSet.Count048 Or _flagSet.Count055 Or _flagSet.Count056 Or _flagSet.Count060 Or _flagSet.Count061 Or
            _flagSet.Count062 Or _flagSet.Count069 Or _flagSet.Count070 Or _flagSet.Count077 Or _flagSet.Count078 Or
            _flagSet.Count085 Or _flagSet.Count086 Or _flagSet.Count093 Or _flagSet.Count094 Or _flagSet.Count116 Or _flagSet.Count117 Or
            _flagSet.Count124 Or _flagSet.Count125 Or _flagSet.Count127 Or _flagSet.Count128 Or _flagSet.Count130 Or _flagSet.Count131 Or
            _flagSet.Count133 Or _flagSet.Count134 Or _flagSet.Count141 Or _flagSet.Count142 Or _flagSet.Count149 Or _flagSet.Count150 Or
            _flagSet.Count157 Or _flagSet.Count158 Or _flagSet.Count165 Or _flagSet.Count166 Or _flagSet.Count022 Or _flagSet.Count023 Or
            _flagSet.Count024 Or _flagSet.Count025 Or _flagSet.Count026 Or _flagSet.Count027 Or _flagSet.Count028 Or _flagSet.Count029 Or
            _flagSet.Count003 Or _flagSet.Count008) <> 0 Then
            ' Flag23 holds the remaining counts: 003, 008, 022-029, 047-048, 055-056, 060-062,
            ' 116-117, 124-125, 127-128, 130-131, 133-134 and the last two of every eight-count
            ' block. The sets of Flag21 to Flag23 together cover 001 to 166, so any nonzero count
            ' raises exactly one of them.
            _flagSet.Flag23 = 1
        End If
    End Sub
End Class
End Namespace
