' Builds plot inputs and renders plots for reports. The histogram and probability-plot routines
' copy 1-based caller arrays into single-group ScatterPlots point records and hand them, with a
' parameter record, to builder routines. The cluster routine draws a dendrogram straight into a
' metafile and returns that file's name. Interactive histogram editing runs the active document's
' HistogramFrm as a modal dialog. Long probability-plot loads report progress into a RichTextBox
' that is read from and written back to the late-bound vp object.
Namespace Reporting
Module PlotRenderer

    Friend Sub InitPlotArguments(ByRef QPw As PlotWriter.ChartState, ByRef PrintFlag As Integer, ByRef PaperSize As Integer, ByRef LineArray As ScatterPlots.LinePlotLineDataType(), ByRef TextArray As ScatterPlots.LabelSubstitutesType, ByRef ro As Integer, ByRef co As Integer, ByRef pc As Integer, ByRef Outlist() As String, ByRef PageOut() As ReportTypes.CellRecord, ByRef Nfrm As FENBEFEN.PanelFrm)


    End Sub

    ''' <summary>
    ''' Fills a one-group histogram record from ColV(1..NumColV) and adds a new metafile name to the
    ''' caller's list. It optionally lets the user edit through the histogram form, then initialises
    ''' the histogram command with the record, the points and InString. When NumColV is zero or
    ''' negative nothing happens and NumMetaFiles is unchanged.
    ''' </summary>
    Public Sub CreateHistogram(ByVal XGridValues As String, ByRef InString As String, ByVal EditInteractive As Integer, PlotSubType As Integer, ByRef NumMetaFiles As Integer, ByRef MetaFileNames() As String, ByRef NumColV As Integer, ByRef ColV() As Double, ByVal ColVLetter As String, ByRef Screen As String, ByRef vp As Object)
        Dim FreqSp As ScatterPlots.SpInParmsType
        Dim XYData() As ScatterPlots.PlotArrayType
        Dim i As Integer
        Dim objHistogram As FENBEFEN.HistogramFrm

        If NumColV <= 0 Then
            Exit Sub
        End If

        'Set up FreqSp and XYData for HistogramFrm
        FreqSp.Labels.T = ColVLetter
        FreqSp.Labels.X = Screen
        FreqSp.Labels.XVar = Screen
        FreqSp.NumGroups = 1
        FreqSp.NumRows = NumColV
        ' XYData and ColV are used 1-based: ReDim gives indexes 0..NumColV and slot 0 stays
        ' unused, so ColV needs at least NumColV+1 elements.
        ReDim XYData(NumColV)
        ReDim FreqSp.GroupName(FreqSp.NumGroups)
        For i = 1 To NumColV
            XYData(i).Group = 1
            XYData(i).X = ColV(i)
        Next i


        ' The count is raised first, then ReDim Preserve keeps the earlier names and the new name
        ' lands at the new last index; with 2 names already held, this one goes to slot 3.
        NumMetaFiles = NumMetaFiles + 1
        ReDim Preserve MetaFileNames(NumMetaFiles)
        MetaFileNames(NumMetaFiles) = FileHelper.BuildFileName(StringTable.GetString(161601), StringTable.GetString(566434))

        FreqSp.MetaFileName = MetaFileNames(NumMetaFiles)
        FreqSp.EditInteractive = EditInteractive
        FreqSp.Formtype = FENBEFEN.Enums._FormType.HistogramFrm
        FreqSp.PlotSubType = PlotSubType
        FreqSp.XGridValues = XGridValues

        ' The dialog runs only when editing is requested and the report is not in batch mode;
        ' otherwise the record goes straight to initialisation below.
        If FreqSp.EditInteractive <> 0 And Not ReportSettings.IsBatchMode Then
            AppContext.ActiveDocument.HistogramFrm.InitMode = 1
            objHistogram = AppContext.ActiveDocument.HistogramFrm
            ' The form is given Clone results of the record and the points, while the final call
            ' uses the local FreqSp and XYData. Only InString is read back from the form, and only
            ' when the dialog was not cancelled.
            objHistogram.ScatterBase.SPL = CType(FreqSp.Clone(), ScatterPlots.SpInParmsType)
            objHistogram.ScatterBase.SPL.GraphicsInitType = 2
            objHistogram.ScatterBase.InString = InString
            objHistogram.ScatterBase.XYData = DirectCast(XYData.Clone(), ScatterPlots.PlotArrayType())

            Dim DR As System.Windows.Forms.DialogResult = AppContext.ActiveDocument.HistogramFrm.ShowDialog()

            If Not (AppContext.ActiveDocument.HistogramFrm.Cancel) Then
                InString = objHistogram.ScatterBase.InString
            End If
            ' The form is disposed after every interactive run, cancelled or not.
            AppContext.ActiveDocument.HistogramFrm.Dispose()
        End If

        HistogramDefinitions.CmdInitInitialize(FreqSp, XYData, InString)
    End Sub
    ''' <summary>
    ''' Maps a plot subtype code to a string-table label. Codes 5 and 6 embed GridVal between two
    ''' strings; code 6 uses twice GridVal converted by CInt, which rounds half to even, so GridVal
    ''' 1.25 gives 2 and 1.3 gives 3. Codes outside 1..8 return an empty string.
    ''' </summary>
    Public Function GetAxisLabel(PlotSubType As Integer, GridVal As Double) As String
        Dim Wid As String = ""
        Select Case PlotSubType
            Case 6
                Wid = StringTable.GetString(570689) & CInt(GridVal * 2.0).ToString & StringTable.GetString(36888)
            Case 1
                Wid = StringTable.GetString(202358)
            Case 2
                Wid = StringTable.GetString(363273)
            Case 4
                Wid = StringTable.GetString(570712)
            Case 5
                Wid = StringTable.GetString(570735) & GridVal.ToString & StringTable.GetString(36888)
            Case 7
                Wid = StringTable.GetString(570748)
            Case 3
                Wid = StringTable.GetString(570771)
            Case 8
                Wid = StringTable.GetString(570786)
        End Select
        Return Wid

    End Function

    ''' <summary>
    ''' Builds a one-group probability-plot record and point array from XArray(1..NumBVRows) and
    ''' passes them, with the caller's metafile list and vp, to ProbPlotBuilder.CmdProbPlotInit. The
    ''' distribution label comes from GetAxisLabel with ProbPlotDist and ApproxRadius, so the
    ''' optional defaults select code 1.
    ''' </summary>
    Public Sub CreateProbPlot(ByRef SPL As ReportTypes.CellRecord, ByRef EditSettings As ReportTypes.CellRecord, ByVal ITimes2Screen As Integer, ByRef NumMetaFiles As Integer, ByRef MetaFileNames() As String, ByRef NumBVRows As Integer, ByRef XArray() As Double, ByRef StrVarYPtr As String, ByRef vp As Object, Optional ByVal ProbPlotDist As Integer = 1, Optional ByRef ApproxRadius As Double = 0.0#)
        Dim SSPL As ScatterPlots.SpInParmsType
        Dim XYData() As ScatterPlots.PlotArrayType

        SSPL.Formtype = FENBEFEN.Enums._FormType.ProbPlotFrm
        SSPL.NumRows = NumBVRows
        SSPL.NumGroups = 1
        ReDim SSPL.GroupName(1)
        SSPL.GroupName(1) = StringTable.GetString(570807)
        ' Interactive editing is taken from the first value of EditSettings, while the plot choice
        ' passed at the end comes from SPL.Values(0) and SPL.ProbPlotType.
        SSPL.EditInteractive = EditSettings.Values(0)
        SSPL.ShowRadiusPct = SPL.ShowRadiusPct
        SSPL.ShowNoInt = SPL.ShowNoInt
        SSPL.ShowAlpha = SPL.ShowAlpha
        SSPL.VariableLabels = ITimes2Screen
        SSPL.Labels.X = StringTable.GetString(570832)
        SSPL.Labels.Y = StrVarYPtr
        SSPL.Labels.Z = ""
        SSPL.Labels.G = StringTable.GetString(111410)
        SSPL.Labels.T = StringTable.GetString(570867)
        SSPL.Labels.T1 = ""
        SSPL.Labels.T2 = ""
        SSPL.Labels.D = GetAxisLabel(ProbPlotDist, ApproxRadius)

        ReDim XYData(NumBVRows)

        ' Points are 1-based and both X and Y take the same input value, so XArray needs at least
        ' NumBVRows+1 elements.
        For CurRow As Integer = 1 To NumBVRows ' Get data for current row
            ' On every 1000th row the UI is pumped and a progress line with the row number is
            ' appended to the RichTextBox read from vp through a late-bound property, which is
            ' then written back through the same property. With 2500 rows this happens at rows
            ' 1000 and 2000.
            If (CurRow Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                Dim PrintBox As RichTextBox = CType(CallByName(vp, StringTable.GetString(43708), CallType.Get), RichTextBox)
                NoteWriter.AppendText(PrintBox, StringTable.GetString(570922) & CurRow)
                CallByName(vp, StringTable.GetString(43708), CallType.Set, PrintBox)
            End If
            XYData(CurRow).Text = StringTable.GetString(50054)
            XYData(CurRow).X = XArray(CurRow)
            XYData(CurRow).Y = XArray(CurRow)
            XYData(CurRow).Group = 1
        Next CurRow
        ' A final pump lets pending UI work run before the plot is built.
        ProgressReporter.DoEvents()

        ProbPlotBuilder.CmdProbPlotInit(SSPL, XYData, NumMetaFiles, MetaFileNames, SPL.Values(0), SPL.ProbPlotType, vp)
    End Sub
    Public Function GetScatterTitle(ByRef RotateFlag As Integer, ByRef ClusterOb() As ReportTypes.CellRecord,
                    ByRef SPL As ReportTypes.ScatPlotInType, ByRef ScatPlot As ScatterPlots.ScatterPlotType, ByRef ClusObCenterDim As Integer, ByRef ClusterCenters(,) As Double, ByRef NumPoints() As Integer, ByRef VarLabels() As String, ByRef AddString As String, ByRef ExtraText As String, ByRef XF As Double, ByRef YF As Double, ByRef vp As Object) As String

    End Function

    ''' <summary>
    ''' Draws a dendrogram for the rows XStart..XStop into a metafile and returns the metafile's
    ''' file name. Row i of ClusterCenters holds the observation numbers of merge i, and its last
    ''' merge row gives the leaf display order. NullNum(i) is the height of merge i. Heights are
    ''' drawn as negative X, so the tree grows leftward from an axis ending at zero, with leaf
    ''' labels printed right of the plot area.
    ''' </summary>
    Public Function BuildClusterPlot(ByRef ClusFrmPtr As ClusterModel.ClusterType,
                            ByRef SPL As ScatterPlots.ScatterPlotType, ByRef SPIN As ReportTypes.ScatPlotInType, ByRef Setup() As ReportTypes.CellRecord, ByRef NullNum() As Double, ByRef ClusterCenters(,) As Integer, ByRef ClusDataObNum() As Integer, ByRef ClusObVarInd() As Integer,
                            ByRef ClusObLabels() As String) As String
        Dim DeviceNum, FontFlag As Integer
        Dim Title As String
        Dim k As Object
        Dim MetaHandle As Integer
        Dim FontName As String
        Dim ScaleFont As ScatterPlots.FontType
        Dim ScatterArray() As ScatterPlots.ScatterPlotType
        Dim ss As ScatterPlots.SPSubsType
        Dim SymbolCount As Integer
        Dim AxisSettings As ReportTypes.AxisSettingsType
        Dim LowPt, HighPt As Double
        Dim MidPt As Double
        Dim LabelText As String
        Dim OutOfRange As Integer
        Dim LinePtr() As ScatterPlots.LineType
        Dim DrawFlag, GroupNum, ii As Integer
        Dim sSymbols() As ScatterPlots.SymType
        Dim LowRow, HighRow, MidRow, i As Integer
        Dim LabelOffset As Double
        Dim Fraction As Double
        Dim Pos As Integer
        Dim NodeHeight, LowHeight, HighHeight, MaxHeight, MinHeight, RowScale As Double
        ' NumRows observations give NumRows-1 merges; the work arrays below are indexed
        ' 1..NumRows.
        Dim NumMerges As Integer = ClusFrmPtr.NumRows - 1
        Dim Target As Double
        Dim FileName As String
        Dim YLow, YHigh As Integer
        Dim MidVal As Double
        Dim XMinVal, XMaxVal As Double
        Dim YTitle, XTitle As String
        Dim NodeX, LowX, HighX As Integer
        Dim YMaxVal, YMinVal As Double
        Dim LowH, HighH As Double
        Dim HighPoints(ClusFrmPtr.NumRows) As Object
        Dim LowHeights(ClusFrmPtr.NumRows) As Object
        Dim HighHeights(ClusFrmPtr.NumRows) As Object
        Dim Points(ClusFrmPtr.NumRows) As Object
        Dim Heights(ClusFrmPtr.NumRows) As Object
        Dim RowOrder(ClusFrmPtr.NumRows) As Object
        Dim Merge(NumMerges, ClusFrmPtr.NumRows + 1) As Object

        ' When the whole range is shown, rows map one to one; otherwise RowScale stretches the
        ' visible slice to fill RowsPerPlot rows. For example, XStart 11, XStop 30 and RowsPerPlot
        ' 10 give RowScale 2 and a row count of 10 for the offset below.
        If ClusFrmPtr.XStart = 1 And ClusFrmPtr.XStop = ClusFrmPtr.NumRows Then
            RowScale = 1.0
            LabelOffset = ClusFrmPtr.XStop - ClusFrmPtr.XStart + 1
        Else
            RowScale = (ClusFrmPtr.XStop - ClusFrmPtr.XStart + 1) / ClusFrmPtr.RowsPerPlot
            LabelOffset = ClusFrmPtr.RowsPerPlot
        End If

        ' The row count becomes a label offset in row units, smaller for fewer rows: 10 rows give
        ' 0.15, 12 rows give 0.2, and more than 30 give 0.5.
        Select Case LabelOffset
            Case 1 To 3
                LabelOffset = 0.05
            Case 4 To 5
                LabelOffset = 0.1
            Case 6 To 10
                LabelOffset = 0.15
            Case 11 To 17
                LabelOffset = 0.2
            Case 18 To 30
                LabelOffset = 0.4
            Case Else
                LabelOffset = 0.5
        End Select

        For i = 1 To NumMerges
            For k = 1 To ClusFrmPtr.NumRows
                Merge(i, CInt(k)) = ClusterCenters(i, CInt(k))
            Next k
        Next i

        ' Leaves start at height 0. The last merge row lists the observations in display order:
        ' Points maps an observation number to its display position, and RowOrder maps a position
        ' back to its observation. If that row is 3,1,2, then Points(3)=1, Points(1)=2 and
        ' RowOrder(1)=3.
        For k = 1 To ClusFrmPtr.NumRows
            Heights(CInt(k)) = 0
            Points(CInt(Merge(NumMerges, CInt(k)))) = k
            RowOrder(CInt(k)) = Merge(NumMerges, CInt(k))
        Next k

        ' The first ClusDataObNum(i) entries of each merge row are rewritten from observation
        ' numbers to display positions.
        For i = 1 To NumMerges
            For k = 1 To ClusDataObNum(i)
                Merge(i, CInt(k)) = Points(CInt(Merge(i, CInt(k))))
            Next k
        Next i

        ' Merges are handled in order; each takes the first two entries of its row as the
        ' positions of the two joined parts, which may be midpoints left by earlier merges.
        For i = 1 To NumMerges
            LowPt = CDbl(Merge(i, 1))
            HighPt = CDbl(Merge(i, 2))
            ' Positions are rounded to the nearest row, with .5 going up, to find the height
            ' stored there; for example, 2.5 reads Heights(3).
            Fraction = LowPt - Int(LowPt)
            If Fraction < 0.5 Then
                LowRow = CInt(Int(LowPt))
            Else
                LowRow = CInt(Int(LowPt) + 1)
            End If
            Fraction = HighPt - Int(HighPt)
            If Fraction < 0.5 Then
                HighRow = CInt(Int(HighPt))
            Else
                HighRow = CInt(Int(HighPt) + 1)
            End If
            LowH = CDbl(Heights(LowRow))
            HighH = CDbl(Heights(HighRow))
            ' From here on Points holds each merge's low position; its observation-to-position map
            ' was used up by the rewrite above.
            Points(i) = LowPt
            HighPoints(i) = HighPt
            LowHeights(i) = Heights(LowRow)
            HighHeights(i) = Heights(HighRow)
            MidPt = (LowPt + HighPt) / 2
            Fraction = MidPt - Int(MidPt)
            If Fraction < 0.5 Then
                MidRow = CInt(Int(MidPt))
            Else
                MidRow = CInt(Int(MidPt) + 1)
            End If
            ' The merge height is stored at the rounded midpoint, so a later merge that refers to
            ' this cluster by its midpoint finds this height.
            Heights(MidRow) = NullNum(i)
            ' In every merge row, the first match of LowPt among the first ClusDataObNum-1 entries
            ' becomes the midpoint, and the entry after it is dropped by shifting the rest left,
            ' so the joined pair becomes one entry. A row 2,3,5 merged at 2 and 3 becomes 2.5,5,5.
            For k = 1 To NumMerges
                Target = LowPt
                Pos = 0
                Do
                    Pos = Pos + 1
                    If Merge(CInt(k), Pos) = Target Then
                        Merge(CInt(k), Pos) = (LowPt + HighPt) / 2
                        For ii = Pos + 1 To ClusDataObNum(CInt(k)) - 1
                            Merge(CInt(k), ii) = Merge(CInt(k), ii + 1)
                        Next ii
                        Exit Do
                    End If
                Loop While Pos < ClusDataObNum(CInt(k)) - 1
            Next k
        Next i

        ReDim ScatterArray(1)
        ScatterArray(1) = SPL
        ScatterArray(1).PD.DataLabelVar = 0
        YTitle = ""
        XTitle = ""
        MaxHeight = 0
        ' MaxHeight, the largest merge height, sets the X extent; MinHeight tracks the smallest
        ' positive height.
        MinHeight = NullNum(1)
        For i = 1 To NumMerges
            If MaxHeight < NullNum(i) Then
                MaxHeight = NullNum(i)
            End If
            If NullNum(i) > 0 AndAlso MinHeight > NullNum(i) Then
                MinHeight = NullNum(i)
            End If
        Next i
        ' These values are written to the shared ReportSettings and are not restored afterwards.
        ReportSettings.TextDefaults.Size = 10
        ReportSettings.PageMargins.Bottom = 10000
        ReportSettings.PageMargins.RightEdge = 12000
        AxisSettings.XAxisTitle = XTitle
        AxisSettings.YAxisTitle = YTitle
        AxisSettings.PlotTitle = Title
        PlotBuilder.SetupPlot(1, ScatterArray, SPIN, Setup, AxisSettings)
        PlotBuilder.SetupPlot(1, ScatterArray, SPIN, Setup, AxisSettings)
        XMinVal = 0
        ' Heights are negated so the axis runs from -MaxHeight to 0; after scaling, XMax is
        ' clamped to 0 so leaves at height 0 sit on the right edge.
        XMaxVal = -MaxHeight
        ' One spare row on each side of the shown range keeps the end leaves off the axis.
        YMinVal = ClusFrmPtr.XStart - 1
        YMaxVal = ClusFrmPtr.XStop + 1
        ScatterArray(1).ConnLine.Active = -1
        ScatterArray(1).Meta.ShowLegend = 1
        ScatterArray(1).Meta.LegendLength = ClusFrmPtr.Rightspace
        If ScatterArray(1).PD.NumGroups = 0 Then
            ScatterArray(1).PD.NumGroups = 1
        End If
        ReDim sSymbols(ScatterArray(1).PD.NumGroups)
        For GroupNum = 1 To ScatterArray(1).PD.NumGroups
            ii = GroupNum
            Do While ii > 15
                ii = ii - 15
            Loop
            AxisDrawer.AssignGroupSymbol(ScatterArray(1))
        Next GroupNum
        AxisDrawer.SetSymbols(ScatterArray(1), sSymbols)
        IndexHelper.ScaleAxis(XMaxVal, XMinVal, ScatterArray(1).PD.XMin, ScatterArray(1).PD.XMax, 0)
        If ScatterArray(1).PD.XMax > 0 Then
            ScatterArray(1).PD.XMax = 0
        End If
        ScatterArray(1).PD.YMin = YMinVal
        ScatterArray(1).PD.YMax = YMaxVal
        ProgressReporter.DoEvents()
        AxisDrawer.OpenPlot(DeviceNum, ScatterArray(1), sSymbols, ScaleFont, SymbolCount, FontName)
        AxisDrawer.SetMargins(ScatterArray(1), ss)
        AxisDrawer.DrawAxes(DeviceNum, ScatterArray(1))
        AxisDrawer.DrawAxisLabels(DeviceNum, ScatterArray(1))
        AxisDrawer.DrawLegend(ScatterArray(1), sSymbols, SymbolCount)
        ' Xfactor and Yfactor turn data units into device units across the axis box; a Y value
        ' maps to (value-YMin)*Yfactor+AxisLoc(3), and RowScale stretches this below.
        ScatterArray(1).Xfactor = 1 / (ScatterArray(1).PD.XMax - ScatterArray(1).PD.XMin) * (ScatterArray(1).Meta.AxisLoc(1) - ScatterArray(1).Meta.AxisLoc(0))
        ScatterArray(1).Yfactor = 1 / (ScatterArray(1).PD.YMax - ScatterArray(1).PD.YMin) * (ScatterArray(1).Meta.AxisLoc(2) - ScatterArray(1).Meta.AxisLoc(3))
        ScatterArray(1).Labs.DataPoint.Font.Angle = 0
        ScatterArray(1).Labs.DataPoint.Font.FontName = ReportSettings.TextDefaults.FontName
        AxisDrawer.SetFont(ScatterArray(1).Labs.DataPoint.Font, FontFlag)
        DrawFlag = -1
        ReportSettings.LineCount = 0
        ReDim LinePtr(1)
        PlotMath.DrawConnectLines(ScatterArray(1).ConnLine, LinePtr, ScatterArray(1).PD.NumGroups, ScatterArray(1), sSymbols)
        ProgressReporter.DoEvents()
        ReportSettings.LineCount = 0
        ' Each merge is drawn as a bracket: a horizontal arm from each child's height to the node
        ' height at that child's row, and a vertical line at the node joining the two rows. Merges
        ' lying wholly outside the visible rows are skipped.
        For i = 1 To NumMerges
            LowPt = CDbl(Points(i))
            HighPt = CDbl(HighPoints(i))
            OutOfRange = 0
            If HighPt < ClusFrmPtr.XStart Then
                OutOfRange = 1
            End If
            If LowPt > ClusFrmPtr.XStop Then
                OutOfRange = 1
            End If
            If OutOfRange = 0 Then
                YLow = CInt(RowScale * (LowPt - ScatterArray(1).PD.YMin) * ScatterArray(1).Yfactor + ScatterArray(1).Meta.AxisLoc(3))
                YHigh = CInt(RowScale * (HighPt - ScatterArray(1).PD.YMin) * ScatterArray(1).Yfactor + ScatterArray(1).Meta.AxisLoc(3))
                NodeHeight = -NullNum(i)
                LowHeight = CDbl(-LowHeights(i))
                HighHeight = CDbl(-HighHeights(i))
                NodeX = CInt((NodeHeight - ScatterArray(1).PD.XMin) * ScatterArray(1).Xfactor + ScatterArray(1).Meta.AxisLoc(0))
                LowX = CInt((LowHeight - ScatterArray(1).PD.XMin) * ScatterArray(1).Xfactor + ScatterArray(1).Meta.AxisLoc(0))
                HighX = CInt((HighHeight - ScatterArray(1).PD.XMin) * ScatterArray(1).Xfactor + ScatterArray(1).Meta.AxisLoc(0))
                If LowPt >= ClusFrmPtr.XStart Then
                    LinePtr(1).X0 = LowX
                    LinePtr(1).Y0 = YLow
                    LinePtr(1).X1 = NodeX
                    LinePtr(1).Y1 = YLow
                    PlotMath.DrawConnectLines(ScatterArray(1).ConnLine, LinePtr, 1, ScatterArray(1), sSymbols)
                End If
                If HighPt <= ClusFrmPtr.XStop Then
                    LinePtr(1).X0 = NodeX
                    LinePtr(1).Y0 = YHigh
                    LinePtr(1).X1 = HighX
                    LinePtr(1).Y1 = YHigh
                    PlotMath.DrawConnectLines(ScatterArray(1).ConnLine, LinePtr, 1, ScatterArray(1), sSymbols)
                End If
                ' When one end of the bracket lies outside the visible rows, that arm was skipped
                ' and the vertical line is clipped to the axis edge AxisLoc(3) or AxisLoc(2). With
                ' XStart 11, a merge of rows 9 and 14 runs from AxisLoc(3) to row 14's position.
                If LowPt < ClusFrmPtr.XStart Then
                    If HighPt <= ClusFrmPtr.XStop Then
                        YLow = ScatterArray(1).Meta.AxisLoc(3)
                    Else
                        YLow = ScatterArray(1).Meta.AxisLoc(3)
                        YHigh = ScatterArray(1).Meta.AxisLoc(2)
                    End If
                ElseIf HighPt > ClusFrmPtr.XStop Then
                    YHigh = ScatterArray(1).Meta.AxisLoc(2)
                End If
                LinePtr(1).X0 = NodeX
                LinePtr(1).Y0 = YLow
                LinePtr(1).X1 = NodeX
                LinePtr(1).Y1 = YHigh
                PlotMath.DrawConnectLines(ScatterArray(1).ConnLine, LinePtr, 1, ScatterArray(1), sSymbols)
            End If
        Next i
        ' LowPt and HighPt still hold the last merge, the root, so this draws the root's stem from
        ' the maximum height to the left axis edge when its midpoint is in view.
        MidVal = (LowPt + HighPt) / 2
        If MidVal >= ClusFrmPtr.XStart And MidVal <= ClusFrmPtr.XStop Then
            YLow = CInt(RowScale * (MidVal - ScatterArray(1).PD.YMin) * ScatterArray(1).Yfactor + ScatterArray(1).Meta.AxisLoc(3))
            LowX = ScatterArray(1).Meta.AxisLoc(0)
            NodeX = CInt((-MaxHeight - ScatterArray(1).PD.XMin) * ScatterArray(1).Xfactor + ScatterArray(1).Meta.AxisLoc(0))
            LinePtr(1).X0 = NodeX
            LinePtr(1).Y0 = YLow
            LinePtr(1).X1 = LowX
            LinePtr(1).Y1 = YLow
            PlotMath.DrawConnectLines(ScatterArray(1).ConnLine, LinePtr, 1, ScatterArray(1), sSymbols)
        End If
        ProgressReporter.DoEvents()
        ' One label per visible position names the observation found through RowOrder, placed 100
        ' device units right of the plot; NodeX here holds a vertical position shifted by
        ' LabelOffset rows.
        For i = ClusFrmPtr.XStart To ClusFrmPtr.XStop
            LabelText = ClusObLabels(ClusObVarInd(CInt(RowOrder(i))))
            NodeX = CInt(RowScale * (i + LabelOffset - ScatterArray(1).PD.YMin) * ScatterArray(1).Yfactor + ScatterArray(1).Meta.AxisLoc(3))
            AxisUtil.PrintText(DeviceNum, LabelText, ScatterArray(1).Meta.AxisLoc(1) + 100, NodeX, ScatterArray(1).Labs.DataPoint.Color, FontFlag, 0, 0)
        Next i
        ' The LabelName heading is printed one row beyond XStop.
        NodeX = CInt(RowScale * (ClusFrmPtr.XStop + 1 + LabelOffset - ScatterArray(1).PD.YMin) * ScatterArray(1).Yfactor + ScatterArray(1).Meta.AxisLoc(3))
        AxisUtil.PrintText(DeviceNum, ClusFrmPtr.LabelName, ScatterArray(1).Meta.AxisLoc(1) + 100, NodeX, ScatterArray(1).Labs.DataPoint.Color, FontFlag, 0, 0)
        ' The plot is closed into a metafile handle, saved under a newly built file name at the
        ' requested picture size, and the handle is released before the name is returned.
        AxisDrawer.ClosePlot(2, DeviceNum, MetaHandle, ScatterArray(1).Meta.RightEdge, ScatterArray(1).Meta.Bottom, FontName)
        FileName = FileHelper.BuildFileName(StringTable.GetString(570933), StringTable.GetString(568059))
        AxisDrawer.SaveMetaFile(MetaHandle, FileName, SPIN.PictureSizeFlag)
        AxisDrawer.ReleaseMetaFile(MetaHandle)
        Return FileName
    End Function

    Public Function GetPlotFileName(ByRef SPIN As ReportTypes.ScatPlotInType, ByRef Setup() As ReportTypes.CellRecord, ByRef PlotNum As Integer, ByRef ScatPlots() As ScatterPlots.ScatterPlotType, ByRef NumScatPlots As Integer, ByRef Title As String, ByRef SubTitle As String, ByRef Extension As String, ByRef PlotType As Integer) As String

    End Function
End Module
End Namespace
