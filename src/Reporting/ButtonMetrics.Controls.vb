' Produces one separator-joined text line per control, such as buttons, text boxes, check boxes,
' radio buttons and labels, by filling a numbered field array and concatenating it. Each builder
' first gets a width from CalculateWidth. It may then shift the shared FirstColumn and Padding
' according to HeaderStyle and IsItalic, bump the use count of the current CellStyles row and
' write the fields. Finally it calls ApplyKind with a category so the shared layout state is
' updated for the next control. Because FirstColumn, Padding and the use counter change on every
' call, the order in which controls are built decides their positions and sequence numbers. Most
' public button and text-box builders are thin wrappers over BuildControlLine that fix some
' arguments or derive a size.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module ButtonMetrics

    Partial Structure ButtonWidthCalculator

        ''' <summary>
        ''' Shared builder for the generic control kinds; returns fields 1 to 14 joined by the
        ''' GetString(76846) separator. A zero width, left or top falls back to MaxWidth,
        ''' FirstColumn or Padding, so a caller cannot request an explicit zero for these.
        ''' </summary>
        Private Function BuildControlLine(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueText As String, ByVal itemIndex As Int32, ByVal groupIndex As Int32, Optional ByVal tag As String = "", Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal size As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0, Optional ByVal extra1 As Int32 = 0, Optional ByVal extra2 As Int32 = 0) As String
            ' The category decides whether field 10 (itemIndex) is dropped and which layout update
            ' ApplyKind performs at the end.
            Dim category As ButtonCategory = KindFor(buttonType)
            Dim lastIndex As Integer
            Dim result As String
            Dim parts As String()
            ' Width is computed before FirstColumn and Padding are shifted below, so the shift
            ' does not affect it; size is passed as the fourth argument.
            Dim computedWidth As Integer = CalculateWidth(buttonType, span, minimum, size, False)
            ' Shifts accumulate across calls: with FirstColumn 20 and Padding 30 under the Plain
            ' style, one call leaves 27 and 20, and the next leaves 34 and 10. Other HeaderStyle
            ' values leave both unchanged.
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select
            End If
            Dim partIndex As Int32
            ' The counter is incremented before it is written into field 1, so the first control
            ' built in a row carries 1, the second 2, and so on.
            CellStyles(Rows).Uses += 1
            lastIndex = 14
            ' Index 0 is never filled or read; fields are numbered from 1 to match the joining
            ' loop below.
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(buttonType).ToString
            ' Written as one less than Rows, while the use counter above is indexed by Rows
            ' itself.
            parts(3) = Rows - 1
            parts(4) = computedWidth
            ' Field 5 packs two values around the GetString(50054) separator. With left and top
            ' both 0, FirstColumn 27 and Padding 20, it becomes 27, separator, 20, using the
            ' values already shifted above.
            parts(5) = If(left = 0, FirstColumn, left) & GetString(50054) & If(top = 0, Padding, top)
            parts(6) = size
            parts(7) = If(width = 0, MaxWidth, width)
            parts(8) = groupIndex.ToString
            parts(9) = valueText.ToString
            parts(10) = itemIndex.ToString
            parts(11) = caption
            parts(12) = tag
            parts(13) = extra1.ToString
            parts(14) = extra2.ToString
            For partIndex = 1 To lastIndex
                ' For the Italic category field 10 is skipped together with its separator. The
                ' line then holds 13 fields instead of 14, and fields 11 to 14 move up one
                ' position for anything reading the line.
                If Not (partIndex = 10 AndAlso category = ButtonCategory.Italic) Then
                    ' The separator is appended only while partIndex is below lastIndex, so the
                    ' line never ends with one.
                    result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
                End If
            Next
            ' Runs after the line is built, so any change ApplyKind makes to shared state such as
            ' StartsNewRow affects the next control rather than this one.
            ApplyKind(category, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildControlLine

        ''' <summary>
        ''' Passes every argument through. The optional parameters are ordered differently here (tag
        ''' after top) than in BuildControlLine, and the call maps each one to its matching
        ''' position.
        ''' </summary>
        Public Function BuildButton(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueText As String, ByVal itemIndex As Int32, ByVal groupIndex As Int32, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal size As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Return BuildControlLine(buttonType, caption, valueText, itemIndex, groupIndex, tag, width, left, top, size, span, minimum)
        End Function 'BuildButton

        ''' <summary>
        ''' Same as BuildButton except that the value arrives as a number and is converted to its
        ''' decimal text for field 9.
        ''' </summary>
        Public Function BuildNumberedButton(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueNumber As Int32, ByVal itemIndex As Int32, ByVal groupIndex As Int32, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal size As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Return BuildControlLine(buttonType, caption, valueNumber.ToString, itemIndex, groupIndex, tag, width, left, top, size, span, minimum)
        End Function 'BuildNumberedButton

        ''' <summary>
        ''' The size comes from ScaleWidth(lines) instead of a direct argument, and itemIndex is
        ''' fixed at 0. This is the only wrapper here that forwards caller-supplied extra1 and
        ''' extra2 into fields 13 and 14.
        ''' </summary>
        Public Function BuildSizedButton(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueText As String, ByVal groupIndex As Int32, Optional ByVal lines As Int32 = 0, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0, Optional ByVal extra1 As Int32 = 0, Optional ByVal extra2 As Int32 = 0) As String
            Return BuildControlLine(buttonType, caption, valueText, 0, groupIndex, tag, width, left, top, ScaleWidth(lines), span, minimum, extra1, extra2)
        End Function 'BuildSizedButton

        ''' <summary>
        ''' itemIndex is fixed at 0, and extra1 is passed as an explicit 0, which equals its
        ''' default.
        ''' </summary>
        Public Function BuildPlainControl(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueText As String, ByVal groupIndex As Int32, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal size As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Return BuildControlLine(buttonType, caption, valueText, 0, groupIndex, tag, width, left, top, size, span, minimum, 0)
        End Function 'BuildPlainControl

        Public Function BuildVariableTextBox(ByVal buttonType As _ButtonType, ByVal caption As String, ByVal valueText As String, ByVal groupIndex As Int32, Optional ByVal lines As Int32 = 0, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Return BuildControlLine(buttonType, caption, valueText, 0, groupIndex, tag, width, left, top, ScaleWidth(lines), span, minimum, 0)
        End Function 'BuildVariableTextBox

        ''' <summary>
        ''' Always writes the TextBoxDataBaseName_32 type code; otherwise the field layout matches
        ''' BuildPlainControl with both extras zero.
        ''' </summary>
        Public Function BuildDataBaseTextBox(ByVal caption As String, ByVal valueText As String, ByVal groupIndex As Int32, Optional ByVal width As Int32 = 0, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal size As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Return BuildControlLine(_ButtonType.TextBoxDataBaseName_32, caption, valueText, 0, groupIndex, tag, width, left, top, size, span, minimum, 0, 0)
        End Function 'BuildDataBaseTextBox

        ''' <summary>
        ''' Maps a count to 16 per unit plus 8, so count 3 gives 56. Zero returns 0, while any
        ''' negative count is clamped to 1 by Math.Max and gives 24.
        ''' </summary>
        Public Function ScaleWidth(ByVal count As Int32) As Int32
            If count = 0 Then
                Return 0
            Else
                Return 16 * Math.Max(count, 1) + 8
            End If
        End Function 'ScaleWidth

        ''' <summary>
        ''' Same shape as ScaleWidth with 18 per unit plus 4: count 3 gives 58, zero gives 0 and a
        ''' negative count gives 22.
        ''' </summary>
        Public Function ScaleHeight(ByVal count As Int32) As Int32
            If count = 0 Then
                Return 0
            Else
                Return 18 * Math.Max(count, 1) + 4
            End If
        End Function 'ScaleHeight

        ''' <summary>
        ''' Builds an 11-field line with its own layout instead of going through BuildControlLine.
        ''' Field 5 holds only a left position, defaulting to FirstColumn + 4. Field 7 is the fixed
        ''' GetString(5899) text, followed by value, group, caption and tag. No field is skipped by
        ''' category here.
        ''' </summary>
        Public Function BuildCheckBox(ByVal caption As String, ByVal groupIndex As Int32, ByVal value As Int32, Optional ByVal left As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Dim lastIndex As Int32
            Dim result As String
            Dim parts As String()
            Dim computedWidth As Int32 = CalculateWidth(_ButtonType.CheckBox_2, span, minimum, 0, False)
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select
            End If
            Dim partIndex As Int32
            CellStyles(Rows).Uses += 1
            lastIndex = 11
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(_ButtonType.CheckBox_2).ToString
            parts(3) = Rows - 1
            parts(4) = computedWidth
            parts(5) = If(left = 0, FirstColumn + 4, left)
            parts(6) = 0
            parts(7) = GetString(5899)
            parts(8) = value
            parts(9) = groupIndex
            parts(10) = caption
            parts(11) = tag
            For partIndex = 1 To lastIndex
                result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
            Next
            ' ApplyKind receives the fixed Underline category rather than a value from KindFor.
            ApplyKind(ButtonCategory.Underline, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildCheckBox

        ''' <summary>
        ''' Unlike BuildCheckBox, baseLeft is chosen by the HeaderStyle select on every call, and
        ''' the IsItalic test guards only the FirstColumn and Padding shifts inside each case.
        ''' </summary>
        Public Function BuildCheckBoxButton(ByVal caption As String, ByVal groupIndex As Int32, ByVal value As Int32, Optional ByVal left As Int32 = 0, Optional ByVal top As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Dim baseLeft As Int32
            Dim lastIndex As Int32
            Dim result As String
            Dim parts As String()
            Dim computedWidth As Int32 = CalculateWidth(_ButtonType.CheckBoxButton_29, span, minimum, 0, False)
            Select Case HeaderStyle
                Case ButtonCategory.Indented
                    If Not IsItalic Then FirstColumn += 10
                    baseLeft = FirstColumn
                Case ButtonCategory.Plain
                    If Not IsItalic Then
                        FirstColumn += 7
                        Padding -= 10
                    End If
                    baseLeft = FirstColumn
                ' Both assignments use the unshifted FirstColumn, and the later one holds, so
                ' baseLeft ends as FirstColumn + 5. For any HeaderStyle not listed, baseLeft stays
                ' 0 and the default left becomes 3.
                Case ButtonCategory.Wrapped
                    baseLeft = FirstColumn + 15
                    baseLeft = FirstColumn + 5
            End Select
            Dim partIndex As Int32
            CellStyles(Rows).Uses += 1
            lastIndex = 11
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = CInt(_ButtonType.CheckBoxButton_29).ToString
            parts(3) = Rows - 1
            parts(4) = computedWidth
            ' The default left is 3 past baseLeft. With HeaderStyle Indented, FirstColumn 20 and
            ' IsItalic false, FirstColumn becomes 30 and field 5 is 33.
            parts(5) = If(left = 0, baseLeft + 3, left)
            parts(6) = 0
            ' A zero top yields 0, so this field always equals the top argument.
            parts(7) = If(top = 0, 0, top)
            parts(8) = value
            parts(9) = groupIndex
            ' Field 10 holds the caption argument.
            parts(10) = caption
            parts(11) = tag
            For partIndex = 1 To lastIndex
                result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
            Next
            ' Under the Wrapped style ApplyKind is not called, so no layout update follows a
            ' check-box button built in that style.
            If HeaderStyle <> ButtonCategory.Wrapped Then ApplyKind(ButtonCategory.Divider, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildCheckBoxButton

        ''' <summary>
        ''' All arguments but left are fixed: empty caption and tag, group 0, value 1045, and top,
        ''' span and minimum 0.
        ''' </summary>
        Public Function BuildDefaultCheckBoxButton(Optional ByVal left As Int32 = 0) As String
            Return BuildCheckBoxButton("", 0, 1045, left, 0, "", 0, 0)
        End Function 'BuildDefaultCheckBoxButton

        ''' <summary>
        ''' Same 11-field layout and defaults as BuildCheckBox, with the type code written as the
        ''' literal 25 and the Bordered category passed to ApplyKind.
        ''' </summary>
        Public Function BuildRadioButton(ByVal caption As String, ByVal groupIndex As Int32, ByVal value As Int32, Optional ByVal left As Int32 = 0, Optional ByVal tag As String = "", Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0) As String
            Dim lastIndex As Int32
            Dim result As String
            Dim parts As String()
            Dim computedWidth As Int32 = CalculateWidth(_ButtonType.RadioButton_25, span, minimum, 0, False)
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select
            End If
            Dim partIndex As Int32
            CellStyles(Rows).Uses += 1
            lastIndex = 11
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = 25
            parts(3) = Rows - 1
            parts(4) = computedWidth
            parts(5) = If(left = 0, FirstColumn + 4, left)
            parts(6) = 0
            parts(7) = GetString(5899)
            parts(8) = value
            parts(9) = groupIndex
            parts(10) = caption
            parts(11) = tag
            For partIndex = 1 To lastIndex
                result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
            Next
            ApplyKind(ButtonCategory.Bordered, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildRadioButton

        ''' <summary>
        ''' Builds a 10-field line that ends with the caption and carries no tag. Field 8 is an
        ''' alignment text and field 9 a fixed text.
        ''' </summary>
        Public Function BuildLabel(ByVal caption As String, Optional ByVal left As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0, Optional ByVal alignment As Int32 = 0) As String
            Dim lastIndex As Int32
            Dim result As String
            Dim parts As String()
            Dim alignText As String
            Dim computedWidth As Int32 = CalculateWidth(_ButtonType.Label_6, span, minimum, 0, False)
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select
            End If
            Dim partIndex As Int32
            CellStyles(Rows).Uses += 1
            lastIndex = 10
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = 6
            parts(3) = Rows - 1
            parts(4) = computedWidth
            parts(5) = If(left = 0, FirstColumn, left)
            parts(6) = 0
            parts(7) = GetString(5899)
            Dim alignmentCode As Int32 = alignment
            ' Only 0 selects the GetString(15026) text; every other value, negative ones included,
            ' selects GetString(38301).
            If alignmentCode = 0 Then
                alignText = GetString(15026)
            Else
                alignText = GetString(38301)
            End If
            parts(8) = alignText
            parts(9) = GetString(28070)
            parts(10) = caption
            For partIndex = 1 To lastIndex
                result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
            Next
            ' Labels pass the Numbered category, so ApplyKind treats them differently from the
            ' check-box and radio builders above.
            ApplyKind(ButtonCategory.Numbered, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildLabel

        ''' <summary>
        ''' Identical to BuildLabel except for the literal type code 27 in field 2 and the Centered
        ''' category passed to ApplyKind.
        ''' </summary>
        Public Function BuildLabelTitle(ByVal caption As String, Optional ByVal left As Int32 = 0, Optional ByVal span As Int32 = 0, Optional ByVal minimum As Int32 = 0, Optional ByVal alignment As Int32 = 0) As String
            Dim lastIndex As Int32
            Dim result As String
            Dim parts As String()
            Dim alignText As String
            Dim computedWidth As Int32 = CalculateWidth(_ButtonType.LabelTitle_27, span, minimum, 0, False)
            If Not IsItalic Then
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn += 10
                    Case ButtonCategory.Plain
                        FirstColumn += 7
                        Padding -= 10
                End Select
            End If
            Dim partIndex As Int32
            CellStyles(Rows).Uses += 1
            lastIndex = 10
            ReDim parts(lastIndex)
            parts(1) = CellStyles(Rows).Uses
            parts(2) = 27
            parts(3) = Rows - 1
            parts(4) = computedWidth
            parts(5) = If(left = 0, FirstColumn, left)
            parts(6) = 0
            parts(7) = GetString(5899)
            Dim alignmentCode As Int32 = alignment
            If alignmentCode = 0 Then
                alignText = GetString(15026)
            Else
                alignText = GetString(38301)
            End If
            parts(8) = alignText
            parts(9) = GetString(28070)
            parts(10) = caption
            For partIndex = 1 To lastIndex
                result = result & parts(partIndex) & If(partIndex < lastIndex, GetString(76846), "")
            Next
            ApplyKind(ButtonCategory.Centered, HeaderStyle, ShowTotals, span, StartsNewRow)
            Return result
        End Function 'BuildLabelTitle
    End Structure 'ButtonWidthCalculator

End Module 'ButtonMetrics
End Namespace
