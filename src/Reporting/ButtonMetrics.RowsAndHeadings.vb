' Builds delimited control-description strings for report rows, heading panels and sub-heading
' panels, and tracks a small layout state machine of which control kind is current on the row.
' Each builder bumps the use counter of the cell style at index Rows, fills numbered slots, joins
' them with a separator from StringTable and then calls ApplyKind. ApplyKind rewrites HeaderStyle
' and ShowTotals through ByRef. BuildSubHeadingPanel reads HeaderStyle and IsBold as the preceding
' builder left them, so the order of calls changes the vertical positions produced.
Imports FENBEFEN.Enums

Namespace Reporting

	Partial Module ButtonMetrics
		Partial Public Structure ButtonWidthCalculator


#Region " Public Variables "
            Public Rows As Integer
            Public Columns As Integer
            Public FirstColumn As Integer
            ''' <summary>
            ''' Holds the kind applied by the last builder. BuildRow leaves Header,
            ''' BuildHeadingPanel leaves Indented and BuildSubHeadingPanel leaves Plain, and
            ''' BuildSubHeadingPanel reads it to choose its offset.
            ''' </summary>
            Public HeaderStyle As ButtonCategory
            ''' <summary>
            ''' Must have an element at index Rows before any builder runs, because each builder
            ''' increments CellStyles(Rows).Uses and emits the new count as its first slot.
            ''' </summary>
            Public CellStyles() As ColumnStyle
            Public Padding As Integer
            Public Spacing As Integer
            Public MaxWidth As Integer
            ''' <summary>
            ''' Passed as startsNewRow to every ApplyKind call made by the builders.
            ''' </summary>
            Public StartsNewRow As Boolean
            ''' <summary>
            ''' Passed ByRef as isStacked to ApplyKind, so each builder call resets it to False;
            ''' none of the builders' kinds sets it True.
            ''' </summary>
            Public ShowTotals As Boolean
            Public IsBold As Boolean
            Public IsItalic As Boolean
#End Region

			''' <summary>
			''' Decides which kind becomes current after a control of the given kind and whether
			''' that control is stacked. The Header, Indented, Plain, Line and Wrapped kinds always
			''' take over. Bulleted only clears the stacked flag, and Blank changes nothing. The
			''' remaining kinds take over only at level 0, either on a new row or after particular
			''' kinds on the same row. currentKind is written once at the end, so an unmatched kind
			''' leaves it as it was.
			''' </summary>
			Public Sub ApplyKind(ByVal kind As ButtonCategory, _
						ByRef currentKind As ButtonCategory, _
						ByRef isStacked As Boolean, _
						ByVal level As Integer, _
						ByVal startsNewRow As Boolean)


				'Determine new indent level
                Dim NextIndent As ButtonCategory = currentKind
                Select Case kind

                    Case ButtonCategory.Blank

                    ' These kinds replace the current kind at any level and clear stacking;
                    ' BuildRow, BuildHeadingPanel and BuildSubHeadingPanel all pass one of them.
                    Case ButtonCategory.Header, ButtonCategory.Indented, ButtonCategory.Plain, _
                        ButtonCategory.Line
                        NextIndent = kind
                        isStacked = False
                    ' Wrapped replaces the current kind but leaves isStacked as it was.
                    Case ButtonCategory.Wrapped
                        NextIndent = kind

                    Case ButtonCategory.Centered, ButtonCategory.Numbered
                        ' Only a control starting a new row at level 0 becomes the current kind; otherwise
                        ' the previous kind stays.
                        If startsNewRow And level = 0 Then NextIndent = kind
                    ' At a level above 0 none of these kinds changes the current kind or the
                    ' stacked flag.
                    Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Banner, _
                        ButtonCategory.Spreadsheet, ButtonCategory.Footer, ButtonCategory.Caption
                        If startsNewRow And level = 0 Then
                            NextIndent = kind
                        ElseIf level = 0 Then
                            Select Case currentKind

                                ' Only after these kinds does a control on the same row become current,
                                ' and it is then marked as stacked under them.
                                Case ButtonCategory.Underline, ButtonCategory.Centered, ButtonCategory.Numbered, _
                                    ButtonCategory.Bordered, ButtonCategory.Divider
                                    NextIndent = kind
                                    isStacked = True
                            End Select
                        End If
					' Same-row replacement here is narrower than for the kinds above: only
					' Numbered gives way, and isStacked is never touched.
					Case ButtonCategory.Underline, ButtonCategory.Bordered, ButtonCategory.Divider
                        If startsNewRow And level = 0 Then
                            NextIndent = kind
                        ElseIf level = 0 Then
                            ' On the same row, only a preceding Numbered kind is replaced.
                            If currentKind = ButtonCategory.Numbered Then NextIndent = kind
                        End If
					' Bulleted never becomes the current kind; it only clears stacking.
					Case ButtonCategory.Bulleted
                        isStacked = False

				End Select

				'Set new indent level
                currentKind = NextIndent

			End Sub

            ''' <summary>
            ''' Maps a control type to its layout kind for ApplyKind. Several control types share a
            ''' kind, such as every text-box and spin variant mapping to Italic and every chart
            ''' button to Wrapped. Any type not listed falls through to Blank, which ApplyKind
            ''' ignores.
            ''' </summary>
            Friend Function KindFor(ByVal buttonKind As _ButtonType) As ButtonCategory
                Dim category As ButtonCategory = ButtonCategory.Blank
                Select Case buttonKind
                    Case _ButtonType.TextBoxVarsMultiLine_0, _ButtonType.TextBox_3, _ButtonType.TextBoxSingleVar_5, _
                        _ButtonType.Spin_7, _ButtonType.TextBoxSingleVar_13, _ButtonType.TextBox_15, _
                        _ButtonType.TextBoxVarsMultiLine_30, _ButtonType.TextBoxSingleVar_31, _
                        _ButtonType.TextBoxDataBaseName_32, _ButtonType.TextBoxScroll_33, _
                        _ButtonType.TextBoxSingleVarOutput_49, _ButtonType.TextBoxVarsMultiLineOutput_99
                        category = ButtonCategory.Italic
                    Case _ButtonType.List_1, _ButtonType.Combo_4, _ButtonType.List_40, _
                        _ButtonType.Combo_41, _ButtonType.List_42, _ButtonType.ComboVarSel_43, _
                        _ButtonType.ComboVarSel_44, _ButtonType.Combo_45
                        category = ButtonCategory.Bold
                    Case _ButtonType.HeadingPanel_36
                        category = ButtonCategory.Indented
                    Case _ButtonType.SubHeadingPanel_26
                        category = ButtonCategory.Plain
                    Case _ButtonType.Line_51
                        category = ButtonCategory.Line
                    Case _ButtonType.SolveForList_100
                        category = ButtonCategory.Header
                    Case _ButtonType.CheckBox_2
                        category = ButtonCategory.Underline
                    Case _ButtonType.CheckBoxButton_29
                        category = ButtonCategory.Divider
                    Case _ButtonType.ButtonAction_97
                        category = ButtonCategory.Banner
                    Case _ButtonType.Label_6
                        category = ButtonCategory.Numbered
                    Case _ButtonType.LabelTitle_27
                        category = ButtonCategory.Centered
                    Case _ButtonType.VertSpacer_28
                        category = ButtonCategory.Spacer
                    Case _ButtonType.RadioButton_25
                        category = ButtonCategory.Bordered
                    Case _ButtonType.ButtonTools_24, _ButtonType.ButtonSpreadSheet_48
                        category = ButtonCategory.Bulleted
                    Case _ButtonType.Spreadsheet_101
                        category = ButtonCategory.Spreadsheet
                    Case _ButtonType.CheckedListBox_102
                        category = ButtonCategory.Caption
                    Case _ButtonType.ButtonScatterPlot_46, _ButtonType.ButtonHistogram_47, _ButtonType.ButtonScatterPlotGS_50, _
                       _ButtonType.ButtonScatterPlot3D_52, _ButtonType.ButtonSurfacePlot3D_53, _
                       _ButtonType.ButtonScatterPlotError_54, _
                       _ButtonType.Button3DBarChart1_56, _ButtonType.Button3DBarChart2_57, _ButtonType.ButtonDemingRegPlot_58, _
                       _ButtonType.ButtonBlandAltman_59, _ButtonType.ButtonProbPlot_60, _ButtonType.ButtonBoxPlot1_61, _
                       _ButtonType.ButtonBoxPlot2_62, _
                       _ButtonType.ButtonDensityPlot1_63, _ButtonType.ButtonDensityPlot2_64, _
                       _ButtonType.ButtonDotPlot1_65, _ButtonType.ButtonDotPlot2_66, _
                       _ButtonType.ButtonErrorBarPlot1_67, _ButtonType.ButtonErrorBarPlot2_68, _
                       _ButtonType.ButtonPercentilePlot1_69, _ButtonType.ButtonPercentilePlot2_70, _
                       _ButtonType.ButtonBarChart1_71, _ButtonType.ButtonBarChart2_72, _ButtonType.ButtonParetoChart_73, _
                       _ButtonType.ButtonGrpSeq_74, _ButtonType.ButtonDblDendro_75, _
                       _ButtonType.ButtonPieChart_77, _ButtonType.ButtonContourPlot_78, _
                       _ButtonType.ButtonLinePlot_79, _ButtonType.ButtonRosePlot_80, _
                       _ButtonType.ButtonHistogram1_81, _ButtonType.ButtonHistogram2_82, _
                       _ButtonType.ButtonDendrogram_83, _ButtonType.ButtonForestPlot_84, _
                       _ButtonType.ButtonQCPlot_85, _ButtonType.ButtonMosaicPlot_86, _
                       _ButtonType.ButtonCFPlot_94, _
                       _ButtonType.ButtonComboPlot1_95, _ButtonType.ButtonComboPlot2_96, _
                        _ButtonType.ButtonErrorBarMeansPlot1_103, _ButtonType.ButtonErrorBarMeansPlot2_104, _
                        _ButtonType.ButtonErrorBarDiffsPlot1_105, _ButtonType.ButtonErrorBarDiffsPlot2_106, _
                        _ButtonType.ButtonErrorBarDiffsPlot2G1_107
                        category = ButtonCategory.Wrapped
                    Case _ButtonType.DateTimeBox_98
                        category = ButtonCategory.Footer

                End Select
                Return category
            End Function

            ''' <summary>
            ''' A zero Width keeps the existing MaxWidth, so zero cannot be used to clear it.
            ''' </summary>
            Public Sub SetXOffset(ByVal Width As Integer)
                MaxWidth = If(Width <> 0, Width, MaxWidth)
            End Sub

            ''' <summary>
            ''' Despite the name, this writes FirstColumn, the vertical position that the heading
            ''' builders use as their default top; zero leaves it unchanged.
            ''' </summary>
            Public Sub SetYOffset(ByVal Height As Integer)
                FirstColumn = If(Height <> 0, Height, FirstColumn)
            End Sub

            ''' <summary>
            ''' The text parameters are read with CDbl, so each must be numeric; a value of zero in
            ''' any of them selects a default. Slot 0 of parts is never filled, and slots 1 to 12
            ''' are joined with the separator placed only between slots, giving eleven separators
            ''' and no trailing one.
            ''' </summary>
            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal flags As Integer, ByVal options As String, ByVal widthText As String, _
                        ByVal topText As String, ByVal heightText As String, ByVal index As Integer) As String
                Dim defaultHeight As Integer = 50
                ' A zero height falls back to 50; otherwise the text itself is converted, so "80"
                ' gives 80.
                Dim heightValue As Integer = CInt(If(CDbl(heightText) = 0, defaultHeight, heightText))
                ' Centres the control against the 50-unit default and adds 6. For example, height
                ' 80 gives (80 - 50) / 2 + 6 = 21, and height 50 gives 6.
                Dim topOffset As Integer = CInt((heightValue - 50) / 2 + 6)
                ' Columns accumulates the heights of all rows built, including defaulted ones, and
                ' is never reset in this structure.
                Columns += heightValue
                Dim count As Integer
                Dim result As String
                Dim parts() As String
                Dim k As Integer
                ' Rows indexes CellStyles directly, while slot 3 emits Rows - 1.
                CellStyles(Rows).Uses += 1
                count = 12
                ReDim parts(count)
                parts(1) = CStr(CellStyles(Rows).Uses)
                parts(2) = CStr(100)
                parts(3) = CStr(Rows - 1)
                ' An explicit nonzero top overrides the centred offset computed above.
                parts(4) = CStr(If(CDbl(topText) = 0, topOffset, topText))
                parts(5) = StringTable.GetString(1362063) & index.ToString()
                parts(6) = CStr(heightValue)
                ' The defaults are width 200 and flags 1022; a zero from any overload selects
                ' them.
                parts(7) = CStr(If(CDbl(widthText) = 0, 200, widthText))
                parts(8) = CStr(If(flags = 0, 1022, flags))
                parts(9) = firstValue.ToString()
                parts(10) = secondValue.ToString()
                parts(11) = caption
                parts(12) = options
                ' result starts as Nothing, which VB concatenation treats as an empty string, so
                ' the first slot is appended without a leading separator.
                For k = 1 To count
                    result = result & parts(k) & If(k < count, StringTable.GetString(76846), "")
                Next
                ' Marks the row as the current Header kind, which also clears ShowTotals and makes
                ' a following sub-heading take the Else branch of its offset choice.
                ApplyKind(ButtonCategory.Header, HeaderStyle, ShowTotals, 0, StartsNewRow)
                Return result
            End Function

            ''' <summary>
            ''' The shorter overloads pass "0" for every unspecified text value and 0 for flags, so
            ''' the main overload applies its defaults. A width or height of 0 passed here also gets
            ''' the default.
            ''' </summary>
            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal options As String, ByVal index As Integer) As String
                Return BuildRow(caption, firstValue, secondValue, 0, options, CStr(0), CStr(0), CStr(0), index)
            End Function

            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal options As String, ByVal index As Integer, ByVal width As Integer) As String
                Return BuildRow(caption, firstValue, secondValue, 0, options, CStr(width), CStr(0), CStr(0), index)
            End Function

            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal options As String, ByVal index As Integer, ByVal width As Integer, ByVal height As Integer) As String
                Return BuildRow(caption, firstValue, secondValue, 0, options, CStr(width), CStr(0), CStr(height), index)
            End Function

            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal flags As Integer, ByVal options As String, ByVal index As Integer, ByVal width As Integer) As String
                Return BuildRow(caption, firstValue, secondValue, flags, options, CStr(width), CStr(0), CStr(0), index)
            End Function

            Public Function BuildRow(ByVal caption As String, ByVal firstValue As Integer, ByVal secondValue As Integer, _
                        ByVal flags As Integer, ByVal options As String, ByVal index As Integer) As String
                Return BuildRow(caption, firstValue, secondValue, flags, options, CStr(0), CStr(0), CStr(0), index)
            End Function

            ''' <summary>
            ''' Emits a ten-slot heading description and resets the vertical cursor. The width from
            ''' CalculateWidth goes into slot 4, and the width argument, which defaults to 600, goes
            ''' into slot 7.
            ''' </summary>
            Public Function BuildHeadingPanel(ByVal caption As String, Optional ByVal width As Integer = 0, _
                        Optional ByVal top As Integer = 0, Optional ByVal size As Integer = 0) As String
                Dim count As Integer
                Dim result As String
                Dim parts() As String
                Dim widthValue As Integer = CalculateWidth(_ButtonType.HeadingPanel_36, 0, size, 0, False)
                ' Resets the vertical position to 25 on every heading, so a nonzero top argument
                ' overrides only slot 5 and leaves FirstColumn at 25 for later sub-headings.
                FirstColumn = 25
                Padding = Spacing
                IsItalic = False
                Dim k As Integer
                CellStyles(Rows).Uses += 1
                count = 10
                ReDim parts(count)
                parts(1) = CStr(CellStyles(Rows).Uses)
                parts(2) = StringTable.GetString(92751)
                parts(3) = CStr(Rows - 1)
                parts(4) = CStr(widthValue)
                parts(5) = CStr(If(top <> 0, top, FirstColumn))
                parts(6) = CStr(0)
                parts(7) = CStr(If(width = 0, 600, width))
                parts(8) = StringTable.GetString(15026)
                parts(9) = StringTable.GetString(28070)
                parts(10) = caption & StringTable.GetString(1362070)
                For k = 1 To count
                    result = result & parts(k) & If(k < count, StringTable.GetString(76846), "")
                Next
                ' Makes Indented current, so the next sub-heading adds 13 to FirstColumn: 25 + 13
                ' = 38 right after a heading.
                ApplyKind(ButtonCategory.Indented, HeaderStyle, ShowTotals, 0, StartsNewRow)
                ' Cleared after a heading so that a sub-heading following a row picks the +3
                ' offset rather than -7.
                IsBold = False
                Return result
            End Function

            ''' <summary>
            ''' Emits a sub-heading description whose top is FirstColumn shifted according to the
            ''' kind that came before it. Slot 7 defaults to 595, five less than the heading's 600.
            ''' </summary>
            Public Function BuildSubHeadingPanel(ByVal caption As String, Optional ByVal width As Integer = 0, _
                        Optional ByVal top As Integer = 0, Optional ByVal level As Integer = 0, _
                        Optional ByVal size As Integer = 0) As String
                Dim count As Integer
                Dim result As String
                Dim parts() As String
                Dim widthValue As Integer = CalculateWidth(_ButtonType.SubHeadingPanel_26, level, size, 0, False)
                ' After a heading FirstColumn rises by 13. After another sub-heading it stays the
                ' same, since HeaderStyle is then Plain. After anything else it rises by 3, or
                ' falls by 7 if the last panel was a sub-heading (IsBold True). For example,
                ' heading, row, sub-heading gives 25 + 3 = 28.
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 13
                    Case ButtonCategory.Plain

                    Case Else
                        If Not IsBold Then
                            FirstColumn += 3
                        Else
                            FirstColumn += -7
                        End If
                End Select
                Padding = Spacing
                IsItalic = False
                Dim k As Integer
                CellStyles(Rows).Uses += 1
                count = 10
                ReDim parts(count)
                parts(1) = CStr(CellStyles(Rows).Uses)
                parts(2) = StringTable.GetString(92751)
                parts(3) = CStr(Rows - 1)
                parts(4) = CStr(widthValue)
                ' The adjustment above is applied to FirstColumn even when an explicit top is
                ' passed and used instead.
                parts(5) = CStr(If(top = 0, FirstColumn, top))
                parts(6) = CStr(0)
                parts(7) = CStr(If(width = 0, 595, width))
                parts(8) = StringTable.GetString(15026)
                parts(9) = StringTable.GetString(5586)
                parts(10) = caption & StringTable.GetString(337488)
                For k = 1 To count
                    result = result & parts(k) & If(k < count, StringTable.GetString(76846), "")
                Next
                ' Plain is taken at any level, so the level argument has no effect on the outcome
                ' here and HeaderStyle becomes Plain.
                ApplyKind(ButtonCategory.Plain, HeaderStyle, ShowTotals, level, StartsNewRow)
                ' Recorded so that a later sub-heading following a row moves up by 7 instead of
                ' down by 3.
                IsBold = True
                Return result
            End Function

		End Structure

	End Module

End Namespace
