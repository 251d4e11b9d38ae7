' Turns per-stage standard deviations and group sizes of a two-group comparison of means into
' information values, information fractions and per-group sample sizes for each look of a group
' sequential design, then finds the look at which the observed Z first crosses an efficacy bound.
' ComputeStageBoundaries fills _looks: row 0 holds the plan, and each row uJ holds the schedule as
' known after look uJ, with stages up to uJ taken from observed sizes and later stages rescaled
' from row uJ - 1. It also sets _lookLimit, _numPeriods and the drift of each effect size, and
' adds a copy row _sectionCount2 + 1 when every look has data. DetermineStoppingStage depends on
' _lookLimit, so it must run after ComputeStageBoundaries; it stores the stopping look in
' _numRepeats and copies it into NumStagesFinal.
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa


    Private Sub ComputeStageBoundaries()

        Dim I, j As Integer
        Dim uJ, uK As Integer
        Dim uNum1, uNum2, uDen1, uProp1, uProp2, uProp3, uPropK As Double
        Dim uNN1min, uNN2min, uRel, uKmin, uVar As Double
        Dim uPropJ, uPropJKNLast, uPropKMin1J, uPropKMin1KNLast, uPropksubmin1KNLast As Double


        For I = 1 To _looks(0).NumStages
            With _looks(I)
                ReDim .InfoPropsAct(_looks(0).NumStages)
                ReDim .InfoVal(_looks(0).NumStages)
                For j = 1 To _looks(0).NumStages
                    .InfoPropsAct(j) = _looks(I - 1).InfoPropsAct(j)
                Next
                'compute final prop info on TOTAL NUMBER, unconstrained
                .InfoVal(_looks(0).NumStages) = 0
                .InfoVal(_looks(0).NumStages) += Pow(_looks(0).Sig1K(I), 2) / .M1.N
                .InfoVal(_looks(0).NumStages) += Pow(_looks(0).Sig2K(I), 2) / .M2.N
                If .InfoVal(_looks(0).NumStages) > 0 Then .InfoVal(_looks(0).NumStages) = 1 / .InfoVal(_looks(0).NumStages)
                ' Total information is the inverse of s1²/n1 + s2²/n2, using the last stage's
                ' deviations and the last look's model sizes.
                .InfoVal(_looks(0).NumStages) = CombinedInverseVariance(_looks(0).Sig1K(_looks(0).NumStages), _looks(0).Sig2K(_looks(0).NumStages), _looks(_looks(0).NumStages).M1.N, _looks(_looks(0).NumStages).M2.N)
                .InfoVal(I) = CombinedInverseVariance(_looks(0).Sig1Stg(I), _looks(0).Sig2Stg(I), .M1.N, .M2.N)
                .InfoPropsAct(I) = .InfoVal(I) / .InfoVal(_looks(0).NumStages)
                uProp1 = .InfoPropsAct(I)
                uProp2 = .InfoPropsAct(_looks(0).NumStages)
                uProp3 = _looks(I - 1).InfoPropsAct(I)
                ' Later stages, apart from the last, map the old interval [old fraction at I,
                ' final fraction] linearly onto [new fraction at I, final fraction]. For example,
                ' new 0.4, final 1, old 0.3 and old stage j 0.65 give 0.4 + 0.6 × 0.35 / 0.7 =
                ' 0.7.
                For j = I + 1 To _looks(0).NumStages - 1
                    uPropK = _looks(I - 1).InfoPropsAct(j)
                    .InfoPropsAct(j) = uProp1
                    uNum1 = uProp2 - uProp1
                    uNum2 = uPropK - uProp3
                    uDen1 = uProp2 - uProp3
                    ' When the old interval has zero width, the stage keeps the new fraction at I.
                    If uDen1 <> 0 Then .InfoPropsAct(j) += uNum1 * uNum2 / uDen1
                Next
            End With
        Next

        'find initial # in first stage and constrain prop info on stages to difference from first stage

        _lookLimit = _looks(0).NumStagesData
        ' uNN1min is the planned total information, and -1.7E+308 marks a non-positive sum.
        uNN1min = Pow(_looks(0).Sig1K(0), 2) / _looks(0).N1(_sectionCount2) + Pow(_looks(0).Sig2K(0), 2) / _looks(0).N2(_sectionCount2)
        ' uRel is the n2/n1 allocation ratio, used below to split a total between the groups.
        uRel = _looks(0).N2(_sectionCount2) / _looks(0).N1(_sectionCount2)
        If uNN1min > 0 Then
            uNN1min = 1.0# / uNN1min
        Else
            uNN1min = -1.7E+308
        End If
        uKmin = MeanStats.Sigma1(0) * MeanStats.Sigma1(0) / _looks(0).N1(_looks(0).NumStages) + MeanStats.Sigma2(0) * MeanStats.Sigma2(0) / _looks(0).N2(_looks(0).NumStages)
        uKmin = 1 / uKmin
        uJ = 0
        With _looks(0)
            ' The planned row takes the full information as its maximum and assigns each earlier
            ' stage its fraction of the planned N1, N2 and information.
            .InfoVal(_sectionCount2) = CombinedInverseVariance(.Sig1K(0), .Sig2K(0), .N1(0), .N2(0))
            .InfoValMax = .InfoVal(_sectionCount2)
            .InfoPropsAct(_sectionCount2) = 1.0#
            .InfoTitle = StringTable.GetString(1330357)
            For j = 1 To _sectionCount2 - 1
                uNN2min = .InfoPropsAct(j) * uNN1min
                .N1(j) = .InfoPropsAct(j) * .N1(_sectionCount2)
                .N2(j) = .InfoPropsAct(j) * .N2(_sectionCount2)
                .InfoVal(j) = .InfoPropsAct(j) * .InfoVal(_sectionCount2)
                ' Clone gives row j its own arrays, holding the planned entries filled up to stage
                ' j, so later writes to row j do not change row 0.
                _looks(j).N1 = CType(.N1.Clone, Double())
                _looks(j).N2 = CType(.N2.Clone, Double())
                _looks(j).N1In = CType(.N1In.Clone, Double())
                _looks(j).N2In = CType(.N2In.Clone, Double())
            Next
        End With


        ' When data exist for every stage, one extra period is counted for row _sectionCount2 + 1,
        ' built below.
        _numPeriods = _lookLimit
        If _lookLimit = _sectionCount2 Then _numPeriods += 1
        For uJ = 1 To _lookLimit
            With _looks(uJ)
                .InfoTitle = uJ.ToString
                For uK = uJ + 1 To _sectionCount2
                    ' Rows after uJ get cleared size arrays before the stage loop below refills
                    ' them.
                    ReDim _looks(uK).N1(_sectionCount2)
                    ReDim _looks(uK).N2(_sectionCount2)
                    ReDim _looks(uK).N1In(_sectionCount2)
                    ReDim _looks(uK).N2In(_sectionCount2)
                Next
            End With
            For uK = 1 To _sectionCount2
                With _looks(uK)
                    ' Each row measures its fractions against the planned full information from
                    ' row 0.
                    .InfoVal(_sectionCount2) = _looks(0).InfoVal(_sectionCount2) 'fill with sample info expected from 1st stage
                    .InfoValMax = .InfoVal(_sectionCount2) ' max info from above
                    .InfoPropsAct(_sectionCount2) = 1.0#
                    If uK < uJ Then
                        '1st stage values might need to change
                        If uJ > 1 Then

                            'changed on stages <uj+1
                            With _looks(uJ)
                                ' Stages before uJ keep the information and sizes already set,
                                ' with sizes taken from the diagonal row of each stage.
                                .InfoVal(uK) = _looks(uJ - 1).InfoVal(uK)
                                .InfoPropsAct(uK) = .InfoVal(uK) / .InfoVal(_sectionCount2)
                                .N1(uK) = _looks(uK).N1(uK)
                                .N2(uK) = _looks(uK).N2(uK)
                            End With
                        End If
                    ElseIf uK = uJ Then
                        ' on stage uj
                        If uK <= _lookLimit Then
                            ' At its own stage the row uses the model sizes actually reached, with
                            ' the fraction left at 0 when there is no maximum.
                            .N1(uK) = .M1.N 'model size
                            .N2(uK) = .M2.N
                            .InfoVal(uK) = CombinedInverseVariance(.Sig1Stg(uK), .Sig2Stg(uK), .N1(uK), .N2(uK))

                            If .InfoVal(_sectionCount2) > 0 Then
                                .InfoPropsAct(uK) = .InfoVal(uK) / .InfoVal(_sectionCount2)
                            Else
                                .InfoPropsAct(uK) = 0.0#
                            End If

                        End If
                    ElseIf uK > uJ Then
                        'after uj
                        If uK = _sectionCount2 Then
                            With _looks(uJ)
                                .InfoPropsAct(_sectionCount2) = 1.0#
                                .InfoVal(_sectionCount2) = _looks(0).InfoVal(_sectionCount2)
                                ' I = n1 / (s1² + s2²/r) when n2 = r·n1, so n1 = I(s1² + s2²/r).
                                ' For example, I = 10, s1 = s2 = 2 and r = 2 give n1 = 60 and n2 =
                                ' 120.
                                .N1(_sectionCount2) = .InfoVal(uK) * (Pow(.Sig1Stg(uK), 2) + Pow(.Sig2Stg(uK), 2) / uRel)
                                .N2(_sectionCount2) = .N1(uK) * uRel
                            End With
                        Else
                            'k before last stage
                            uPropJ = _looks(uJ).InfoPropsAct(uJ)
                            uPropJKNLast = _looks(uK).InfoPropsAct(_sectionCount2)
                            uPropKMin1J = _looks(uJ - 1).InfoPropsAct(uK)
                            uPropKMin1KNLast = _looks(uJ - 1).InfoPropsAct(uJ)
                            uPropksubmin1KNLast = _looks(uK - 1).InfoPropsAct(_sectionCount2)
                            With _looks(uJ)
                                ' The rescaled fraction gives this stage's information, and the
                                ' sizes then follow from the same inversion as at the final stage.
                                .InfoPropsAct(uK) = uPropJ + (uPropJKNLast - uPropJ) * (uPropKMin1J - uPropKMin1KNLast) / (uPropksubmin1KNLast - uPropKMin1KNLast)
                                .InfoVal(uK) = .InfoPropsAct(uK) * .InfoVal(_sectionCount2)
                                .N1(uK) = .InfoVal(uK) * (Pow(.Sig1Stg(uK), 2) + (Pow(.Sig2Stg(uK), 2) / uRel))
                                .N2(uK) = .N1(uK) * uRel
                            End With
                        End If
                    End If
                End With


            Next
        Next
        ' The extra row copies the final look so that it can be renormalised separately below.
        If _lookLimit = _sectionCount2 Then
            With _looks(_sectionCount2 + 1)
                .N1 = CType(_looks(_sectionCount2).N1.Clone, Double())
                .N2 = CType(_looks(_sectionCount2).N2.Clone, Double())
                .Sig1Stg = CType(_looks(_sectionCount2).Sig1Stg.Clone, Double())
                .Sig2Stg = CType(_looks(_sectionCount2).Sig2Stg.Clone, Double())
                .InfoVal = CType(_looks(_sectionCount2).InfoVal.Clone, Double())
                .InfoValMax = .InfoVal(_sectionCount2)
                .InfoPropsAct = CType(_looks(_sectionCount2).InfoPropsAct.Clone, Double())
                .InfoTitle = _sectionCount2.ToString & StringTable.GetString(1330408)
            End With
        End If

        If _sectionCount2 = _lookLimit Then
            For uK = _sectionCount2 To _sectionCount2 + 1
                For uJ = 1 To _sectionCount2
                    With _looks(uK)
                        If uK = _sectionCount2 Then
                            If uJ = _sectionCount2 Then
                                'final effect for each possible stage eff for stage
                                uProp1 = -1.7E+308
                                ' Row _sectionCount2 expresses its final information against the
                                ' maximum planned by the previous look, so it can exceed 1.
                                ' -1.7E+308 marks a non-positive divisor.
                                If _looks(_sectionCount2 - 1).InfoVal(_sectionCount2) > 0 Then
                                    uProp1 = .InfoVal(uJ) / _looks(_sectionCount2 - 1).InfoVal(_sectionCount2)
                                End If
                                .InfoPropsAct(uJ) = uProp1
                            End If

                        ElseIf uK = _sectionCount2 + 1 Then
                            ' The extra row divides by its own final information, so its last
                            ' fraction is 1.
                            uProp1 = -1.7E+308
                            If .InfoVal(_sectionCount2) > 0 Then
                                uProp1 = .InfoVal(uJ) / .InfoVal(_sectionCount2)
                            End If
                            .InfoPropsAct(uJ) = uProp1
                        End If
                    End With
                Next
            Next
        End If

        'compute drift for each effect size
        With _looks(0)
            If .N1(_sectionCount2) > 0 And .N2(_sectionCount2) > 0 And .Sig1Stg(_sectionCount2) > 0 And .Sig2Stg(_sectionCount2) > 0 Then
                ' Drift is |delta| divided by the standard error of the planned final difference.
                ' For example, delta 2 and an error of 0.5 give drift 4; any non-positive input
                ' sets every drift to 0.
                uVar = Sqrt(.Sig1Stg(_sectionCount2) ^ 2 / .N1(_sectionCount2) + .Sig2Stg(_sectionCount2) ^ 2 / .N2(_sectionCount2))
                For uJ = 1 To .NumDels
                    If uVar > 0 Then
                        .Del(uJ).Drift = Abs(.Del(uJ).Delta) / uVar
                    Else
                        .Del(uJ).Drift = 0.0#
                    End If
                Next
            Else
                For uJ = 1 To .NumDels
                    .Del(uJ).Drift = 0.0#
                Next
            End If
        End With

    End Sub
    ''' <summary>
    ''' Each look defaults to Continu. AlternativeHypo 0 tests both bounds of the first effect size,
    ''' 1 tests only the lower bound and 2 tests only the upper bound. The first crossing records
    ''' the look and leaves the loop.
    ''' </summary>
    Private Sub DetermineStoppingStage()
        Dim uK As Integer
        _numRepeats = 0
        'determine when a stop is warranted; if none, just use action for last stage
        For uK = 1 To _lookLimit
            With _looks(uK)
                .Action = Enums._GSAction.Continu
                Select Case _looks(0).AlternativeHypo
                    Case Is = 0
                        If .Z < .Del(1).EffBndLow(uK) Then
                            .Action = Enums._GSAction.CrossedLowerEff
                            _numRepeats = uK
                            Exit For
                        ElseIf .Z > .Del(1).EffBndUp(uK) Then
                            .Action = Enums._GSAction.CrossedUpperEff
                            _numRepeats = uK
                            Exit For
                        End If
                    Case Is = 1
                        If .Z < .Del(1).EffBndLow(uK) Then
                            .Action = Enums._GSAction.CrossedLowerEff
                            _numRepeats = uK
                            Exit For
                        End If
                    Case Is = 2
                        If .Z > .Del(1).EffBndUp(uK) Then
                            .Action = Enums._GSAction.CrossedUpperEff
                            _numRepeats = uK
                            Exit For
                        End If
                End Select

                ' At or after the last planned stage, a look with no crossing ends the design with
                ' AcceptLastStage.
                If uK >= _sectionCount2 And .Action = Enums._GSAction.Continu Then .Action = Enums._GSAction.AcceptLastStage
                If uK >= _sectionCount2 Then _numRepeats = uK
            End With
            If _numRepeats > 0 Then Exit For
            ' When no stop occurs before _lookLimit, the stop look is the last look with data.
            If uK = _lookLimit Then _numRepeats = _lookLimit
        Next
        ' Rows 0 through _sectionCount2 share the same final stage count.
        For uK = 0 To _sectionCount2
            _looks(uK).NumStagesFinal = _numRepeats
        Next

    End Sub

End Class
End Namespace
