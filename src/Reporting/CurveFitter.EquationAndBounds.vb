Namespace Reporting
    Partial Friend NotInheritable Class CurveFitter

        ''' <summary>
        ''' Builds the fitted-equation text, starting from Beta(1) and appending one term per model
        ''' entry whose Inn value is positive. ParamLoop counts Beta slots separately from
        ''' LoopIndex, so skipped entries use no coefficient: with Inn = (0, 3, 2), entries 2 and 3
        ''' take Beta(2) and Beta(3).
        ''' </summary>
        Private Sub BuildEquationText()
            BetaText = FitSettings.FPT.Beta(1).ToString()
            EquationHeader = StringTable.GetString(28070)
            ParamLoop = 1

            For LoopIndex = 1 To ParamTotal
                If FitSettings.FPT.Inn(LoopIndex) > 0 Then
                    ParamLoop = ParamLoop + 1
                    ' The label starts as LabTranX. A multiplier other than 1 is put in front of
                    ' it, and an offset other than 0 is added after it. For example, Mult = 2 and
                    ' Add = 0 gives "2", a separator, then LabTranX.
                    TextBuffer = FitSettings.FPT.LabTranX
                    If FitSettings.FPT.Mult(LoopIndex) <> 1 Then
                        TextBuffer = CStr(FitSettings.FPT.Mult(LoopIndex)) & StringTable.GetString(193246) & FitSettings.FPT.LabTranX
                    End If
                    If FitSettings.FPT.Add(LoopIndex) <> 0 Then
                        TextBuffer = TextBuffer & StringTable.GetString(433444) & CStr(FitSettings.FPT.Add(LoopIndex))
                    End If
                    ' The label is bracketed only when Mult or Add actually changed it.
                    If TextBuffer <> FitSettings.FPT.LabTranX Then
                        TextBuffer = StringTable.GetString(37189) & TextBuffer & StringTable.GetString(36888)
                    End If

                    CurrentLabel = ValueFormatter.ResolveLabel(0, ModelNames(FitSettings.FPT.Inn(LoopIndex)), StringTable.GetString(3922), TextBuffer)

                    ' The sign decides which separator string is used, and the number is printed
                    ' as Math.Abs. That way the separator carries the sign rather than CStr.
                    If FitSettings.FPT.Beta(ParamLoop) < 0 Then
                        If PrintMode = 2 Then
                            BetaText = BetaText & StringTable.GetString(924503) & Trim(CStr(Math.Abs(FitSettings.FPT.Beta(ParamLoop)))) & StringTable.GetString(924466) & CurrentLabel
                        Else
                            BetaText = BetaText & StringTable.GetString(924503) & Trim(CStr(Math.Abs(FitSettings.FPT.Beta(ParamLoop)))) & StringTable.GetString(924466) & CurrentLabel
                        End If
                    ElseIf PrintMode = 2 Then
                        BetaText = BetaText & StringTable.GetString(924461) & Trim(CStr(Math.Abs(FitSettings.FPT.Beta(ParamLoop)))) & StringTable.GetString(924466) & CurrentLabel
                    Else
                        BetaText = BetaText & StringTable.GetString(924461) & Trim(CStr(Math.Abs(FitSettings.FPT.Beta(ParamLoop)))) & StringTable.GetString(924466) & CurrentLabel
                    End If
                End If
            Next

            ' BetaText is cleared after the equation is wrapped and trimmed, so the next call
            ' starts empty.
            FinalReport = StringTable.GetString(37189) & BetaText & StringTable.GetString(36888)
            ValueFormatter.TrimText(FinalReport, StringTable.GetString(50054))
            BetaText = ""
        End Sub

        ''' <summary>
        ''' Any nonzero FixedBound becomes 1 and is dropped from NumParmsNotMasked. A value clamped
        ''' to the lower bound is marked -2, and one clamped to the upper bound is marked -1.
        ''' </summary>
        Private Sub ApplyBounds()
            FitSettings.FPT.NumParmsNotMasked = FitSettings.FPT.NumParms

            For ParamLoop = 1 To FitSettings.FPT.NumParms
                If FitSettings.FPT.FixedBound(ParamLoop) <> 0 Then
                    FitSettings.FPT.FixedBound(ParamLoop) = 1
                    FitSettings.FPT.NumParmsNotMasked = FitSettings.FPT.NumParmsNotMasked - 1
                    If FitSettings.FPT.Beta(ParamLoop) <= BoundLower(ParamLoop) Then
                        FitSettings.FPT.Beta(ParamLoop) = BoundLower(ParamLoop)
                        FitSettings.FPT.FixedBound(ParamLoop) = -2
                    End If
                    If FitSettings.FPT.Beta(ParamLoop) >= UpperBound(ParamLoop) Then
                        ' If the value was already raised to the lower bound and still meets the
                        ' upper bound, the flag is cleared and the count restored. For example,
                        ' lower 5, upper 3, Beta 4 gives Beta 5 and flag 0.
                        If FitSettings.FPT.FixedBound(ParamLoop) > -2 Then
                            FitSettings.FPT.Beta(ParamLoop) = UpperBound(ParamLoop)
                            FitSettings.FPT.FixedBound(ParamLoop) = -1
                        Else
                            FitSettings.FPT.FixedBound(ParamLoop) = 0
                            FitSettings.FPT.NumParmsNotMasked = FitSettings.FPT.NumParmsNotMasked + 1
                        End If
                    End If
                End If
                ' ParamStart gets the final Beta value, clamped if needed, for every parameter.
                ParamStart(ParamLoop) = FitSettings.FPT.Beta(ParamLoop)
            Next
        End Sub

    End Class
End Namespace
