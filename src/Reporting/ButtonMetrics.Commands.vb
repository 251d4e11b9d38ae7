' Builds delimited command strings that describe report buttons, each one a parts array filled
' from index 1 and joined with a separator read from StringTable. BuildButtonCommand and
' BuildFullCommand are the shared builders: the plot functions and BuildCommandWithOptions only
' choose a button type and defaults before calling them, while BuildToolButtonCommand and
' ActionCommand build their own strings. Every builder increments the use counter of the current
' row's cell style, writes that counter as field 1, and calls ApplyKind only after the string is
' complete. Several builders also read or advance the layout fields FirstColumn and Padding by
' HeaderStyle, so the order of calls changes where later buttons land.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Math

Imports RENLEVO
Imports FENBEFEN.TFResult._Decoder

Imports RENLEVO.Enums

Namespace Reporting
Partial Module ButtonMetrics
	
    Partial Structure ButtonWidthCalculator

        ''' <summary>
        ''' Builds a ten-field command for one of five tool buttons with a fixed 27 by 27 size. A
        ''' zero position or helpId means the default is used; CalculateWidth turns columnCount and
        ''' columnOffset into field 4.
        ''' </summary>
        Function BuildToolButtonCommand(ByVal tool As FENBEFEN.Enums._ToolButton, Optional ByVal position As Integer = 0, Optional ByVal helpId As Integer = 0, Optional ByVal columnCount As Integer = 0, Optional ByVal columnOffset As Integer = 0) As String

            Dim buttonWidth As Integer
            Dim caption As String
            Dim buttonHeight As Integer
            Dim defaultPosition As Integer

            ' Only Indented and Plain set a base position; any other HeaderStyle leaves it at 0.
            Select Case HeaderStyle
                Case ButtonCategory.Indented
                    defaultPosition = 611

                Case ButtonCategory.Plain
                    defaultPosition = 601
            End Select

            buttonWidth = 27
            buttonHeight = 27

            Dim buttonType As FENBEFEN.Enums._ButtonType
            Dim width As Integer

            buttonType = FENBEFEN.Enums._ButtonType.ButtonTools_24
            ' The 4 is added for every style, so Indented gives 615, Plain gives 605 and any other
            ' style gives 4.
            defaultPosition += 4
            width = CalculateWidth(buttonType, columnCount, columnOffset, 0, False)

            ' A tool not listed here leaves caption unassigned and helpId as passed. A nonzero
            ' helpId from the caller is never overwritten.
            Select Case tool
                Case FENBEFEN.Enums._ToolButton.ChiSquare
                    caption = StringTable.GetString(337088)
                    If helpId = 0 Then
                        helpId = 1777
                    End If

                Case FENBEFEN.Enums._ToolButton.OddsRatio
                    caption = StringTable.GetString(337158)
                    If helpId = 0 Then
                        helpId = 1460
                    End If

                Case FENBEFEN.Enums._ToolButton.Survival
                    caption = StringTable.GetString(337277)
                    If helpId = 0 Then
                        helpId = 2146
                    End If

                Case FENBEFEN.Enums._ToolButton.SDMeans
                    caption = StringTable.GetString(337346)
                    If helpId = 0 Then
                        helpId = 1425
                    End If

                Case FENBEFEN.Enums._ToolButton.StdDev
                    caption = StringTable.GetString(337431)
                    If helpId = 0 Then
                        helpId = 1424
                    End If
            End Select

            ' The counter is bumped before it is written, so field 1 carries the new count. Rows
            ' indexes CellStyles directly, while field 3 stores Rows - 1.
            CellStyles(Rows).Uses += 1

            Dim lastIndex As Integer = 10
            ' Element 0 is never filled or joined; fields run from 1 to lastIndex.
            Dim parts(0 To lastIndex) As String

            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(buttonType).ToString()
            parts(3) = Rows - 1
            parts(4) = width
            ' A caller's nonzero position replaces the style default; with Plain and position 0
            ' this field is 605.
            parts(5) = If(position = 0, defaultPosition, position)
            parts(6) = buttonWidth.ToString()
            parts(7) = buttonHeight.ToString()

            parts(8) = helpId.ToString()
            parts(9) = StringTable.GetString(28070)
            parts(10) = caption

            Dim partIndex As Integer
            Dim result As String

            ' Neighbouring fields get the separator between them and none follows the last, so ten
            ' fields produce nine separators.
            For partIndex = 1 To lastIndex
                result += parts(partIndex) & If(partIndex < lastIndex, StringTable.GetString(76846), "")
            Next partIndex

            ' ApplyKind runs last, so every layout field read above still holds its value from
            ' before this button.
            ApplyKind(ButtonCategory.Bulleted, HeaderStyle, ShowTotals, columnCount, StartsNewRow)

            Return result

        End Function

        ''' <summary>
        ''' Builds the command for a plot button; buttonType decides whether the string has 11, 12
        ''' or 14 fields. When index is positive, a check-box command is also stored in
        ''' commands(index), so the caller's array must reach that index.
        ''' </summary>
        Function BuildButtonCommand(ByVal buttonType As FENBEFEN.Enums._ButtonType, _
            ByVal index As Integer, ByRef commands() As String, Optional ByVal subType As Integer = 0, _
            Optional ByVal position As Integer = 0, _
            Optional ByVal setting1 As Integer = 0, _
            Optional ByVal setting2 As Integer = 1, _
            Optional ByVal setting3 As Integer = 1, _
            Optional ByVal helpId As Integer = 0, _
            Optional ByVal columnCount As Integer = 0, _
            Optional ByVal columnOffset As Integer = 0) As String

            Dim lastIndex As Integer
            Dim parts() As String

            Dim result As String

            Dim width As Integer = CalculateWidth(buttonType, columnCount, columnOffset, 0, False)

            Dim defaultPosition As Integer

            ' With FirstColumn 50: Indented first raises it to 60 and gives 63, the listed styles
            ' give 53, and any other style gives 60. The Indented increase is kept, so each such
            ' call moves later buttons right.
            Select Case HeaderStyle
                Case ButtonCategory.Indented
                    FirstColumn += 10
                    defaultPosition = FirstColumn + 3
                
                Case ButtonCategory.Centered, _
                    ButtonCategory.Divider, _
                    ButtonCategory.Wrapped, _
                    ButtonCategory.Underline, _
                    ButtonCategory.Bold
                
                    defaultPosition = FirstColumn + 3

                Case Else
                    defaultPosition = FirstColumn + 10

            End Select

            ' 0 means no help id was given; a nonzero value passes through unchanged.
            If helpId = 0 Then
                helpId = 1423
            End If

            CellStyles(Rows).Uses += 1

            ' Base layout of 11 fields; some button types below grow the array.
            lastIndex = 11

            ReDim parts(0 To lastIndex)

            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(buttonType).ToString()
            parts(3) = Rows - 1
            parts(4) = width
            parts(5) = If(position = 0, defaultPosition, position)
            ' Fields 6 and 7 both come from the same string-table entry.
            parts(6) = StringTable.GetString(5768)
            parts(7) = StringTable.GetString(5768)
            parts(8) = helpId.ToString()

            parts(9) = StringTable.GetString(46862)
            ' index is written as field 10 even when it is 0 and no check box is made.
            parts(10) = index

            ' Field 11 always holds subType except in the Case Else branch; only the listed types
            ' carry setting values.
            Select Case buttonType
                Case FENBEFEN.Enums._ButtonType.ButtonScatterPlot_46, _
                    FENBEFEN.Enums._ButtonType.ButtonBlandAltman_59, _
                    FENBEFEN.Enums._ButtonType.ButtonScatterPlot3D_52, _
                    FENBEFEN.Enums._ButtonType.ButtonScatterPlotError_54, _
                    FENBEFEN.Enums._ButtonType.ButtonDemingRegPlot_58, _
                    FENBEFEN.Enums._ButtonType.ButtonGrpSeq_74
                    
                    lastIndex = 14
                    ' Preserve keeps fields 1 to 11 already filled; fields 12 to 14 follow.
                    ReDim Preserve parts(0 To lastIndex)

                    parts(11) = subType.ToString()
                    parts(12) = setting1.ToString()
                    parts(13) = setting2.ToString()
                    parts(14) = setting3.ToString()

                Case FENBEFEN.Enums._ButtonType.Button3DBarChart1_56, _
                    FENBEFEN.Enums._ButtonType.Button3DBarChart2_57, _
                    FENBEFEN.Enums._ButtonType.ButtonBarChart1_71, _
                    FENBEFEN.Enums._ButtonType.ButtonBarChart2_72, _
                    FENBEFEN.Enums._ButtonType.ButtonContourPlot_78, _
                    FENBEFEN.Enums._ButtonType.ButtonForestPlot_84, _
                    FENBEFEN.Enums._ButtonType.ButtonHistogram_47, _
                    FENBEFEN.Enums._ButtonType.ButtonLinePlot_79, _
                    FENBEFEN.Enums._ButtonType.ButtonMosaicPlot_86, _
                    FENBEFEN.Enums._ButtonType.ButtonQCPlot_85, _
                    FENBEFEN.Enums._ButtonType.ButtonSurfacePlot3D_53

                    parts(11) = subType.ToString()

                Case FENBEFEN.Enums._ButtonType.ButtonCFPlot_94, _
                    FENBEFEN.Enums._ButtonType.ButtonProbPlot_60

                    lastIndex = 12
                    ' This group carries subType and setting1 only, giving 12 fields; setting2 and
                    ' setting3 are dropped.
                    ReDim Preserve parts(0 To lastIndex)

                    parts(11) = subType.ToString()
                    parts(12) = setting1.ToString()

                ' Any type not listed above, such as the dendrogram, ends up here and its subType
                ' is not written.
                Case Else

                    ' With an empty last field the string ends in a separator with nothing after
                    ' it.
                    parts(11) = ""

            End Select

            Dim partIndex As Integer


            For partIndex = 1 To lastIndex
                result += parts(partIndex) & If(partIndex < lastIndex, StringTable.GetString(76846), "")
            Next partIndex

            ApplyKind(ButtonCategory.Wrapped, HeaderStyle, ShowTotals, columnCount, StartsNewRow)

            ' The check-box position is taken from the finished fields 5 and 6, so it follows any
            ' caller position override.
            If index > 0 Then
                ' The check box goes 24 units in from the button's right edge: position 100 and a
                ' field-6 width of 60 give 136. A width hidden in the string table reads as 0.
                ' commands must have an element at index.
                commands(index) = BuildDefaultCheckBoxButton(CInt(parts(5)) + CInt(Val(parts(6))) - 24)
            End If

            Return result

        End Function

        ''' <summary>
        ''' The histogram is in the subType-only group, so the setting values passed here never
        ''' reach the string.
        ''' </summary>
        Public Function HistogramCommand(ByVal subType As FENBEFEN.Enums._HistoPlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonHistogram_47, index, commands, subType, position, , 1, 1)

        End Function

        ''' <summary>
        ''' The scatter type writes all 14 fields, so subType and the three settings appear as
        ''' fields 11 to 14.
        ''' </summary>
        Function ScatterPlotCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal setting2 As Integer = 1, Optional ByVal setting3 As Integer = 1) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonScatterPlot_46, index, commands, subType, position, setting1, setting2, setting3)

        End Function

        Function ScatterErrorPlotCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal setting2 As Integer = 1, Optional ByVal setting3 As Integer = 1) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonScatterPlotError_54, index, commands, subType, position, setting1, setting2, setting3)

        End Function

        ''' <summary>
        ''' Group sequence plots share the scatter layout and also produce 14 fields.
        ''' </summary>
        Function GroupSequenceCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal setting2 As Integer = 1, Optional ByVal setting3 As Integer = 1) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonGrpSeq_74, index, commands, subType, position, setting1, setting2, setting3)

        End Function

        Function BlandAltmanCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal setting2 As Integer = 1, Optional ByVal setting3 As Integer = 1) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonBlandAltman_59, index, commands, subType, position, setting1, setting2, setting3)

        End Function

        Function DemingRegressionCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal setting2 As Integer = 1, Optional ByVal setting3 As Integer = 1) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonDemingRegPlot_58, index, commands, subType, position, setting1, setting2, setting3)

        End Function

        ''' <summary>
        ''' The chart state is passed as the subType field; line plots write only field 11, making
        ''' 11 fields.
        ''' </summary>
        Function LinePlotCommand(ByVal subType As PlotWriter.ChartState, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonLinePlot_79, index, commands, subType, position)

        End Function

        Function ForestPlotCommand(ByVal subType As FENBEFEN.Enums._ForestSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonForestPlot_84, index, commands, subType, position)

        End Function

        ''' <summary>
        ''' helpId is forwarded by skipping setting2 and setting3; this type writes subType and
        ''' setting1 only, so those two defaults are unused.
        ''' </summary>
        Function CumulativeFailurePlotCommand(ByVal subType As FENBEFEN.Enums._PlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0, Optional ByVal helpId As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonCFPlot_94, index, commands, subType, position, setting1, , , helpId)

        End Function

        ''' <summary>
        ''' Probability plots share the 12-field layout with cumulative failure plots.
        ''' </summary>
        Public Function ProbabilityPlotCommand(ByVal subType As FENBEFEN.Enums._ProbPlotSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0, Optional ByVal setting1 As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonProbPlot_60, index, commands, subType, position, setting1)

        End Function

        Function ContourPlotCommand(ByVal subType As FENBEFEN.Enums._ContourSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonContourPlot_78, index, commands, subType, position)

        End Function

        ''' <summary>
        ''' ButtonDblDendro_75 matches none of the listed cases, so the subType passed here is
        ''' discarded and field 11 is empty.
        ''' </summary>
        Function DendrogramCommand(ByVal subType As FENBEFEN.Enums._ContourSubType, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonDblDendro_75, index, commands, subType, position)

        End Function

        ''' <summary>
        ''' The line-style value is converted to an Integer subType and written as field 11.
        ''' </summary>
        Function QualityControlPlotCommand(ByVal subType As DensityPlotTypes.PlotLineStyles, ByVal index As Integer, ByRef commands() As String, Optional ByVal position As Integer = 0) As String

            Return BuildButtonCommand(FENBEFEN.Enums._ButtonType.ButtonQCPlot_85, index, commands, subType, position)

        End Function

        ''' <summary>
        ''' Builds an 11-field command for an action button with a caption and help id. The
        ''' calculated width goes to field 4, while fields 6 and 7 keep the raw width and height, 0
        ''' when omitted.
        ''' </summary>
        Function ActionCommand(ByVal caption As String, ByVal helpId As Integer, Optional ByVal position As Integer = 0, Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal columnCount As Integer = 0, Optional ByVal columnOffset As Integer = 0) As String

            Dim result As String
            Dim partIndex As Integer
            Dim lastIndex As Integer

            Dim calculatedWidth As Integer = CalculateWidth(FENBEFEN.Enums._ButtonType.ButtonAction_97, columnCount, columnOffset, width, False)

            ' When IsItalic is set, neither FirstColumn nor Padding is touched. Otherwise Indented
            ' adds 10 to FirstColumn, and Plain adds 7 to it and takes 10 from Padding; both
            ' changes persist for later buttons.
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select

            End If

            CellStyles(Rows).Uses += 1

            lastIndex = 11
            Dim parts(0 To lastIndex) As String

            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(FENBEFEN.Enums._ButtonType.ButtonAction_97).ToString()
            parts(3) = Rows - 1
            parts(4) = calculatedWidth
            ' The default is read after the shift, so Plain with FirstColumn 40 gives 50.
            parts(5) = If(position = 0, FirstColumn + 3, position)
            parts(6) = width.ToString()
            parts(7) = height.ToString()
            parts(8) = helpId.ToString()
            parts(9) = StringTable.GetString(5586)
            parts(10) = caption

            ' parts(11) is never assigned, so the string ends with a separator after the caption.
            For partIndex = 1 To lastIndex
                result += parts(partIndex) & If(partIndex < lastIndex, StringTable.GetString(76846), "")
            Next

            ApplyKind(ButtonCategory.Banner, HeaderStyle, ShowTotals, columnCount, StartsNewRow)

            Return result

        End Function

        ''' <summary>
        ''' Builds a command whose category comes from KindFor(buttonType). Field 5 packs the left
        ''' and top positions into one field, and a Footer category drops tagValue, leaving 13
        ''' fields instead of 14.
        ''' </summary>
        Private Function BuildFullCommand(ByVal buttonType As FENBEFEN.Enums._ButtonType, _
            ByVal caption As String, _
            ByVal styleValue As Integer, _
            ByVal tagValue As Integer, ByVal helpId As Integer, _
            Optional ByVal extraText As String = "", _
            Optional ByVal height As Integer = 0, Optional ByVal leftPosition As Integer = 0, _
            Optional ByVal topPosition As Integer = 0, Optional ByVal width As Integer = 0, _
            Optional ByVal columnCount As Integer = 0, _
            Optional ByVal columnOffset As Integer = 0, Optional ByVal setting1 As Integer = 0, _
            Optional ByVal setting2 As Integer = 0) As String

            Dim result As String
            Dim category As ButtonCategory = KindFor(buttonType)
            Dim lastIndex As Integer
            Dim partIndex As Integer
            Dim calculatedWidth As Integer = CalculateWidth(buttonType, columnCount, columnOffset, width, False)

            ' Same column and padding shift as ActionCommand, applied before the defaults below
            ' read FirstColumn and Padding.
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select

            End If

            CellStyles(Rows).Uses += 1

            lastIndex = 14
            Dim parts(0 To lastIndex) As String

            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(buttonType).ToString()
            parts(3) = Rows - 1
            parts(4) = calculatedWidth
            ' With both positions 0, FirstColumn 40 and Padding 12, this field is 40, then the
            ' entry joined from string table 50054, then 12. Each coordinate falls back on its
            ' own.
            parts(5) = (If(leftPosition = 0, FirstColumn, leftPosition)) & StringTable.GetString(50054) & (If(topPosition = 0, Padding, topPosition))
            parts(6) = width
            ' A zero height falls back to MaxWidth.
            parts(7) = (If(height = 0, MaxWidth, height)).ToString()
            parts(8) = helpId.ToString()
            parts(9) = styleValue.ToString()
            parts(10) = tagValue.ToString()
            parts(11) = caption
            parts(12) = extraText
            parts(13) = setting1.ToString()
            parts(14) = setting2.ToString()

            For partIndex = 1 To lastIndex
                ' For a Footer, field 10 and its separator are both skipped, so no empty slot
                ' appears between fields 9 and 11.
                If partIndex <> 10 OrElse category <> ButtonCategory.Footer Then
                    result += parts(partIndex) & If(partIndex < lastIndex, StringTable.GetString(76846), "")
                End If
            Next

            ' The category from KindFor is also what goes to ApplyKind, so layout follows the
            ' button type.
            ApplyKind(category, HeaderStyle, ShowTotals, columnCount, StartsNewRow)

            Return result

        End Function

        ''' <summary>
        ''' Public entry to BuildFullCommand that always sends tagValue 0 and passes width through
        ''' ScaleWidth first.
        ''' </summary>
        Public Function BuildCommandWithOptions(ByVal buttonType As FENBEFEN.Enums._ButtonType, _
            ByVal caption As String, ByVal styleValue As Integer, ByVal helpId As Integer, Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, _
            Optional ByVal leftPosition As Integer = 0, Optional ByVal topPosition As Integer = 0, Optional ByVal extraText As String = "", _
            Optional ByVal columnCount As Integer = 0, Optional ByVal columnOffset As Integer = 0, Optional ByVal setting1 As Integer = 0, _
            Optional ByVal setting2 As Integer = 0) As String

            ' The arguments are reordered to BuildFullCommand's parameter order. The scaled width
            ' feeds both CalculateWidth and the raw width in field 6.
            Return BuildFullCommand(buttonType, caption, styleValue, 0, helpId, extraText, height, leftPosition, topPosition, ScaleWidth(width), columnCount, columnOffset, setting1, setting2)

        End Function

    End Structure

End Module
End Namespace
