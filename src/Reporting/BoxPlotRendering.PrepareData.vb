' Prepares box-plot and error-bar data and draws the labels and extra symbols that sit on top of
' the plot. RunBoxPlotDialog logs a message and registers a new metafile name. It may let the user
' edit the cell's input string in the box-plot form, then prepares the plot from that string and
' draws it. PrepareBoxData and PrepareErrorBarData scale Y values on the numeric axis, rank them,
' and line group and text up with that ranking before computing statistics. CalculateDensity
' builds per-group density traces. All per-point arrays run from 1 to N, so index 0 is allocated
' but unused.
Imports FENBEFEN.Enums

Namespace Reporting
    Partial Module BoxPlotRendering

        '    *******************************************************************************************************
        'Purpose: Internal subroutine called to run Box-Whisker plot procedure from control file
        '    *******************************************************************************************************
        Public Sub RunBoxPlotDialog(ByRef Data As ReportTypes.CellRecord, ByRef Temp As BoxPlotInStructure, ByRef NMetaFiles As Integer, _
                            ByRef MetaFileStrArray() As String, ByRef inobject As Object)

            Dim RichTextBox As System.Windows.Forms.RichTextBox

            Dim BoxPlot As BoxPlotStructure
            Dim BW As System.ComponentModel.BackgroundWorker
            Dim BoxPlotForm As FENBEFEN.BoxPlotFrm
            ' The rich text box is read through a late-bound property whose name comes from the
            ' string table. The message is appended and the box is assigned back through the same
            ' property.
            RichTextBox = CType(CallByName(inobject, StringTable.GetString(43708), CallType.Get), System.Windows.Forms.RichTextBox)
            NoteWriter.AppendText(RichTextBox, Temp.SPL.OutMsg)
            CallByName(inobject, StringTable.GetString(43708), CallType.Let, RichTextBox)

            'interactive plot dialog
            If Temp.SPL.NumRows > 0 Then
                ' The count is raised before the array is resized, so the new name lands in the
                ' new top slot. For example, a count of 2 becomes 3, the array becomes 0..3 and
                ' the name goes into index 3.
                NMetaFiles = NMetaFiles + 1
                ReDim Preserve MetaFileStrArray(NMetaFiles)
                MetaFileStrArray(NMetaFiles) = FileHelper.BuildFileName(StringTable.GetString(566628), StringTable.GetString(566434))
                Temp.SPL.MetaFileName = MetaFileStrArray(NMetaFiles)
                ' The dialog appears only when interactive editing is requested and the run is not
                ' in batch mode; otherwise the cell string is used unchanged.
                If (Not Temp.SPL.EditInteractive = 0) And Not ReportSettings.IsBatchMode Then
                    BoxPlotForm = AppContext.ActiveDocument.GetBoxPlotForm()
                    AppContext.ActiveDocument.GetBoxPlotForm().ProcDataInputType = Temp.SPL.ProcDataInputType
                    AppContext.ActiveDocument.GetBoxPlotForm().FormType = Temp.SPL.Formtype
                    ' The form works on Clone() results of the settings and data, and starts from
                    ' the cell's first value as its input string.
                    BoxPlotForm.Temp.SPL = CType(Temp.SPL.Clone(), ScatterPlots.SpInParmsType)
                    BoxPlotForm.Temp.InString = CStr(Data.Values(0))
                    BoxPlotForm.Temp.XYData = CType(Temp.XYData.Clone(), ScatterPlots.PlotArrayType())
                    Dim DialogResult As System.Windows.Forms.DialogResult = AppContext.ActiveDocument.GetBoxPlotForm().ShowDialog()
                    ' Only a non-cancelled dialog writes its edited string back into the cell, and
                    ' that string is what PreparePlot reads below.
                    If Not AppContext.ActiveDocument.GetBoxPlotForm().Canceled Then
                        Data.Values(0) = BoxPlotForm.Temp.InString
                    End If
                    AppContext.ActiveDocument.GetBoxPlotForm().Dispose()
                End If

                ' A new BackgroundWorker is created for each plot and handed to DrawBoxPlot.
                BW = New System.ComponentModel.BackgroundWorker

                BoxPlot.PreparePlot(Temp.SPL.Formtype, Temp.SPL.ProcDataInputType, CStr(Data.Values(0)))
                Call DrawBoxPlot(Temp, BoxPlot, BW)
            End If

        End Sub
        '    *******************************************************************************************************
        'Purpose: subroutine To print the data label text at position (x,y)
        '    *******************************************************************************************************
        Public Sub DrawDataLabel(ByRef BoxPlot As BoxPlotStructure, ByRef X As Single, ByRef Y As Single, ByRef DataLabelStr As String, ByRef PlotG As System.Drawing.Graphics)

            'internal variables
            Dim PLFC As Single
            Dim PLFR As Single
            Dim i1, i2, j1, j2 As Integer

            ' The text is stored before the bounds check, so the caller's structure carries the
            ' new text even when the label is not drawn.
            BoxPlot.DataLabel.Text = DataLabelStr

            i1 = BoxPlot.Meta.AxisLoc(BoxPlot.Meta.LoVert)
            i2 = BoxPlot.Meta.AxisLoc(BoxPlot.Meta.HiVert)
            j1 = BoxPlot.Meta.AxisLoc(BoxPlot.Meta.LoHort)
            j2 = BoxPlot.Meta.AxisLoc(BoxPlot.Meta.HiHort)

            ' In a rotated layout the X and Y arguments swap roles, so the column coordinate comes
            ' from Y and the row coordinate from X.
            If (BoxPlot.Meta.Rotated) Then
                PLFC = Y
                PLFR = X
            Else
                PLFC = X
                PLFR = Y
            End If

            ' The label is drawn only inside the plot area: the column must lie in [i1, i2] and
            ' the row in [j2, j1]. For example, with i1=50, i2=400, j2=20 and j1=300, the
            ' unrotated point (100, 350) fails the row test and is skipped without notice.
            If ((PLFR >= j2) And (PLFR <= j1)) AndAlso ((PLFC >= i1) And (PLFC <= i2)) Then
                PlotShapeDrawer.PlotLabel(PLFC, PLFR, BoxPlot.DataLabel, CType(BoxPlot.DataLabelPosition, _LabelPositionScatter), PlotG)
            End If
        End Sub
        '    *******************************************************************************************************
        'Purpose: Subroutine To sort and put the data into arrays
        '    *******************************************************************************************************
        Public Sub PrepareBoxData(ByRef BoxPlot As BoxPlotStructure, ByVal XYData() As ScatterPlots.PlotArrayType, ByRef XArr() As Double, ByRef OrigI() As Integer, ByRef GroupArr() As Integer, ByRef TextArr() As String, ByRef Density As ScatterPlots.DensityTraceType, _
                            ByRef DensityArr(,) As CategoryModels.DensityPoint, ByRef FNSummary() As ScatterPlots.FiveNumberSummaryType)

            'internal variables
            Dim i, group As Integer

            ' Arrays are sized 0..N and filled from index 1, matching XYData's 1-based points.
            ReDim XArr(BoxPlot.PD.N)
            ReDim OrigI(BoxPlot.PD.N)
            ReDim GroupArr(BoxPlot.PD.N)
            ReDim TextArr(BoxPlot.PD.N)

            For i = 1 To BoxPlot.PD.N
                ' Values are scaled by the numeric axis's Scale and LogBaseId, so statistics are
                ' computed in axis space rather than raw data space.
                XArr(i) = AxisUtil.AxisScale(XYData(i).Y, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
            Next i

            ' OrigI maps each ranked position back to an XYData index, as the loop below uses it.
            Call ArraySorter.RankIndices(BoxPlot.PD.N, XArr, OrigI)

            For i = 1 To BoxPlot.PD.N
                ' Group and label are fetched through OrigI so that GroupArr(i) and TextArr(i)
                ' describe the i-th ranked value rather than the i-th input point.
                GroupArr(i) = XYData(OrigI(i)).Group
                TextArr(i) = XYData(OrigI(i)).Text
            Next i

            ' Every group is active and numbering starts at 1, so the statistics cover groups
            ' 1..NumGroups.
            BoxPlot.Box.N = BoxPlot.PD.N
            BoxPlot.Box.NumGroups = BoxPlot.PD.NumGroups
            BoxPlot.Box.NumGroupsActive = BoxPlot.Box.NumGroups
            BoxPlot.Box.GroupStart = 1

            '   Fill Placeholders for Fivenumber Summary - Not Used 
            ReDim FNSummary(BoxPlot.Box.NumGroupsActive)
            ' Each group's summary takes the plot-wide fence multipliers, percentages and fence
            ' type, with Percentile fixed at 1.
            For group = BoxPlot.Box.GroupStart To BoxPlot.Box.NumGroupsActive
                FNSummary(group).Percentile = 1
                FNSummary(group).InnerFence = BoxPlot.Box.MultInnerFence
                FNSummary(group).OuterFence = BoxPlot.Box.MultOuterFence
                FNSummary(group).FenceType = BoxPlot.Box.FenceType
                FNSummary(group).InnerFencePcnt = BoxPlot.Box.PcntInnerFence
                FNSummary(group).OuterFencePcnt = BoxPlot.Box.PcntOuterFence
            Next group

            ' The box statistics, percentiles and error-bar values are all derived from the ranked
            ' arrays built above.
            Call ComputeBoxPlotStatistics(BoxPlot.Box, XArr, OrigI, GroupArr, FNSummary, BoxPlot.PTile, BoxPlot.ErrBar)

        End Sub
        '    **************************************************************************
        'Purpose: Subroutine To sort and to put the data into arrays
        '    *******************************************************************************************************
        Public Sub PrepareErrorBarData(ByVal ErrorBarInputType As _UserErrorInputType, ByRef BoxPlot As BoxPlotStructure, ByVal XYData() As ScatterPlots.PlotArrayType, ByRef XArr() As Double, ByRef XYULimArr() As Double, ByRef XYLLimArr() As Double, _
            ByRef OrigI() As Integer, ByRef GroupArr() As Integer, ByRef TextArr() As String, ByRef FNSummary() As ScatterPlots.FiveNumberSummaryType)

            Dim i As Integer

            ReDim XArr(BoxPlot.PD.N)
            ReDim XYULimArr(BoxPlot.PD.N)
            ReDim XYLLimArr(BoxPlot.PD.N)
            ReDim OrigI(BoxPlot.PD.N)
            ReDim GroupArr(BoxPlot.PD.N)
            ReDim TextArr(BoxPlot.PD.N)

            For i = 1 To BoxPlot.PD.N
                XArr(i) = AxisUtil.AxisScale(XYData(i).Y, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
            Next i

            'new to make the error bars right

            Select Case ErrorBarInputType
                ' None and Delta both bracket Y by ±UserDelta. For example, Y=10 with UserDelta=2
                ' gives raw limits 12 and 8, and each is then axis-scaled. Scaling happens after
                ' the delta is added, so on a log axis the two bars differ in plotted length.
                Case _UserErrorInputType.None
                    For i = 1 To BoxPlot.PD.N
                        XYULimArr(i) = AxisUtil.AxisScale(XYData(i).Y + XYData(i).ErrY.UserDelta, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                        XYLLimArr(i) = AxisUtil.AxisScale(XYData(i).Y - XYData(i).ErrY.UserDelta, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                    Next i
                Case _UserErrorInputType.Delta
                    For i = 1 To BoxPlot.PD.N
                        XYULimArr(i) = AxisUtil.AxisScale(XYData(i).Y + XYData(i).ErrY.UserDelta, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                        XYLLimArr(i) = AxisUtil.AxisScale(XYData(i).Y - XYData(i).ErrY.UserDelta, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                    Next i
                ' Bounds takes the user's absolute upper and lower values directly instead of
                ' offsets from Y.
                Case _UserErrorInputType.Bounds
                    For i = 1 To BoxPlot.PD.N
                        XYULimArr(i) = AxisUtil.AxisScale(XYData(i).ErrY.UserUpperBound, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                        XYLLimArr(i) = AxisUtil.AxisScale(XYData(i).ErrY.UserLowerBound, BoxPlot.Axis(BoxPlot.Meta.LoNum).Scale, BoxPlot.Axis(BoxPlot.Meta.LoNum).LogBaseId)
                    Next i
            End Select

            ' Ranking runs after the limits are filled. The limit arrays stay in XYData order, and
            ' OrigI is passed with them so each ranked value can be matched to its own limits.
            Call ArraySorter.RankIndices(BoxPlot.PD.N, XArr, OrigI)

            For i = 1 To BoxPlot.PD.N
                GroupArr(i) = XYData(OrigI(i)).Group
                TextArr(i) = XYData(OrigI(i)).Text
            Next i

            BoxPlot.Box.N = BoxPlot.PD.N
            BoxPlot.Box.NumGroups = BoxPlot.PD.NumGroups
            BoxPlot.Box.NumGroupsActive = BoxPlot.Box.NumGroups
            BoxPlot.Box.GroupStart = 1

            '   Fill Placeholders for Fivenumber Summary - Not Used 
            ReDim FNSummary(BoxPlot.Box.NumGroupsActive)
            ' FNSummary is sized for every active group, but unlike PrepareBoxData its entries
            ' keep their default values before ComputeSingleValueStats receives them.
            Call ComputeSingleValueStats(BoxPlot.Box, XArr, XYULimArr, XYLLimArr, OrigI, GroupArr, BoxPlot.ErrBar, FNSummary)

        End Sub
        '    **************************************************************************
        'Purpose: Subroutine computes the density trace for each group and normalizes it
        '    *******************************************************************************************************
        Public Sub CalculateDensity(ByRef BoxPlot As BoxPlotStructure, ByVal XYData() As ScatterPlots.PlotArrayType, ByRef XArr() As Double, _
            ByRef OrigI() As Integer, ByRef GroupArr() As Integer, ByRef Density As ScatterPlots.DensityTraceType, _
            ByRef DensityArr(,) As CategoryModels.DensityPoint, ByRef FNSummary() As ScatterPlots.FiveNumberSummaryType)

            ' IntWidthMethod 0 yields a zero percentage, and any other value uses the configured
            ' percent-of-range width.
            If BoxPlot.Density.IntWidthMethod = 0 Then
                Density.DensityPercent = 0
            Else
                Density.DensityPercent = BoxPlot.Density.IntWidthPctRange
            End If
            Density.NumDensities = BoxPlot.Density.NumCalcPoints
            ' The trace spans the numeric axis's reference range rather than the data's own
            ' minimum and maximum.
            Density.XMax = BoxPlot.Axis(BoxPlot.Meta.LoNum).Ref.Maximum
            Density.XMin = BoxPlot.Axis(BoxPlot.Meta.LoNum).Ref.Minimum

            'how wide should window be
            Density.Wide = (Density.XMax - Density.XMin) / 10
            ' The window width set above is one tenth of that range; for example, 0..50 gives 5.
            ' DensityArr starts as a 0..1 by 0..1 array so callers still receive an array when
            ' traces are off.
            ReDim DensityArr(1, 1) 'change if traces are used

            ' Leaving here keeps the placeholder array and skips both the trace computation and
            ' the normalization.
            If BoxPlot.Density.ShowDensity = 0 Then Exit Sub 'no density traces requested
            ' The trace results are indexed as (group, point), with groups 1..NumGroups and points
            ' 1..NumDensities.
            Call DensityCalculator.Density_Trace(BoxPlot.PD.N, BoxPlot.PD.NumGroups, XArr, OrigI, GroupArr, DensityArr, Density)

            'now normalize traces by dividing each trace by its largest value
            Dim NumRow, J As Integer
            Dim MaxY As Double
            ' Each trace is scaled so its own peak becomes 1. For example, values 0.1, 0.4 and 0.2
            ' have a peak of 0.4 and become 0.25, 1 and 0.5.
            For NumRow = 1 To BoxPlot.PD.NumGroups
                'Find the maximum value of the trace.
                MaxY = 0
                ' MaxY starts at 0, so a trace with no positive value keeps MaxY at 0 and is left
                ' unscaled, which avoids a division by zero.
                For J = 1 To Density.NumDensities
                    If DensityArr(NumRow, J).Density > MaxY Then MaxY = DensityArr(NumRow, J).Density
                Next J
                'Divide all trace values by the maximum value to normalize this trace.
                If MaxY > 0 Then
                    For J = 1 To Density.NumDensities
                        DensityArr(NumRow, J).Density = DensityArr(NumRow, J).Density / MaxY
                    Next J
                End If
            Next NumRow

        End Sub
        '    *******************************************************************************************************

        Public Sub CheckAxisRef(ByRef AxisParms As ScatterPlots.AxisParmsType, ByRef PlotG As System.Drawing.Graphics)


            If (AxisParms.Ref.Type = 0) Then Exit Sub



        End Sub

        '    *******************************************************************************************************
        'Purpose: Subroutine To add extra symbols to the data plot
        '    *******************************************************************************************************
        Public Sub DrawExtraSymbols(ByVal BoxPlot As BoxPlotStructure, ByRef PlotG As System.Drawing.Graphics)

            Dim i, j, k As Integer
            Dim PlotY, PlotX As Single
            Dim Y, X As Double

            For i = 1 To BoxPlot.ExtraSymbols.NumRefs
                With BoxPlot.ExtraSymbols.Ref(i)
                    If .Active <> 0 Then
                        .Valid = 0
                        ' A reference counts as valid only when both locations are numeric;
                        ' anything else is skipped by the test below.
                        If IsNumeric(.LocationX) Then If IsNumeric(.LocationY) Then .Valid = 1
                        If .Valid <> 0 Then
                            ' Axis indices 0 and 2 swap with rotation so the X location is scaled
                            ' on the axis that runs horizontally in the current layout.
                            If BoxPlot.Meta.Rotated Then
                                j = 0 : k = 2 'x,y
                            Else
                                j = 2 : k = 0 'y,x
                            End If
                            With BoxPlot.Axis(j)
                                X = AxisUtil.AxisScale(CDbl(BoxPlot.ExtraSymbols.Ref(i).LocationX), .Scale, .LogBaseId)
                                ' The scaled value is passed as both of the first two arguments,
                                ' and the axis intercept and slope convert it into a drawing
                                ' coordinate.
                                PlotX = PlotMath.PointToPlotCoord(X, X, .Intercept, .Slope)
                            End With
                            With BoxPlot.Axis(k)
                                Y = AxisUtil.AxisScale(CDbl(BoxPlot.ExtraSymbols.Ref(i).LocationY), .Scale, .LogBaseId)
                                PlotY = PlotMath.PointToPlotCoord(Y, Y, .Intercept, .Slope)
                            End With
                            ' For a rotated plot the coordinates are swapped back when drawing,
                            ' and each symbol uses the style of its ExtraSymbols group.
                            If BoxPlot.Meta.Rotated Then
                                PlotShapeDrawer.PlotFill_DataSymbol(BoxPlot.ExtraSymbols.Group(i), PlotY, PlotX, PlotG)
                            Else
                                PlotShapeDrawer.PlotFill_DataSymbol(BoxPlot.ExtraSymbols.Group(i), PlotX, PlotY, PlotG)
                            End If
                        End If
                    End If
                End With
            Next i
        End Sub
        '    *******************************************************************************************************
    End Module
End Namespace
