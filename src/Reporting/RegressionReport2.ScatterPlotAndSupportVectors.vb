' Builds scatter plots of regression residuals or response values and writes a listing of
' support-vector entries for the report. BuildScatterPlot fills a plot-parameter record from
' option items and model labels. It then runs RowPredictor.ComputePrediction on each used row,
' gathers points into an array and passes them to PlotWriter2.WritePlot. WriteSupportVectors
' prints each active entry of _analysis.S.SV, using RowPredictor.LayoutReportPage for page setup
' and ReportPrinter for the cells. Both routines work through shared class fields such as
' _currentRow, _previousXValue, _lineCount, _innerIndex and _rowValues.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport2

#Region "Form Declarations"

#End Region

#Region "Form Routines"
        ''' <summary>
        ''' XV selects the kind of plot, and only 1, 2, 4, 5 and 8 are handled. G1 is the design
        ''' column used by kinds 5 and 8, and G, Shape and VarLabelItem index _optionItems.
        ''' </summary>
        Private Sub BuildScatterPlot(ByVal G1 As Integer, ByVal XV As Integer, ByVal G As Integer, ByVal Shape As Integer, ByVal VarLabelItem As Integer)
            Dim SpFrmData As ScatterPlots.SpInParmsType

            SpFrmData.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            SpFrmData.VariableLabels = CType(_optionItems(VarLabelItem).Values(0), Integer)

            SpFrmData.EditInteractive = CType(_optionItems(Shape).Values(0), Integer)
            SpFrmData.PlotSubType = _optionItems(G).PlotSubType
            SpFrmData.ShowRadiusPct = _optionItems(G).ShowRadiusPct 'True/False
            SpFrmData.ShowAlpha = _optionItems(G).ShowAlpha 'True/False
            SpFrmData.ShowNoInt = _optionItems(G).ShowNoInt 'True/False
            SpFrmData.Overlay = 0
            SpFrmData.NumGroups = 1
            ' Groups are indexed from 1, so slot 0 stays unused and the single group sits at index
            ' 1.
            ReDim SpFrmData.GroupName(1)
            SpFrmData.GroupName(1) = StringTable.GetString(120110)

            'Labels
            SpFrmData.Labels.G = StringTable.GetString(120110)
            SpFrmData.Labels.T1 = ""
            SpFrmData.Labels.T2 = ""
            SpFrmData.Labels.XVarDataType = DataTypes.DataKind.Number
            SpFrmData.Labels.YVarDataType = DataTypes.DataKind.Number

            ' Each handled kind sets NumRows to the observation count, which sizes the point array
            ' below, and then chooses the axis labels and title.
            Select Case XV
                Case 1
                    SpFrmData.NumRows = _analysis.Nobs
                    SpFrmData.Labels.XVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.YVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.X = StringTable.GetString(952578)
                    SpFrmData.Labels.Y = StringTable.GetString(567891) & SpFrmData.Labels.YVar
                    SpFrmData.Labels.T = StringTable.GetString(1165944) & SpFrmData.Labels.Y & StringTable.GetString(567973) & SpFrmData.Labels.X
                    SpFrmData.OutMsg = StringTable.GetString(1167258)

                Case 2
                    SpFrmData.NumRows = _analysis.Nobs
                    SpFrmData.Labels.XVar = StringTable.GetString(10248)
                    SpFrmData.Labels.YVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.X = StringTable.GetString(10248)
                    SpFrmData.Labels.Y = StringTable.GetString(567891) & SpFrmData.Labels.YVar
                    SpFrmData.Labels.T = SpFrmData.Labels.Y & StringTable.GetString(567973) & SpFrmData.Labels.X
                    SpFrmData.OutMsg = StringTable.GetString(1167319)

                Case 4
                    SpFrmData.NumRows = _analysis.Nobs
                    SpFrmData.Labels.YVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.XVar = StringTable.GetString(906389) & SpFrmData.Labels.YVar & StringTable.GetString(36888)
                    SpFrmData.Labels.X = SpFrmData.Labels.XVar
                    SpFrmData.Labels.Y = StringTable.GetString(567891) & SpFrmData.Labels.YVar
                    SpFrmData.Labels.T = SpFrmData.Labels.Y & StringTable.GetString(567973) & SpFrmData.Labels.X
                    SpFrmData.OutMsg = StringTable.GetString(1167374)

                Case 5
                    SpFrmData.NumRows = _analysis.Nobs
                    SpFrmData.Labels.XVar = _analysis.Mdl.XLab(G1)
                    SpFrmData.Labels.YVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.X = SpFrmData.Labels.XVar
                    SpFrmData.Labels.Y = StringTable.GetString(567891) & SpFrmData.Labels.YVar
                    SpFrmData.Labels.T = SpFrmData.Labels.Y & StringTable.GetString(567973) & SpFrmData.Labels.X
                    SpFrmData.OutMsg = StringTable.GetString(1167431)
                    ' The df entry is offset by Intercept. When that design term is built from
                    ' exactly one variable whose Fixed value is not 2, the X axis takes that
                    ' variable's data type; otherwise it stays Number.
                    If _analysis.Mdl.df(G1 + _analysis.Mdl.Intercept).NumVars = 1 Then
                        If _analysis.Mdl.Vars(_analysis.Mdl.df(G1 + _analysis.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            SpFrmData.Labels.XVarDataType = CellWriter.FindDataType(_analysis.Mdl.Vars(_analysis.Mdl.df(G1 + _
                                _analysis.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If

                Case 8
                    SpFrmData.NumRows = _analysis.Nobs
                    SpFrmData.Labels.XVar = _analysis.Mdl.XLab(G1)
                    SpFrmData.Labels.YVar = _analysis.Mdl.VLab(_analysis.YPos)
                    SpFrmData.Labels.X = SpFrmData.Labels.XVar
                    SpFrmData.Labels.Y = SpFrmData.Labels.YVar
                    SpFrmData.Labels.T = SpFrmData.Labels.Y & StringTable.GetString(567973) & SpFrmData.Labels.X
                    SpFrmData.OutMsg = StringTable.GetString(1167484)

                    If _analysis.Mdl.df(G1 + _
                      _analysis.Mdl.Intercept).NumVars = 1 Then
                        If _analysis.Mdl.Vars(_analysis.Mdl.df(G1 + _
                          _analysis.Mdl.Intercept).VarId(1)).Fixed <> 2 Then
                            SpFrmData.Labels.XVarDataType = CellWriter.FindDataType(_analysis.Mdl.Vars(_analysis.Mdl.df(G1 + _
                                _analysis.Mdl.Intercept).VarId(1)).Var.VarNo)
                        End If
                    End If
                    ' Kind 8 plots the raw response instead of a residual, so the Y axis takes the
                    ' response variable's data type as well.
                    SpFrmData.Labels.YVarDataType = CellWriter.FindDataType(_analysis.Mdl.Vars(_analysis.YPos).Var.VarNo)

            End Select


            Dim NumArray As Integer = 0
            ' Elements run from 0 to NumRows, but NumArray is incremented before each write, so
            ' filling starts at 1. Each row adds at most one point, so the array cannot overflow.
            Dim XArray(SpFrmData.NumRows) As ScatterPlots.PlotArrayType

            Dim Z As Integer
            Dim R As Integer

            _analysis.DfBetasFlag = 0 'Set dfbetas flag
            'Now, Prepare the X and Y Variable values in XArray
            _previousXValue = -1.7E+308
            For R = 1 To SpFrmData.NumRows
                ' Yields to the progress reporter once every 1000 rows.
                If R Mod 1000 = 0 Then Call ProgressReporter.DoEvents() 'Allow Escape
                ' RowUsed maps loop position R to a data row, and rows with Z of zero or less are
                ' skipped without touching _previousXValue.
                Z = _analysis.A.RowUsed(R)
                If (Z > 0) Then 'valid row
                    ' Fills _currentRow with the prediction, residual, response and design columns
                    ' for row Z, which every case below reads.
                    Call RowPredictor.ComputePrediction(Z, _currentRow, _analysis)

                    Select Case XV
                        Case 1
                            ' Pairs each residual with the residual of the previous valid row. For
                            ' example, residuals 0.5, -0.2 and 0.3 give the points (0.5, -0.2) and
                            ' (-0.2, 0.3), and the first row gives none.
                            If (Not _previousXValue = -1.7E+308 And Not _currentRow.Pred.Residual = -1.7E+308) Then
                                NumArray += 1
                                With XArray(NumArray)
                                    .Y = _currentRow.Pred.Residual
                                    .X = _previousXValue
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = Z.ToString
                                End With
                            End If
                            ' This is stored even when the residual is missing, so the row after a
                            ' missing residual also adds no point.
                            _previousXValue = _currentRow.Pred.Residual

                        Case 2
                            NumArray += 1
                            With XArray(NumArray)
                                .Y = _currentRow.Pred.Residual
                                ' X is the loop position R, while the label Text holds the data
                                ' row Z.
                                .X = R 'Row Number
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = Z.ToString
                            End With

                        Case 4
                            NumArray += 1
                            With XArray(NumArray)
                                .Y = _currentRow.Pred.Residual
                                ' Residual against predicted value.
                                .X = _currentRow.Pred.Predicted
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = Z.ToString
                            End With

                        Case 5
                            NumArray += 1
                            With XArray(NumArray)
                                .Y = _currentRow.Pred.Residual
                                ' Residual against design column G1 of the current row.
                                .X = _currentRow.DesignColumns.Xd(G1)
                                .Group = 1
                                .W = 1
                                .F = 1
                                .Text = Z.ToString
                            End With

                        Case 8
                            ' Rows whose response is missing add no point.
                            If _currentRow.YValue <> -1.7E+308 Then
                                NumArray += 1
                                With XArray(NumArray)
                                    .Y = _currentRow.YValue
                                    .X = _currentRow.DesignColumns.Xd(G1)
                                    .Group = 1
                                    .W = 1
                                    .F = 1
                                    .Text = Z.ToString
                                End With
                            End If

                    End Select
                End If
            Next

            Call ProgressReporter.DoEvents() 'Allow Escape

            If NumArray > 0 Then
                ' Shrinks NumRows to the number of points actually filled, so the writer reads
                ' only those; when there are no points, no plot is written.
                SpFrmData.NumRows = NumArray
                Call PlotWriter2.WritePlot(SpFrmData, XArray, _sectionCount, _headerTexts, _optionItems(G).Values(0), _
                _panelForm)
            End If 'NumArray>0
        End Sub
        ''' <summary>
        ''' Writes one line per active support-vector entry, giving its name and its first column
        ''' and, for a span, its last column, followed by a closing line and a blank line.
        ''' </summary>
        Private Sub WriteSupportVectors()
            ' With a NumSVC of zero, no section entry or output is produced.
            If _analysis.S.NumSVC = 0 Then Exit Sub

            ' The output width grows with NumSVC, starting from 5.
            ReportSettings.PageLayout.OutputWidth = 5 + _analysis.S.NumSVC
            Call ReportPrinter.AddSectionEntry(171, 171, _sectionNumber, _sectionList)

            _lineCount = 0
            _innerIndex = 0
            _printTarget.FirstSectionTitle = 1
            ' The loop walks all NumSV entries but prints only those with Active equal to 1. The
            ' class field _currentIndex serves as the loop variable.
            For _currentIndex = 1 To _analysis.S.NumSV 'All Columns
                With _analysis.S.SV(_currentIndex)
                    If .Active = 1 Then
                        ' A _lineCount of zero starts a page layout, both before the first printed
                        ' entry and after any reset at the page-limit check.
                        If _lineCount = 0 Then
                            Call RowPredictor.LayoutReportPage(16, 0, _printTarget, _rulers, _messageTexts, _analysis)
                        End If

                        ' The ReDim clears the previous entry's values, so the third cell stays
                        ' empty when LCol does not exceed FCol.
                        ReDim _rowValues(3)
                        _rowValues(1) = .Name
                        _rowValues(2) = ReportSettings.Columns(.FCol)
                        If .LCol > .FCol Then
                            _rowValues(3) = ReportSettings.Columns(.LCol)
                        End If

                        Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _printTarget)
                        _lineCount = _lineCount + 1
                        _innerIndex = _innerIndex + 1

                        ' Once the page limit is reached and more active entries remain, resetting
                        ' _lineCount makes the next entry lay out a fresh page.
                        If (ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _innerIndex < _analysis.S.NumSVC) Then
                            _lineCount = 0
                        End If
                    End If
                End With
            Next

            ' Writes the closing text line after all entries, then a blank line to end the
            ' section.
            Call ReportPrinter.WriteCells(StringTable.GetString(895660), 0, _printTarget)

            Call ReportPrinter.WriteBlankLine(_printTarget)
        End Sub
        Private Sub OnCompleted()

        End Sub
#End Region

    End Class
End Namespace
