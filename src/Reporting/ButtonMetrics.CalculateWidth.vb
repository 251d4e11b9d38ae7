' Works out an integer width for one button and, on most paths, advances the running Columns
' total, so successive calls lay buttons out one after another. The amount added is looked up
' first by the category KindFor returns for the button type, then by the current HeaderStyle. Many
' entries add a value such as Precision, Left, Right, Width or Height to a fixed constant. When
' StartsNewRow is set the full table applies; otherwise only a one-column nudge and offset are
' used. Calls must follow button order because each one reads the Columns and ShowTotals left by
' the previous call, and when applyAfter is set, ApplyKind receives the category and current state
' at the end.
Namespace Reporting
    Partial Module ButtonMetrics
        Partial Public Structure ButtonWidthCalculator

#Region "Buttons"
            ''' <summary>
            ''' A non-zero forcedWidth is returned untouched. Otherwise the result is Columns plus a
            ''' looked-up extra and offset, with offset counted at most once. forceHorizontal either
            ''' replaces the Header default or, for some kinds, shifts Columns after the result has
            ''' been taken, so only the following button sees that shift.
            ''' </summary>
            Public Function CalculateWidth(ByVal buttonType As FENBEFEN.Enums._ButtonType, Optional ByVal forcedWidth As Integer = 0, Optional ByVal offset As Integer = 0, Optional ByVal forceHorizontal As Integer = 0, Optional ByVal applyAfter As Boolean = False) As Integer
                ' extra starts at zero, so Blank and any kind the table below does not list
                ' contribute nothing beyond offset.
                Dim extra As Integer
                ' The category is worked out once and drives both the extra lookup and the choice
                ' of whether Columns advances.
                Dim kind As ButtonCategory = KindFor(buttonType)
                Dim result As Integer
                ' A forced width leaves Columns and ShowTotals unchanged, so the next button
                ' continues from where the last unforced one left off.
                If forcedWidth <> 0 Then
                    'A width passed in by the caller is used as it is.
                    result = forcedWidth
                ElseIf StartsNewRow Then
                    ' First pass: pick extra from the category and HeaderStyle; the second Select
                    ' then decides whether extra and offset are stored in Columns or only
                    ' returned.
                    Select Case kind
                        ' Blank leaves extra at zero and later falls to Case Else, so Columns
                        ' advances by offset alone.
                        Case ButtonCategory.Blank
                        ' Spacer takes its whole width from offset; the second Select adds only
                        ' extra, so offset is not counted twice. Columns 100 and offset 8 give
                        ' 108.
                        Case ButtonCategory.Spacer
                            extra = offset
                        Case ButtonCategory.Header
                            ' With forceHorizontal 0, offset 0 and Columns 100, a Header returns
                            ' 150. A non-zero forceHorizontal replaces the 50 and is not applied a
                            ' second time after the result for this kind.
                            Dim defaultWidth As Integer = 50
                            extra = If(forceHorizontal = 0, defaultWidth, forceHorizontal)
                        Case ButtonCategory.Indented
                            ' Blank and Header header styles give a flat 10; Wrapped and unlisted
                            ' styles add TotalRows, so a Wrapped header with TotalRows 4 gives
                            ' 134.
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Header
                                    extra = 10
                                Case ButtonCategory.Wrapped
                                    extra = 130 + TotalRows
                                Case Else
                                    extra = 45 + TotalRows
                            End Select
                        Case ButtonCategory.Plain
                            ' Plain adds Precision under an Indented header and Top under Wrapped
                            ' or unlisted ones. Top 6 under a Bold header falls to Case Else and
                            ' gives 35 + 6 = 41.
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Wrapped
                                    extra = 120 + Top
                                Case Else
                                    extra = 35 + Top
                            End Select
                        ' Line, the Bold-family kinds and Spreadsheet use the same table. It is
                        ' Precision-based for Indented, Plain and Line headers, Left-based for
                        ' most others, and flat for Blank, Centered and Bulleted. Editing one copy
                        ' does not change the others.
                        Case ButtonCategory.Line
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 27 + Precision
                                Case ButtonCategory.Line
                                    extra = 27 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    extra = 30 + Left
                                Case ButtonCategory.Underline
                                    extra = 35 + Left
                                Case ButtonCategory.Divider
                                    extra = 35 + Left
                                Case ButtonCategory.Banner
                                    extra = 30 + Left
                                Case ButtonCategory.Bordered
                                    extra = 30 + Left
                                Case ButtonCategory.Centered
                                    ' Centered and Bulleted headers give flat values that ignore
                                    ' Left.
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Left
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    ' With Left 5, a Wrapped header gives 125 while an Underline
                                    ' header gives 40.
                                    extra = 120 + Left
                                Case Else
                                    extra = 30 + Left
                            End Select
                        ' Of these four kinds, only Italic and Caption get the forceHorizontal
                        ' shift in the second Select. Bold and Footer advance Columns through its
                        ' Case Else.
                        Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Footer, ButtonCategory.Caption
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 27 + Precision
                                Case ButtonCategory.Line
                                    extra = 27 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    extra = 30 + Left
                                Case ButtonCategory.Underline
                                    extra = 35 + Left
                                Case ButtonCategory.Divider
                                    extra = 35 + Left
                                Case ButtonCategory.Banner
                                    extra = 30 + Left
                                Case ButtonCategory.Bordered
                                    extra = 30 + Left
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Left
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 120 + Left
                                Case Else
                                    extra = 30 + Left
                            End Select
                        ' Spreadsheet matches the Line table and differs only in the
                        ' forceHorizontal shift applied later.
                        Case ButtonCategory.Spreadsheet
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 27 + Precision
                                Case ButtonCategory.Line
                                    extra = 27 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    extra = 30 + Left
                                Case ButtonCategory.Underline
                                    extra = 35 + Left
                                Case ButtonCategory.Divider
                                    extra = 35 + Left
                                Case ButtonCategory.Banner
                                    extra = 30 + Left
                                Case ButtonCategory.Bordered
                                    extra = 30 + Left
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Left
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 120 + Left
                                Case Else
                                    extra = 30 + Left
                            End Select
                        ' The Underline and Divider kinds add Right instead of Left and agree
                        ' everywhere except under a Wrapped header, where Underline gives 125 +
                        ' Right and Divider a flat 3.
                        Case ButtonCategory.Underline
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    ' Math.Min(0, Precision + 2) is never positive, so it only
                                    ' lowers the value when Precision is below -2. Precision 3
                                    ' gives 23, while Precision -5 gives 23 - 3 = 20.
                                    extra = 23 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Plain
                                    extra = 28 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Line
                                    extra = 28 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    ' ShowTotals is consumed here. The first qualifying button
                                    ' after it is set gets 30 + Right and clears the flag, and
                                    ' later ones get 33 + Right; with Right 4 that is 34 and then
                                    ' 37.
                                    If ShowTotals Then
                                        extra = 30 + Right
                                        ShowTotals = False
                                    Else
                                        extra = 33 + Right
                                    End If
                                Case ButtonCategory.Underline
                                    extra = 25 + Right
                                Case ButtonCategory.Divider
                                    extra = 25 + Right
                                Case ButtonCategory.Banner
                                    extra = 25 + Right
                                Case ButtonCategory.Bordered
                                    extra = 25 + Right
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Right
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 125 + Right
                                Case Else
                                    extra = 30 + Right
                            End Select
                        Case ButtonCategory.Divider
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 23 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Plain
                                    extra = 28 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Line
                                    extra = 28 + Math.Min(0, Precision + 2)
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    If ShowTotals Then
                                        extra = 30 + Right
                                        ShowTotals = False
                                    Else
                                        extra = 33 + Right
                                    End If
                                Case ButtonCategory.Underline
                                    extra = 25 + Right
                                Case ButtonCategory.Divider
                                    extra = 25 + Right
                                Case ButtonCategory.Banner
                                    extra = 25 + Right
                                Case ButtonCategory.Bordered
                                    extra = 25 + Right
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Right
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    ' Under a Wrapped header the Divider extra is a flat 3, and
                                    ' the second Select returns Columns + 3 + offset without
                                    ' advancing Columns.
                                    extra = 3
                                Case Else
                                    extra = 30 + Right
                            End Select
                        ' Bordered follows the Underline layout, including the one-shot ShowTotals
                        ' rule, but adds Width. Its Precision entries add Precision directly
                        ' rather than through Math.Min.
                        Case ButtonCategory.Bordered
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 30 + Precision
                                Case ButtonCategory.Line
                                    extra = 30 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    If ShowTotals Then
                                        extra = 30 + Width
                                        ShowTotals = False
                                    Else
                                        extra = 33 + Width
                                    End If
                                Case ButtonCategory.Underline
                                    extra = 25 + Width
                                Case ButtonCategory.Divider
                                    extra = 25 + Width
                                Case ButtonCategory.Banner
                                    extra = 25 + Width
                                Case ButtonCategory.Bordered
                                    extra = 25 + Width
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Width
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 120 + Width
                                Case Else
                                    extra = 30 + Width
                            End Select
                        ' Numbered adds Height. Its Bold-family entry clears ShowTotals but gives
                        ' 30 + Height either way, so the flag only matters for later buttons.
                        Case ButtonCategory.Numbered
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 27 + Precision
                                Case ButtonCategory.Line
                                    extra = 27 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    If ShowTotals Then
                                        extra = 30 + Height
                                        ShowTotals = False
                                    Else
                                        extra = 30 + Height
                                    End If
                                Case ButtonCategory.Underline
                                    extra = 35 + Height
                                Case ButtonCategory.Divider
                                    extra = 35 + Height
                                Case ButtonCategory.Banner
                                    extra = 35 + Height
                                Case ButtonCategory.Bordered
                                    extra = 35 + Height
                                Case ButtonCategory.Centered
                                    extra = 22
                                Case ButtonCategory.Numbered
                                    extra = 30 + Height
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 120 + Height
                                Case Else
                                    extra = 35 + Height
                            End Select
                        ' Centered mixes Height-based entries with flat ones for the Bordered,
                        ' Centered, Numbered, Bulleted and Wrapped headers. Like Numbered, its
                        ' ShowTotals branch gives the same value either way and only clears the
                        ' flag.
                        Case ButtonCategory.Centered
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Plain
                                    extra = 25 + Precision
                                Case ButtonCategory.Line
                                    extra = 25 + Precision
                                Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Caption
                                    If ShowTotals Then
                                        extra = 35 + Height
                                        ShowTotals = False
                                    Else
                                        extra = 35 + Height
                                    End If
                                Case ButtonCategory.Underline
                                    extra = 33 + Height
                                Case ButtonCategory.Divider
                                    extra = 30 + Height
                                Case ButtonCategory.Banner
                                    extra = 30 + Height
                                Case ButtonCategory.Bordered
                                    extra = 40
                                Case ButtonCategory.Centered
                                    extra = 17
                                Case ButtonCategory.Numbered
                                    extra = 28
                                Case ButtonCategory.Bulleted
                                    extra = 12
                                Case ButtonCategory.Wrapped
                                    extra = 126
                                Case Else
                                    extra = 40 + Height
                            End Select
                        ' Bulleted uses flat values only, so its width does not depend on any of
                        ' the other settings.
                        Case ButtonCategory.Bulleted
                            Select Case HeaderStyle
                                Case ButtonCategory.Blank
                                    extra = 10
                                Case ButtonCategory.Indented, ButtonCategory.Plain, ButtonCategory.Line
                                    extra = 13
                                Case ButtonCategory.Wrapped
                                    extra = 120
                                Case Else
                                    extra = 35
                            End Select
                        ' Wrapped has no Blank entry, so a Blank header falls to Case Else and
                        ' gives 30 + DecimalPlaces.
                        Case ButtonCategory.Wrapped
                            Select Case HeaderStyle
                                Case ButtonCategory.Indented
                                    extra = 22 + Precision
                                Case ButtonCategory.Underline
                                    extra = 25
                                Case ButtonCategory.Divider
                                    extra = 25
                                Case ButtonCategory.Centered
                                    extra = 20
                                Case ButtonCategory.Wrapped
                                    extra = 110 + Height
                                Case Else
                                    extra = 30 + DecimalPlaces
                            End Select
                        ' Banner likewise has no Blank entry; Blank and other unlisted headers
                        ' give 30 + SignificantDigits.
                        Case ButtonCategory.Banner
                            Select Case HeaderStyle
                                Case ButtonCategory.Indented
                                    extra = 25 + Precision
                                Case ButtonCategory.Underline
                                    extra = 35
                                Case ButtonCategory.Divider
                                    extra = 35
                                Case ButtonCategory.Centered
                                    extra = 25
                                Case Else
                                    extra = 30 + SignificantDigits
                            End Select
                    End Select
                    'Assign the returned width once the extra width is determined.
                    Select Case kind
                        ' The sum is returned but not stored, so a bulleted button does not push
                        ' later buttons along. With Columns 200, a Blank header and offset 2, the
                        ' result is 212 and Columns stays 200.
                        Case ButtonCategory.Bulleted
                            result = Columns + extra + offset
                        ' The result is taken first and Columns is then moved by forceHorizontal -
                        ' 24. With Columns 100, extra 30, offset 0 and forceHorizontal 80, the
                        ' call returns 130 and leaves Columns at 186.
                        Case ButtonCategory.Italic, ButtonCategory.Caption
                            Columns = Columns + (extra + offset)
                            result = Columns
                            If forceHorizontal <> 0 Then
                                Columns = Columns + (forceHorizontal - 24)
                            End If
                        ' For Spacer, extra already holds offset, so only extra is added here.
                        Case ButtonCategory.Spacer
                            Columns = Columns + extra
                            result = Columns
                        ' Under a Wrapped header a Divider returns its position without advancing
                        ' Columns; with any other header it advances like the default case.
                        Case ButtonCategory.Divider
                            If HeaderStyle = ButtonCategory.Wrapped Then
                                result = Columns + extra + offset
                            Else
                                Columns = Columns + (extra + offset)
                                result = Columns
                            End If
                        ' Banner subtracts 26 instead of 24, so forceHorizontal 80 starts the next
                        ' button 54 beyond the returned value.
                        Case ButtonCategory.Banner
                            Columns = Columns + (extra + offset)
                            result = Columns
                            If forceHorizontal <> 0 Then
                                Columns = Columns + (forceHorizontal - 26)
                            End If
                        Case ButtonCategory.Spreadsheet
                            Columns = Columns + (extra + offset)
                            result = Columns
                            If forceHorizontal <> 0 Then
                                ' forceHorizontal - 24 + 29 amounts to forceHorizontal + 5, so
                                ' forceHorizontal 80 moves Columns 85 beyond the returned value.
                                Columns = Columns + (forceHorizontal - 24 + 29)
                            End If
                        ' Every kind not listed above, such as Blank, Header, Bold or Footer,
                        ' stores extra plus offset in Columns and returns the new total.
                        Case Else
                            Columns = Columns + (extra + offset)
                            result = Columns
                    End Select
                Else
                    ' When StartsNewRow is not set, there is no table lookup. Columns moves by one
                    ' at most, and the result is Columns plus offset.
                    Select Case kind
                        Case ButtonCategory.Bold, ButtonCategory.Italic, ButtonCategory.Numbered, ButtonCategory.Footer, ButtonCategory.Caption
                            Select Case HeaderStyle
                                ' Bold-family and Numbered buttons under an Underline, Bordered or
                                ' Divider header nudge Columns forward by 1 before the result is
                                ' read. With Columns 100 and offset 4, the result is 105 and
                                ' Columns becomes 101.
                                Case ButtonCategory.Underline, ButtonCategory.Bordered, ButtonCategory.Divider
                                    extra = 1
                                    Columns = Columns + extra
                                Case Else
                                    extra = 0
                            End Select
                    End Select
                    ' offset goes into the result only and is not stored, so it does not carry
                    ' over to the next button.
                    result = Columns + offset
                    ' The forceHorizontal shifts again come after the result. Unlike the new-row
                    ' path, Footer shares the Italic and Caption shift here.
                    Select Case kind
                        Case ButtonCategory.Italic, ButtonCategory.Footer, ButtonCategory.Caption
                            If forceHorizontal <> 0 Then
                                Columns = Columns + (forceHorizontal - 24)
                            End If
                        Case ButtonCategory.Banner
                            If forceHorizontal <> 0 Then
                                Columns = Columns + (forceHorizontal - 26)
                            End If
                        Case ButtonCategory.Divider
                            ' Under a Wrapped header a Divider returns Columns + 3, which replaces
                            ' the value above and drops offset.
                            If HeaderStyle = ButtonCategory.Wrapped Then
                                result = Columns + 3
                            End If
                    End Select
                End If
                ' ApplyKind runs only after the result is fixed, so it sees ShowTotals as already
                ' cleared by this call and cannot alter the returned value. It also runs on the
                ' forced-width path.
                If applyAfter Then
                    ApplyKind(kind, HeaderStyle, ShowTotals, forcedWidth, StartsNewRow)
                End If
                Return result
            End Function
#End Region

        End Structure
    End Module
End Namespace
