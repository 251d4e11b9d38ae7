' Builds the input for a forest plot from the analysis groups held by PlotBuilder and passes it to
' StartForestPlot. LaunchForestPlot first fills the shared _forestRows array with one row per
' analysis entry plus a final summary row. It then copies those rows into the plot's XY data,
' per-row sizes and labels. It also appends a new metafile name to _metaFileNames. When the panel
' spec asks for interactive editing outside batch mode, a dialog receives copies of the prepared
' data and may replace the stored spec string before plotting.
Namespace Reporting

Partial Friend NotInheritable Class PlotBuilder

#Region " Dynamic Variables "

    ' ---Control variables -------------------------------------------------------------------------------------------

    ' ---Input Variables ---------------------------------------------------------------------------------------------

    ' ---Output Variables --------------------------------------------------------------------------------------------

#End Region

    Private Sub LaunchForestPlot()

        ConfigurePlotAxes()

        Dim forestData As ForestPlot.ForestDataStructure
        Dim plotIn As ForestPlot.ForestPlotInStructure
        Dim rowSizes() As Integer
        Dim plotParms As ScatterPlots.SpInParmsType
        Dim randomValues() As Double
        Dim rowNo, grp, grpNo1, grpNo2, pt As Integer

        ' Only mode 1 rebuilds _forestRows and _analysisInput.Start; any other mode leaves both as
        ' set earlier, and the code below reads them either way.
        Select Case _plotMode
            Case 1
                If Not _useAlternateLayout Then
                    ' In the plain layout the row count is Order, rows up to Mode fall in group 1
                    ' and the rest in group 2.
                    _analysisInput.Start = _analysisInput.Order
                    ReDim _forestRows(_analysisInput.Start)
                    ReDim _groupLabels(_scatterMaker.NumGroups)
                    _groupLabels(1) = StringTable.GetString(802525)
                    _groupLabels(2) = StringTable.GetString(622460)
                    For _currentRow = 1 To _analysisInput.Start
                        With _forestRows(_currentRow)
                            If _currentRow <= _analysisInput.Mode Then
                                .Probe = 1
                            Else
                                .Probe = 2
                            End If
                            .Sequence = _plotGroups(_currentRow).Sequence
                            ' Tolerance counts down from the row count, so with Start = 5 the
                            ' first row gets 5 and the last gets 1, giving each row's reversed
                            ' position.
                            .Tolerance = _analysisInput.Start - _currentRow + 1
                            ' High, Mean and Low take the Value, Lower and Upper parts of the
                            ' limit in the column chosen by _columnCursor; the XY data below read
                            ' these fields in the same roles.
                            .High = _plotGroups(_currentRow).UpperLimits(_columnCursor).Value
                            .Mean = _plotGroups(_currentRow).UpperLimits(_columnCursor).Lower
                            .Low = _plotGroups(_currentRow).UpperLimits(_columnCursor).Upper
                            .Deviation = _plotGroups(_currentRow).Deviation
                            .Quality = 1
                        End With
                    Next
                    _scatterMaker.NumRows = _analysisInput.Start
                Else
                    ' The alternate layout holds the Mode entries plus one summary row, with the
                    ' entries regrouped by their Code.
                    _analysisInput.Start = _analysisInput.Mode + 1
                    ReDim _forestRows(_analysisInput.Start)
                    ReDim _groupLabels(_scatterMaker.NumGroups)
                    ' The last label slot gets a fixed string, while slots 1 to Channels are
                    ' overwritten below from the Probe of the entries in each group, the last
                    ' matching entry winning.
                    _groupLabels(_scatterMaker.NumGroups) = StringTable.GetString(622460)
                    _groupItemCount = 0
                    ' Rows are emitted group by group, keeping entry order inside a group: with
                    ' Mode = 4, Channels = 2 and codes 2,1,2,1 the order is entry 2, entry 4,
                    ' entry 1, entry 3, then the summary at position 5. Entries whose Code is
                    ' outside 1 to Channels are skipped.
                    For _groupIndex = 1 To _analysisInput.Channels
                        For _currentRow = 1 To _analysisInput.Mode
                            If _plotGroups(_currentRow).Code = _groupIndex Then
                                _groupItemCount += 1
                                With _forestRows(_groupItemCount)
                                    .Probe = _groupIndex
                                    _groupLabels(.Probe) = _plotGroups(_currentRow).Probe
                                    .Sequence = _plotGroups(_currentRow).Sequence
                                    .Tolerance = _analysisInput.Start - _groupItemCount + 1
                                    .High = _plotGroups(_currentRow).UpperLimits(_columnCursor).Value
                                    .Mean = _plotGroups(_currentRow).UpperLimits(_columnCursor).Lower
                                    .Low = _plotGroups(_currentRow).UpperLimits(_columnCursor).Upper
                                    .Deviation = _plotGroups(_currentRow).Deviation
                                    ' Quality is one more than the group number, while the summary
                                    ' row below uses 1.
                                    .Quality = _groupIndex + 1
                                End With
                            End If
                        Next
                    Next
                    ' The summary row lands at index Start only when every entry matched a group;
                    ' its data come from the _plotGroups slot just after the Mode entries and the
                    ' Channels group slots.
                    _groupItemCount += 1
                    With _forestRows(_groupItemCount)
                        .Probe = _analysisInput.Channels + 1
                        .Sequence = StringTable.GetString(553682)
                        .Tolerance = _analysisInput.Start - _groupItemCount + 1
                        .High = _plotGroups(_analysisInput.Mode + _analysisInput.Channels + 1).UpperLimits(_columnCursor).Value
                        .Mean = _plotGroups(_analysisInput.Mode + _analysisInput.Channels + 1).UpperLimits(_columnCursor).Lower
                        .Low = _plotGroups(_analysisInput.Mode + _analysisInput.Channels + 1).UpperLimits(_columnCursor).Upper
                        .Deviation = _plotGroups(_analysisInput.Mode + _analysisInput.Channels + 1).Deviation
                        .Quality = 1
                    End With
                    _scatterMaker.NumRows = _analysisInput.Start
                End If
        End Select

        ' Every array below is sized by Start and filled from index 1, leaving slot 0 unused.
        ReDim rowSizes(_analysisInput.Start)
        plotIn.SPL.NumRows = _analysisInput.Start
        plotParms.NumRows = _analysisInput.Start
        forestData.NumRows = _analysisInput.Start
        ReDim forestData.RowNo(forestData.NumRows)
        ReDim forestData.RowInd(forestData.NumRows)
        ReDim forestData.RowLabIn(forestData.NumRows)
        ReDim forestData.RowLabOut(forestData.NumRows)
        ReDim forestData.F(forestData.NumRows)
        ReDim randomValues(forestData.NumRows)
        For rowNo = 1 To forestData.NumRows
            forestData.RowNo(rowNo) = rowNo
            ' Input row labels are a fixed prefix followed by the row number, so row 3 gets the
            ' prefix plus "3".
            forestData.RowLabIn(rowNo) = StringTable.GetString(148305) & CStr(rowNo)
            randomValues(rowNo) = CDbl(AxisUtil.RandomUniform(0, 1, False))
        Next

        ReDim plotIn.XYData(plotIn.SPL.NumRows)
        ReDim plotIn.SPL.GroupName(_analysisInput.Channels)
        For grp = 1 To _analysisInput.Channels
            plotIn.SPL.GroupName(grp) = _groupLabels(grp)
        Next
        ReDim plotIn.SPL.Grp1Name(_analysisInput.Channels + 1)
        ' Both branches name groups 1 to Channels with a prefix and the group number and give the
        ' extra slot Channels + 1 the summary label; only the prefix depends on NumGrp2s.
        If plotIn.SPL.NumGrp2s = 1 Then
            For grpNo1 = 1 To _analysisInput.Channels
                plotIn.SPL.Grp1Name(grpNo1) = StringTable.GetString(1127261) & grpNo1.ToString()
            Next
            plotIn.SPL.Grp1Name(_analysisInput.Channels + 1) = StringTable.GetString(180489)
        Else
            For grpNo2 = 1 To _analysisInput.Channels
                plotIn.SPL.Grp1Name(grpNo2) = StringTable.GetString(60665) & grpNo2.ToString()
            Next
            plotIn.SPL.Grp1Name(_analysisInput.Channels + 1) = StringTable.GetString(180489)
        End If

        ' The Y axis label follows the forest subtype, with a fallback for any other subtype, and
        ' is reused inside the title.
        Select Case _forestSubType
            Case FENBEFEN.Enums._ForestSubType.Means
                plotParms.Labels.Y = StringTable.GetString(8916)
            Case FENBEFEN.Enums._ForestSubType.HazardRatios
                plotParms.Labels.Y = StringTable.GetString(1127272)
            Case FENBEFEN.Enums._ForestSubType.PropsOR
                plotParms.Labels.Y = StringTable.GetString(237591)
            Case FENBEFEN.Enums._ForestSubType.PropsRD
                plotParms.Labels.Y = StringTable.GetString(1124498)
            Case Else
                plotParms.Labels.Y = StringTable.GetString(1124477)
        End Select
        plotParms.Labels.G = StringTable.GetString(111410)
        plotParms.Labels.X = StringTable.GetString(1127261)
        plotParms.Labels.T = StringTable.GetString(1128869) & plotParms.Labels.Y

        ReDim plotIn.XYData(plotIn.SPL.NumRows)
        ReDim rowSizes(plotIn.SPL.NumRows)
        ' Each row except the last is placed at X = 1 under its own group, with Y from High, the
        ' interval from Mean to Low, and Z as Low minus High; for High 1.2 and Low 1.8, Z is 0.6.
        For pt = 1 To _analysisInput.Start - 1
            With plotIn.XYData(pt)
                .Grp1 = _forestRows(pt).Probe
                .Grp2 = 1
                .Group = pt
                .Y = _forestRows(pt).High
                .X = 1
                .Z = _forestRows(pt).Low - _forestRows(pt).High
                .YLow = _forestRows(pt).Mean
                .YHigh = _forestRows(pt).Low
                .Text = _forestRows(pt).Sequence
            End With
            ' CInt rounds the deviation to the nearest integer with halves going to the even
            ' neighbour, so 2.5 gives 2 and 3.5 gives 4.
            rowSizes(pt) = CInt(_forestRows(pt).Deviation)
        Next
        ' The summary row goes into group Channels + 1 and sits at X = Start instead of 1; it gets
        ' no Text.
        With plotIn.XYData(_analysisInput.Start)
            .Grp1 = _analysisInput.Channels + 1
            .Grp2 = 1
            .Group = _analysisInput.Start
            .Y = _forestRows(_analysisInput.Start).High
            .X = _analysisInput.Start
            .Z = _forestRows(_analysisInput.Start).Low - _forestRows(_analysisInput.Start).High
            .YLow = _forestRows(_analysisInput.Start).Mean
            .YHigh = _forestRows(_analysisInput.Start).Low
        End With
        rowSizes(_analysisInput.Start) = CInt(_forestRows(_analysisInput.Start).Deviation)

        ' At least one primary group is declared even when _scatterMaker reports none, and exactly
        ' one secondary group.
        plotParms.NumGrp1s = MathHelper.Max(_scatterMaker.NumGroups, 1)
        plotParms.NumGrp2s = MathHelper.Max(1, 1)
        plotParms.NumGroups = plotParms.NumGrp1s
        ' GroupName and Grp1Name both copy _groupLabels, so _groupLabels must reach index
        ' NumGroups.
        ReDim plotParms.GroupName(plotParms.NumGroups)
        For _svCursor = 1 To plotParms.NumGroups
            plotParms.GroupName(_svCursor) = _groupLabels(_svCursor)
        Next
        ReDim plotParms.Grp1Name(plotParms.NumGroups)
        For _svCursor = 1 To plotParms.NumGroups
            plotParms.Grp1Name(_svCursor) = _groupLabels(_svCursor)
        Next
        ReDim plotParms.Grp2Name(1)
        plotParms.Grp2Name(1) = StringTable.GetString(1127297)

        ' Each launch appends one metafile name, and ReDim Preserve keeps the names from earlier
        ' plots.
        _metaFileCount += 1
        ReDim Preserve _metaFileNames(_metaFileCount)
        _metaFileNames(_metaFileCount) = FileHelper.BuildFileName(StringTable.GetString(1127304), StringTable.GetString(566434))
        plotParms.MetaFileName = _metaFileNames(_metaFileCount)
        ' A nonzero first value in the panel spec requests the interactive editor.
        plotParms.EditInteractive = CInt(_plotSpecs(_forestPanelIndex).Values(0))
        plotParms.Formtype = FENBEFEN.Enums._FormType.ForestPlotFrm

        ' Batch mode skips the dialog even when editing is requested.
        If Not (plotParms.EditInteractive = 0) And Not ReportSettings.IsBatchMode Then
            AppContext.ActiveDocument.GetForestPlotForm().PlotOptions.PlotSubType = _forestSubType
            With AppContext.ActiveDocument.GetForestPlotForm()
                ' The form receives clones rather than the local values, and after the dialog only
                ' InString is read back.
                .PlotInput.SPL = CType(plotParms.Clone(), ScatterPlots.SpInParmsType)
                .PlotInput.SPL.GraphicsInitType = 2
                .PlotInput.InString = CStr(_plotSpecs(_forestSpecIndex).Values(0))
                .PlotInput.XYData = CType(plotIn.XYData.Clone(), ForestPlot.ForestPlotArrayType())
                AppContext.ActiveDocument.GetForestPlotForm().ForestData = CType(forestData.Clone(), ForestPlot.ForestDataStructure)
                AppContext.ActiveDocument.GetForestPlotForm().RowCounts = CType(rowSizes.Clone(), Integer())
                Dim dlgResult As System.Windows.Forms.DialogResult = AppContext.ActiveDocument.GetForestPlotForm().ShowDialog()
                ' Only when the dialog was not cancelled does the edited spec string replace the
                ' stored one.
                If Not AppContext.ActiveDocument.GetForestPlotForm().Cancelled Then
                    _plotSpecs(_forestSpecIndex).Values(0) = .PlotInput.InString
                End If
                AppContext.ActiveDocument.GetForestPlotForm().Dispose()
            End With
        End If

        ' Plotting runs whether or not the dialog appeared, using the local data and the stored
        ' spec string, which the dialog may have just updated.
        Me.StartForestPlot(_forestSubType, plotParms, plotIn.XYData, _plotSpecs(_forestSpecIndex).Values(0), forestData, rowSizes)

    End Sub

End Class

End Namespace
