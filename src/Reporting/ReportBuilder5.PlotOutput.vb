' Turns one fitted regression model into scatter-plot output for one of eight plot kinds chosen by
' Problem. BuildPlotOutput first fills an SpInParmsType with axis labels, title, message and
' display options taken from _dataRows. It then walks every observation, calls
' RegressionEngine2.ComputePrediction to refill the shared _currentRow, and copies the chosen pair
' of values into a PlotArray. The fields _model, _currentRow, _correlation and _minX are read or
' overwritten along the way, so _model must already hold a fitted model with its rows. Both
' structures go to PlotWriter2.PlotScatter only when at least one point was collected.
Option Strict Off
Option Explicit On

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder5

        '======================================================

        Private Sub BuildPlotOutput(ByVal i As Integer, ByVal Problem As Integer, ByVal k As Integer, _
                                                ByVal yp As Integer, ByVal xp As Integer)
            ' S is filled field by field here and passed whole to PlotScatter at the end. k picks
            ' the _dataRows entry that supplies the display flags and, later, the output label.
            Dim S As ScatterPlots.SpInParmsType


            S.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            ' The first Values entry of rows xp and yp is converted with CInt, which under Option
            ' Strict Off works from whatever type Values holds. A non-numeric entry would throw
            ' here.
            S.VariableLabels = CInt(_dataRows(xp).Values(0))
            S.EditInteractive = CInt(_dataRows(yp).Values(0))
            S.PlotSubType = _dataRows(k).PlotSubType
            S.ShowRadiusPct = _dataRows(k).ShowRadiusPct
            S.ShowAlpha = _dataRows(k).ShowAlpha
            S.ShowNoInt = _dataRows(k).ShowNoInt
            S.Overlay = 0
            S.NumGroups = 1
            ' GroupName is resized to bound 1 and only index 1 is used. This matches NumGroups = 1
            ' and the Group = 1 given to every point below.
            ReDim S.GroupName(1)
            S.GroupName(1) = StringTable.GetString(120110)
            S.Labels.G = StringTable.GetString(120110)

            'Title.
            '  returns T, Y, X, XVar, and YVar
            S.Labels.T1 = ""
            S.Labels.T2 = ""

            ' Both axes start as numbers. Cases 4 to 8 may replace the X type, and case 8 also the
            ' Y type, with the stored type of the variable actually plotted.
            S.Labels.XVarDataType = DataTypes.DataKind.Number 'default
            S.Labels.YVarDataType = DataTypes.DataKind.Number 'default
            ' Each case sets NumRows to the observation count, which becomes the array size and
            ' loop bound below. Each builds the title as the Y label, a joining string, then the X
            ' label.
            Select Case Problem
                Case 1
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = StringTable.GetString(952578) 'Predicted
                    S.Labels.Y = StringTable.GetString(567891) & S.Labels.YVar 'Residuals of 
                    ' Case 1 alone puts one more string in front of the title.
                    S.Labels.T = StringTable.GetString(1165944) & S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(1165997)

                Case 2
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = StringTable.GetString(10248)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = StringTable.GetString(10248) 'Row
                    S.Labels.Y = StringTable.GetString(567891) & S.Labels.YVar 'Residuals of the variable
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X 'Plot of Y vs. X
                    S.OutMsg = StringTable.GetString(952525)

                Case 3
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = StringTable.GetString(864486) 'Leverage
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = S.Labels.XVar 'Leverage
                    S.Labels.Y = StringTable.GetString(1166062) & S.Labels.YVar 'Response of the variable 
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(1166087)

                Case 4
                    S.NumRows = _model.Nobs
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.XVar = StringTable.GetString(906389) & S.Labels.YVar & StringTable.GetString(36888) 'Row of ___
                    S.Labels.X = S.Labels.XVar
                    S.Labels.Y = StringTable.GetString(567891) & S.Labels.YVar 'Residuals of 
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(906402)
                    ' The X axis here takes its data type from the response variable at YPos, not
                    ' from a predictor.
                    S.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.YPos).Var.VarNo)

                Case 5
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = _model.Mdl.XLab(i)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = S.Labels.XVar
                    S.Labels.Y = StringTable.GetString(567891) & S.Labels.YVar 'Residuals of 
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(906455)
                    ' Term i is looked up at index i + Intercept. The X type is overridden only
                    ' when that term holds a single variable whose Fixed is not 2; otherwise the
                    ' Number default stays.
                    If _model.Mdl.df(i + _model.Mdl.Intercept).NumVars = 1 Then
                        If _model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            S.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If

                Case 6
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = _model.Mdl.XLab(i)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = S.Labels.XVar
                    S.Labels.Y = StringTable.GetString(1166062) & S.Labels.YVar 'Response of the variable 
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(952457)
                    ' Same single-variable check as in case 5, repeated in cases 7 and 8.
                    If _model.Mdl.df(i + _model.Mdl.Intercept).NumVars = 1 Then
                        If _model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            S.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If

                Case 7
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = _model.Mdl.XLab(i)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = S.Labels.XVar
                    S.Labels.Y = StringTable.GetString(1166138) & S.Labels.YVar 'Predicted value of 
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X
                    S.OutMsg = StringTable.GetString(1166181)
                    If _model.Mdl.df(i + _model.Mdl.Intercept).NumVars = 1 Then
                        If _model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            S.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If

                Case 8
                    S.NumRows = _model.Nobs
                    S.Labels.XVar = _model.Mdl.XLab(i)
                    S.Labels.YVar = _model.Mdl.VLab(_model.YPos)
                    S.Labels.X = S.Labels.XVar
                    S.Labels.Y = S.Labels.YVar
                    S.Labels.T = S.Labels.Y & StringTable.GetString(567973) & S.Labels.X 'Plot of Y vs X
                    S.OutMsg = StringTable.GetString(952324)
                    If _model.Mdl.df(i + _model.Mdl.Intercept).NumVars = 1 Then
                        If _model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            S.Labels.XVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.Mdl.df(i + _model.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If
                    ' Case 8 is the only case that plots the raw response, so only it sets the Y
                    ' type from the YPos variable.
                    S.Labels.YVarDataType = CellWriter.GetDataType(_model.Mdl.Vars(_model.YPos).Var.VarNo)
            End Select
            'variables specific to the TItle and X, Y labels.

            Dim IdX As Integer
            Dim PlotArray() As ScatterPlots.PlotArrayType
            Dim m As Integer


            m = 0
            ' Indices 1 to NumRows are filled and index 0 stays unused. Since each j adds at most
            ' one point, m can never pass NumRows.
            ReDim PlotArray(S.NumRows)
            Dim j As Integer
            ' Cleared before the loop so every ComputePrediction call below runs with the flag at
            ' zero.
            _model.DfBetasFlag = 0
            ' -1.7E+308 marks a missing value, here and in the checks below. For case 1,
            ' _correlation holds the previous used row's predicted value, so starting it at the
            ' marker means the first row produces no point.
            _correlation = -1.7E+308
            For j = 1 To S.NumRows
                ' Yields to ProgressReporter once every 1000 observations, for example at j = 1000
                ' and j = 2000.
                If j Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                ' RowUsed maps observation j to a data row. Rows mapped to zero or less are
                ' skipped entirely and add no point.
                IdX = _model.A.RowUsed(j)
                If IdX > 0 Then
                    ' Overwrites the shared _currentRow with this row's Pred, Obs and ActualY
                    ' values, which every case below reads.
                    RegressionEngine2.ComputePrediction(IdX, _currentRow, _model)
                    Select Case Problem
                        Case 1  'Plot of residual vs predicted
                            ' Each point pairs the current row's Predicted (Y) with the previous
                            ' used row's Predicted (X). Example: predictions 3, 5, 4 give points
                            ' (3, 5) and (5, 4). If a prediction is the marker, its own point is
                            ' skipped. Because the marker is still stored below, the next point is
                            ' skipped too.
                            If Not (_correlation = -1.7E+308) And Not (_currentRow.Pred.Predicted = -1.7E+308) Then

                                m = m + 1
                                With PlotArray(m)
                                    .Y = _currentRow.Pred.Predicted
                                    .X = _correlation
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = IdX.ToString
                                End With
                            End If
                            ' Updated even when no point was added, so X always refers to the
                            ' immediately preceding used row.
                            _correlation = _currentRow.Pred.Predicted

                        Case 2  'Plot of residual vs row number
                            m = m + 1
                            With PlotArray(m)
                                .Y = _currentRow.Pred.Predicted
                                .X = IdX
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = IdX.ToString
                            End With

                        Case 3  'Plot of residual vs Leverage
                            ' Rows whose leverage is not above _minX are left out, so m can end
                            ' below NumRows.
                            If _currentRow.Pred.Leverage > _minX Then
                                m = m + 1
                                With PlotArray(m)
                                    .Y = _currentRow.Pred.Residual
                                    .X = _currentRow.Pred.Leverage
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = IdX.ToString
                                End With
                            End If

                        Case 4  'Plot of residual vs Actual
                            m = m + 1
                            With PlotArray(m)
                                .Y = _currentRow.Pred.Predicted
                                .X = _currentRow.Pred.Actual
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = IdX.ToString
                            End With

                        Case 5  'Plot of residual vs x-value.
                            m = m + 1
                            With PlotArray(m)
                                .Y = _currentRow.Pred.Predicted
                                .X = _currentRow.Obs.Xd(i)
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = IdX.ToString
                            End With

                        Case 6  'Plot of response vs x-value.
                            ' Same leverage filter as case 3, but X is the term value Xd(i)
                            ' instead of the leverage.
                            If _currentRow.Pred.Leverage > _minX Then
                                m = m + 1
                                With PlotArray(m)
                                    .Y = _currentRow.Pred.Residual
                                    .X = _currentRow.Obs.Xd(i)
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = IdX.ToString
                                End With
                            End If

                        Case 7  'Plot of response vs x-value.
                            m = m + 1
                            With PlotArray(m)
                                ' X is set before Y because Y reads .X. Y adds term i's
                                ' contribution back: Predicted 2, Beta(i) 0.5 and X 4 give Y = 2 +
                                ' 0.5 × 4 = 4.
                                .X = _currentRow.Obs.Xd(i)
                                .Y = _currentRow.Pred.Predicted + (_model.Mat.Beta(i) * .X)
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = IdX.ToString
                            End With

                        Case 8  'scatter plot
                            ' Rows whose actual response is the missing marker are skipped.
                            If _currentRow.ActualY <> -1.7E+308 Then
                                m = m + 1
                                With PlotArray(m)
                                    .Y = _currentRow.ActualY
                                    .X = _currentRow.Obs.Xd(i)
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = IdX.ToString
                                End With
                            End If
                    End Select
                End If
            Next j
            ' One more yield after the loop, covering the rows past the last multiple of 1000.
            ProgressReporter.DoEvents()
            ' With no collected points nothing is written. Otherwise NumRows is shrunk to m so the
            ' plot uses only filled entries. The first Values entry of row k is passed along with
            ' the stored output column, labels and panel form.
            If m > 0 Then
                S.NumRows = m
                Call PlotWriter2.PlotScatter(S, PlotArray, _lastColumn, _outputLabels, _dataRows(k).Values(0), _panelForm)
            End If
        End Sub


    End Class
End Namespace
