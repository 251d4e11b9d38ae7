' Builds and draws one forest plot from _sectionItems. Section items are first turned into
' _annotations rows, either in item order or grouped by channel with a trailing "No Selection"
' row. Those rows are then converted into the plot input's XYData, a row-number structure and
' per-row counts, with axis labels and group names set from _groupLabels and a new metafile name
' reserved. When the axis settings ask for it, clones of these inputs go to the forest-plot form
' for interactive editing before StartForestPlot draws, and only the edited input string is read
' back.
Namespace Reporting
    Partial Friend NotInheritable Class PlotReportWriter

        ''' <summary>
        ''' Builds the forest plot: in each mode (1 to 4) it fills _annotations from _sectionItems, copies
        ''' them into the plot input, optionally opens the interactive editor, and then always draws.
        ''' </summary>
        Private Sub BuildForestPlot()
            ConfigureAxes()
            'Setup File
            Dim _DF As ForestPlot.ForestDataStructure
            Dim _PIN As ForestPlot.ForestPlotInStructure
            Dim _InParms As ScatterPlots.SpInParmsType
            Dim Mean() As Double

            ' Each mode (cells 9, 10, 14, 15) fills _annotations and resets SessionConfig.Start.
            Select Case _forestMode
                Case 1 To 4 'Xtabs
                    ' Sequential layout: one annotation per section item 1..Order, in item order;
                    ' items up to Mode get Probe 1 and the rest get Probe 2.
                    If _useFixedLayout = False Then
                        SessionConfig.Start = SessionConfig.Order
                        ReDim _annotations(SessionConfig.Start)
                        ReDim _groupLabels(_scatterMaker.NumGroups)
                        ' Slots 1 and 2 are written directly, so NumGroups below 2 fails here.
                        _groupLabels(1) = "Index"
                        _groupLabels(2) = "Frequency"
                        For _rowNumber = 1 To SessionConfig.Start
                            With _annotations(_rowNumber)
                                If _rowNumber <= SessionConfig.Mode Then
                                    .Probe = 1
                                Else
                                    .Probe = 2
                                End If
                                .Sequence = _sectionItems(_rowNumber).Sequence
                                ' Tolerance counts down, so the first row gets the largest value:
                                ' with Start = 5, row 1 gets 5 and row 5 gets 1.
                                .Tolerance = SessionConfig.Start - _rowNumber + 1
                                ' The limits are spread unevenly: Value goes to High, Lower to
                                ' Mean and Upper to Low. The XYData loop below reads them back
                                ' under the same mapping, so change both places together.
                                .High = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Value
                                .Mean = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Lower
                                .Low = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Upper
                                .Deviation = _sectionItems(_rowNumber).Deviation
                                .Quality = 1
                            End With
                        Next
                        _scatterMaker.NumRows = SessionConfig.Start
                    Else
                        ' Grouped layout: Mode data rows plus one trailing "No Selection" row.
                        SessionConfig.Start = SessionConfig.Mode + 1
                        ReDim _annotations(SessionConfig.Start)
                        ReDim _groupLabels(_scatterMaker.NumGroups)
                        ' Channel slots 1..Channels are overwritten by row Probe text below, so
                        ' NumGroups must exceed Channels for this Frequency label to remain.
                        _groupLabels(_scatterMaker.NumGroups) = "Frequency"
                        _groupNumber = 0
                        'Get Group 1 Stuff
                        For _groupIndex = 1 To SessionConfig.Channels
                            For _rowNumber = 1 To SessionConfig.Mode
                                If _sectionItems(_rowNumber).Code = _groupIndex Then 'Group Identified.
                                    _groupNumber += 1
                                    With _annotations(_groupNumber)
                                        .Probe = _groupIndex
                                        ' Every matching row rewrites its channel's label, so the
                                        ' last matching row's Probe text wins.
                                        _groupLabels(.Probe) = _sectionItems(_rowNumber).Probe
                                        .Sequence = _sectionItems(_rowNumber).Sequence
                                        .Tolerance = SessionConfig.Start - _groupNumber + 1
                                        .High = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Value
                                        .Mean = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Lower
                                        .Low = _sectionItems(_rowNumber).UpperLimits(_columnNumber).Upper
                                        .Deviation = _sectionItems(_rowNumber).Deviation
                                        ' Quality is channel + 1, so it never equals the 1 used by
                                        ' the sequential layout and the No Selection row.
                                        .Quality = _groupIndex + 1
                                    End With
                                End If
                            Next
                        Next
                        'Get the no selection
                        _groupNumber += 1
                        ' The No Selection row reads section item Mode + Channels + 1, past the
                        ' Mode data rows and Channels further items; e.g. Mode = 6 and Channels =
                        ' 2 read item 9. When every row matched a channel, _groupNumber equals
                        ' Start here and Tolerance becomes 1.
                        With _annotations(_groupNumber)
                            .Probe = SessionConfig.Channels + 1
                            .Sequence = "No Selection"
                            .Tolerance = SessionConfig.Start - _groupNumber + 1
                            .High = _sectionItems(SessionConfig.Mode + SessionConfig.Channels + 1).UpperLimits(_columnNumber).Value
                            .Mean = _sectionItems(SessionConfig.Mode + SessionConfig.Channels + 1).UpperLimits(_columnNumber).Lower
                            .Low = _sectionItems(SessionConfig.Mode + SessionConfig.Channels + 1).UpperLimits(_columnNumber).Upper
                            .Deviation = _sectionItems(SessionConfig.Mode + SessionConfig.Channels + 1).Deviation
                            .Quality = 1
                        End With
                        _scatterMaker.NumRows = SessionConfig.Start
                    End If
            End Select

            'SetUp In File for Spline
            Dim Num(SessionConfig.Start) As Integer

            ' Every structure below is sized from Start, leaving index 0 unused and rows at
            ' 1..Start.
            _PIN.SPL.NumRows = SessionConfig.Start
            _InParms.NumRows = SessionConfig.Start
            _DF.NumRows = SessionConfig.Start
            ReDim _DF.RowNo(_DF.NumRows)
            ReDim _DF.RowInd(_DF.NumRows)
            ReDim _DF.RowLabIn(_DF.NumRows)
            ReDim _DF.RowLabOut(_DF.NumRows)
            ReDim _DF.F(_DF.NumRows)
            ReDim Mean(_DF.NumRows)
            ' RowNo is the identity 1..NumRows and the input labels are "Row1", "Row2" and so on;
            ' RowInd, RowLabOut and F keep their default values.
            For i0 = 1 To _DF.NumRows
                _DF.RowNo(i0) = i0
                _DF.RowLabIn(i0) = "Row" & CStr(i0)
                Mean(i0) = CDbl(AxisUtil.FNR(0, 1, False))
            Next
            ReDim _PIN.XYData(_PIN.SPL.NumRows)
            ReDim _PIN.SPL.GroupName(SessionConfig.Channels)
            ' _groupLabels must reach index Channels.
            For i1 = 1 To SessionConfig.Channels
                _PIN.SPL.GroupName(i1) = _groupLabels(i1)
            Next

            ReDim _PIN.SPL.Grp1Name(SessionConfig.Channels + 1)
            ' With NumGrp2s = 1 the channel names are G1..Gn, otherwise L1..Ln; the extra slot
            ' Channels + 1 is blank in both cases.
            If _PIN.SPL.NumGrp2s = 1 Then
                For i30 = 1 To SessionConfig.Channels
                    _PIN.SPL.Grp1Name(i30) = "G" & (i30).ToString
                Next
                _PIN.SPL.Grp1Name(SessionConfig.Channels + 1) = " "
            Else
                For i21 = 1 To SessionConfig.Channels
                    _PIN.SPL.Grp1Name(i21) = "L" & i21.ToString
                Next
                _PIN.SPL.Grp1Name(SessionConfig.Channels + 1) = " "
            End If


            ' Only the Y axis label depends on the subtype; any unlisted subtype is labelled
            ' Proportions.
            Select Case _forestSubType
                Case FENBEFEN.Enums._ForestSubType.Means
                    _InParms.Labels.Y = "Mean"
                Case FENBEFEN.Enums._ForestSubType.HazardRatios
                    _InParms.Labels.Y = "Hazard Ratios"
                Case FENBEFEN.Enums._ForestSubType.PropsOR
                    _InParms.Labels.Y = "Odds Ratios"
                Case FENBEFEN.Enums._ForestSubType.PropsRD
                    _InParms.Labels.Y = "Risk Difference"
                Case Else
                    _InParms.Labels.Y = "Proportions"
            End Select

            _InParms.Labels.G = "Groups"
            _InParms.Labels.X = "G"
            'Modified as changing this broke the grouping and sublabel on the plot.
            _PIN.XYData = New ForestPlot.ForestPlotArrayType(_PIN.SPL.NumRows) {}
            ' Num is reallocated to match XYData. Index i holds row i's Deviation converted with
            ' CInt, which rounds .5 to the nearest even number and fails outside the Integer
            ' range.
            Num = New Integer(_PIN.SPL.NumRows) {}
            ' Rows 1..Start-1 carry their annotation's Probe as Grp1, X = 1 and the text label.
            ' Example: Value 1.2, Lower 0.8 and Upper 1.9 give Y 1.2, YLow 0.8, YHigh 1.9 and Z
            ' 0.7.
            For i4 = 1 To SessionConfig.Start - 1
                With _PIN.XYData(i4)
                    .Grp1 = _annotations(i4).Probe
                    .Grp2 = 1
                    .Group = i4
                    .Y = _annotations(i4).High
                    .X = 1
                    .Z = _annotations(i4).Low - _annotations(i4).High
                    .YLow = _annotations(i4).Mean
                    .YHigh = _annotations(i4).Low
                    .Text = _annotations(i4).Sequence
                    Num(i4) = CInt(_annotations(i4).Deviation)
                End With
            Next
            ' The last row is put in group Channels + 1 whatever its Probe, gets X = Start instead
            ' of 1, and has no Text set.
            With _PIN.XYData(SessionConfig.Start)
                .Grp1 = SessionConfig.Channels + 1
                .Grp2 = 1
                .Group = SessionConfig.Start
                .Y = _annotations(SessionConfig.Start).High
                .X = SessionConfig.Start
                .Z = _annotations(SessionConfig.Start).Low - _annotations(SessionConfig.Start).High
                .YLow = _annotations(SessionConfig.Start).Mean
                .YHigh = _annotations(SessionConfig.Start).Low
                Num(SessionConfig.Start) = CInt(_annotations(SessionConfig.Start).Deviation)
            End With


            'Set up the Grouping structure
            _InParms.NumGrp1s = MathHelper.Max(_scatterMaker.NumGroups, 1)
            _InParms.NumGrp2s = MathHelper.Max(1, 1)
            ' NumGroups equals the Grp1 count, which is at least 1. GroupName and Grp1Name both
            ' copy _groupLabels 1..NumGroups, so those labels must exist.
            _InParms.NumGroups = _InParms.NumGrp1s
            ReDim _InParms.GroupName(_InParms.NumGroups)
            For _rowCursor = 1 To _InParms.NumGroups
                _InParms.GroupName(_rowCursor) = _groupLabels(_rowCursor)
            Next

            ReDim _InParms.Grp1Name(_InParms.NumGroups)
            For _rowCursor = 1 To _InParms.NumGroups
                _InParms.Grp1Name(_rowCursor) = _groupLabels(_rowCursor)
            Next
            ReDim _InParms.Grp2Name(1)
            _InParms.Grp2Name(1) = "  "

            'Setup Metafile
            _metaFileIndex += 1
            ' Preserve keeps the metafile names from earlier plots; each call appends one.
            ReDim Preserve _metaFileNames(_metaFileIndex)
            _metaFileNames(_metaFileIndex) = FileHelper.BuildFileName("ForestPlot", StringTable.GetString(566434))
            _InParms.MetaFileName = _metaFileNames(_metaFileIndex)

            'Edit
            _InParms.EditInteractive = CInt(_axisSettings(_forestSpecIndex).Arguments(0))

            _InParms.Formtype = FENBEFEN.Enums._FormType.ForestPlotFrm
            ' Any nonzero EditInteractive value opens the editor.
            If _InParms.EditInteractive Then
                AppContext.ActiveDocument.GetForestPlotFrm.FORPLT.PlotSubType = _forestSubType

                With AppContext.ActiveDocument.GetForestPlotFrm.ForestInput
                    ' The form receives clones of XYData, ForestData and RowNumbers, and none of
                    ' them is read back. Only InString returns, and only when the dialog wasn't
                    ' cancelled.
                    .SPL = _InParms.Clone
                    .SPL.GraphicsInitType = 2
                    .InString = CStr(_axisSettings(_forestPlotIndex).Arguments(0))
                    .XYData = CType(_PIN.XYData.Clone, ForestPlot.ForestPlotArrayType())
                    AppContext.ActiveDocument.GetForestPlotFrm.ForestData = CType(_DF.Clone, ForestPlot.ForestDataStructure)
                    AppContext.ActiveDocument.GetForestPlotFrm.RowNumbers = CType(Num.Clone, Integer())
                    Dim _MR As DialogResult = AppContext.ActiveDocument.GetForestPlotFrm.ShowDialog()
                    If AppContext.ActiveDocument.GetForestPlotFrm.Cancelled = False Then
                        _axisSettings(_forestPlotIndex).Arguments(0) = .InString
                    End If
                    ' InString is read before Dispose, so keep that order.
                    AppContext.ActiveDocument.GetForestPlotFrm.Dispose()
                End With
            End If

            ' Drawing happens whether or not the editor ran, using argument 0 as the editor may
            ' have updated it.
            StartForestPlot(_forestSubType, _InParms, _PIN.XYData, _axisSettings(_forestPlotIndex).Arguments(0), _DF, Num)
        End Sub
    End Class
End Namespace
