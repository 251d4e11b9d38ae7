' Fills every setting of the box-plot structure with starting values in a single call, choosing
' among them by plot type, factor count, input-data kind and form handle. Initialize stores the
' handle and input kind, then calls InitializeReadVariablesFromOptions before any branch on
' PlotType or NumFactors, so whatever that call sets is in place for those branches. It sizes each
' array it later indexes (axes, grid lines, box sides, order lists, extra lines and legend
' entries) and then fills it. Helper routines supply defaults for sub-objects first, and targeted
' assignments follow them, so moving a helper call below its overrides would undo those overrides.
Imports FENBEFEN

Namespace Reporting
Partial Friend Module BoxPlotRendering

    Partial Public Structure BoxPlotStructure

#Region " Read/Write "

        ''' <summary>
        ''' iHandle is kept in Formtype and drives the orientation choice and the percentile legend
        ''' texts. ProcInputType selects the error-bar style, titles, legend texts and reference
        ''' grid line. Version is stamped as 1 before anything else.
        ''' </summary>
        Friend Sub Initialize(ByVal iHandle As Int32, ByVal ProcInputType As Enums._ProcDataInputType)
            Version = 1
            Dim i As Int32
            Dim j As Int32
            ' Kept in the field as well as the parameter. The orientation block reads the field
            ' and the other blocks read the parameter, so both must hold the same value from here
            ' on.
            ProcDataInputType = ProcInputType
            Formtype = iHandle
            ' Runs before the first Select on PlotType, so every later branch sees the values it
            ' leaves behind.
            Call InitializeReadVariablesFromOptions()

            '*************************************************
            'LEGEND
            '*************************************************
            Select Case PlotType
                ' For this plot kind both legends are on, and group entries show only with more
                ' than one factor. For example, NumFactors = 1 gives ShowGroups = 0 and NumFactors
                ' = 2 gives 1.
                Case PlotKind.Sixth
                    Legend.ShowGroups = If(NumFactors = 1, 0, 1)
                    Legend.Active = 1
                    LegendBP.Active = 1
                ' For every other kind, group entries are always shown and the main legend is
                ' active only with more than one factor. The box-plot legend is switched off.
                Case Else
                    Legend.ShowGroups = 1
                    Legend.Active = If(NumFactors = 1, 0, 1)
                    LegendBP.Active = 0
            End Select
            '*************************************************
            'END LEGEND
            '*************************************************

            '*************************************************
            'AXES
            '*************************************************
            Call ReDim_OrientationAxes(3, Axis)
            ' Upper bound 1 gives indexes 0 and 1. Index 0 is set up as the vertical grid line and
            ' index 1 as the horizontal one further down, so both arrays must exist before those
            ' With blocks.
            ReDim GridLine1(1)
            ReDim GridLine2(1)

            ' Two box sides, 0 and 1. Each later gets its own fill colour, border, crossbar,
            ' whisker, connector lines and outlier symbols.
            ReDim Box.Side(1)
            '*************************************************
            'END AXES
            '*************************************************

            '*************************************************
            'Labels
            '*************************************************
            Call Legend.Reset()
            ' These resets come before the legend and label fields are assigned below, so the
            ' values written afterwards are the ones that remain.
            Call Labs.Reset()
            '*************************************************
            'End Labels
            '*************************************************

            Call PD.Reset()
            Call Meta.Reset()
            ' Ex is left with no custom settings, and its group counts depend on the factor count
            ' and input kind.
            Ex.Version = 0
            Ex.Custom = 0 '  0=No Custom Settings 1=Using Custom Settings
            ' One factor gives 4 groups, or 1 group for the single-difference input, each with 1
            ' subgroup. More factors give 2 groups of 3 subgroups.
            If NumFactors = 1 Then
                If ProcInputType = Enums._ProcDataInputType.DiffsPlot1 Then
                    Ex.NumGroups = 1
                Else
                    Ex.NumGroups = 4
                End If

                Ex.NumSubGroups = 1
            Else
                Ex.NumGroups = 2
                Ex.NumSubGroups = 3
            End If
            ' The default value range runs from 0 to 100.
            Ex.YMin = 0
            Ex.YMax = 100
            '*************************************************
            'Globally Customized Symbols
            '*************************************************
            Dim GroupHandle As Int32 = ChooseByFactorCount(NumFactors, 0, 2)
            ' The error-bar defaults are loaded first. For means and difference inputs, the
            ' overrides just below switch the symbol on and the border and fill off. Those
            ' overrides must follow this call or it would replace them.
            Call Defaults_BoxPlotParameter(NumFactors, ErrBar)
            Select Case ProcInputType
                Case Enums._ProcDataInputType.MeansPlot, Enums._ProcDataInputType.DiffsPlot, Enums._ProcDataInputType.DiffsPlot1
                    ErrBar.ShowSymbol = 1
                    ErrBar.ShowBorder = 0
                    ErrBar.ShowFill = 0
            End Select
            ' The density, HP and percentile defaults come before the show flags below, so the
            ' flags set later win over anything these calls set.
            Call Defaults_DensityPlotParameter(NumFactors, Density)

            Call Defaults_HPPlotParameter(NumFactors, HP)
            ' The HP parameter defaults run before the HP plot defaults, in that order.
            Call Defaults_HPPlot(HP)

            PTile.SetDefaults(GroupHandle)

            '*************************************************
            'END Globally Customized Symbols
            '*************************************************
            Box.Defaults()
            Box.ShowBoxPlot = 0
            Density.ShowDensity = 0
            Box.ShowDotPlot = 0
            ErrBar.ShowErrorBar = 0
            PTile.ShowPercentilePlot = 0
            Select Case PlotType
                Case PlotKind.First
                    Box.ShowBoxPlot = 1
                Case PlotKind.Third
                    Density.ShowDensity = 1
                Case PlotKind.Fifth
                    Box.ShowDotPlot = 1
                Case PlotKind.Second
                    ErrBar.ShowErrorBar = 1
                Case PlotKind.Fourth
                    HP.Active = 1
                Case PlotKind.Sixth
                    PTile.ShowPercentilePlot = 1
                Case PlotKind.Seventh
                    Box.ShowBoxPlot = 1
                    Density.ShowDensity = 1
            End Select
            ' One factor has no subgroup gap, and its group gap is 40, or 0 for the Fifth kind.
            ' Two factors use 20 for both gaps. Any other factor count leaves both gaps as they
            ' already were.
            Select Case NumFactors
                Case 1
                    GapSubgroup = 0
                    Select Case PlotType
                        Case PlotKind.Fifth
                            GapGroup = 0
                        Case Else
                            GapGroup = 40
                    End Select
                Case 2
                    GapGroup = 20
                    GapSubgroup = 20
            End Select
            GapAddedPlots = 10
            OverlayAddedPlots = 0
            OverlaySubgroups = 0
            ReverseGroupAxisOrder = 0
            ReverseSubGroupOrder = 0
            ' This override runs after the gap block, so a multi-factor means plot ends with
            ' GapGroup 60 instead of 20. Its subgroups are overlaid and its error-bar lines take
            ' their format from the group. A multi-factor difference plot only gets the
            ' group-based error-bar line format.
            If ProcInputType = Enums._ProcDataInputType.MeansPlot And NumFactors > 1 Then
                'Means Plot
                GapGroup = 60
                OverlaySubgroups = 1
                ErrBar.Line.Line.FormatSource = Enums._ObjectFormatSource.Group
            ElseIf ProcInputType = Enums._ProcDataInputType.DiffsPlot And NumFactors > 1 Then
                ErrBar.Line.Line.FormatSource = Enums._ObjectFormatSource.Group
            End If
            ' Both box sides start with no crossbar tick and a crossbar at 50 percent.
            Box.Side(0).CrossbarTick = 0
            Box.Side(1).CrossbarTick = 0
            Box.Side(0).CrossbarPct = 50
            Box.Side(1).CrossbarPct = 50
            ' ReDim takes an inclusive upper bound, so Order has 22 slots, 0 through 21, each
            ' holding its own index, for example Order(7) = 7.
            NumOrder = 21
            ReDim Order(NumOrder)
            For i = 0 To NumOrder
                Order(i) = i
            Next i
            ' SubOrder is filled by Defaults_BoxOrder first. For means and difference inputs,
            ' entries 10 and 11 are then exchanged, so the swap must stay after the defaults call.
            Call Defaults_BoxOrder()
            If ProcInputType = Enums._ProcDataInputType.MeansPlot Or ProcInputType = Enums._ProcDataInputType.DiffsPlot Or ProcInputType = Enums._ProcDataInputType.DiffsPlot1 Then
                Call SwitchNum(SubOrder(10), SubOrder(11))
            End If

            'Extra Lines
            ReDim ExtraLines(1000)
            ReDim ExtraLineAddEnds(1000)

            ' Handles 45, 46, 54 and 55 always get orientation 1. Any other handle gets 1 only for
            ' difference inputs and 0 otherwise. For example, handle 12 with a means input gives
            ' 0.
            Select Case iHandle
                Case 45, 46, 54, 55
                    PD.Orientation = 1
                Case Else
                    If ProcDataInputType = Enums._ProcDataInputType.DiffsPlot Or ProcDataInputType = Enums._ProcDataInputType.DiffsPlot1 Then
                        PD.Orientation = 1
                    Else
                        PD.Orientation = 0
                    End If
            End Select
            ' The data area starts square, at 500 by 500.
            PD.DataWidth = 500
            PD.DataHeight = 500

            ' The frame and fills get their defaults here. Further down, the background and
            ' interior fills are shown fully opaque and the frame stays hidden.
            PD.BackgroundFrame.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Diagonal, 4, System.Drawing.Color.Black)
            PD.BackgroundFrameAddEnds.Defaults(0)
            PD.BackgroundFill.Defaults(System.Drawing.Color.White)
            PD.InteriorFill.Defaults(System.Drawing.Color.White)
            PD.BackgroundTransparency = 0
            PD.InteriorTransparency = 0
            PD.ShowBackgroundFill = 1
            PD.ShowBackgroundFrame = 0
            PD.ShowInteriorFill = 1


            ' Side 0 fills yellow and side 1 fills lime green. Both are tied to GroupHandle, so
            ' they follow the same group setting as the symbols.
            Box.Side(0).BoxFill.Defaults(Enums._ObjectNumType.Group, GroupHandle, System.Drawing.Color.Yellow, 0)
            Box.Side(1).BoxFill.Defaults(Enums._ObjectNumType.Group, GroupHandle, System.Drawing.Color.LimeGreen, 0)
            ' Each box line starts black with a single-base format. Borders are diagonal,
            ' crossbars and the median are horizontal, and whiskers and connectors are vertical.
            Call InitLineFromSource(Enums._LineDirection.Diagonal, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(0).BorderLine)
            Call InitLineFromSource(Enums._LineDirection.Diagonal, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(1).BorderLine)


            Call InitLineFromSource(Enums._LineDirection.Horizontal, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(0).Crossbar)
            Call InitLineFromSource(Enums._LineDirection.Horizontal, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(1).Crossbar)
            Call InitLineFromSource(Enums._LineDirection.Horizontal, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, MedianLine)


            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(0).Whisker)
            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(1).Whisker)

            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(0).ConnectWithin)
            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(1).ConnectWithin)
            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.ConnectWithin50)
            Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.ConnectWithinMeans)
            ' With one factor, the between-box connectors share a single-base format. With more
            ' factors they take their format from the group, so each group can be styled on its
            ' own.
            If NumFactors = 1 Then
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(0).ConnectBetween)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.Side(1).ConnectBetween)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.ConnectBetween50)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.SingleBase, System.Drawing.Color.Black, Box.ConnectBetweenMeans)
            Else
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.Group, System.Drawing.Color.Black, Box.Side(0).ConnectBetween)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.Group, System.Drawing.Color.Black, Box.Side(1).ConnectBetween)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.Group, System.Drawing.Color.Black, Box.ConnectBetween50)
                Call InitLineFromSource(Enums._LineDirection.Vertical, Enums._ObjectFormatSource.Group, System.Drawing.Color.Black, Box.ConnectBetweenMeans)
            End If
            ' Every connector starts hidden. A means input is the only case that turns one back
            ' on, the 50 connector between boxes.
            Box.Side(0).ShowConnectBetween = 0
            Box.Side(1).ShowConnectBetween = 0
            Box.Side(0).ShowConnectWithin = 0
            Box.Side(1).ShowConnectWithin = 0
            Box.ShowConnectBetween50 = 0
            Box.ShowConnectWithin50 = 0
            Box.ShowConnectBetweenMeans = 0
            Box.ShowConnectWithinMeans = 0
            If ProcInputType = Enums._ProcDataInputType.MeansPlot Then
                Box.ShowConnectBetween50 = 1
            End If

            ' The symbol count set here later sizes the legend's group order and group-label
            ' arrays.
            NumSyms = ReportSettings.MaxAvailableSymbols

            'MedianSymbols
            MedianSymbols.Defaults(0, Enums._ObjectNumType.Group, Enums._ObjectFormatSource.SingleBase, 0, System.Drawing.Color.LimeGreen, 100, 0, 140, 80)
            ' The size argument for outlier and dot symbols is 70 with one factor and 50
            ' otherwise. j is reused as a loop counter further down, but only after these calls
            ' have used it.
            j = 50
            If NumFactors = 1 Then j = 70
            ' Mild outliers are yellow and severe outliers red on both sides. The dot plot uses
            ' black with the same size argument.
            Box.Side(0).OutlierMildSymbols.Defaults(0, Enums._ObjectNumType.Group, GroupHandle, 0, System.Drawing.Color.Yellow, j, 0, 140, 80)
            Box.Side(1).OutlierMildSymbols.Defaults(0, Enums._ObjectNumType.Group, GroupHandle, 0, System.Drawing.Color.Yellow, j, 0, 140, 80)
            Box.Side(0).OutlierSevereSymbols.Defaults(0, Enums._ObjectNumType.Group, GroupHandle, 0, System.Drawing.Color.Red, j, 0, 140, 80)
            Box.Side(1).OutlierSevereSymbols.Defaults(0, Enums._ObjectNumType.Group, GroupHandle, 0, System.Drawing.Color.Red, j, 0, 140, 80)
            DotPlot.Defaults(0, Enums._ObjectNumType.Group, GroupHandle, 0, System.Drawing.Color.Black, j, 0, 140, 80)

            Call ReDim_ExtraSymbols(1, 1, ExtraSymbols)

            ' All four plot margins are 12 except index 1, which gets 30.
            PD.Margin(2) = 12
            PD.Margin(3) = 12
            PD.Margin(0) = 12
            PD.Margin(1) = 30
            ' The data label starts at position 4 with empty text and font setting 14.
            DataLabelPosition = 4
            DataLabel.Defaults_Label(0, "")
            DataLabel.Defaults_Font(14)

            ' Both titles at index 2 get text from the string table and font setting 2. The
            ' remaining labels are then filled by Defaults_RestOfLabs.
            Labs.Title1(2).Defaults_Text(1, GetString(566243))
            Labs.Title1(2).Defaults_Font(2)

            Labs.Title2(2).Defaults_Text(1, GetString(220574))
            Labs.Title2(2).Defaults_Font(2)

            Call Defaults_RestOfLabs(Labs)

            ' This title is written after Defaults_RestOfLabs, so for means and difference inputs
            ' its text is the one left in place.
            Select Case ProcInputType
                Case Enums._ProcDataInputType.MeansPlot, Enums._ProcDataInputType.DiffsPlot, Enums._ProcDataInputType.DiffsPlot1
                    Labs.Title1(3).Defaults_Text(1, GetString(566973))
                    Labs.Title1(3).Defaults_Font(2)
            End Select

            ' Sixteen box-plot legend labels, 0 through 15, all start alike. Each label's text is
            ' a table string followed by its index, so label 3 ends in "3".
            LegendBP.Version = 0
            LegendBP.DisplayAs = 0 '0 = All in 1 column 1 = Put each label in group to its own column
            LegendBP.LabColorSource = 0
            LegendBP.NumLab = 15
            ReDim LegendBP.Lab(LegendBP.NumLab)
            For i = 0 To LegendBP.NumLab
                With LegendBP.Lab(i)
                    .TxT.Defaults_Label(1, GetString(566980) & i.ToString)
                    .Title.Defaults_Title(1, GetString(95729))
                    .TxT.Defaults_Font(2)
                    .Title.Defaults_Font(2)
                    .SymbolSize = 100
                    .Width = 100
                    .Show = 1
                    .CustomFont = 0
                    .CustomSize = 0
                    .CustomLength = 0
                    .CustomLayout = 0
                    .CustomTitle = 0
                    .Length = 20
                    .ShowByGroups = 0
                    .LabelOrder = 0
                    .CombiningText = GetString(476397)
                    .ShowSymbols = 0
                    .NewColumn = 0
                    .ShowVertSpace = 0
                    .VerticalSpace = 10
                End With
            Next i
            ' Only the second percentile form gets a custom title, and only on label 1.
            If Formtype = Enums._FormType.PercentileFrm2 Then
                LegendBP.Lab(1).CustomTitle = 1
            End If

            ' EntryOrder holds 4 slots, 0 through 3, each holding its own index.
            Legend.ActiveOnlyIfMultiGroups = 1
            Legend.NumColumns = 0
            Legend.EntryDirection = 0
            Legend.NumEntryOrder = 3
            ReDim Legend.EntryOrder(Legend.NumEntryOrder)
            For j = 0 To Legend.NumEntryOrder
                Legend.EntryOrder(j) = j
            Next j
            Legend.Fill.Defaults(System.Drawing.Color.White)
            Legend.Frame.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Diagonal, 1, System.Drawing.Color.Black)
            Legend.FrameAddEnds.Defaults(0)

            Dim Change_Percentile_Legend_Label_Text As String
            ' The first percentile form uses one table string for the legend title and every other
            ' form uses another. ChooseByFactorCount then picks between that text and a third
            ' string.
            If Formtype = Enums._FormType.PercentileFrm1 Then
                'Percentile 
                Change_Percentile_Legend_Label_Text = GetString(95729)
            Else
                'Moments
                Change_Percentile_Legend_Label_Text = GetString(566250)
            End If

            Change_Percentile_Legend_Label_Text = ChooseByFactorCount(NumFactors, Change_Percentile_Legend_Label_Text, GetString(566257))
            ' Legend title and second label get text, fonts, size, spacing and margins. The frame
            ' and fill are set up but both start hidden.
            Legend.Label.Defaults_Title(1, Change_Percentile_Legend_Label_Text)
            Legend.Label.Defaults_Font(5)
            Legend.Label2.Defaults_Title(0, GetString(28743))
            Legend.Label2.Defaults_Font(5)
            Legend.ShiftH = 0
            Legend.ShiftV = 0
            Legend.Width = 200
            Legend.Height = 200
            Legend.Inside = 0
            Legend.ShowFill = 0
            Legend.ShowFrame = 0
            Legend.MarginInsideBetweenColumns = 10
            Legend.MarginInsideBetweenSymText = 7
            Legend.MarginInside(3) = 10
            Legend.MarginInside(0) = 10
            Legend.MarginInside(1) = 10
            Legend.MarginInside(2) = 10
            Legend.Margin(3) = 20
            Legend.Margin(0) = 20
            Legend.Margin(1) = 20
            Legend.Margin(2) = 20
            Legend.SpacingAfter = 0
            Legend.SpacingBefore = 5
            Legend.Order = 0
            Legend.Position = 10
            Legend.Inside = 0
            Legend.Transparency = 0
            Legend.GLabColorSource = 0
            ' GroupOrder is sized 0 to NumSyms, but the loop fills 1 to NumSyms, so slot 0 keeps
            ' its default of 0. For NumSyms = 3 the array is 0, 1, 2, 3.
            ReDim Legend.GroupOrder(NumSyms)
            For i = 1 To NumSyms
                Legend.GroupOrder(i) = i
            Next i
            ' Each group label, 0 through NumSyms, is initialised by DefaultOneGroupByFactorLegend
            ' with kind 1.
            Legend.NumGLab = NumSyms
            ReDim Legend.GLab(Legend.NumGLab)
            For j = 0 To Legend.NumGLab
                Call DefaultOneGroupByFactorLegend(1, j, Legend.GLab(j))
            Next j
            Legend.GLabUseActualSymSize = 1
            Legend.VertSpacingType = 1
            Legend.GLabSymDisplayType = 0
            Legend.TLabColorSource = 0
            Legend.TLabWidthSource = 0
            ' ChooseByFactorCount picks 4 or 8 text labels. Each slot is defaulted with kind 2
            ' before the texts below overwrite slots from 1 upward. Slot 0 keeps its defaulted
            ' text.
            Legend.NumTLab = ChooseByFactorCount(NumFactors, 4, 8)
            ReDim Legend.TLab(Legend.NumTLab)
            For i = 0 To Legend.NumTLab
                Call DefaultOneGroupByFactorLegend(2, i, Legend.TLab(i))
            Next i
            ' Summary, means and difference inputs share one text pattern, and only the middle
            ' entry MN changes. Both difference inputs use the same string. With more than one
            ' factor, the three-entry pattern repeats in slots 4 to 6, and slots 7 and 8 get the
            ' same text.
            Select Case ProcInputType
                Case Enums._ProcDataInputType.Summary, Enums._ProcDataInputType.MeansPlot, Enums._ProcDataInputType.DiffsPlot, Enums._ProcDataInputType.DiffsPlot1
                    Dim MN As String = ""
                    Select Case ProcInputType
                        Case Enums._ProcDataInputType.Summary
                            MN = GetString(82079)
                        Case Enums._ProcDataInputType.MeansPlot
                            MN = GetString(107140)
                        Case Enums._ProcDataInputType.DiffsPlot
                            MN = GetString(118826)
                        Case Enums._ProcDataInputType.DiffsPlot1
                            MN = GetString(118826)
                    End Select
                    If NumFactors = 1 Then
                        Legend.TLab(1).TxT.Text = GetString(118755)
                        Legend.TLab(2).TxT.Text = MN
                        Legend.TLab(3).TxT.Text = GetString(118878)
                        Legend.TLab(4).TxT.Text = GetString(107140)
                    Else
                        Legend.TLab(1).TxT.Text = GetString(118755)
                        Legend.TLab(2).TxT.Text = MN
                        Legend.TLab(3).TxT.Text = GetString(118878)
                        Legend.TLab(4).TxT.Text = GetString(118755)
                        Legend.TLab(5).TxT.Text = MN
                        Legend.TLab(6).TxT.Text = GetString(118878)
                        Legend.TLab(7).TxT.Text = GetString(107140)
                        Legend.TLab(8).TxT.Text = GetString(107140)
                    End If
                ' All other inputs use a fixed set of three table strings, repeated for the second
                ' factor when there is more than one.
                Case Else
                    If NumFactors = 1 Then
                        Legend.TLab(1).TxT.Text = GetString(566997)
                        Legend.TLab(2).TxT.Text = GetString(107318)
                        Legend.TLab(3).TxT.Text = GetString(567020)
                        Legend.TLab(4).TxT.Text = GetString(107140)

                    Else
                        Legend.TLab(1).TxT.Text = GetString(566997)
                        Legend.TLab(2).TxT.Text = GetString(107318)
                        Legend.TLab(3).TxT.Text = GetString(567020)
                        Legend.TLab(4).TxT.Text = GetString(566997)
                        Legend.TLab(5).TxT.Text = GetString(107318)
                        Legend.TLab(6).TxT.Text = GetString(567020)
                        Legend.TLab(7).TxT.Text = GetString(107140)
                        Legend.TLab(8).TxT.Text = GetString(107140)
                    End If
            End Select
            ' The value and symbol legend labels each get two slots, 0 and 1. They are initialised
            ' with kinds 3 and 4.
            Legend.VLabColorSource = 0
            Legend.VLabWidthSource = 0
            Legend.NumVLab = 1
            ReDim Legend.VLab(Legend.NumVLab)
            For i = 0 To Legend.NumVLab
                DefaultOneGroupByFactorLegend(3, i, Legend.VLab(i))
            Next i

            Legend.SLabColorSource = 0
            Legend.SLabUseActualSymSize = 1
            Legend.SLabDisplayAsSquares = 0
            Legend.NumSLab = 1
            ReDim Legend.SLab(Legend.NumSLab)
            For i = 0 To Legend.NumSLab
                DefaultOneGroupByFactorLegend(4, i, Legend.SLab(i))
            Next i

            ' The loop starts at 1, so Line(0) is sized but not given defaults here. Line(1)
            ' starts red.
            NumLines = 1
            ReDim Line(NumLines)
            For i = 1 To NumLines
                Line(i).Defaults(0, 1, 2, 0, 0, 1, 1, System.Drawing.Color.Red, "", "", "", "")
            Next i
            ' For difference inputs, the horizontal grid line is switched on with a table-string
            ' text and a red line. Otherwise it is off with no text and a dark blue line. The two
            ' branches call different Defaults overloads.
            With GridLine1(1)	'Horizontal Line
                If ProcInputType = Enums._ProcDataInputType.DiffsPlot Or ProcInputType = Enums._ProcDataInputType.DiffsPlot1 Then
                    .Active = 1
                    .Txt = GetString(5586)
                    .Line.Defaults(Enums._ObjectNumType.One, Enums._ObjectFormatSource.SingleBase, 0, 0, 0, 17, 1, System.Drawing.Color.Red)
                Else
                    .Active = 0
                    .Txt = ""
                    .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Horizontal, 1, System.Drawing.Color.DarkBlue)
                End If
                .LineAddEnds.Defaults(1)
            End With
            ' The second horizontal line and both vertical lines start off with no text. The
            ' horizontal ones are dark blue and the vertical ones dark red.
            With GridLine2(1)	'Horizontal Line
                .Active = 0
                .Txt = ""
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Horizontal, 1, System.Drawing.Color.DarkBlue)
                .LineAddEnds.Defaults(1)
            End With
            With GridLine1(0)	'Vertical Line
                .Active = 0
                .Txt = ""
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.DarkRed)
                .LineAddEnds.Defaults(1)
            End With

            With GridLine2(0)	'Vertical Line
                .Active = 0
                .Txt = ""
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.DarkRed)
                .LineAddEnds.Defaults(1)
            End With

            ' All four extend values start at 0 with their active flags set to 1.
            Meta.iExtend(0) = 0
            Meta.iExtend(1) = 0
            Meta.iExtendActive(0) = 1
            Meta.iExtendActive(1) = 1
            Meta.iExtend(2) = 0
            Meta.iExtend(3) = 0
            Meta.iExtendActive(2) = 1
            Meta.iExtendActive(3) = 1
            ' Axes 0 and 3 are active, with major ticks and visible lines. Axes 1 and 2 start
            ' inactive with hidden lines. Scale is 1 on axes 0 and 1 and 0 on axes 2 and 3.
            With Axis(0)
                .Active = 1
                .CrossesAxis = ""
                .TickMajor.Defaults(1, 1, 6, 0, System.Drawing.Color.Black)
                .TickMinor.Defaults(0, 1, 3, 0, System.Drawing.Color.Black)
                .Scale = 1
                .LogBaseId = 8
                .LogFormat = 0
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.Black)
                .LineAddEnds.Defaults(1)
                .Line.Active = 1
            End With
            With Axis(1)
                .Active = 0
                .CrossesAxis = ""
                .TickMajor.Defaults(0, 1, 6, 0, System.Drawing.Color.Black)
                .TickMinor.Defaults(0, 1, 3, 0, System.Drawing.Color.Black)
                .Scale = 1
                .LogBaseId = 8
                .LogFormat = 0
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.Black)
                .LineAddEnds.Defaults(1)
                .Line.Active = 0
            End With
            With Axis(2)
                .Active = 0
                .CrossesAxis = ""
                .TickMajor.Defaults(0, 1, 6, 0, System.Drawing.Color.Black)
                .TickMinor.Defaults(0, 1, 3, 0, System.Drawing.Color.Black)
                .Scale = 0
                .LogBaseId = 8
                .LogFormat = 0
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.Black)
                .LineAddEnds.Defaults(1)
                .Line.Active = 0
            End With
            With Axis(3)
                .Active = 1
                .CrossesAxis = ""
                .TickMajor.Defaults(1, 1, 6, 0, System.Drawing.Color.Black)
                .TickMinor.Defaults(0, 1, 3, 0, System.Drawing.Color.Black)
                .Scale = 0
                .LogBaseId = 8
                .LogFormat = 0
                .Line.Defaults(Enums._ObjectNumType.One, Enums._LineDirection.Vertical, 1, System.Drawing.Color.Black)
                .LineAddEnds.Defaults(1)
                .Line.Active = 1
            End With

            '*************************************************
            'Axis([Enums._AxisParms.XAxisID]
            '*************************************************
            Dim s = GetString(204399)
            If PlotType = PlotKind.Second Then
                Select Case ProcInputType
                    Case Enums._ProcDataInputType.Summary
                        s &= GetString(567043)
                    Case Enums._ProcDataInputType.MeansPlot, Enums._ProcDataInputType.DiffsPlot, Enums._ProcDataInputType.DiffsPlot1
                    Case Else
                        s = GetString(567062) & s & GetString(567043)
                End Select
            End If
            ' Axes 0 and 1 share the caption built above, but only axis 0 shows it. Axes 2 and 3
            ' share a different table string, shown only on axis 3.
            Axis(0).Label.Defaults_Text(1, s)
            Axis(0).Label.Defaults_Font(8)
            Axis(0).Label.Defaults_Font(6)
            Axis(1).Label.Defaults_Text(0, s)
            Axis(1).Label.Defaults_Font(8)
            Axis(1).Label.Defaults_Font(7)
            Axis(2).Label.Defaults_Text(0, GetString(566250))
            Axis(2).Label.Defaults_Font(7)
            Axis(2).Label.Defaults_Font(8)
            Axis(3).Label.Defaults_Text(1, GetString(566250))
            Axis(3).Label.Defaults_Font(6)
            Axis(3).Label.Defaults_Font(8)
            '-------------------------------------------------
            'Reference Line
            '-------------------------------------------------
            With Axis(0).Ref
                .Active = 1
                .MajorType = 0 ' 0=Every 1=From List 2=Count In
                .MajorList = ""
                .MajorCountIn = 5
                .MajorUnitIn = 10
                .MajorUnitType = 1 '0=Units 1=Count
                .MajorList = ""
                .MinorType = 0 ' 0=Every 1=From List 2=Count 3=No
                .MinorCountIn = 1
                .MinorList = ""
                .ExtendMinorTicks = 1 ' YES
                '-------------------------------------------------
                .MinHold = ""
                .MaxHold = ""
                .MaxLineStr = ""
                .MaxRefPtStr = ""
                .MinLineStr = ""
                .MinRefPtStr = ""
                .Label.Defaults_RefLabel(1, "")
                .Label.Defaults_Font(3)
                .Label.Defaults_Font(4)
                .Format.Defaults(0)
                .Characters = 8
                .NumRefs = 0
                ' With NumRefs at 0, each reference array holds a single slot, index 0, and that
                ' slot is cleared.
                ReDim .RefValue(.NumRefs)
                ReDim .RefLab(.NumRefs)
                .RefValue(0) = 0
                .RefLab(0) = ""
            End With
            ' Axis 1's reference starts from the Clone of axis 0's reference, so it must follow
            ' the block above. It is then made inactive with a hidden label and its own alignment
            ' flags.
            Axis(1).Ref = Axis(0).Ref.Clone
            Axis(1).Ref.Label.HortAlign(0) = 0 ' 0=No Align 1=Align
            Axis(1).Ref.Label.HortAlign(1) = 1 ' 0=No Align 1=Align
            Axis(1).Ref.Active = 0
            Axis(1).Ref.Label.Active = 0
            '-------------------------------------------------
            With Axis(3).Ref
                .Active = 1
                .MajorType = 0 ' 0=Every 1=From List 2=Count In
                .MajorList = ""
                .MajorCountIn = 5
                .MajorUnitIn = 10
                .MajorUnitType = 1 '0=Units 1=Count
                ' Unlike axis 0, axis 3 uses minor type 1. The reference-label font calls also run
                ' in the reverse order.
                .MinorType = 1 ' 0=Every 1=From List 2=Count 3=No
                .MinorCountIn = 1
                .MinorList = ""
                .ExtendMinorTicks = 1 ' YES
                '-------------------------------------------------
                .MinHold = ""
                .MaxHold = ""
                .MaxLineStr = ""
                .MaxRefPtStr = ""
                .MinLineStr = ""
                .MinRefPtStr = ""
                .Label.Defaults_RefLabel(1, "")
                .Label.Defaults_Font(4)
                .Label.Defaults_Font(3)
                .Format.Defaults(0)
                .Characters = 8
                .NumRefs = 0
                ReDim .RefValue(.NumRefs)
                ReDim .RefLab(.NumRefs)
                .RefValue(0) = 0
                .RefLab(0) = ""
            End With
            ' Axis 2 takes its reference from the Clone of axis 3's, filled just above. It is then
            ' switched off with a hidden label and the same alignment flags as axis 1.
            Axis(2).Ref = Axis(3).Ref.Clone
            Axis(2).Ref.Active = 0
            Axis(2).Ref.Label.Active = 0
            Axis(2).Ref.Label.HortAlign(0) = 0 ' 0=No Align 1=Align
            Axis(2).Ref.Label.HortAlign(1) = 1 ' 0=No Align 1=Align
            '-------------------------------------------------
            '*************************************************
            'END Axis([Enums._AxisParms.XAxisID]
            '*************************************************
            Grid25.Defaults(2)
            Grid50.Defaults(2)
            Grid75.Defaults(2)
            Axis(0).GridMajor.Defaults(0)
            Axis(0).GridMinor.Defaults(0)
            Axis(1).GridMajor.Defaults(0)
            Axis(1).GridMinor.Defaults(0)
            Axis(2).GridMajor.Defaults(1)
            Axis(2).GridMinor.Defaults(1)
            Axis(3).GridMajor.Defaults(1)
            Axis(3).GridMinor.Defaults(1)

            '*************************************************
            'SymbolsFor Intercept/Slope
            '*************************************************
            Data_Defaults_Means_Symbol_Parameters()

            '*************************************************
            'End SymbolsFor Intercept/Slope
            '*************************************************
        End Sub
#End Region

    End Structure
End Module
End Namespace
