' Builds one regression diagnostic scatter plot from the fitted results in Results and passes it
' to PlotWriter2.WritePlot. BuildPlot first fills the plot parameter record s with settings from
' _controlItems and axis labels chosen by plot kind e. It then walks every observation row, has
' RegressionEngine2.ComputePrediction fill _currentObservation for that row, and appends a point
' to o, again chosen by e. Class state shared along the way includes _previousX, _scaleFactor,
' _currentObservation, _rowsPerPage, _groupNames and _panelForm.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

	''' <summary>
	''' d indexes the X term of the model (XLab, Xd, Beta and df), e picks the plot kind 1 to 8, and
	''' g, i and j index entries of _controlItems that supply plot settings.
	''' </summary>
	Private Sub BuildPlot(ByVal d As Integer, ByVal e As Integer, ByVal g As Integer, ByVal i As Integer, ByVal j As Integer)
        'Prepare Data for the Specgraph Plot
		
		Dim n As Integer
		Dim m As Integer
		Dim c As Integer
        Dim s As ScatterPlots.SpInParmsType
        Dim o() As ScatterPlots.PlotArrayType
		'Plot Type
        s.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
		
        ' The first stored value of control item j sets VariableLabels and that of item i sets
        ' EditInteractive; control item g supplies the subtype and display flags below and is also
        ' passed to WritePlot.
        s.VariableLabels = CInt(_controlItems(j).Values(0))
        s.EditInteractive = CInt(_controlItems(i).Values(0))

        s.PlotSubType = _controlItems(g).PlotSubType
        s.ShowRadiusPct = _controlItems(g).ShowRadiusPct
        s.ShowAlpha = _controlItems(g).ShowAlpha
        s.ShowNoInt = _controlItems(g).ShowNoInt
		s.Overlay = 0
		
		s.NumGroups = 1
		' GroupName is sized to indices 0 to 1 and only index 1 is filled, matching the Group = 1
		' given to every point below.
		ReDim s.GroupName(1)
		
		s.GroupName(1) = "RESIDUAL"
        s.Labels.G = "RESIDUAL"
		
		s.Labels.T1 = ""
		s.Labels.T2 = ""
		
        ' Both axes default to numeric; only the X term cases and case 8 may replace these with a
        ' type taken from the data.
        s.Labels.XVarDataType = DataTypes.DataKind.Number
        s.Labels.YVarDataType = DataTypes.DataKind.Number

		
        '-------
        Select Case e 'Plot Type
            Case 1 'regular residuals
                ' NumRows starts at the full observation count so that o can be sized for it; it
                ' is lowered to the number of points actually kept before writing.
                s.NumRows = Results.Nobs

                s.Labels.XVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.YVar = s.Labels.XVar
                s.Labels.X = "Calculated Y"
                s.Labels.Y = "Residual: " & s.Labels.YVar
                s.Labels.T = "Residual Plot: " & s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Residual Plot"

            Case 2 'studentized residuals
                s.NumRows = Results.Nobs

                s.Labels.XVar = "Alpha"
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Residual: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Studentized Residual Plot"

            Case 3 'studentized residuals vs. the predicted values
                s.NumRows = Results.Nobs

                s.Labels.XVar = "Predicted Y"
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Studentized Residual: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Univariate Studentized Residual vs. Predicted Response Plot"
            Case 4 'haty()
                s.NumRows = Results.Nobs

                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.XVar = "Diagonal HatY(" & s.Labels.YVar & ")"
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Residual: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Diagonal HatY() Plot"
            Case 5 'residuals vs. X
                s.NumRows = Results.Nobs

                s.Labels.XVar = Results.Mdl.XLab(d)
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Residual: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X
                s.OutMsg = "Multiple Response Residual versus X Plot"
                ' The X data type is taken from the data only when term d, shifted by the
                ' intercept offset, is made of exactly one variable whose Fixed value is not 2;
                ' otherwise the axis stays numeric.
                If Results.Mdl.df(d + Results.Mdl.Intercept).NumVars = 1 Then
                    If Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        s.Labels.XVarDataType = CellWriter.GetDataType(Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

            Case 6 'studentized residuals vs. x
                s.NumRows = Results.Nobs

                s.Labels.XVar = Results.Mdl.XLab(d)
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Studentized Residual: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Studentized Residual vs X Plot"
                If Results.Mdl.df(d + Results.Mdl.Intercept).NumVars = 1 Then
                    If Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        s.Labels.XVarDataType = CellWriter.GetDataType(Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

            Case 7
                s.NumRows = Results.Nobs

                s.Labels.XVar = Results.Mdl.XLab(d)
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = "Beta: " & s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Diagonal HatY() vs Variable Plot"
                If Results.Mdl.df(d + Results.Mdl.Intercept).NumVars = 1 Then
                    If Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        s.Labels.XVarDataType = CellWriter.GetDataType(Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If

            Case 8
                s.NumRows = Results.Nobs

                s.Labels.XVar = Results.Mdl.XLab(d)
                s.Labels.YVar = Results.Mdl.VLab(Results.YPos)
                s.Labels.X = s.Labels.XVar
                s.Labels.Y = s.Labels.YVar
                s.Labels.T = s.Labels.Y & " vs " & s.Labels.X

                s.OutMsg = "Multiple Response Studentized Beta vs X Plot: Using DFBETAS"
                If Results.Mdl.df(d + Results.Mdl.Intercept).NumVars = 1 Then
                    If Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                        s.Labels.XVarDataType = CellWriter.GetDataType(Results.Mdl.Vars(Results.Mdl.df(d + Results.Mdl.Intercept).VarId(1)).Var.VarNo)
                    End If
                End If
                ' Case 8 also takes the Y axis type from the response variable at YPos.
                s.Labels.YVarDataType = CellWriter.GetDataType(Results.Mdl.Vars(Results.YPos).Var.VarNo)


        End Select 'end case of different residual plots to print
		'-----
		
        n = 0
        ' o gets indices 0 to NumRows and is filled from index 1; n can never pass c, so it never
        ' runs past NumRows.
        ReDim o(s.NumRows)
        Results.DfBetasFlag = 0
        ' Setting _previousX to the marker value makes case 1 skip the first used row, which has
        ' no earlier residual to pair with.
        _previousX = -1.7E+308

        'repeat for each residual "row"
        For c = 1 To s.NumRows
            ' Pending events are handled every 1000 rows, at c = 1000, 2000 and so on, so long
            ' data sets keep the interface responsive.
            If c Mod 1000 = 0 Then
                Call ProgressReporter.DoEvents()
            End If
			
            ' RowUsed maps the loop index to a data row; rows where it gives zero or less are
            ' skipped and add no point.
            m = Results.A.RowUsed(c) 'get row and read in Y values needed
            If m > 0 Then
                'go get the observation's needed values
                RegressionEngine2.ComputePrediction(m, _currentObservation, Results)
				
                'fill the residual vectors
                Select Case e 'Plot Type
                    Case 1              ' regular residuals plot
                        ' Case 1 pairs each residual with the residual of the previous used row.
                        ' For residuals 0.5, 1.2 and -0.3 it plots (0.5, 1.2) and (1.2, -0.3),
                        ' giving two points from three rows.
                        If Not (_previousX = -1.7E+308) And Not (_currentObservation.Pred.Residual = -1.7E+308) Then
                            n = n + 1
                            o(n).Y = _currentObservation.Pred.Residual
                            o(n).X = _previousX
                            o(n).Group = 1
                            o(n).W = 1
                            o(n).F = 1
                            o(n).Text = CStr(m)
                        End If
                        ' _previousX is updated even when the residual holds the marker value, so
                        ' the row after such a residual is skipped as well.
                        _previousX = _currentObservation.Pred.Residual

                    Case 2              ' studentized residuals plot
                        n = n + 1
                        o(n).Y = _currentObservation.Pred.Residual
                        ' The X value is the data row number m, not the loop index, so rows
                        ' skipped by RowUsed leave gaps on the axis.
                        o(n).X = m
                        o(n).Group = 1
                        o(n).W = 1
                        o(n).F = 1
                        o(n).Text = CStr(m)

                    Case 3              ' studentized residuals plot v yhat
                        ' Only rows whose predicted value is above _scaleFactor are plotted. The
                        ' same filter is used in case 6, so these two cases can keep fewer points
                        ' than there are rows.
                        If _currentObservation.Pred.Predicted > _scaleFactor Then
                            n = n + 1
                            o(n).Y = _currentObservation.Pred.StudentResidual
                            o(n).X = _currentObservation.Pred.Predicted
                            o(n).Group = 1
                            o(n).W = 1
                            o(n).F = 1
                            o(n).Text = CStr(m)
                        End If
                    Case 4              ' hat y() plot y() vs hat()
                        n = n + 1
                        o(n).Y = _currentObservation.Pred.Residual
                        ' The X value is the diagonal of the hat matrix for this row, which
                        ' ComputePrediction returns with the prediction.
                        o(n).X = _currentObservation.Pred.HatDiagonal
                        o(n).Group = 1
                        o(n).W = 1
                        o(n).F = 1
                        o(n).Text = CStr(m)
                    Case 5
                        n = n + 1
                        o(n).Y = _currentObservation.Pred.Residual
                        o(n).X = _currentObservation.MLObs.Xd(d)
                        o(n).Group = 1
                        o(n).W = 1
                        o(n).F = 1
                        o(n).Text = CStr(m)

                    Case 6
                        'studentized residuals v x
                        If _currentObservation.Pred.Predicted > _scaleFactor Then
                            n = n + 1
                            o(n).Y = _currentObservation.Pred.StudentResidual
                            o(n).X = _currentObservation.MLObs.Xd(d)
                            o(n).Group = 1
                            o(n).W = 1
                            o(n).F = 1
                            o(n).Text = CStr(m)
                        End If

                    Case 7
                        n = n + 1
                        o(n).X = _currentObservation.MLObs.Xd(d)
                        ' X must be set first because Y is built from it: residual plus Beta(d)
                        ' times X. For a residual of 0.4, Beta(d) = 2 and X = 3, Y is 0.4 + 6 =
                        ' 6.4.
                        o(n).Y = _currentObservation.Pred.Residual + Results.Mat.Beta(d) * o(n).X
                        o(n).Group = 1
                        o(n).W = 1
                        o(n).F = 1
                        o(n).Text = CStr(m)

                    Case 8
                        ' Rows whose DfBeta holds the marker value are left out, so case 8 plots
                        ' only rows where a DfBeta value was stored.
                        If _currentObservation.DfBeta <> -1.7E+308 Then
                            n = n + 1
                            o(n).Y = _currentObservation.DfBeta
                            o(n).X = _currentObservation.MLObs.Xd(d)
                            o(n).Group = 1
                            o(n).W = 1
                            o(n).F = 1
                            o(n).Text = CStr(m)
                        End If
                End Select
            End If
        Next c
		
        ' One more event pass after the loop covers the rows after the last multiple of 1000.
        Call ProgressReporter.DoEvents()
		
        '------
        If n > 0 Then
            ' NumRows is cut to n so the writer reads only filled entries; when no point
            ' qualifies, nothing is written.
            s.NumRows = n
            Call PlotWriter2.WritePlot(s, o, _rowsPerPage, _groupNames, _controlItems(g).Values(0), _panelForm)
        End If
		
    End Sub
	
End Class
End Namespace
