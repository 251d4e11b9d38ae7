Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014
	
	''' <summary>
	''' Raises each SectionN flag to 1 when any report that needs that calculation group is nonzero.
	''' It only ever sets flags and never sets one back to 0, so a section already at 1 stays on
	''' even after all its reports are turned off. No test reads a Section flag, so the blocks are
	''' independent and can run in any order. For example, Report44 alone being nonzero sets
	''' Sections 5, 8, 9, 16 and 22 and no others.
	''' </summary>
	Private Sub ComputeInferredFlags()
		
		' Or here is not OrElse, so every operand is read, and the result is nonzero when any one
		' operand is nonzero. Sections 1 to 6 cover consecutive ranges: 1–3, 4–5, 6–8, 9–29, 30–94
		' and 95–166. So each of Report1 through Report166 sets exactly one of them.
		If (Profile.Report1 Or Profile.Report2 Or Profile.Report3) <> 0 Then
			' Report2 = 4 with Report1 and Report3 at 0 gives 0 Or 4 Or 0 = 4, which is nonzero,
			' so Section1 is set. A negative report value counts as on just like a positive one.
			' The flag is always written as 1, whatever nonzero value set it off.
			Profile.Section1 = 1
		End If
		
		' When both Report4 and Report5 are 0 nothing is written at all, so Section2 keeps
		' whatever value it held on entry. Report4 also feeds Section 21 further down, and Report5
		' feeds Section 22.
		If (Profile.Report4 Or Profile.Report5) <> 0 Then
			Profile.Section2 = 1
		End If
		
		' Report6, Report7 and Report8 recur below in Sections 21, 22 and 23 in that order.
		' Report1 to Report3 follow the same order, so Report7 alone yields Section3 and Section22
		' and nothing else.
		If (Profile.Report6 Or Profile.Report7 Or Profile.Report8) <> 0 Then
			Profile.Section3 = 1
		End If
		
		' No report from 1 to 29 appears in any of Sections 5 to 20. So each of them sets just
		' Section4 plus one of Sections 21 to 23. Report20 alone, for example, yields Section4 and
		' Section22.
		If (Profile.Report9 Or Profile.Report10 Or Profile.Report11 Or Profile.Report12 Or Profile.Report13 Or Profile.Report14 Or
			Profile.Report15 Or Profile.Report16 Or Profile.Report17 Or Profile.Report18 Or Profile.Report19 Or Profile.Report20 Or
			Profile.Report21 Or Profile.Report22 Or Profile.Report23 Or Profile.Report24 Or Profile.Report25 Or Profile.Report26 Or
			Profile.Report27 Or Profile.Report28 Or Profile.Report29) <> 0 Then
			Profile.Section4 = 1
		End If
		
		' Each report from 30 to 94 also reaches the finer splits below. It lands in one of
		' Sections 7, 8 and 12, and in one of Sections 9 to 11 unless it is in Section 12. It also
		' lands in at least one of Sections 21 to 23.
		If (Profile.Report30 Or Profile.Report31 Or Profile.Report32 Or Profile.Report33 Or Profile.Report34 Or Profile.Report35 Or
			Profile.Report36 Or Profile.Report37 Or Profile.Report38 Or Profile.Report39 Or Profile.Report40 Or Profile.Report41 Or
			Profile.Report42 Or Profile.Report43 Or Profile.Report44 Or Profile.Report45 Or Profile.Report46 Or Profile.Report47 Or
			Profile.Report48 Or Profile.Report49 Or Profile.Report50 Or Profile.Report51 Or Profile.Report52 Or Profile.Report53 Or
			Profile.Report54 Or Profile.Report55 Or Profile.Report56 Or Profile.Report57 Or Profile.Report58 Or Profile.Report59 Or
			Profile.Report60 Or Profile.Report61 Or Profile.Report62 Or Profile.Report63 Or Profile.Report64 Or Profile.Report65 Or
			Profile.Report66 Or Profile.Report67 Or Profile.Report68 Or Profile.Report69 Or Profile.Report70 Or Profile.Report71 Or
			Profile.Report72 Or Profile.Report73 Or Profile.Report74 Or Profile.Report75 Or Profile.Report76 Or Profile.Report77 Or
			Profile.Report78 Or Profile.Report79 Or Profile.Report80 Or Profile.Report81 Or Profile.Report82 Or Profile.Report83 Or
			Profile.Report84 Or Profile.Report85 Or Profile.Report86 Or Profile.Report87 Or Profile.Report88 Or Profile.Report89 Or
			Profile.Report90 Or Profile.Report91 Or Profile.Report92 Or Profile.Report93 Or Profile.Report94) <> 0 Then
			' Report50 alone ends with Sections 5, 12, 14 and 21 set. It gets no flag from
			' Sections 9 to 11, because those never list a Section 12 report.
			Profile.Section5 = 1
		End If
		
		' Reports 95 to 166 lie outside the six runs that Sections 13 to 20 read, so they set
		' fewer flags than the lower range. Report100 alone yields Sections 6, 7, 9 and 21, and
		' nothing more.
		If (Profile.Report95 Or Profile.Report96 Or Profile.Report97 Or Profile.Report98 Or Profile.Report99 Or Profile.Report99 Or
			Profile.Report100 Or Profile.Report101 Or Profile.Report102 Or Profile.Report103 Or Profile.Report104 Or Profile.Report105 Or
			Profile.Report106 Or Profile.Report107 Or Profile.Report108 Or Profile.Report109 Or Profile.Report110 Or Profile.Report111 Or
			Profile.Report112 Or Profile.Report113 Or Profile.Report114 Or Profile.Report115 Or Profile.Report116 Or Profile.Report117 Or
			Profile.Report118 Or Profile.Report119 Or Profile.Report120 Or Profile.Report121 Or Profile.Report122 Or Profile.Report123 Or
			Profile.Report124 Or Profile.Report125 Or Profile.Report126 Or Profile.Report127 Or Profile.Report128 Or Profile.Report129 Or
			Profile.Report130 Or Profile.Report131 Or Profile.Report132 Or Profile.Report133 Or Profile.Report134 Or Profile.Report135 Or
			Profile.Report136 Or Profile.Report137 Or Profile.Report138 Or Profile.Report139 Or Profile.Report140 Or Profile.Report141 Or
			Profile.Report142 Or Profile.Report143 Or Profile.Report144 Or Profile.Report145 Or Profile.Report146 Or Profile.Report147 Or
			Profile.Report148 Or Profile.Report149 Or Profile.Report150 Or Profile.Report151 Or Profile.Report152 Or Profile.Report153 Or
			Profile.Report154 Or Profile.Report155 Or Profile.Report156 Or Profile.Report157 Or Profile.Report158 Or Profile.Report159 Or
			Profile.Report160 Or Profile.Report161 Or Profile.Report162 Or Profile.Report163 Or Profile.Report164 Or Profile.Report165 Or
			Profile.Report166) <> 0 Then
			' Together, Section5 or Section6 is set exactly when some report from 30 to 166 is
			' nonzero. That is also exactly when Section 7, 8 or 12 ends up set.
			Profile.Section6 = 1
		End If
		
		' Sections 7, 8 and 12 split Report30 through Report166 between them, and each of those
		' reports appears in exactly one of the three. Section 7 takes 30–40, 57–62, 95–109 and
		' 126–134.
		If (Profile.Report95 Or Profile.Report96 Or Profile.Report97 Or Profile.Report98 Or Profile.Report99 Or Profile.Report100 Or
			Profile.Report101 Or Profile.Report30 Or Profile.Report31 Or Profile.Report32 Or Profile.Report33 Or Profile.Report34 Or
			Profile.Report102 Or Profile.Report103 Or Profile.Report104 Or Profile.Report105 Or Profile.Report35 Or Profile.Report36 Or
			Profile.Report37 Or Profile.Report106 Or Profile.Report107 Or Profile.Report108 Or Profile.Report109 Or Profile.Report38 Or
			Profile.Report39 Or Profile.Report40 Or Profile.Report126 Or Profile.Report57 Or Profile.Report127 Or Profile.Report128 Or
			Profile.Report60 Or Profile.Report129 Or Profile.Report58 Or Profile.Report130 Or Profile.Report131 Or Profile.Report61 Or
			Profile.Report132 Or Profile.Report59 Or Profile.Report133 Or Profile.Report134 Or Profile.Report62) <> 0 Then
			' Report57 alone sets Sections 5, 7, 9 and 22, while Report60 alone sets Sections 5,
			' 7, 9 and 23. This shows that which of Sections 21 to 23 a report reaches does not
			' follow its place in Sections 7 or 9.
			Profile.Section7 = 1
		End If
		
		' Section 8 takes 41–48, 63–94, 110–117 and 135–166.
		If (Profile.Report110 Or Profile.Report111 Or Profile.Report112 Or Profile.Report41 Or Profile.Report42 Or Profile.Report43 Or
			Profile.Report113 Or Profile.Report114 Or Profile.Report115 Or Profile.Report44 Or Profile.Report45 Or Profile.Report46 Or
			Profile.Report116 Or Profile.Report117 Or Profile.Report47 Or Profile.Report48 Or Profile.Report63 Or Profile.Report64 Or
			Profile.Report65 Or Profile.Report66 Or Profile.Report67 Or Profile.Report68 Or Profile.Report69 Or Profile.Report70 Or
			Profile.Report71 Or Profile.Report72 Or Profile.Report73 Or Profile.Report74 Or Profile.Report75 Or Profile.Report76 Or
			Profile.Report77 Or Profile.Report78 Or Profile.Report79 Or Profile.Report80 Or Profile.Report81 Or Profile.Report82 Or
			Profile.Report83 Or Profile.Report84 Or Profile.Report85 Or Profile.Report86 Or Profile.Report87 Or Profile.Report88 Or
			Profile.Report89 Or Profile.Report90 Or Profile.Report91 Or Profile.Report92 Or Profile.Report93 Or Profile.Report94 Or
			Profile.Report135 Or Profile.Report136 Or Profile.Report137 Or Profile.Report138 Or Profile.Report139 Or Profile.Report140 Or
			Profile.Report141 Or Profile.Report142 Or Profile.Report143 Or Profile.Report144 Or Profile.Report145 Or Profile.Report146 Or
			Profile.Report147 Or Profile.Report148 Or Profile.Report149 Or Profile.Report150 Or Profile.Report151 Or Profile.Report152 Or
			Profile.Report153 Or Profile.Report154 Or Profile.Report155 Or Profile.Report156 Or Profile.Report157 Or Profile.Report158 Or
			Profile.Report159 Or Profile.Report160 Or Profile.Report161 Or Profile.Report162 Or Profile.Report163 Or Profile.Report164 Or
			Profile.Report165 Or Profile.Report166) <> 0 Then
			' Reports 63 to 94 sit wholly in Section 8, and each also falls in one of the runs
			' read by Sections 13 to 20. So any of them sets at least five flags: Report94 alone
			' yields Sections 5, 8, 11, 20 and 23.
			Profile.Section8 = 1
		End If
		
		' Sections 9, 10 and 11 split the same reports as Sections 7 and 8 a second way, again
		' with each report in exactly one. Section 9 takes 30–34, 41–48, 57, 60, 95–101, 110–117
		' and 126–128.
		If (Profile.Report95 Or Profile.Report96 Or Profile.Report97 Or Profile.Report98 Or Profile.Report99 Or Profile.Report100 Or
			Profile.Report101 Or Profile.Report30 Or Profile.Report31 Or Profile.Report32 Or Profile.Report33 Or Profile.Report34 Or
			Profile.Report110 Or Profile.Report111 Or Profile.Report112 Or Profile.Report41 Or Profile.Report42 Or Profile.Report43 Or
			Profile.Report126 Or Profile.Report57 Or Profile.Report113 Or Profile.Report114 Or Profile.Report115 Or Profile.Report44 Or
			Profile.Report45 Or Profile.Report46 Or Profile.Report116 Or Profile.Report117 Or Profile.Report47 Or Profile.Report48 Or
			Profile.Report127 Or Profile.Report128 Or Profile.Report60) <> 0 Then
			' Sections 9 to 11 cut across Sections 7 and 8 rather than nesting inside them.
			' Section 9 takes 30–34 from Section 7 and 41–48 from Section 8, so Section9 being on
			' says nothing about which of Sections 7 and 8 is on.
			Profile.Section9 = 1
		End If
		
		' Section 10 takes 35–37, 58, 61, 63–70, 79–86, 102–105, 129–131, 135–142 and 151–158.
		If (Profile.Report102 Or Profile.Report103 Or Profile.Report104 Or Profile.Report105 Or Profile.Report35 Or Profile.Report36 Or
			Profile.Report37 Or Profile.Report129 Or Profile.Report58 Or Profile.Report130 Or Profile.Report131 Or Profile.Report61 Or
			Profile.Report63 Or Profile.Report64 Or Profile.Report65 Or Profile.Report66 Or Profile.Report67 Or Profile.Report68 Or
			Profile.Report69 Or Profile.Report70 Or Profile.Report79 Or Profile.Report80 Or Profile.Report81 Or Profile.Report82 Or
			Profile.Report83 Or Profile.Report84 Or Profile.Report85 Or Profile.Report86 Or Profile.Report135 Or Profile.Report136 Or
			Profile.Report137 Or Profile.Report138 Or Profile.Report139 Or Profile.Report140 Or Profile.Report141 Or Profile.Report142 Or
			Profile.Report151 Or Profile.Report152 Or Profile.Report153 Or Profile.Report154 Or Profile.Report155 Or Profile.Report156 Or
			Profile.Report157 Or Profile.Report158) <> 0 Then
			' Section 10 also straddles both halves. Report35 alone yields Sections 5, 7, 10 and
			' 21, while Report140 alone yields Sections 6, 8, 10 and 22.
			Profile.Section10 = 1
		End If
		
		' Section 11 takes 38–40, 59, 62, 71–78, 87–94, 106–109, 132–134, 143–150 and 159–166.
		If (Profile.Report106 Or Profile.Report107 Or Profile.Report108 Or Profile.Report109 Or Profile.Report38 Or Profile.Report39 Or
			Profile.Report40 Or Profile.Report132 Or Profile.Report59 Or Profile.Report133 Or Profile.Report134 Or Profile.Report62 Or
			Profile.Report71 Or Profile.Report72 Or Profile.Report73 Or Profile.Report74 Or Profile.Report75 Or Profile.Report76 Or
			Profile.Report77 Or Profile.Report78 Or Profile.Report87 Or Profile.Report88 Or Profile.Report89 Or Profile.Report90 Or
			Profile.Report91 Or Profile.Report92 Or Profile.Report93 Or Profile.Report94 Or Profile.Report143 Or Profile.Report144 Or
			Profile.Report145 Or Profile.Report146 Or Profile.Report147 Or Profile.Report148 Or Profile.Report149 Or Profile.Report150 Or
			Profile.Report159 Or Profile.Report160 Or Profile.Report161 Or Profile.Report162 Or Profile.Report163 Or Profile.Report164 Or
			Profile.Report165 Or Profile.Report166) <> 0 Then
			' Report71 alone yields Sections 5, 8, 11, 13 and 23, and Report166 alone yields
			' Sections 6, 8, 11 and 23.
			Profile.Section11 = 1
		End If
		
		' Section 12 takes the reports that Sections 7 and 8 leave out: 49–56 and 118–125.
		If (Profile.Report118 Or Profile.Report119 Or Profile.Report120 Or Profile.Report49 Or Profile.Report50 Or Profile.Report51 Or
			Profile.Report121 Or Profile.Report122 Or Profile.Report123 Or Profile.Report52 Or Profile.Report53 Or Profile.Report54 Or
			Profile.Report124 Or Profile.Report125 Or Profile.Report55 Or Profile.Report56) <> 0 Then
			' Report118 alone yields Sections 6, 12 and 21. Section 12's reports appear in none of
			' Sections 7 to 11, so it is the only flag among those six that they raise.
			Profile.Section12 = 1
		End If
		
		' Sections 13 to 20 each take the report in the same position of six eight-report runs:
		' 41–48, 49–56, 63–70, 71–78, 79–86 and 87–94. Section 13 takes the first of each run,
		' Section 14 the second, and so on. So Report44, fourth in its run, sets Section 16. A
		' report outside those runs sets none of Sections 13 to 20.
		If (Profile.Report41 Or Profile.Report79 Or Profile.Report87 Or Profile.Report63 Or Profile.Report71 Or Profile.Report49) <> 0 Then
			' Only the first report of each run reaches Section 13. So Report41 alone sets
			' Sections 5, 8, 9, 13 and 21.
			Profile.Section13 = 1
		End If
		
		If (Profile.Report42 Or Profile.Report80 Or Profile.Report88 Or Profile.Report64 Or Profile.Report72 Or Profile.Report50) <> 0 Then
			' A report's position within its run, not its number, picks the section. Report50 is
			' second in 49–56, so it lands here alongside 42, 64, 72, 80 and 88.
			Profile.Section14 = 1
		End If
		
		If (Profile.Report43 Or Profile.Report81 Or Profile.Report89 Or Profile.Report65 Or Profile.Report73 Or Profile.Report51) <> 0 Then
			Profile.Section15 = 1
		End If
		
		If (Profile.Report44 Or Profile.Report82 Or Profile.Report90 Or Profile.Report66 Or Profile.Report74 Or Profile.Report52) <> 0 Then
			' Report74 reaches this block as fourth in run 71–78. Alone, it sets Sections 5, 8,
			' 11, 16, 21 and 22.
			Profile.Section16 = 1
		End If
		
		If (Profile.Report45 Or Profile.Report83 Or Profile.Report91 Or Profile.Report67 Or Profile.Report75 Or Profile.Report53) <> 0 Then
			Profile.Section17 = 1
		End If
		
		If (Profile.Report46 Or Profile.Report84 Or Profile.Report92 Or Profile.Report68 Or Profile.Report76 Or Profile.Report54) <> 0 Then
			Profile.Section18 = 1
		End If
		
		If (Profile.Report47 Or Profile.Report85 Or Profile.Report93 Or Profile.Report69 Or Profile.Report77 Or Profile.Report55) <> 0 Then
			Profile.Section19 = 1
		End If
		
		If (Profile.Report48 Or Profile.Report86 Or Profile.Report94 Or Profile.Report70 Or Profile.Report78 Or Profile.Report56) <> 0 Then
			' Across the eight blocks, each of Sections 13 to 20 lists six reports, and the 48
			' reports in the runs each appear in exactly one block. Several of these flags end up
			' on together when reports in different positions are nonzero.
			Profile.Section20 = 1
		End If
		
		' Among Report1 to Report29, Section 21 takes 1, 4, 6 and 9–15, Section 22 takes 2, 5, 7
		' and 16–21, and Section 23 takes 3, 8 and 22–29. Above 29, reports are listed one by one
		' for each of these three sections.
		If (Profile.Report30 Or Profile.Report31 Or Profile.Report32 Or Profile.Report33 Or Profile.Report34 Or Profile.Report35 Or
			Profile.Report36 Or Profile.Report37 Or Profile.Report38 Or Profile.Report39 Or Profile.Report40 Or Profile.Report41 Or
			Profile.Report42 Or Profile.Report43 Or Profile.Report49 Or Profile.Report50 Or Profile.Report51 Or Profile.Report63 Or
			Profile.Report64 Or Profile.Report65 Or Profile.Report72 Or Profile.Report73 Or Profile.Report74 Or Profile.Report79 Or
			Profile.Report80 Or Profile.Report81 Or Profile.Report87 Or Profile.Report88 Or Profile.Report89 Or Profile.Report95 Or
			Profile.Report96 Or Profile.Report97 Or Profile.Report98 Or Profile.Report99 Or Profile.Report99 Or Profile.Report100 Or
			Profile.Report101 Or Profile.Report102 Or Profile.Report103 Or Profile.Report104 Or Profile.Report105 Or Profile.Report106 Or
			Profile.Report107 Or Profile.Report108 Or Profile.Report109 Or Profile.Report110 Or Profile.Report111 Or Profile.Report112 Or
			Profile.Report118 Or Profile.Report119 Or Profile.Report120 Or Profile.Report135 Or Profile.Report136 Or Profile.Report137 Or
			Profile.Report144 Or Profile.Report145 Or Profile.Report146 Or Profile.Report151 Or Profile.Report152 Or Profile.Report143 Or
			Profile.Report153 Or Profile.Report159 Or Profile.Report160 Or Profile.Report161 Or Profile.Report9 Or Profile.Report10 Or
			Profile.Report11 Or Profile.Report12 Or Profile.Report13 Or Profile.Report14 Or Profile.Report15 Or Profile.Report1 Or
			Profile.Report4 Or Profile.Report6) <> 0 Then
			' Section 21 reads 73 distinct reports, Section 22 reads 51 and Section 23 reads 44.
			' That totals 168, two more than the 166 reports, because Report74 and Report146 each
			' appear in both Section 21 and Section 22. Every other report from 1 to 166 appears
			' in exactly one of the three.
			Profile.Section21 = 1
		End If
		
		If (Profile.Report44 Or Profile.Report45 Or Profile.Report46 Or Profile.Report52 Or Profile.Report53 Or Profile.Report54 Or
			Profile.Report57 Or Profile.Report58 Or Profile.Report59 Or Profile.Report66 Or Profile.Report67 Or Profile.Report68 Or
			Profile.Report74 Or Profile.Report75 Or Profile.Report76 Or Profile.Report82 Or Profile.Report83 Or Profile.Report84 Or
			Profile.Report90 Or Profile.Report91 Or Profile.Report92 Or Profile.Report113 Or Profile.Report114 Or Profile.Report115 Or
			Profile.Report121 Or Profile.Report122 Or Profile.Report123 Or Profile.Report126 Or Profile.Report129 Or Profile.Report132 Or
			Profile.Report138 Or Profile.Report139 Or Profile.Report140 Or Profile.Report146 Or Profile.Report147 Or Profile.Report148 Or
			Profile.Report154 Or Profile.Report155 Or Profile.Report156 Or Profile.Report162 Or Profile.Report163 Or Profile.Report164 Or
			Profile.Report16 Or Profile.Report17 Or Profile.Report18 Or Profile.Report19 Or Profile.Report20 Or Profile.Report21 Or
			Profile.Report2 Or Profile.Report5 Or Profile.Report7) <> 0 Then
			' Report126, Report129 and Report132 reach Section 22 one at a time, while the two
			' reports after each of them go to Section 23. Report126 alone sets Sections 6, 7, 9
			' and 22.
			Profile.Section22 = 1
		End If
		
		If (Profile.Report47 Or Profile.Report48 Or Profile.Report55 Or Profile.Report56 Or Profile.Report60 Or Profile.Report61 Or
			Profile.Report62 Or Profile.Report69 Or Profile.Report70 Or Profile.Report71 Or Profile.Report77 Or Profile.Report78 Or
			Profile.Report85 Or Profile.Report86 Or Profile.Report93 Or Profile.Report94 Or Profile.Report116 Or Profile.Report117 Or
			Profile.Report124 Or Profile.Report125 Or Profile.Report127 Or Profile.Report128 Or Profile.Report130 Or Profile.Report131 Or
			Profile.Report133 Or Profile.Report134 Or Profile.Report141 Or Profile.Report142 Or Profile.Report149 Or Profile.Report150 Or
			Profile.Report157 Or Profile.Report158 Or Profile.Report165 Or Profile.Report166 Or Profile.Report22 Or Profile.Report23 Or
			Profile.Report24 Or Profile.Report25 Or Profile.Report26 Or Profile.Report27 Or Profile.Report28 Or Profile.Report29 Or
			Profile.Report3 Or Profile.Report8) <> 0 Then
			' Section 23 mostly takes the tail of each group above 29, such as 47 and 48 from
			' 41–48 and 165 and 166 from 159–166. Report71 heads its run yet still lands here.
			' Report3 alone sets Sections 1 and 23.
			Profile.Section23 = 1
		End If
		
	End Sub
End Class
End Namespace
