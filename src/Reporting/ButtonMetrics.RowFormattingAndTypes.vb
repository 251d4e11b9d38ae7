' Builds separator-joined control description strings for report rows, and rewrites numeric terms
' in delimited lists; it also declares the style, record and enum types these routines and their
' callers use. Each row builder may first shift the shared FirstColumn and Padding positions
' according to HeaderStyle, then raises the current row's use count in CellStyles, fills a string
' array from index 1 and joins it with StringTable entry 76846. The shared positions are read
' after the shift, so a shift already applies to the row being built. ApplyKind is called only
' once the string is complete, so nothing it changes can alter the string just returned.
' BuildSpacer neither shifts positions nor calls ApplyKind.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module ButtonMetrics

#Region " Types "

    Partial Public Structure ButtonWidthCalculator


        ' Basic Structure fields
        ' ----------------------------------------------


        ' Formatted control info function
        ' -------------------------------------------------------------------
        Private Function FormatRow( _
                ByVal buttonType As _ButtonType, _
                ByVal caption As String, _
                ByVal key As String, _
                ByVal setting As Integer, _
                ByVal state As Integer, _
                Optional ByVal items As String = "", _
                Optional ByVal width As Integer = 0, _
                Optional ByVal positionX As Integer = 0, _
                Optional ByVal positionY As Integer = 0, _
                Optional ByVal height As Integer = 0, _
                Optional ByVal span As Integer = 0, _
                Optional ByVal size As Integer = 0, _
                Optional ByVal firstExtra As Integer = 0, _
                Optional ByVal secondExtra As Integer = 0 _
        ) As String

            Dim result As String

            ' KindFor maps the button type to the category that ApplyKind receives at the end.
            Dim kind As ButtonCategory = KindFor(buttonType)
            Dim lastIndex As Integer
            Dim parts() As String

            ' Uses the height exactly as passed in; when called through FormatRowSimple that
            ' height is already scaled.
            Dim buttonWidth As Integer = CalculateWidth(buttonType, span, size, height, False)

            ' Increment user interface control index
            If IsItalic = False Then
                ' The shift is cumulative: each non-italic call moves the shared position again.
                ' With HeaderStyle Plain, FirstColumn 100 and Padding 40, one call leaves 107 and
                ' 30 and a second leaves 114 and 20. Indented adds 10 to FirstColumn only, and any
                ' other HeaderStyle leaves both values unchanged.
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn = FirstColumn + 10

                    Case ButtonCategory.Plain
                        FirstColumn = FirstColumn + 7

                        Padding = Padding - 10


                End Select

            End If


            ' Set control index
            ' -------------------------------------------------------------------------------------
            Dim index As Integer


            ' The current row's use count is raised before it is written to field 1, so the first
            ' control on a row writes 1. Rows must be a valid CellStyles index.
            CellStyles(Rows).Uses += 1

            ' Set control string

            lastIndex = 14
            ' ReDim creates indexes 0 to 14, but the fields are filled and joined from 1, giving
            ' 14 output fields.
            ReDim parts(lastIndex)

            parts(1) = CStr(CellStyles(Rows).Uses)
            parts(2) = CInt(buttonType).ToString


            ' ControlArrayLowerBound
            parts(3) = CStr(Rows - 1)
            ' Field 3 above writes Rows minus one, for example 2 when Rows is 3, while CellStyles
            ' itself is indexed by Rows. Field 4 is the width from CalculateWidth.
            parts(4) = CStr(buttonWidth)
            ' ControlIndex( parms )

            parts(5) = CStr(If(positionX = 0, FirstColumn, positionX)) & _
                StringTable.GetString(50054) & CStr(If(positionY = 0, Padding, positionY))

            ' Field 5 above joins X and Y with StringTable entry 50054. A zero argument means "use
            ' the shared FirstColumn or Padding", so an explicit position of 0 can't be requested.
            parts(6) = CStr(height)
            ' A zero width falls back to MaxWidth.
            parts(7) = CStr(If(width = 0, MaxWidth, width))

            ' Fields 8 to 11 hold state, key, setting and caption, in that order; callers that
            ' parse the string depend on this order.
            parts(8) = state.ToString
            parts(9) = key.ToString

            parts(10) = setting.ToString

            parts(11) = caption

            'Additional considerations, if listbox
            '--------------------------------------------------------
            parts(12) = items

            ' The two trailing fields are written as numbers; FormatRowSimple always passes 0 for
            ' both.
            parts(13) = firstExtra.ToString
            parts(14) = secondExtra.ToString

            '---------------------------------------------------------------
            For index = 1 To lastIndex
                ' The separator goes only between fields, never after the last one: three fields
                ' a, b, c give a, sep, b, sep, c.
                result = result & _
                    parts(index) & _
                    If(index < lastIndex, StringTable.GetString(76846), "")
            Next

            ' Runs after the string is built, combining the category from KindFor with
            ' HeaderStyle, ShowTotals, span and StartsNewRow.
            ApplyKind( _
                kind, HeaderStyle, _
                ShowTotals, span, StartsNewRow _
            )

            ' Return
            ' -----------------------------------

            Return result

        End Function
        '-----------------------------------------------------------------

        ' Control row with a scaled height
        '---------------------------------------
        Public Function FormatRowSimple( _
            ByVal buttonType As _ButtonType, _
            ByVal caption As String, _
            ByVal key As String, _
            ByVal setting As Integer, _
            ByVal state As Integer, _
            Optional ByVal height As Integer = 0, _
            Optional ByVal width As Integer = 0, _
            Optional ByVal positionX As Integer = 0, _
            Optional ByVal positionY As Integer = 0, _
            Optional ByVal items As String = "", _
            Optional ByVal span As Integer = 0, _
            Optional ByVal size As Integer = 0 _
        ) As String

            ' The parameter order differs from FormatRow (height comes before width, and items
            ' comes later), so the arguments are reordered here. Height passes through
            ' ScaleHeight, so FormatRow writes and measures the scaled value, and both extra
            ' fields are fixed at 0.
            Return FormatRow( _
                buttonType, _
                caption, _
                key, _
                setting, _
                state, _
                items, _
                width, _
                positionX, _
                positionY, _
                ScaleHeight(height), _
                span, _
                size, _
                0, 0 _
            )
        End Function


        ' Vertical spacer
        '---------------------------------------------------------------
        Public Function BuildSpacer( _
                ByVal spacerHeight As Integer _
        ) As String

            ' Apart from the CellStyles use count, a spacer changes no shared state: there is no
            ' header shift and no ApplyKind call.
            Dim columnTotal As Integer = Columns
            Dim lastIndex As Integer
            Dim result As String
            Dim parts() As String

            Dim buttonWidth As Integer = CalculateWidth( _
                _ButtonType.VertSpacer_28, 0, spacerHeight, 0, False _
            )


            ' Set control index
            ' -------------------------------------------------------------------------------------
            Dim index As Integer

            CellStyles(Rows).Uses += 1

            ' Set control string

            lastIndex = 10
            ' Ten output fields, from index 1 to 10.
            ReDim parts(lastIndex)

            parts(1) = CStr(CellStyles(Rows).Uses)
            parts(2) = CStr(_ButtonType.VertSpacer_28)

            ' ControlArrayLowerBound
            parts(3) = CStr(Rows - 1)
            ' The width field is Columns plus 5 rather than the computed width; for example,
            ' Columns 12 writes 17.
            parts(4) = CStr(columnTotal + 5)
            ' ControlIndex( parms )

            parts(5) = CStr(FirstColumn)

            ' Field 5 above is FirstColumn alone, with no Y part and no positionX override; field
            ' 6 is the spacer height as given.
            parts(6) = CStr(spacerHeight)
            ' Fields 7 to 10 are fixed StringTable entries, so spacers differ only in use count,
            ' row, width, column and height.
            parts(7) = StringTable.GetString(5899)

            ' Additional considerations, if listbox
            ' -----------------------------------------
            parts(8) = StringTable.GetString(5586)

            parts(9) = StringTable.GetString(28070)
            parts(10) = StringTable.GetString(1362081)

            '---------------------------------------------------------------

            For index = 1 To lastIndex
                result = result & _
                    parts(index) & _
                    If(index < lastIndex, StringTable.GetString(76846), "")
            Next

            Return result

        End Function


        ' Line
        ' ----------------------------------------------------------------------------
        Public Function BuildLine( _
                Optional ByVal lineWidth As Integer = 0, _
                Optional ByVal positionX As Integer = 0, _
                Optional ByVal span As Integer = 0, _
                Optional ByVal size As Integer = 0 _
        ) As String

            Dim result As String

            Dim lastIndex As Integer
            Dim parts() As String

            ' A line is measured with height 0, whatever size and span are passed.
            Dim buttonWidth As Integer = CalculateWidth(_ButtonType.Line_51, span, size, 0, False)

            'Increment user interface control index
            If IsItalic = False Then
                ' Same cumulative shift as in FormatRow, so lines also advance the shared
                ' position.
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn = FirstColumn + 10

                    Case ButtonCategory.Plain
                        FirstColumn = FirstColumn + 7

                        Padding = Padding - 10


                End Select

            End If

            ' Set control index
            ' -------------------------------------------------------------------------------------

            Dim index As Integer

            CellStyles(Rows).Uses += 1

            ' Set control string

            lastIndex = 10
            ReDim parts(lastIndex)

            parts(1) = CStr(CellStyles(Rows).Uses)
            parts(2) = CInt(_ButtonType.Line_51).ToString

            ' ControlArrayLowerBound
            parts(3) = CStr(Rows - 1)
            parts(4) = CStr(buttonWidth)
            ' ControlIndex( parms )

            parts(5) = CStr(If(positionX = 0, FirstColumn, positionX))
            ' A line always has zero height. A zero lineWidth means 595 here, not MaxWidth as in
            ' FormatRow.
            parts(6) = CStr(0)
            parts(7) = CStr(If(lineWidth = 0, 595, lineWidth))

            ' Additional considerations, if listbox
            ' -----------------------------------------
            parts(8) = StringTable.GetString(15026)
            ' Fields 8 to 10 are fixed StringTable entries; field 9 reuses entry 5586, the same
            ' entry the spacer writes in its field 8.
            parts(9) = StringTable.GetString(5586)
            parts(10) = StringTable.GetString(558635)

            '---------------------------------------------------------------

            For index = 1 To lastIndex
                result = result & _
                    parts(index) & _
                     If(index < lastIndex, StringTable.GetString(76846), "")
            Next

            ' The category is always Line, regardless of the header style.
            ApplyKind( _
                ButtonCategory.Line, _
                HeaderStyle, ShowTotals, _
                span, StartsNewRow _
            )

            ' Return
            ' -----------------------------------

            Return result

        End Function


        ' Spreadsheet
        ' -------------------------------------------------------------------------
        Public Function BuildSpreadsheet( _
            ByVal key As String, _
            ByVal caption As String, _
            ByVal state As Integer, _
            Optional ByVal items As String = "", _
            Optional ByVal width As Integer = 0, _
            Optional ByVal positionX As Integer = 0, _
            Optional ByVal positionY As Integer = 0, _
            Optional ByVal height As Integer = 0, _
            Optional ByVal span As Integer = 0, _
            Optional ByVal size As Integer = 0 _
        ) As String

            Dim result As String

            ' The category is fixed here instead of being derived through KindFor.
            Dim kind As ButtonCategory = ButtonCategory.Spreadsheet

            Dim lastIndex As Integer
            Dim parts() As String

            ' Width of the control (Not user interface control)
            ' -------------------------------------------------------------------------------------
            Dim buttonWidth As Integer = CalculateWidth( _
                _ButtonType.Spreadsheet_101, span, size, height, False)

            'Increment user interface control index
            If IsItalic = False Then
                ' Same cumulative shift as in FormatRow.
                Select Case HeaderStyle
                    Case ButtonCategory.Indented
                        FirstColumn = FirstColumn + 10

                    Case ButtonCategory.Plain
                        FirstColumn = FirstColumn + 7

                        Padding = Padding - 10


                End Select

            End If

            Dim index As Integer

            CellStyles(Rows).Uses += 1

            ' Set control string
            lastIndex = 11
            ' Eleven fields. After the shared position and size fields come state, caption, key
            ' and items; this order differs from FormatRow, and there is no setting field.
            ReDim parts(lastIndex)

            parts(1) = CStr(CellStyles(Rows).Uses)
            parts(2) = CInt(_ButtonType.Spreadsheet_101).ToString

            ' ControlArrayLowerBound
            parts(3) = CStr(Rows - 1)
            parts(4) = CStr(buttonWidth)
            ' ControlIndex( parms )

            parts(5) = CStr(If(positionX = 0, FirstColumn, positionX)) & _
                StringTable.GetString(50054) & _
                CStr(If(positionY = 0, Padding, positionY))

            parts(6) = CStr(height)
            ' A zero width falls back to MaxWidth, as in FormatRow.
            parts(7) = CStr(If(width = 0, MaxWidth, width))

            ' Additional considerations, if listbox
            ' -----------------------------------------
            parts(8) = state.ToString
            parts(9) = caption.ToString
            parts(10) = key

            parts(11) = items


            '---------------------------------------------------------------
            For index = 1 To lastIndex
                ' Fields are joined with the same separator and no trailing separator.
                result = result & _
                    parts(index) & _
                    If(index < lastIndex, StringTable.GetString(76846), "")
            Next

            ' Runs after the string is complete, so it can't change the row just returned.
            ApplyKind( _
                kind, HeaderStyle, _
                ShowTotals, span, StartsNewRow _
            )

            ' Return
            ' -----------------------------------

            Return result

        End Function


        ' Number list
        ' --------------------------------------------------------------------------
        Public Function FormatNumberList( _
                ByVal text As String, _
                Optional ByVal excludedText As String = "" _
        ) As String

            ' Rewrites each numeric term as StringTable entry 341362 followed by its absolute
            ' integer value, and copies other terms unchanged. For example, the term -3 becomes
            ' the prefix followed by 3, and 2.5 passes IsNumeric and CInt rounds it to 2. A
            ' numeric term outside the Integer range makes CInt throw OverflowException.
            Dim keep As Boolean

            Dim groups() As String
            ' Each array starts with one slot; the splitters fill it and return a count, and the
            ' loops read it from index 1 up to that count.
            ReDim groups(0)

            Dim terms() As String
            ReDim terms(0)

            Dim hasLeadingMarker As Boolean
            Dim hasTrailingMarker As Boolean

            Dim groupCount As Integer
            Dim termCount As Integer
            Dim excludedCount As Integer

            Dim result As String

            Dim excluded() As String
            ReDim excluded(0)

            ' Special directives for [Symbol ]xxx, xxx[ Symbol]
            If Strings.Left(text, 1) = StringTable.GetString(76846) Then
                ' One leading marker is removed so it doesn't attach to the first term; it is put
                ' back after the rewrite.
                text = Strings.Right( _
                    text, text.Length - 1)
                hasLeadingMarker = True
            End If

            If Strings.Right(text, 1) = StringTable.GetString(76846) Then
                ' Likewise, one trailing marker is removed and restored at the end.
                text = Strings.Left( _
                    text, text.Length - 1)
                hasTrailingMarker = True
            End If

            ' Split the names to be left as they are
            excludedCount = StringSplitter.SplitNames( _
                excludedText, excluded)


            ' Now iterate over each delimited group
            ' -----------------------------------------------------------------------
            groupCount = StringSplitter.Split( _
                text, StringTable.GetString(37148), groups)

            Dim groupIndex As Integer
            Dim termIndex As Integer
            Dim excludedIndex As Integer

            ' Groups are split on StringTable entry 37148 and rejoined with the same entry, so the
            ' group layout survives the rewrite.
            For groupIndex = 1 To groupCount

                ' Now iterate over each reference in the group
                ' -------------------------------------------------------------------
                termCount = StringSplitter.SplitTerms( _
                    groups(groupIndex), terms)

                ' Terms within a group are rejoined with StringTable entry 50054.
                For termIndex = 1 To termCount

                    ' Skip empty terms
                    ' -------------------------------------------------------------------
                    If terms(termIndex) <> "" Then
                        ' Empty terms add nothing to the result.
                        keep = True

                        ' Leave excluded names as they are
                        ' -------------------------------------------------------------------
                        For excludedIndex = 1 To excludedCount
                            ' An exact match against any excluded name keeps the term unconverted;
                            ' the loop keeps running after a match, with the same outcome.
                            If terms(termIndex) = excluded(excludedIndex) Then
                                keep = False
                            End If
                        Next

                        ' Handle case where the term is a number
                        ' -------------------------------------------------------------------
                        If keep And IsNumeric( _
                            terms(termIndex)) And Not _
                            terms(termIndex) = StringTable.GetString(5586) Then

                            ' A term equal to StringTable entry 5586 is copied unchanged instead
                            ' of being converted.
                            result = result & _
                                StringTable.GetString(341362) & _
                                 Math.Abs(CInt(terms(termIndex)))

                        Else
                            ' Excluded and non-numeric terms are copied exactly as they arrived.
                            result = result & _
                                terms(termIndex)

                        End If

                        ' Add a delimiter between terms
                        result = result & _
                            If(termIndex < termCount, StringTable.GetString(50054), "")

                    End If

                Next

                ' Add a delimiter between groups
                result = result & _
                    If(groupIndex < groupCount, StringTable.GetString(37148), "")
            Next

            ' Special directives for [Symbol ]xxx, xxx[ Symbol]
            If hasLeadingMarker Then
                ' Restores the markers removed at the start, so the surrounding markers are kept.
                result = StringTable.GetString(76846) & result
            End If

            If hasTrailingMarker Then
                result = result & _
                    StringTable.GetString(76846)
            End If

            ' Return
            ' ----------------------------
            Return result

        End Function


        '---------------------------------------------------------------------------------


    End Structure

    ''' <summary>
    ''' Holds only data; being a structure, assigning one copies all six values, so changes made to
    ''' a copy don't reach the original.
    ''' </summary>
    Public Structure ColumnStyle

        Public Uses As Integer
        Public Depth As Integer
        Public Spacing As Integer
        Public Width As Integer
        Public IsHidden As Boolean
        Public IsRequired As Boolean

    End Structure

    ''' <summary>
    ''' The array fields are references, so copying a RecordState shares Values, Indexes, Weights,
    ''' Labels and strOK with the copy, while its Integer fields are copied.
    ''' </summary>
    Public Structure RecordState

        Friend RowCount As Integer
        Friend ColumnCount As Integer
        Friend FirstRow As Integer
        Friend LastRow As Integer
        Friend Values() As Single
        Friend ValueCount As Integer
        Friend Indexes() As Integer
        Friend Weights() As Single
        Friend Labels(,) As String
        Friend Mode As Integer
        Friend Flags As Integer
        Friend Position As Integer
        Friend VariableNumber As Integer
        ''' <summary>The panel grid's sheet size, the bounds its entries are clamped to, and the
        ''' cells kept from the sheet (strOK, up to maxRowOK by maxColOK).</summary>
        Friend MaxRows, MaxCols, minRows, minCols, NumLoadROC, NumLoadCaps As Integer
        Friend rowCountOK, colCountOK, maxRowOK, maxColOK As Integer
        Friend strOK(,) As String

    End Structure

    ''' <summary>
    ''' The explicit values matter wherever the kind is stored or compared as a number.
    ''' </summary>
    Public Enum ValueKind
        Terminal = 0
        Plain = 1
        Numeric2 = 2
        Textual = 3
        Coded = 4
        Other = 5
    End Enum

    ''' <summary>
    ''' A plain value record of identity, position, size and text; copying it copies every field.
    ''' </summary>
    Public Structure Record

        ' Basic Parameter Fields
        ' ------------------------------------------------
        Friend Id As Integer
        Friend Row As Integer
        Friend Column As Integer
        Friend Width As Integer
        Friend Height As Integer
        Friend Name As String

        Friend Label As String

    End Structure

    ''' <summary>
    ''' Numbered 0 to 5, with Disabled as the default value of an unset variable.
    ''' </summary>
    Public Enum PanelFieldKind
        Disabled = 0
        Enabled = 1
        Standard = 2
        Variable = 3
        Indicator = 4
        ErrorLimits = 5
    End Enum

    ''' <summary>
    ''' Only Indented and Plain make the row builders shift FirstColumn and Padding. Line and
    ''' Spreadsheet are also passed directly to ApplyKind by BuildLine and BuildSpreadsheet.
    ''' </summary>
    Public Enum ButtonCategory
        Blank = 0
        Header = 1
        Indented = 2
        Plain = 3
        Bold = 4
        Italic = 5
        Underline = 6
        Centered = 7
        Numbered = 8
        Bulleted = 9
        Wrapped = 10
        Bordered = 11
        Spacer = 12
        Divider = 13
        Banner = 14
        Line = 15
        Spreadsheet = 16
        Footer = 17
        Caption = 18
    End Enum

    ''' <summary>
    ''' Ids is an array reference, so a copied TableNote shares the same list of ids.
    ''' </summary>
    Public Structure TableNote

        Public Ids() As Integer

    End Structure

    ' Column Constants
    '------------------------------------------------------------------------
    Public Structure ColumnSelectionText

        ' Column Selection Defaults
        ' ---------------------------------
        Public Const SelectColumn As String = "[Select a Column...]"
        ''' <summary>
        ''' Bracketed placeholder texts, reached as ColumnSelectionText.Name; the structure carries
        ''' no instance data.
        ''' </summary>
        Public Const SelectColumns As String = _
            "[Select One or More Columns...]"

        Public Const SelectColumnsNextBox As String = _
            "[Select One or More Columns Here and/or in the Next Box...]"
        Public Const SelectColumnsPreviousBox As String = _
            "[Select One or More Columns Here and/or in the Previous Box...]"

        Public Const SelectColumnListNextBox As String = _
            "[Select Column(s) Here and/or in the Next Box...]"
        Public Const SelectColumnListPreviousBox As String = _
            "[Select Column(s) Here and/or in the Previous Box...]"

        Public Const SelectColumnAbove As String = _
            "[Select a Column Here and/or Above...]"

        Public Const SelectColumnsNextBoxes As String = _
            "[Select One or More Columns Here or in the Next Boxes...]"
        Public Const SelectColumnsPreviousBoxes As String = _
            "[Select One or More Columns Here or in the Previous Boxes...]"

        Public Const SelectColumnsInSet As String = _
            "[Select One or More Columns in at Least One of this Set...]"

        Public Const SelectTwoColumns As String = _
            "[Select Two or More Columns...]"

        ' Path selector initializations
        Public Const SelectDataFile As String = _
            "[Select an RENLEVO Data File...]"
        ''' <summary>
        ''' Path selector prompts, kept beside the column prompts.
        ''' </summary>
        Public Const SelectOutputFile As String = _
            "[Select an RENLEVO Data File for Output...]"

        Public Const SelectOptionalOutputFile As String = _
            "[(Optional) Select an RENLEVO Data File for Output...]"
        Public Const SelectOptionalColumn As String = _
            "[(Optional) Select a Column...]"
        Public Const SelectOptionalColumns As String = _
            "[(Optional) Select One or More Columns... ]"
        Public Const OptionalColumn As String = _
            "[(Optional) Column...]"

    End Structure

    ''' <summary>
    ''' Starts at 1, so an unset variable holding 0 matches no member.
    ''' </summary>
    Public Enum SelectionLimit
        One = 1
        Two = 2
        Many = 3
    End Enum

#End Region

End Module
End Namespace
