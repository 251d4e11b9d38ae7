' Builds the selected model terms and their display text, then shifts the fitted coefficients up
' one slot after a least-squares solve. BuildModelTerms must run first, because it fills Model1
' and ModelTermCount, which ShiftParameters uses to size NumParms and to choose which coefficients
' to negate.
Namespace Reporting
Partial Friend NotInheritable Class ModelFitter2
    Private Sub ShiftParameters()
        SolveLeastSquares()

        ' A non-empty message from the solve leaves Beta unshifted and NumParms unset.
        If Len(ErrorMessage) > 0 Then Exit Sub
        FitParameters.FPT.NumParms = ModelTermCount + 1
        InitializeBounds()
        CurrentTerm = FitParameters.FPT.NumParms
        ' Runs top-down so each Beta(k-1) is read before it is overwritten; with two terms,
        ' Beta(3)=Beta(2), Beta(2)=Beta(1), Beta(1)=Beta(0), then Beta(0) is cleared.
        Do While CurrentTerm >= 1
            FitParameters.FPT.Beta(CurrentTerm) = FitParameters.FPT.Beta(CurrentTerm - 1)
            ' Coefficients of slots 6 to 10 (the XY group) change sign.
            If FitParameters.FPT.Model1(CurrentTerm - 1) > 5 Then FitParameters.FPT.Beta(CurrentTerm) = -FitParameters.FPT.Beta(CurrentTerm)
            CurrentTerm -= 1
        Loop
        FitParameters.FPT.Beta(0) = 0
    End Sub
    Private Sub InitializeBounds()
        For CurrentTerm = 1 To FitParameters.FPT.NumParms
            _lowerBounds(CurrentTerm) = -1.0E+119
            UpperBounds(CurrentTerm) = 1.0E+119
            FitParameters.FPT.FixedBound(CurrentTerm) = 1
        Next
    End Sub
    Private Sub BuildModelTerms()
        ModelTermCount = 0
        ReDim FitParameters.FPT.Model1(11)
        TermLabels(1) = ""
        ModelText = TermLabels(1)
        SecondaryTermText = ""
        ' Each slot with a positive Inn becomes a term, and Model1 records its slot number. Slots
        ' 1 to 5 become XX labels in ModelText, and slots 6 to 10 become XY labels in the
        ' secondary text.
        For CurrentTerm = 1 To 10
            If FitParameters.FPT.Inn(CurrentTerm) > 0 Then
                ModelTermCount += 1
                FitParameters.FPT.Model1(ModelTermCount) = CurrentTerm
                TermBuffer = ""

                If FitParameters.FPT.Mult(CurrentTerm) <> 1 Then TermBuffer = FitParameters.FPT.Mult(CurrentTerm) & "*"
                If FitParameters.FPT.Add(CurrentTerm) <> 0 Then TermBuffer = TermBuffer & " + " & FitParameters.FPT.Add(CurrentTerm)

                ' With Mult 2 and Add 3, the buffer becomes " (2* + 3)".
                If TermBuffer <> "" Then TermBuffer = " (" & TermBuffer & ")"


                TermText = ValueFormatter.ResolveLabel(0, InputLabels(FitParameters.FPT.Inn(CurrentTerm)), "", TermBuffer)
                If CurrentTerm <= 5 Then TermLabels(ModelTermCount + 1) = "XX" & CurrentTerm Else TermLabels(ModelTermCount + 1) = "XY" & (CurrentTerm - 5)
                TermText = TermLabels(ModelTermCount + 1) & " = " & TermText & ")"
                If CurrentTerm <= 5 Then
                    ModelText = ModelText & " + " & TermText
                Else
                    SecondaryTermText = SecondaryTermText & " + " & TermText
                End If
            End If
        Next
        TermText = ""
        ModelLabel = ""
        If SecondaryTermText = "" Then
            FitParameters.FPT.Mdl = ModelText
            FitParameters.FPT.Model = ModelText
        ElseIf ModelText = "" Then
            FitParameters.FPT.Mdl = "2 X" & " (" & SecondaryTermText & ")"
            FitParameters.FPT.Model = "2 X" & " (" & SecondaryTermText & ")"
        Else
            FitParameters.FPT.Mdl = "(" & ModelText & ") + 2 X" & " (" & SecondaryTermText & ")"
            FitParameters.FPT.Model = "(" & ModelText & ") + 2 X" & " (" & SecondaryTermText & ")"
        End If
        SecondaryTermText = ""
        ModelText = ""
        ' The model strings are already assigned before this empty-selection error is raised.
        If ModelTermCount = 0 Then
            ErrorMessage = "No input variable selected."
            Exit Sub
        End If
    End Sub
End Class
End Namespace
