Imports RENLEVO1
Imports Nevron.Chart
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports Extreme.Mathematics
Imports Extreme.Statistics
Imports Extreme.IO


Namespace Reporting
Partial Module ButtonMetrics


    '    ************************************************************************************************
    '    Name: FillPanelControls
    '    Purpose: Put the Values loaded into Datum structure into the specific form defined by varName
    '    Inputs:
    '        Datum
    '        NumVars -- the number of variables for this specific procedure
    '        PanelForm For variables
    '    Outputs:
    '    Details:
    '    ************************************************************************************************
    Public Sub FillPanelControls(ByRef datum() As ReportTypes.CellRecord, _
          ByRef numVars As Integer, ByRef panelForm As FENBEFEN.PanelFrm)

        With panelForm

            ' Updates stay suppressed until every control has been filled.
            .SuppressUpdates = True

            ' All tabs are enabled while values are written; afterward only the active tab is left
            ' enabled.
            For J As Integer = 1 To .NumTabs
                .LayoutPanel1(J).Enabled = True
            Next


            For K As Integer = 1 To numVars
                ' A failing assignment for one control moves on to the next statement instead of
                ' abandoning the remaining controls.
                On Error Resume Next
                Select Case datum(K).ControlType
                    Case 0, 3, 5, 8, 9, 10, 11, 12, 13, 15, 30, 31, 32, 33, 49, 99         'TEXTBOX
                        If Len(datum(K).ParagraphValues(0)) = 0 Then
                            .Textbox1(K).Text = GetString(50054)
                            .Textbox1(K).Text = ""
                        Else
                            .Textbox1(K).Text = datum(K).ParagraphValues(0)
                        End If
                    Case 98        'DATETIMEPICKER
                        If Len(datum(K).ParagraphValues(0)) = 0 Then
                            .DateTime1(K).Value = GetString(50054)
                            .DateTime1(K).Value = ""
                        Else
                            ' The stored value is an OLE Automation date number, not a date
                            ' string.
                            .DateTime1(K).Value() = Date.FromOADate(datum(K).ParagraphValues(0))
                        End If

                    Case 102       'varSpread
                        .ApplyListItems(K, datum(K).ParagraphValues(0))
                    Case 101     'varMatrix
                        .LoadSheetData(K, datum(K).ParagraphValues(0), True)
                    Case 1, 40, 42, 100      'COMBO -- no need to uppercase nameDDL
                        ' The stored value is a list index, not the item text.
                        .Combobox1(K).SelectedIndex = datum(K).ParagraphValues(0)
                    Case 2, 29         'CHECK -- CheckDef should already be set
                        .Checkbox1(K).Checked = datum(K).ParagraphValues(0)
                        ' Once the form is ready, the toggle is skipped and only the stored value
                        ' is applied.
                        If panelForm.IsReady Then Exit Select
                        If datum(K).DependentCount > 0 Then
                            If .Checkbox1(K).Checked = False Then
                                ' Checking and then unchecking changes the value twice, so
                                ' CheckedChanged fires and dependent fields update even though the
                                ' stored value is False.
                                .Checkbox1(K).Checked = True         'but, some form fields are activiated
                                .Checkbox1(K).Checked = False        'if the checkbox is checked.
                            End If
                        End If
                    Case 4, 41, 43, 44, 45           'DropdownCombo.  Use Text not SelectedItem because 
                        If Len(datum(K).ParagraphValues(0)) = 0 Then                'combo focus events compare SelectedItem to .Text
                            .Combobox1(K).Text = GetString(50054)
                            .Combobox1(K).Text = ""
                        Else
                            .Combobox1(K).Text = datum(K).ParagraphValues(0)
                        End If
                    Case 6, 27, 36, 37         'LABEL -- No value
                    Case 7             'Value
                        .Textbox1(K).Text = datum(K).ParagraphValues(0)
                    Case 14, 21            'CHECKlabel
                        .Checkbox1(K).Checked = datum(K).ParagraphValues(0)
                    Case 16     'ProcessingProgress 
                    Case 18, 19, 23, 35         'matrix and spreadsheet add, removecol, removerow, open, and close buttons NO need to set values
                    Case 20, 34          'NUMERICUPDOWN -- no need to uppercase nameNUD
                    Case 38     'CHECK -- CheckDef should already be set
                        .Checkbox1(K).Checked = datum(K).ParagraphValues(0)
                    Case 25         'RADIO
                        ' Only 0 clears the radio button; any other stored value checks it.
                        Select Case datum(K).ParagraphValues(0)
                            Case 0
                                .RadioButton1(K).Checked = False
                            Case Else
                                .RadioButton1(K).Checked = True
                        End Select

                    Case 39    'CONTROLMATRIX -- set controls in the VariableMatrix
                        ChartPresets.SetMatrixControls(K, datum(K), panelForm)
                End Select
            Next K

            ' Text boxes are formatted only after all values are in place.
            FormatPanelTextBoxes(PanelFieldKind.Standard, panelForm.ProcIdNum)

            For L As Integer = 1 To .NumTabs            '  reset normalized form disabled
                If L <> .ActiveTabIndex Then .LayoutPanel1(L).Enabled = False
            Next

            .SuppressUpdates = False

        End With

    End Sub

    '     ************************************************************************************************
    '     Name: ParseValues
    '     Purpose: Parse syntax string without argument list
    '     Inputs:
    '         ByRef Syntax As String
    '     Outputs:
    '         ByRef FirstArg  ByRef NextStart
    '     ************************************************************************************************
    Public Sub ParseValues(ByRef syntax As String, ByRef firstArg As Integer, ByRef nextStart As Integer)

        Dim fieldCount As Integer

        Dim fields() As String

        '     Starting Address
        fieldCount = StringSplitter.SplitFields(syntax, fields)

        ' A single field means the whole syntax is the first argument and nextStart is 0;
        ' otherwise only fields 1 and 2 are read.
        If fieldCount = 1 Then
            firstArg = CInt(MathHelper.GetNumber(syntax))
            nextStart = 0
        Else
            firstArg = CInt(MathHelper.GetNumber(fields(1)))
            nextStart = CInt(MathHelper.GetNumber(fields(2)))
        End If

    End Sub

    '     ************************************************************************************************
    '     Name: ComplementRatios
    '     Purpose: From a datum string representing proportions--parse it and put
    '             back into the same datum string each proportion replaced by its
    '             complement (1 - p).
    '     Inputs:  DatumStr
    '     Outputs:  DatumStr with the new values; left unchanged if its format is not recognized.
    '     ************************************************************************************************
    Public Sub ComplementRatios(ByRef datum As String)
        Dim hasFirst As Integer     'first symbol indicator
        Dim index As Integer        'loop counter
        Dim loopError As Integer    'parse error flag in loop
        Dim firstError As Integer   'parse error flag for field 1
        Dim secondError As Integer  'parse error flag for field 2
        Dim otherError As Integer   'further error flag
        Dim secondValue As Double   'value of field 2
        Dim firstValue As Double    'value of field 1
        Dim count As Integer        'number of fields
        Dim values() As Double      'working Double array
        Dim hasSecond As Integer    'second symbol indicator

        Dim parts() As String
        Dim phrase As String      ' trimmed upper case datum
        phrase = Trim(UCase(datum))

        ' An empty or blank datum is left unchanged.
        If Len(phrase) = 0 Then Exit Sub

        ' search for proxy characters

        hasFirst = InStr(phrase, GetString(558018))
        hasSecond = InStr(phrase, GetString(558023))
        ' CInt(True) is -1 in Visual Basic, so Abs turns each InStr test into 0 or 1 and the sum
        ' counts how many of the two symbols are present.
        hasFirst = Abs(CInt(hasFirst > 0))
        hasSecond = Abs(CInt(hasSecond > 0))

        ' Only one of the two symbols present is not a recognized form, so the datum is left
        ' unchanged.
        If hasFirst + hasSecond = 1 Then
            Exit Sub
        End If

        If hasFirst + hasSecond = 2 Then   'have proxy characters
            ' now parse the expression at the delimiters
            count = StringSplitter.SplitFields(phrase, parts)
            ' The paired form must split into exactly five fields.
            If count <> 5 Then Exit Sub  'not proper variable structure replace proportions
            ' The two symbols must sit in fields 2 and 4 in this order; if they do not, the datum
            ' is left unchanged.
            If Trim(parts(2)) = GetString(558023) And Trim(parts(4)) = GetString(558018) Then
                MathHelper.ParseNumber(parts(1), firstValue, firstError)
                MathHelper.ParseNumber(parts(3), secondValue, secondError)
                If firstError + secondError + otherError > 0 Then Exit Sub
                ' Both values must lie strictly between 0 and 1; 0, 1 or anything outside leaves
                ' the datum unchanged.
                If firstValue <= 0 Or firstValue >= 1 Then Exit Sub
                If secondValue <= 0 Or secondValue >= 1 Then Exit Sub
                ' The two values swap places as well as being complemented, e.g. 0.3 and 0.8
                ' become 0.2 and 0.7.
                parts(1) = 1.0 - secondValue : parts(3) = 1.0 - firstValue
                datum = parts(1) & GetString(949304) & parts(3) & GetString(1362054) & parts(5)
            End If

        Else  'otherwise complement each value of the list

            count = StringSplitter.SplitWords(phrase, parts)

            If count < 1 Then Exit Sub
            ReDim values(count)
            For index = 1 To count

                MathHelper.ParseNumber(parts(index), values(index), loopError)
                ' A field that fails to parse exits before datum is cleared, so the caller keeps
                ' the original string.
                If loopError = 1 Then Exit Sub
            Next

            datum = ""
            For index = count To 1 Step -1
                ' Arithmetic binds tighter than &, so 1.0 - values(index) is computed before
                ' joining. Walking down from count reverses the list, e.g. 0.2 0.5 gives 0.5 then
                ' 0.8.
                datum = datum & 1.0 - values(index) & GetString(50054)
            Next
            datum = Trim(datum)         ' could trim earlier, but likely already trimmed earlier.
        End If
    End Sub


    '     ************************************************************************************************
    '     Name:  ApplyNumberFormat
    '     Purpose: Objective of this function is to replace the proportion symbol that we use to condense
    '        parameter strings, etc.  with what the user needs to see.
    '     Inputs:   string
    '
    '     Outputs:  string with the symbol replaced
    '
    '     ************************************************************************************************
    Public Function ApplyNumberFormat(ByVal text As String) As String
        ' When the user prefix matches the default symbol, the text is returned unchanged.
        If ReportSettings.PlaceholderPrefix <> GetString(198807) Then

            ' Start 1 with the default count replaces every occurrence.
            Return Replace(text, GetString(198807), ReportSettings.PlaceholderPrefix, 1)

        End If

        Return text
    End Function

    '     ************************************************************************************************
    '     Name:   StripEnclosingMarkers
    '     Purpose: Objective of this sub is to see if a phrase is a character string--bounded at the
    '             ends by the string markers, if it is, then strip the markers from the string.
    '             Otherwise the phrase is returned with the proportion symbol replaced.
    '     Inputs:
    '         ByVal phrase
    '     Outputs:
    '         ByRef formatted
    '         ByRef stripped

    '     ************************************************************************************************
    Public Sub StripEnclosingMarkers(ByVal phrase As String, ByRef formatted As String, ByRef stripped As String)

        If Left(phrase, 1) = GetString(464630) And _
           Right(phrase, 1) = GetString(327220) Then
            formatted = ""
            ' Every marker is removed, including any inside the phrase, not just the two at the
            ' ends.
            stripped = Replace(phrase, GetString(464630), "")
            stripped = Replace(stripped, GetString(327220), "")
        Else
            ' In this branch stripped is not assigned and keeps the caller's value.
            formatted = ApplyNumberFormat(phrase)

        End If
    End Sub

    '     ************************************************************************************************
    '     Name: ReplaceLabelTokens
    '     Purpose: replace the proportion character followed by a digit with the
    '             user specified prefix.
    '     Inputs:
    '         ByVal NumArgs
    '         ByRef varRange() As CellRecord
    '     Outputs:
    '         ByRef varRange() As CellRecord

    '     ************************************************************************************************
    Public Sub ReplaceLabelTokens(ByVal numArgs As Integer, ByRef varRange() As ReportTypes.CellRecord)
        Dim utCharDef As String    'the ith replacement characters
        Dim utCharWork As String   'the ith searched characters
        Dim uDefChar As String     'the general utility characters

        ' varRange(0) holds the defaults: value 1 is the placeholder being replaced and value 2
        ' the utility characters.
        uDefChar = varRange(0).ParagraphValues(2)
        'temporary variable stores initial conditions when switching proportion character default, LET.
        Dim ldefchar As String
        ldefchar = varRange(0).ParagraphValues(1)


        For i As Integer = 1 To numArgs
            Select Case varRange(i).ControlType   'PANELCONTROL
                Case 46, 47, 48, 50, 52, 53, 54, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, 75, 77, 78, 79, 80, 81, 82, 83, 84, 85, 86, 94, 95, 96, 103, 104, 105, 106, 107
                    ' Values run from 0 to ValueCount inclusive.
                    For J As Integer = 0 To varRange(i).ValueCount
                        ' Binary comparison makes the search case-sensitive.
                        If InStr(varRange(i).ParagraphValues(J), ldefchar, CompareMethod.Binary) > 0 Then
                            ' Only the placeholder followed by a digit 0 to 9 is replaced; the
                            ' loop stops as soon as no placeholder remains.
                            For digit As Integer = 0 To 9
                                utCharWork = ldefchar & CStr(digit) ' character(n) where n is number 0 to 9
                                utCharDef = ReportSettings.PlaceholderPrefix & CStr(digit)
                                varRange(i).ParagraphValues(J) = Replace(varRange(i).ParagraphValues(J), utCharWork, utCharDef)
                                If InStr(varRange(i).ParagraphValues(J), ldefchar, CompareMethod.Binary) = 0 Then Exit For
                            Next
                        End If
                    Next J

                Case Else         'ALL CONTROLS EXCEPT PANELCONTROL

                    For K As Integer = 0 To varRange(i).ValueCount
                        ' Outside panel controls only String values are processed; values of other
                        ' types are left as they are.
                        If VarType(varRange(i).ParagraphValues(K)) = VariantType.String Then
                            If InStr(varRange(i).ParagraphValues(K), ldefchar, CompareMethod.Binary) > 0 Then
                                ' Occurrences of uDefChar end up as DataTypes.InteractionSymbol;
                                ' the swap is done in two steps that bracket the digit pass.
                                varRange(i).ParagraphValues(K) = Replace(varRange(i).ParagraphValues(K), uDefChar, GetString(1344647))

                                For digit As Integer = 0 To 9
                                    utCharWork = ldefchar & CStr(digit) ' character(n) where n is number 0 to 9
                                    utCharDef = ReportSettings.PlaceholderPrefix & CStr(digit)
                                    varRange(i).ParagraphValues(K) = Replace(varRange(i).ParagraphValues(K), utCharWork, utCharDef)
                                    If InStr(varRange(i).ParagraphValues(K), ldefchar, CompareMethod.Binary) = 0 Then Exit For
                                Next
                                varRange(i).ParagraphValues(K) = Replace(varRange(i).ParagraphValues(K), GetString(1344647), DataTypes.InteractionSymbol)
                            End If
                        End If
                    Next K
            End Select
        Next i

    End Sub


    '     ************************************************************************************************
    '     Name:    GetStatusColor
    '     Purpose: This function receives a short integer color code and returns the
    '             matching color.  Unknown codes return black.
    ' ************************************************************************************************
    Public Function GetStatusColor(ByVal colorCode As Integer) As Color

        GetStatusColor = Color.Black

        ' Most colors have a 1xx and a 2xx code, but 215 and 217 exist only as 2xx and 118 and 119
        ' only as 1xx. Any other code keeps the black set above.
        Select Case colorCode
            Case 101 : GetStatusColor = Color.Brown
            Case 201 : GetStatusColor = Color.Brown
            Case 109 : GetStatusColor = Color.Blue
            Case 209 : GetStatusColor = Color.Blue
            Case 110 : GetStatusColor = Color.Green
            Case 210 : GetStatusColor = Color.Green
            Case 111 : GetStatusColor = Color.Purple
            Case 211 : GetStatusColor = Color.Purple
            Case 112 : GetStatusColor = Color.Red
            Case 212 : GetStatusColor = Color.Red
            Case 113 : GetStatusColor = Color.Orange
            Case 213 : GetStatusColor = Color.Orange
            Case 114 : GetStatusColor = Color.LightGray
            Case 214 : GetStatusColor = Color.LightGray
            Case 215 : GetStatusColor = Color.FromArgb(38, 89, 158)
            Case 115 : GetStatusColor = Color.DarkRed
            Case 216 : GetStatusColor = Color.DarkRed
            Case 217 : GetStatusColor = Color.DarkGreen
            Case 118 : GetStatusColor = Color.Gray
            Case 119 : GetStatusColor = Color.FromArgb(100, 100, 100)
        End Select

    End Function


    '     ************************************************************************************************
    '     Name: NormalizeDecimal
    '     Purpose: replace the proportion symbol with the user selected symbol.
    '     Inputs:
    '         ByRef text
    '     Outputs:
    '         ByRef text, never Nothing

    '     ************************************************************************************************
    Public Sub NormalizeDecimal(ByRef text As String)
        'To replace the symbol with the user selected symbol
        If ReportSettings.PlaceholderPrefix <> GetString(198807) Then
            ' Nothing compares equal to "" in Visual Basic, so a Nothing text skips the Replace
            ' and is turned into "" below.
            If text <> "" Then
                text = Replace(text, GetString(198807), ReportSettings.PlaceholderPrefix)
            End If
        End If
        If IsNothing(text) Then text = ""
    End Sub

    '     ************************************************************************************************
    '     Name:  LoadGridFromString
    '     Inputs:   Datum String, flag to load the matrix only
    '         ByVal Datum As String, Optional ByVal MatrixOnly As Boolean
    '     Outputs:
    '         ByRef State As RecordState

    '     Quick Concept:  Datum holds the matrix dimensions, the matrix cells and the
    '         index/value pairs, separated by the matrix marker.  Cells and pairs are
    '         separated by the row marker.
    ''    ************************************************************************************************
    Friend Sub LoadGridFromString(ByVal datum As String, ByRef state As RecordState, Optional ByVal matrixOnly As Boolean = False)

        Dim cFile(0) As String
        Dim amatries(0) As String
        Dim Mark As String = GetString(339476)    'specifies distinct new matrices
        Dim row As String = GetString(339479)    'specifies distinct new rows within matrix

        Try

            If Len(datum) > 0 Then
                Dim k4 As Integer, k1 As Integer, k2 As Integer, k3 As Integer
                k4 = StringSplitter.SplitOn(datum, Mark, cFile)

                ' ReDim without Preserve clears any earlier weights on every call that has a
                ' non-empty datum.
                ReDim state.Weights(state.MaxCols + 1)

                state.RowCount = 0 : state.ColumnCount = 0

                If k4 >= 1 Then state.RowCount = cFile(1)     ' Matrix dimensions
                If k4 >= 2 Then state.ColumnCount = cFile(2)        ' If Matrix has value, this section may not be here.

                ReDim state.Labels(state.RowCount, state.ColumnCount)
                If k4 >= 3 And state.ColumnCount > 0 And state.RowCount > 0 Then
                    '
                    '   Form the Variable Range of Matrix
                    k2 = 1 : k1 = 0
                    k3 = StringSplitter.SplitOn(cFile(3), row, amatries)

                    ' Cells fill the matrix row by row from (1,1); with 2 rows and 3 columns, six
                    ' cells go to (1,1..3) and then (2,1..3). Row and column 0 are never filled.
                    For idx As Integer = 1 To k3     'putting into VariableRange array
                        k1 = k1 + 1
                        ' More cells than RowCount times ColumnCount push the row past the matrix
                        ' bound, which raises and ends in the Catch.
                        If k1 > state.ColumnCount Then
                            k2 = k2 + 1
                            k1 = 1
                        End If
                        If IsNumeric(amatries(idx)) Then
                            ' Numeric cells are normalized through Double, e.g. 1.50 is stored as
                            ' 1.5; other text is kept as it is.
                            state.Labels(k2, k1) = CStr(CDbl(amatries(idx)))
                        Else
                            state.Labels(k2, k1) = amatries(idx)
                        End If
                    Next
                End If
                ' With matrixOnly set, the pair section is not read and ValueCount, Indexes and
                ' Values keep their earlier contents.
                If matrixOnly = False Then      'exclude array grabbing

                    state.ValueCount = 0
                    If k4 >= 4 Then state.ValueCount = cFile(4)

                    ReDim state.Indexes(state.ValueCount)
                    ReDim state.Values(state.ValueCount)

                    If k4 >= 5 And state.ValueCount > 0 Then
                        '
                        '   Form the Variable Range of Matrix
                        '
                        k3 = StringSplitter.SplitOn(cFile(5), row, amatries)

                        k1 = 0

                        ' Pair entries alternate index then value, so each step of 2 reads one
                        ' pair.
                        For k2 = 1 To k3 Step 2     'putting into VariableRange array
                            k1 = k1 + 1
                            state.Indexes(k1) = amatries(k2)
                            state.Values(k1) = amatries(k2 + 1)
                            ' Each pair's index is used directly as a subscript into Weights, so
                            ' it must lie between 0 and MaxCols + 1.
                            state.Weights(state.Indexes(k1)) = state.Values(k1)

                        Next k2
                    End If

                    Exit Sub                               'normal exit.
                End If
                
                
                '
                '  One twist here is that caArray.fields function will return
                '  a blank String if there are no fields -- which of cours will neverhapen
                '  for a matrix.  Since we don't do error checking on this matrix string
                '  puting a 1 dimensional string array here is horribly mishandled.
                '
            Else        ' Exit for no-file datum case
                ' An empty datum resets only the matrix and its dimensions; Weights and pairs are
                ' not touched.
                state.RowCount = 0 : state.ColumnCount = 0
                ReDim state.Labels(0, 0)
            End If
    

        Catch
            ' Any exception resets the dimensions to zero and the matrix to a single cell; Weights
            ' and pairs keep whatever was loaded before the failure.
            state.RowCount = 0   'force tovar.sets to NACase
            state.ColumnCount = 0   'force tovar.sets to NACase
            ReDim state.Labels(0, 0)
        End Try

    End Sub


End Module
End Namespace
