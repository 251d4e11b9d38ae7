' Fills the report's title lines, builds the sixteen tab-stop rulers, and builds one scatter plot
' of residuals or a covariate for PlotWriter2 to draw. The three methods share the builder's
' fields. SetTitleLines writes into _document.Ptt and reads _analysisData. InitializeRulers
' replaces _rulers. BuildPlotData reads _analysisData, _model, _regData and _chartItems, and these
' must already be filled for the indices it is given. It also uses the fields _rowIndex and
' _rowIndex2 as its loop counters, so any value they held before a call is overwritten.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19

    ''' <summary>
    ''' Line1b takes the time label followed by one of two suffixes, chosen by whether ModelType is
    ''' 0. The strata and adjustment lines are blanked when unused, so no text from an earlier
    ''' setting stays on the page.
    ''' </summary>
    Private Sub SetTitleLines()
        _document.Ptt.Title = StringTable.GetString(867403)
        _document.Ptt.Line1a = StringTable.GetString(423290)
        If _analysisData.ModelType = 0 Then
            _document.Ptt.Line1b = _analysisData.TimeLabel _
                & StringTable.GetString(960258)
        Else 'hazard
            _document.Ptt.Line1b = _analysisData.TimeLabel _
                & StringTable.GetString(960305)
        End If
        'see if stratify
        If _analysisData.Strata > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(569377)
            _document.Ptt.Line2b = _analysisData.VariableStrata
        Else
            _document.Ptt.Line2a = ""
            _document.Ptt.Line2b = ""
        End If
        If _analysisData.StrataAdj > 0 Then
            _document.Ptt.Line3a = StringTable.GetString(960348)
            _document.Ptt.Line3b = _analysisData.StrataSAdj
        Else
            _document.Ptt.Line3a = ""
            _document.Ptt.Line3b = ""
        End If
        ' PageLayout belongs to the shared ReportSettings, so this reset also holds for whatever
        ' is printed after these titles.
        ReportSettings.PageLayout.PageBreakFlag = 0
    End Sub

    ''' <summary>
    ''' ReDim throws away any earlier rulers and leaves slot 0 unused; slots 1 to 16 are each set
    ''' below. SetRulerSixTabStops takes seven positions and seven 0/1 values after its leading
    ''' number. SetRulerSevenTabStops takes eight of each. Unused trailing positions are passed as
    ''' zero.
    ''' </summary>
    Private Sub InitializeRulers()
        ReDim _rulers(16)
        ReportPrinter.SetRulerSixTabStops(_rulers(1), 2, 0.5, 1.0, 0.0, 0.0, _
           0.0, 0.0, 0.0, 0, 0, _
           0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, _
        7.25, 0, 1, 1, 1, _
       1, 1, 1)
        ReportPrinter.SetRulerSevenTabStops(_rulers(3), 8, 0.5, 2.2, 3.1, 3.8, 4.6, 5.3, _
        5.9, 6.5, 0, 1, _
       1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(4), 7, 0.5, 1.8, 2.5, 3.5, 4.5, 5.5, _
        6.5, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(5), 7, 0.5, 2.2, 3.2, 4.2, 5.0, 5.8, _
        6.6, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(6), 7, 0.5, 2.5, 3.75, 5.0, 5.75, 6.25, _
        6.75, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(7), 7, 0.5, 2.0, 3.0, 4.0, 5.5, 5.75, _
        6.75, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(8), 7, 0.5, 2.25, 3.5, 4.75, 6.0, 6.25, _
        6.75, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(9), 8, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, _
        6.75, 0, 1, 1, _
        1, 1, 1, 1)
        ReportPrinter.SetRulerSevenTabStops(_rulers(10), 8, 0.5, 1.4, 2.0, 2.5, 3.6, 4.5, _
         4.7, 5.8, 0, 1, _
         1, 1, 1, 1, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(11), 4, 0.5, 3.0, 3.4, 5.2, 0.0, 0.0, _
           0.0, 0, 1, 0, 0, _
           0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(12), 4, 0.5, 2.25, 3.5, 4.0, 0.0, _
        0.0, 0.0, 0, 0, _
       0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(13), 7, 0.5, 2.0, 3.2, 4.4, 5.2, 6.4, _
         7.7, 0, 1, 1, _
         1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(14), 7, 0.5, 2.0, 3.1, 4.2, 5.3, 6.5, _
         7.7, 0, 1, 1, _
         1, 1, 1, 1)

        ReportPrinter.SetRulerSixTabStops(_rulers(15), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSevenTabStops(_rulers(16), 8, 0.5, 1.8, 2.8, 2.9, 4.4, 4.5, 6.0, 6.1, 0, 1, 1, 0, 1, 0, 1, 0)
    End Sub

    ''' <summary>
    ''' Res1 picks the plot, from 1 to 7. It sets the axis labels and the Y and X taken from each
    ''' record. For any other Res1, no axis labels are set, and the kept points carry only their
    ''' group, W and F. VarNum indexes both _model.XDNum and each record's per-covariate arrays.
    ''' GrpNum chooses the chart item that supplies the plot options and the caption.
    ''' </summary>
    Private Sub BuildPlotData(ByVal VarNum As Integer, ByVal Res1 As Integer,
                         ByVal GrpNum As Integer, ByVal XVar As Integer,
                         ByVal YVar As Integer)
        Dim PlotType As ScatterPlots.SpInParmsType
        Dim PlotPts() As ScatterPlots.PlotArrayType
        PlotType.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        ' The Y and X labels come from the chart items of YVar and XVar, not from GrpNum.
        PlotType.VariableLabels = _chartItems(YVar).Labels(0)
        PlotType.EditInteractive = _chartItems(XVar).Labels(0)
        PlotType.PlotSubType = _chartItems(GrpNum).PlotST
        PlotType.ShowRadiusPct = _chartItems(GrpNum).ShowRadPct
        PlotType.ShowAlpha = _chartItems(GrpNum).ShowAlpha
        PlotType.ShowNoInt = _chartItems(GrpNum).ShowNoInt

        PlotType.Overlay = 0
        ' Every point goes into the single group 1, and this group and the legend share one name.
        PlotType.NumGroups = 1
        ReDim PlotType.GroupName(1)
        PlotType.GroupName(1) = StringTable.GetString(120110)
        PlotType.Labels.G = StringTable.GetString(120110)
        PlotType.Labels.T1 = ""
        PlotType.Labels.T2 = ""
        PlotType.Labels.XVarDataType = DataTypes.DataKind.Number
        PlotType.Labels.YVarDataType = DataTypes.DataKind.Number

        Select Case (Res1)
            Case 1
                ' X is the covariate's own label. Its data type stays Number unless the term has
                ' exactly one variable whose Fixed is not 2; then the type is read from that
                ' variable.
                PlotType.Labels.XVar = _analysisData.DataSet.df(_model.XDNum(VarNum)).Label
                PlotType.Labels.YVar = _analysisData.TimeLabel
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = StringTable.GetString(660860)
                ' Every case builds the title the same way: the Y label, then a joining string,
                ' then the X label.
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X

                If _analysisData.DataSet.df(_model.XDNum(VarNum)).NumVars = 1 _
                        AndAlso _analysisData.DataSet.Vars(_analysisData.DataSet.df _
                        (_model.XDNum(VarNum)).VarId(1)).Fixed <> 2 Then
                    PlotType.Labels.XVarDataType =
                        CellWriter.GetVariableType(_analysisData.DataSet.Vars(_analysisData.DataSet.df _
                        (_model.XDNum(VarNum)).VarId(1)).Var.VarNo)
                End If
            Case 2
                PlotType.Labels.XVar = _analysisData.TimeLabel
                ' Cases 2 and 3 wrap the covariate's label between two strings for the Y axis, and
                ' both plot against the time label.
                PlotType.Labels.YVar = StringTable.GetString(960084) + _analysisData.DataSet.df _
                    (_model.XDNum(VarNum)).Label + StringTable.GetString(36888)
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = PlotType.Labels.YVar
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
            Case 3
                PlotType.Labels.XVar = _analysisData.TimeLabel
                PlotType.Labels.YVar = StringTable.GetString(960127) + _analysisData.DataSet.df _
                    (_model.XDNum(VarNum)).Label + StringTable.GetString(36888)
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = PlotType.Labels.YVar
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
            Case 4
                ' Cases 4 and 5 plot against the data row number, under a fixed X label.
                PlotType.Labels.XVar = StringTable.GetString(553675)
                PlotType.Labels.YVar = _analysisData.TimeLabel
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = StringTable.GetString(659918)
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
            Case 5
                PlotType.Labels.XVar = StringTable.GetString(553675)
                PlotType.Labels.YVar = _analysisData.TimeLabel
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = StringTable.GetString(654891)
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
            Case 6
                PlotType.Labels.XVar = _analysisData.TimeLabel
                PlotType.Labels.YVar = StringTable.GetString(960184)
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = PlotType.Labels.YVar
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
            Case 7
                PlotType.Labels.XVar = _analysisData.TimeLabel
                PlotType.Labels.YVar = StringTable.GetString(960223)
                PlotType.Labels.X = PlotType.Labels.XVar
                PlotType.Labels.Y = PlotType.Labels.YVar
                PlotType.Labels.T = PlotType.Labels.Y + StringTable.GetString(567973) +
                    PlotType.Labels.X
        End Select


        'first load the points, then the count is the number of points
        _rowIndex = 0
        ' The array is sized for every record, but only records with positive weight are kept.
        ' They are packed from index 1 by _rowIndex. For example, weights 2, 0, 1, 0, 3 give three
        ' points from records 1, 3 and 5, and NumRows becomes 3.
        ReDim PlotPts(_analysisData.RecordCount)
        For _rowIndex2 = 1 To _analysisData.RecordCount
            ' ProgressReporter.DoEvents is called on every 1000th record and once more after the
            ' loop.
            If _rowIndex2 Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
            End If
            If _regData(_rowIndex2).Weight > 0 Then
                _rowIndex += 1
                PlotPts(_rowIndex).Group = 1
                ' W is always 1, and the record's weight goes into F.
                PlotPts(_rowIndex).W = 1
                PlotPts(_rowIndex).F = _regData(_rowIndex2).Weight
                Select Case (Res1)
                    Case 1
                        PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidM0
                        PlotPts(_rowIndex).X = _regData(_rowIndex2).Xd(VarNum)
                        PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                        'Schoenfeld
                    Case 2
                        ' A record with Censor of 0 or less is still counted as a point. Its Y, X
                        ' and Text keep their default values, so it shows as a zero residual.
                        If _regData(_rowIndex2).Censor > 0 Then 'zero residuals
                            PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidS(VarNum)
                            PlotPts(_rowIndex).X = _regData(_rowIndex2).Time
                            PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                        End If
                        'Schoenfeld *lambda
                    Case 3
                        If _regData(_rowIndex2).Censor > 0 Then 'zero residuals
                            PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidSS(VarNum)
                            PlotPts(_rowIndex).X = _regData(_rowIndex2).Time
                            PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                        End If
                    Case 4
                        PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidM
                        ' Here X is the record's data row, so the points are spread along the rows
                        ' in file order.
                        PlotPts(_rowIndex).X = _regData(_rowIndex2).Row
                        PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                    Case 5
                        PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidD
                        PlotPts(_rowIndex).X = _regData(_rowIndex2).Row
                        PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                    Case 6
                        PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidM
                        PlotPts(_rowIndex).X = _regData(_rowIndex2).Time
                        PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                    Case 7
                        PlotPts(_rowIndex).Y = _regData(_rowIndex2).ResidD
                        PlotPts(_rowIndex).X = _regData(_rowIndex2).Time
                        PlotPts(_rowIndex).Text = _regData(_rowIndex2).Row.ToString()
                End Select
            End If
        Next _rowIndex2
        ProgressReporter.DoEvents()
        ' The plot is only written when at least one record had positive weight.
        If _rowIndex > 0 Then
            PlotType.NumRows = _rowIndex
            PlotType.OutMsg = StringTable.GetString(935682)
            PlotWriter2.WritePlot(PlotType, PlotPts, _pictureCount, _columnHeaders,
                _chartItems(GrpNum).Labels(0), _notesPanel)
        End If
    End Sub

End Class
End Namespace
