Namespace Reporting
''' <summary>
''' The parameters of the mixed models' likelihood search (ModelEstimator, CellFormatter): each
''' component Components(m) names a G parameter (INZIR 0: GR(ZIRP).Grp(ZIRG).ParmG(JNZIR)) or an
''' R parameter (ParmR(ZIRP).Grp(ZIRG): a variance Diag(JNZIR) when JNGIR is 1, else a
''' correlation Corr(JNZIR)), searched on a transformed scale (B).
''' </summary>
Module ModelHelpers

    ''' <summary>
    ''' A parameter on the search scale (direction 0) or back (direction 1): code 1 Fisher's z of a
    ''' correlation, code 2 the log of a variance, other codes unchanged.
    ''' </summary>
    Function TransformValue(ByVal code As Integer, ByVal direction As Integer, ByVal x As Double) As Double
        Select Case code
            Case 1
                If direction = 0 Then Return 0.5 * Math.Log((1 + Math.Max(-0.999999999999, Math.Min(0.999999999999, x))) / (1 - Math.Max(-0.999999999999, Math.Min(0.999999999999, x))))
                Return Math.Tanh(x)
            Case 2
                If direction = 0 Then Return Math.Log(Math.Max(x, Double.Epsilon))
                Return Math.Exp(Math.Min(x, 700))
            Case Else
                Return x
        End Select
    End Function

    ''' <summary>
    ''' Puts the search point theta(1 To Ni) into the parameters of permutation g (the reverse of
    ''' ModelEstimator.FillSubjectValues with mode 2). GOkay and ROKay tell whether its G
    ''' variances are positive and its R variances positive with correlations inside (-1, 1).
    ''' </summary>
    Sub SetParameters(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByVal theta() As Double)
        Dim gOkay As Integer = 1, rOkay As Integer = 1
        For m As Integer = 1 To model.Ni
            With model.Components(m)
                model.Components(m).B = theta(m)
                If .INZIR = 0 Then
                    Dim value As Double = If(.JNGIR = 1, TransformValue(2, 1, theta(m)), theta(m))
                    model.Perm(g).GR(.ZIRP).Grp(.ZIRG).ParmG(.JNZIR) = value
                    If .JNGIR = 1 AndAlso value <= 0 Then gOkay = 0
                ElseIf .JNGIR = 1 Then
                    Dim value As Double = TransformValue(2, 1, theta(m))
                    model.Perm(g).ParmR(.ZIRP).Grp(.ZIRG).Diag(.JNZIR) = value
                    If value <= 0 Then rOkay = 0
                Else
                    Dim value As Double = TransformValue(model.CorrTransform, 1, theta(m))
                    model.Perm(g).ParmR(.ZIRP).Grp(.ZIRG).Corr(.JNZIR) = value
                    If Math.Abs(value) >= 1 Then rOkay = 0
                End If
            End With
        Next
        model.Perm(g).GOkay = gOkay
        model.Perm(g).ROKay = rOkay
    End Sub

End Module
End Namespace
