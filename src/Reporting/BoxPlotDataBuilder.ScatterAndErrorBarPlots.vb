' Builds plot input records from the fitted model and the summary tables, then hands them to a
' plot writer or dialog. BuildScatterPlot fills a scatter-plot spec from Parameters and _options,
' walks every observation through _options.A.RowUsed, and asks RegressionEngine2 for each row's
' values in CurrentObservation. It keeps the points with a non-missing Y and passes them to
' PlotWriter2.WritePlot. BuildErrorBarPlot walks the column categories of each section in
' _sections2 and turns each category cell's mean and its SE or confidence limits into one point of
' the class-level BoxPlotInput. It calls ShowPlotDialog once per column category.
Namespace Reporting
   Friend NotInheritable Partial Class BoxPlotDataBuilder

      ''' <summary>
      ''' The three index arguments select entries of Parameters for options, edit mode and label
      ''' mode. PType 1 splits points by the levels of category groupIndex, and PType 2 puts every
      ''' point in a single group.
      ''' </summary>
      Private Sub BuildScatterPlot(ByVal xIndex As Integer, ByVal groupIndex As Integer, ByVal PType As Integer, ByVal optionIndex As Integer, ByVal editIndex As Integer, ByVal labelIndex As Integer)
         Dim J, K, K1 As Integer
         Dim siSplTSum_TwoVar As ScatterPlots.SpInParmsType
         Dim TMPData() As ScatterPlots.PlotArrayType

         siSplTSum_TwoVar.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
         siSplTSum_TwoVar.VariableLabels = CInt(Parameters(labelIndex).ParagraphValues(0))

         siSplTSum_TwoVar.EditInteractive = CInt(Parameters(editIndex).ParagraphValues(0))

         siSplTSum_TwoVar.M = CType(_options.Clone, BootSettings.MRType)
         With Parameters(optionIndex)
            siSplTSum_TwoVar.PlotSubType = .PlotType
            siSplTSum_TwoVar.ShowRadiusPct = .PlotShowSampleSize
            siSplTSum_TwoVar.ShowAlpha = .PlotShowAlpha
            siSplTSum_TwoVar.ShowNoInt = .PlotShowNoIntercept
         End With

         siSplTSum_TwoVar.Overlay = 0
         siSplTSum_TwoVar.Labels.T1 = ""
         siSplTSum_TwoVar.Labels.T2 = ""

         siSplTSum_TwoVar.Labels.XVarDataType = DataTypes.DataKind.Number
         siSplTSum_TwoVar.Labels.YVarDataType = DataTypes.DataKind.Number
         ' Only PType 1 and 2 set groups, row count and axis labels.
         Select Case PType

            Case 1
               Select Case _reportKind
                  ' For report kinds 429 and 430 the model equation is built term by term. A zero
                  ' case adds the bare intercept. Later terms are joined by one separator for a
                  ' coefficient of zero or more and by another, with the absolute value, for a
                  ' negative one. With Beta(0)=2 and Beta(1)=-0.5 the text is the intercept, then
                  ' the negative separator, 0.5 and the term label. A first term that is not the
                  ' intercept starts the text without a separator and keeps its own sign.
                  Case 429, 430
                     siSplTSum_TwoVar.DontChangeModel = 1
                     Title = ""
                     For PlotColumn = _options.Mdl.NoInt To _options.NAX
                        CurrentCase = _options.i(PlotColumn)
                        If CurrentCase = 0 Then
                           Title = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase), _options.Fmt(1))
                        ElseIf Len(Title) = 0 Then
                           Title = ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase), _options.Fmt(1)) & StringTable.GetString(193246) & _options.Mdl.XLab(CurrentCase)
                        Else
                           If _options.Mat.Beta(CurrentCase) >= 0 Then
                              Title = Title & StringTable.GetString(339469) & ValueFormatter.FormatValue(_options.Mat.Beta(CurrentCase), _options.Fmt(1)) & StringTable.GetString(193246) & _options.Mdl.XLab(CurrentCase)
                           Else
                              Title = Title & StringTable.GetString(1743) & ValueFormatter.FormatValue(Math.Abs(_options.Mat.Beta(CurrentCase)), _options.Fmt(1)) & StringTable.GetString(193246) & _options.Mdl.XLab(CurrentCase)
                           End If
                        End If
                     Next PlotColumn

                     siSplTSum_TwoVar.Labels.Model = Title
                     siSplTSum_TwoVar.Labels.M = siSplTSum_TwoVar.Labels.Model
                     siSplTSum_TwoVar.OverrideLinReg = 1
                     siSplTSum_TwoVar.CF.R2 = _options.RSquare
                     siSplTSum_TwoVar.Alpha = 1 - _options.ConfLevel
                     ' A first-order model is flagged with OverrideLinReg 2 instead of 1. With
                     ' categorical X variables, FBeta(0) takes the slope Beta(1) and each level
                     ' gets its own intercept. The reference level gets Beta(0), and the other
                     ' levels in order get Beta(0) plus the next coefficient from Beta(2) on. For
                     ' NumC=3 and RefIndex=2 that is FBeta(1)=B0+B2, FBeta(2)=B0 and
                     ' FBeta(3)=B0+B3.
                     If _options.Mdl.MaxOrder = 1 Then
                        siSplTSum_TwoVar.OverrideLinReg = 2
                        If _options.NumCXVars > 0 Then
                           ReDim siSplTSum_TwoVar.CF.FBeta(_options.Mdl.Cat(1).NumC)
                           siSplTSum_TwoVar.CF.FBeta(0) = _options.Mat.Beta(1)
                           J = 0
                           For K1 = 1 To _options.Mdl.Cat(1).NumC
                              If K1 = _options.Mdl.Cat(1).RefIndex Then
                                 siSplTSum_TwoVar.CF.FBeta(K1) = _options.Mat.Beta(0)
                              Else
                                 J = J + 1
                                 siSplTSum_TwoVar.CF.FBeta(K1) = _options.Mat.Beta(0) + _options.Mat.Beta(J + 1)
                              End If
                           Next K1
                        End If
                     End If
               End Select

               ' The group label sits in VLab after the NumNXVars numeric entries, while the level
               ' names come from Cat(groupIndex).
               siSplTSum_TwoVar.Labels.G = _options.Mdl.VLab(_options.NumNXVars + groupIndex)

               siSplTSum_TwoVar.NumGroups = _options.Mdl.Cat(groupIndex).NumC
               ' Group names are 1-based, and slot 0 is left unused.
               ReDim siSplTSum_TwoVar.GroupName(0 To siSplTSum_TwoVar.NumGroups)

               For K1 = 1 To siSplTSum_TwoVar.NumGroups
                  siSplTSum_TwoVar.GroupName(K1) = _options.Mdl.Cat(groupIndex).C(K1)
               Next K1
               ' NumRows starts as the full observation count and is cut down later to the number
               ' of points kept.
               siSplTSum_TwoVar.NumRows = _options.Nobs
               siSplTSum_TwoVar.Labels.XVar = _options.Mdl.XLab(xIndex)
               siSplTSum_TwoVar.Labels.YVar = _options.Mdl.VLab(_options.YPos)
               siSplTSum_TwoVar.Labels.X = siSplTSum_TwoVar.Labels.XVar
               siSplTSum_TwoVar.Labels.Y = siSplTSum_TwoVar.Labels.YVar
               siSplTSum_TwoVar.Labels.T = siSplTSum_TwoVar.Labels.Y + StringTable.GetString(567973) + siSplTSum_TwoVar.Labels.X + StringTable.GetString(560761) + siSplTSum_TwoVar.Labels.G

               siSplTSum_TwoVar.OutMsg = StringTable.GetString(567933) + siSplTSum_TwoVar.Labels.T
               ' The X data type comes from the first variable of design term xIndex, shifted by
               ' the intercept offset.
               siSplTSum_TwoVar.Labels.XVarDataType = CellWriter.V_Type_Val(_options.Mdl.Vars(_options.Mdl.df(xIndex + _options.Mdl.Intercept).VarId(1)).Var.VarNo)
               siSplTSum_TwoVar.Labels.YVarDataType = CellWriter.V_Type_Val(_options.Mdl.Vars(_options.YPos).Var.VarNo)

            Case 2
               siSplTSum_TwoVar.NumGroups = 1
               ReDim siSplTSum_TwoVar.GroupName(1)
               siSplTSum_TwoVar.GroupName(1) = StringTable.GetString(120110)
               siSplTSum_TwoVar.Labels.G = StringTable.GetString(120110)

               siSplTSum_TwoVar.NumRows = _options.Nobs

               Select Case _reportKind
                  Case 429, 430
                     siSplTSum_TwoVar.Alpha = 1 - _options.ConfLevel
               End Select
               siSplTSum_TwoVar.Labels.XVar = _options.Mdl.XLab(xIndex)
               siSplTSum_TwoVar.Labels.YVar = _options.Mdl.VLab(_options.YPos)
               siSplTSum_TwoVar.Labels.X = siSplTSum_TwoVar.Labels.XVar
               siSplTSum_TwoVar.Labels.Y = siSplTSum_TwoVar.Labels.YVar

               siSplTSum_TwoVar.Labels.T = siSplTSum_TwoVar.Labels.Y + StringTable.GetString(567973) + siSplTSum_TwoVar.Labels.X

               siSplTSum_TwoVar.OutMsg = StringTable.GetString(567933) + siSplTSum_TwoVar.Labels.T
               ' The X type is updated only when the term has exactly one variable and its Fixed
               ' value is not 2. Otherwise it stays Number from the default set above.
               If _options.Mdl.df(xIndex + _options.Mdl.Intercept).NumVars = 1 Then
                  With _options.Mdl.Vars(_options.Mdl.df(xIndex + _options.Mdl.Intercept).VarId(1))
                     If .Fixed <> 2 Then
                        siSplTSum_TwoVar.Labels.XVarDataType = CellWriter.V_Type_Val(_options.Mdl.Vars(_options.Mdl.df(xIndex + _options.Mdl.Intercept).VarId(1)).Var.VarNo)
                     End If
                  End With
               End If
               siSplTSum_TwoVar.Labels.YVarDataType = CellWriter.V_Type_Val(_options.Mdl.Vars(_options.YPos).Var.VarNo)

         End Select

         J = 0

         ' Points are stored from index 1, so an array of NumRows+1 entries always has room,
         ' because J never exceeds NumRows.
         ReDim TMPData(0 To siSplTSum_TwoVar.NumRows)

         _options.DfBetasFlag = 0

         ' -1.7E+308 is the same value the loop below treats as a missing Y.
         SumSquares = -1.7E+308
         For K1 = 1 To siSplTSum_TwoVar.NumRows
            ' ProgressReporter.DoEvents runs once per 1000 rows, at rows 1000, 2000 and so on, and
            ' once more after the loop.
            If K1 Mod 1000 = 0 Then ProgressReporter.DoEvents()
            ' RowUsed maps a position to an observation number, and rows whose value is not
            ' positive are skipped.
            K = _options.A.RowUsed(K1)

            If K > 0 Then
               RegressionEngine2.ComputePrediction(K, CurrentObservation, _options)

               Select Case PType
                  Case 1
                     ' Rows whose predicted Y equals the missing value are dropped, so J counts
                     ' only the points actually stored.
                     If Not CurrentObservation.YValue = -1.7E+308 Then

                        J = J + 1
                        With TMPData(J)
                           .Y = CurrentObservation.YValue
                           .X = CurrentObservation.DesignColumns.Xd(xIndex)
                           ' In grouped mode each point takes its level index for category
                           ' groupIndex from the design row.
                           .Group = CurrentObservation.DesignColumns.CI(groupIndex)
                           .W = 1.0#
                           .F = 1.0#
                           ' The observation number becomes the point's text label.
                           .Text = K.ToString
                        End With
                     End If
                  Case 2

                     If Not CurrentObservation.YValue = -1.7E+308 Then

                        J = J + 1
                        With TMPData(J)
                           .Y = CurrentObservation.YValue
                           .X = CurrentObservation.DesignColumns.Xd(xIndex)
                           .Group = 1
                           .W = 1.0#
                           .F = 1.0#
                           .Text = K.ToString
                        End With
                     End If
               End Select

            End If
         Next K1

         ProgressReporter.DoEvents()
         ' With no usable point nothing is written. Otherwise NumRows shrinks to J so the writer
         ' reads only the filled entries.
         If J > 0 Then
            siSplTSum_TwoVar.NumRows = J

            If PType = 1 Then
               ' The grouped plot passes Iterations and RightLabels, while the single-group plot
               ' passes Degrees and LabelNames.
               Call PlotWriter2.WritePlot(siSplTSum_TwoVar, TMPData, Iterations, RightLabels, Parameters(optionIndex).ParagraphValues(0), _panel)
            Else
               Call PlotWriter2.WritePlot(siSplTSum_TwoVar, TMPData, Degrees, LabelNames, Parameters(optionIndex).ParagraphValues(0), _panel)
            End If

         End If
      End Sub

      ''' <summary>
      ''' Reads its options from fixed Parameters entries: 25 for the error type and 22 for
      ''' interactive editing.
      ''' </summary>
      Private Sub BuildErrorBarPlot()

         Dim K, J1, J As Integer, PtData As ScatterPlots.PlotArrayType
         _currentRow = 0

         BoxPlotInput.SPL.ProcDataInputType = 5
         BoxPlotInput.SPL.YErrorInputType = CInt(Parameters(25).ParagraphValues(0))
         BoxPlotCount = 21
         BoxPlotInput.SPL.EditInteractive = CInt(Parameters(22).ParagraphValues(0))
         BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm1
         BoxPlotInput.SPL.NumRows = 0
         For J1 = 0 To _lastSectionIndex
            For K = 1 To _sections2(J1).NumC
               ' Only column-category entries produce a plot. Each one rebuilds XYData and its
               ' counts, replacing the previous category's data.
               If _sections2(J1).Cat(K).Type = CategoryModels.CellKind.ColCat Then
                  BoxPlotInput.SPL.NumGrp1s = _sections2(J1).Cat(K).NumC
                  BoxPlotInput.SPL.NumGrp2s = 1
                  ' With NumGrp2s fixed at 1, the group count equals the level count, so 4 levels
                  ' give 4 groups.
                  BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
                  ReDim BoxPlotInput.XYData(0 To BoxPlotInput.SPL.NumGroups)
                  BoxPlotInput.SPL.NumRows = 0
                  For J = 1 To _sections2(J1).Cat(K).NumC
                     BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
                     ' Assigning the unfilled PtData resets the entry to default field values
                     ' before this cell's fields are set.
                     BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = PtData

                     With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)

                        .Y = _sections2(J1).Cat(K).C(J).MT.Mean
                        .Group = J
                        .Grp1 = J
                        .Grp2 = 1
                        .F = 1.0#
                        .ErrX.N = 0
                        .ErrY.N = 0

                        ' Error type 0 draws no Y error. Type 1 uses the cell's SE as a symmetric
                        ' delta. Type 2 uses the cell's upper and lower confidence limits
                        ' directly.
                        Select Case BoxPlotInput.SPL.YErrorInputType
                           Case 0
                           Case 1
                              .ErrY.UserDelta = _sections2(J1).Cat(K).C(J).MT.SE
                           Case 2
                              .ErrY.UserUpperBound = _sections2(J1).Cat(K).C(J).MT.UCL
                              .ErrY.UserLowerBound = _sections2(J1).Cat(K).C(J).MT.LCL
                        End Select

                     End With
                  Next J

                  ''Send Error Bar Data

                  If BoxPlotInput.SPL.NumRows > 0 Then

                     ' All three name arrays are 1-based. GroupName and Grp1Name both take the
                     ' cell labels because the two counts are equal here.
                     ReDim BoxPlotInput.SPL.GroupName(0 To BoxPlotInput.SPL.NumGroups)
                     ReDim BoxPlotInput.SPL.Grp1Name(0 To BoxPlotInput.SPL.NumGrp1s)

                     ReDim BoxPlotInput.SPL.Grp2Name(0 To BoxPlotInput.SPL.NumGrp2s)

                     For J = 1 To BoxPlotInput.SPL.NumGroups
                        BoxPlotInput.SPL.GroupName(J) = _sections2(J1).Cat(K).C(J).MT.Label
                     Next J
                     For J = 1 To BoxPlotInput.SPL.NumGrp1s
                        BoxPlotInput.SPL.Grp1Name(J) = _sections2(J1).Cat(K).C(J).MT.Label
                     Next J
                     BoxPlotInput.SPL.Grp2Name(1) = StringTable.GetString(906504)

                     With BoxPlotInput.SPL.Labels
                        .X = _sections2(J1).Cat(K).VLab
                        .Y = _options.Mdl.VLab(_options.YPos)
                        .XVar = .X
                        .YVar = .Y
                        .T = StringTable.GetString(892546) + _options.Mdl.VLab(_options.YPos) + StringTable.GetString(560761) + .X

                        .T1 = _sections2(J1).Cat(K).VLab
                        .G = ""
                        ' The legend text follows the same error type as the data. Type 2 embeds
                        ' the confidence level string twice in the Y-error label.
                        Select Case BoxPlotInput.SPL.YErrorInputType
                           Case 0
                              .T2 = ""
                           Case 1
                              .YErr = StringTable.GetString(463142)
                              .T2 = StringTable.GetString(906511)
                           Case 2
                              .YErr = _options.ConfLevelStr + StringTable.GetString(906544) + _options.ConfLevelStr + StringTable.GetString(811582)
                              .T2 = StringTable.GetString(906557) + _options.ConfLevelStr + StringTable.GetString(906574)

                        End Select
                        ' Row context text is added only when the model has numeric X variables.
                        If _options.NumNXVars > 0 Then .C = FormatRowText(J1, 2)
                     End With
                     BoxPlotInput.SPL.OutMsg = StringTable.GetString(906619)

                  End If
                  ' The dialog is shown once for every column category, whether or not any rows
                  ' were added.
                  Call ShowPlotDialog(0)
               End If
            Next K
         Next J1
      End Sub

   End Class
End Namespace
