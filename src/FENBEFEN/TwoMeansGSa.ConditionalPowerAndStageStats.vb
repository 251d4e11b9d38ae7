' Computes per-look summaries for a two-group means design monitored over several stages, and
' prints a per-stage table of them. The shared _looks array holds design inputs at index 0
' (NumStages, N1In/N2In increments, TestAlpha, AlternativeHypo, design deltas) and per-look
' results at indices 1 and up. ComputeStageStats writes cumulative group sizes back into
' _looks(i).M1.N, M2.N and Dif.N, and fills MeanStats percentages and information.
' ComputeConditionalPower reads each look's Z statistic and InfoVal entries. WriteReport rebuilds
' the same cumulative counts for display.
Option Strict Off
Option Explicit On

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
    
    ''' <summary>
    ''' Conditional power for each interim look i and each delta k is Phi((Z*sqrt(Ii) -
    ''' zcrit*sqrt(IK) + delta*(IK - Ii)) / sqrt(IK - Ii)), where Ii is InfoVal(i) and IK is
    ''' InfoVal(_sectionCount2). For example, Z=1.5, Ii=25, IK=100, zcrit=1.96 and delta=0.2 give
    ''' (7.5 - 19.6 + 15) / 8.66 = 0.335, so CPwr is about 0.63.
    ''' </summary>
    Private Sub ComputeConditionalPower()
        Dim i As Integer
        Dim k As Integer
        Dim Ysubj As Double
        Dim Numer As Double
        Dim Denom As Double
        Dim ZSubJY As Double
        Dim AlphaTwo As Double
        Dim top as Double
        Dim battom As Double
        For i = 1 To _sectionCount2 - 1
            ' Index 0 of CPwr is unused. Each entry starts at -1.7E+308, which marks it as not
            ' computable. The marker stays when either information value is non-positive, or when
            ' Denom is 0 because the look already has the final information.
            ReDim _looks(i).CPwr(_looks(i).NumDels)
            For k = 1 To _looks(i).NumDels
                _looks(i).CPwr(k) = -1.7E+308
                ' Delta slot 2 is replaced by this look's observed difference, which gives power
                ' under the current trend. Every other slot copies the design delta from look 0.
                Select Case k
                    Case 2
                        _looks(i).Del(k).Delta = _looks(i).Diff
                    Case Else
                        _looks(i).Del(k).Delta = _looks(0).Del(k).Delta
                End Select
                ' Case 2 measures crossing the upper bound. Case 1 mirrors it by negating both Z
                ' and delta. Case 0 is two-sided and uses alpha/2.
                Select Case _looks(0).AlternativeHypo
                    Case Is = 2
                        Ysubj = Reporting.NormalDistribution.ComputeNormalQuantile(1 - _looks(0).TestAlpha)
                        If _looks(i).InfoVal(i) > 0 And _looks(i).InfoVal(_sectionCount2) > 0 Then
                            Numer = _looks(i).Dif.ZTest * Math.Sqrt(Math.Abs(_looks(i).InfoVal(i))) - Ysubj * Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2))) + _looks(i).Del(k).Delta _
                                    * (_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i))
                            Denom = Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i)))
                            If Denom > 0 Then _looks(i).CPwr(k) = Reporting.NormalDistribution.NormalCdf(Numer / Denom)
                        End If
                        Exit Select
                    Case Is = 1
                        ZSubJY = Reporting.NormalDistribution.ComputeNormalQuantile(1 - _looks(0).TestAlpha)
                        If _looks(i).InfoVal(i) > 0 And _looks(i).InfoVal(_sectionCount2) > 0 Then
                            Numer = -_looks(i).Dif.ZTest * Math.Sqrt(Math.Abs(_looks(i).InfoVal(i))) - ZSubJY * Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2))) - _looks(i).Del(k).Delta _
                                    * (_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i))
                            Denom = Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i)))
                            If Denom > 0 Then _looks(i).CPwr(k) = Reporting.NormalDistribution.NormalCdf(Numer / Denom)
                        End If
                    Case Is = 0
                        AlphaTwo = Reporting.NormalDistribution.ComputeNormalQuantile(1 - _looks(0).TestAlpha / 2)
                        If _looks(i).InfoVal(i) > 0 And _looks(i).InfoVal(_sectionCount2) > 0 Then
                            Numer = _looks(i).Dif.ZTest * Math.Sqrt(Math.Abs(_looks(i).InfoVal(i))) - AlphaTwo * Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2))) + _looks(i).Del(k).Delta _
                                    * (_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i))
                            Denom = Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i)))
                            top = -1.7E+308
                            If Denom > 0 Then top = Reporting.NormalDistribution.NormalCdf(Numer / Denom)
                            Numer = -_looks(i).Dif.ZTest * Math.Sqrt(Math.Abs(_looks(i).InfoVal(i))) - AlphaTwo * Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2))) - _looks(i).Del(k).Delta _
                                    * (_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i))
                            Denom = Math.Sqrt(Math.Abs(_looks(i).InfoVal(_sectionCount2) - _looks(i).InfoVal(i)))
                            battom = -1.7E+308
                            If Denom > 0 Then battom = Reporting.NormalDistribution.NormalCdf(Numer / Denom)
                            ' For the two-sided case, the probabilities of crossing each side are
                            ' added. The sum is stored only if both tails could be computed;
                            ' otherwise the sentinel stays.
                            If top > -1.7E+308 And battom > -1.7E+308 Then _looks(i).CPwr(k) = top + battom
                        End If
                        Exit Select
                    Case Else
                End Select
            Next k
        Next i
    End Sub
    
    Private Sub CheckStages()
        Dim i As Integer
        
        For i = 1 To _looks(0).NumStages
        Next i
    End Sub
    
    ''' <summary>
    ''' Builds a running cumulative N per group. When a look already carries a positive N, that
    ''' value is taken as the cumulative total and the running sum restarts from it. Otherwise the
    ''' stage increment is added. For example, increments 10,10,10 with look 2 already at 25 give
    ''' 10, 25, 35.
    ''' </summary>
    Private Sub ComputeStageStats()
        
        Dim i As Integer
        
        Dim cum1N As Double = 0
        Dim cum2N As Double = 0

        'set up the loop to compute N
        For i = 1 To _looks(0).NumStages
            Dim sub1 As Double = _looks(0).N1In(i)
            Dim sub2 As Double = _looks(0).N2In(i)
            
            'if the accum is greater then 0, then they already did job for us
            If _looks(i).M1.N > 0 Then
                cum1N = _looks(i).M1.N
            Else
                cum1N += sub1
            End If
            
            If _looks(i).M2.N > 0 Then
                cum2N = _looks(i).M2.N
            Else
                cum2N += sub2
            End If

            _looks(i).M1.N = cum1N
            _looks(i).M2.N = cum2N
            ' Dif.N is the combined cumulative size of both groups. The PctN step below divides by
            ' it.
            _looks(i).Dif.N = cum1N + cum2N

        Next

        'now calculate the per info
        ReDim MeanStats.PctN(_looks(0).NumStages)
        ReDim MeanStats.Sigma1(_looks(0).NumStages)
        ReDim MeanStats.Sigma2(_looks(0).NumStages)
        ReDim MeanStats.Info(_looks(0).NumStages)

        ' When the final look has a positive total, PctN is each look's share of it; 20 of 80
        ' gives 25. Otherwise looks are spaced evenly, so stage 2 of 4 gives 50.
        If _looks(_looks(0).NumStages).Dif.N > 0 Then

            For i = 1 To _looks(0).NumStages
                'just use the total N to calculate the fraction
                MeanStats.PctN(i) = _looks(i).Dif.N / _looks(_looks(0).NumStages).Dif.N * 100

                Dim sigma1 As Double = MeanStats.Sigma1(i)
                ' A non-positive sigma falls back to 1, so the information formula below stays
                ' defined.
                If sigma1 <= 0 Then sigma1 = 1

                Dim sigma2 As Double = MeanStats.Sigma2(i)
                If sigma2 <= 0 Then sigma2 = 1

                'compute the info
                MeanStats.Info(i) = 0
                ' numer/denom equals 1/(s1^2/n1 + s2^2/n2), the inverse variance of the difference
                ' in means. With n1=n2=20 and both sigmas 1, this is 400/40 = 10. The denominator
                ' is 0 only when both groups have N of 0.
                Dim numer As Double = _looks(i).M1.N * _looks(i).M2.N
                Dim denom As Double = _looks(i).M2.N * sigma1 * sigma1 + _looks(i).M1.N * sigma2 * sigma2
                If denom > 0 Then
                    MeanStats.Info(i) = numer / denom
                Else
                    MeanStats.Info(i) = 0
                End If

            Next
        Else
            For i = 1 To _looks(0).NumStages
                'the fraction is just their stage number over total number of stages
                MeanStats.PctN(i) = i / _looks(0).NumStages * 100
                'zero out the remaining values
                MeanStats.Info(i) = 0
            Next
        End If

    End Sub

    ''' <summary>
    ''' Prints one row per stage: cumulative N for each group, each group's mean, their difference
    ''' and each group's standard deviation. The heading block is repeated whenever the page line
    ''' count reaches PageLimit.
    ''' </summary>
    Private Sub WriteReport()
        
        Dim Step1 As Double
        Dim Step2 As Double
        Dim NIn2 As Double
        Dim NIn1 As Double

        Dim k As Integer
        Dim zz As Integer

        Dim TabRuler As Reporting.ReportTypes.RulerType
        Dim ColWidths() As Double
        Dim ColW As Double

        Call Reporting.ReportPrinter.AddSectionEntry(71, 65, SectionIndex, _sectionLists)

        zz = 0
        ' The output width grows with the number of stages.
        Reporting.ReportSettings.PageLayout.OutputWidth = 7 + _looks(0).NumStages

        'fill up the table getting each incremental n
        Step2 = 0
        Step1 = 0
        For k = 1 To _looks(0).NumStages

            'write the table heading
            If zz = 0 Then
                ' The subtitle lines are set only when break parameters exist.
                If _breakParms.NumBreaks > 0 Then
                    _report.Ptt.Line1a = Reporting.StringTable.GetString(340341)
                    _report.Ptt.Line1b = SubtitleText
                End If
                _report.TitleRuler = _rulers(1)
                Call Reporting.ReportPrinter.WriteTitleBlock(_report)
                ColW = 0.85
                ' The ten widths cover an unused leading slot plus the stage, N and statistic
                ' columns.
                ColWidths = New Double() {0, 0.5, 1.2, ColW, ColW, ColW, ColW, ColW, ColW, ColW}
                Call Reporting.ReportPrinter.ApplyRulerPreset(0, ColWidths, TabRuler)
                Call Reporting.ReportPrinter.ApplyTabStops(TabRuler, _report)
                Call Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
                Call Reporting.ReportPrinter.WriteSectionTitle(Reporting.StringTable.GetString(201097), 0, _report)
                Call Reporting.ReportPrinter.WriteBlankLine(_report)
                Call Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(893770), 0, Reporting.StringTable.GetString(1320503), 0, Reporting.StringTable.GetString(1320510), 0, Reporting.StringTable.GetString(1320519), 0, Reporting.StringTable.GetString(1320510), 0, Reporting.StringTable.GetString(915714), 0, Reporting.StringTable.GetString(1320519), 0, Reporting.StringTable.GetString(1320510), 0, _report)
                Call Reporting.ReportPrinter.WriteRow(Reporting.StringTable.GetString(339539), 0, Reporting.StringTable.GetString(1320528), 0, Reporting.StringTable.GetString(1320535), 0, Reporting.StringTable.GetString(204463), 0, Reporting.StringTable.GetString(204463), 0, Reporting.StringTable.GetString(808044), 0, Reporting.StringTable.GetString(670495), 0, Reporting.StringTable.GetString(670495), 0, _report)
                Call Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' zz counts lines used on the current page, and the heading block counts as 7.
                zz = zz + 7
            End If

            ' A fresh array for each row leaves cells that are not filled as Nothing, so they
            ' print empty. Index 0 is unused and columns 1 to 8 are written.
            _rowValues = New Object(10) {}
            _rowValues(1) = k.ToString

            NIn1 = _looks(0).N1In(k)
            NIn2 = _looks(0).N2In(k)

            'need to change the N if it has already been accumulated
            If _looks(k).M1.N > 0 Then
                Step2 = _looks(k).M1.N
            Else
                Step2 += NIn1
            End If

            If _looks(k).M2.N > 0 Then
                Step1 = _looks(k).M2.N
            Else
                Step1 += NIn2
            End If

            _rowValues(2) = Reporting.ValueFormatter.FormatValue(Step2, Reporting.StringTable.GetString(5586))

            _rowValues(3) = Reporting.ValueFormatter.FormatValue(Step1, Reporting.StringTable.GetString(5586))

            ' A mean needs at least one observation, and the difference needs both groups.
            If _looks(k).M1.N > 0 Then
                _rowValues(4) = Reporting.ValueFormatter.FormatValue(_looks(k).M1.Mean, MeanFormat)

            End If

            If _looks(k).M2.N > 0 Then
                _rowValues(5) = Reporting.ValueFormatter.FormatValue(_looks(k).M2.Mean, MeanFormat)

            End If
            If _looks(k).M1.N > 0 And _looks(k).M2.N > 0 Then 
                _rowValues(6) = Reporting.ValueFormatter.FormatValue(_looks(k).Diff, MeanFormat)
         
            End If

            ' A standard deviation is shown only when a group has more than one observation.
            If _looks(k).M1.N > 1 Then
                _rowValues(7) = Reporting.ValueFormatter.FormatValue(_looks(k).M1.StdDev, StdDevFormat)
            End If

            If _looks(k).M2.N > 1 Then
                _rowValues(8) = Reporting.ValueFormatter.FormatValue(_looks(k).M2.StdDev, StdDevFormat)
            End If

            zz = zz + 1

            Call Reporting.ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)

            ' determine if we need a new header at this time!
            If zz >= Reporting.ReportSettings.PageLayout.PageLimit And k < _looks(0).NumStages Then 
                zz = 0
            End If
        Next k
        
        'close report end
        Call Reporting.ReportPrinter.WriteSectionBreaks(_report)

    End Sub

End Class
End Namespace
