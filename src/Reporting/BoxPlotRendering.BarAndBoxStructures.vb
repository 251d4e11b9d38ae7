' Rescales plotted Y values and their error-bar bounds onto freshly computed axis limits for bar
' and box style plots. It also defines the bar-chart and box-plot settings structures, each able
' to copy itself. ApplyAxisScaling gets axis limits from AxisUtil.SetAxisLimits and
' PlotWriter2.ComputeAxisFormat and maps each point from the nice data range onto the axis range.
' It then resets error-bar deltas and bounds to a fixed fraction of the axis span. For summary,
' means and difference inputs it runs a second pass with limits taken from the bar extents of the
' first. BarStructure and BoxPlotStructure implement ICloneable by copying each value field and
' cloning each array and nested member in turn, so a copy can be edited without touching the
' source's arrays.
Namespace Reporting
Partial Module BoxPlotRendering

    ''' <summary>
    ''' Works on points 1 through numPoints of plotArray in place; dataMin and dataMax are ByVal, so
    ''' widening them between passes stays local, and axis limits are computed on a clone, so the
    ''' caller's axis is never assigned here.
    ''' </summary>
    Private Sub ApplyAxisScaling(ByVal numPoints As Integer, ByVal dataMin As Double, ByVal dataMax As Double, ByRef axis As ScatterPlots.AxisParmsType, ByRef plotArray() As ScatterPlots.PlotArrayType, ByVal inputType As FENBEFEN.Enums._ProcDataInputType)
        Dim pass As Integer = 0
        ' All limit calculations read and write this copy; the Ref fields set below are
        ' overwritten on each pass.
        Dim ax As ScatterPlots.AxisParmsType = CType(axis.Clone, ScatterPlots.AxisParmsType)
        Dim niceMax, niceMin, axisMax, axisMin, factor As Double
        Dim barMax, barMin As Double
        Dim k As Integer
        ' Runs at most twice: pass becomes 2 on the second iteration, and the Case Else branch
        ' forces it to 2 during the first.
        Do
            pass += 1
            ax.Ref.DataMax = dataMax
            ax.Ref.DataMin = dataMin
            ' Same structure passed as both arguments, so the computed limits land in ax, where
            ' the next lines read Minimum, Maximum and the nice data limits.
            AxisUtil.SetAxisLimits(ax, ax, dataMin, dataMax)
            PlotWriter2.ComputeAxisFormat(ax)
            axisMin = ax.Ref.Minimum
            niceMin = ax.Ref.DataMinNice
            axisMax = ax.Ref.Maximum
            niceMax = ax.Ref.DataMaxNice
            ' Stretch from nice data range to axis range; e.g. nice 2..8 and axis 0..12 give
            ' factor 12/6 = 2, so a Y of 5 maps to (5 - 2) * 2 + 0 = 6.
            factor = (axisMax - axisMin) / (niceMax - niceMin)
            ' Sentinels: if they survive the loop, no point had that bound and the data limits are
            ' left as they were.
            barMax = -1.7E+308
            barMin = 1.7E+308
            ' Index 0 of plotArray is never visited.
            For k = 1 To numPoints
                With plotArray(k)
                    Select Case inputType
                        Case FENBEFEN.Enums._ProcDataInputType.Summary
                            ' Y is mapped only on the first pass; the second pass keeps these
                            ' mapped values and only redoes error bars against the new axis span.
                            If pass = 1 Then
                                If .Y <> Missing Then
                                    .Y = (.Y - niceMin) * factor + axisMin
                                End If
                            End If
                            ' Only fields already in use are overwritten, so a point with no delta
                            ' or no bound keeps the Missing marker and is skipped in the extent
                            ' gathering.
                            If .ErrY.UserDelta <> Missing Then
                                .ErrY.UserDelta = (axisMax - axisMin) / 3
                            End If
                            If .ErrY.UserLowerBound <> Missing Then
                                ' With axis 0..12, span/3 is 4, so a mapped Y of 6 gets bounds 2
                                ' and 10; on the second pass the span is that of the axis chosen
                                ' for the bar extents.
                                .ErrY.UserLowerBound = CDbl(.Y - (axisMax - axisMin) / 3)
                            End If
                            If .ErrY.UserUpperBound <> Missing Then
                                .ErrY.UserUpperBound = CDbl(.Y + (axisMax - axisMin) / 3)
                            End If
                            ' The limits for the second pass are gathered over every point's
                            ' non-empty bounds.
                            If .ErrY.UserUpperBound <> Missing Then barMax = Math.Max(barMax, .ErrY.UserUpperBound)
                            If .ErrY.UserLowerBound <> Missing Then barMin = Math.Min(barMin, .ErrY.UserLowerBound)
                        ' Same scheme as Summary but bars reach one fifth of the axis span either
                        ' side, e.g. span 10 gives ±2.
                        Case FENBEFEN.Enums._ProcDataInputType.MeansPlot
                            If pass = 1 Then
                                If .Y <> Missing Then
                                    .Y = (.Y - niceMin) * factor + axisMin
                                End If
                            End If
                            If .ErrY.UserDelta <> Missing Then
                                .ErrY.UserDelta = (axisMax - axisMin) / 5
                            End If
                            If .ErrY.UserLowerBound <> Missing Then
                                .ErrY.UserLowerBound = CDbl(.Y - (axisMax - axisMin) / 5)
                            End If
                            If .ErrY.UserUpperBound <> Missing Then
                                .ErrY.UserUpperBound = CDbl(.Y + (axisMax - axisMin) / 5)
                            End If
                            If .ErrY.UserUpperBound <> Missing Then barMax = Math.Max(barMax, .ErrY.UserUpperBound)
                            If .ErrY.UserLowerBound <> Missing Then barMin = Math.Min(barMin, .ErrY.UserLowerBound)
                        Case FENBEFEN.Enums._ProcDataInputType.DiffsPlot, FENBEFEN.Enums._ProcDataInputType.DiffsPlot1
                            ' Difference plots are centred rather than mapped, and only when the
                            ' axis lies wholly on one side of zero: axis 2..10 puts Y at 6, while
                            ' axis -4..6 straddles zero and leaves Y as it was.
                            If pass = 1 AndAlso .Y <> Missing AndAlso ((axisMax > 0 And axisMin > 0) Or (axisMax < 0 And axisMin < 0)) Then
                                .Y = (axisMax + axisMin) / 2
                            End If
                            If .ErrY.UserDelta <> Missing Then
                                .ErrY.UserDelta = (axisMax - axisMin) / 3
                            End If
                            If .ErrY.UserLowerBound <> Missing Then
                                .ErrY.UserLowerBound = CDbl(.Y - (axisMax - axisMin) / 3)
                            End If
                            If .ErrY.UserUpperBound <> Missing Then
                                .ErrY.UserUpperBound = CDbl(.Y + (axisMax - axisMin) / 3)
                            End If
                            If .ErrY.UserUpperBound <> Missing Then barMax = Math.Max(barMax, .ErrY.UserUpperBound)
                            If .ErrY.UserLowerBound <> Missing Then barMin = Math.Min(barMin, .ErrY.UserLowerBound)
                        ' Any other input type only maps Y and leaves error bars alone; nothing
                        ' updates barMax or barMin here, so the data limits stay unchanged.
                        Case Else
                            If .Y <> Missing Then
                                .Y = (.Y - niceMin) * factor + axisMin
                            End If
                            ' Setting pass here stops the loop after this single pass, even though
                            ' it is reassigned for every point.
                            pass = 2
                    End Select
                End With
            Next
            ' The second pass gets limits that enclose every bar drawn in the first, so AxisUtil
            ' can widen the axis to fit them.
            If barMax <> -1.7E+308 Then dataMax = barMax
            If barMin <> 1.7E+308 Then dataMin = barMin
        Loop While pass = 1
    End Sub

    ''' <summary>
    ''' Settings and per-group values for bar charts: display switches, line, fill and symbol
    ''' styles, per-group statistics arrays, group counts and data extents.
    ''' </summary>
    <Serializable()> _
    Public Structure BarStructure
        Implements ICloneable
        'Generic
        Dim Version As Integer
        Dim Active As Integer
        Dim ConnectBetweenMeans As ScatterPlots.LineType
        Dim ConnectWithinMeans As ScatterPlots.LineType

        Dim PercentWidth As Integer
        Dim ShowBarChart As Integer
        Dim ShowBorder As Integer
        Dim ShowConnectBetweenMeans As Integer
        Dim ShowConnectWithinMeans As Integer
        Dim BarOrDot As FENBEFEN.Enums._BarOrDot
        Dim ShowFill As Integer
        Dim ShowLine As Integer
        Dim ShowSymbol As Integer

        Dim Border As ScatterPlots.LineType
        Dim FillGroups As ScatterPlots.FillGroupsStructure
        Dim Line As ScatterPlots.LineType
        Dim Stack As Integer
        Dim SymGroups As ScatterPlots.SymbolGroupsStructure

        ''' <summary>
        ''' Left as Nothing until filled; Clone copies each array only when it exists.
        ''' </summary>
        Dim Mean() As Double
        Dim Y() As Double
        Dim SD() As Double
        Dim SE() As Double

        Dim N As Integer
        Dim NumGroups As Integer
        Dim NumGroupsActive As Integer

        Dim YMin As Double
        Dim YMax As Double
        Dim XMin As Double
        Dim XMax As Double
        ''' <summary>
        ''' Builds a new structure field by field: value fields are assigned, line, fill and symbol
        ''' members go through their own Clone, and each statistics array gets its own copy, so
        ''' changing a copy's values leaves the source's arrays untouched.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Dim n As New BarStructure

            n.Version = Version
            n.Active = Active
            n.ConnectBetweenMeans = CType(ConnectBetweenMeans.Clone, ScatterPlots.LineType)
            n.ConnectWithinMeans = CType(ConnectWithinMeans.Clone, ScatterPlots.LineType)

            n.PercentWidth = PercentWidth
            n.ShowBarChart = ShowBarChart
            n.ShowBorder = ShowBorder
            n.ShowConnectBetweenMeans = ShowConnectBetweenMeans
            n.ShowConnectWithinMeans = ShowConnectWithinMeans
            n.BarOrDot = BarOrDot
            n.ShowFill = ShowFill
            n.ShowLine = ShowLine
            n.ShowSymbol = ShowSymbol

            n.Border = CType(Border.Clone, ScatterPlots.LineType)
            n.FillGroups = CType(FillGroups.Clone, ScatterPlots.FillGroupsStructure)
            n.Line = CType(Line.Clone, ScatterPlots.LineType)
            n.Stack = Stack
            n.SymGroups = CType(SymGroups.Clone, ScatterPlots.SymbolGroupsStructure)

            ' A Nothing array stays Nothing in the copy rather than becoming an empty array.
            If Mean IsNot Nothing Then n.Mean = CType(Mean.Clone, Double())
            If Y IsNot Nothing Then n.Y = CType(Y.Clone, Double())
            If SD IsNot Nothing Then n.SD = CType(SD.Clone, Double())
            If SE IsNot Nothing Then n.SE = CType(SE.Clone, Double())

            n.N = Me.N
            n.NumGroups = NumGroups
            n.NumGroupsActive = NumGroupsActive

            n.YMin = YMin
            n.YMax = YMax
            n.XMin = XMin
            n.XMax = XMax
            Return n
        End Function
    End Structure

    <Serializable()> _
    Partial Public Structure BoxPlotStructure
        Implements ICloneable
        Dim Version As Integer

        Dim Axis() As ScatterPlots.AxisParmsType
        Dim BD As ScatterPlots.BoxDataType
        Dim Box As BoxPlotParmsStructure
        Dim Density As DensityParmsStructure
        Dim DotPlot As ScatterPlots.SymbolGroupsStructure
        Dim ErrBar As ErrorBarStructure
        Dim Ex As ScatterPlots.DataLimitsType
        Dim ExtraLines() As ScatterPlots.ExtraLineStructure
        Dim ExtraLineAddEnds() As ScatterPlots.LineAddEndsType
        Dim ExtraSymbols As ScatterPlots.SymbolGroupsStructure
        Dim Formtype As FENBEFEN.Enums._FormType

        Dim GapGroup As Integer
        Dim GapSubgroup As Integer
        Dim GapAddedPlots As Integer

        Dim GridLine1() As ScatterPlots.Line1Type
        Dim GridLine2() As ScatterPlots.Line1Type
        Dim Grid75 As ScatterPlots.GridParmsType
        Dim Grid50 As ScatterPlots.GridParmsType
        Dim Grid25 As ScatterPlots.GridParmsType

        Dim HP As HistogramDefinitions.HistoParmsType
        Dim Line() As ScatterPlots.ActiveLineStructure
        Dim Labs As ScatterPlots.TitlesStructure
        Dim Legend As ScatterPlots.LegendType
        Dim LegendBP As ScatterPlots.LegendBPType
        Dim MedianLine As ScatterPlots.LineType
        Dim MedianSymbols As ScatterPlots.SymbolGroupsStructure
        Dim Meta As ScatterPlots.MetaType
        Dim MF As System.Drawing.Imaging.Metafile
        Dim MFName As String
        Dim NumExtraLines As Integer
        Dim NumFactors As Integer
        Dim NumItems As Integer
        Dim NumLines As Integer
        Dim NumOrder As Integer
        Dim NumOrderDisplayed As Integer
        Dim NumSyms As Integer
        Dim NumSymRefs As Integer
        Dim OverlayAddedPlots As Integer
        Dim OverlaySubgroups As Integer
        Dim ReverseGroupAxisOrder As Integer
        Dim ReverseSubGroupOrder As Integer
        Dim Order() As Integer
        Dim PD As ScatterPlots.PlotDataType
        Dim PTile As PTileStructure
        Dim DataLabel As ScatterPlots.TextLineStructure
        Dim DataLabelPosition As Integer
        Dim SubOrder() As Integer
        Dim SubOrderIndexes() As Integer
        Dim NumObjects As Integer
        Dim ObjOrder() As Integer
        Dim Xfactor As Double
        Dim Yfactor As Double
        Dim PlotType As PlotKind
        Dim PlotTitle As String
        Dim ProcDataInputType As FENBEFEN.Enums._ProcDataInputType

        ''' <summary>
        ''' Copies every box-plot setting into a new structure and returns it boxed as Object, so
        ''' callers CType it back. Arrays of structures are rebuilt element by element, nested
        ''' members go through their own Clone, and plain values are assigned directly.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Dim n As New BoxPlotStructure

            n.Version = Version

            Dim i, topi As Integer
            ' The copy gets an array of the same upper bound, and each element is cloned on its
            ' own. A plain Array.Clone would copy the elements once but would not call their
            ' Clone, so members they hold by reference would still be shared.
            If Axis IsNot Nothing Then
                topi = Axis.GetUpperBound(0)
                ReDim n.Axis(topi)
                For i = 0 To topi
                    n.Axis(i) = CType(Axis(i).Clone, ScatterPlots.AxisParmsType)
                Next
            End If

            ' Each nested member goes through its own Clone, so how deep the copy goes for that
            ' member depends on that type.
            n.BD = CType(BD.Clone, ScatterPlots.BoxDataType)
            n.Box = CType(Box.Clone, BoxPlotParmsStructure)
            n.Density = CType(Density.Clone, DensityParmsStructure)
            n.DotPlot = CType(DotPlot.Clone, ScatterPlots.SymbolGroupsStructure)
            n.ErrBar = CType(ErrBar.Clone, ErrorBarStructure)

            n.Ex = CType(Ex.Clone, ScatterPlots.DataLimitsType)

            If ExtraLines IsNot Nothing Then
                topi = ExtraLines.GetUpperBound(0)
                ReDim n.ExtraLines(topi)
                For i = 0 To topi
                    n.ExtraLines(i) = CType(ExtraLines(i).Clone, ScatterPlots.ExtraLineStructure)
                Next
            End If
            If ExtraLineAddEnds IsNot Nothing Then
                topi = ExtraLineAddEnds.GetUpperBound(0)
                ReDim n.ExtraLineAddEnds(topi)
                For i = 0 To topi
                    n.ExtraLineAddEnds(i) = CType(ExtraLineAddEnds(i).Clone, ScatterPlots.LineAddEndsType)
                Next
            End If
            n.ExtraSymbols = CType(ExtraSymbols.Clone, ScatterPlots.SymbolGroupsStructure)

            n.Formtype = Formtype

            n.GapGroup = GapGroup
            n.GapSubgroup = GapSubgroup
            n.GapAddedPlots = GapAddedPlots

            Dim topj As Integer
            If GridLine1 IsNot Nothing Then
                topj = GridLine1.GetUpperBound(0)
                ReDim n.GridLine1(topj)
                For j = 0 To topj
                    n.GridLine1(j) = CType(GridLine1(j).Clone, ScatterPlots.Line1Type)
                Next
            End If
            If GridLine2 IsNot Nothing Then
                topj = GridLine2.GetUpperBound(0)
                ReDim n.GridLine2(topj)
                For j = 0 To topj
                    n.GridLine2(j) = CType(GridLine2(j).Clone, ScatterPlots.Line1Type)
                Next
            End If
            n.Grid75 = CType(Grid75.Clone, ScatterPlots.GridParmsType)
            n.Grid50 = CType(Grid50.Clone, ScatterPlots.GridParmsType)
            n.Grid25 = CType(Grid25.Clone, ScatterPlots.GridParmsType)

            n.HP = CType(HP.Clone, HistogramDefinitions.HistoParmsType)

            If Line IsNot Nothing Then
                topj = Line.GetUpperBound(0)
                ReDim n.Line(topj)
                For j = 0 To topj
                    n.Line(j) = CType(Line(j).Clone, ScatterPlots.ActiveLineStructure)
                Next
            End If

            n.Labs = CType(Labs.Clone, ScatterPlots.TitlesStructure)
            n.Legend = CType(Legend.Clone, ScatterPlots.LegendType)
            n.LegendBP = CType(LegendBP.Clone, ScatterPlots.LegendBPType)

            n.MedianLine = CType(MedianLine.Clone, ScatterPlots.LineType)
            n.MedianSymbols = CType(MedianSymbols.Clone, ScatterPlots.SymbolGroupsStructure)
            n.Meta = CType(Meta.Clone, ScatterPlots.MetaType)
            ' Metafile is a reference type, so source and copy hold the same metafile object; only
            ' the name string is copied alongside it.
            n.MF = MF
            n.MFName = MFName

            n.NumExtraLines = NumExtraLines
            n.NumFactors = NumFactors
            n.NumItems = NumItems
            n.NumLines = NumLines
            n.NumOrder = NumOrder
            n.NumOrderDisplayed = NumOrderDisplayed
            n.NumSyms = NumSyms
            n.NumSymRefs = NumSymRefs

            n.OverlayAddedPlots = OverlayAddedPlots
            n.OverlaySubgroups = OverlaySubgroups

            n.ReverseGroupAxisOrder = ReverseGroupAxisOrder
            n.ReverseSubGroupOrder = ReverseSubGroupOrder

            ' Order, SubOrder, SubOrderIndexes and ObjOrder hold Integers, so Array.Clone already
            ' gives an independent copy; Nothing stays Nothing.
            If Order IsNot Nothing Then n.Order = CType(Order.Clone, Integer())

            n.PD = CType(PD.Clone, ScatterPlots.PlotDataType)

            n.PTile = CType(PTile.Clone, PTileStructure)
            n.DataLabel = CType(DataLabel.Clone, ScatterPlots.TextLineStructure)
            n.DataLabelPosition = DataLabelPosition

            If SubOrder IsNot Nothing Then n.SubOrder = CType(SubOrder.Clone, Integer())
            If SubOrderIndexes IsNot Nothing Then n.SubOrderIndexes = CType(SubOrderIndexes.Clone, Integer())
            n.NumObjects = NumObjects
            If ObjOrder IsNot Nothing Then n.ObjOrder = CType(ObjOrder.Clone, Integer())

            n.Xfactor = Xfactor
            n.Yfactor = Yfactor
            n.PlotType = PlotType
            n.PlotTitle = PlotTitle
            n.ProcDataInputType = ProcDataInputType

            ' Counts such as NumLines, NumSyms and NumOrder are copied as they stand, so they keep
            ' matching the copied arrays only if they matched them in the source.
            Return n
        End Function

    End Structure

End Module
End Namespace
