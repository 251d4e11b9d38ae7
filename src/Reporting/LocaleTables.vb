' Maps a numeric field index to a set of labels, fetching each one with GetString from a numeric
' id. FillLocaleNames replaces the caller's array through ByRef. Most indices get a seven-slot
' array (0 to 6) in which slot 1 holds a field-specific string and slots 4 and 6 hold the same two
' shared strings. Index 34 instead gets a 96-slot array with slots 1 to 8 filled. Unassigned slots
' stay Nothing, and an index with no matching Case leaves the caller's array exactly as passed in.
Option Strict Off
Option Explicit On
Imports System.Math

Namespace Reporting
Module LocaleTables
    ''' <summary>
    ''' fieldIndex is only read, never changed, even though it is passed ByRef. labels must be ByRef
    ''' because ReDim creates a new array, and only a ByRef parameter lets that new array reach the
    ''' caller. Any array the caller held before a matched call is discarded rather than resized
    ''' with its contents kept, since no Preserve is used.
    ''' </summary>
    Public Sub FillLocaleNames(ByRef fieldIndex As Integer, ByRef labels() As String)

            ' Matching is by exact value or inclusive range. The indices handled are 6 to 39, 43
            ' to 61, 63, 64 and 145 to 155, so values such as 0 to 5, 40 to 42, 62, 65 to 144 and
            ' anything above 155 fall through without touching labels.
            Select Case fieldIndex
                Case 6 'SEQUENCE NUMBER(5)
                    ' ReDim labels(6) yields indices 0 to 6, seven slots. Slots 0, 2, 3 and 5 are
                    ' left Nothing here and in every other seven-slot branch below, so code
                    ' reading them must allow for Nothing.
                    ReDim labels(6)
                    ' Slot 1's id differs from branch to branch, while slots 4 and 6 use the same
                    ' two ids in every seven-slot branch.
                    labels(1) = GetString(1582009)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 7 'START(4)
                    ReDim labels(6)
                    labels(1) = GetString(1582130)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 8 'LINE NUMBER(4)
                    ReDim labels(6)
                    labels(1) = GetString(1582197)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 9 'Benefit Definition Version(3) 
                    ReDim labels(6)
                    labels(1) = GetString(1582327)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 10 'START ID(5)
                    ReDim labels(6)
                    labels(1) = GetString(1582402)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 11 'BENEFIT DESC(linked FK2)
                    ReDim labels(6)
                    labels(1) = GetString(1582572)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 12 'Parameter Height(5)
                    ReDim labels(6)
                    labels(1) = GetString(1582687)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 13 'validity_code length 20
                    ReDim labels(6)
                    labels(1) = GetString(1582833)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 14 'NAME length 20
                    ReDim labels(6)
                    labels(1) = GetString(1582971)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 15 'MAX OCCURRENCES(6)
                    ReDim labels(6)
                    labels(1) = GetString(1583107)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 16 'LINKED BENEFIT SEQ NO(6)
                    ReDim labels(6)
                    labels(1) = GetString(1583253)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 17 'LEVEL COMMENTS(8)
                    ReDim labels(6)
                    labels(1) = GetString(1583344)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 18 'parameters length 40
                    ReDim labels(6)
                    labels(1) = GetString(1583508)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 19 'Cover Code(10)
                    ReDim labels(6)
                    labels(1) = GetString(1583658)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 20 'Bnf Defn Ver ID(3) 
                    ReDim labels(6)
                    labels(1) = GetString(1583763)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 21 'Service Type(10) 
                    ReDim labels(6)
                    labels(1) = GetString(1583880)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 22 'Benefit Type(4) 
                    ReDim labels(6)
                    labels(1) = GetString(1584010)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 23 'Claim Modulator(1) 
                    ReDim labels(6)
                    labels(1) = GetString(1584174)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 24 'Calculation Rule Name(3) 
                    ReDim labels(6)
                    labels(1) = GetString(1584281)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 25 'Calculation Rule Source(2)
                    ReDim labels(6)
                    labels(1) = GetString(1584360)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 26 'Benefit Component(with Cost comp & Service type concatntd)
                    ReDim labels(6)
                    labels(1) = GetString(1584457)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 27 'No Payment Months(integer 2)
                    ReDim labels(6)
                    ' From here through case 33 the slot-1 ids fall outside the ascending run used
                    ' by cases 6 to 26, but the layout of the resulting array is unchanged.
                    labels(1) = GetString(1023214)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 28 'guidelines len 30
                    ReDim labels(6)
                    labels(1) = GetString(1400629)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 29 'NO PAYMENT CONDITION(6)
                    ReDim labels(6)
                    labels(1) = GetString(1023740)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 30 'EXCESS CONDITION len 40
                    ReDim labels(6)
                    labels(1) = GetString(1031338)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 31 'ENTITLEMENT REVIEW CODE(3)
                    ReDim labels(6)
                    labels(1) = GetString(1032420)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 32 'Override(1)
                    ReDim labels(6)
                    labels(1) = GetString(1036889)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 33 'SVC KEY(8)
                    ReDim labels(6)
                    labels(1) = GetString(1045845)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' Case 34 is the one branch with a different shape: it returns 96 slots, indices 0
                ' to 95, of which only 1 to 8 receive strings. Slots 4 and 6 here get their own
                ' ids rather than the shared pair, so a caller that treats slot 4 or 6 as the
                ' shared labels will see different text for this index.
                Case 34
                    ' Slot 0 and slots 9 to 95 stay Nothing, so labels(9) through labels(95) are
                    ' 87 unset entries that a caller iterating the whole array will meet.
                    ReDim labels(95)
                    labels(1) = GetString(855352)
                    labels(2) = GetString(855401)
                    labels(3) = GetString(855430)
                    labels(4) = GetString(855469)
                    labels(5) = GetString(855502)
                    labels(6) = GetString(855551)
                    labels(7) = GetString(855612)
                    labels(8) = GetString(855669)

                Case 35 '"COVER NAME(4)"
                    ReDim labels(6)
                    labels(1) = GetString(849947)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' Listing 36 and 37 together gives both indices identical arrays, as does 38, 39
                ' below. The same sharing applies to the ranges 46 To 49, 50 To 53, 54 To 57 and
                ' 58 To 61.
                Case 36, 37 'BNFTS_CLMANT_CNTNG_PER_CD
                    ReDim labels(6)
                    labels(1) = GetString(1584538)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)
                Case 38, 39 'DECISION_CYC_CNTNG_PER_CD
                    ReDim labels(6)
                    labels(1) = GetString(1584635)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' Indices 40, 41 and 42 have no branch, so for them the array passed in is
                ' returned as is.
                Case 43
                    ReDim labels(6)
                    labels(1) = GetString(1584734)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 44
                    ReDim labels(6)
                    labels(1) = GetString(1584851)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 45
                    ReDim labels(6)
                    labels(1) = GetString(1585001)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' A range branch is inclusive at both ends: fieldIndex 46, 47, 48 and 49 all get
                ' slot 1 from the same id, and 50 moves to the next branch.
                Case 46 To 49 'Add Proc Code/ FROMsvc det
                    ReDim labels(6)
                    labels(1) = GetString(1585143)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 50 To 53
                    ReDim labels(6)
                    labels(1) = GetString(1585273)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 54 To 57
                    ReDim labels(6)
                    labels(1) = GetString(1585435)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 58 To 61
                    ReDim labels(6)
                    labels(1) = GetString(1585593)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' Index 62 sits between the 58 To 61 range and this case and has no branch of its
                ' own, so it leaves labels untouched.
                Case 63
                    ReDim labels(6)
                    labels(1) = GetString(1585708)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 64
                    ReDim labels(6)
                    labels(1) = GetString(1585791)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                ' Nothing handles 65 to 144, so the next matched index after 64 is 145, and 145,
                ' 146 and 147 share this branch.
                Case 145 To 147
                    ReDim labels(6)
                    labels(1) = GetString(1585886) 'BNFTSVC_REIMB_METH_CD
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 148  'BNFTSVC_SOURCE_CD
                    ReDim labels(6)
                    labels(1) = GetString(1586052)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 149
                    ReDim labels(6)
                    labels(1) = GetString(1586149)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 150
                    ReDim labels(6)
                    labels(1) = GetString(1586246)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 151
                    ReDim labels(6)
                    labels(1) = GetString(1586345)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 152 'BNFTSVC_MAX_COUNT
                    ReDim labels(6)
                    labels(1) = GetString(1586489) 'BNFTSVC_BFMODR_REQD_CD
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)
                Case 153
                    ReDim labels(6)
                    labels(1) = GetString(1586625)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)
                Case 154  'BNFTSVC_MAXRMBRSMT_APP_CD
                    ReDim labels(6)
                    labels(1) = GetString(1586791)
                    labels(4) = GetString(842591)
                    labels(6) = GetString(878443)

                Case 155 'BNFTSVC_ALLWBL_MAX_CD
                    ReDim labels(6)
                    labels(1) = GetString(1586949) 'MBRBNFTSVC_ALLWBL_AMT
                    labels(4) = GetString(842591)
                    ' This is the last branch and there is no Case Else, so a fieldIndex of 156 or
                    ' higher ends the Select with labels exactly as the caller supplied it,
                    ' possibly Nothing.
                    labels(6) = GetString(878443)
            End Select


    End Sub

End Module
End Namespace
