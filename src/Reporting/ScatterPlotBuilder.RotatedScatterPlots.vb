' Both routines turn the row values held in Buckets into two-group scatter plots and hand them to
' PlotWriter2.WritePlot, together with a ScatterPlots.SpInParmsType filled with labels, group
' names and options taken from a pair of GridCells entries. The paired plot draws each row at its
' own X and Y. The rotated plot draws the sum of X and Y against a signed difference. After
' plotting, a positive _sectionCount triggers ReportPrinter.WritePictureSection, and a nonzero Chi
' with subjects in both _columns adds an explanatory table through PatternCatalog.WriteTable.
' _rowCount, Buckets, _columns, Chi and HeData are read from class state, and _pointIndex and
' _sectionCount are written to it.
Option Strict Off
Option Explicit On

Imports FENBEFEN
Imports FENBEFEN.Enums

Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder

#Region "readParms"

    ''' <summary>
    ''' Plots each row's raw X against raw Y, with axes named after the first two factors, and
    ''' returns at once when there are no rows.
    ''' </summary>
    Private Sub BuildPairedScatterPlot()
        Dim SPInParms As ScatterPlots.SpInParmsType
        Dim plotPoints() As ScatterPlots.PlotArrayType

        'exit if there are no rows
        If _rowCount < 1 Then Return

        'get parameter controls
        With SPInParms
            .Formtype = Enums._FormType.ScatPlotFrm1

            .VariableLabels = _variableLabels

            'editinteractive
            .EditInteractive = CInt(GridCells(65).Values(0))
            .Overlay = 0
            .NumGroups = 2
            ' ReDim to NumGroups gives indices 0 to 2, and only the 1-based entries 1 and 2 are
            ' filled.
            ReDim .GroupName(.NumGroups)
            .GroupName(1) = StringTable.GetString(28070)
            .GroupName(2) = StringTable.GetString(20296)

            'Vars
            .Labels.XVar = ColumnWriter.FormatFactor(_factors(1), _variableLabels, 0)
            .Labels.YVar = ColumnWriter.FormatFactor(_factors(2), _variableLabels, 0)

            'titles
            .Labels.T = StringTable.GetString(909525) & .Labels.XVar & StringTable.GetString(560752) & .Labels.YVar
            .DataLabelVar = 0

            'axes
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T1 = ""
            .Labels.T2 = ""

            .Labels.G = StringTable.GetString(968210)
            .OutMsg = .Labels.T
            ' The real data types of the two factor variables are looked up here, whereas the
            ' rotated plot fixes both axes as numbers.
            .Labels.XVarDataType = CellWriter.GetDataType(_factors(1).Var.VarNo)
            .Labels.YVarDataType = CellWriter.GetDataType(_factors(2).Var.VarNo)

            With GridCells(64)
                SPInParms.PlotSubType = .PlotSubType
                SPInParms.ShowRadiusPct = .ShowRadiusPct
                SPInParms.ShowAlpha = .ShowAlpha
                SPInParms.ShowNoInt = .ShowNoInt
            End With

            'set up plot variable
            .NumRows = _rowCount
            ' Indices run from 0 to NumRows, and slot 0 is left unused so each point index matches
            ' its Buckets row.
            ReDim plotPoints(.NumRows)
            For _pointIndex = 1 To _rowCount

                plotPoints(_pointIndex).X = Buckets(_pointIndex).X
                plotPoints(_pointIndex).Y = Buckets(_pointIndex).Y

                ' Buckets rows with Initial equal to 1 go to group 1, and every other value goes
                ' to group 2.
                If Buckets(_pointIndex).Initial = 1 Then
                    plotPoints(_pointIndex).Group = 1
                Else
                    plotPoints(_pointIndex).Group = 2
                End If

                ' Each point is labelled with its 1-based row number and given weight and F values
                ' of 1.
                plotPoints(_pointIndex).Text = _pointIndex.ToString

                plotPoints(_pointIndex).W = 1.0#
                plotPoints(_pointIndex).F = 1.0#
            Next _pointIndex
            ' _sectionCount is reset just before WritePlot, so a positive count afterwards
            ' triggers the picture section below.
            _sectionCount = 0
        End With

        If _rowCount > 0 Then
            SPInParms.NumRows = _rowCount
            PlotWriter2.WritePlot(SPInParms, plotPoints, _sectionCount, _sectionTitles, GridCells(64).Values(0), ActivePanel)
        End If

        If _sectionCount > 0 Then
            ' FirstSectionTitle is set to 1 before the section titles gathered during plotting are
            ' written.
            HeData.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_sectionCount, StringTable.GetString(637710), 24, 24, 9, _sectionTitles, SectionCount, RowNames, _rulers, _sectionLists, HeData)
        End If

        ' The explanatory text is written only when both columns hold subjects and Chi is
        ' nonzero.
        If _columns(1).ColumnMeasure.Count > 0.0# And _columns(2).ColumnMeasure.Count > 0.0# And Chi <> 0 Then
            ' Categories is redimensioned to hold element 1, which receives the whole explanatory
            ' text built from four concatenated string resources and written as a single table
            ' cell.
            ReDim Categories(1)
            Categories(1) = StringTable.GetString(979640)
            Categories(1) = Categories(1) & StringTable.GetString(979673)
            Categories(1) = Categories(1) & StringTable.GetString(979819)
            Categories(1) = Categories(1) & StringTable.GetString(979989)
            Call PatternCatalog.WriteTable(0, StringTable.GetString(980100), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
            Call ReportPrinter.WriteBlankLine(HeData)
        End If
    End Sub

    ''' <summary>
    ''' Rotates each point so that the horizontal axis shows X + Y and the vertical axis shows a
    ''' group-signed difference, with GridCells(53) and GridCells(52) playing the roles of 65 and 64
    ''' in the paired plot.
    ''' </summary>
    Private Sub BuildRotatedScatterPlot()

        Dim SPinParms As New ScatterPlots.SpInParmsType
        Dim plotPoints() As ScatterPlots.PlotArrayType

        'exit if there are no rows
        If _rowCount < 1 Then
            Exit Sub
        End If

        'get parameter controls
        With SPinParms
            .Formtype = Enums._FormType.ScatPlotFrm1

            .VariableLabels = _variableLabels

            'editinteractive
            .EditInteractive = CInt(GridCells(53).Values(0))
            .Overlay = 0
            .NumGroups = 2
            ReDim .GroupName(.NumGroups)
            .GroupName(1) = StringTable.GetString(28070)
            .GroupName(2) = StringTable.GetString(20296)

            'Vars
            .Labels.XVar = StringTable.GetString(980167) & _columns(1).VarName & StringTable.GetString(339469) & _columns(2).VarName & StringTable.GetString(36888)
            .Labels.YVar = StringTable.GetString(980178) & _columns(1).VarName & StringTable.GetString(1743) & _columns(2).VarName & StringTable.GetString(36888)

            'titles
            .Labels.T = StringTable.GetString(909525) & .Labels.XVar & StringTable.GetString(560752) & .Labels.YVar
            .DataLabelVar = 0

            'axes
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T1 = ""
            .Labels.T2 = ""

            .Labels.G = StringTable.GetString(968210)
            .OutMsg = .Labels.T
            ' Both axes are forced to numeric, since sums and differences have no source variable
            ' whose data type could be looked up.
            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number

            With GridCells(52)
                SPinParms.PlotSubType = .PlotSubType
                SPinParms.ShowRadiusPct = .ShowRadiusPct
                SPinParms.ShowAlpha = .ShowAlpha
                SPinParms.ShowNoInt = .ShowNoInt
            End With

            'set up plot variable
            .NumRows = _rowCount
            ' As in the paired plot, slot 0 is unused and point i mirrors Buckets(i).
            ReDim plotPoints(.NumRows)
            For _pointIndex = 1 To _rowCount

                plotPoints(_pointIndex).Text = _pointIndex.ToString
                plotPoints(_pointIndex).W = 1.0#
                plotPoints(_pointIndex).F = 1.0#

                ' Example: with X = 5 and Y = 3, the plotted X is 8, and the plotted Y is 2 for a
                ' row whose Initial is 1 and -2 for any other row.
                plotPoints(_pointIndex).X = Buckets(_pointIndex).X + Buckets(_pointIndex).Y

                ' The difference is taken in opposite directions for the two groups, X − Y for
                ' group 1 and Y − X for group 2.
                If Buckets(_pointIndex).Initial = 1 Then
                    plotPoints(_pointIndex).Y = Buckets(_pointIndex).X - Buckets(_pointIndex).Y
                    plotPoints(_pointIndex).Group = 1
                Else
                    plotPoints(_pointIndex).Y = Buckets(_pointIndex).Y - Buckets(_pointIndex).X
                    plotPoints(_pointIndex).Group = 2
                End If
            Next _pointIndex
            ' The reset means only section titles produced by this plot's WritePlot call are
            ' counted.
            _sectionCount = 0
        End With

        If _rowCount > 0 Then
            PlotWriter2.WritePlot(SPinParms, plotPoints, _sectionCount, _sectionTitles, GridCells(52).Values(0), ActivePanel)
        End If

        If _sectionCount > 0 Then
            HeData.FirstSectionTitle = 1
            ' This call uses its own heading resource and passes 21 where the paired plot passes
            ' 24.
            ReportPrinter.WritePictureSection(_sectionCount, StringTable.GetString(859837), 21, 21, 9, _sectionTitles, SectionCount, RowNames, _rulers, _sectionLists, HeData)
        End If

        ' The explanatory text is written only when both columns hold subjects and Chi is
        ' nonzero.
        If _columns(1).ColumnMeasure.Count > 0.0# And _columns(2).ColumnMeasure.Count > 0.0# And Chi <> 0 Then
            ' Fifteen string resources are joined into the single element Categories(1), which
            ' WriteTable prints as one explanatory block.
            ReDim Categories(1)
            Categories(1) = StringTable.GetString(980203)
            Categories(1) = Categories(1) & StringTable.GetString(980403)
            Categories(1) = Categories(1) & StringTable.GetString(980595)
            Categories(1) = Categories(1) & StringTable.GetString(980787)
            Categories(1) = Categories(1) & StringTable.GetString(980921)
            Categories(1) = Categories(1) & StringTable.GetString(981063)
            Categories(1) = Categories(1) & StringTable.GetString(981253)
            Categories(1) = Categories(1) & StringTable.GetString(981421)
            Categories(1) = Categories(1) & StringTable.GetString(981591)
            Categories(1) = Categories(1) & StringTable.GetString(981682)
            Categories(1) = Categories(1) & StringTable.GetString(981848)
            Categories(1) = Categories(1) & StringTable.GetString(981939)
            Categories(1) = Categories(1) & StringTable.GetString(982103)
            Categories(1) = Categories(1) & StringTable.GetString(982269)
            Categories(1) = Categories(1) & StringTable.GetString(982463)
            Call PatternCatalog.WriteTable(0, StringTable.GetString(982659), 0, 7, Categories, 1, 1, _rulers(1), "", HeData)
            Call ReportPrinter.WriteBlankLine(HeData)
        End If
    End Sub

#End Region

End Class
End Namespace
