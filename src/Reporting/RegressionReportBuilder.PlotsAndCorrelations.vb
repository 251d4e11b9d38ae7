' Builds two grouped scatter plots from the Results rows, derives a normalized correlation matrix
' from CorrelationMatrix and runs an eigen decomposition on it, and checks factor variables before
' analysis. The two plot builders fill the same class fields (PlotRowCount, CurrentRow, RowCursor,
' XCoordinate) and differ only in their settings sections, titles and which Results array supplies
' Y. ComputeCorrelationMatrix writes DataMatrix, ColumnWeights, Weights, DesignMatrix, Divisor and
' GroupLimit. ValidateVariables reports its outcome only through FailureFlag: 0 on success, -1
' after the first failure and its message box.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting

    Partial Friend NotInheritable Class RegressionReportBuilder

        ''' <summary>
        ''' Builds one point per Results row from 0 to CountPlots and per group from 1 to MaxIndex.
        ''' For example, CountPlots = 3 and MaxIndex = 2 give 4 × 2 = 8 points. Plot options come
        ''' from Sections(44) and the interactive-edit flag from Sections(45).
        ''' </summary>
        Private Sub BuildScatterPlot()

            Dim SpInParms As ScatterPlots.SpInParmsType

            SpInParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1

            SpInParms.VariableLabels = CInt(Sections(210).Values(0))
            SpInParms.EditInteractive = CInt(Sections(45).Values(0))

            Dim PlotArray() As ScatterPlots.PlotArrayType
            Dim k As Integer

            With Sections(44)
                SpInParms.PlotSubType = .PlotSubType
                SpInParms.ShowRadiusPct = .ShowRadiusPct
                SpInParms.ShowAlpha = .ShowAlpha
                SpInParms.ShowNoInt = .ShowNoInt
            End With

            ' Sizes the point array for every row and group. Points are stored from index 1
            ' because PlotRowCount is incremented before each write, so slot 0 stays unused.
            TotalPlotRows = (CountPlots + 1) * MaxIndex

            SpInParms.Overlay = 0

            'Get NumGroups & Groupnames
            SpInParms.NumGroups = MaxIndex
            ' Group names are 1-based to match the Group values written into each point, and slot
            ' 0 is left empty.
            ReDim SpInParms.GroupName(MaxIndex)
            For k = 1 To MaxIndex
                SpInParms.GroupName(k) = GroupNames(k)
            Next k

            SpInParms.NumRows = TotalPlotRows

            SpInParms.OutMsg = StringTable.GetString(625951)
            SpInParms.Labels.XVar = StringTable.GetString(352830)
            SpInParms.Labels.YVar = StringTable.GetString(1246020)
            SpInParms.Labels.X = SpInParms.Labels.XVar
            SpInParms.Labels.Y = SpInParms.Labels.YVar
            ' The title appends the name at GroupNames(VariableCount), the last group when
            ' VariableCount equals MaxIndex.
            SpInParms.Labels.T = StringTable.GetString(1182042) & GroupNames(VariableCount)
            SpInParms.Labels.G = StringTable.GetString(143841)

            SpInParms.Labels.T1 = ""
            SpInParms.Labels.T2 = ""

            SpInParms.Labels.XVarDataType = DataTypes.DataKind.Number
            SpInParms.Labels.YVarDataType = DataTypes.DataKind.Number

            ReDim PlotArray(SpInParms.NumRows)

            PlotRowCount = 0

            For CurrentRow = 0 To CountPlots
                ' Row 0 has no X value of its own, so it is placed at one tenth of row 1's X. For
                ' example, Results(1).XValue = 50 puts row 0 at X = 5, while its Y values still
                ' come from Results(0).
                If CurrentRow = 0 Then
                    XCoordinate = Results(1).XValue / 10.0
                Else
                    XCoordinate = Results(CurrentRow).XValue
                End If

                For RowCursor = 1 To MaxIndex
                    PlotRowCount += 1
                    With PlotArray(PlotRowCount)
                        .X = XCoordinate
                        .Group = RowCursor
                        .Y = Results(CurrentRow).PrimaryValues(RowCursor)
                        .W = 1.0
                        .F = 1.0
                        .Text = ""
                    End With
                Next RowCursor
            Next CurrentRow

            ProgressReporter.DoEvents()

            ' PlotRowCount stays 0 when MaxIndex is below 1 or CountPlots is below 0, and in that
            ' case no plot is written.
            If PlotRowCount > 0 Then
                SpInParms.NumRows = PlotRowCount

                'Make plot
                PlotWriter2.WritePlot(SpInParms, PlotArray, DecimalsSetting, FormatCodes, Sections(44).Values(0), MainPanel)
            End If

        End Sub


        ''' <summary>
        ''' Mirrors BuildScatterPlot but takes its options from Sections(52) and Sections(53), plots
        ''' SecondaryValues, and uses the last group name as both the Y label and the title suffix.
        ''' </summary>
        Private Sub BuildSecondaryScatterPlot()

            Dim SpInParms As ScatterPlots.SpInParmsType

            SpInParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1

            SpInParms.VariableLabels = CInt(Sections(210).Values(0))
            SpInParms.EditInteractive = CInt(Sections(53).Values(0))

            Dim PlotArray() As ScatterPlots.PlotArrayType
            Dim k As Integer

            With Sections(52)
                SpInParms.PlotSubType = .PlotSubType
                SpInParms.ShowRadiusPct = .ShowRadiusPct
                SpInParms.ShowAlpha = .ShowAlpha
                SpInParms.ShowNoInt = .ShowNoInt
            End With

            TotalPlotRows = (CountPlots + 1) * MaxIndex

            SpInParms.Overlay = 0

            'Get NumGroups & Groupnames
            SpInParms.NumGroups = MaxIndex
            ReDim SpInParms.GroupName(MaxIndex)
            For k = 1 To MaxIndex
                SpInParms.GroupName(k) = GroupNames(k)
            Next k

            SpInParms.NumRows = TotalPlotRows

            SpInParms.OutMsg = StringTable.GetString(625974)
            SpInParms.Labels.XVar = StringTable.GetString(352830)
            SpInParms.Labels.YVar = GroupNames(VariableCount)
            SpInParms.Labels.X = SpInParms.Labels.XVar
            SpInParms.Labels.Y = SpInParms.Labels.YVar
            SpInParms.Labels.T = StringTable.GetString(1246057) & SpInParms.Labels.YVar
            SpInParms.Labels.G = StringTable.GetString(143841)

            SpInParms.Labels.T1 = ""
            SpInParms.Labels.T2 = ""

            SpInParms.Labels.XVarDataType = DataTypes.DataKind.Number
            SpInParms.Labels.YVarDataType = DataTypes.DataKind.Number

            ReDim PlotArray(SpInParms.NumRows)

            PlotRowCount = 0

            For CurrentRow = 0 To CountPlots
                If CurrentRow = 0 Then
                    XCoordinate = Results(1).XValue / 10.0
                Else
                    XCoordinate = Results(CurrentRow).XValue
                End If

                For RowCursor = 1 To MaxIndex
                    PlotRowCount += 1
                    With PlotArray(PlotRowCount)
                        .X = XCoordinate
                        .Group = RowCursor
                        .Y = Results(CurrentRow).SecondaryValues(RowCursor)
                        .W = 1.0
                        .F = 1.0
                        .Text = ""
                    End With
                Next RowCursor
            Next CurrentRow

            ProgressReporter.DoEvents()

            If PlotRowCount > 0 Then
                SpInParms.NumRows = PlotRowCount

                'Make plot
                PlotWriter2.WritePlot(SpInParms, PlotArray, DecimalsSetting, FormatCodes, Sections(52).Values(0), MainPanel)
            End If

        End Sub


        ''' <summary>
        ''' For each pair i ≤ j up to TargetIndex, divides the stored entry C(i,j) by Sqrt(C(i,i) ×
        ''' C(j,j)). For example, C(i,i) = 4, C(j,j) = 9 and C(i,j) = 3 give 3 / 6 = 0.5. Pairs
        ''' whose denominator is zero stay at the 0 left by ReDim.
        ''' </summary>
        Private Sub ComputeCorrelationMatrix()

            ReDim DataMatrix(TargetIndex, TargetIndex)
            ReDim ColumnWeights(TargetIndex)

            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, Messages(16))

            For PlotIndex = 1 To TargetIndex
                ' MapToBlockIndex turns a logical (row, column) pair into the two indices used to
                ' read CorrelationMatrix. Here it fetches row i's diagonal.
                Global.Reporting.MatrixPrinter.MapToBlockIndex(PlotIndex, PlotIndex, LabelCount, HeaderRow)
                ' ProgressReporter.DoEvents is called only on every 50th row, which keeps the cost
                ' of the call low on large matrices.
                If PlotIndex Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                HalfWidth = CorrelationMatrix(LabelCount, HeaderRow)
                ' Diagonal values below Epsilon, including negatives, are treated as zero, which
                ' zeroes every pair involving that row.
                If HalfWidth < ReportSettings.Epsilon Then
                    HalfWidth = 0.0
                End If
                ColumnWeights(PlotIndex) = HalfWidth

                For TempIndex = PlotIndex To TargetIndex
                    Global.Reporting.MatrixPrinter.MapToBlockIndex(PlotIndex, TempIndex, RowInner, ColumnInner)
                    Global.Reporting.MatrixPrinter.MapToBlockIndex(TempIndex, TempIndex, CountB, CountA)
                    ' Divisor is captured only once, from the last diagonal entry (TargetIndex,
                    ' TargetIndex).
                    If PlotIndex = TargetIndex And TempIndex = TargetIndex Then
                        Divisor = CorrelationMatrix(RowInner, ColumnInner)
                    End If

                    Beta = CorrelationMatrix(CountB, CountA)
                    If Beta < ReportSettings.Epsilon Then
                        Beta = 0.0
                    End If

                    Sigma = HalfWidth * Beta
                    If Sigma < ReportSettings.Epsilon Then
                        Sigma = 0.0
                    Else
                        Sigma = Sqrt(Sigma)
                    End If

                    Mean = CorrelationMatrix(RowInner, ColumnInner)
                    ' Unlike the diagonals, the off-diagonal entry is tested by absolute value, so
                    ' negative correlations are kept and only near-zero ones are cleared.
                    If Abs(Mean) < ReportSettings.Epsilon Then
                        Mean = 0.0
                    End If

                    If Sigma > 0.0 Then
                        DataMatrix(PlotIndex, TempIndex) = Mean / Sigma
                        ' The value is mirrored so DataMatrix stays symmetric, even though the
                        ' loop only visits the upper triangle.
                        DataMatrix(TempIndex, PlotIndex) = DataMatrix(PlotIndex, TempIndex)
                    End If
                Next TempIndex
            Next PlotIndex

            ProgressReporter.DoEvents()

            ReDim Weights(MaxIndex)
            ReDim DesignMatrix(MaxIndex, MaxIndex)

            ' Decomposes the first MaxIndex rows and columns of DataMatrix, writing the results
            ' into the freshly sized Weights and DesignMatrix.
            Global.Reporting.MatrixPrinter.ComputeEigenDecomposition(MaxIndex, 1, DataMatrix, Weights, DesignMatrix)

            For RowCursor = 1 To MaxIndex
                ' Negative entries in Weights are clamped to zero, and GroupLimit is set to 1 to
                ' record that at least one was clamped.
                If Weights(RowCursor) < 0.0 Then
                    Weights(RowCursor) = 0.0
                    GroupLimit = 1
                End If
            Next RowCursor

            ProgressReporter.DoEvents()

        End Sub


        ''' <summary>
        ''' Stops at the first problem it finds, after showing a message box: a repeated variable
        ''' number, a variable with no matching factor, or a diagonal variance below Epsilon.
        ''' </summary>
        Private Sub ValidateVariables()

            FailureFlag = 0
            SecondLabel = StringTable.GetString(191240)
            FirstLabel = StringTable.GetString(191240)

            ' VarNumbers is sized by VariableCount but filled only from 1 to MaxIndex.
            ReDim VarNumbers(VariableCount)

            ' MapIndex is cleared first, so 0 means "not yet mapped" in the checks below.
            For RowCursor = 1 To MaxIndex
                MapIndex(RowCursor) = 0
                VarNumbers(RowCursor) = Factors(RowCursor).Var.VarNo
            Next RowCursor

            For RowCursor = 1 To MaxIndex
                VariableNumber = VarNumbers(RowCursor)
                InnerIndex = 0

                ' Compares this variable number with the factors already mapped for earlier rows.
                ' For example, VarNos 7, 3, 7 fail at row 3 because MapIndex(1) points to a factor
                ' with VarNo 7.
                If RowCursor > 1 Then
                    For InnerRowIndex = 1 To RowCursor - 1
                        If Factors(MapIndex(InnerRowIndex)).Var.VarNo = VariableNumber Then
                            InnerIndex = 1
                            ' Assigning past the loop limit ends the For loop early, because VB
                            ' re-tests the counter against the limit on each pass.
                            InnerRowIndex = RowCursor + 1
                        End If
                    Next InnerRowIndex
                End If

                If InnerIndex = 1 Then
                    Dim Response As MsgBoxResult = MsgBox(Messages(5) & StringTable.GetString(50054) & CStr(VariableNumber) & StringTable.GetString(50054) & Messages(14), MsgBoxStyle.OkOnly)
                    FailureFlag = -1
                    Exit Sub
                End If

                ' Maps the row to the first factor with the same variable number, and ends the
                ' search early in the same way.
                For InnerRowIndex = 1 To MaxIndex
                    If VariableNumber = Factors(InnerRowIndex).Var.VarNo Then
                        MapIndex(RowCursor) = InnerRowIndex
                        InnerRowIndex = MaxIndex + 1
                    End If
                Next InnerRowIndex

                If MapIndex(RowCursor) = 0 Then
                    Dim Response As MsgBoxResult = MsgBox(Messages(5) & StringTable.GetString(50054) & CStr(VariableNumber) & StringTable.GetString(50054) & Messages(14), MsgBoxStyle.OkOnly)
                    FailureFlag = -1
                    Exit Sub
                End If
            Next RowCursor

            ProgressReporter.DoEvents()

            ' Every diagonal entry up to TargetIndex must be at least Epsilon. A zero or negative
            ' variance would make the normalization in ComputeCorrelationMatrix meaningless.
            For RowCursor = 1 To TargetIndex
                Global.Reporting.MatrixPrinter.MapToBlockIndex(RowCursor, RowCursor, RowIndex, ColumnIndex)
                If CorrelationMatrix(RowIndex, ColumnIndex) < ReportSettings.Epsilon Then
                    Dim Response As MsgBoxResult = MsgBox(Messages(5) & StringTable.GetString(50054) & CStr(Factors(RowCursor).Var.VarNo) & StringTable.GetString(50054) & Messages(8), MsgBoxStyle.OkOnly)
                    FailureFlag = -1
                    Exit Sub
                End If
            Next RowCursor

            ProgressReporter.DoEvents()

            ' Records the block position of the last diagonal (TargetIndex, TargetIndex), once
            ' through the checked mapping and once through the plain one, into two separate pairs
            ' of fields.
            Global.Reporting.MatrixPrinter.MapToBlockIndexChecked(TargetIndex, TargetIndex, ColumnStartPosition, SubtotalRows)

            ProgressReporter.DoEvents()

            Global.Reporting.MatrixPrinter.MapToBlockIndex(TargetIndex, TargetIndex, ResultRowCount, FinalRowCount)

        End Sub

    End Class

End Namespace
