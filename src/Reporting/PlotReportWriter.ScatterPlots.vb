' Two builders turn the section items into a 1-based array of plot rows and fill a scatter-plot
' parameter block from the session settings and axis settings, then pass both to
' PlotWriter2.WritePlot together with the metafile index, the metafile names, a spec value and the
' panel form. BuildScatterPlot plots each item's calibration values as they are.
' BuildScatterPlotFromSE plots 1/SE against value/SE for the lower limit in the current column.
' Each builder also overwrites SessionConfig.Start with SessionConfig.Mode. ConfigureAxes sets
' fields on _scatterInputA and _scatterMaker and fills the title, last-label and caption fields.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportWriter

    Private Sub BuildScatterPlot()
        Dim inputParms As ScatterPlots.SpInParmsType
        Dim plotArray() As ScatterPlots.PlotArrayType

        Dim i As Integer
        Dim j As Integer
        Dim NumRowsOk As Integer

        ' The display flags are copied from the spec at _scatterSpecIndex, but ShowRadiusPct is
        ' later replaced with 1.
        With _axisSettings(_scatterSpecIndex)
            inputParms.PlotSubType = .ForestSubType
            inputParms.ShowRadiusPct = .ShowRadiusPct
            inputParms.ShowAlpha = .ShowAlpha
            inputParms.ShowNoInt = .ShowNoInt
        End With
        With inputParms
            .DataLabelVar = 0
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            ' This flag comes from a different axis setting, the one at _plotIndex, and CInt
            ' converts its first value to Integer.
            .EditInteractive = CInt(_axisSettings(_plotIndex).Values(0))
            .Overlay = 0
            .NumGroups = SessionConfig.Channels
            .NumRows = SessionConfig.Mode
            ' This changes shared session state: Start takes the same row count that sizes this
            ' plot.
            SessionConfig.Start = SessionConfig.Mode
            .RadiusVar = 1 'column with radius to pass to calling routine
            .ShowRadiusPct = 1
            ' GroupName runs from 0 to NumGroups and is filled only from index 1, so slot 0 stays
            ' empty; with zero channels the loop does not run.
            ReDim .GroupName(.NumGroups)
            For i = 1 To .NumGroups
                .GroupName(i) = SessionConfig.Names(i)
            Next i
            .Labels.X = StringTable.GetString(1127123)
            .Labels.Y = StringTable.GetString(1127160)
            ' A group label is set only when there is more than one channel, and it names the
            ' factor at index Retries.
            If SessionConfig.Channels > 1 Then
                .Labels.G = SessionConfig.Factors(SessionConfig.Retries).VarName
            Else
                .Labels.G = ""
            End If
            ' The title is the Y label, a joining string and then the X label, and it is reused as
            ' OutMsg.
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.T1 = ""
            .Labels.T2 = ""
            .Labels.S = "" 'excel comand
            .Labels.M = "" 'macros block
            .Labels.YVar = .Labels.Y
            .Labels.XVar = .Labels.X
            .OutMsg = .Labels.T
            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
        End With

        ' The array has room for every item, but accepted rows are packed from index 1, so
        ' NumRowsOk ends as the number of accepted items and any later slots keep their default
        ' values.
        ReDim plotArray(inputParms.NumRows)
        With SessionConfig
            NumRowsOk = 0
            For j = 1 To .Mode
                ' An item is skipped when either calibration value is negative, and zero is kept:
                ' X=0, Y=2.5 is plotted, while X=-1 is dropped. Because And is used rather than
                ' AndAlso, both sides are always evaluated.
                If _sectionItems(j).Calibration.YValue >= 0 And _sectionItems(j).Calibration.XValue >= 0 Then
                    NumRowsOk = NumRowsOk + 1
                    With plotArray(NumRowsOk)
                        .F = 1
                        .Group = _sectionItems(j).Code
                        .Text = _sectionItems(j).Status.ToString
                        .W = 1
                        .X = _sectionItems(j).Calibration.XValue
                        .Y = _sectionItems(j).Calibration.YValue
                        .Z = _sectionItems(j).Deviation 'use actual value, don't let vary from form to form
                    End With
                End If
            Next j
            ' When no item passes the filter, nothing is written; otherwise NumRows is cut down to
            ' the packed count.
            If NumRowsOk > 0 Then
                inputParms.NumRows = NumRowsOk
                PlotWriter2.WritePlot(inputParms, plotArray, _metaFileIndex, _metaFileNames, _axisSettings(_scatterSpecIndex).Values(0), _panelForm)
            End If
        End With
    End Sub

    Private Sub BuildScatterPlotFromSE()
        Dim inputParms As ScatterPlots.SpInParmsType
        Dim plotArray() As ScatterPlots.PlotArrayType

        Dim i As Integer
        Dim j As Integer
        Dim NumRowsOk As Integer

        With _axisSettings(_scatterSpecIndex)
            inputParms.PlotSubType = .ForestSubType
            inputParms.ShowRadiusPct = .ShowRadiusPct
            inputParms.ShowAlpha = .ShowAlpha
            inputParms.ShowNoInt = .ShowNoInt
        End With
        With inputParms
            ' Besides DataLabelVar, this method differs from BuildScatterPlot in its axis labels
            ' and in the values it plots.
            .DataLabelVar = 1
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            .EditInteractive = CInt(_axisSettings(_plotIndex).Values(0))
            .Overlay = 0
            .NumGroups = SessionConfig.Channels
            .NumRows = SessionConfig.Mode
            SessionConfig.Start = SessionConfig.Mode
            .RadiusVar = 1 'column with radius to pass to calling routine
            .ShowRadiusPct = 1
            ReDim .GroupName(.NumGroups)
            For i = 1 To .NumGroups
                .GroupName(i) = SessionConfig.Names(i)
            Next i
            .Labels.X = StringTable.GetString(1127201)
            .Labels.Y = StringTable.GetString(1127238)
            ' The Select Case below replaces this label in every branch, choosing by column: 1, 2
            ' or any other number.
            .Labels.Z = SessionConfig.Tags(_columnNumber)
            Select Case _columnNumber
                Case 1
                    .Labels.Z = StringTable.GetString(237591)
                Case 2
                    .Labels.Z = StringTable.GetString(1124477)
                Case Else
                    .Labels.Z = StringTable.GetString(1124498)
            End Select
            If SessionConfig.Channels > 1 Then
                .Labels.G = SessionConfig.Factors(SessionConfig.Retries).VarName
            Else
                .Labels.G = ""
            End If
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.T1 = ""
            .Labels.T2 = ""
            .Labels.S = "" 'excel comand
            .Labels.M = "" 'macros block
            .Labels.YVar = .Labels.Y
            .Labels.XVar = .Labels.X
            .OutMsg = .Labels.T
            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
        End With

        ReDim plotArray(inputParms.NumRows)
        With SessionConfig
            NumRowsOk = 0
            For j = 1 To .Mode
                ' _standardError is a class field, so after the loop it holds the SE of the item
                ' at index Mode, whether or not that item was plotted.
                _standardError = _sectionItems(j).LowerLimits(_columnNumber).SE
                ' An SE of zero or less is skipped, which also keeps the divisions below from
                ' dividing by zero.
                If _standardError > 0 Then
                    NumRowsOk = NumRowsOk + 1
                    With plotArray(NumRowsOk)
                        .F = 1
                        .Group = _sectionItems(j).Code
                        .Text = _sectionItems(j).Status.ToString
                        .W = 1
                        ' Worked example: an SE of 0.5 and a value of 1.2 give X=2 and Y=2.4.
                        .X = 1 / _standardError
                        .Y = _sectionItems(j).LowerLimits(_columnNumber).Value / _standardError
                        .Z = _sectionItems(j).Deviation 'use actual value, don't let vary from form to form
                    End With
                End If
            Next j
            If NumRowsOk > 0 Then
                inputParms.NumRows = NumRowsOk
                PlotWriter2.WritePlot(inputParms, plotArray, _metaFileIndex, _metaFileNames, _axisSettings(_scatterSpecIndex).Values(0), _panelForm)
            End If
        End With
    End Sub

    Private Sub ConfigureAxes()

        With _scatterInputA
            .PictureSizeFlag = 9
        End With
        With _scatterMaker
            .HortAxisType = 0
        End With
        ' A Precision of 0 gives a fixed title string; any other value uses the VarName of the
        ' factor at that index.
        If SessionConfig.Precision = 0 Then
            _titleText = StringTable.GetString(553675)
        Else
            _titleText = SessionConfig.Factors(SessionConfig.Precision).VarName
        End If
        _lastLabel = SessionConfig.Tags(_columnNumber)
        _caption = ""
        With _scatterMaker
            ' The group count is one more than the channel count.
            .NumGroups = SessionConfig.Channels + 1
            ' The caption follows the builders' group-label rule, except that a single channel
            ' gives a fixed string instead of an empty one.
            If SessionConfig.Channels > 1 Then
                _caption = SessionConfig.Factors(SessionConfig.Retries).VarName
            Else
                _caption = StringTable.GetString(64943)
            End If
            .HortAxisTextType = 0
            .RowLabelsActive = -2
            .GroupsActive = 1
        End With
    End Sub
End Class
End Namespace
