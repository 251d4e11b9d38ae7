' Computes process-capability statistics for each segment, from 1 to Attempt, and stores them in
' _chartParams. For each segment it sets the mean and sigma, derives limits in sigma units, then
' scans every XBars entry of that segment. During the scan it reads raw values through CellWriter,
' counts specification violations, gathers the values into Reactions and tallies a frequency
' table. It then sorts the gathered values for Sampler.ComputeWilkProb and
' Sampler.AndersonDarling, builds seven histogram bins, converts the counts to percentages and
' derives Cpk and Cp with their confidence bounds. ProgressReporter.DoEvents runs between stages
' and every 1000 observations during long scans.
Imports System.io
Imports System.Math
Imports Microsoft.VisualBasic.PowerPacks


Namespace Reporting

Partial Friend NotInheritable Class CapabilityAnalyzer

    ''' <summary>
    ''' Each segment is handled on its own. Pass restarts at zero for every segment, so Reactions
    ''' holds only the current segment's values when it is sorted and tested.
    ''' </summary>
    Private Sub ComputeCapability()

        ' Set to True when the current value is missing; such a value is left out of the counts,
        ' the Reactions array and the frequency table.
        Dim rightdum As Boolean

        NoteWriter.AppendText(_panel.RichTextBox_Notes, Headers(135))

        For Columns = 1 To Attempt
            If _chartParams.FixedMeanInt <> 0 Then
                ' A nonzero FixedMeanInt takes the mean from column 0 of Transfer; otherwise
                ' column 1 is used.
                _chartParams.Mean(Columns) = Transfer(Columns, 0)
            Else
                _chartParams.Mean(Columns) = Transfer(Columns, 1)
            End If
            _chartParams.Sigma(Columns) = _decimals(Columns, Cells)

            _chartParams.PrcntUs(Columns) = 0
            _chartParams.PrcntLs(Columns) = 0

            ' The 3-sigma limits are written only for a positive sigma; with zero sigma they keep
            ' whatever values they held before.
            If (_chartParams.Sigma(Columns) > 0) Then
                _chartParams.cl3Lower(Columns) = _chartParams.Mean(Columns) - 3 * _chartParams.Sigma(Columns)
                _chartParams.cl3upper(Columns) = _chartParams.Mean(Columns) + 3 * _chartParams.Sigma(Columns)
            End If
            ' The 4-sigma limits are always written. With zero sigma both collapse onto the mean.
            _chartParams.cl4lower(Columns) = _chartParams.Mean(Columns) - 4 * _chartParams.Sigma(Columns)
            _chartParams.cl4upper(Columns) = _chartParams.Mean(Columns) + 4 * _chartParams.Sigma(Columns)
            ' These 5- and 6-sigma values are overwritten on every segment, so after the method
            ' they reflect the last segment only.
            Rebound = _chartParams.Mean(Columns) - 5 * _chartParams.Sigma(Columns)
            Tilt = _chartParams.Mean(Columns) + 5 * _chartParams.Sigma(Columns)
            Lift = _chartParams.Mean(Columns) - 6 * _chartParams.Sigma(Columns)
            Torsion = _chartParams.Mean(Columns) + 6 * _chartParams.Sigma(Columns)
            _chartParams.capcount(Columns) = 0
            Pass = 0
            For TableColumns = 1 To _chartParams.obscount
                ' Every 1000 observations the message loop is pumped and a progress note with the
                ' current count is appended.
                If (TableColumns Mod 1000) = 0 Then
                    'Report on the progress of the program.
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(TableColumns))
                End If

                If XBars(TableColumns).Segment = Columns Then
                    ' When run checking is on, a subgroup flagged by an X run, or else by an R
                    ' run, gets a nonzero Iterations and is skipped below.
                    If (_chartParams.UseRuns = 0) Then
                        Iterations = 0
                    Else
                        Iterations = XBars(TableColumns).Xruns
                        If (Iterations = 0) Then
                            Iterations = XBars(TableColumns).Rruns
                        End If
                    End If

                    'Non-zero case?
                    If (XBars(TableColumns).Count > 0 And Iterations = 0) Then

                    'Only use groups that contain non-missing raw values

                        If _chartParams.InputType = 0 Then
                            ' Flags is cleared for every subgroup before ReadSubgroup fills it
                            ' together with Extras.
                            ReDim Flags(_chartParams.SubgroupSize)
                            CellWriter.ReadSubgroup(XBars(TableColumns).Row, _chartParams.SubgroupSize, Grid, Flags, Extras, Index)
                        Else
                            CellWriter.ReadRecord(XBars(TableColumns).Row, _chartParams.NumVars, Values, Extras, Index)
                        End If


                        For ColumnNumber = 1 To _chartParams.NumVars

                            'Get the k'th observation from the vector.
                            If _chartParams.InputType = 0 Then
                                Load = CDbl(Extras(ColumnNumber))
                                rightdum = Flags(ColumnNumber)
                            Else
                                Load = CDbl(Extras(Values(ColumnNumber).VarNo))
                                ' In record input there is no flag array, so any value at or below
                                ' -1.7E+308 counts as missing.
                                If Load > -1.7E+308 Then
                                    rightdum = False
                                Else
                                    rightdum = True
                                End If
                            End If
                            If (Not rightdum) Then

                                ' Percentages here are still raw counts; they are turned into
                                ' percentages after the scan.
                                If (_chartParams.UpperSpecFlag = -1) AndAlso (Load > _chartParams.UpperSpec) Then
                                    _chartParams.PrcntUs(Columns) = _chartParams.PrcntUs(Columns) + 1
                                End If
                                If (_chartParams.LowerSpecFlag <> 0) AndAlso (Load < _chartParams.LowerSpec) Then
                                    _chartParams.PrcntLs(Columns) = _chartParams.PrcntLs(Columns) + 1
                                End If

                                'Put values into vector.
                                Pass = Pass + 1
                                ' Reactions grows in blocks of 100. Remainder is never reset, so
                                ' the buffer only grows across segments and is reused.
                                If Pass > Remainder Then
                                    Remainder = Remainder + 100
                                    ReDim Preserve Reactions(Remainder)
                                End If

                                Reactions(Pass) = Load
                                _chartParams.capcount(Columns) = _chartParams.capcount(Columns) + 1

                                'Put value into frequency table here.
                                If (_chartParams.Sigma(Columns) > 0) Then Threshold = (Load - _chartParams.Mean(Columns)) / _chartParams.Sigma(Columns) Else Threshold = 0
                                ' Maps z to a bin index with half-sigma edges. For example, z = 0
                                ' gives Int(550)\100 = 5, z = -0.51 gives 499\100 = 4, and z = 0.5
                                ' gives 600\100 = 6, so index 5 covers z from -0.5 up to 0.5.
                                Revision = Int(Threshold * 100 + 550) \ 100
                                ' The clamp folds everything below z = -2.5 into index 2 and
                                ' everything from 2.5 up into index 8, which leaves seven bins.
                                If Revision < 2 Then
                                    Revision = 2
                                ElseIf Revision > 8 Then
                                    Revision = 8
                                End If

                                _chartParams.Freq(Columns, Revision) = _chartParams.Freq(Columns, Revision) + 1
                            End If
                        Next
                    End If
                End If
            Next


            ' Finish up.
            If (Pass > 2) Then
                ' The first Pass entries of Reactions are sorted in place. Both statistical
                ' routines below receive this sorted prefix.
                ArraySorter.Sort(Pass, Reactions)

                Sampler.ComputeWilkProb(Pass, Reactions, Dew, Viscosity, CopyCount)
            End If

            ' Anderson-Darling needs at least 8 values; since 8 exceeds 2, the sort above has
            ' already run.
            If (Pass >= 8) Then

                Dim choice As Integer = 2
                Sampler.AndersonDarling(Pass, Reactions, choice, WidthA, WidthB, CopyCount)
            End If

            ProgressReporter.DoEvents()

            If _chartParams.capcount(Columns) > 0 Then
                ' The raw counts are kept in Signals and Marks before being overwritten with
                ' percentages. For example, 3 of 150 values above the upper spec gives 2.
                Signals(Columns) = CInt(_chartParams.PrcntUs(Columns))
                Marks(Columns) = CInt(_chartParams.PrcntLs(Columns))
                _chartParams.PrcntUs(Columns) = _chartParams.PrcntUs(Columns) / _chartParams.capcount(Columns) * 100
                _chartParams.PrcntLs(Columns) = _chartParams.PrcntLs(Columns) / _chartParams.capcount(Columns) * 100
                Weight = 0

                ' Frequency indexes 2 to 8 become bins 1 to 7, with PageNumber = Revision - 1.
                For Revision = 2 To 8
                    PageNumber = Revision - 1
                    If (Revision = 2) Then
                        'Find the lower limit of the first bin.
                        Friction = -2.5 * _chartParams.Sigma(Columns) + _chartParams.Mean(Columns)

                        _chartParams.bin(Columns, PageNumber).Lower = Friction
                    ElseIf Revision = 8 Then
                        'Get the upper limit of the last bin.

                        Friction = 2.5 * _chartParams.Sigma(Columns) + _chartParams.Mean(Columns)

                        _chartParams.bin(Columns, PageNumber).Upper = Friction
                    Else
                        'An interior Bin.

                        Fidelity = Nodes(Revision - 1)
                        ' Interior bin edges come from Nodes in sigma units and are converted to
                        ' the data scale with the segment's mean and sigma.
                        Coefficient = Nodes(Revision)
                        Friction = Fidelity * _chartParams.Sigma(Columns) + _chartParams.Mean(Columns)
                        Resistance = Coefficient * _chartParams.Sigma(Columns) + _chartParams.Mean(Columns)
                        _chartParams.bin(Columns, PageNumber).Lower = Friction
                        _chartParams.bin(Columns, PageNumber).Upper = Resistance

                    End If

                    ' Weight totals the binned values, which matches capcount because every
                    ' counted value lands in exactly one index.
                    Weight = Weight + _chartParams.Freq(Columns, Revision)

                    _chartParams.bincount(Columns, PageNumber) = _chartParams.Freq(Columns, Revision)

                Next
                'Adjust the lower limit of bin 1 and the upper limit of bin 7.
                _chartParams.bin(Columns, 1).Upper = _chartParams.bin(Columns, 2).Lower
                ' The open edges of the outer bins are taken from their neighbours, so bin 1 ends
                ' where bin 2 starts and bin 7 starts where bin 6 ends.
                _chartParams.bin(Columns, 7).Lower = _chartParams.bin(Columns, 6).Upper
            End If

            ProgressReporter.DoEvents()

            ' All capability indices are skipped when sigma is zero, which avoids dividing by it;
            ' the earlier values are left in place.
            If _chartParams.Sigma(Columns) > 0 Then
                If _chartParams.LowerSpecFlag <> 0 Then
                    _chartParams.zlower(Columns) = (_chartParams.LowerSpec - _chartParams.Mean(Columns)) / _chartParams.Sigma(Columns)
                    ' cpk1 is (Mean - LowerSpec) / (3 * Sigma). For example, mean 10, sigma 1 and
                    ' lower spec 7 give zlower -3 and cpk1 1.
                    _chartParams.cpk1(Columns) = -_chartParams.zlower(Columns) / 3
                End If

                If _chartParams.UpperSpecFlag <> 0 Then
                    _chartParams.zupper(Columns) = (_chartParams.UpperSpec - _chartParams.Mean(Columns)) / _chartParams.Sigma(Columns)
                    _chartParams.cpk2(Columns) = _chartParams.zupper(Columns) / 3
                End If

                If _chartParams.TargetFlag <> 0 Then
                    _chartParams.ztarget(Columns) = (_chartParams.Target - _chartParams.Mean(Columns)) / _chartParams.Sigma(Columns)
                End If

                ' Computing the z values only needs a nonzero flag, but Cpk and its bounds require
                ' a flag of exactly -1. With both limits active, the smaller one-sided value is
                ' used.
                If (_chartParams.LowerSpecFlag = -1 Or _chartParams.UpperSpecFlag = -1) Then
                    If (_chartParams.LowerSpecFlag = -1) Then
                        If (_chartParams.UpperSpecFlag = -1) Then
                            If (_chartParams.cpk1(Columns) < _chartParams.cpk2(Columns)) Then         'Use the smaller z value
                                _chartParams.cpk(Columns) = _chartParams.cpk1(Columns)
                            Else
                                _chartParams.cpk(Columns) = _chartParams.cpk2(Columns)
                            End If
                        Else
                            _chartParams.cpk(Columns) = _chartParams.cpk1(Columns)
                        End If
                    Else
                        _chartParams.cpk(Columns) = _chartParams.cpk2(Columns)
                    End If

                    'Cpk CI
                    If _chartParams.capcount(Columns) > 1 AndAlso _chartParams.capcount(Columns) <> 3 Then
                        ' Needs n > 1 and n <> 3, because with n = 3 the term Temperature - 2 is
                        ' zero. For n = 2 that term is -1 and Ratio turns negative, which is why
                        ' Abs is taken before the square root.
                        Temperature = _chartParams.capcount(Columns) - 1
                        Ratio = _chartParams.cpk(Columns) * _chartParams.cpk(Columns) / (2 * (Temperature - 2)) * (1 + 6 / Temperature)
                        Ratio += Temperature / (9 * (Temperature - 2)) / _chartParams.capcount(Columns)
                        Deflection = NormalDistribution.ComputeNormalQuantile(Axial / 2)
                        Ratio = Deflection * Sqrt(Abs(Ratio))

                        ' The same half-width is added for the lower bound and subtracted for the
                        ' upper one, so cpkLower lies below cpk only when the quantile at Axial /
                        ' 2 is negative.
                        _chartParams.cpkLower(Columns) = _chartParams.cpk(Columns) + Ratio
                        _chartParams.cpkUpper(Columns) = _chartParams.cpk(Columns) - Ratio
                    End If

                    If _chartParams.TargetFlag = -1 Then
                        ' Shrinks Cpk by how far the mean sits from target in sigma units. A mean
                        ' one sigma off target divides Cpk by Sqrt(2).
                        Intercept = _chartParams.cpk(Columns) / Sqrt(1 + ((_chartParams.Mean(Columns) - _chartParams.Target) / _chartParams.Sigma(Columns)) ^ 2)
                    End If
                End If

                If _chartParams.LowerSpecFlag = -1 And _chartParams.UpperSpecFlag = -1 Then
                    ' Equals (UpperSpec - LowerSpec) / (6 * Sigma). For example, specs 7 and 13
                    ' with sigma 1 give Cp = 1.
                    _chartParams.CP(Columns) = (_chartParams.zupper(Columns) - _chartParams.zlower(Columns)) / 6

                    If _chartParams.capcount(Columns) > 1 Then

                        Temperature = _chartParams.capcount(Columns) - 1

                        ' The two chi-square quantiles at Axial / 2 and 1 - Axial / 2, each with n
                        ' - 1 degrees of freedom, scale Cp into its lower and upper bounds.
                        Area = NormalDistribution.ChiSquareQuantile(Axial / 2, _chartParams.capcount(Columns) - 1)

                        Inertia = NormalDistribution.ChiSquareQuantile(1 - Axial / 2, _chartParams.capcount(Columns) - 1)

                        _chartParams.cpLower(Columns) = _chartParams.CP(Columns) * Sqrt(Abs(Area / Temperature))

                        _chartParams.cpUpper(Columns) = _chartParams.CP(Columns) * Sqrt(Abs(Inertia / Temperature))
                    End If

                    If _chartParams.TargetFlag = -1 Then
                        ' Applies to Cp the same off-target shrink factor that was applied to Cpk.
                        Gradient = _chartParams.CP(Columns) / Sqrt(1 + ((_chartParams.Mean(Columns) - _chartParams.Target) / _chartParams.Sigma(Columns)) ^ 2)
                    End If
                End If
            End If
            ' The message loop is pumped once more before the next segment starts.
            ProgressReporter.DoEvents()
        Next

    End Sub
End Class

End Namespace
