' Clamps each bounded fit parameter between its previous value and its upper trial value, flags
' the bound it hit, recounts the unmasked parameters, and copies every resulting Beta into
' StartBeta.
Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2
    Private Sub ApplyParameterBounds()
        ' Each bounded parameter is subtracted below and added back only if it is released.
        FitType.FPT.NumParmsNotMasked = FitType.FPT.NumParms
        For ParamIndex = 1 To FitType.FPT.NumParms
            If FitType.FPT.FixedBound(ParamIndex) <> 0 Then
                ' Nonzero flags become 1 first, so -2 and -1 come only from this pass.
                FitType.FPT.FixedBound(ParamIndex) = 1
                FitType.FPT.NumParmsNotMasked -= 1
                ' At or below the previous value, the parameter is held there and flagged -2.
                If FitType.FPT.Beta(ParamIndex) <= PreviousBeta(ParamIndex) Then
                    If VerboseLevel = 1 Then
                        ReportPrinter.WriteCells(RowLabels(ParamIndex) & StringTable.GetString(924721) & CStr(CSng(FitType.FPT.Beta(ParamIndex))) & StringTable.GetString(920361) & CStr(CSng(PreviousBeta(ParamIndex))), 0, Report)
                    End If
                    FitType.FPT.Beta(ParamIndex) = PreviousBeta(ParamIndex)
                    FitType.FPT.FixedBound(ParamIndex) = -2
                End If
                If FitType.FPT.Beta(ParamIndex) >= UpperTrial(ParamIndex) Then
                    If VerboseLevel = 1 Then
                        ReportPrinter.WriteCells(RowLabels(ParamIndex) & StringTable.GetString(924721) & CStr(CSng(FitType.FPT.Beta(ParamIndex))) & StringTable.GetString(920361) & CStr(CSng(UpperTrial(ParamIndex))), 0, Report)
                    End If
                    ' Flag 1 means only the upper bound was crossed; -2 means both were, e.g.
                    ' previous 5 and upper 3, so the parameter is released with flag 0.
                    If FitType.FPT.FixedBound(ParamIndex) > -2 Then
                        FitType.FPT.Beta(ParamIndex) = UpperTrial(ParamIndex)
                        FitType.FPT.FixedBound(ParamIndex) = -1
                    Else
                        FitType.FPT.FixedBound(ParamIndex) = 0
                        FitType.FPT.NumParmsNotMasked += 1
                        If VerboseLevel = 1 Then
                            ReportPrinter.WriteCells(StringTable.GetString(924746) & RowLabels(ParamIndex) & StringTable.GetString(924779) & CStr(CSng(UpperTrial(ParamIndex))), 0, Report)
                        End If
                    End If
                End If
            End If
            ' Runs for unbounded parameters too.
            StartBeta(ParamIndex) = FitType.FPT.Beta(ParamIndex)
        Next ParamIndex
    End Sub
End Class
End Namespace
