' Opens calculation and panel forms, parses numeric series and cell definition texts, builds
' separator-joined record strings, and keeps a panel's dependent controls shown, disabled or
' hidden. ParseEntry turns each cell's definition into per-state point lists in a shared
' CellRecord array, and adds back-references in every cell those points name. After a value
' changes, HandleKeyAction picks the cell's current state. RefreshDependentControls then walks
' that state's points and the back-references, updates the form's controls and recurses into each
' affected cell. ReportSettings holds the state shared per procedure: the procedure list, the
' InMemory flags and PanelForms. Every cell must have gone through ParseEntry before a refresh
' reads its States and Refs.
Imports FENBEFEN

Namespace Reporting
Module SeriesBuilder
    ''' <summary>
    ''' Adds the InMemory flag of procedures 1 to ProcCount. The shown code only ever sets the flag
    ''' to 1, so the total is the number of procedure forms already opened. OpenEntryForm compares
    ''' this total with 6.
    ''' </summary>
    Public Function SumActiveStates() As Integer
        Dim J As Integer
        SumActiveStates = 0
        For J = 1 To ReportSettings.ProcCount
            SumActiveStates = SumActiveStates + ReportSettings.Procs(J).InMemory
        Next J
    End Function

    ''' <summary>
    ''' Opens the form for procedure ProcId and returns True when it was shown. The six FormKind ids
    ''' use fixed forms from My.Forms. Every other id gets one PanelFrm per procedure, kept in
    ''' ReportSettings.PanelForms and reused on later calls.
    ''' </summary>
    Public Function OpenEntryForm(ByRef ProcId As Integer) As Boolean

        ShowWaitCursor()
        ' Leaving before the assignment below keeps the default False result for ids of zero or
        ' less.
        If ProcId <= 0 Then Exit Function
        OpenEntryForm = True

        ' At most six procedures may be loaded. If six or more already are and this one is not, a
        ' message is shown and False is returned. A procedure that is already loaded passes, so
        ' reopening it is not counted twice. Example: with five loaded a new one passes, making
        ' six; the next new one is refused.
        If SumActiveStates() >= 6 And
            ReportSettings.Procs(ProcId).InMemory = 0 Then
            ' The default cursor is restored first so the message box does not appear under the
            ' wait cursor.
            Cursor.Current = Cursors.Default
            MsgBox(StringTable.GetString(557717),
                  MsgBoxStyle.Exclamation, StringTable.GetString(557937))
            OpenEntryForm = False
        Else
            Select Case ProcId
                Case FormKind.ProbabilityCalc
                    ' Fixed forms are only marked as loaded and displayed. They never reach
                    ' CanCreatePanel, which gives False for these ids anyway.
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.ProbCalcFrm)
                Case FormKind.SigmaCalc
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.SigmaFrm)
                Case FormKind.ChiSquareCalc
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.ChiSquareFrm)
                Case FormKind.OddsRatioCalc
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.OddsRatioFrm)
                Case FormKind.SurviveCalc
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.SurviveFrm)
                Case FormKind.MacroCalc
                    ReportSettings.Procs(ProcId).InMemory = 1
                    ProgressReporter.DisplayForm(My.Forms.MacroFrm)
                Case Else
                    ' A panel is built only on the first call for an id; when InMemory is already
                    ' set, the existing PanelForms entry is displayed again.
                    If ReportSettings.Procs(ProcId).InMemory = 0 Then
                        ' CanCreatePanel refuses ids outside 1..ProcCount and procedures with an
                        ' empty PanelFile. In that case nothing is displayed and the result is
                        ' False.
                        If CanCreatePanel(ProcId) Then
                            ' The flag is set before the form is built, so SumActiveStates already
                            ' counts this procedure.
                            ReportSettings.Procs(ProcId).InMemory = 1
                            ReportSettings.PanelForms(ProcId) = New PanelFrm
                            ' DoEvents lets pending window messages run while the panel is being
                            ' built. The wait cursor is applied again after each call because
                            ' message processing can put the default cursor back.
                            Application.DoEvents()

                            ShowWaitCursor()

                            With ReportSettings.PanelForms(ProcId)
                                ' The procedure id is stored on the panel before Panel_Init runs,
                                ' so initialisation happens with the id already on the form.
                                .ProcIdNum = ProcId
                                Application.DoEvents()
                                ShowWaitCursor()

                                .Panel_Init()
                                Application.DoEvents()
                                ShowWaitCursor()
                            End With
                        Else
                            OpenEntryForm = False
                        End If
                    End If

                    ' Reached both after a fresh build and for a panel that was already loaded;
                    ' only a refusal from CanCreatePanel skips the display.
                    If OpenEntryForm Then
                        ProgressReporter.DisplayForm(ReportSettings.PanelForms(ProcId))
                    End If
            End Select
        End If
        ' Every path past the ProcId check ends here with the default cursor.
        ShowDefaultCursor()

    End Function
    ''' <summary>
    ''' Sets the cursor for the current UI thread only. OpenEntryForm calls this again after each
    ''' DoEvents.
    ''' </summary>
    Public Sub ShowWaitCursor()
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub ShowDefaultCursor()
        Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' Limits X to Min..Max. Min is tested first, so when Min exceeds Max the result is always Max.
    ''' Example: X=5, Min=0, Max=3 gives 3. X=5, Min=10, Max=3 becomes 10 after the first test and
    ''' then 3. The ByRef arguments are not changed; the work is done on Temp.
    ''' </summary>
    Public Function ClampValue(ByRef X As Double, ByRef Min As Double, ByRef Max As Double) As Double

        Dim Temp As Double

        Temp = X
        If Temp < Min Then Temp = Min
        If Temp > Max Then Temp = Max
        ClampValue = Temp
    End Function

    ''' <summary>
    ''' Parses specified text strings into a vector N.
    ''' </summary>
    Public Function ParseSeries(ByRef Txt As String,
                                ByRef XHigh As Double,
                                ByRef XLow As Double,
                                ByRef n() As Double,
                                ByRef M As Integer,
                                ByRef Min As Integer,
                                ByRef MErrMsg As String) As Integer

        ' Returns the number of values written to n(1..count). It returns 0, with MErrMsg set,
        ' when the text is rejected. Callers must test for 0 because n may already have been
        ' resized on an error path. The text is either a range, made of start, stop and step
        ' pieces separated by two marker strings, or a list split by StringSplitter.SplitItems.
        Dim ErrCode As Integer
        Dim J As Integer
        Dim StepNum As Double
        Dim PosStar As Integer
        Dim PosBar As Integer
        Dim Array1() As String
        Dim StartNum As Double
        Dim EndNum As Double
        Dim JNum As Integer
        Dim NumJ As Integer
        Dim NumItems As Integer
        Dim Txt2 As String
        Dim LenTxt As Integer
        Dim Start As String
        Dim Stop1 As String
        Dim StepText As String

        ' When |M| equals Min, the text is ignored and one value is returned: the midpoint of XLow
        ' and XHigh, or XLow + 10 when that midpoint is above 1E+50. Example: XLow=0 and XHigh=10
        ' give n(1)=5. MErrMsg is not touched on this path.
        If System.Math.Abs(M) = Min Then
            ParseSeries = 1 'NumStep
            ReDim n(ParseSeries) 'n
            n(1) = (XLow + XHigh) / 2
            If n(1) > 1.0E+50 Then n(1) = XLow + 10
            Exit Function
        End If

        ' The uppercase copy is what gets searched, split and quoted in error messages; Txt itself
        ' is left unchanged.
        Txt2 = UCase(Txt)

        ' Zero is the failure result, and every early exit below returns it.
        ParseSeries = 0 'NumItems
        MErrMsg = ""

        'set NumStep...
        PosStar = InStr(Txt2, StringTable.GetString(558018))
        PosBar = InStr(Txt2, StringTable.GetString(558023))
        ' Finding either marker selects range syntax, and then both markers are required. A text
        ' with only one marker is an error; it does not fall back to a list.
        If (PosStar + PosBar) > 0 Then
            If PosStar = 0 Or PosBar = 0 Then
                MErrMsg = Txt2 & StringTable.GetString(558028)
                Exit Function
            End If
            ' Pieces are cut by position. Start is everything before PosBar, Stop runs from two
            ' characters after PosBar up to PosStar, and the step is everything after the
            ' character that follows PosStar. Example: a 12-character text with PosBar=4 and
            ' PosStar=9 gives Start from characters 1-3, Stop from 6-8 and the step from 11-12.
            LenTxt = Len(Txt2)
            If PosBar > 1 Then
                Start = Left(Txt2, PosBar - 1)
            Else
                Start = ""
            End If
            If PosStar > PosBar + 2 Then
                Stop1 = Mid(Txt2, PosBar + 2, PosStar - PosBar - 2)
            Else
                Stop1 = ""
            End If
            If LenTxt > PosStar + 1 Then
                StepText = Right(Txt2, LenTxt - PosStar - 1)
            Else
                StepText = ""
            End If
            'parse min, max, and step...
            If Start = "" Or Stop1 = "" Or StepText = "" Or MathHelper.ToNumber(StepText) = 0 Then
                MErrMsg = StringTable.GetString(558111) & Txt2
                Exit Function
            End If
            ' ParseNumber reports failure through ErrCode = 1. Each piece is checked right after
            ' its own parse, so the message can quote the bad piece.
            MathHelper.ParseNumber(Start, StartNum, ErrCode)
            If ErrCode = 1 Then
                MErrMsg = StringTable.GetString(558355) &
                    Start & StringTable.GetString(558382) & Txt2
                Exit Function
            End If
            MathHelper.ParseNumber(Stop1, EndNum, ErrCode)
            If ErrCode = 1 Then
                MErrMsg = StringTable.GetString(558355) &
                    Stop1 & StringTable.GetString(558382) & Txt2
                Exit Function
            End If
            ' Equal start and stop values are rejected. A reversed pair is accepted and swapped
            ' below.
            If (EndNum = StartNum) Then
                MErrMsg = StringTable.GetString(558176) & Txt2
                Exit Function
            End If
            MathHelper.ParseNumber(StepText, StepNum, ErrCode)
            If ErrCode = 1 Then
                MErrMsg = StringTable.GetString(558355) &
                    StepText & StringTable.GetString(558382) & Txt2
                Exit Function
            End If

            ' After the swap and Abs the series always ascends, whatever order and sign were
            ' given. Example: start 5, stop 1 and step -2 produce 1, 3 and 5.
            If StartNum > EndNum Then MathHelper.SwapElements(StartNum, EndNum)
            StepNum = Math.Abs(StepNum)
            ' Counts steps by repeated addition from StartNum. It stops at the first value at or
            ' beyond EndNum, or after 1000 iterations. Reaching 1000 is an error even when the end
            ' was hit on that last iteration.
            Dim MaxNumStep As Integer = 1000
            Dim Temp As Double = StartNum - StepNum
            Dim TempNumJ As Integer = 0
            Do
                Temp += StepNum
                TempNumJ += 1
            Loop Until TempNumJ >= MaxNumStep Or Temp >= EndNum
            If TempNumJ = MaxNumStep Then
                MErrMsg = StringTable.GetString(558219) & Txt2
                Exit Function
            End If
            ' A last value that overshot EndNum is dropped; one within 1E-15 of EndNum is kept.
            ' Example: 1 to 2 by 0.3 stops at about 2.2 after 5 counts, keeping 4 items (1, 1.3,
            ' 1.6, 1.9). 0 to 1 by 0.5 stops at exactly 1 after 3 counts and keeps all three.
            If (Math.Abs(Temp - EndNum) > 0.000000000000001) Then
                NumItems = TempNumJ - 1
            Else
                NumItems = TempNumJ
            End If
            ' The values are rebuilt by the same repeated addition, so they match the ones counted
            ' above, rounding included.
            Temp = StartNum - StepNum
            ReDim n(NumItems)
            For NumJ = 1 To NumItems

                Temp += StepNum
                n(NumJ) = Temp
            Next NumJ
        Else
            ' List syntax: SplitItems fills Array1 from index 1 and returns the count. An empty
            ' list is an error.
            ReDim Array1(0)
            NumItems = StringSplitter.SplitItems(Txt2, Array1)
            If NumItems < 1 Then
                MErrMsg = StringTable.GetString(558278)
                Exit Function
            End If
            ReDim n(NumItems)
            For JNum = 1 To NumItems

                ' Each item is parsed straight into n, so on a failure n still holds the items
                ' before it.
                MathHelper.ParseNumber(Array1(JNum), n(JNum), ErrCode)
                If ErrCode = 1 Then
                    MErrMsg = StringTable.GetString(558355) &
                        Array1(JNum) & StringTable.GetString(558382) & Txt2
                    Exit Function
                End If
            Next JNum
        End If

        ' The |M| = Min case already returned at the top, so every value here is range-checked.
        ' The first value outside XLow..XHigh rejects the whole text.
        For J = 1 To NumItems
            If (Math.Abs(M) <> Min) Then
                If n(J) < XLow Or n(J) > XHigh Then
                    MErrMsg = StringTable.GetString(558391) & CStr(n(J)) & StringTable.GetString(558410)
                    Exit Function
                End If
            End If
        Next J 'J
        ' A negative M keeps a list in the order it was typed; otherwise the values are sorted
        ' ascending. Range output is ascending either way.
        If (NumItems > 1 And M >= 0) Then ArraySorter.SortAscending(NumItems, n)

        ParseSeries = NumItems

    End Function

    ''' <summary>
    ''' Reads a text property of one named control on the panel and cuts it to
    ''' ReportSettings.MaxNameLength characters; both names come from StringTable. One message is
    ''' shown for each character that is not an ASCII digit, letter or underscore. Each such
    ''' character is passed with the text to ValueFormatter.TrimText, and the result is written back
    ''' to the same property.
    ''' </summary>
    Public Sub ReportInvalidCharacters(ByRef Frm As PanelFrm)

        Dim J As Integer
        Dim PanelLenNum As Integer
        Dim FormName As String
        Dim Arr() As Object
        Dim PanelLen As Integer
        Dim K As Integer
        Dim Txt As String

        ' Arr has a slot for every possible character position, so even a name made entirely of
        ' rejected characters fits.
        ReDim Arr((ReportSettings.MaxNameLength))
        K = 0
        FormName = Left(CStr(CallByName(Frm.Controls(StringTable.GetString(558445)), StringTable.GetString(45176), CallType.Get)), ReportSettings.MaxNameLength)
        PanelLen = Len(FormName)

        For J = 1 To PanelLen

            PanelLenNum = Asc(Mid(FormName, J, 1))

            'From runtime documentation
            ' ... A comma (,) ... cannot be contained anywhere within a variable name. (however, an _ may)
            ' ... A variable name must begin with an alphabetic character
            ' You can use special characters (except for the period), such as an underscore, in a variable name.

            Select Case PanelLenNum

                ' Asc codes 48-57, 65-90, 95 and 97-122 are the ASCII digits, uppercase letters,
                ' underscore and lowercase letters, and these are accepted. Any other code, spaces
                ' included, is collected. Each occurrence is collected separately, so a repeated
                ' character produces repeated messages.
                Case 48 To 57, 65 To 90, 95, 97 To 122
                Case Else
                    K = K + 1
                    Arr(K) = PanelLenNum
            End Select

        Next J

        ' Messages appear in the order the characters were found, each followed by the TrimText
        ' call for that character.
        For J = 1 To K
            Txt = Chr(Arr(J))
            Cursor.Current = Cursors.Default
            MsgBox(StringTable.GetString(558470) & Txt & StringTable.GetString(558507))
            ValueFormatter.TrimText(FormName, Txt)
        Next J
        ' The property is written back even when no character was collected.
        CallByName(Frm.Controls(StringTable.GetString(558445)), StringTable.GetString(45176), CallType.Let, FormName)
    End Sub

    ''' <summary>
    ''' Returns True only for an id in 1..ProcCount, other than the six FormKind ids, whose
    ''' PanelFile is not empty. The FormKind cases are empty and leave the default False. An
    ''' out-of-range id also falls through with False. This list must stay in step with the Select
    ''' in OpenEntryForm.
    ''' </summary>
    Public Function CanCreatePanel(ByVal procID As Integer) As Boolean
        Select Case procID
            ' The procedures below do not have panels.
            ' Panel forms do not exist for procedures having call down forms

            Case FormKind.ProbabilityCalc
            Case FormKind.SigmaCalc
            Case FormKind.ChiSquareCalc
            Case FormKind.OddsRatioCalc
            Case FormKind.SurviveCalc
            Case FormKind.MacroCalc
            Case Else
                If procID > 0 And procID <= ReportSettings.ProcCount Then
                    Select Case ReportSettings.Procs(procID).PanelFile
                        Case Is <> ""
                            CanCreatePanel = True
                        Case Else
                            CanCreatePanel = False
                            Exit Function
                    End Select
                End If
        End Select

    End Function

    ''' <summary>
    ''' Copies Cell.Caption into Buffer with Mode 0 and Offset 0, then looks for a five-character
    ''' suffix that starts with a marker string. When one is found it is cut from Buffer.Text. A
    ''' numeric suffix of 100-120 or 200-220 sets Offset to the value minus 100 or 200, stores the
    ''' value in Cell.ColorCode, and sets Mode to 0 or -1 respectively.
    ''' </summary>
    Public Sub ParseHeaderInfo(ByRef Cell As ReportTypes.CellRecord, ByRef Buffer As ReportTypes.TextBuffer)

        Dim Txt As String

        Txt = Cell.Caption
        Buffer.Text = Txt
        Buffer.Mode = 0
        Buffer.Offset = 0
        If Len(Txt) <= 0 Then Exit Sub
        ' InStr finds the marker anywhere, but only a marker at the start of the last five
        ' characters counts.
        If InStr(Txt, StringTable.GetString(558526)) = 0 Then Exit Sub
        Dim U As String
        Dim I As Integer
        U = Right(Txt, 5)
        If Left(U, 2) <> StringTable.GetString(558526) Then Exit Sub
        ' TrimText is applied to the suffix with another table string before the numeric test.
        ' Once the marker has matched, the buffer text is shortened by five characters in every
        ' case.
        ValueFormatter.TrimText(U, StringTable.GetString(233989))

        Buffer.Text = Left(Txt, Len(Txt) - 5)

        ' A non-numeric suffix still leaves the shortened text, with Offset and Mode at 0 and
        ' ColorCode unchanged.
        If Not IsNumeric(U) Then Exit Sub
        I = CInt(MathHelper.ToNumber(U))
        ' Example: a suffix value of 105 gives Offset 5, ColorCode 105 and Mode 0. A value of 212
        ' gives Offset 12, ColorCode 212 and Mode -1. A value of 150 changes nothing beyond the
        ' shortened text.
        Select Case I
            Case 100 To 120
                Buffer.Offset = I - 100
                Cell.ColorCode = I
                Buffer.Mode = 0
            Case 200 To 220
                Buffer.Offset = I - 200
                Cell.ColorCode = I
                Buffer.Mode = -1
            Case Else
                Exit Sub
        End Select


    End Sub

    ''' <summary>
    ''' Reads one or two integers. A single word sets First and Last to the same value; otherwise
    ''' the first two words are used and any further words are ignored. Example: '4' gives 4 and 4,
    ''' and '3 7' gives 3 and 7. The single-word case converts the whole Txt, not the split word.
    ''' </summary>
    Public Sub ParseIntPair(ByRef Txt As String, ByRef First As Integer, ByRef Last As Integer)

        Dim NumItems As Integer
        Dim Items() As String

        NumItems = StringSplitter.SplitWords(Txt, Items)
        If NumItems = 1 Then
            First = CInt(MathHelper.ToNumber(Txt))
            Last = First
        Else
            First = CInt(MathHelper.ToNumber(Items(1)))
            Last = CInt(MathHelper.ToNumber(Items(2)))
        End If
    End Sub

    ''' <summary>
    ''' Builds a record text: pa1, then the fixed code 79, pa2, pa3 and pa4, each preceded by a
    ''' separator, then four fixed pieces from StringTable, then the numeric value of Kind. The code
    ''' is appended as decimal digits, so 79 becomes the two characters 7 and 9. The Build functions
    ''' below share this layout and differ in the code, the fixed pieces and the trailing fields.
    ''' </summary>
    Public Function BuildOptionRecord(
    ByVal pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    ByVal Kind As PlotWriter.ChartState
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 79
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558551)
        Key = Key & StringTable.GetString(76846) & CInt(Kind)
        Return Key
    End Function

    ''' <summary>
    ''' Same layout with code 61 and no trailing field. Example: arguments 1, 2, 3 and 4 give 1, 61,
    ''' 2, 3 and 4 joined by the separator, followed by the fixed pieces.
    ''' </summary>
    Public Function BuildEqualsRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 61
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558551)
        Return Key
    End Function

    ''' <summary>
    ''' Code 47 with pa5 appended at the end. When pa5 is omitted, a 0 field is still written.
    ''' </summary>
    Public Function BuildSlashRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    Optional ByVal pa5 As Integer = 0
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 47
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558551)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Return Key
    End Function

    ''' <summary>
    ''' Code 83 with no trailing field. The last fixed piece differs from the one in the option,
    ''' equals and slash records.
    ''' </summary>
    Public Function BuildSRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 83
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558574)
        Return Key
    End Function


    ''' <summary>
    ''' Returns the same text as BuildSRecord for the same first four arguments.
    ''' </summary>
    Public Function BuildSRecordAlt(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    ByVal pa5 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 83
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558574)
        Return Key
    End Function

    ''' <summary>
    ''' Code 80, with the same fixed pieces as BuildSRecord and no trailing field.
    ''' </summary>
    Public Function BuildPRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 80
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558574)
        Return Key
    End Function

    ''' <summary>
    ''' Code 84, with pa5 appended after the same fixed pieces as the option record.
    ''' </summary>
    Public Function BuildTRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    ByVal pa5 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 84
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558551)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Return Key
    End Function

    ''' <summary>
    ''' Code 94 with pa5 and pa6 appended. pa7 chooses the third fixed piece: with pa7 = 0 the usual
    ''' table piece is written, otherwise a separator and pa7 take its place. Records with and
    ''' without pa7 therefore differ in that one field.
    ''' </summary>
    Public Function BuildCaretRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    Optional ByVal pa5 As Integer = 0,
    Optional ByVal pa6 As Integer = 0,
    Optional ByVal pa7 As Integer = 0
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 94
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        If pa7 = 0 Then
            Key &= StringTable.GetString(558540)
        Else
            Key = Key & StringTable.GetString(76846) & pa7.ToString
        End If
        Key &= StringTable.GetString(558551)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Key = Key & StringTable.GetString(76846) & pa6.ToString
        Return Key
    End Function

    ''' <summary>
    ''' Code 60 with pa5 and pa6 appended, each written as 0 when omitted.
    ''' </summary>
    Public Function BuildLessRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    Optional ByVal pa5 As Integer = 0,
    Optional ByVal pa6 As Integer = 0
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 60
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558551)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Key = Key & StringTable.GetString(76846) & pa6.ToString
        Return Key
    End Function

    ''' <summary>
    ''' Code 78, with one extra fixed piece before the trailing pa5.
    ''' </summary>
    Public Function BuildNRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    ByVal pa5 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 78
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558531)
        Key &= StringTable.GetString(558540)
        Key &= StringTable.GetString(558574)
        Key &= StringTable.GetString(558599)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Return Key
    End Function


    ''' <summary>
    ''' Code 2, with its own set of fixed pieces, then pa5 and a final separator, so this record
    ''' always ends with the separator.
    ''' </summary>
    Public Function BuildTypeTwoRecord(
    ByRef pa1 As Integer,
    ByVal pa2 As Integer,
    ByVal pa3 As Integer,
    ByVal pa4 As Integer,
    ByVal pa5 As Integer
) As String
        Dim Key As String = pa1.ToString
        Key = Key & StringTable.GetString(76846) & 2
        Key = Key & StringTable.GetString(76846) & pa2.ToString
        Key = Key & StringTable.GetString(76846) & pa3.ToString
        Key = Key & StringTable.GetString(76846) & pa4.ToString
        Key &= StringTable.GetString(558606)
        Key &= StringTable.GetString(558606)
        Key &= StringTable.GetString(558613)
        Key = Key & StringTable.GetString(76846) & pa5.ToString
        Key &= StringTable.GetString(76846)
        Return Key
    End Function

    ''' <summary>
    ''' Sets CurrentState from the cell's first value: 0 means no state, 1 selects States(1) and 2
    ''' selects States(2). A cell with no states, or with a ControlKind other than 0, 1 or 2, gets
    ''' 0, which makes RefreshDependentControls return at once.
    ''' </summary>
    Public Sub UpdateCellState(ByRef Cell As ReportTypes.CellRecord)

        With Cell
            If .StateCount <= 0 Then
                .CurrentState = 0
                Return
            End If


            Select Case .ControlKind
                Case 0
                    'Checkbox
                    If UCase(Trim(CStr(.Values(0)))) = StringTable.GetString(558624) Then
                        .CurrentState = 2
                    Else
                        .CurrentState = 1
                    End If


                Case 1
                    ' Kind 1 gives state 2 for any non-blank text.
                    If Len(Trim(CStr(.Values(0)))) > 0 Then
                        .CurrentState = 2
                    Else
                        .CurrentState = 1
                    End If

                Case 2
                    'M* comboboxes
                    If Len(Trim(CStr(.Values(0)))) > 0 Then
                        ' Val reads leading numeric text, so '0', 'abc' and '0.0' all give state
                        ' 1, while '12' gives state 2.
                        If Val(.Values(0)) <> 0 Then
                            .CurrentState = 2
                        Else
                            .CurrentState = 1
                        End If
                    Else
                        .CurrentState = 1
                    End If

                Case Else
                    .CurrentState = 0
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Initializes the items in the storage array.
    ''' </summary>
    Public Sub ParseEntry(ByRef Txt As String, ByRef N As Integer, ByRef Stor1() As ReportTypes.CellRecord)

        ' Reads cell N's definition into Stor1(N): optional group members, an optional
        ' control-kind prefix, and one list of signed cell indexes per state. N is then registered
        ' in the Refs of each cell it names. Each state gets a point for every cell named in any
        ' state, flagged 1 if that state omits it, 0 if it lists it positive, and -1 if negative.
        Dim Array() As String
        Dim TempVarInfo() As String
        Dim TempNextInfo() As String
        Dim MaxData As Integer
        Dim J As Integer
        Dim Row As Integer
        Dim Col As Integer
        Dim K As Integer
        Dim TempNum As Integer
        Dim Rtn As Integer
        Dim Temp As String
        Dim Array2() As String
        Dim TempNum2 As Integer
        Dim JNum As Integer
        Dim Row2 As Integer
        ' TempData holds every number from every state before de-duplication, so a definition may
        ' list at most 5000 numbers in total.
        Const TempRg = 5000
        Dim TempData(TempRg) As Double
        Dim Yr As Double
        Dim TempListCount As Integer
        Dim TempList() As Double

        ' Exactly two parts means a group list before the separator and the state text after it.
        ' Any other count treats the whole text as state text.
        Rtn = StringSplitter.SplitBy(Txt, StringTable.GetString(352848), Array)

        If Rtn = 2 Then
            Temp = Trim(Array(2))
            TempNum = StringSplitter.SplitWords(Trim(Array(1)), Array2)
            If TempNum >= 1 Then
                Stor1(N).IsGroup = True 'potential list for checked listbox.
                ReDim Stor1(N).GroupMembers(TempNum)
                TempNum2 = 0
                For JNum = 1 To TempNum
                    ' Only numeric words become members. They are stored as absolute values,
                    ' packed from index 1, and GroupMembers is then shrunk to the count kept.
                    ' Example: the words 4, x and -6 give members 4 and 6 and a GroupCount of 2.
                    If IsNumeric(Array2(JNum)) Then
                        TempNum2 = TempNum2 + 1
                        Stor1(N).GroupMembers(TempNum2) = System.Math.Abs(Val(Array2(JNum)))
                    End If
                Next JNum
                Stor1(N).GroupCount = TempNum2
                ReDim Preserve Stor1(N).GroupMembers(Stor1(N).GroupCount)
            End If
        Else
            Temp = Trim(Txt)
        End If

        ' A blank state text leaves the cell with no states; any group members set above are kept.
        If Len(Temp) = 0 Then
            Stor1(N).StateCount = 0
            Exit Sub
        End If

        ' The state text is split into one piece per state, and StateCount is the number of
        ' pieces.
        Stor1(N).StateCount = StringSplitter.SplitBy(Temp, StringTable.GetString(37148), TempVarInfo)
        ReDim Stor1(N).States(Stor1(N).StateCount)

        If Stor1(N).StateCount > 0 Then
            ' A leading prefix marks the first piece as the control kind rather than a state. That
            ' piece is trimmed, read with Val into ControlKind and removed, which shifts the
            ' remaining pieces down by one and reduces StateCount. Without the prefix, ControlKind
            ' is 0.
            If Left(Temp, 1) = StringTable.GetString(352842) Then
                ValueFormatter.TrimText(TempVarInfo(1), StringTable.GetString(352842))
                ValueFormatter.TrimText(TempVarInfo(1), StringTable.GetString(423164))
                Stor1(N).ControlKind = Val(TempVarInfo(1))
                Stor1(N).StateCount = Stor1(N).StateCount - 1
                ReDim TempNextInfo(Stor1(N).StateCount)
                For J = 1 To Stor1(N).StateCount
                    TempNextInfo(J) = TempVarInfo(J + 1)
                Next J
                'now set original VarInfo to the TempNextInfo.
                ReDim TempVarInfo(Stor1(N).StateCount)
                For J = 1 To Stor1(N).StateCount
                    TempVarInfo(J) = TempNextInfo(J)
                Next J
            Else
                Stor1(N).ControlKind = 0
            End If
        End If

        ' First pass: collects the absolute value of every number in every state.
        MaxData = 0 'find maximum number of items in all storage locations
        For Row = 1 To Stor1(N).StateCount
            K = StringSplitter.SplitWords(TempVarInfo(Row), TempNextInfo)
            For Col = 1 To K
                MaxData = MaxData + 1
                TempNum = System.Math.Abs(Val(TempNextInfo(Col)))
                TempData(MaxData) = TempNum
            Next Col
        Next Row

        ReDim Preserve TempData(MaxData)

        ' BuildUniqueList turns the collected numbers into TempListCount entries in TempList.
        ' Every state below gets one point per entry, in that order, so all states share the same
        ' Index list.
        ProgressReporter.BuildUniqueList(MaxData, TempData, TempListCount, TempList)

        ' Second pass: each point starts at 1, and each number a state lists marks its point 0, or
        ' -1 when written negative. Example: with TempList holding 3 and 5, the state texts '3 -5'
        ' and '5' give state 1 the flags 0 and -1, and state 2 the flags 1 and 0.
        For Col = 1 To Stor1(N).StateCount
            K = StringSplitter.SplitWords(TempVarInfo(Col), TempNextInfo)
            Stor1(N).States(Col).Count = TempListCount
            ReDim Stor1(N).States(Col).Points(TempListCount)
            For J = 1 To TempListCount
                ' Indexes are stored as Short, so cell numbers must stay at or below 32767.
                Stor1(N).States(Col).Points(J).Index = CShort(TempList(J))
                Stor1(N).States(Col).Points(J).State = 1
            Next J
            For J = 1 To K
                Yr = Val(TempNextInfo(J))
                ' Negative numbers are looked up by absolute value, matching how the first pass
                ' collected them.
                If Yr < 0.0 Then
                    Yr = -Yr
                    Rtn = DataTypeComparer.FindIndex(TempListCount, TempList, Yr)
                    Stor1(N).States(Col).Points(Rtn).State = -1
                Else
                    Rtn = DataTypeComparer.FindIndex(TempListCount, TempList, Yr)
                    Stor1(N).States(Col).Points(Rtn).State = 0
                End If
            Next J
        Next Col

        J = N

        ' Only the first state is walked, because every state has the same Index list. Each named
        ' cell K gets N added to its Refs, growing the array by one slot when it is full. Calling
        ' ParseEntry twice for the same N adds N twice. Every index named must already exist in
        ' Stor1.
        For Row = 1 To 1
            For Col = 1 To Stor1(N).States(Row).Count
                K = Stor1(N).States(Row).Points(Col).Index


                If Stor1(K).RefCount >= Stor1(K).RefCapacity Then
                    Stor1(K).RefCapacity = Stor1(K).RefCapacity + 1
                    ReDim Preserve Stor1(K).Refs(Stor1(K).RefCapacity)
                End If

                Stor1(K).RefCount = Stor1(K).RefCount + 1
                Row2 = Stor1(K).RefCount
                Stor1(K).Refs(Row2).Index = N
            Next Col
        Next Row

    End Sub

    ''' <summary>
    ''' With StorOption 0, copies every point's State into ExistState and then sets each one to Val;
    ''' with any other option, copies ExistState back. The restore call needs the same ExistState
    ''' array and a group whose Count has not grown. RefreshDependentControls wraps a recursive call
    ''' in this pair, so dependents inherit a cell's disabled or hidden flag only for that call.
    ''' </summary>
    Public Sub SaveOrRestoreFlags(ByRef StorOption As Integer, ByRef Val As Integer, ByRef Stor As ReportTypes.SeriesGroup, ByRef ExistState() As Integer)

        Dim K As Integer

        If StorOption = 0 Then

            ReDim ExistState(Stor.Count)

            For K = 1 To Stor.Count
                ExistState(K) = Stor.Points(K).State
                Stor.Points(K).State = Val
            Next K
        Else
            For K = 1 To Stor.Count
                Stor.Points(K).State = ExistState(K)
            Next K
        End If

    End Sub

    ''' <summary>
    ''' Applies cell ProcId's current state to every cell it names, then cascades. For each target
    ''' K2 it settles a flag of 1 (shown), 0 (disabled) or -1 (hidden), updates K2's controls on Frm
    ''' and recurses into K2. ProcId is used here as a position in StorNum.
    ''' </summary>
    Public Sub RefreshDependentControls(ByRef ProcId As Short, ByRef StorNum() As ReportTypes.CellRecord, ByRef Frm As PanelFrm)

        Dim J As Integer
        Dim K2 As Short
        Dim SameVar As Boolean
        Dim kG As Integer
        Dim Stor3 As Integer
        Dim K2M2 As Integer
        Dim K2M2KNum As Short
        Dim State2 As Integer
        Dim K2M2M2 As Integer
        Dim J2 As Integer

        With Frm


            ' Returns without changes for index 0, for a cell with no current state, or for a cell
            ' with no states.
            If ProcId = 0 Then Exit Sub
            If StorNum(ProcId).CurrentState = 0 Then Exit Sub
            If StorNum(ProcId).StateCount = 0 Then Exit Sub

            ' From here on, a runtime error skips only the failing statement. A missing control in
            ' one of Frm's arrays therefore does not stop the rest of the refresh.
            On Error Resume Next
            Dim State(1) As Integer
            Dim Store() As Integer
            Dim Fore(1) As Integer

            ' State holds back colours and Fore holds label colours as OLE colour values. Both are
            ' indexed by the absolute flag: index 0 for a disabled field, index 1 for a shown or
            ' hidden one.
            State(0) = -2147483633
            ' Changed to &H80000011 (&H80000012) so the label text is not bold
            Fore(0) = -2147483631
            State(1) = -2147483643
            Fore(1) = -2147483630

            ' Walks the points of this cell's current state; CurrentState must lie in
            ' 1..StateCount.
            For J = 1 To StorNum(ProcId).States(StorNum(ProcId).CurrentState).Count

                K2 = StorNum(ProcId).States(StorNum(ProcId).CurrentState).Points(J).Index

                'Skip if same variable like T*G
                SameVar = False
                ' When this cell is itself hidden and is a group, targets among its own group
                ' members are skipped by setting K2 to 0.
                If StorNum(ProcId).State = -1 Then
                    If StorNum(ProcId).IsGroup Then 'G***
                        For kG = 1 To StorNum(ProcId).GroupCount
                            If K2 = StorNum(ProcId).GroupMembers(kG) Then
                                K2 = 0
                                SameVar = True
                                Exit For
                            End If
                        Next kG
                    End If
                End If

                If K2 > 0 Then

                    'Turn off all fields not currently showing (set them to -1)
                    'and store their existing state.
                    Stor3 = StorNum(ProcId).States(StorNum(ProcId).CurrentState).Points(J).State
                    ' Stor3 starts as this state's flag for the target. Stored records whether
                    ' that flag is anything other than shown.
                    If Stor3 <> 1 Then
                        StorNum(K2).Stored = 1
                    Else
                        StorNum(K2).Stored = 0
                    End If

                    ' Each cell that names K2 may override the flag; these come from Refs, which
                    ' ParseEntry filled, and include this cell. A referrer that is not shown
                    ' passes its own State on, unless K2 is one of that referrer's group members.
                    For K2M2 = 1 To StorNum(K2).RefCount
                        K2M2KNum = StorNum(K2).Refs(K2M2).Index

                        If StorNum(K2M2KNum).State <> 1 Then
                            SameVar = False
                            If StorNum(K2M2KNum).IsGroup Then 'G***
                                For kG = 1 To StorNum(K2M2KNum).GroupCount
                                    If K2 = StorNum(K2M2KNum).GroupMembers(kG) Then
                                        SameVar = True
                                        Exit For
                                    End If
                                Next kG
                            End If

                            If Not SameVar Then Stor3 = StorNum(K2M2KNum).State


                        Else
                            ' A shown referrer is looked up in its current state. If the flag so
                            ' far is 1 and that state lists K2 as 0 or -1, that value is taken,
                            ' unless both cells are groups holding K2.
                            State2 = StorNum(K2M2KNum).CurrentState
                            For K2M2M2 = 1 To StorNum(K2M2KNum).States(State2).Count

                                If K2 = StorNum(K2M2KNum).States(State2).Points(K2M2M2).Index Then

                                    If Stor3 = 1 Then 'other variables reference this variable

                                        If StorNum(K2M2KNum).States(State2).Points(K2M2M2).State <> 1 Then
                                            SameVar = False
                                            If StorNum(K2M2KNum).IsGroup And StorNum(ProcId).IsGroup Then 'G***
                                                For kG = 1 To StorNum(K2M2KNum).GroupCount

                                                    If K2 = StorNum(K2M2KNum).GroupMembers(kG) Then
                                                        SameVar = True
                                                        Exit For
                                                    End If
                                                Next kG
                                            End If
                                            If Not SameVar Then Stor3 = StorNum(K2M2KNum).States(State2).Points(K2M2M2).State
                                            Exit For
                                        Else

                                            Exit For 'this variable cannot be off because it is on for this state
                                        End If
                                    End If

                                    ' Hiding wins over disabling: a 0 becomes -1 when this shown
                                    ' referrer hides K2. Either way, the search ends at the first
                                    ' point that names K2.
                                    If Stor3 = 0 Then 'other variables are off for this variable

                                        If StorNum(K2M2KNum).States(State2).Points(K2M2M2).State = -1 Then Stor3 = -1
                                        Exit For
                                    Else
                                        Exit For
                                    End If

                                End If
                            Next K2M2M2
                        End If
                    Next K2M2

                    ' State still holds the previous value here, so this compares old with new.
                    ' The control's tab is marked to be laid out again when K2 becomes hidden or comes back
                    ' from hidden. Tabs are numbered one above PanelIndex. This test must stay ahead of the
                    ' assignment below.
                    If Stor3 = -1 Then
                        Frm.Model.CellStyles(StorNum(K2).PanelIndex + 1).IsRequired = True
                    ElseIf Stor3 = 1 And StorNum(K2).State = -1 Then
                        Frm.Model.CellStyles(StorNum(K2).PanelIndex + 1).IsRequired = True
                    End If

                    ' The new flag is stored only after the comparison above. Later calls read it
                    ' as this cell's State.
                    StorNum(K2).State = Stor3
                    'Show/Hide Screen Displays

                    'Loop through control array on screen
                    'find questions with same index as question
                    For J2 = 1 To StorNum(K2).ControlCount

                        ' One cell can own several controls, and ControlTypes chooses which Frm
                        ' control arrays change. In most cases Enabled means the flag is not 0 and
                        ' Visible means it is not -1, so 0 greys a field out and -1 hides it along
                        ' with its label.
                        Select Case StorNum(K2).ControlTypes(J2)


                            Case 0
                                'Checkbox
                                .Combobox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Combobox1(K2).Enabled = (Stor3 <> 0)
                                .Combobox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                ' A target that is not shown has its own current-state flags
                                ' forced to the same value for the recursive call, then restored,
                                ' so everything it controls is greyed or hidden with it. A shown
                                ' target recurses with its own flags. Store is local to each call,
                                ' so nested calls keep separate saved copies.
                                If Stor3 <> 1 Then
                                    If StorNum(K2).StateCount > 0 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    End If
                                Else
                                    Call RefreshDependentControls(K2, StorNum, Frm)
                                End If


                            Case 1
                                .Combobox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Combobox1(K2).Enabled = (Stor3 <> 0)
                                .Combobox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If



                            Case 2
                                'M* comboboxes
                                .Textbox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Textbox1(K2).Enabled = (Stor3 <> 0)
                                .Textbox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If

                            Case 20
                                .CheckedListbox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .CheckedListbox1(K2).Enabled = (Stor3 <> 0)
                                .CheckedListbox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If


                            Case 3
                                .Checkbox1(K2).Enabled = (Stor3 <> 0)
                                .Checkbox1(K2).Visible = (Stor3 <> -1)
                                ' Kinds 3 and 16 recompute the target's current state as Values(0)
                                ' + 1 before cascading, the same rule HandleKeyAction uses for
                                ' these kinds.
                                StorNum(K2).CurrentState = StorNum(K2).Values(0) + 1 'Enter_Next_Response
                                If Stor3 <> 1 Then
                                    If StorNum(K2).StateCount > 0 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    End If
                                Else
                                    Call RefreshDependentControls(K2, StorNum, Frm)
                                End If

                            Case 16
                                .RadioButton1(K2).Enabled = (Stor3 <> 0)
                                .RadioButton1(K2).Visible = (Stor3 <> -1)
                                StorNum(K2).CurrentState = StorNum(K2).Values(0) + 1 'Enter_Next_Response
                                If Stor3 <> 1 Then
                                    If StorNum(K2).StateCount > 0 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    End If
                                Else
                                    Call RefreshDependentControls(K2, StorNum, Frm)
                                End If

                            Case 4
                                .Textbox1(K2).Enabled = (Stor3 <> 0)
                                .Textbox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                ' A read-only text box keeps its own colours; only its Enabled and
                                ' Visible settings follow the flag.
                                If Not .Textbox1(K2).ReadOnly Then
                                    .Textbox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                    .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                End If
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If


                            Case 19

                                .DateTime1(K2).Enabled = (Stor3 <> 0)
                                .DateTime1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If

                            Case 18
                                .SpreadsheetPanel(K2).Enabled = (Stor3 <> 0)
                                .SpreadsheetPanel(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                .Button1(K2).Enabled = (Stor3 <> 0)
                                .Button1(K2).Visible = (Stor3 <> -1)
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If


                            Case 5

                                .Textbox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Textbox1(K2).Enabled = (Stor3 <> 0)
                                .Textbox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                If StorNum(K2).StateCount > 0 Then
                                    If Stor3 <> 1 Then
                                        Call SaveOrRestoreFlags(0, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                        Call SaveOrRestoreFlags(1, Stor3, StorNum(K2).States(StorNum(K2).CurrentState), Store)
                                    Else
                                        Call RefreshDependentControls(K2, StorNum, Frm)
                                    End If
                                End If


                            Case 6
                                ' Label cells only: a shown label with a nonzero ColorCode, set by
                                ' ParseHeaderInfo, gets ButtonMetrics.GetStatusColor instead of
                                ' the default label colour.
                                .Label1(K2).Visible = (Stor3 <> -1)
                                If Stor3 <> 1 Then
                                    .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                Else
                                    If StorNum(K2).ColorCode = 0 Then
                                        .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))
                                    Else
                                        .Label1(K2).ForeColor = ButtonMetrics.GetStatusColor(StorNum(K2).ColorCode)
                                    End If
                                End If


                            ' This kind and the ones below change only their own controls and do
                            ' not cascade any further.
                            Case 7

                                .Textbox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Textbox1(K2).Enabled = (Stor3 <> 0)
                                .Textbox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))


                            ' Kinds 9 and 13 change nothing on the form; their State was still
                            ' updated above.
                            Case 9


                            Case 10

                                .Picturebox1(K2).BackColor = System.Drawing.ColorTranslator.FromOle(State(System.Math.Abs(Stor3)))
                                .Picturebox1(K2).Enabled = (Stor3 <> 0)
                                .Picturebox1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).Visible = (Stor3 <> -1)
                                .Label1(K2).ForeColor = System.Drawing.ColorTranslator.FromOle(Fore(System.Math.Abs(Stor3)))


                            Case 11

                                .Button1(K2).Enabled = (Stor3 <> 0)
                                .Button1(K2).Visible = (Stor3 <> -1)


                            Case 12
                                ' The caption decides which heading panel array holds the control.
                                If (InStr(StorNum(K2).Caption, StringTable.GetString(336934)) Or StorNum(K2).Caption = StringTable.GetString(558635)) Then '*Heading
                                    .HeadingPanel1(K2).Enabled = (Stor3 <> 0)
                                    .HeadingPanel1(K2).Visible = (Stor3 <> -1)
                                Else
                                    .HeadingPanel2(K2).Enabled = (Stor3 <> 0)
                                    .HeadingPanel2(K2).Visible = (Stor3 <> -1)
                                End If

                            Case 13

                            Case 14
                                .Button1(K2).Enabled = (Stor3 <> 0)
                                .Button1(K2).Visible = (Stor3 <> -1)


                            Case 15  'farspread
                                .Button2(K2).Enabled = (Stor3 <> 0)
                                .Button2(K2).Visible = (Stor3 <> -1)

                            Case 21
                                .Button3(K2).Enabled = (Stor3 <> 0)
                                .Button3(K2).Visible = (Stor3 <> -1)

                            Case 22
                                .Button4(K2).Enabled = (Stor3 <> 0)
                                .Button4(K2).Visible = (Stor3 <> -1)

                            Case 23
                                .Button1(K2).Enabled = (Stor3 <> 0)
                                .Button1(K2).Visible = (Stor3 <> -1)

                        End Select
                    Next J2

                End If
            Next J 'J
        End With
    End Sub


    ''' <summary>
    ''' Recomputes cell I's current state after its value changed, refreshes the cells that depend
    ''' on it, and rearranges the panel when Frm.IsReady is set. The first argument is matched
    ''' against the same kind numbers that RefreshDependentControls uses for ControlTypes.
    ''' </summary>
    Public Sub HandleKeyAction(ByRef ProcId As Integer, ByRef I As Short, ByRef StorNum() As ReportTypes.CellRecord, ByRef Frm As PanelFrm)

        Select Case ProcId
            Case 0
                With StorNum(I)
                    ' Kind 0 treats the value as a zero-based state number, so Values(0) = 1
                    ' selects state 2. The refresh runs only when that state exists. With two
                    ' states, a value of 2 (state 3) is still stored, but no refresh is made.
                    .CurrentState = .Values(0) + 1 'Enter_Next_Response
                    If .StateCount > 0 Then
                        If .CurrentState <= .StateCount Then
                            Call RefreshDependentControls(I, StorNum, Frm)
                        End If
                    End If
                End With
            Case 1
                With StorNum(I)
                    If .StateCount > 0 Then
                        ' Kind 1 goes through UpdateCellState, which decides by the cell's
                        ' ControlKind rather than by this kind number.
                        Call UpdateCellState(StorNum(I))
                        If StorNum(I).CurrentState > 0 Then
                            Call RefreshDependentControls(I, StorNum, Frm)
                        End If
                    End If
                End With

            Case 3, 16
                With StorNum(I)
                    If .StateCount > 0 Then
                        ' Kinds 3 and 16 refresh without checking the new state against
                        ' StateCount.
                        .CurrentState = .Values(0) + 1 'Enter_Next_Response
                        Call RefreshDependentControls(I, StorNum, Frm)
                    End If
                End With

            Case 2, 20, 5
                With StorNum(I)
                    If .StateCount > 0 Then

                        ' Kinds 2, 20 and 5 need non-blank text for which ButtonMetrics.IsBlank is
                        ' also False to reach state 2. Kinds 4 and 19 below only need non-blank
                        ' text.
                        If Len(Trim(CStr(.Values(0)))) > 0 And Not ButtonMetrics.IsBlank(CStr(.Values(0))) Then
                            .CurrentState = 2
                        Else
                            .CurrentState = 1
                        End If


                        If .CurrentState > 0 Then
                            Call RefreshDependentControls(I, StorNum, Frm)
                        End If

                    End If
                End With

            Case 4, 19
                With StorNum(I)
                    If .StateCount > 0 Then

                        If Len(Trim(CStr(.Values(0)))) > 0 Then
                            .CurrentState = 2
                        Else
                            .CurrentState = 1
                        End If


                        If .CurrentState > 0 Then
                            Call RefreshDependentControls(I, StorNum, Frm)
                        End If
                    End If
                End With

            Case 18
                With StorNum(I)
                    ' Kind 18 leaves the state as it is and only applies it again.
                    If .StateCount > 0 AndAlso .CurrentState > 0 Then
                        Call RefreshDependentControls(I, StorNum, Frm)
                    End If
                End With
        End Select
        ' Arranging runs for every kind once the form reports IsReady, including kinds with no
        ' case above.
        If Frm.IsReady Then
            Frm.ArrangeControls()
        End If

    End Sub

    ''' <summary>
    ''' Procedure ids that open fixed forms instead of panels. OpenEntryForm and CanCreatePanel both
    ''' test these six values, so a new id must be added to both Select statements.
    ''' </summary>
    Public Enum FormKind
        ProbabilityCalc = 72 'Probability calculations
        SigmaCalc = 137
        ChiSquareCalc = 138
        OddsRatioCalc = 144
        SurviveCalc = 139
        MacroCalc = 200
    End Enum

End Module
End Namespace
