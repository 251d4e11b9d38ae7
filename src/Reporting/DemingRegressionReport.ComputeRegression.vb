' Builds per-group data sets for a linear or Deming regression report and runs the fit for each
' group. ComputeDemingRegression first maps the selected Y, X and optional grouping variables to
' column descriptors. If there is a grouping variable, a first pass over the filtered rows
' collects its distinct levels. A second pass fills each level's Regression.Group entry with Y and
' X values and running sums. Each non-empty group is then fitted, its standard errors come from a
' jackknife or a closed formula, and confidence intervals follow. Failures stop the method early
' with ErrorMessage set, and progress is written to the panel's notes box.
Namespace Reporting
    Partial Friend NotInheritable Class DemingRegressionReport

        ''' <summary>
        ''' Reads every row in 1..CellWriter.GetCount(), so FirstRow and LastRow must be set here
        ''' before either pass.
        ''' </summary>
        Private Sub ComputeDemingRegression()
            Dim I_Int As Integer
            Dim J_Int As Integer
            Dim RowCount_Int As Integer
            Dim LastCol_Int As Integer
            Dim Group_Data() As DataTypes.ValueType
            Dim Y_Data() As DataTypes.ValueType
            Dim X_Data() As DataTypes.ValueType
            Dim GroupCount_Int As Integer
            Dim YCount_Int As Integer
            Dim XCount_Int As Integer
            Dim YMissing_Int As Integer
            Dim XMissing_Int As Integer
            Dim GroupLabels(,) As Object
            Dim LabelLen_Int() As Integer
            Dim GroupValueList(,) As Object
            Dim MaxLen_Int As Integer
            Dim NumLabels_Int As Integer
            Dim Total_Dbl As Double
            Dim Count_Dbl As Double
            Dim Temp_Str As String
            Dim GroupValue As Integer

            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(799803))
            End With

            FirstRow = 1
            ' RowLimit and LastRow both hold the full row count; the filter, not the range,
            ' decides which rows are used.
            RowLimit = CellWriter.GetCount()
            LastRow = RowLimit

            ' Load X and Y arrays with only the data for the selected rows and columns
            ReDim Y_Data(Regression.NumYVars)
            ' Descriptor arrays are 1-based; element 0 is allocated but never filled.
            ReDim X_Data(Regression.NumXVars)
            ReDim Group_Data(Regression.NumGroupingVars)
            ' These value buffers start with one slot and are resized once the largest column
            ' number is known.
            Dim y(0) As Object
            Dim X(0) As Object
            Dim G(0) As Object
            ' I_Int tracks the highest VarNo among Y, X and grouping columns, because record
            ' values are stored at their VarNo index.
            I_Int = 0

            Select Case Regression.Y_InputType
                ' With the Columns option only the first Y variable is used, whatever NumYVars is.
                Case Reporting.Regression.InputKind.Columns ' Columns Option
                    Y_Data(1).VarNo = Regression.YVars(1).Var.VarNo
                    Y_Data(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
                    Y_Data(1).DataType = Regression.YVars(1).Var.DataType
                    YVarText = ColumnWriter.FormatFactor(Regression.YVars(1), ValueIndex, 0)
                    I_Int = MathHelper.Max(I_Int, Y_Data(1).VarNo)
                ' With the Rows option every Y variable is read, and their labels are joined with
                ' a separator string between neighbours, not after the last one.
                Case Reporting.Regression.InputKind.Rows ' Rows Option
                    YVarText = ""
                    For J_Int = 1 To Regression.NumYVars
                        Y_Data(J_Int).VarNo = Regression.YVars(J_Int).Var.VarNo
                        Y_Data(J_Int).InternalType = FENBEFEN.Enums._InternalType.Numeric
                        Y_Data(J_Int).DataType = Regression.YVars(J_Int).Var.DataType
                        YVarText = YVarText & ColumnWriter.FormatFactor(Regression.YVars(J_Int), ValueIndex, 0)
                        If J_Int < Regression.NumYVars Then
                            YVarText = YVarText & StringTable.GetString(37148)
                        End If
                        I_Int = MathHelper.Max(I_Int, Y_Data(J_Int).VarNo)
                    Next J_Int
            End Select

            Select Case Regression.X_InputType
                Case Reporting.Regression.InputKind.Columns ' Columns Option
                    X_Data(1).VarNo = Regression.XVars(1).Var.VarNo
                    X_Data(1).InternalType = FENBEFEN.Enums._InternalType.Numeric
                    X_Data(1).DataType = Regression.XVars(1).Var.DataType
                    XVarText = ColumnWriter.FormatFactor(Regression.XVars(1), ValueIndex, 0)
                    I_Int = MathHelper.Max(I_Int, X_Data(1).VarNo)
                ' Mirrors the Y setup: several X columns are later averaged into one X value per
                ' row.
                Case Reporting.Regression.InputKind.Rows ' Rows Option
                    XVarText = ""
                    For J_Int = 1 To Regression.NumXVars
                        X_Data(J_Int).VarNo = Regression.XVars(J_Int).Var.VarNo
                        X_Data(J_Int).InternalType = FENBEFEN.Enums._InternalType.Numeric
                        X_Data(J_Int).DataType = Regression.XVars(J_Int).Var.DataType
                        XVarText = XVarText & ColumnWriter.FormatFactor(Regression.XVars(J_Int), ValueIndex, 0)
                        If J_Int < Regression.NumXVars Then
                            XVarText = XVarText & StringTable.GetString(37148)
                        End If
                        I_Int = MathHelper.Max(I_Int, X_Data(J_Int).VarNo)
                    Next J_Int
            End Select
            ' Only a single grouping variable is handled; any other count falls through to one
            ' ungrouped level.
            If Regression.NumGroupingVars = 1 Then
                Group_Data(1).VarNo = Regression.GroupingVars(1).Var.VarNo
                Group_Data(1).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                Group_Data(1).DataType = Regression.GroupingVars(1).Var.DataType
                GroupVarText = ColumnWriter.FormatFactor(Regression.GroupingVars(1), ValueIndex, 0)
                I_Int = MathHelper.Max(I_Int, Group_Data(1).VarNo)
            End If
            ' Sized by the highest VarNo so y(VarNo) and X(VarNo) can be indexed directly by
            ' column number.
            ReDim y(I_Int)
            ReDim X(I_Int)
            If Regression.NumGroupingVars = 1 Then
                ReDim G(I_Int)
                ' Group labels are held in a table limited to 20 characters wide.
                MaxLen_Int = 20
                ReDim GroupLabels(Regression.NumGroupingVars, MaxLen_Int)
                ReDim LabelLen_Int(1)
                ReDim GroupValueList(0, 0)
                ' First pass, needed only to discover the grouping levels before the groups can be
                ' allocated.
                For RowCount_Int = FirstRow To LastRow
                    ' On every 100th row the UI gets a chance to process events and a progress
                    ' note is appended.
                    If RowCount_Int Mod 100 = 0 Then
                        ProgressReporter.DoEvents()
                        NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(998425) & RowCount_Int)
                    End If
                    If FilterEngine.IsRowAllowed(RowCount_Int) = True Then
                        Regression.NumRowsProcessed += 1
                        ' The grouping value is read into the X buffer, which is free at this
                        ' stage; a nonzero LastCol_Int afterwards means the value is treated as
                        ' missing.
                        CellWriter.ReadRecord(RowCount_Int, 1, Group_Data, X, LastCol_Int)
                        If LastCol_Int = 0 Then
                            NumLabels_Int = 1
                            TableBuilder.UpdateVariableValues(NumLabels_Int, MaxLen_Int, Regression.GroupingVars, LabelLen_Int, X, GroupLabels)
                        Else
                            Regression.MissingCount += 1
                        End If
                    End If
                Next RowCount_Int
                ' LabelLen_Int(1) holds the number of distinct labels collected, and that count
                ' becomes the number of levels.
                Regression.NumGroupingLevels = LabelLen_Int(1)
                LevelBuilder.InitLabels(Regression.NumGroupingLevels, Regression.GroupingVars(1), ValueIndex, GroupLabels, Regression.GroupingLevels, Regression.GroupingLabels, GroupValueList)
                ' The temporary label tables are released once LevelBuilder has copied what it
                ' needs.
                ReDim GroupLabels(0, 0)
                ReDim GroupValueList(0, 0)
            Else
                ' Without grouping, all rows go into one level with a fixed label.
                Regression.NumGroupingLevels = 1
                ReDim Regression.GroupingLevels(Regression.NumGroupingLevels)
                ReDim Regression.GroupingLabels(Regression.NumGroupingLevels)
                Regression.GroupingLevels(1) = StringTable.GetString(28070)
                Regression.GroupingLabels(1) = StringTable.GetString(28070)
            End If
            ' Each group is sized for LastRow rows, the most any single group could receive.
            ReDim Regression.Group(Regression.NumGroupingLevels)
            For GroupCount_Int = 1 To Regression.NumGroupingLevels
                Regression.Group(GroupCount_Int).Initialize(LastRow, Regression.NumYVars, Regression.NumXVars)
            Next GroupCount_Int
            ' These counters were already raised by the first pass; they are reset so the second
            ' pass counts each row only once.
            Regression.NumRowsProcessed = 0
            Regression.MissingCount = 0
            For RowCount_Int = FirstRow To LastRow
                If RowCount_Int Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(998472) & RowCount_Int)
                End If
                If FilterEngine.IsRowAllowed(RowCount_Int) = True Then
                    ' Only rows the filter allows are counted, so the zero check below is met when
                    ' the filter excludes every row.
                    Regression.NumRowsProcessed += 1
                    ' All three reads run for every allowed row, and each reports how many of its
                    ' columns were missing.
                    CellWriter.ReadRecord(RowCount_Int, Regression.NumGroupingVars, Group_Data, G, LastCol_Int)
                    CellWriter.ReadRecord(RowCount_Int, Regression.NumYVars, Y_Data, y, YMissing_Int)
                    CellWriter.ReadRecord(RowCount_Int, Regression.NumXVars, X_Data, X, XMissing_Int)
                    ' A row is kept when at least one Y and one X value is present and the
                    ' grouping value is not missing; partly missing rows are kept but counted in
                    ' MissingCount.
                    If YMissing_Int < Regression.NumYVars And XMissing_Int < Regression.NumXVars And LastCol_Int = 0 Then

                        If YMissing_Int > 0 Or XMissing_Int > 0 Then
                            Regression.MissingCount += 1
                        End If
                        ' With several levels, the row's grouping value is turned into its 1-based
                        ' level index in GroupValue.
                        If Regression.NumGroupingLevels > 1 Then
                            LogLinearModelHelpers.AddUniqueObject(G(Regression.GroupingVars(1).Var.VarNo), _
                                          Regression.GroupingVars(1).Var.DataType, Regression.NumGroupingLevels, Regression.GroupingLevels, GroupValue)
                        Else
                            GroupValue = 1
                        End If

                        With Regression.Group(GroupValue)
                            .N += 1
                            ' Every weight is 1, so SumWeights ends up equal to N.
                            .Weights(.N) = 1
                            .SumWeights += .Weights(.N)
                            .Row(.N) = RowCount_Int
                            Select Case Regression.Y_InputType
                                Case Reporting.Regression.InputKind.Columns ' Columns Option
                                    .YData(.N) = CDbl(y(Y_Data(1).VarNo))
                                    .SumY += .YData(.N)
                                Case Reporting.Regression.InputKind.Rows ' Rows Option
                                    ' Averages the Y columns, skipping the -1.7E+308 missing
                                    ' marker; for example 2, missing and 4 give Total 6 and Count
                                    ' 2, so YData is 3.
                                    Total_Dbl = 0.0
                                    Count_Dbl = 0.0
                                    For YCount_Int = 1 To Regression.NumYVars
                                        .Y(YCount_Int, .N) = CDbl(y(Y_Data(YCount_Int).VarNo))
                                        If y(Y_Data(YCount_Int).VarNo) <> -1.7E+308 Then
                                            Total_Dbl += .Y(YCount_Int, .N)
                                            Count_Dbl += 1
                                        End If
                                    Next YCount_Int
                                    ' If no Y value was present, YData for this row is left
                                    ' unassigned and SumY is unchanged.
                                    If Count_Dbl > 0 Then
                                        .YData(.N) = Total_Dbl / Count_Dbl
                                        .SumY += .YData(.N)
                                    End If
                            End Select
                            Select Case Regression.X_InputType
                                Case Reporting.Regression.InputKind.Columns ' Columns Option
                                    .XData(.N) = CDbl(X(X_Data(1).VarNo))
                                    .SumX += .XData(.N)
                                    ' SumXX collects squared X values and is used later for the
                                    ' intercept's standard error.
                                    .SumXX += .XData(.N) ^ 2
                                Case Reporting.Regression.InputKind.Rows ' Rows Option
                                    Total_Dbl = 0.0
                                    Count_Dbl = 0.0
                                    For XCount_Int = 1 To Regression.NumXVars
                                        .X(XCount_Int, .N) = CDbl(X(X_Data(XCount_Int).VarNo))
                                        If X(X_Data(XCount_Int).VarNo) <> -1.7E+308 Then
                                            Total_Dbl += .X(XCount_Int, .N)
                                            Count_Dbl += 1
                                        End If
                                    Next XCount_Int
                                    If Count_Dbl > 0 Then
                                        .XData(.N) = Total_Dbl / Count_Dbl
                                        .SumX += .XData(.N)
                                        .SumXX += .XData(.N) ^ 2
                                    End If
                            End Select
                            ' Deming fitting needs strictly positive X and Y; the first
                            ' non-positive value aborts the whole computation with an error
                            ' message.
                            If Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming Then
                                If .XData(.N) <= 0 Or .YData(.N) <= 0 Then
                                    ErrorMessage = StringTable.GetString(998519)
                                    Exit Sub

                                End If
                            End If
                        End With
                    Else
                        ' Rows with all Y values missing, all X values missing, or a missing
                        ' grouping value are left out of every group.
                        Regression.MissingCount += 1
                    End If
                End If
            Next RowCount_Int

            ' Stops when the filter left no rows or no grouping levels were found.
            If Regression.NumRowsProcessed = 0 Or Regression.NumGroupingLevels = 0 Then
                ErrorMessage = StringTable.GetString(998875)
                Exit Sub
            Else
                ' With a single level, an empty group means every allowed row was dropped as
                ' missing.
                If Regression.NumGroupingLevels <= 1 Then
                    If Regression.Group(1).N = 0 Then
                        ErrorMessage = StringTable.GetString(999007)
                        Exit Sub
                    End If
                End If
            End If

            Temp_Str = StringTable.GetString(999165)
            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, Temp_Str)
            End With

            For GroupCount_Int = 1 To Regression.NumGroupingLevels
                If Regression.NumGroupingLevels > 1 Then
                    ' With several groups, the group number is added to the progress note before
                    ' each fit.
                    Temp_Str = Temp_Str & StringTable.GetString(999224) & GroupCount_Int
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, Temp_Str)
                    End With
                End If
                With Regression.Group(GroupCount_Int)
                    ' The group's matrices must be set up before either fitting routine runs.
                    .InitGroupMatrix(Regression.NumYVars, Regression.NumXVars)
                    If .N > 0 Then
                        ' Regression kinds other than Linear and Deming are not fitted here, so
                        ' only the BetaError flag decides the next steps.
                        If Regression.Reg_Type = Reporting.Regression.RegressionKind.Linear Then
                            DemingCalculator.ComputeFitStatistics(GroupCount_Int, Regression, 0)
                        ElseIf Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming Then
                            DemingCalculator.IterateFit(GroupCount_Int, Regression, 0)
                        End If
                        If Not .BetaError Then
                            ' The StdErrorKind.None setting selects jackknife standard errors; any
                            ' other setting uses the closed formula below.
                            If Regression.SE_Type = Reporting.Regression.StdErrorKind.None Then
                                Temp_Str &= StringTable.GetString(999241)
                                With Panel
                                    NoteWriter.AppendText(.RichTextBox_Notes, Temp_Str)
                                End With
                                DemingCalculator.ComputeJackknifeErrors(GroupCount_Int, Regression)
                            Else
                                ' Slope SE is sqrt(b1² · (1 − r²) / r² / (N − 2)); for example b1
                                ' = 2, r = 0.8 and N = 11 give sqrt(4 · 0.5625 / 9) = 0.5. It
                                ' needs N > 2 and a nonzero Corr.
                                .BetaSE(1) = Math.Sqrt(.Beta(1) ^ 2 * ((1 - .Corr ^ 2) / .Corr ^ 2 / (.N - 2)))
                                ' Intercept SE scales the slope SE by the mean of X²; for example
                                ' SE1 = 0.5, SumXX = 40 and N = 10 give sqrt(0.25 · 4) = 1.
                                .BetaSE(0) = Math.Sqrt(.BetaSE(1) ^ 2 * (.SumXX / .N))
                            End If
                            ' Intervals are built only after the betas and their standard errors
                            ' exist.
                            DemingCalculator.ComputeConfidenceIntervals(GroupCount_Int, Regression)
                        End If
                    Else
                        ' An empty group is marked with BetaError so that later steps skip it, the
                        ' same way they skip a group whose fit failed.
                        .BetaError = True
                    End If
                End With
            Next GroupCount_Int

        End Sub

    End Class
End Namespace
