' Classifies each look of a group sequential design by comparing its Z statistic with the boundary
' sets held in look d, and records efficacy or futility crossings in ZTypes. Design settings come
' from _looks(0), Z values from _looks(1) through _looks(_sampleCount), and boundary arrays (BE,
' BFE, BH, BFH) from _looks(d), each indexed by look number. AlternativeHypo sets the direction:
' value 2 tests the upper bounds (HiBndZ), any other value the lower bounds (LoBndZ). Once every
' look is classified, section breaks are written to the shared report.
Option Strict Off
Option Explicit On

Namespace FENBEFEN

Partial Public NotInheritable Class TwoMeansGS

    '
    '            Purpose          : Finds out where the boundaries have been crossed and mark
    '                               them that they have been crossed.
    Private Sub MarkBoundaryCrossings(ByVal d As Integer)
        Dim top As Integer
        Dim rowsprinted As String

        ' Index 0 of look d's cumulative lower spending is reset to zero before the loop; the loop
        ' starts at look 1 and does not read it.
        _looks(d).BE.LoSpentCum(0) = 0

        ' Looks are classified independently in order. This method never writes NoCross, so a look
        ' that crosses nothing keeps whatever ZTypes value it already held.
        For top = 1 To _sampleCount

            ' The design code stored in _looks(0) chooses which boundary sets are compared; a code
            ' matching no Case leaves every look untouched.
            Select Case _looks(0).GSDesign
                Case 7
                    With _looks(d)
                        rowsprinted = "0"
                        ' A Z of -1.7E+308 marks a look with no statistic; the GoTo skips all
                        ' boundary tests, so that look is never classified.
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L20
                        End If
                        If (_looks(0).AlternativeHypo = 2) Then
                            ' This branch is empty: a Z above the BE upper bound is not marked,
                            ' and it also keeps the futility test from running, so design 7
                            ' records only futility crossings.
                            If (_looks(top).Z > .BE.HiBndZ(top)) Then
                            ElseIf (_looks(top).Z < .BFE.LoBndZ(top)) Then
                                rowsprinted = "6"
                                ZTypes(top) = _CrossType.CrossFutility
                            End If
                        Else
                            ' This is the mirror of the two-sided test for lower-side designs: a Z
                            ' below the BE lower bound is left unmarked, and only a Z above the
                            ' BFE upper bound becomes futility.
                            If (_looks(top).Z < .BE.LoBndZ(top)) Then
                            ElseIf (_looks(top).Z > .BFE.HiBndZ(top)) Then
                                rowsprinted = "6"
                                ZTypes(top) = _CrossType.CrossFutility
                            End If
                        End If
L20:
                    End With

                Case 2, 3
                    With _looks(d)
                        ' Design 2 writes AlternativeHypo = 2 into the shared settings, so this
                        ' look, every later look and any code reading _looks(0) afterwards use the
                        ' upper-side tests; design 3 keeps the stored direction.
                        If _looks(0).GSDesign = 2 Then _looks(0).AlternativeHypo = 2
                        rowsprinted = "0"
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L30
                        End If

                        If (_looks(0).AlternativeHypo = 2) Then
                            ' Crossing either the BE bound or the BH bound counts as efficacy. For
                            ' instance, if the BE upper bound is 2.5 and the BH lower bound is
                            ' -2.5, Z = 2.8 is efficacy via BE and Z = -2.8 is efficacy via BH.
                            If (_looks(top).Z > .BE.HiBndZ(top)) Then
                                rowsprinted = "3"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z < .BH.LoBndZ(top)) Then
                                rowsprinted = "4"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        Else
                            If (_looks(top).Z < .BE.LoBndZ(top)) Then
                                rowsprinted = "3"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z > .BH.HiBndZ(top)) Then
                                rowsprinted = "4"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        End If
L30:
                    End With

                Case 4
                    With _looks(d)
                        rowsprinted = "0"
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L40
                        End If
                        If (_looks(0).AlternativeHypo = 2) Then
                            ' Design 4 pairs BE efficacy with BFE futility. Efficacy is tested
                            ' first, so a Z meeting both conditions is marked efficacy.
                            If (_looks(top).Z > .BE.HiBndZ(top)) Then
                                rowsprinted = "5"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z < .BFE.LoBndZ(top)) Then
                                rowsprinted = "6"
                                ZTypes(top) = _CrossType.CrossFutility
                            End If
                        Else
                            If (_looks(top).Z < .BE.LoBndZ(top)) Then
                                rowsprinted = "5"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z > .BFE.HiBndZ(top)) Then
                                rowsprinted = "6"
                                ZTypes(top) = _CrossType.CrossFutility
                            End If
                        End If
L40:
                    End With

                Case 5, 6
                    With _looks(d)
                        ' Design 5 forces the upper-side direction in the shared settings in the
                        ' same way as design 2.
                        If _looks(0).GSDesign = 5 Then _looks(0).AlternativeHypo = 2
                        rowsprinted = "0"
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L60
                        End If

                        If (_looks(0).AlternativeHypo = 2) Then
                            ' The first test that succeeds decides the outcome. For instance, with
                            ' a BFH upper bound of 0.5, a BE upper bound of 2.5 and a BFE lower
                            ' bound of 1.0, Z = 0.8 passes the BFH test, misses BE and falls below
                            ' BFE, so it is marked futility.
                            If (_looks(top).Z > .BFH.HiBndZ(top)) Then
                                If (_looks(top).Z > .BE.HiBndZ(top)) Then
                                    rowsprinted = "7"
                                    ZTypes(top) = _CrossType.CrossEfficacy
                                ElseIf (_looks(top).Z < .BFE.LoBndZ(top)) Then
                                    rowsprinted = "8"
                                    ZTypes(top) = _CrossType.CrossFutility
                                End If
                            ElseIf (_looks(top).Z < .BFE.LoBndZ(top)) Then
                                ' If Z is below the BFE lower bound, it is efficacy only when it
                                ' is also below the BH lower bound; otherwise it stays unmarked
                                ' and the later tests are skipped.
                                If (_looks(top).Z < .BH.LoBndZ(top)) Then
                                    rowsprinted = "9"
                                    ZTypes(top) = _CrossType.CrossEfficacy
                                End If
                            ElseIf (_looks(top).Z < .BH.LoBndZ(top)) Then
                                ' This point is reached only when Z is neither above the BFH upper
                                ' bound nor below the BFE lower bound, so the BH and BE bounds are
                                ' tested on their own.
                                rowsprinted = "4"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z > .BE.HiBndZ(top)) Then
                                rowsprinted = "3"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        Else
                            ' This is the lower-side mirror of the nested tests above, with every
                            ' comparison reversed and the bounds swapped between Lo and Hi.
                            If (_looks(top).Z < .BFH.LoBndZ(top)) Then
                                If (_looks(top).Z < .BE.LoBndZ(top)) Then
                                    rowsprinted = "7"
                                    ZTypes(top) = _CrossType.CrossEfficacy
                                ElseIf (_looks(top).Z > .BFE.HiBndZ(top)) Then
                                    rowsprinted = "8"
                                    ZTypes(top) = _CrossType.CrossFutility
                                End If
                            ElseIf (_looks(top).Z > .BFE.HiBndZ(top)) Then
                                If (_looks(top).Z > .BH.HiBndZ(top)) Then
                                    rowsprinted = "9"
                                    ZTypes(top) = _CrossType.CrossEfficacy
                                End If
                            ElseIf (_looks(top).Z > .BH.HiBndZ(top)) Then
                                rowsprinted = "4"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            ElseIf (_looks(top).Z < .BE.LoBndZ(top)) Then
                                rowsprinted = "3"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        End If
L60:
                    End With

                Case 8, 9
                    With _looks(d)
                        ' Design 8 forces the upper-side direction. Designs 8 and 9 mark only
                        ' futility: Z must pass the BFH bound, must not pass the BE bound, and
                        ' must lie beyond the BFE bound.
                        If _looks(0).GSDesign = 8 Then _looks(0).AlternativeHypo = 2
                        rowsprinted = "0"
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L80
                        End If
                        If (_looks(0).AlternativeHypo = 2) Then
                            If (_looks(top).Z > .BFH.HiBndZ(top)) Then
                                If (_looks(top).Z > .BE.HiBndZ(top)) Then
                                ElseIf (_looks(top).Z < .BFE.LoBndZ(top)) Then
                                    rowsprinted = "8"
                                    ZTypes(top) = _CrossType.CrossFutility
                                End If
                            End If
                        Else
                            If (_looks(top).Z < .BFH.LoBndZ(top)) Then
                                If (_looks(top).Z < .BE.LoBndZ(top)) Then
                                ElseIf (_looks(top).Z > .BFE.HiBndZ(top)) Then
                                    rowsprinted = "8"
                                    ZTypes(top) = _CrossType.CrossFutility
                                End If
                            End If
                        End If
L80:
                    End With

                Case 1
                    With _looks(d)
                        rowsprinted = "0"
                        If (_looks(top).Z = -1.7E+308) Then
                            rowsprinted = ""
                            GoTo L100
                        End If

                        ' Design 1 checks only the BE bound on the chosen side, so it can only
                        ' ever record efficacy.
                        If (_looks(0).AlternativeHypo = 2) Then
                            If (_looks(top).Z > .BE.HiBndZ(top)) Then
                                rowsprinted = "1"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        Else
                            If (_looks(top).Z < .BE.LoBndZ(top)) Then
                                rowsprinted = "1"
                                ZTypes(top) = _CrossType.CrossEfficacy
                            End If
                        End If
L100:
                    End With

            End Select

        Next

        ' This runs once per call, after every look has been classified, not once per look.
        Reporting.ReportPrinter.WriteSectionBreaks(_report)

    End Sub

    ''' <summary>
    ''' These are the per-look crossing codes stored in ZTypes; this method assigns only
    ''' CrossEfficacy and CrossFutility.
    ''' </summary>
    Public Enum _CrossType As Integer
        NoCross = 0
        CrossEfficacy = 1
        CrossFutility = 2
    End Enum

End Class

End Namespace
