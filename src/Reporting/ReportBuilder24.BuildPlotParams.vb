' Builds one scatter plot of regression diagnostics for a report and hands it to PlotWriter2.
' BuildPlotParams first fills a ScatterPlots.SpInParmsType with its form type, display flags, axis
' labels, title and message, all chosen by VarNo. It then walks every observation row of
' _modelResults, recomputes each row's prediction into _currentObs, and collects the points that
' VarNo selects into a 1-based array. The method reads and writes the class fields _modelResults,
' _currentObs, _alphaLevel and _slope, so it relies on the model results already being set up when
' it is called.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24

#Region "SubPlots"

   ''' <summary>
   ''' VarNo picks one of eight plot kinds (1 to 8); any other value leaves the labels unset and
   ''' adds no points, so nothing is written. AxVar indexes the model's X terms for kinds 5 to 8.
   ''' SubPlot, EditItem and Ax index _annotationItems.
   ''' </summary>
   Private Sub BuildPlotParams(ByVal AxVar As Integer, _
                               ByVal VarNo As Integer, _
                               ByVal SubPlot As Integer, _
                               ByVal EditItem As Integer, _
                               ByVal Ax As Integer)

      Dim Plt As ScatterPlots.SpInParmsType

      ' Only Values(0) of the Ax and EditItem items is read; CInt throws if it cannot convert that
      ' value.
      Plt.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
      Plt.VariableLabels = CInt(_annotationItems(Ax).Values(0))
      Plt.EditInteractive = CInt(_annotationItems(EditItem).Values(0))

      With _annotationItems(SubPlot)
         Plt.PlotSubType = .PlotSubType
         Plt.ShowRadiusPct = .ShowRadius
         Plt.ShowAlpha = .ShowAlpha
         Plt.ShowNoInt = .ShowNoInt
      End With

      Plt.Overlay = 0
      Plt.NumGroups = 1
      ' ReDim to upper bound 1 because the single group is addressed as index 1, which matches the
      ' Group = 1 set on every point below.
      ReDim Plt.GroupName(1)
      Plt.GroupName(1) = StringTable.GetString(120110)
      Plt.Labels.G = StringTable.GetString(120110)
      Plt.Labels.T1 = ""
      Plt.Labels.T2 = ""
      ' Both axes default to numeric. Kinds 5 to 8 may replace the X type below, and kind 8 also
      ' replaces the Y type.
      Plt.Labels.XVarDataType = DataTypes.DataKind.Number
      Plt.Labels.YVarDataType = DataTypes.DataKind.Number

      Select Case VarNo
         Case 1
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = _modelResults.Mdl.VLab(_modelResults.YPos)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = StringTable.GetString(952578)
            Plt.Labels.Y = StringTable.GetString(567891) & Plt.Labels.YVar
            ' Kind 1 is the only title with an extra leading string. The other kinds build the
            ' title as Y label, separator, X label.
            Plt.Labels.T = StringTable.GetString(1165944) & Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(1165997)
         Case 2
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = StringTable.GetString(10248)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = StringTable.GetString(10248)
            Plt.Labels.Y = StringTable.GetString(567891) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(952525)
         Case 3
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = StringTable.GetString(864486)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = StringTable.GetString(1166062) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(1166087)
         Case 4
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)
            Plt.Labels.XVar = StringTable.GetString(906389) & Plt.Labels.YVar & StringTable.GetString(36888)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = StringTable.GetString(567891) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(906402)

         Case 5
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = _modelResults.Mdl.XLab(AxVar)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = StringTable.GetString(567891) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(906455)

            ' The term index is shifted by Mdl.Intercept. For example, with Intercept = 1 and
            ' AxVar = 2, the term read is df(3). The X axis takes the variable's own data type
            ' only when that term is made of exactly one variable that is not fixed. Otherwise it
            ' stays numeric.
            If _modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).NumVars = 1 Then
               If _modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Fixed <> FENBEFEN.Enums._FixedType.YesFixed Then
                  Plt.Labels.XVarDataType = CellWriter.GetDataType(_modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Var.VarNo)
               End If
            End If

         Case 6
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = _modelResults.Mdl.XLab(AxVar)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = StringTable.GetString(1166062) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(952457)

            If _modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).NumVars = 1 Then
               If _modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Fixed <> FENBEFEN.Enums._FixedType.YesFixed Then
                  Plt.Labels.XVarDataType = CellWriter.GetDataType(_modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Var.VarNo)
               End If
            End If

         Case 7
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = _modelResults.Mdl.XLab(AxVar)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = StringTable.GetString(1166138) & Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(1166181)

            If _modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).NumVars = 1 Then
               If _modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Fixed <> FENBEFEN.Enums._FixedType.YesFixed Then
                  Plt.Labels.XVarDataType = CellWriter.GetDataType(_modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Var.VarNo)
               End If
            End If

         Case 8
            Plt.NumRows = _modelResults.Nobs

            Plt.Labels.XVar = _modelResults.Mdl.XLab(AxVar)
            Plt.Labels.YVar = _modelResults.Mdl.VLab(_modelResults.YPos)

            Plt.Labels.X = Plt.Labels.XVar
            Plt.Labels.Y = Plt.Labels.YVar
            Plt.Labels.T = Plt.Labels.Y & StringTable.GetString(567973) & Plt.Labels.X

            Plt.OutMsg = StringTable.GetString(952324)
            If _modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).NumVars = 1 Then
               If _modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Fixed <> FENBEFEN.Enums._FixedType.YesFixed Then
                  Plt.Labels.XVarDataType = CellWriter.GetDataType(_modelResults.Mdl.Vars(_modelResults.Mdl.df(AxVar + _modelResults.Mdl.Intercept).VarId(1)).Var.VarNo)
               End If
            End If
            'y var is used 
            Plt.Labels.YVarDataType = CellWriter.GetDataType(_modelResults.Mdl.Vars(_modelResults.YPos).Var.VarNo)
      End Select

      Dim JSave As Integer = 0

      ' The array has NumRows + 1 slots and is filled from index 1, so slot 0 is never used. At
      ' most NumRows points can be added because at most one point is added per row.
      Dim PlotArr(Plt.NumRows) As ScatterPlots.PlotArrayType
      _modelResults.DfBetasFlag = 0
      ' -1.7E+308 marks "no previous value". For kind 1, the first plotted row therefore has
      ' nothing to pair with and is skipped.
      _alphaLevel = -1.7E+308

      For J As Integer = 1 To Plt.NumRows
         ' Lets the UI process events every 1000 rows, for example at J = 1000, 2000 and so on, so
         ' long loops stay responsive. One more call follows the loop.
         If J Mod 1000 = 0 Then
            ProgressReporter.DoEvents()
         End If

         ' RowUsed maps loop position J to an observation number. A value of zero or less means
         ' the row is not used and is skipped. K also becomes each point's text, and for kind 2
         ' its X value.
         Dim K As Integer = _modelResults.A.RowUsed(J)
         If K > 0 Then

            ' Overwrites _currentObs with the prediction data for row K. Every case below reads
            ' only from this refreshed state.
            RegressionEngine2.ComputePrediction(K, _currentObs, _modelResults)

            Select Case VarNo
               Case 1
                  ' Kind 1 plots each fitted value against the fitted value of the previous used
                  ' row, kept in _alphaLevel. For example, fitted values 3, 5, 4 give the points
                  ' (3,5) and (5,4). A row whose fitted value equals the marker adds no point, but
                  ' it still becomes the next row's X, so the following row is skipped too.
                  If _alphaLevel <> -1.7E+308 And _currentObs.Pred.YHat <> -1.7E+308 Then
                     JSave += 1
                     With PlotArr(JSave)
                        .Y = _currentObs.Pred.YHat
                        .X = _alphaLevel
                        .Group = 1
                        .W = 1
                        .F = 1
                        .Text = K.ToString
                     End With
                  End If
                  _alphaLevel = _currentObs.Pred.YHat
               Case 2
                  JSave += 1
                  With PlotArr(JSave)
                     .Y = _currentObs.Pred.YHat
                     .X = K
                     .Group = 1
                     .W = 1
                     .F = 1
                     .Text = K.ToString
                  End With
               Case 3
                  ' Kinds 3 and 6 keep only rows whose VarStab is strictly greater than _slope.
                  ' Rows equal to _slope are dropped.
                  If _currentObs.Pred.VarStab > _slope Then
                     JSave += 1
                     With PlotArr(JSave)
                        .Y = _currentObs.Pred.Res
                        .X = _currentObs.Pred.VarStab
                        .Group = 1
                        .W = 1
                        .F = 1
                        .Text = K.ToString
                     End With
                  End If
               Case 4
                  JSave += 1
                  With PlotArr(JSave)
                     .Y = _currentObs.Pred.YHat
                     .X = _currentObs.Pred.ActualMinusR
                     .Group = 1
                     .W = 1
                     .F = 1
                     .Text = K.ToString
                  End With
               Case 5
                  JSave += 1
                  With PlotArr(JSave)
                     .Y = _currentObs.Pred.YHat
                     .X = _currentObs.Observation.Xd(AxVar)
                     .Group = 1
                     .W = 1
                     .F = 1
                     .Text = K.ToString
                  End With
               Case 6
                  If _currentObs.Pred.VarStab > _slope Then
                     JSave += 1
                     With PlotArr(JSave)
                        .Y = _currentObs.Pred.Res
                        .X = _currentObs.Observation.Xd(AxVar)
                        .Group = 1
                        .W = 1
                        .F = 1
                        .Text = K.ToString
                     End With
                  End If

               Case 7
                  JSave += 1
                  With PlotArr(JSave)
                     .X = _currentObs.Observation.Xd(AxVar)
                     ' X is assigned first because Y reads it back through .X. Y is the fitted
                     ' value plus Beta(AxVar) times that X. For example, YHat 2, Beta 0.5 and X 4
                     ' give Y = 4.
                     .Y = _currentObs.Pred.YHat + _modelResults.Mat.Beta(AxVar) * .X
                     .Group = 1
                     .W = 1
                     .F = 1
                     .Text = K.ToString
                  End With
               Case 8
                  ' Rows whose DifAsRowVPY equals the marker value are left out of kind 8.
                  If _currentObs.DifAsRowVPY <> -1.7E+308 Then
                     JSave += 1
                     With PlotArr(JSave)
                        .Y = _currentObs.DifAsRowVPY
                        .X = _currentObs.Observation.Xd(AxVar)
                        .Group = 1
                        .W = 1
                        .F = 1
                        .Text = K.ToString
                     End With
                  End If
            End Select

         End If

      Next J
      ProgressReporter.DoEvents()

      ' NumRows is cut down to the number of points actually collected, so the writer ignores the
      ' unused tail of PlotArr. When no point qualifies, no plot is written at all.
      If JSave > 0 Then
         Plt.NumRows = JSave
         PlotWriter2.WritePlot(Plt, PlotArr, _
                           _marginRight, _
                           _inputNames, _
                           _annotationItems(SubPlot).Values(0), _
                           _panelForm)
      End If

   End Sub
#End Region
End Class
End Namespace
