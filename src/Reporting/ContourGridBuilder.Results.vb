' Evaluates a fitted polynomial model for every input row and writes the predicted value, the
' residual against the target and the per-term values back through CellWriter. LoadValues copies a
' row's variables into BiasValues, BuildCoefficients turns them into term values in
' StandardErrors, and those are weighted by NormalizedValues. ComputeSum reuses BuildCoefficients
' on trial values from LowerBounds2 as an optimizer objective. BiasValues must be filled before
' BuildCoefficients runs, and StandardErrors is read only after it returns.
Imports RENLEVO1


Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

#Region "Common Numerical Optimization Code"

    Private Sub WriteResults()

        With MyClass.PanelForm
            NoteWriter.AppendText(.RichTextBox_Notes, _messages(20))
        End With

        ' Both arrays are sized to PaperHeight, and the row loop starts at 1, so index 0 is never
        ' filled.
        ReDim ScaledValues(PaperHeight)
        ReDim ReferenceValues(PaperHeight)
        ' Mask becomes 1 when any output column (prediction, residual or terms) was requested.
        If (Cursor > 0 Or Height > 0 Or Marker > 0) Then
            Mask = 1
        Else
            Mask = 0
        End If

        'calc the model for each Input
        For Iteration = 1 To PaperHeight
            'to display progress
            If (Iteration Mod 1000) = 0 Then
                ' Every 1000 rows the loop yields to the UI and appends the current row count to
                ' the notes.
                ProgressReporter.DoEvents()
                With MyClass.PanelForm
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1283561) & Iteration)
                End With
            End If

            Locked = ShapeCodes(Iteration)
            CellWriter.ReadRecord(Locked, Path, ValueEntries, RowValues, Visible)
            LoadValues()

            BuildCoefficients()

            ' The prediction is the constant NormalizedValues(0) plus the sum of
            ' StandardErrors(k)*NormalizedValues(k) for k from 1 to SortMode.
            Rotation = NormalizedValues(0)
            For Bank = 1 To SortMode
                Rotation += StandardErrors(Bank) * NormalizedValues(Bank)
            Next Bank
            ReferenceValues(Iteration) = Rotation

            If (Cursor > 0) Then
                CellWriter.WriteNumber(Rotation, Locked, Cursor)
            End If

            'Target minus calculated response
            If (TargetValues(Iteration) <> -1.7E+308) Then
                ScaledValues(Iteration) = TargetValues(Iteration) - Rotation
                If (Marker > 0) Then
                    CellWriter.WriteNumber(ScaledValues(Iteration), Locked, Marker)
                End If
            Else
                ScaledValues(Iteration) = -1.7E+308
            End If

            If (Height > 0) Then         'the number of Gradient Columns
                Rank = 0
                For Bank = 1 To SortMode
                    ' Rank counts only the terms that pass this filter, and only the first Height
                    ' of them get a column via LevelIndices. The naming loop below uses the same
                    ' test, so the names line up with the values.
                    If (ZoneIndices(Bank) > -1) And Not (Left(SeriesNames(Bank), 1) = StringTable.GetString(352848)) And Not (Right(SeriesNames(Bank), 3) = StringTable.GetString(5768)) Then
                        Rank += 1
                        If Rank <= Height Then
                            CellWriter.WriteNumber(StandardErrors(Bank), Locked, LevelIndices(Rank))
                        End If
                    End If
                Next Bank
            End If
        Next Iteration
        ProgressReporter.DoEvents()

        If (Height > 0) Then         'the number of Gradient Columns
            'Set Gradients column names
            Rank = 0
            For Bank = 1 To SortMode
                If (ZoneIndices(Bank) > -1) And Not (Left(SeriesNames(Bank), 1) = StringTable.GetString(352848)) And Not (Right(SeriesNames(Bank), 3) = StringTable.GetString(5768)) Then
                    Rank += 1
                    If Rank <= Height Then
                        ' Digits map to letters by adding 64, so 1 gives A and 3 gives C. Name
                        ' "1231" becomes "A2C1", with the third character left alone when the last
                        ' two characters match the table string.
                        DescriptionText = Chr(CInt(Val(Mid(SeriesNames(Bank), 1, 1)) + 64))
                        UnitLabel = Chr(CInt(Val(Mid(SeriesNames(Bank), 3, 1)) + 64))
                        SourceName = SeriesNames(Bank)
                        Mid(SourceName, 1, 1) = DescriptionText
                        If (Right(SeriesNames(Bank), 2) <> StringTable.GetString(1283525)) Then
                            Mid(SourceName, 3, 1) = UnitLabel
                        End If

                        VariableInfo.Name = SourceName
                        CellWriter.SetColumnInfo(ImportModels.ChartColumnCodes.Name, LevelIndices(Rank), VariableInfo)
                    End If
                End If
            Next Bank
        End If

    End Sub

    'Objective Function:
    Private Sub ComputeSum()

        ' The candidate values from LowerBounds2 go into the same BiasValues slots that LoadValues
        ' fills, so BuildCoefficients evaluates the candidate point.
        For Bank = 1 To OffsetEnd
            BiasValues(CountsPerBin(Bank)) = LowerBounds2(Bank)
        Next Bank

        BuildCoefficients()

        PanY = Gamma
        FlagMode = 0
        For Bank = 1 + Depth To SortMode
            If (ZoneIndices(Bank) > -1) Then   'skip the constant
                Tolerance = StandardErrors(Bank) * NormalizedValues(Bank)
                ' A term larger than 1e30 in magnitude sets FlagMode, and the result becomes 1e35.
                ' Because the negation below also requires FlagMode = 0, the penalty stays large
                ' and positive for both directions.
                If Math.Abs(Tolerance) > 10 ^ 30 Then 'set Flag, could be infinity - Overflow
                    FlagMode = 1
                End If
                PanY += Tolerance
            End If
        Next Bank

        If FlagMode <> 0 Then        'flag was set or possible infinity
            PanY = 10 ^ 35
        End If

        'if it is a maximization, just negate it:
        If Description = 1 And FlagMode = 0 Then   'Not a minimization
            PanY = -PanY
        End If

    End Sub

    Private Sub LoadValues()

        ' TickIndices names the Depth columns that pass through directly, and CountsPerBin names
        ' the OffsetEnd variable columns; both are converted with CDbl.
        If Depth > 0 Then
            For Bank = 1 To Depth
                BiasValues(TickIndices(Bank)) = CDbl(RowValues(TickIndices(Bank)))
            Next Bank
        End If
        For Bank = 1 To OffsetEnd
            BiasValues(CountsPerBin(Bank)) = CDbl(RowValues(CountsPerBin(Bank)))
        Next Bank

    End Sub

    Private Sub BuildCoefficients()

        RowIndex = 0
        ' The first Depth entries of StandardErrors are copied straight from BiasValues. Later
        ' entries are computed from the name codes.
        If Depth > 0 Then
            For Bank = 1 To Depth
                RowIndex += 1
                StandardErrors(RowIndex) = BiasValues(TickIndices(Bank))
            Next Bank
        End If

        Do
            RowIndex += 1

            ' The four digits of each name act as variable, exponent, variable, exponent. For
            ' "1231" the term is x1^2 * x3^1, taken from BiasValues(CountsPerBin(1)) and
            ' BiasValues(CountsPerBin(3)).
            MergeMode = CInt(Val(Mid(SeriesNames(RowIndex), 1, 1)))
            SplitCount = CInt(Val(Mid(SeriesNames(RowIndex), 2, 1)))
            IndexEnd = CInt(Val(Mid(SeriesNames(RowIndex), 3, 1)))
            IndexStart = CInt(Val(Mid(SeriesNames(RowIndex), 4, 1)))

            ' When the third digit is 0, the term is a power of a single variable.
            If IndexEnd > 0 Then
                Opacity = BiasValues(CountsPerBin(MergeMode))
                Threshold = BiasValues(CountsPerBin(IndexEnd))
                StandardErrors(RowIndex) = 1#
                For Bank = 1 To SplitCount
                    StandardErrors(RowIndex) *= Opacity
                Next Bank
                For Bank = 1 To IndexStart
                    StandardErrors(RowIndex) *= Threshold
                Next Bank
            Else
                Opacity = BiasValues(CountsPerBin(MergeMode))
                StandardErrors(RowIndex) = 1#
                For Bank = 1 To SplitCount
                    StandardErrors(RowIndex) *= Opacity
                Next Bank
            End If
        Loop Until RowIndex >= SortMode

    End Sub

#End Region
End Class
End Namespace
