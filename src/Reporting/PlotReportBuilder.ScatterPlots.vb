' Builds two scatter plots from the section rows of the current data set and sets layout fields
' for a grouped plot. Each scatter method fills a ScatterPlots.SpInParmsType from the current plot
' definition, the channel names and string-table labels. It then copies the qualifying rows into a
' 1-based point array and passes both to PlotWriter2.WritePlot, but only when at least one row
' qualifies. ConfigurePlotLayout only assigns fields of the class and draws nothing.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder

      ''' <summary>
      ''' Plots each row's calibration column (X) against its calibration row (Y), with Deviation
      ''' carried as Z.
      ''' </summary>
      Private Sub ShowScatterPlot()
        Dim InParms As ScatterPlots.SpInParmsType
        With InParms
            .PlotSubType = _plotDefinitions(_plotIndex).PlotSubType
            .ShowRadiusPct = _plotDefinitions(_plotIndex).ShowRadiusPct
            .ShowAlpha = _plotDefinitions(_plotIndex).ShowAlpha
            .ShowNoInt = _plotDefinitions(_plotIndex).ShowNoInt

            .DataLabelVar = 0
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1

            ' EditInteractive is read from the definition at _plotGroupIndex, not from the one at
            ' _plotIndex used for the other options.
            .EditInteractive = CInt(_plotDefinitions(_plotGroupIndex).Values(0))
            .Overlay = 0
            .NumGroups = _dataSet.Channels
            .NumRows = _dataSet.Mode
            ' This changes the shared data set as a side effect of building the plot.
            _dataSet.Start = _dataSet.Mode
            .RadiusVar = 1
            ' This replaces the ShowRadiusPct value copied from the plot definition above, so the
            ' plot always gets 1.
            .ShowRadiusPct = 1
            ' Slot 0 is left empty; names are stored 1-based to match the channel numbering used
            ' in _dataSet.Names.
            ReDim .GroupName(0 To .NumGroups)
            For i As Integer = 1 To .NumGroups
                .GroupName(i) = _dataSet.Names(i)
            Next i

            .Labels.X = StringTable.GetString(1127123)
            .Labels.Y = StringTable.GetString(1127160)
            ' A group axis label is given only when there is more than one channel; otherwise it
            ' is blank.
            If _dataSet.Channels > 1 Then .Labels.G = _dataSet.Factors(_dataSet.Retries).VarName Else .Labels.G = ""
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.T1 = ""

            .Labels.T2 = ""
            .Labels.S = ""
            .Labels.M = ""

            .Labels.YVar = .Labels.Y
            .Labels.XVar = .Labels.X
            .OutMsg = .Labels.T

            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
            ' The array holds Mode + 1 entries with slot 0 unused, so every row can fit even if
            ' all of them qualify.
            Dim Invec(0 To .NumRows) As ScatterPlots.PlotArrayType
            Dim j As Integer
            Dim k As Integer
            k = 0
            For j = 1 To _dataSet.Mode
                ' A row is plotted only if both calibration coordinates are zero or positive, so a
                ' row with Row = -1 is skipped and leaves no gap, because k advances only on a
                ' match.
                If _sectionRows(j).Calibration.Row >= 0.0# And _sectionRows(j).Calibration.Col >= 0.0# Then
                    k = k + 1
                    With Invec(k)
                        .F = 1
                        .Group = _sectionRows(j).Code
                        .Text = _sectionRows(j).Status.ToString
                        .W = 1
                        .X = _sectionRows(j).Calibration.Col
                        .Y = _sectionRows(j).Calibration.Row
                        .Z = _sectionRows(j).Deviation
                    End With
                End If
            Next j
            ' NumRows is reduced to the count of filled points, so the writer ignores any unused
            ' tail of Invec. When nothing qualifies, no plot is written.
            If k > 0 Then
                InParms.NumRows = k
                PlotWriter2.WritePlot(InParms, Invec, _metaFileCount, _metaFileNames, _plotDefinitions(_plotIndex).Values(0), _panel)
            End If
        End With
    End Sub
      ''' <summary>
      ''' Plots, for the lower limit of the column chosen by _columnIndex, 1/SE (X) against Value/SE
      ''' (Y).
      ''' </summary>
      Private Sub ShowScatterPlotZ()
        Dim InParms As ScatterPlots.SpInParmsType
        With InParms
            .PlotSubType = _plotDefinitions(_plotIndex).PlotSubType
            .ShowRadiusPct = _plotDefinitions(_plotIndex).ShowRadiusPct
            .ShowAlpha = _plotDefinitions(_plotIndex).ShowAlpha
            .ShowNoInt = _plotDefinitions(_plotIndex).ShowNoInt

            ' The only option that differs from ShowScatterPlot, apart from the axes and the row
            ' filter.
            .DataLabelVar = 1
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1

            .EditInteractive = CInt(_plotDefinitions(_plotGroupIndex).Values(0))
            .Overlay = 0
            .NumGroups = _dataSet.Channels
            .NumRows = _dataSet.Mode
            _dataSet.Start = _dataSet.Mode
            .RadiusVar = 1
            .ShowRadiusPct = 1
            ReDim .GroupName(0 To .NumGroups)
            For i As Integer = 1 To .NumGroups
                .GroupName(i) = _dataSet.Names(i)
            Next i

            .Labels.X = StringTable.GetString(1127201)
            .Labels.Y = StringTable.GetString(1127238)
            ' Both of these Z assignments are overwritten by the Select below, so the final label
            ' depends only on whether _columnIndex is 1, 2 or anything else.
            .Labels.Z = StringTable.GetString(8916)
            .Labels.Z = _dataSet.Tags(_columnIndex)
            Select Case _columnIndex
                Case 1
                    .Labels.Z = StringTable.GetString(237591)
                Case 2
                    .Labels.Z = StringTable.GetString(1124477)
                Case Else
                    .Labels.Z = StringTable.GetString(1124498)
            End Select

            If _dataSet.Channels > 1 Then .Labels.G = _dataSet.Factors(_dataSet.Retries).VarName Else .Labels.G = ""
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.T1 = ""

            .Labels.T2 = ""
            .Labels.S = ""
            .Labels.M = ""

            .Labels.YVar = .Labels.Y
            .Labels.XVar = .Labels.X
            .OutMsg = .Labels.T

            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
            Dim Invec(0 To .NumRows) As ScatterPlots.PlotArrayType
            Dim j As Integer
            Dim k As Integer
            k = 0
            For j = 1 To _dataSet.Mode
                ' _sampleSE is a class field, so it keeps the SE of the last row processed after
                ' this loop ends.
                _sampleSE = _sectionRows(j).LowerLimits(_columnIndex).SE
                ' Rows with an SE of zero or less are skipped, which also keeps the divisions
                ' below from dividing by zero.
                If _sampleSE > 0.0# Then
                    k = k + 1
                    With Invec(k)
                        .F = 1
                        .Group = _sectionRows(j).Code
                        .Text = _sectionRows(j).Status.ToString
                        .W = 1
                        ' For example, SE 0.5 and Value 2 give X = 2 and Y = 4.
                        .X = 1.0# / _sampleSE
                        .Y = _sectionRows(j).LowerLimits(_columnIndex).Value / _sampleSE
                        .Z = _sectionRows(j).Deviation
                    End With
                End If
            Next j
            If k > 0 Then
                InParms.NumRows = k
                PlotWriter2.WritePlot(InParms, Invec, _metaFileCount, _metaFileNames, _plotDefinitions(_plotIndex).Values(0), _panel)
            End If
        End With
    End Sub
    
    
    ''' <summary>
    ''' Sets the picture-size flag, axis types, row and group settings, element label, input tag and
    ''' page title.
    ''' </summary>
    Private Sub ConfigurePlotLayout()
        _scatterInputA.PictureSizeFlag = 9
        
        _forestBuilder.HortAxisType = 0
        
        ' When Precision is 0, the label comes from the string table; otherwise it is the name of
        ' the factor at index Precision.
        If _dataSet.Precision = 0 Then _elementLabel = StringTable.GetString(553675) Else _elementLabel = _dataSet.Factors(_dataSet.Precision).VarName
        _inputString = _dataSet.Tags(_columnIndex)

        _pageTitle = ""
        ' The group count is one more than the number of channels.
        _forestBuilder.NumGroups = _dataSet.Channels + 1
        ' As in the scatter plots, the factor name is used only when there is more than one
        ' channel.
        If _dataSet.Channels > 1 Then
            _pageTitle = _dataSet.Factors(_dataSet.Retries).VarName
        Else
            _pageTitle = StringTable.GetString(64943)
        End If
        _forestBuilder.HortAxisTextType = 0
        _forestBuilder.RowLabelsActive = -2
        _forestBuilder.GroupsActive = 1
    End Sub
    
End Class
End Namespace
