' Builds and reads the delimited strings used by report panels, and colors panel text boxes by
' whether their entries parse. BuildTableLayout writes a table layout string: a cell count across
' and down, then every cell's text in row order. BuildCheckedItemsText encodes each variable's
' checked state and list position as records. ParseSelectionFlags decodes records of that same
' shape into 1-based VarUsed and VarPos arrays. FormatPanelTextBoxes walks a panel's fields and
' calls SetTextBoxColor, which accepts the field default or defers to ApplyCellRule. ApplyCellRule
' picks a parsing mode from the procedure id and field index, then judges the parsed entry count
' by field type.
Namespace Reporting
Partial Module ButtonMetrics

    ''' <summary>
    ''' The result starts with the cells across, ecma, the cells down, ecma, then each cell's text
    ''' followed by sDelim. Example: CrossTab with XVarsUsed=2 and YVarsUsed=1 gives "4" ecma "2"
    ''' ecma, a header row, one column-label row, then two row labels each followed by one data
    ''' cell. For a ReportType not listed, no case assigns Temp, so the result is Nothing.
    ''' </summary>
    Friend Function BuildTableLayout(ByVal ReportType As FENBEFEN.Enums.ReportKind, ByVal XVarsUsed As Integer, ByVal YVarsUsed As Integer) As String
        'Creates default format string for given analysis type

        Dim ecma As String = StringTable.GetString(339476)   'ECM delimiter
        Dim sDelim As String = StringTable.GetString(339479)

        Dim Temp As String
        Dim x As Integer
        Dim y As Integer

        Dim i As Integer 'Counter
        Dim j As Integer 'Counter

        Select Case ReportType

            Case FENBEFEN.Enums.ReportKind.P164_CrossTab
                ' Two extra columns are counted in the cross table: the row-label column and one
                ' more beyond the variables.
                Temp = CStr(XVarsUsed + 2) + ecma ' x cells, y cells
                Temp = Temp & CStr(YVarsUsed + 1) + ecma
                Temp = Temp & "" & sDelim & StringTable.GetString(339482) & sDelim
                For j = 2 To YVarsUsed 'column labels
                    Temp = Temp & "" & sDelim
                Next
                Temp = Temp & StringTable.GetString(339548) & sDelim 'row label column width

                For j = 1 To YVarsUsed
                    Temp = Temp & StringTable.GetString(339511) & CStr(j) & StringTable.GetString(327220) & sDelim
                Next

                For y = 1 To XVarsUsed
                    Temp = Temp & StringTable.GetString(339511) & CStr(y) & StringTable.GetString(327220) & sDelim
                    For x = 1 To YVarsUsed
                        ' Every data cell gets a trailing delimiter except the very last (y =
                        ' XVarsUsed and x = YVarsUsed), so the string does not end in sDelim.
                        Temp = Temp & "" & If(y < XVarsUsed Or x < YVarsUsed, sDelim, "") 'data cells
                    Next
                Next

            Case FENBEFEN.Enums.ReportKind.P166_FreqTables
                Temp = CStr(XVarsUsed + 1) + ecma ' x cells, y cells
                Temp = Temp & CStr(YVarsUsed + 1) + ecma
                ' Frequency tables have only one extra column, so the header row starts with a
                ' single empty cell before the column labels.
                Temp = Temp & "" & sDelim
                For j = 1 To YVarsUsed 'column labels
                    Temp = Temp & StringTable.GetString(339526) & CStr(j) & StringTable.GetString(327220) & sDelim
                Next

                For y = 1 To XVarsUsed
                    Temp = Temp & StringTable.GetString(339571) & CStr(y) & StringTable.GetString(327220) & sDelim
                    For x = 1 To YVarsUsed
                        Temp = Temp & "" & If(y < XVarsUsed Or x < YVarsUsed, sDelim, "") 'data cells
                    Next
                Next

            Case FENBEFEN.Enums.ReportKind.P400_TwoMeansGS
                Temp = CStr(XVarsUsed + 2) + ecma ' x cells, y cells
                Temp = Temp & CStr(YVarsUsed + 1) + ecma

                ' The row loop reads MSSheader(y) for y from 1, so entry 0 is never used and the
                ' array supplies labels for at most nine rows.
                Dim MSSheader(9) As String
                MSSheader(0) = ""
                MSSheader(1) = StringTable.GetString(339592)
                MSSheader(2) = StringTable.GetString(339621)
                MSSheader(3) = StringTable.GetString(339650)
                MSSheader(4) = StringTable.GetString(339679)
                MSSheader(5) = StringTable.GetString(339708)
                MSSheader(6) = StringTable.GetString(339721)
                MSSheader(7) = StringTable.GetString(191267)
                MSSheader(8) = StringTable.GetString(191290)
                MSSheader(9) = StringTable.GetString(339736)

                Temp = Temp & "" & sDelim & StringTable.GetString(339539) & sDelim
                For j = 2 To YVarsUsed 'column labels
                    Temp = Temp & "" & sDelim
                Next
                ' The extra delimiter adds one more empty cell to the header row before the
                ' numbered column row.
                Temp = Temp & sDelim

                For j = 1 To YVarsUsed
                    ' Columns here are labeled with their plain numbers 1 to YVarsUsed instead of
                    ' looked-up text.
                    Temp = Temp & CStr(j) & sDelim
                Next

                For y = 1 To XVarsUsed
                    Temp = Temp & MSSheader(y) & sDelim
                    For x = 1 To YVarsUsed
                        Temp = Temp & "" & If(y < XVarsUsed Or x < YVarsUsed, sDelim, "") 'data cells
                    Next
                Next

            Case FENBEFEN.Enums.ReportKind.P401_TwoMeansGSa
                Temp = CStr(XVarsUsed + 2) + ecma ' x cells, y cells
                Temp = Temp & CStr(YVarsUsed + 1) + ecma

                Dim MSSheader(9) As String
                MSSheader(0) = ""
                MSSheader(1) = StringTable.GetString(339592)
                MSSheader(2) = StringTable.GetString(339621)
                MSSheader(3) = StringTable.GetString(339650)
                MSSheader(4) = StringTable.GetString(339679)
                MSSheader(5) = StringTable.GetString(339708)
                MSSheader(6) = StringTable.GetString(339721)
                MSSheader(7) = StringTable.GetString(191267)
                MSSheader(8) = StringTable.GetString(191290)
                MSSheader(9) = StringTable.GetString(339736)

                Temp = Temp & "" & sDelim & StringTable.GetString(339539) & sDelim
                For j = 2 To YVarsUsed 'column labels
                    Temp = Temp & "" & sDelim
                Next
                Temp = Temp & sDelim

                For j = 1 To YVarsUsed
                    Temp = Temp & CStr(j) & sDelim
                Next

                For y = 1 To XVarsUsed
                    Temp = Temp & MSSheader(y) & sDelim
                    For x = 1 To YVarsUsed
                        Temp = Temp & "" & If(y < XVarsUsed Or x < YVarsUsed, sDelim, "") 'data cells
                    Next
                Next

        End Select

        BuildTableLayout = Temp

    End Function

    ''' <summary>
    ''' Non-numeric text, and any conversion failure such as a value too large for Integer, returns
    ''' 0 rather than ValMin. Example: with ValMin 1 and ValMax 100, "150" gives 100, "-3" gives 1,
    ''' and "abc" gives 0, even though 0 lies outside the range.
    ''' </summary>
    Friend Function ParseClampedValue(ByVal Outstring As String, ByVal ValMin As Integer,
                                      ByVal ValMax As Integer) As Integer
        ' Checks to see if this is a valid number and if not, returns default value

        Dim Temp As Integer = 0

        Try
            If IsNumeric(Outstring) Then
                Temp = CInt(Outstring)
                If Temp < ValMin Then
                    Temp = ValMin
                ElseIf Temp > ValMax Then
                    Temp = ValMax
                End If
            Else
                Temp = 0
            End If
        Catch ex As Exception
            Temp = 0
        End Try

        ParseClampedValue = Temp

    End Function

    ''' <summary>
    ''' Records in Instring are separated by T1 and their fields by T2. Field 1 is the variable
    ''' number, field 2 is the used flag, and field 3 is the new position. Example: with vCount 4,
    ''' the record 2, 1, 5 sets VarUsed(2)=1, but VarPos(2) stays 2 because 5 exceeds vCount.
    ''' </summary>
    Friend Sub ParseSelectionFlags(ByVal Instring As String, ByVal Number As Integer, ByRef vCount As Integer, _
                                   ByRef VarUsed() As Integer, ByRef VarPos() As Integer)
        'Counts number of variables in edtBox and marks whether they are used.

        Dim Substrings() As String = New String(0) {}
        Dim Unused() As String = New String(0) {}
        Dim T1 As String = StringTable.GetString(233995)
        Dim T2 As String = StringTable.GetString(37148)
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer


        ' TENTATIVELY Store in vCount max number of variables possible
        '--------------------------------------------------------------
        vCount = StringSplitter.GetVariableNames(Number, Substrings)


        ' Set up arrays with length one more than max possible
        '-----------------------------------------------------
        ReDim VarUsed(vCount)
        ' Slot 0 of both arrays is left unused, so variable numbers map directly to indexes 1 to
        ' vCount.
        ReDim VarPos(vCount)


        ' Intitalize arrays from 1 to max
        '--------------------------------
        For i = 1 To vCount
            VarUsed(i) = 0
            ' Every variable starts unused and at its own position, so variables absent from
            ' Instring keep these defaults.
            VarPos(i) = i
        Next i


        ' An empty Instring returns the defaults set above.
        If Len(Instring) > 0 Then
            ' Split edtBox string into string array "Substrings"
            '---------------------------------------------------
            x = StringSplitter.SplitText(Instring, T1, Substrings)


            ' Loop thru this text, building variable name string along way
            '-------------------------------------------------------------
            For i = 1 To x
                ' Records with only a variable number leave both defaults in place. A second field
                ' sets the used flag, and a third also moves the position.
                y = StringSplitter.SplitText(Substrings(i), T2, Unused)


                ' Check to see if number is less than number of variables allowed
                '----------------------------------------------------------------
                If CInt(Unused(1)) <= vCount Then
                    ' Set used status
                    '-----------------
                    If y >= 2 Then
                        ' The flag is compared as a Double, so "1" and "1.0" both mark the
                        ' variable used, while any other number clears it.
                        VarUsed(CInt(Unused(1))) = If(CDbl(Unused(2)) = 1, 1, 0)
                    End If
                    ' Adjust position if needed
                    '-------------------------
                    If y >= 3 Then
                        ' A target position above vCount is ignored, so VarPos never points past
                        ' the array.
                        If CInt(Unused(3)) <= vCount Then
                            VarPos(CInt(Unused(1))) = CInt(Unused(3))
                        End If
                    End If
                End If
            Next i

        End If
    End Sub

    ''' <summary>
    ''' For each variable i from GetVariableNames, a record is written as i, T2, 1 if checked or 0
    ''' if not, T2, and the variable's 1-based position in lstBox. This is the record shape that
    ''' ParseSelectionFlags reads.
    ''' </summary>
    Friend Function BuildCheckedItemsText(ByRef lstBox As System.Windows.Forms.CheckedListBox, ByVal Number As Integer) As String
        'Appends the Checkall and Uncheck ECMs to the variable list box output.

        Dim j As Integer, T1 As String, T2 As String
        Dim i As Integer
        Dim Tempout As String = ""
        Dim Variables(0) As String

        T1 = StringTable.GetString(233995)
        T2 = StringTable.GetString(37148)


        ' j is the number of variable names, and Variables is filled from index 1.
        j = StringSplitter.GetVariableNames(Number, Variables)


        With lstBox
            For i = 1 To j
                Dim ItemIndex As Integer = .Items.IndexOf(Variables(i))
                ' The T1 separator is left off when i equals the list's item count, not when i
                ' equals j. Example: with three names and three items, records 1 and 2 end in T1
                ' and record 3 does not.
                Tempout = Tempout & CStr(i) & T2 & CStr(If(.GetItemChecked(ItemIndex) = False, 0, 1)) & T2 &
                        CStr(ItemIndex + 1) & If(i <> .Items.Count, T1, "")

            Next i
        End With

        BuildCheckedItemsText = Tempout

    End Function

    ''' <summary>
    ''' Only the Variable and Indicator kinds do anything. ProcId only picks the panel, while the
    ''' panel's own ProcIdNum is what ApplyCellRule later uses to choose its parsing mode.
    ''' </summary>
    Public Sub FormatPanelTextBoxes(ByVal DType As PanelFieldKind, ByVal ProcId As Integer)
        'Adjusts textboxes for control

        Dim vNumber As Integer
        Dim sPanel As FENBEFEN.PanelFrm = ReportSettings.Panels(ProcId)

        Select Case DType

            Case PanelFieldKind.Variable, PanelFieldKind.Indicator
                'Respond to indicator field changes.
                For vNumber = 1 To sPanel.NumFields
                    Select Case sPanel.ControlDefs(vNumber).FieldType
                        ' These are the field types that ApplyCellRule judges: 5, 13, 31 and 49
                        ' need one entry, while 30, 99 and 0 need at least one. Fields of other
                        ' types keep their current color.
                        Case 5, 13, 31, 49, 30, 99, 0
                            SetTextBoxColor(sPanel.Textbox1(vNumber), vNumber, sPanel.ControlDefs,
                                            sPanel.ProcIdNum, True)
                    End Select
                Next vNumber

        End Select

    End Sub

    ''' <summary>
    ''' Blank text leaves the color unchanged. Otherwise the text is parsed against the sheet's
    ''' column count and colored ControlText or Red.
    ''' </summary>
    Public Sub MarkTextBoxValidity(ByRef txtBox As System.Windows.Forms.TextBox, ByVal Ind As Boolean,
                                   ByVal AllowZero As Boolean, ByVal colname As String)
        'Checks if txtBox is a variable name - changes color
        '--------------------------------------------------------------------
        'COPIED from ApplyCellRule (Check for duplicates)
        '------------------------------------------------------
        With txtBox
            If Trim$(.Text) <> "" Then
                Dim i As Integer
                Dim nNum As Integer
                Dim vNum() As Integer = New Integer(0) {}
                Dim sInstruct As String = ""

                'do a check for a valid variable name
                i = 0
                ' nNum receives the number of entries parsed and sInstruct any problem text, so an
                ' empty sInstruct means the parse raised no complaint.
                SpecParser.ParseIndexList(i, Trim$(.Text), ReportSettings.SheetColumnCount, nNum, vNum, True, sInstruct)

                'For each variable mark valid variables
                Dim bNoErr As Boolean

                If (Ind) Then
                    ' Ind True accepts one or more entries, while False requires exactly one.
                    bNoErr = (nNum >= 1 And sInstruct = "")
                Else
                    bNoErr = (nNum = 1 And sInstruct = "")
                End If

                If bNoErr Then
                    .ForeColor = SystemColors.ControlText
                Else
                    .ForeColor = System.Drawing.Color.Red
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Text matching the field's first default is accepted without parsing, so an untouched default
    ''' is never shown red. Any other text goes to ApplyCellRule, which can also pass problem text
    ''' back through sFieldName.
    ''' </summary>
    Public Sub SetTextBoxColor(ByRef txtCtrl As System.Windows.Forms.TextBox, ByRef Index As Integer,
                               ByRef oFields() As ReportTypes.CellRecord, ByVal ProcId As Integer,
                               ByVal bRecurse As Boolean, Optional ByRef sFieldName As String = "")
        'Determines if the entry in txtctrl(index) is a valid variable name
        '------------------------------------------------------------------
        'sFieldName is declared as ByRef even though there are no NUL values passed
        'OptParams are passed back as ByRef so they can not be passed as NUL
        'See DOTNET3:Public Sub to see why this is so.

        With txtCtrl
            If (Trim$(.Text) = oFields(Index).Defaults(0)) Then
                .ForeColor = SystemColors.ControlText
            ElseIf ApplyCellRule(.Text, oFields, Index, sFieldName, ProcId) Then
                .ForeColor = SystemColors.ControlText
            Else
                .ForeColor = System.Drawing.Color.Red
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works in two stages: it chooses vType from ProcId and Index, then checks nNum and sFieldName
    ''' against the field's FieldType. Blank text, an exception, or a FieldType outside the listed
    ''' groups all give False. The Numeric2, Textual and Coded modes parse oFields(Index).Values(0)
    ''' rather than txt.
    ''' </summary>
    Public Function ApplyCellRule(ByVal txt As String, ByRef oFields() As ReportTypes.CellRecord, ByVal Index As Integer,
                                  ByRef sFieldName As String, ByVal ProcId As Integer) As Boolean
        'Check for duplicates
        '--------------------------------
        'Call it as function

        Dim nNum As Integer
        Dim vCode(0) As Factors.FactorType
        Dim ValueList(0) As Integer
        Dim Result As Boolean
        Dim vType As ValueKind

        Result = False

        Try
            If Trim$(txt) <> "" Then
                'Code variable
                Select Case ProcId
                    ' Procedure 260 is accepted as soon as the text is non-blank; the Terminal
                    ' branch below returns before any field-type check.
                    Case 260 ' value list( FactorList) 
                        vType = ValueKind.Terminal 'factorlist
                    Case 157, 158, 159, 373, 427 'normal distr., SDs parameter, non-normal dist., study duration
                        Select Case Index
                            Case 247
                                vType = ValueKind.Textual 'Column
                            Case Else
                                vType = ValueKind.Plain 'head list
                        End Select
                    Case 160, 383, 384 'R-squared
                        Select Case Index
                            Case 98
                                vType = ValueKind.Textual
                            Case Else
                                vType = ValueKind.Plain
                        End Select
                    Case 386, 389  ' initial alpha, Initial alpha/Final beta
                        Select Case Index
                            Case 98, 71
                                vType = ValueKind.Textual
                            Case Else
                                vType = ValueKind.Plain
                        End Select
                    Case 390  ' followup duration
                        Select Case Index
                            Case 1
                                ' Value List Type
                                vType = ValueKind.Numeric2
                            Case 21
                                vType = ValueKind.Textual
                            Case Else
                                vType = ValueKind.Plain
                        End Select
                    Case 162, 421, 422, 423, 381 ' Minimum detectable odds ratio, Likelihoods, Group size, and  Group size w/MUP
                        Select Case Index
                            Case 10
                                vType = ValueKind.Textual
                            Case Else
                                vType = ValueKind.Plain
                        End Select
                    Case 286, 156 'find xd and sample from disribution
                        Select Case Index
                            Case 247
                                vType = ValueKind.Coded
                            Case Else
                                vType = ValueKind.Plain
                        End Select
                    Case 171, 372 ' one-sample median either median w/no summary stat
                        ' No summary stat
                        Dim iRowIndex(100) As Integer
                        Dim iRowNumber As Integer
                        Dim i As Integer
                        ' Stores 3, 7, 11 … 343 (86 values) in slots 1 to 86, so an Index in that
                        ' set switches on the flag held by the next field. Slot 0 and slots 87 to
                        ' 100 stay 0, so an Index of 0 also matches. Example: for Index 7, the
                        ' mode is Coded only if oFields(8).Values(0) equals 1.
                        For iRowNumber = 3 To 343 Step 4
                            i = i + 1
                            iRowIndex(i) = iRowNumber
                        Next iRowNumber
                        If iRowIndex.Contains(Index) Then
                            If oFields(Index + 1).Values(0) = 1 Then
                                vType = ValueKind.Coded
                            Else
                                vType = ValueKind.Plain
                            End If
                        Else
                            vType = ValueKind.Plain
                        End If
                        ReDim iRowIndex(0)
                    Case Else
                        vType = ValueKind.Other
                End Select
                'Check for the variable name
                Select Case vType
                    Case ValueKind.Terminal
                        Return True
                    Case ValueKind.Plain, ValueKind.Other
                        Dim vNum As Integer = 0
                        ' ParseIndexList sets nNum to the number of entries found and writes any
                        ' problem text into sFieldName, which the field-type check reads next.
                        SpecParser.ParseIndexList(vNum, txt, ReportSettings.SheetColumnCount, nNum, ValueList, True, sFieldName)
                    Case ValueKind.Numeric2
                        ' Every occurrence of one table string is replaced with another, using a
                        ' case-sensitive binary comparison, before the field's value is parsed as
                        ' factors.
                        Dim x As String = Replace(CStr(oFields(Index).Values(0)), StringTable.GetString(37189), StringTable.GetString(1107979), 1, -1, CompareMethod.Binary)
                        ModelBuilder2.ParseFactors(x, 0, 0, nNum, vCode, True, sFieldName)
                    Case ValueKind.Textual
                        ModelBuilder2.ParseFactors(oFields(Index).Values(0), 0, 0, nNum, vCode, True, sFieldName)
                    Case ValueKind.Coded
                        SpecParser.BuildFactors(oFields(Index).Values(0), 0, 0, nNum, vCode)
                End Select

                ' A non-empty sFieldName from the parser rejects the entry even when the count is
                ' right. Example: two entries pass for type 30 but fail for type 5.
                Select Case oFields(Index).FieldType
                    Case 5, 13, 31, 49
                        If nNum = 1 And sFieldName = "" Then
                            Result = True
                        End If
                    Case 30, 99, 0
                        If nNum >= 1 And sFieldName = "" Then
                            Result = True
                        End If
                End Select

            End If
        Catch exp As Exception
            Result = False
        End Try

        Return Result

    End Function
End Module
End Namespace
