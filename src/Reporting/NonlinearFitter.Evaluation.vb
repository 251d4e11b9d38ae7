' Evaluates a tokenized model expression against each data row to get predictions and residuals,
' sums of squares over usable rows, and per-row output columns. ParseNumbers (and the first half
' of ParseSource) writes the current parameter estimates into the token template PreviousTokens.
' EvaluateObservation copies that template and walks it with a value stack: "@" tokens push row
' values, numeric tokens push constants, and any other token goes to ApplyFunctionOperator.
' Calculate runs this over every row and accumulates the sums. All state lives in shared class
' fields, so ParseNumbers must run before EvaluateObservation, and Calculate before ApplyLeadLag,
' which writes the residuals and predictions that Calculate stored.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter






    ''' <summary>
    ''' Produces one prediction from the current estimates and whatever ParameterValuesList already
    ''' holds, without reading a row.
    ''' </summary>
    Private Sub ParseSource()

        Dim s As String
        Dim numberChars As String


        ' When SpareCounter07 is 1, nothing is evaluated and the prediction becomes -1.7E+308, the
        ' missing-value marker used throughout this class.
        If (SpareCounter07 = 1) Then
            LastPredicted = -1.7E+308
            Exit Sub
        End If


        ' A parameter token's name minus its first character is an index into CurrentEstimates, so
        ' a marker character followed by 3 substitutes the trimmed text of CurrentEstimates(3) at
        ' that token's position.
        For LoopIndex = 1 To ParameterTokenCount
            SpareCounter13 = Len(TokenNames(ParameterTokenIndexes(LoopIndex)))
            s = Right((TokenNames(ParameterTokenIndexes(LoopIndex))), SpareCounter13 - 1)
            SpareCounter13 = CInt(MathHelper.ToNumber(s))
            PreviousTokens(ParameterTokenIndexes(LoopIndex)) = VB.Trim(CurrentEstimates(SpareCounter13))
        Next LoopIndex

        ' Each evaluation starts from a fresh copy of the substituted template.
        For LoopIndex = 1 To TokenTotal
            OutputTokens(LoopIndex) = PreviousTokens(LoopIndex)
        Next LoopIndex

        OutputTokenCount = 1
        OutputValueCount = 1
        TokenIndex = 0

        LoopIndex = 1
        ' A token is a numeric constant when its first character appears in this set, which is the
        ' placeholder prefix joined to a string-table entry.
        numberChars = ReportSettings.PlaceholderPrefix & StringTable.GetString(1069208)
        Do While LoopIndex <= TokenTotal
            CurrentToken = OutputTokens(LoopIndex)
            FirstCharacter = Left(CurrentToken, 1)
            ' "@" tokens take data values strictly in order, so the k-th "@" reached reads
            ' ParameterValuesList(k) whatever its remaining text.
            If (FirstCharacter = "@") Then
                CurrentTokenKind = "D"
                TokenIndex = TokenIndex + 1
                OutputStack(OutputValueCount) = ParameterValuesList(TokenIndex)
                OutputValueCount = OutputValueCount + 1
            Else
                If (InStr(numberChars, FirstCharacter) > 0) Then
                    CurrentTokenKind = "C"
                    OutputStack(OutputValueCount) = MathHelper.ToNumber(CurrentToken)
                    OutputValueCount = OutputValueCount + 1
                Else
                    CurrentTokenKind = "V"
                    ' OperatorCode is the 1-based position of the token's first character in
                    ' OperatorChars, or 0 when it is absent.
                    OperatorCode = InStr(OperatorChars, Left(OutputTokens(LoopIndex), 1))
                    ApplyFunctionOperator()
                End If
            End If
            LoopIndex = LoopIndex + 1
        Loop

        ' The result is taken from the last filled slot, so this relies on ApplyFunctionOperator
        ' leaving OutputValueCount one past the top of the stack.
        LastPredicted = OutputStack(OutputValueCount - 1)



    End Sub

    ''' <summary>
    ''' Evaluates row ObservationIndex and sets PointStatus: 0 for a usable row, 1 for a skipped row
    ''' (filtered out or missing data), 2 when the only missing value is the last one read.
    ''' </summary>
    Private Sub EvaluateObservation()
        Const First As Integer = 1
        Const Second As Integer = 2
        Dim numberChars As String


        If (FilterEngine.IsRowAllowed(ObservationIndex)) Then
            PointStatus = 0

            CellWriter.ReadRecord(ObservationIndex, ValueCount, VariableValues, ValueArray, MissingCount)

            ' The observed target is stored first, and each missing-data branch below replaces it
            ' with the marker.
            ResultValues(ObservationIndex) = CDbl(ValueArray(TargetVarNo))
            If (MissingCount > 0) Then
                If (VariableValues(ValueCount).IsMissing) Then
                    ' With exactly one missing value in the final slot, the row is marked 2 but
                    ' not exited, so a prediction is still computed below and stored in
                    ' SecondaryValues.
                    If (MissingCount = First) Then
                        PointStatus = Second
                        PreviousValue = -1.7E+308
                        LastPredicted = -1.7E+308
                        PreviousResidual = -1.7E+308
                        YValues(ObservationIndex) = -1.7E+308
                        ResultValues(ObservationIndex) = -1.7E+308
                    Else
                        PointStatus = First
                        LastPredicted = -1.7E+308
                        PreviousValue = -1.7E+308
                        PreviousResidual = -1.7E+308
                        YValues(ObservationIndex) = -1.7E+308
                        ResultValues(ObservationIndex) = -1.7E+308

                        If (ModeFlag = 1) Then
                            SecondaryValues(ObservationIndex) = -1.7E+308
                        End If
                        Exit Sub
                    End If
                Else
                    ' Missing values elsewhere in the record make the row unusable, and every
                    ' output for it is set to the marker.
                    If (ModeFlag = 1) Then
                        SecondaryValues(ObservationIndex) = -1.7E+308
                    End If
                    PointStatus = First
                    PreviousValue = -1.7E+308
                    LastPredicted = -1.7E+308
                    PreviousResidual = -1.7E+308
                    YValues(ObservationIndex) = -1.7E+308
                    ResultValues(ObservationIndex) = -1.7E+308
                    Exit Sub
                End If
            End If
        Else
            ' Rows rejected by the filter get the same marker outputs as unusable rows.
            PointStatus = First
            LastPredicted = -1.7E+308
            PreviousValue = -1.7E+308
            PreviousResidual = -1.7E+308
            YValues(ObservationIndex) = -1.7E+308
            ResultValues(ObservationIndex) = -1.7E+308

            Exit Sub
        End If

        ' VariableOrder maps the order of the "@" tokens onto positions in the record just read.
        For LoopIndex = 1 To VariableCount
            ParameterValuesList(LoopIndex) = CDbl(ValueArray(VariableOrder(LoopIndex)))
        Next LoopIndex

        ' PreviousTokens must already hold the substituted estimates, which Calculate guarantees
        ' by calling ParseNumbers first.
        For LoopIndex = 1 To TokenTotal
            OutputTokens(LoopIndex) = PreviousTokens(LoopIndex)
        Next LoopIndex


        OutputTokenCount = 1
        OutputValueCount = 1
        TokenIndex = 0

        LoopIndex = 1
        numberChars = ReportSettings.PlaceholderPrefix & StringTable.GetString(1069208)
        Do While LoopIndex <= TokenTotal
            CurrentToken = OutputTokens(LoopIndex)
            FirstCharacter = Left(CurrentToken, 1)
            If (FirstCharacter = "@") Then
                CurrentTokenKind = "D"
                TokenIndex = TokenIndex + 1
                OutputStack(OutputValueCount) = ParameterValuesList(TokenIndex)
                OutputValueCount = OutputValueCount + 1
            Else
                If (InStr(numberChars, FirstCharacter) > 0) Then
                    CurrentTokenKind = "C"
                    OutputStack(OutputValueCount) = MathHelper.ToNumber(CurrentToken)
                    OutputValueCount = OutputValueCount + 1
                Else
                    CurrentTokenKind = "V"
                    OperatorCode = InStr(OperatorChars, Left(OutputTokens(LoopIndex), 1))
                    ApplyFunctionOperator()
                End If
            End If
            LoopIndex = LoopIndex + 1
        Loop
        LastPredicted = OutputStack(OutputValueCount - 1)


        ' The residual is observed minus predicted, e.g. 5.0 observed and 4.2 predicted gives 0.8
        ' in YValues, and PreviousValue keeps 4.2.
        If (ValueArray(TargetVarNo) <> -1.7E+308) Then
            PreviousResidual = ValueArray(TargetVarNo) - LastPredicted
            PreviousValue = LastPredicted
            YValues(ObservationIndex) = PreviousResidual
        Else
            PreviousResidual = -1.7E+308
            PreviousValue = -1.7E+308
            YValues(ObservationIndex) = -1.7E+308
        End If

        ' ModeFlag is 1 only inside Calculate, so predictions are kept per row only during that
        ' pass.
        If (ModeFlag = 1) Then
            SecondaryValues(ObservationIndex) = LastPredicted
        End If


    End Sub


    ''' <summary>
    ''' Writes per-row output only when SpareCounter15 is positive. A positive SpareCounter16 to
    ''' SpareCounter19 both enables a write and is passed to WriteNumber as its destination.
    ''' </summary>
    Private Sub ApplyLeadLag()

        SpareCounter03 = 0
        If (SpareCounter15 > 0) Then

            SpareCounter03 = 1

            For ObservationIndex = 1 To DataRowCount
                ' On multiples of 1000 DoEvents runs twice, once here and once below, and the
                ' progress note is added only here.
                If (ObservationIndex Mod 1000 = 0) Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ObservationIndex))
                End If
                If (ObservationIndex Mod 500 = 0) Then
                    ProgressReporter.DoEvents()
                End If
                ' Limits are the centre value from ComputeSolution plus or minus
                ' ConfidenceHalfWidth times ScaleFactor, e.g. 10 with 2 and 1.96 gives 13.92 and
                ' 6.08. A missing centre makes both limits missing.
                If (SpareCounter16 > 0 Or SpareCounter17 > 0) Then
                    ComputeSolution()
                    If (SpareValue04 <> -1.7E+308) Then
                        UpperLimit = SpareValue04 + ConfidenceHalfWidth * ScaleFactor
                        LowerLimit = SpareValue04 - ConfidenceHalfWidth * ScaleFactor
                    Else
                        UpperLimit = -1.7E+308
                        LowerLimit = -1.7E+308
                    End If
                End If
                If (SpareCounter16 > 0) Then
                    CellWriter.WriteNumber(UpperLimit, ObservationIndex, SpareCounter16)
                End If
                If (SpareCounter17 > 0) Then
                    CellWriter.WriteNumber(LowerLimit, ObservationIndex, SpareCounter17)
                End If
                ' YValues and SecondaryValues hold the residuals and predictions from the latest
                ' Calculate pass.
                If (SpareCounter18 > 0) Then
                    CellWriter.WriteNumber(YValues(ObservationIndex), ObservationIndex, SpareCounter18)
                End If
                If (SpareCounter19 > 0) Then
                    CellWriter.WriteNumber(SecondaryValues(ObservationIndex), ObservationIndex, SpareCounter19)
                End If
            Next ObservationIndex
        End If
    End Sub



    ''' <summary>
    ''' Does the same estimate substitution as the start of ParseSource but evaluates nothing.
    ''' </summary>
    Private Sub ParseNumbers()
        For LoopIndex = 1 To ParameterTokenCount
            SpareCounter13 = Len(TokenNames(ParameterTokenIndexes(LoopIndex)))
            Dim s As String = Right((TokenNames(ParameterTokenIndexes(LoopIndex))), SpareCounter13 - 1)
            SpareCounter13 = CInt(MathHelper.ToNumber(s))
            PreviousTokens(ParameterTokenIndexes(LoopIndex)) = VB.Trim(CurrentEstimates(SpareCounter13))
        Next LoopIndex
    End Sub


    ''' <summary>
    ''' Gets the residual sum of squares in FinalError, plus the count, sum and sum of squares of
    ''' the observed targets over usable rows.
    ''' </summary>
    Private Sub Calculate()

        FinalError = 0.0
        SolverStatus = 0
        ParseNumbers()

        ObservationTotal = 0
        TotalSumSquares = 0.0
        SpareValue01 = 0.0
        ModeFlag = 1
        For ObservationIndex = 1 To DataRowCount
            If (ObservationIndex Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(OutputPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(ObservationIndex))
            End If
            EvaluateObservation()
            ' Rows marked 2 are excluded even though a residual may have been computed for them.
            If (PointStatus = 0 And System.Math.Abs(PreviousResidual) <> SentinelValue) Then
                ObservationTotal = ObservationTotal + 1
                FinalError = FinalError + PreviousResidual * PreviousResidual
                SpareValue01 = SpareValue01 + ValueArray(TargetVarNo)
                TotalSumSquares = TotalSumSquares + ValueArray(TargetVarNo) * ValueArray(TargetVarNo)
            End If
        Next ObservationIndex
        ProgressReporter.DoEvents()

        ' Reset so that later evaluations outside this pass do not overwrite SecondaryValues.
        ModeFlag = 0
        If (ObservationTotal > 0) Then
            ' This is the corrected total sum of squares, Σy² − (Σy)²/n. For targets 1, 2 and 3 it
            ' is 14 − 36/3 = 2. With no usable rows, the previous value is left unchanged.
            DegreesOfFreedom = (TotalSumSquares - SpareValue01 * SpareValue01 / ObservationTotal)
        End If


    End Sub


End Class
End Namespace
