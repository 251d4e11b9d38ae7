' Builds the settings and point array for one regression diagnostic scatter plot and hands them to
' PlotWriter2.WritePlot. A first Select Case on PlotType fills labels, title, output message and
' axis data kinds from _regressionResult. A second pass walks the observations, fills the shared
' _currentRecord through RegressionEngine2.ComputePrediction, and picks each point's X and Y by
' the same PlotType, filtering some rows out. Display settings come from the _gridCells entries
' addressed by SaveP, Pnl and Index. Q counts the kept points, and the plot is written only when Q
' ends above zero.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder11

    ''' <summary>
    ''' PlotType 1 through 8 chooses the plot, and TmpNum picks the model term used by types 5 to 8.
    ''' With any other PlotType, NumRows stays 0, so the loop does nothing, Q stays 0 and nothing is
    ''' written.
    ''' </summary>
    Private Sub BuildPlotSpec(ByVal TmpNum As Integer, ByVal PlotType As Integer, ByVal Index As Integer, ByVal Pnl As Integer, ByVal SaveP As Integer)
        Dim I As Integer
        Dim Q As Integer
        Dim Rw As Integer
        Dim Pr As ScatterPlots.SpInParmsType
        Dim XData() As ScatterPlots.PlotArrayType
        Pr.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        ' VariableLabels and EditInteractive come from the first value of the cells at SaveP and
        ' Pnl, converted with CInt. The subtype and the three Show flags come from the Index cell.
        Pr.VariableLabels = CInt(_gridCells(SaveP).Values(0))
        Pr.EditInteractive = CInt(_gridCells(Pnl).Values(0))
        Pr.PlotSubType = _gridCells(Index).SubType
        Pr.ShowRadiusPct = _gridCells(Index).ShowRadiusPct
        Pr.ShowAlpha = _gridCells(Index).ShowAlpha
        Pr.ShowNoInt = _gridCells(Index).ShowNoInt
        Pr.Overlay = 0
        ' There is exactly one group. GroupName is redimensioned to upper bound 1, so only slot 1
        ' is filled and slot 0 stays unused.
        Pr.NumGroups = 1
        ReDim Pr.GroupName(1)
        Pr.GroupName(1) = StringTable.GetString(120110)
        Pr.Labels.G = StringTable.GetString(120110)
        Pr.Labels.T1 = ""
        Pr.Labels.T2 = ""
        Pr.Labels.XVarDataType = DataTypes.DataKind.Number
        Pr.Labels.YVarDataType = DataTypes.DataKind.Number
        ' Every case sets NumRows to the observation count, which serves as the loop bound and the
        ' array size. After the loop it is replaced by the number of points actually kept.
        Select Case PlotType
            ' Type 1 plots each predicted value against the predicted value of the previous used
            ' row, so both axes carry the dependent variable's label.
            Case 1
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = StringTable.GetString(952578)
                Pr.Labels.Y = StringTable.GetString(567891) & Pr.Labels.YVar
                Pr.Labels.T = StringTable.GetString(1165944) & Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(1165997)
            Case 2
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = StringTable.GetString(10248)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = StringTable.GetString(10248)
                Pr.Labels.Y = StringTable.GetString(567891) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(952525)
            Case 3
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = StringTable.GetString(864486)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = StringTable.GetString(1166062) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(1166087)
            Case 4
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.XVar = StringTable.GetString(906389) & Pr.Labels.YVar & StringTable.GetString(36888)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = StringTable.GetString(567891) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(906402)
                ' The X values for this type come from Pred.cv, so the X axis takes the data kind
                ' of the dependent variable rather than staying Number.
                Pr.Labels.XVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.YPos).Var.VarNo)
            Case 5
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = _regressionResult.Mdl.XLab(TmpNum)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = StringTable.GetString(567891) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(906455)
                ' The term is looked up at TmpNum plus Intercept, so with Intercept 1 and TmpNum 2
                ' it reads df(3). The X data kind is taken from the underlying variable only when
                ' that term holds exactly one variable and its Fixed is not 2; otherwise it stays
                ' Number.
                If _regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).NumVars = 1 Then
                    If _regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        Pr.Labels.XVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
            Case 6
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = _regressionResult.Mdl.XLab(TmpNum)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = StringTable.GetString(1166062) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(952457)
                If _regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).NumVars = 1 Then
                    If _regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        Pr.Labels.XVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
            Case 7
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = _regressionResult.Mdl.XLab(TmpNum)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = StringTable.GetString(1166138) & Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(1166181)
                If _regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).NumVars = 1 Then
                    If _regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        Pr.Labels.XVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
            Case 8
                Pr.NumRows = _regressionResult.Nobs
                Pr.Labels.XVar = _regressionResult.Mdl.XLab(TmpNum)
                Pr.Labels.YVar = _regressionResult.Mdl.VLab(_regressionResult.YPos)
                Pr.Labels.X = Pr.Labels.XVar
                Pr.Labels.Y = Pr.Labels.YVar
                Pr.Labels.T = Pr.Labels.Y & StringTable.GetString(567973) & Pr.Labels.X
                Pr.OutMsg = StringTable.GetString(952324)
                If _regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).NumVars = 1 Then
                    If _regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        Pr.Labels.XVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.Mdl.df(TmpNum + _regressionResult.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
                ' Type 8 is the only case that also sets the Y axis data kind from the dependent
                ' variable, because its Y values are pra rather than a predicted value.
                Pr.Labels.YVarDataType = CellWriter.VariableDataType(_regressionResult.Mdl.Vars(_regressionResult.YPos).Var.VarNo)
        End Select
        Q = 0
        ' Points fill slots 1 to Q and slot 0 is never used. Q rises at most once per observation,
        ' so it cannot pass the array's upper bound of NumRows.
        ReDim XData(Pr.NumRows)
        ' The flag is cleared before the loop, so every ComputePrediction call in this pass sees
        ' the same value.
        _regressionResult.DfBetasFlag = 0
        ' The value starts at the marker that the type 1 test treats as missing, so the first used
        ' row sets a previous value but never produces a point itself.
        _previousPredicted = -1.7E+308
        For I = 1 To Pr.NumRows
            ' Control is yielded every 1000 rows so a long loop does not stall the interface.
            If I Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
            End If
            Rw = _regressionResult.A.RowUsed(I)
            If Rw > 0 Then
                ' This refreshes _currentRecord for row Rw, and every case below reads its values
                ' from there.
                RegressionEngine2.ComputePrediction(Rw, _currentRecord, _regressionResult)
                Select Case PlotType
                    Case 1
                        If _previousPredicted <> -1.7E+308 And _currentRecord.Pred.pry <> -1.7E+308 Then
                            Q = Q + 1
                            XData(Q).Y = _currentRecord.Pred.pry
                            ' Each point's text is the data row number. W and F are 1 and Group is
                            ' 1, matching the single group declared above.
                            XData(Q).X = _previousPredicted
                            XData(Q).Group = 1
                            XData(Q).W = 1.0#
                            XData(Q).F = 1.0#
                            XData(Q).Text = Rw.ToString
                        End If
                        _previousPredicted = _currentRecord.Pred.pry
                    Case 2
                        Q = Q + 1
                        XData(Q).Y = _currentRecord.Pred.pry
                        ' X is the data row number Rw, not the loop counter I, so skipped rows
                        ' leave gaps along the X axis.
                        XData(Q).X = Rw
                        XData(Q).Group = 1
                        XData(Q).W = 1.0#
                        XData(Q).F = 1.0#
                        XData(Q).Text = Rw.ToString
                    Case 3
                        ' Only rows whose cd is above _cooksDistanceCutoff are plotted.
                        If _currentRecord.Pred.cd > _cooksDistanceCutoff Then
                            Q = Q + 1
                            XData(Q).Y = _currentRecord.Pred.RStudent
                            XData(Q).X = _currentRecord.Pred.cd
                            XData(Q).Group = 1
                            XData(Q).W = 1.0#
                            XData(Q).F = 1.0#
                            XData(Q).Text = Rw.ToString
                        End If
                    Case 4
                        Q = Q + 1
                        XData(Q).Y = _currentRecord.Pred.pry
                        ' X is Pred.cv, and the X data kind was set to match it in the first
                        ' Select Case.
                        XData(Q).X = _currentRecord.Pred.cv
                        XData(Q).Group = 1
                        XData(Q).W = 1.0#
                        XData(Q).F = 1.0#
                        XData(Q).Text = Rw.ToString
                    Case 5
                        Q = Q + 1
                        XData(Q).Y = _currentRecord.Pred.pry
                        XData(Q).X = _currentRecord.X.Xd(TmpNum)
                        XData(Q).Group = 1
                        XData(Q).W = 1.0#
                        XData(Q).F = 1.0#
                        XData(Q).Text = Rw.ToString
                    Case 6
                        ' The same Cook's distance filter as type 3 applies here, but X is the
                        ' chosen term's value instead of cd.
                        If _currentRecord.Pred.cd > _cooksDistanceCutoff Then
                            Q = Q + 1
                            XData(Q).Y = _currentRecord.Pred.RStudent
                            XData(Q).X = _currentRecord.X.Xd(TmpNum)
                            XData(Q).Group = 1
                            XData(Q).W = 1.0#
                            XData(Q).F = 1.0#
                            XData(Q).Text = Rw.ToString
                        End If
                    Case 7
                        Q = Q + 1
                        XData(Q).X = _currentRecord.X.Xd(TmpNum)
                        ' Y is pry plus Beta(TmpNum) times the term value. For example, pry 0.5,
                        ' Beta 2 and Xd 3 give Y = 0.5 + 6 = 6.5. Beta is indexed by TmpNum alone,
                        ' without the Intercept offset used for df.
                        XData(Q).Y = _currentRecord.Pred.pry + _regressionResult.Mat.Beta(TmpNum) * XData(Q).X
                        XData(Q).Group = 1
                        XData(Q).W = 1.0#
                        XData(Q).F = 1.0#
                        XData(Q).Text = Rw.ToString
                    Case 8
                        ' Type 8 plots pra instead of a predicted value and skips rows where pra
                        ' equals the missing marker.
                        If _currentRecord.pra <> -1.7E+308 Then
                            Q = Q + 1
                            XData(Q).Y = _currentRecord.pra
                            XData(Q).X = _currentRecord.X.Xd(TmpNum)
                            XData(Q).Group = 1
                            XData(Q).W = 1.0#
                            XData(Q).F = 1.0#
                            XData(Q).Text = Rw.ToString
                        End If
                End Select
            End If
        Next I
        ' One last yield after the loop covers the rows left over after the final multiple of
        ' 1000.
        ProgressReporter.DoEvents()
        ' If every row was filtered out, for example when no cd exceeds the cutoff, no plot is
        ' written. Otherwise NumRows is shrunk to Q so that only slots 1 to Q are read.
        If Q > 0 Then
            Pr.NumRows = Q
            ' The first value of the Index cell is passed along with _firstSection, _outputNames
            ' and _panel.
            PlotWriter2.WritePlot(Pr, XData, _firstSection, _outputNames, _gridCells(Index).Values(0), _panel)
        End If
    End Sub
End Class
End Namespace
