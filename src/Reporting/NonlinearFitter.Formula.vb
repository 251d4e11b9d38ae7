' Validates a fitting formula, rewrites it into a marker-based internal form and tokenizes it. It
' also evaluates the fitted model at one record and derives a scale factor from the numeric
' gradient of the prediction. ComputeSolution relies on ParseSource leaving its result in
' LastPredicted and on the current contents of CurrentEstimates and NormalMatrix. NormalizeFormula
' must run first, because it clears the state it fills (ErrorMessage, VariableCount, TokenCount).
' It hands each token to the Read* helpers, which share CharPosition, LoopIndex and ErrorMessage
' with it.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

#Region "Methods"

    ''' <summary>
    ''' Evaluates the model at record ObservationIndex and sets ScaleFactor, leaving the unperturbed
    ''' prediction in SpareValue04 whenever the base evaluation succeeds.
    ''' </summary>
    Private Sub ComputeSolution()
        ' Fills ValueArray with the record's values. -1.7E+308 is the sentinel for a value that is
        ' not available, and every later check compares against it.
        Call CellWriter.ReadRecord(ObservationIndex, ValueCount, VariableValues, ValueArray, MissingCount)
        SpareCounter07 = 0
        For LoopIndex = 1 To VariableCount
            ParameterValuesList(LoopIndex) = CDbl(ValueArray(VariableOrder(LoopIndex)))
            ' The value is copied before the check, so a sentinel still reaches
            ' ParameterValuesList. SpareCounter07 = 1 only flags the row, and the gradient below
            ' is still computed.
            If ValueArray(VariableOrder(LoopIndex)) = -1.7E+308 Then
                SpareCounter07 = 1
                Exit For
            End If
        Next LoopIndex
        If ParameterCount > 0 Then
            For SpareCounter06 = 1 To ParameterCount
                GradientVector(SpareCounter06) = 0.0#
                ' Inactive parameters keep a zero gradient, so they add nothing to the quadratic
                ' form below.
                If ParameterActiveFlags(SpareCounter06) <> 0.0# Then
                    Call ParseSource()
                    SpareValue04 = LastPredicted
                    SpareValue03 = CurrentEstimates(SpareCounter06)
                    If SpareValue04 <> -1.7E+308 Then
                        ' Forward-difference step scaled to the estimate. With StepSize = 0.001
                        ' and an estimate of 2, the step is 0.001 * 2.001 = 0.002001. The added
                        ' StepSize keeps the step nonzero when the estimate is 0.
                        ParameterStep = StepSize * (Math.Abs(SpareValue03) + StepSize)
                        CurrentEstimates(SpareCounter06) = CurrentEstimates(SpareCounter06) + ParameterStep
                        Call ParseSource()
                        If LastPredicted <> -1.7E+308 Then
                            GradientVector(SpareCounter06) = (LastPredicted - SpareValue04) / ParameterStep
                        End If
                    End If
                    ' Restores the estimate whether or not either evaluation failed, so each
                    ' partial derivative is taken from the same base point.
                    CurrentEstimates(SpareCounter06) = SpareValue03
                End If
            Next SpareCounter06
            '        NUM DERIVATE UND JACOBI-MATRIX BERECHNET
            SpareValue02 = 1.0#
            For SpareCounter05 = 1 To ParameterCount
                For SpareCounter06 = 1 To ParameterCount
                    ' Accumulates 1 + g'Ng over all parameter pairs. For one parameter with
                    ' gradient 2 and NormalMatrix entry 0.25, the sum is 1 + 4 * 0.25 = 2, so
                    ' ScaleFactor = SqrtAbsScale * 1.414.
                    SpareValue02 = SpareValue02 + GradientVector(SpareCounter06) * GradientVector(SpareCounter05) * NormalMatrix(SpareCounter05, SpareCounter06)
                Next SpareCounter06
            Next SpareCounter05
            ScaleFactor = SqrtAbsScale * Math.Sqrt(SpareValue02)
        Else
            ' Without parameters the factor is SqrtAbsScale alone, or 0 when the model cannot be
            ' evaluated for this record.
            Call ParseSource()
            If LastPredicted <> -1.7E+308 Then
                SpareValue04 = LastPredicted
                ScaleFactor = SqrtAbsScale
            Else
                ScaleFactor = 0.0#
            End If

        End If
    End Sub

    Private Sub NormalizeFormula()
        '* CHECKS INPUT EQUATIONS FOR NON-LINEAR EQUATION SYSTEM AND
        '* REGRESSION FUNCTION
        Dim delimiters As String
        ErrorMessage = ""
        VariableCount = 0
        If Left(FormulaText, 1) = StringTable.GetString(341362) Then FormulaText = StringTable.GetString(5586) & FormulaText
        If InStr(FormulaText, StringTable.GetString(926924)) > 0 Then
            ErrorMessage = ReportSettings.MessageTexts(591)
            Exit Sub
        End If

        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(926929), StringTable.GetString(926934))
        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(341362), StringTable.GetString(926941))
        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(926941), StringTable.GetString(926946))

        Call ValueFormatter.CountOccurrences(FormulaText, StringTable.GetString(37189), InnerIndex)
        Call ValueFormatter.CountOccurrences(FormulaText, StringTable.GetString(36888), ColumnIndex)
        If InnerIndex <> ColumnIndex Then
            ErrorMessage = ReportSettings.MessageTexts(586)
            Exit Sub
        End If
        If InStr(FormulaText, StringTable.GetString(561188)) > 0 Then
            ErrorMessage = ReportSettings.MessageTexts(586)
            Exit Sub
        End If

        For InnerIndex = 1 To CandidateTokenCount
            CandidateName = ParameterLabels(InnerIndex) & StringTable.GetString(37189)
            If InStr(FormulaText, CandidateName) > 0 Then
                ReplacementTerm = StringTable.GetString(926959) & CandidateName

                FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, CandidateName, ReplacementTerm)
            End If
        Next InnerIndex
        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(926962), StringTable.GetString(926959))

        FormulaLength = Len(FormulaText)
        For CharPosition = 1 To FormulaLength - 3
            If Mid(FormulaText, CharPosition, 1) = StringTable.GetString(926959) Then
                For InnerIndex = 1 To 3
                    CurrentChar = Mid(FormulaText, CharPosition + InnerIndex, 1)
                    ColumnIndex = Asc(CurrentChar)
                    Mid(FormulaText, CharPosition + InnerIndex, 1) = Chr(ColumnIndex + 32)
                Next InnerIndex
            End If
        Next CharPosition
        LongestNameLength = 0
        For InnerIndex = 1 To ReportSettings.SheetColumnCount
            CandidateNameLength = Len(ReportSettings.Columns(InnerIndex))
            If CandidateNameLength > LongestNameLength Then
                LongestNameLength = CandidateNameLength
            End If
        Next InnerIndex
        ' The outer loop starts at the larger of MinNameLength and the longest column name, so
        ' parameter names up to MinNameLength are still visited.
        If MinNameLength > LongestNameLength Then
            MaxNameLength = MinNameLength
        Else
            MaxNameLength = LongestNameLength
        End If
        NameLength = MaxNameLength

        ' Names are replaced longest first. This stops a short name that is a substring of a
        ' longer one from corrupting the longer name before that name is matched.
        Do While NameLength >= 1
            If NameLength <= LongestNameLength Then
                For InnerIndex = 1 To ReportSettings.SheetColumnCount
                    UpperCaseToken = UCase(ReportSettings.Columns(InnerIndex))
                    If Len(UpperCaseToken) = NameLength Then
                        If InStr(FormulaText, UpperCaseToken) > 0 Then
                            ' A column name becomes the marker plus its column number, for example
                            ' column 12 becomes the marker followed by 12.
                            ReplacementName = StringTable.GetString(545872) & Trim(CStr(InnerIndex))
                            FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, UpperCaseToken, ReplacementName)
                        End If
                    End If
                Next InnerIndex
            End If

            For InnerIndex = 1 To ParameterCount
                If Len(VariableNameList(InnerIndex)) = NameLength Then
                    If InStr(FormulaText, VariableNameList(InnerIndex)) > 0 Then
                        ReplacementName = StringTable.GetString(561188) & Trim(CStr(InnerIndex))
                        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, VariableNameList(InnerIndex), ReplacementName)
                    Else
                        ' Every parameter name visited at some length must occur in the formula. A
                        ' missing one stops normalization with a message naming its index and
                        ' text.
                        ErrorMessage = StringTable.GetString(811060) & CStr(InnerIndex) & StringTable.GetString(1174189) & VariableNameList(InnerIndex) & StringTable.GetString(1174198)
                        Exit Sub
                    End If
                End If
            Next InnerIndex
            NameLength = NameLength - 1
        Loop

        FormulaText = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(926972), StringTable.GetString(926987))
        '                CHECKS FOR ANY OTHER VARIABLE NAME IN
        '                       THE EQUATION:
        For InnerIndex = 65 To 90
            ' After all substitutions, any uppercase letter except E is an unresolved name and is
            ' reported as an error.
            If InnerIndex <> 69 Then
                If InStr(FormulaText, Chr(InnerIndex)) > 0 Then
                    ErrorMessage = StringTable.GetString(1174273) & Chr(InnerIndex) & StringTable.GetString(1174310) & ErrorSuffix
                    Exit Sub
                End If
            End If
        Next InnerIndex
        FormulaText = UCase(FormulaText)
        NormalizedFormula = ValueFormatter.ResolveLabel(0, FormulaText, StringTable.GetString(926946), StringTable.GetString(341362))

        NormalizedFormula = ValueFormatter.ResolveLabel(0, NormalizedFormula, StringTable.GetString(926934), StringTable.GetString(926929))
        Call ValueFormatter.TrimText(NormalizedFormula, StringTable.GetString(926959))
        FormulaLength = Len(FormulaText)
        LoopIndex = 0
        CharPosition = 1
        delimiters = ReportSettings.PlaceholderPrefix & StringTable.GetString(1069153)
        ' CharPosition is never advanced in this loop itself. Each Read* helper must move it past
        ' its token or set ErrorMessage, or the loop never ends.
        Do While CharPosition <= FormulaLength And ErrorMessage = ""
            CurrentChar = Mid(FormulaText, CharPosition, 1)
            If CurrentChar = StringTable.GetString(926959) Then
                Call ReadNamedToken()
                If Len(ErrorMessage) > 0 Then
                    Exit Sub
                End If
            ElseIf CurrentChar = StringTable.GetString(545872) Then
                Call ReadNumericIndex()
                If Len(ErrorMessage) > 0 Then
                    Exit Sub
                End If
            ElseIf InStr(delimiters, CurrentChar) > 0 Then
                Call ReadNextToken()
                If Len(ErrorMessage) > 0 Then
                    Exit Sub
                End If
            ElseIf InStr(StringTable.GetString(927401), CurrentChar) > 0 Then
                Call ReadRelationalOperator()
                If Len(ErrorMessage) > 0 Then
                    Exit Sub
                End If
            Else
                ErrorMessage = StringTable.GetString(811190) & CurrentChar
                Exit Sub
            End If
        Loop
        ' TokenCount is taken from LoopIndex as the token readers leave it.
        TokenCount = LoopIndex
    End Sub

    ''' <summary>
    ''' Sets CurrentTokenKind from the first character of CurrentToken. The reference marker is
    ''' tested first, then the operator characters, and anything else falls to the third kind.
    ''' </summary>
    Private Sub ClassifyFirstToken()
        Dim operatorCharacters As String
        operatorCharacters = ReportSettings.PlaceholderPrefix & StringTable.GetString(1069180)
        FirstCharacter = Left(CurrentToken, 1)
        If FirstCharacter = StringTable.GetString(545872) Then
            CurrentTokenKind = StringTable.GetString(352845)
        ElseIf InStr(operatorCharacters, FirstCharacter) > 0 Then
            CurrentTokenKind = StringTable.GetString(191240)
        Else
            CurrentTokenKind = StringTable.GetString(545349)
        End If
    End Sub
#End Region


End Class
End Namespace
