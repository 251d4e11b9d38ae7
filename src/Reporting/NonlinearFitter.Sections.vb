Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

    ''' <summary>
    ''' Applies the postfix token at LoopIndex to the top of OutputStack: a function letter
    ''' (SpareTokenList, named by ParameterLabels) to the last value, an operator (+ - * / ^) to
    ''' the last two. A missing operand, or a value outside the function's domain, gives the
    ''' missing marker.
    ''' </summary>
    Private Sub ApplyFunctionOperator()
        Dim letter As String = Left(OutputTokens(LoopIndex), 1)
        ' Array.IndexOf searches only slots 1 to CandidateTokenCount and returns -1 on no match,
        ' so a positive index marks a function letter and anything else is treated as an operator.
        Dim functionIndex As Integer = Array.IndexOf(SpareTokenList, letter, 1, CandidateTokenCount)
        Dim x As Double
        If functionIndex > 0 Then
            ReadLastValue()
            x = RightOperand
            ' Mode 1 means the operand was missing, so FunctionResult stays at the -1.7E+308
            ' marker that ReadLastValue set.
            If OperationMode = 0 Then
                Select Case UCase(Trim(ParameterLabels(functionIndex)))
                    ' The limit of 709 keeps Exp below the largest Double.
                    Case "EXP" : If x < 709 Then FunctionResult = Math.Exp(x)
                    Case "LOG", "LN" : If x > 0 Then FunctionResult = Math.Log(x)
                    Case "LGT", "L10" : If x > 0 Then FunctionResult = Math.Log10(x)
                    Case "SQR", "SQT" : If x >= 0 Then FunctionResult = Math.Sqrt(x)
                    Case "ABS" : FunctionResult = Math.Abs(x)
                    Case "SIN" : FunctionResult = Math.Sin(x)
                    Case "COS" : FunctionResult = Math.Cos(x)
                    Case "TAN" : FunctionResult = Math.Tan(x)
                    Case "ATN" : FunctionResult = Math.Atan(x)
                    Case "INT" : FunctionResult = Math.Floor(x)
                    Case "SGN" : FunctionResult = Math.Sign(x)
                    Case "NEG" : FunctionResult = -x
                End Select
            End If
        Else
            ReadLastValues()
            ' Leaving here keeps the stack unchanged when fewer than two operands exist.
            If Len(ErrorMessage) > 0 Then Exit Sub
            If OperationMode = 0 Then
                Select Case letter
                    Case "+" : FunctionResult = LeftOperand + RightOperand
                    Case "-" : FunctionResult = LeftOperand - RightOperand
                    Case "*" : FunctionResult = LeftOperand * RightOperand
                    Case "/" : If RightOperand <> 0 Then FunctionResult = LeftOperand / RightOperand
                    ' A base of zero or below is allowed only with a whole exponent. For example,
                    ' (-2)^3 gives -8, but (-2)^0.5 stays missing.
                    Case "^" : If LeftOperand > 0 Or RightOperand = Math.Round(RightOperand) Then FunctionResult = LeftOperand ^ RightOperand
                End Select
            End If
        End If
        ' For an operator, the count was already lowered, so this overwrites the left operand. For
        ' example, 3 and 4 in slots 1 and 2 leave 7 in slot 1.
        OutputStack(OutputValueCount - 1) = FunctionResult
    End Sub

End Class
End Namespace
