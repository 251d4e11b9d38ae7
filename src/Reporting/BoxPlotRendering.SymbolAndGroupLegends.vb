Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.ControlChars
Imports Reporting.ScatterPlots

Namespace Reporting
Partial Module BoxPlotRendering
	
    Public Sub DrawSymbolLegend(ByVal ExtrasSecID As Integer, ByRef BoxPlot As BoxPlotStructure, ByRef g As System.Drawing.Graphics)
		
		'Loop counters
		Dim i As Integer
		Dim SLab As Integer 'Box Plot
		
		Dim thisLazy As New TextLineStructure
		Dim RTitle As New TextLineStructure
		
		Dim maxtitleWidth, maxtitleHeight As Single
		Dim maxTWidth, maxTHeight As Single
		
		Dim tempsymdim As Single
		Dim SymbolSpacing As Single
		
		Dim ExtraSym As SymbolStructure
		
		Dim InternalDimScalar As Single 'PlotLayout scalar
		Dim SLabScalar As Single 'Legend label scalar
		Dim EntryHeight As Single 'Vertical extent of the entry
		
		Dim TextTop As Integer
		
		'###########################################################################################
		
        thisLazy.Init()
        RTitle.Init()

        i = 0

        For SLab = 1 To BoxPlot.Legend.NumSLab

            With BoxPlot.Legend.SLab(SLab)
                i = 0
                'i is counting up the entries to size the fill/entry arrays
			
                'Entry is valid if both X and Y locations are set
                BoxPlot.ExtraSymbols.Ref(SLab).Valid = 0

                ' Valid is recomputed in every pass. An entry whose X or Y location is not numeric
                ' is skipped, and it neither adds an entry nor takes an EntryId.
                With BoxPlot.ExtraSymbols.Ref(SLab)
                    If IsNumeric(.LocationX) Then
                        If IsNumeric(.LocationY) Then .Valid = 1
                    End If
                End With

                If .Show <> 0 And BoxPlot.ExtraSymbols.Ref(SLab).Active = 1 And BoxPlot.ExtraSymbols.Ref(SLab).Valid = 1 Then
                    ' i is always zero at this call.
                    If ExtrasSecID = 1 Then LegendDrawer.AddNewColumn(i, BoxPlot.Legend.SLab(SLab).NewColumn, BoxPlot.Legend)

                    ' RTitle is only read when CustomTitle is 1, so a title left over from an
                    ' earlier entry is never printed.
                    If .CustomTitle = 1 Then
                        RTitle = .Title.Clone
                    End If

                    ' A fresh clone is taken for every entry in every pass. So the font-based
                    ' border scaling in each pass is applied once to the configured border width
                    ' and never compounds.
                    ExtraSym = BoxPlot.ExtraSymbols.Group(SLab).Clone

                    'Font
                    If .CustomFont = 0 Then 'Default
                        thisLazy = BoxPlot.Legend.SLab(0).TxT.Clone
                        ' Colour source 1 takes the symbol fill colour and source 2 its border
                        ' colour, each with its transparency. Source 0 keeps the default label
                        ' colour.
                        Select Case BoxPlot.Legend.SLabColorSource
                            Case 0 '  ts.Color
                                thisLazy.Color = BoxPlot.Legend.SLab(0).TxT.Color
                            Case 1 'Fill
                                thisLazy.Color = AxisDrawer.FillStructureToArgb(ExtraSym.Fill)
                                thisLazy.Transparency = ExtraSym.FillTransparency
                            Case 2 'Border
                                thisLazy.Color = ExtraSym.BorderColor.ToArgb
                                thisLazy.Transparency = ExtraSym.BorderColorTransparency
                        End Select
                    Else
                        thisLazy = .TxT.Clone
                    End If
					
                    If .CustomLayout = 0 Then
                        Call AxisDrawer.CopyTextLayout(BoxPlot.Legend.SLab(0).TxT, thisLazy)
                    Else
                        Call AxisDrawer.CopyTextLayout(.TxT, thisLazy)
                    End If
					
                    ' The top alignment is forced for the layout type in use, whatever the copied
                    ' layout said.
                    thisLazy.VertAlign(thisLazy.LayType) = 0 '  Align text above
					
                    thisLazy.Text = BoxPlot.Legend.SLab(SLab).TxT.Text

                    ' EntryId advances in every pass but NumEntries only in pass 1. Each pass must
                    ' visit the same entries in the same order so the ids match the Entry slots
                    ' filled earlier.
                    BoxPlot.Legend.EntryId = BoxPlot.Legend.EntryId + 1
                    'Entry ID starts with 0
                    Select Case ExtrasSecID
                        Case 1
                            BoxPlot.Legend.NumEntries = BoxPlot.Legend.NumEntries + 1 'Add new entry

                            If .CustomTitle = 1 Then
                                PlotMath.CalcTextDimensions(RTitle, .TitleWidth, .TitleHeight, g) 'Calc true text lengths - custom title text
                            Else
                                .TitleWidth = 0
                                .TitleHeight = 0
                            End If
                            maxtitleHeight = .TitleHeight
                            maxtitleWidth = .TitleWidth

                            PlotMath.CalcTextDimensions(thisLazy, .TWidth, .THeight, g) 'Calc true text lengths - base Label text

                            If .THeight > BoxPlot.Legend.MaxTHeight Then
                                BoxPlot.Legend.MaxTHeight = .THeight
                            End If
                            maxTWidth = .TWidth
                            maxTHeight = .THeight

                            SLabScalar = BoxPlot.Legend.SLab(0).SymbolSize * 0.01
                            If BoxPlot.Legend.SLab(SLab).CustomSize = 0 Then
                                InternalDimScalar = 1
                            Else
                                InternalDimScalar = BoxPlot.Legend.SLab(SLab).SymbolSize * 0.01
                            End If
                            Select Case BoxPlot.Legend.SLabDisplayAsSquares
                                Case 0 'Use symbols (default)
                                    '  Scale radius by PcntSize
                                    Select Case BoxPlot.Legend.SLabUseActualSymSize
                                        Case 0
                                            If ExtraSym.PcntSize > 0 Then
                                                ' The percentage is folded into Radius here.
                                                ' Example: radius 4, PcntSize 150, both scalars 1
                                                ' gives 6. PcntSize is then reset so it is not
                                                ' applied a second time.
                                                ExtraSym.Radius = ExtraSym.Radius * SLabScalar * InternalDimScalar * ExtraSym.PcntSize * 0.01
                                            Else
                                                ExtraSym.Radius = ReportSettings.cSymNormRadius * SLabScalar * InternalDimScalar
                                            End If
                                            ExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
                                        Case 1
                                            '  Use actual size plus scalar
                                            tempsymdim = maxTHeight / 3.4 * SLabScalar * InternalDimScalar
                                            ' Symbol radius follows the label text height.
                                            ' Example: text height 17 with SymbolSize 100 and no
                                            ' custom size gives 17 / 3.4 = 5. A custom size of 200
                                            ' gives 10.
                                            ExtraSym.Radius = tempsymdim
                                            ExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
                                            ' Example: border 1.5 with a 16 pt label font gives
                                            ' 1.5 * 16 / 12 = 2. Passes 2 and 3 repeat this on
                                            ' their own fresh clone.
                                            ExtraSym.BorderWidth = ExtraSym.BorderWidth * (thisLazy.Font.Size / 12.0F) 'Scale Border width to Font
                                    End Select
                                Case 1
                                    '  Use actual size plus scalar
                                    tempsymdim = maxTHeight / 3.4 * SLabScalar * InternalDimScalar
                                    ExtraSym.Shape.Value = -4
                                    ExtraSym.BorderWidth = 0
                                    ExtraSym.Radius = tempsymdim
                                    ExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
									
                            End Select
                            .SymRadius = ExtraSym.Radius

                            '  2nd pass
                        Case 2
                            maxTWidth = .TWidth
                            maxTHeight = .THeight
                            maxtitleHeight = .TitleHeight
                            maxtitleWidth = .TitleWidth
                            ' Only pass 1 computes the radius. Passes 2 and 3 reuse the stored
                            ' SymRadius so the layout and the drawing use the same size.
                            ExtraSym.Radius = .SymRadius '  Stored from Pass 1

                            ExtraSym.PcntSize = 100

                            Select Case BoxPlot.Legend.SLabDisplayAsSquares
                                Case 0
                                    If BoxPlot.Legend.SLabUseActualSymSize = 1 Then ExtraSym.BorderWidth = ExtraSym.BorderWidth * (thisLazy.Font.Size / 12.0F) 'Scale Border width to Font
                                Case 1
                                    ExtraSym.BorderWidth = 0
                            End Select


                            '  3rd Pass
                        Case 3
                            maxTWidth = .TWidth
                            maxTHeight = .THeight
                            maxtitleHeight = .TitleHeight
                            maxtitleWidth = .TitleWidth

                            ExtraSym.Radius = .SymRadius '  Stored from Pass 1

                            ExtraSym.PcntSize = 100

                            Select Case BoxPlot.Legend.SLabDisplayAsSquares
                                ' Squares get shape -4 and no border only in this pass. In pass 2
                                ' the shape is still the one cloned from the group.
                                Case 0  'Use symbols
                                    ' Adjust border thickness for font size of parent
                                    If BoxPlot.Legend.SLabUseActualSymSize = 1 Then ExtraSym.BorderWidth = ExtraSym.BorderWidth * (thisLazy.Font.Size / 12.0F) 'Scale Border width to Font
                                Case 1 'Squares
                                    ExtraSym.Shape.Value = -4
                                    ExtraSym.BorderWidth = 0
                            End Select
                    End Select

                    Select Case BoxPlot.Legend.VertSpacingType
                        Case 0
                            Select Case ExtrasSecID
                                Case 1
                                    ' In pass 1 each entry is measured by its own size. Passes 2
                                    ' and 3 use MaxBoxHeight, the largest EntryHeight from pass 1,
                                    ' so with VertSpacingType 0 every entry ends up the same
                                    ' height.
                                    EntryHeight = MathHelper.Max(maxTHeight, ExtraSym.Radius * 2.8)
                                Case 2, 3 'Non-parallel layouts after Pass 1
                                    EntryHeight = BoxPlot.Legend.MaxBoxHeight
                            End Select
                        Case 1
                            EntryHeight = MathHelper.Max(maxTHeight, ExtraSym.Radius * 2.8)
                    End Select

                    SymbolSpacing = EntryHeight * 0.8

                    With BoxPlot.Legend
                        'Reallocate the entry array if there are more data than originally allocated for
                        If .Entry Is Nothing Then ReDim .Entry(10)
                        ' The array is grown with ten spare slots so it is not reallocated for
                        ' every new entry. ReDim Preserve keeps the data stored by earlier passes.
                        If (.Entry.Count() - 1) < .EntryId Then ReDim Preserve .Entry(.EntryId + 10)
                    End With

                    Select Case ExtrasSecID

                            '  1st pass - Setup dimensions for Box Plot loop
                        Case 1
                            If BoxPlot.Legend.SLab(SLab).ShowVertSpace <> 0 Then BoxPlot.Legend.Entry(BoxPlot.Legend.EntryId).VerticalSpace = BoxPlot.Legend.SLab(SLab).VerticalSpace

                        Case 2 '  After setup, all dimensions set
                            With BoxPlot.Legend.Entry(BoxPlot.Legend.EntryId)
                                ' This holds only the start position for now. It becomes the
                                ' entry's height at the end of this pass, so it must be set before
                                ' VertPosition is advanced.
                                .Height = BoxPlot.Legend.VertPosition
                                .TitleHeight = maxtitleHeight
                                .TitleWidth = maxtitleWidth
                                .WidthText = maxTWidth

                                Select Case ExtraSym.Shape.Value
                                    Case -999

                                        .WidthSymbol = PlotWriter2.CalcSymbolWidth(ExtraSym, g)
                                    Case Else
                                        ' Example: radius 5 with border 1 gives a symbol width of
                                        ' 5 * 2.8 + 1 = 15.
                                        .WidthSymbol = ExtraSym.Radius * 2.8 + ExtraSym.BorderWidth
                                End Select

                                If BoxPlot.Legend.SLab(SLab).ShowVertSpace <> 0 Then .VerticalSpace = BoxPlot.Legend.SLab(SLab).VerticalSpace
                            End With


                        Case 3
                            With BoxPlot.Legend
                                'Dimensions in "Pass 2" of the legend have been set.  We can draw now.

                                'Draw Symbols, Fills, and Text for all Groups/One-way plots

                                Dim tempsinglesymheight As Single

                                If BoxPlot.Legend.Orientation = 1 Then '  Unique max height for vertical layouts
                                    tempsinglesymheight = .Entry(.EntryId).MaxHeight
                                Else
                                    tempsinglesymheight = EntryHeight
                                End If

                                ' This is an Integer, so the Single sum is rounded to a whole
                                ' pixel.
                                Dim HeightCenterGroup As Integer = .Top + .MarginInside(2) + .THeightTitle + .SpacingBefore + .Entry(.EntryId).Vert

                                If .SLab(SLab).CustomTitle = 1 Then 'Print title
                                    Dim twidthcenter As Single

                                    twidthcenter = .Entry(.EntryId).WidthEntry
                                    Dim title_x As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortSymbol
                                    AxisUtil.PrintText(RTitle, twidthcenter, maxtitleHeight, title_x, HeightCenterGroup, 1, g)
                                    If BoxPlot.Legend.Orientation = 0 Then
                                        HeightCenterGroup = HeightCenterGroup + maxtitleHeight
                                    End If
                                End If

                                If BoxPlot.Legend.Orientation = 1 Then HeightCenterGroup = HeightCenterGroup + .Entry(.EntryId).MaxTitleHeight

                                ' Text starts 5% of its height below the top. When the text is
                                ' shorter than the symbol, it is moved down by half the
                                ' difference, e.g. symbol 20 and text 14 moves it down 3.
                                TextTop = CInt(HeightCenterGroup + maxTHeight * 0.05)

                                Dim Sx As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortSymbol + .Entry(.EntryId).SymbolSpace * 0.5! 'Center symbols on width
                                ' Dividing by 2.1 rather than 2 puts the symbol centre slightly
                                ' above the middle of the entry height.
                                Dim Sy As Single = HeightCenterGroup + tempsinglesymheight / 2.1

                                Dim tempTextLeft As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortText

                                Dim OffsetY As Single
                                If maxTHeight < tempsinglesymheight Then
                                    OffsetY = System.Math.Abs(tempsinglesymheight - maxTHeight)
                                    TextTop = TextTop + OffsetY * 0.5
                                End If
                                'Center text vertically to symbol
						
                                If maxTHeight < .MaxTHeight Then
                                    ' A label shorter than the tallest one is moved right by 15%
                                    ' of the difference. Example: tallest 20, this 14 moves it
                                    ' 0.9.
                                    Dim thisoffs As Single = System.Math.Abs(.MaxTHeight - maxTHeight)
                                    tempTextLeft = tempTextLeft + thisoffs * 0.15
                                End If


                                AxisUtil.PrintText(thisLazy, maxTWidth, EntryHeight, tempTextLeft, TextTop, 1, g)

                                Call PlotShapeDrawer.PlotSymbol(ExtraSym, Sx, Sy, g)

                            End With
                    End Select

                    With BoxPlot.Legend

                        Select Case BoxPlot.Legend.VertSpacingType
                            Case 0
                                Select Case ExtrasSecID
                                    Case 1
                                        .VertPosition = .VertPosition + EntryHeight  '  First Pass
                                    Case 2, 3 '  Subsequent Passes
                                        .VertPosition = .VertPosition + BoxPlot.Legend.MaxBoxHeight
                                End Select
                            Case 1  'Scales to max
                                .VertPosition = .VertPosition + EntryHeight
                        End Select

                        .VertPosition = .VertPosition + (BoxPlot.Legend.SpacingBefore + BoxPlot.Legend.SpacingAfter)

                        'Add vertical space between entries
                        If (BoxPlot.Legend.Orientation = 0) Then
                            If BoxPlot.Legend.SLab(SLab).ShowVertSpace <> 0 Then
                                .VertPosition = .VertPosition + BoxPlot.Legend.SLab(SLab).VerticalSpace
                            End If
                        End If

                        Select Case ExtrasSecID
                            Case 3
                                'End for Symbols
                            Case 1 'First Pass
                                ' Pass 1 collects the tallest entry here. Passes 2 and 3 rely on
                                ' it for uniform spacing, so pass 1 must run before them.
                                If EntryHeight > BoxPlot.Legend.MaxBoxHeight Then BoxPlot.Legend.MaxBoxHeight = EntryHeight 'Set max height for each column
                            Case 2 'Second Pass
                                ' Entry.Height was set to the starting VertPosition at the top of
                                ' this pass. After the advance above, the subtraction leaves the
                                ' entry's full vertical extent, including the spacing and any
                                ' VerticalSpace. Example: start 40, EntryHeight 20, spacing 3+3,
                                ' VerticalSpace 5 gives VertPosition 71 and Height 31. Keep that
                                ' first assignment before the VertPosition updates.
                                BoxPlot.Legend.Entry(BoxPlot.Legend.EntryId).Height = BoxPlot.Legend.VertPosition - BoxPlot.Legend.Entry(BoxPlot.Legend.EntryId).Height
                                If EntryHeight > BoxPlot.Legend.MaxBoxHeight Then BoxPlot.Legend.MaxBoxHeight = EntryHeight 'Set max height for each column
                        End Select
                    End With

                End If

            End With
        Next SLab

    End Sub

    Public Sub DrawGroupLegend(ByVal ExtraSecID As Integer, ByVal Form As FENBEFEN.Enums._FormType, ByVal ColType As Integer, ByVal GroupMax As Integer, ByVal SelectiveFillStyle As FillGroupsStructure, ByVal BoxWhiskerFillStyle As FillGroupsStructure, ByVal GLabUserLabel() As String, ByRef Legend As LegendType, ByRef g As System.Drawing.Graphics)
		'###########################################################################################
		' Draws labels, fills and symbols for the group entries in the legend used in the
		' Box-Whisker and Select/De-select command
		'###########################################################################################
		Dim i As Integer
		Dim SLab, GLab As Integer
		
		Dim thisLazy, RTitle As New TextLineStructure
		
		Dim maxtitleWidth, maxtitleHeight As Single
		Dim maxTWidth, maxTHeight As Single
		
		Dim tempsymdim As Single
		
		Dim GTPlusGG As Integer
		
		Const GNo As Integer = 0
		
		Dim ExtraSym, DupExtraSym As SymbolStructure
		Dim BoxFill, WhiskerFill As FillFormatStructure
		
		Dim InternalDimScalar As Single 'PlotLayout scalar
		Dim SLabScalar As Single 'Legend label scalar
		Dim SymbolCount As Single
		Dim EntryHeight As Single 'Vertical extent of the entry
		
		'###########################################################################################
		
		thisLazy.Init()
		RTitle.Init()
		
		i = 0
        'i is counting up the entries to size the fill/entry arrays
		
		Select Case Form
			Case FENBEFEN.Enums._FormType.BoxPlotFrm1, FENBEFEN.Enums._FormType.BoxPlotFrm2
				' GTPlusGG is 1 only for the two box plot forms with a nonzero ColType. In that
				' case each group shows two stacked swatches, box fill over whisker fill.
				If ColType = 0 Then
					GTPlusGG = GNo
				Else
					GTPlusGG = 1
				End If
			Case Else
				GTPlusGG = 0
		End Select
		
		For SLab = 1 To Legend.NumGLab
			' Entries are visited in GroupOrder, not by group index. Groups above GroupMax are
			' skipped and take no EntryId.
			GLab = Legend.GroupOrder(SLab)
			With Legend.GLab(GLab)
				i = 0
				If .Show <> 0 And (Legend.ShowGroups = 1) And GLab <= GroupMax Then
					
					BoxFill = PlotShapeDrawer.ExtractFillGroup(GLab, SelectiveFillStyle)
					WhiskerFill = PlotShapeDrawer.ExtractFillGroup(GLab, BoxWhiskerFillStyle)
					
					
					ExtraSym.Initialize(-3, Color.LightGray)
					
					' The duplicate is cloned before the fills are assigned. The two symbols then
					' differ only in fill: box fill for ExtraSym, whisker fill for DupExtraSym.
					DupExtraSym = ExtraSym.Clone
					ExtraSym.Fill = BoxFill.Fill.Clone
					ExtraSym.FillTransparency = BoxFill.Transparency
					
					DupExtraSym.Fill = WhiskerFill.Fill.Clone
					DupExtraSym.FillTransparency = WhiskerFill.Transparency
					
					If ExtraSecID = 1 Then LegendDrawer.AddNewColumn(i, Legend.GLab(GLab).NewColumn, Legend)
					
					If .CustomTitle = 1 Then
						RTitle = .Title.Clone 'Assume same number of symbol classes
					End If
					
					'Font
					If .CustomFont = 0 Then 'Default
						thisLazy = Legend.GLab(0).TxT.Clone
						' Colour source 2 takes the whisker fill colour, not a border colour.
						Select Case Legend.GLabColorSource
							Case 0 '  ts.Color
								thisLazy.Color = Legend.GLab(0).TxT.Color
							Case 1 'Fill
								thisLazy.Color = AxisDrawer.FillStructureToArgb(BoxFill.Fill)
								thisLazy.Transparency = ExtraSym.FillTransparency
							Case 2 'Border
								thisLazy.Color = AxisDrawer.FillStructureToArgb(WhiskerFill.Fill)
								thisLazy.Transparency = DupExtraSym.FillTransparency
						End Select
					Else
						thisLazy = .TxT.Clone
					End If
					
					'Load layout from base LABEL properties if CustomLayout <> 1,
					'  Assume text exists
					If .CustomLayout = 0 Then
						Call AxisDrawer.CopyTextLayout(Legend.GLab(0).TxT, thisLazy)
					Else
						Call AxisDrawer.CopyTextLayout(.TxT, thisLazy)
					End If
					
					thisLazy.VertAlign(thisLazy.LayType) = 0
					
					If .CustomLabel = 0 Then
						thisLazy.Text = GLabUserLabel(GLab)
						' For the LegendGroupLimit group, a string-table suffix is appended to
						' its label when higher groups exist.
						If GLab = ReportSettings.LegendGroupLimit And GroupMax > ReportSettings.LegendGroupLimit Then
							thisLazy.Text = GLabUserLabel(GLab) & StringTable.GetString(433444)
						End If
					Else
						thisLazy.Text = Legend.GLab(GLab).TxT.Text
					End If
					
					Legend.EntryId = Legend.EntryId + 1
					
					Select Case ExtraSecID
						'1st pass - Setup dimensions for Box Plot loop
						Case 1
							
							'Add new line
							Legend.NumEntries = Legend.NumEntries + 1
							'Entry ID starts with 0
							
							If .CustomTitle = 1 Then
								PlotMath.CalcTextDimensions(RTitle, .TitleWidth, .TitleHeight, g) 'Calc true text lengths - custom title text
							Else
								.TitleWidth = 0
								.TitleHeight = 0
							End If
							maxtitleHeight = .TitleHeight
							maxtitleWidth = .TitleWidth
							
							PlotMath.CalcTextDimensions(thisLazy, .TWidth, .THeight, g) 'Calc true text lengths - base Label text
							
							If .THeight > Legend.MaxTHeight Then Legend.MaxTHeight = .THeight
							maxTWidth = .TWidth
							maxTHeight = .THeight
							
							SLabScalar = Legend.GLab(0).SymbolSize * 0.01
							If .CustomSize = 0 Then
								InternalDimScalar = 1
							Else
								InternalDimScalar = .SymbolSize * 0.01
							End If
							
							'Scale radius by PcntSize
							Select Case Legend.GLabSymDisplayType
								Case 0 'Use symbols (default)
									
									tempsymdim = maxTHeight / 3.4 * SLabScalar * InternalDimScalar
									
									ExtraSym.Shape.Value = -4
									ExtraSym.BorderWidth = 0
									ExtraSym.Radius = tempsymdim
									ExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
									
									If GTPlusGG = 1 Then
										DupExtraSym.Shape.Value = -4
										DupExtraSym.BorderWidth = 0
										DupExtraSym.Radius = tempsymdim
										DupExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
									End If
								' Display type 1 draws no swatch. The radius is zero here, and the
								' draw step in pass 3 is skipped for this type.
								Case 1
									ExtraSym.Shape.Value = -1
									ExtraSym.BorderWidth = 0
									ExtraSym.Radius = 0
									ExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
									
									DupExtraSym.Shape.Value = -1
									DupExtraSym.BorderWidth = 0
									DupExtraSym.Radius = 0
									DupExtraSym.PcntSize = 100 'Need to reset to 100 for use in CalcSymDimensions, otherwise likely to be small
									
							End Select
							.SymRadius = ExtraSym.Radius
							
							'  2nd pass
						Case 2
							maxTWidth = .TWidth
							maxTHeight = .THeight
							maxtitleHeight = .TitleHeight
							maxtitleWidth = .TitleWidth
							ExtraSym.Radius = .SymRadius '  Stored from Pass 1
							
							ExtraSym.PcntSize = 100
							ExtraSym.BorderWidth = 0
							
							DupExtraSym.Radius = .SymRadius
							DupExtraSym.PcntSize = 100
							DupExtraSym.BorderWidth = 0
							
							'3rd Pass
						Case 3
							maxTWidth = .TWidth
							maxTHeight = .THeight
							maxtitleHeight = .TitleHeight
							maxtitleWidth = .TitleWidth
							ExtraSym.Radius = .SymRadius '  Stored from Pass 1
							
							ExtraSym.PcntSize = 100
							ExtraSym.BorderWidth = 0
							
							DupExtraSym.Radius = .SymRadius
							DupExtraSym.PcntSize = 100
							DupExtraSym.BorderWidth = 0
							
							' The shape is set to squares here regardless of display type. Only
							' display type 0 is drawn.
							ExtraSym.Shape.Value = -4
							DupExtraSym.Shape.Value = -4
							
					End Select
					
					If GTPlusGG = GNo Then
						SymbolCount = 1
					Else
						SymbolCount = 2
					End If
					
					'Adjust Spacing for number of Syms
					Select Case Legend.VertSpacingType
						Case 0
							Select Case ExtraSecID
								Case 1
									' The symbol term is 2.8 * radius for each swatch drawn,
									' one or two as given by SymbolCount.
									EntryHeight = MathHelper.Max(maxTHeight, ExtraSym.Radius * 2.8 * SymbolCount)
								Case 2, 3 'Non-parallel layouts after Pass 1
									EntryHeight = Legend.MaxBoxHeight
							End Select
						Case 1
							EntryHeight = MathHelper.Max(maxTHeight, ExtraSym.Radius * 2.8 * SymbolCount)
					End Select
					
					'Reallocate the entry array if there are more data than originally allocated for
					
					If IsNothing(Legend.Entry) Then
						' This starts with a single slot and is grown below to EntryId plus ten
						' spare slots.
						ReDim Legend.Entry(0)
					End If
					
					If (Legend.Entry.Count() - 1) < Legend.EntryId Then ReDim Preserve Legend.Entry(Legend.EntryId + 10)
					
					Select Case ExtraSecID
						
						'1st pass - Setup dimensions for Box Plot loop
						Case 1
							
							If Legend.GLab(GLab).ShowVertSpace <> 0 Then
								Legend.Entry(Legend.EntryId).VerticalSpace = Legend.GLab(GLab).VerticalSpace
							End If
							
						Case 2
							'After setup, all dimensions set
							With Legend.Entry(Legend.EntryId)
								' In this pass ExtraSym.Shape is still -3 from Initialize with
								' zero border, so the width below is Radius * 2.8.
								.Height = Legend.VertPosition
								.TitleHeight = maxtitleHeight
								.TitleWidth = maxtitleWidth
								.WidthText = maxTWidth
								
								Select Case ExtraSym.Shape.Value 'Get scaled radius for entry
									Case -999
										.WidthSymbol = PlotWriter2.CalcSymbolWidth(ExtraSym, g)
									Case Else
										.WidthSymbol = ExtraSym.Radius * 2.8 + ExtraSym.BorderWidth
								End Select
								
								If Legend.GLab(GLab).ShowVertSpace <> 0 Then
									.VerticalSpace = Legend.GLab(GLab).VerticalSpace
								End If
								
							End With
							
						Case 3
							
							'Dimensions in "Pass 2" of the legend have been set.  We can draw now.
							
							'Draw Symbols, Fills, and Text for all Groups/One-way plots
							
							With Legend
								Dim tempsinglesymheight As Single
								
								If Legend.Orientation = 1 Then '  Unique max height for vertical layouts
									tempsinglesymheight = .Entry(.EntryId).MaxHeight
								Else
									tempsinglesymheight = EntryHeight
								End If
								
								Dim StartTextY As Integer = .Top + .MarginInside(2) + .THeightTitle + .SpacingBefore + .Entry(.EntryId).Vert
								
								If .GLab(GLab).CustomTitle = 1 Then  'Print title
									Dim twidthcenter As Single
									
									twidthcenter = .Entry(.EntryId).WidthEntry
									Dim title_x As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortSymbol
									AxisUtil.PrintText(RTitle, twidthcenter, maxtitleHeight, title_x, StartTextY, 1, g)
									If Legend.Orientation = 0 Then
										StartTextY = StartTextY + maxtitleHeight
									End If
								End If
								
								If Legend.Orientation = 1 Then StartTextY = StartTextY + .Entry(.EntryId).MaxTitleHeight
								
								Dim POl_Tx As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortText 'Lower Right of Group
								Dim OStartTextY As Integer = CInt(StartTextY + maxTHeight * 0.05) 'Move down slightly
								
								Dim SX_Center As Single = .Left + .MarginInside(0) + .Entry(.EntryId).HortSymbol + .Entry(.EntryId).SymbolSpace * 0.5! 'Center symbols on width
								Dim SY_Center As Single = StartTextY + tempsinglesymheight / 2.1
								
								Dim OffsetY As Single
								If maxTHeight < tempsinglesymheight Then
									OffsetY = System.Math.Abs(tempsinglesymheight - maxTHeight)
									OStartTextY = OStartTextY + OffsetY * 0.5
								End If
								
								If maxTHeight < .MaxTHeight Then
									Dim thisoffs As Single = System.Math.Abs(.MaxTHeight - maxTHeight)
									POl_Tx = POl_Tx + thisoffs * 0.15
								End If
								
								'Center text vertically to symbol
								
								AxisUtil.PrintText(thisLazy, maxTWidth, EntryHeight, POl_Tx, OStartTextY, 1, g)
								
								If Legend.GLabSymDisplayType = 0 Then
									If GTPlusGG = 1 Then
										' The two swatches are placed one radius above and one
										' radius below the symbol centre. Both use
										' ExtraSym.Radius, which is equal to DupExtraSym's.
										Call PlotShapeDrawer.PlotSymbol(ExtraSym, SX_Center, SY_Center - ExtraSym.Radius, g)
										Call PlotShapeDrawer.PlotSymbol(DupExtraSym, SX_Center, SY_Center + ExtraSym.Radius, g)
									Else
										Call PlotShapeDrawer.PlotSymbol(ExtraSym, SX_Center, SY_Center, g)
										
									End If
								End If
							End With
					End Select
					
					Select Case Legend.VertSpacingType
						Case 0
							Select Case ExtraSecID
								Case 1
									Legend.VertPosition = Legend.VertPosition + EntryHeight  '  First Pass
								Case 2, 3 '  Subsequent Passes
									Legend.VertPosition = Legend.VertPosition + Legend.MaxBoxHeight
							End Select
						Case 1  'Scales to max
							Legend.VertPosition = Legend.VertPosition + EntryHeight
					End Select
					
					Legend.VertPosition = Legend.VertPosition + (Legend.SpacingBefore + Legend.SpacingAfter)
					
					
					'Add vertical space between entries
					If (Legend.Orientation = 0) Then
						If Legend.GLab(GLab).ShowVertSpace <> 0 Then
							Legend.VertPosition = Legend.VertPosition + Legend.GLab(GLab).VerticalSpace
						End If
					End If
					
					Select Case ExtraSecID
						Case 3
							'End for Symbols
						Case 1 'First Pass
							If EntryHeight > Legend.MaxBoxHeight Then Legend.MaxBoxHeight = EntryHeight 'Set max height for each column
						Case 2
							'Second Pass
							If EntryHeight > Legend.MaxBoxHeight Then Legend.MaxBoxHeight = EntryHeight 'Set max height for each column
							
							' Same rule as the symbol legend: the start position stored at the top
							' of pass 2 becomes the entry's total height, spacing included.
							Legend.Entry(Legend.EntryId).Height = Legend.VertPosition - Legend.Entry(Legend.EntryId).Height
					End Select
					
				End If
				
			End With
		Next
		
	End Sub
End Module
End Namespace
