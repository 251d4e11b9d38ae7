' Builds per-look tables of sample sizes, information values and information proportions for a
' two-means group sequential design, then records how many stages were actually run. Look 0 holds
' the planned design, scaled from the final sizes N1(0) and N2(0). Each interim look mixes
' observed sizes for the stages already reached with projections for the later ones. The final
' look either gathers each interim look's own-stage values or falls back to the plan.
' _actualStages and each reached look's M1.N, M2.N and stage sigmas must be set before
' ComputeStageValues runs, and ApplyFinalStageCount copies that count to the looks.
Option Strict Off
Option Explicit On


Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS


#Region "Group Sequential Procedures.  This routine handles all of the Two Means procedures.  "

    Private Sub ComputeStageValues()
        Dim StageNum As Integer
        Dim Mult As Double
        Dim PowerMult As Double
        Dim StartProp As Double
        Dim TargetProp As Double
        Dim BaseProp As Double
        Dim Stage As Integer
        Dim i As Integer

        ' Arrays here are sized NumStages+1, so stages use indexes 1 to NumStages and index 0 of
        ' N1 and N2 holds the final planned size.
        With _looks(0)
            .InfoVal = New Double(_looks(0).NumStages) {}
            .InfoMaxVal = New Double(_looks(0).NumStages) {}

            For StageNum = 1 To _looks(0).NumStages
                ' Planned stage sizes are the final sizes times the planned cumulative proportion;
                ' for example, N1(0)=200 and a proportion of 0.25 give 50.
                .N1(StageNum) = .N1(0) * .InfoPropsAct(StageNum)
                .N2(StageNum) = .N2(0) * .InfoPropsAct(StageNum)
                .InfoMaxVal(StageNum) = GetOneSampleNAtStage(_looks(0).Sig1K(StageNum), _looks(0).Sig2K(StageNum), .N1(0), .N2(0))
                .InfoVal(StageNum) = .InfoPropsAct(StageNum) * .InfoMaxVal(StageNum)
            Next

            ' Index 0 keeps the last stage's maximum information so it can be looked up without
            ' the stage count.
            .InfoMaxVal(0) = .InfoMaxVal(_looks(0).NumStages)

            ' Mult is the planned allocation ratio N2/N1, used below to split projected totals
            ' between the groups; an N1(0) of zero makes it infinite or NaN.
            Mult = _looks(0).N2(0) / _looks(0).N1(0)

            For Stage = 1 To _looks(0).NumStages - 1
                With _looks(Stage)

                    .InfoPropsAct = New Double(_looks(0).NumStages) {}
                    .InfoVal = New Double(_looks(0).NumStages) {}
                    .InfoMaxVal = New Double(_looks(0).NumStages) {}
                    .N1 = New Double(_looks(0).NumStages) {}
                    .N2 = New Double(_looks(0).NumStages) {}
                    .FinalN1 = New Double(_looks(0).NumStages) {}
                    .FinalN2 = New Double(_looks(0).NumStages) {}
                    .N1In = New Double(_looks(0).NumStages) {}
                    .N2In = New Double(_looks(0).NumStages) {}

                    For i = 1 To _looks(0).NumStages
                        ' Looks up to the number of stages actually run get observed and projected
                        ' values, and any later look only mirrors the plan.
                        If Stage <= _actualStages Then

                            If i <= Stage Then

                                ' Stages already reached use observed counts but keep the planned
                                ' maximum information, so their proportion is observed information
                                ' over the planned maximum.
                                .N1(i) = _looks(i).M1.N
                                .N2(i) = _looks(i).M2.N
                                .InfoVal(i) = GetOneSampleNAtStage(.Sig1Stg(i), .Sig2Stg(i), .N1(i), .N2(i))
                                .InfoMaxVal(i) = _looks(0).InfoMaxVal(i)
                                ' FinalN1 turns the stage information back into a first-group size
                                ' using this stage's sigmas and Mult, and FinalN2 keeps the
                                ' planned ratio.
                                .FinalN1(i) = .InfoVal(i) * (.Sig1K(i) ^ 2 + (.Sig2K(i) ^ 2) / Mult)
                                .FinalN2(i) = .FinalN1(i) * Mult

                                .InfoPropsAct(i) = .InfoVal(i) / .InfoMaxVal(i)
                            Else


                                ' Later stages are projected from the current look. When
                                ' RemainLookProps is 0, planned proportions are rescaled linearly
                                ' so the planned proportion at Stage maps to the observed one and
                                ' 1 stays 1; for example, observed 0.4, planned 0.5 at Stage and
                                ' planned 0.75 at i give 0.4 + 0.6 × 0.25 / 0.5 = 0.7. StartProp
                                ' reads the value this loop set when i equalled Stage.
                                If _meanResults.RemainLookProps = 0 Then
                                    StartProp = _looks(Stage).InfoPropsAct(Stage)
                                    PowerMult = 1
                                    TargetProp = _looks(0).InfoPropsAct(i)
                                    BaseProp = _looks(0).InfoPropsAct(Stage)
                                    .InfoPropsAct(i) = StartProp + (PowerMult - StartProp) * (TargetProp - BaseProp) / (PowerMult - BaseProp)
                                Else
                                    ' Otherwise the planned proportion is kept unless it falls
                                    ' below the previous stage's value, which at i = Stage+1 is
                                    ' the observed one; in that case the same rescaling keeps the
                                    ' sequence from dropping.
                                    .InfoPropsAct(i) = _looks(0).InfoPropsAct(i)
                                    If .InfoPropsAct(i) < .InfoPropsAct(i - 1) Then
                                        StartProp = _looks(Stage).InfoPropsAct(Stage)
                                        PowerMult = 1
                                        TargetProp = _looks(0).InfoPropsAct(i)
                                        BaseProp = _looks(0).InfoPropsAct(Stage)
                                        .InfoPropsAct(i) = StartProp + (PowerMult - StartProp) * (TargetProp - BaseProp) / (PowerMult - BaseProp)
                                    End If
                                End If

                                ' Projected stages inherit the maximum information from the stage
                                ' before, which traces back to the planned maximum at Stage.
                                .InfoMaxVal(i) = .InfoMaxVal(i - 1)
                                .InfoVal(i) = .InfoMaxVal(i) * .InfoPropsAct(i)
                                .FinalN1(i) = .InfoMaxVal(i) * (.Sig1K(i) ^ 2 + (.Sig2K(i) ^ 2) / Mult)
                                .FinalN2(i) = .FinalN1(i) * Mult

                                ' Projected sizes are the projected final sizes scaled by the
                                ' projected proportion.
                                .N1(i) = .FinalN1(i) * .InfoPropsAct(i)
                                .N2(i) = .FinalN2(i) * .InfoPropsAct(i)

                            End If
                        Else
                            ' Looks beyond the stages run copy the planned sizes and proportions
                            ' and take the planned final sizes as their final targets.
                            .N1(i) = _looks(0).N1(i)
                            .N2(i) = _looks(0).N2(i)
                            .FinalN1(i) = _looks(0).N1(_looks(0).NumStages)
                            .FinalN2(i) = _looks(0).N2(_looks(0).NumStages)

                            .InfoVal(i) = GetOneSampleNAtStage(.Sig1Stg(i), .Sig2Stg(i), .N1(i), .N2(i))
                            .InfoMaxVal(i) = GetOneSampleNAtStage(.Sig1K(i), .Sig2K(i), .FinalN1(i), .FinalN2(i))
                            .InfoPropsAct(i) = _looks(0).InfoPropsAct(i)
                        End If
                    Next
                End With
            Next
        End With


        With _looks(_looks(0).NumStages)
            .InfoPropsAct = New Double(_looks(0).NumStages) {}
            .InfoVal = New Double(_looks(0).NumStages) {}
            .InfoMaxVal = New Double(_looks(0).NumStages) {}
            .N1 = New Double(_looks(0).NumStages) {}
            .N2 = New Double(_looks(0).NumStages) {}
            .FinalN1 = New Double(_looks(0).NumStages) {}
            .FinalN2 = New Double(_looks(0).NumStages) {}
            .N1In = New Double(_looks(0).NumStages) {}
            .N2In = New Double(_looks(0).NumStages) {}

            ' When every stage ran, each earlier stage takes the values computed at its own look,
            ' and the last stage uses the observed sizes with a proportion of 1.
            If _actualStages = _looks(0).NumStages Then
                For i = 1 To _looks(0).NumStages - 1
                    .N1(i) = _looks(i).M1.N
                    .N2(i) = _looks(i).M2.N
                    .InfoPropsAct(i) = _looks(i).InfoPropsAct(i)
                    .FinalN1(i) = _looks(i).FinalN1(i)
                    .FinalN2(i) = _looks(i).FinalN2(i)
                    .InfoVal(i) = _looks(i).InfoVal(i)
                    .InfoMaxVal(i) = _looks(i).InfoMaxVal(i)
                Next

                .N1(_looks(0).NumStages) = _looks(_looks(0).NumStages).M1.N
                .N2(_looks(0).NumStages) = _looks(_looks(0).NumStages).M2.N

                .InfoPropsAct(_looks(0).NumStages) = 1.0#
                .FinalN1(_looks(0).NumStages) = _looks(_looks(0).NumStages).M1.N
                .FinalN2(_looks(0).NumStages) = _looks(_looks(0).NumStages).M2.N
                ' InfoVal and InfoMaxVal come from the same call, so the final stage's information
                ' equals its maximum.
                .InfoVal(_looks(0).NumStages) = GetOneSampleNAtStage(.Sig1Stg(_looks(0).NumStages), .Sig2Stg(_looks(0).NumStages), .N1(_looks(0).NumStages), .N2(_looks(0).NumStages))
                .InfoMaxVal(_looks(0).NumStages) = GetOneSampleNAtStage(.Sig1Stg(_looks(0).NumStages), .Sig2Stg(_looks(0).NumStages), .N1(_looks(0).NumStages), .N2(_looks(0).NumStages))
            Else
                ' If fewer stages ran, the final look mirrors the plan, just as the unreached
                ' interim looks do.
                For i = 1 To _looks(0).NumStages
                    .N1(i) = _looks(0).N1(i)
                    .N2(i) = _looks(0).N2(i)
                    .FinalN1(i) = _looks(0).N1(_looks(0).NumStages)
                    .FinalN2(i) = _looks(0).N2(_looks(0).NumStages)
                    .InfoVal(i) = GetOneSampleNAtStage(.Sig1Stg(i), .Sig2Stg(i), .N1(i), .N2(i))
                    .InfoMaxVal(i) = GetOneSampleNAtStage(.Sig1K(i), .Sig2K(i), .FinalN1(i), .FinalN2(i))
                    .InfoPropsAct(i) = _looks(0).InfoPropsAct(i)
                Next
            End If
        End With
    End Sub
    ''' <summary>
    ''' Stores the count of stages actually run in Offset and in NumStagesFinal of looks 0 through
    ''' _sampleCount, so it must come after _actualStages is set.
    ''' </summary>
    Private Sub ApplyFinalStageCount()
        Dim i As Integer
        Offset = _actualStages
        For i = 0 To _sampleCount
            _looks(i).NumStagesFinal = _actualStages
        Next
    End Sub

#End Region

End Class
End Namespace
