' Reads sheet rows that each describe one part of a linear program, builds and solves an
' Extreme.Mathematics LinearProgram from them, and prints the results as report sections.
' BuildReport parses the option table into column lists, checks them and calls AddFunctions.
' AddFunctions classifies each allowed row by its type and relation text into objective,
' constraint or bound records in functionRows, solves the model, and appends the solution and
' shadow prices. The three print methods then read those shared fields (functionRows, recordCount,
' objectiveRow, lowerBoundRow, upperBoundRow, solutionRow), so they run after AddFunctions has
' returned without setting errorMessage. Input problems travel through errorMessage to a message
' box, and runtime errors go to a fatal-error handler.
Imports Extreme.Mathematics
Imports Extreme.Mathematics.Optimization
Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
    Public NotInheritable Class LP11Code

        ''' <summary>
        ''' Maps each constraint ordinal (1..constraintCount) to its index in functionRows. It is
        ''' filled in sheet order, which is also the order in which constraints are added to the
        ''' model and in which the dual values come back.
        ''' </summary>
        Private constraintRows() As Integer
        ''' <summary>
        ''' Sheet column numbers, 1-based. Entries 1..numVars are the decision-variable columns,
        ''' numVars+1 is the right-hand-side column, +2 the relation column, +3 the function-type
        ''' column, and +4 the label column or 0 when there is none.
        ''' </summary>
        Private varList() As Integer
        Private varNames() As String
        Private columnLabels() As String
        Private labelVars() As Integer
        Private lineSpacing As Integer
        ''' <summary>
        ''' Entries 1 and 2 hold number formats. Labels(1) formats coefficients, right-hand sides
        ''' and bounds, and Labels(2) formats solution values, function values, totals and shadow
        ''' prices.
        ''' </summary>
        Private Labels(4) As String
        Private errorMessage As String
        Private AnalysisPanel As PanelFrm
        Private ReportSection As ReportTypes.HeType
        Private rowsInSection As Integer
        ''' <summary>
        ''' Records 1..recordCount are the kept sheet rows in sheet order. Index solutionRow
        ''' (recordCount + 1) holds the solved variable values in its 1-based Coefficients array.
        ''' </summary>
        Private functionRows() As PrintRecords.RowData
        Private relationVars() As Integer
        ''' <summary>
        ''' 0 minimizes and 1 maximizes; the value also picks which title strings the print methods
        ''' use.
        ''' </summary>
        Private objectiveType As Integer
        Private recordCount As Integer
        Private numVars As Integer
        Private constraintCount As Integer
        Private labelVarCount As Integer
        Private nonZeroCount As Integer
        Private relationVarCount As Integer
        ''' <summary>
        ''' Set by CellWriter.ReadRecord for the current row and compared with totalVars in
        ''' AddFunctions.
        ''' </summary>
        Private SkipFlag As Integer
        Private typeVarCount As Integer
        Private rhsVarCount As Integer
        Private totalVars As Integer
        ''' <summary>
        ''' Both counts start at zero when the object is created. AddFunctions counts lower- and
        ''' upper-bound rows into them, and a count above 1 stops the run with an error.
        ''' </summary>
        Private lowerBoundCount As Integer = 0
        Private upperBoundCount As Integer = 0
        Private OptionTable() As ReportTypes.CellRecord
        Private cellValues() As Object
        Private objectiveTotal As Double
        Private rowLabels() As String
        ''' <summary>
        ''' Index in functionRows of the objective row; AddFunctions stops with an error unless
        ''' exactly one objective row was kept.
        ''' </summary>
        Private objectiveRow As Integer
        ''' <summary>
        ''' One past the last kept record, where the solved values are stored.
        ''' </summary>
        Private solutionRow As Integer
        Private rowCount As Integer
        Private LabelTable() As String
        Private currentCode As Integer
        Private StyleSlots(9) As ReportTypes.RulerType
        Private rhsVars() As Integer
        Private typeVars() As Integer
        ''' <summary>
        ''' Index in functionRows of the lower-bound row, or 0 when there is none; upperBoundRow
        ''' below works the same way for the upper bound.
        ''' </summary>
        Private lowerBoundRow As Integer
        Private upperBoundRow As Integer
        Private sectionCount As Integer
        Private sectionList(1) As ReportTypes.SectionListType
        Private solveStatus As Integer
        Private IsComputed As Integer
        Private statusText As String
        Private nameFormat As Integer
        ''' <summary>
        ''' Parallel to varList. VarNo is the sheet column, and IsMissing, filled by ReadRecord,
        ''' tells whether the current row's cell in that column is missing.
        ''' </summary>
        Private VariableInfos() As DataTypes.ValueType
        ''' <summary>
        ''' Indexed by sheet column number and sized to the largest column in varList, so
        ''' RawValues(VariableInfos(j).VarNo) is the raw cell value for list entry j.
        ''' </summary>
        Private RawValues() As Object

        ''' <summary>
        ''' Parses the option table, checks the column choices, sets up the variable lists, runs
        ''' AddFunctions and prints the sections chosen by options 13, 14 and 10. Input problems
        ''' jump to L2 and show errorMessage, while unexpected runtime errors go to L1. Both
        ''' handlers reset the cursor, but only the L1 path resumes at L0, which refreshes the page
        ''' display.
        ''' </summary>
        Friend Sub BuildReport(ByRef procNumber As Integer, ByRef options() As ReportTypes.CellRecord, ByRef panel As PanelFrm)

            'Step #1) Analysis title, type, variables
            OptionTable = options
            AnalysisPanel = panel
            ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0

            ' From here on, any runtime error jumps to L1.
            On Error GoTo L1

            ReDim LabelTable(0 To 23)

            Dim model As LinearProgram
            Dim maxVarNo, n, o, r As Integer

            ' Each call fills a count and a 1-based index array from the text of one option: 21 is
            ' the function-type column, 1 the decision columns, 2 the relation column, 3 the
            ' right-hand-side column and 22 the label column. The label call is the only one that
            ' passes 0 as its first argument.
            SpecParser.ParseIndexList(1, OptionTable(21).ParagraphValues(0), ReportSettings.SheetColumnCount, typeVarCount, typeVars, False, "")
            SpecParser.ParseIndexList(1, OptionTable(1).ParagraphValues(0), ReportSettings.SheetColumnCount, numVars, varList, False, "")
            SpecParser.ParseIndexList(1, OptionTable(2).ParagraphValues(0), ReportSettings.SheetColumnCount, relationVarCount, relationVars, False, "")
            SpecParser.ParseIndexList(1, OptionTable(3).ParagraphValues(0), ReportSettings.SheetColumnCount, rhsVarCount, rhsVars, False, "")
            SpecParser.ParseIndexList(0, OptionTable(22).ParagraphValues(0), ReportSettings.SheetColumnCount, labelVarCount, labelVars, False, "")
            objectiveType = CInt(OptionTable(9).ParagraphValues(0))
            ' An option 12 value of 0 gives lineSpacing 2, and any other value gives 0.
            ' lineSpacing selects the default format string below and is handed to the matrix
            ' printer as its Dbl setting.
            lineSpacing = CInt(OptionTable(12).ParagraphValues(0))
            If lineSpacing = 0 Then
                lineSpacing = 2
            Else
                lineSpacing = 0
            End If

            'create formats for the values
            For o = 1 To 2
                ' Options 6 and 7 give the format choice for Labels(1) and Labels(2). A choice of
                ' 0 picks one of two fixed format strings depending on lineSpacing. Any other
                ' choice n passes n - 1 to GetDecimalFormat, so a choice of 3 passes 2.
                n = CInt(OptionTable(o + 5).ParagraphValues(0))
                Select Case n
                    Case 0
                        If lineSpacing = 2 Then
                            Labels(o) = StringTable.GetString(180486)
                        Else
                            Labels(o) = StringTable.GetString(2549)
                        End If
                    Case Else
                        Labels(o) = IndexHelper.GetDecimalFormat(n - 1, 20, True)
                End Select
            Next o

            ' The type, relation and right-hand-side lists must each name exactly one column, and
            ' at least one decision column is needed. Any failure sets errorMessage and skips to
            ' the message box at L2 before any report work is done.
            If typeVarCount <> 1 Then errorMessage = StringTable.GetString(1115041) : GoTo L2
            If relationVarCount <> 1 Then errorMessage = StringTable.GetString(1115118) : GoTo L2
            If rhsVarCount <> 1 Then errorMessage = StringTable.GetString(1115189) : GoTo L2
            If numVars < 1 Then errorMessage = StringTable.GetString(846089) : GoTo L2
            ' Extra label columns are ignored and the first one is used.
            If labelVarCount > 1 Then labelVarCount = 1
            nameFormat = CInt(OptionTable(5).ParagraphValues(0))

            'number of variables used
            totalVars = numVars + 4
            ' Four extra slots follow the decision columns. With numVars = 3, totalVars is 7 and
            ' varList(4..7) receive the rhs, relation, type and label columns, while Preserve
            ' keeps entries 1..3.
            ReDim Preserve varList(totalVars)
            varList(numVars + 1) = rhsVars(1)
            varList(numVars + 2) = relationVars(1)
            varList(numVars + 3) = typeVars(1)
            If labelVarCount = 1 Then
                varList(numVars + 4) = labelVars(1)
            Else
                ' A missing label column is stored as column 0; AddFunctions reads the label cell
                ' only when labelVarCount is 1.
                varList(numVars + 4) = 0
            End If

            ReDim varNames(totalVars)
            ReDim VariableInfos(totalVars)
            ' maxVarNo starts at 1 and rises to the largest column number, so RawValues can be
            ' indexed directly by any column in varList.
            maxVarNo = 1
            For r = 1 To totalVars
                varNames(r) = Trim(CellWriter.GetVariableName(nameFormat, 0.0, 0, varList(r)))
                VariableInfos(r).VarNo = varList(r)
                If VariableInfos(r).VarNo > maxVarNo Then maxVarNo = VariableInfos(r).VarNo
            Next r
            ReDim RawValues(maxVarNo)
            ' The relation, type and label columns are read as text; the decision and
            ' right-hand-side columns keep the default type of VariableInfos.
            VariableInfos(numVars + 2).InternalType = Enums._InternalType.Text
            VariableInfos(numVars + 3).InternalType = Enums._InternalType.Text
            VariableInfos(numVars + 4).InternalType = Enums._InternalType.Text

            'Set title and ruler for variables
            ReportPrinter.ResetDocument(ReportSection)
            ' This ruler goes in StyleSlots(1); each print method later builds its own ruler in
            ' slots 2 to 4.
            ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 2.0,
                2.75, 3.75,
                4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)

            'Step #2) Optimize linear program
            model = New LinearProgram
            ' Values other than 0 or 1 leave ExtremumType at the model's default.
            Select Case objectiveType
                Case 0
                    model.ExtremumType = ExtremumType.Minimum
                Case 1
                    model.ExtremumType = ExtremumType.Maximum
            End Select

            ' AddFunctions reports input problems only by setting errorMessage. This check routes
            ' them to the message box instead of printing from half-filled fields.
            AddFunctions(model)
            If Len(errorMessage) > 0 Then GoTo L2

            'Step 3 - Titles
            ReportSection.Ptt.Title = StringTable.GetString(1115256)

            'Step 4 - Reports
            NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))

            ' Options 13, 14 and 10 switch on the decision-variable, constraint-matrix and
            ' constraint sections. They print in that order, and each reads the arrays that
            ' AddFunctions filled.
            ReportSettings.PageLayout.PageBreakFlag = 0
            If OptionTable(13).ParagraphValues(0) <> 0 Then PrintDecisionVariables()
            If OptionTable(14).ParagraphValues(0) <> 0 Then PrintConstraintMatrix()
            If OptionTable(10).ParagraphValues(0) <> 0 Then PrintConstraints()

            ' Passes the section list, which PrintConstraintMatrix may have added to, together
            ' with LabelTable to the printer before the settings report is written.
            ReportPrinter.ReserveSectionSlots(IsComputed, sectionCount, sectionList, LabelTable)
            AnalysisPanel.WriteProcSettingsReport(1, ReportSection)

' Common exit for success and for the L1 handler: it refreshes the page display and restores the
' cursor.
L0:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub

' Runtime error handler: reports through ShowFatalError, then resumes at L0 so the display is
' still refreshed.
L1:
            'if error occurs, tell user and exit
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume L0

' Input-error exit: shows errorMessage and returns without the refresh done at L0.
L2:
            Cursor.Current = Cursors.Default
            MsgBox(errorMessage, MsgBoxStyle.OkOnly)

        End Sub

        ''' <summary>
        ''' Reads every sheet row that passes the row filters and turns each classified row with at
        ''' least one nonzero decision coefficient into a functionRows record. It then checks for at
        ''' least one constraint, exactly one objective, and at most one row of each bound kind.
        ''' Finally it builds variables and constraints on model, solves it, and stores the solution
        ''' and dual values. On bad input it sets errorMessage and returns early, leaving the model
        ''' unsolved.
        ''' </summary>
        Private Sub AddFunctions(ByRef model As LinearProgram)

            'PURPOSE: Use mathematical package to find optimum

            Dim relationType As ConstraintType
            ' At most one record is kept per sheet row, so sizing functionRows and constraintRows
            ' by the row count is enough; the solution row is added later with ReDim Preserve.
            rowCount = CellWriter.GetRowCount()
            ReDim functionRows(rowCount)
            Dim duals() As Double
            Dim dualIndex As Integer
            Dim dualVector, solution As Vector
            Dim objectiveCount As Integer = 0
            recordCount = 0
            lowerBoundRow = 0
            upperBoundRow = 0
            constraintCount = 0
            objectiveRow = 0
            ReDim constraintRows(rowCount)
            Dim results() As Double
            Dim functionType, relation, headerText As String
            Dim rhs As Double
            Dim hasValue As Integer
            Dim fillValue As Double

            'Function codes
            '0 = objective function
            '1, 2, 3 = constraint functions
            '4 = lower bounds
            '5 = upper bounds

            For o As Integer = 1 To rowCount
                ' Every 1000 rows, it yields to the UI and writes the current row number to the
                ' notes box.
                If o Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(o))
                End If
                'check for row filters
                If FilterEngine.IsRowAllowed(o) Then

                    'get record of data
                    CellWriter.ReadRecord(o, totalVars, VariableInfos, RawValues, SkipFlag)

                    ' A row is used when SkipFlag is below totalVars and its function-type cell is
                    ' present.
                    If SkipFlag < totalVars AndAlso Not VariableInfos(numVars + 3).IsMissing Then
                        headerText = ""

                        ' The type cell is passed by late binding to the Strings member whose name
                        ' comes from the string table. copyBack lets a by-reference change to the
                        ' argument flow back into RawValues, and the result is trimmed before
                        ' matching.
                        Dim callArgs() As Object = New Object() {RawValues(typeVars(1))}
                        Dim copyBack() As Boolean = New Boolean() {True}
                        Dim converted As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), callArgs, Nothing, Nothing, copyBack)
                        If copyBack(0) Then RawValues(typeVars(1)) = callArgs(0)
                        functionType = Trim(CStr(converted))

                        ' The relation cell goes through the same late-bound conversion and
                        ' trimming.
                        callArgs = New Object() {RawValues(relationVars(1))}
                        copyBack = New Boolean() {True}
                        converted = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), callArgs, Nothing, Nothing, copyBack)
                        If copyBack(0) Then RawValues(relationVars(1)) = callArgs(0)
                        relation = Trim(CStr(converted))

                        ' One set of type strings gives code 0 (objective). The constraint type
                        ' string gives 1, 2 or 3 depending on the relation text, and two further
                        ' sets give 4 (lower bound) and 5 (upper bound). An unrecognized type or
                        ' relation gives -1, and the row is skipped without a message.
                        Select Case functionType
                            Case StringTable.GetString(545349)
                                currentCode = 0
                            Case StringTable.GetString(2586)
                                Select Case relation
                                    Case StringTable.GetString(1115331), StringTable.GetString(233989), StringTable.GetString(437567), StringTable.GetString(926748), StringTable.GetString(1115336), StringTable.GetString(352833), StringTable.GetString(432771)
                                        headerText = StringTable.GetString(432771)
                                        currentCode = 1
                                    Case StringTable.GetString(1115341), StringTable.GetString(233992), StringTable.GetString(437572), StringTable.GetString(926753), StringTable.GetString(1115346), StringTable.GetString(419043), StringTable.GetString(432288)
                                        currentCode = 2
                                        headerText = StringTable.GetString(432288)
                                    Case StringTable.GetString(1115351), StringTable.GetString(473779), StringTable.GetString(231553)
                                        currentCode = 3
                                        headerText = StringTable.GetString(231553)
                                    Case Else
                                        currentCode = -1
                                End Select
                            ' Lower-bound rows reuse the header string of code 2, and upper-bound
                            ' rows (below) reuse that of code 1.
                            Case StringTable.GetString(352833), StringTable.GetString(1115356), StringTable.GetString(554418)
                                currentCode = 4
                                headerText = StringTable.GetString(432288)
                            Case StringTable.GetString(42260), StringTable.GetString(1115361), StringTable.GetString(1115366)
                                currentCode = 5
                                headerText = StringTable.GetString(432771)
                            Case Else
                                currentCode = -1
                        End Select

                        Select Case currentCode
                            Case -1
                            Case Else
                                hasValue = 0
                                Select Case currentCode
                                    'Constraint conditions
                                    Case 1, 2, 3
                                        ' -1.7E+308 marks that there is no right-hand side. It
                                        ' remains only when the rhs cell is missing or not
                                        ' numeric, and then the whole run stops with errorMessage,
                                        ' even if later rows are fine.
                                        rhs = -1.7E+308
                                        If Not VariableInfos(numVars + 1).IsMissing Then
                                            If IsNumeric(RawValues(rhsVars(1))) Then
                                                rhs = CDbl(RawValues(rhsVars(1)))
                                                hasValue = 1
                                            End If
                                        End If
                                        If rhs = -1.7E+308 Then
                                            errorMessage = StringTable.GetString(1115371)
                                            Exit Sub
                                        End If
                                    ' Objective and bound rows have no right-hand side, so 0 is
                                    ' stored.
                                    Case Else
                                        hasValue = 1
                                        rhs = 0.0#
                                End Select

                                If hasValue = 1 Then
                                    'count the non-zero coefficients
                                    nonZeroCount = 0
                                    For j As Integer = 1 To numVars
                                        If Not VariableInfos(j).IsMissing Then
                                            If RawValues(VariableInfos(j).VarNo) <> 0 Then
                                                nonZeroCount += 1
                                            End If
                                        End If
                                    Next j

                                    If nonZeroCount > 0 Then
                                        'row count
                                        recordCount += 1
                                        ' RowNumber and ObsNum both hold the sheet row;
                                        ' PrintConstraints shows ObsNum.
                                        With functionRows(recordCount)
                                            .RowNumber = o
                                            .ObsNum = o
                                            .FunctionRHS = rhs
                                            .FunctionCode = currentCode
                                            .RowHeader = headerText
                                            'Set label string
                                            If labelVarCount = 1 Then
                                                .RowLabel = CStr(RawValues(VariableInfos(numVars + 4).VarNo))
                                                If .RowLabel = "" Then
                                                    .RowLabel = StringTable.GetString(553675) & o.ToString
                                                End If
                                            Else
                                                .RowLabel = StringTable.GetString(553675) & o.ToString
                                            End If

                                            ' fillValue replaces missing decision cells. It is 0
                                            ' for objective and constraint rows and the -1.7E+308
                                            ' marker for bound rows, so bound setup can tell a
                                            ' missing bound from a bound of 0. A second objective
                                            ' or bound row overwrites the stored index, but its
                                            ' count stops the run below.
                                            Select Case currentCode
                                                Case 0
                                                    objectiveRow = recordCount
                                                    objectiveCount += 1
                                                    fillValue = 0.0#
                                                Case 4
                                                    lowerBoundRow = recordCount
                                                    lowerBoundCount += 1
                                                    fillValue = -1.7E+308
                                                Case 5
                                                    upperBoundRow = recordCount
                                                    upperBoundCount += 1
                                                    fillValue = -1.7E+308
                                                Case Else
                                                    constraintCount += 1
                                                    ' constraintRows is filled in sheet order, which
                                                    ' fixes the order of constraints in the model and of
                                                    ' the dual values.
                                                    constraintRows(constraintCount) = recordCount
                                                    fillValue = 0.0#
                                            End Select

                                            ' Coefficients is 1-based, and element 0 is not used.
                                            ReDim .Coefficients(numVars)
                                            For j As Integer = 1 To numVars
                                                If Not VariableInfos(j).IsMissing Then
                                                    .Coefficients(j) = CDbl(RawValues(VariableInfos(j).VarNo))
                                                Else
                                                    .Coefficients(j) = fillValue
                                                End If
                                            Next j
                                        End With
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next o

            ' The checks run in this order, so a sheet with no constraints reports that before a
            ' missing or duplicate objective.
            If constraintCount <= 0 Then
                errorMessage = StringTable.GetString(1115470)
                Exit Sub
            End If
            If recordCount <= 0 Then
                errorMessage = StringTable.GetString(846253)
                Exit Sub
            End If

            'add a row for the solution
            solutionRow = recordCount + 1
            ' The solution record goes right after the last kept row, at recordCount + 1.
            ReDim Preserve functionRows(solutionRow)
            If objectiveCount = 0 Then
                errorMessage = StringTable.GetString(846294)
                Exit Sub
            End If
            If objectiveCount > 1 Then
                errorMessage = StringTable.GetString(846359)
                Exit Sub
            End If
            If lowerBoundCount > 1 Then
                errorMessage = StringTable.GetString(1115513)
                Exit Sub
            End If
            If upperBoundCount > 1 Then
                errorMessage = StringTable.GetString(1115586)
                Exit Sub
            End If

            'Decision variables with their bounds
            If lowerBoundCount = 0 Then
                ' There are four bound cases, and each variable is named with a fixed prefix plus
                ' its position i. With no bound rows, each variable gets only its objective
                ' coefficient through the AddVariable overload without bounds. With only an
                ' upper-bound row, lower limits are 0 and upper limits come from that row. A
                ' missing bound cell (the -1.7E+308 marker) becomes 0, so a missing upper bound
                ' sets that variable's upper limit to 0.
                If upperBoundCount = 0 Then
                    For i As Integer = 1 To numVars
                        model.AddVariable(StringTable.GetString(352848) & i.ToString,
                           functionRows(objectiveRow).Coefficients(i))
                    Next i
                Else
                    Dim lowerBound As Double = 0.0#
                    For i As Integer = 1 To numVars
                        Dim upperBound As Double = functionRows(upperBoundRow).Coefficients(i)
                        If upperBound = -1.7E+308 Then upperBound = 0.0#
                        model.AddVariable(StringTable.GetString(352848) & i.ToString,
                           functionRows(objectiveRow).Coefficients(i), lowerBound, upperBound)
                    Next i
                End If
            ElseIf upperBoundCount = 0 Then
                ' With only a lower-bound row, upper limits are Double.MaxValue. A lower-bound row
                ' with cells 1 and missing gives lower limits 1 and 0.
                Dim upperBound As Double = Double.MaxValue
                For i As Integer = 1 To numVars
                    Dim lowerBound As Double = functionRows(lowerBoundRow).Coefficients(i)
                    If lowerBound = -1.7E+308 Then lowerBound = 0.0#
                    model.AddVariable(StringTable.GetString(352848) & i.ToString,
                    functionRows(objectiveRow).Coefficients(i), lowerBound, upperBound)
                Next i
            Else
                For i As Integer = 1 To numVars
                    Dim lowerBound As Double = functionRows(lowerBoundRow).Coefficients(i)
                    If lowerBound = -1.7E+308 Then lowerBound = 0.0#
                    Dim upperBound As Double = functionRows(upperBoundRow).Coefficients(i)
                    If upperBound = -1.7E+308 Then upperBound = 0.0#
                    model.AddVariable(StringTable.GetString(352848) & i.ToString,
                    functionRows(objectiveRow).Coefficients(i), lowerBound, upperBound)
                Next i
            End If

            'Constraint conditions
            For i As Integer = 1 To constraintCount
                ' Constraints go to the model in constraintRows order; the code check skips
                ' anything that is not a 1, 2 or 3 row.
                Dim rowIndex As Integer = constraintRows(i)
                Select Case functionRows(rowIndex).FunctionCode
                    Case 1, 2, 3
                    Case Else
                        Continue For
                End Select
                'coefficient vector of the constraint function
                Dim coefficients(numVars - 1) As Double
                ' Copies the 1-based Coefficients into a zero-based array for Vector.Create.
                For j As Integer = 1 To numVars
                    coefficients(j - 1) = functionRows(rowIndex).Coefficients(j)
                Next j

                ' The name uses the constraint prefix and the constraint's ordinal, not its sheet
                ' row.
                Dim constraintName As String = StringTable.GetString(2586) & i.ToString

                'Set the constraint function type
                Select Case functionRows(rowIndex).FunctionCode
                    ' 1 is less-or-equal, 2 greater-or-equal and 3 equal, matching the relation
                    ' groups in the classification above.
                    Case 1 : relationType = ConstraintType.LessThanOrEqual
                    Case 2 : relationType = ConstraintType.GreaterThanOrEqual
                    Case 3 : relationType = ConstraintType.Equal
                End Select
                model.AddLinearConstraint(constraintName,
                    Vector.Create(coefficients),
                    relationType, functionRows(rowIndex).FunctionRHS)
            Next i

            ' Solve returns the variable values. Status is converted to an integer, codes 1 to 5
            ' each get their own text, and any other code gets a default text that is shown in the
            ' decision-variable footer.
            solution = model.Solve()
            solveStatus = CInt(model.Status)

            Select Case solveStatus
                Case 1
                    statusText = StringTable.GetString(1115659)
                Case 2
                    statusText = StringTable.GetString(1115744)
                Case 3
                    statusText = StringTable.GetString(1115894)
                Case 4
                    statusText = StringTable.GetString(1115975)
                Case 5
                    statusText = StringTable.GetString(1116044)
                Case Else
                    statusText = StringTable.GetString(1116117)
            End Select

            'write solution to the last row
            results = solution.ToArray()
            ' results is zero-based, so value i - 1 goes to Coefficients(i).
            ReDim functionRows(solutionRow).Coefficients(numVars + 1)
            For i As Integer = 1 To numVars
                functionRows(solutionRow).Coefficients(i) = results(i - 1)
            Next i

            'Get the dual vector and relate it to the constraint functions
            dualVector = model.GetDualSolution()
            ' Dual values come in the order the constraints were added, and walking functionRows
            ' in record order counting only codes 1 to 3 repeats that order. For records
            ' objective, less-or-equal constraint, lower bound and greater-or-equal constraint,
            ' duals(0) goes to record 2 and duals(1) to record 4. Objective and bound records keep
            ' their default ShadowPrice.
            duals = dualVector.ToArray()
            dualIndex = 0
            For i As Integer = 1 To recordCount
                Select Case functionRows(i).FunctionCode
                    Case 1, 2, 3
                    Case Else
                        Continue For
                End Select
                dualIndex += 1
                functionRows(i).ShadowPrice = duals(dualIndex - 1)
            Next i

        End Sub

        ''' <summary>
        ''' Prints one line per decision variable with its name, objective coefficient, solved value
        ''' and, when those rows exist, its lower and upper bound. A footer follows with the
        ''' objective total and the solver status text. The total is recomputed here as the sum of
        ''' solution times objective coefficient, so coefficients 3 and 5 with values 2 and 1 give
        ''' 11.
        ''' </summary>
        Private Sub PrintDecisionVariables()

            'Report of the decision variables
            ReportSettings.PageLayout.OutputWidth = 5 + numVars
            ' Starting rowsInSection at 0 makes the first pass print the header block.
            rowsInSection = 0
            objectiveTotal = 0.0#
            ReportSection.FirstSectionTitle = 1
            ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 2.5,
            4.0, 5.5, 7.0, 7.5, 8.0, 0, 1, 1, 1, 1, 0, 0)

            Dim column As Integer
            Dim headerCount As Integer

            For i As Integer = 1 To numVars
                If rowsInSection = 0 Then
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                    ReportSection.TitleRuler = StyleSlots(2)
                    ReportPrinter.WriteTitleBlock(ReportSection)
                    ReportPrinter.ApplyTabStops(StyleSlots(2), ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 1, 1)

                    ' Row 0 of headers stays empty, so the first header line is blank under the
                    ' bound columns, and rows 1 and 2 give two header lines. Bound headers fill
                    ' columns 1 then 2 in the order they are present, so with only an upper bound
                    ' its header sits in column 1.
                    Dim headers(2, 2) As String
                    headerCount = 0
                    'lower bounds
                    If lowerBoundCount = 1 Then
                        headerCount += 1
                        headers(1, headerCount) = StringTable.GetString(84070)
                        headers(2, headerCount) = StringTable.GetString(907413)
                    End If
                    'upper bounds
                    If upperBoundCount = 1 Then
                        headerCount += 1
                        headers(1, headerCount) = StringTable.GetString(84133)
                        headers(2, headerCount) = StringTable.GetString(907413)
                    End If

                    ' Minimize and maximize use different section titles and a different string in
                    ' the third cell of the last header line.
                    Select Case objectiveType
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1116242), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116329),
                            0, StringTable.GetString(1116352), 0, headers(0, 1), 0, headers(0, 2), 0,
                            ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116367),
                            0, StringTable.GetString(1116390), 0, headers(1, 1), 0, headers(1, 2), 0,
                            ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983),
                            0, StringTable.GetString(81888), 0, headers(2, 1), 0, headers(2, 2), 0,
                            ReportSection)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1116405), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116329),
                            0, StringTable.GetString(1116352), 0, headers(0, 1), 0, headers(0, 2), 0,
                            ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116367),
                            0, StringTable.GetString(1116390), 0, headers(1, 1), 0, headers(1, 2), 0,
                            ReportSection)
                            ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983),
                            0, StringTable.GetString(81903), 0, headers(2, 1), 0, headers(2, 2), 0,
                            ReportSection)
                    End Select
                    ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                End If
                rowsInSection = rowsInSection + 1

                ReDim cellValues(5)
                'Variable name
                cellValues(1) = varNames(i)
                'Objective coefficient and solution
                cellValues(2) = ValueFormatter.FormatValue(functionRows(objectiveRow).Coefficients(i), Labels(1))
                cellValues(3) = ValueFormatter.FormatValue(functionRows(solutionRow).Coefficients(i), Labels(2))
                cellValues(4) = ""
                cellValues(5) = ""
                objectiveTotal += functionRows(solutionRow).Coefficients(i) * functionRows(objectiveRow).Coefficients(i)

                'Bounds
                column = 3
                ' column starts at 3, so bounds fill cells 4 and 5 in the same order as their
                ' headers; unused cells stay as empty text.
                If lowerBoundCount = 1 Then
                    column += 1
                    cellValues(column) = ValueFormatter.FormatValue(functionRows(lowerBoundRow).Coefficients(i), Labels(1))
                End If
                If upperBoundCount = 1 Then
                    column += 1
                    cellValues(column) = ValueFormatter.FormatValue(functionRows(upperBoundRow).Coefficients(i), Labels(1))
                End If
                ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0,
                         cellValues(4), 0, cellValues(5), 0, ReportSection)

                ' A page break happens once the section reaches PageLimit rows and more variables
                ' remain. Resetting rowsInSection makes the next pass reprint the header.
                If rowsInSection >= ReportSettings.PageLayout.PageLimit And i < numVars Then
                    rowsInSection = 0
                    ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                End If

            Next i

            ReportPrinter.WriteBlankLine(ReportSection)

            'Report Footer
            Select Case objectiveType
                ' The footer label depends on objectiveType; other values print no total line.
                Case 0
                    ReportPrinter.WriteCells(StringTable.GetString(1116492), 0, "", 0,
                    ValueFormatter.FormatValue(objectiveTotal, Labels(2)), 0, ReportSection)
                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(1116551), 0, "", 0,
                    ValueFormatter.FormatValue(objectiveTotal, Labels(2)), 0, ReportSection)
            End Select

            ReportPrinter.WriteBlankLine(ReportSection)
            ' statusText is set by AddFunctions after Solve.
            ReportPrinter.WriteCells(StringTable.GetString(910977) & statusText, 0, ReportSection)
            ReportPrinter.WriteBlankLine(ReportSection)

        End Sub

        ''' <summary>
        ''' Prints every record with FunctionCode above 0, so bound rows appear next to the
        ''' constraints. Each line shows the sheet row and header, the right-hand side, the
        ''' function's value at the solution, and the shadow price.
        ''' </summary>
        Private Sub PrintConstraints()

            'Report of the constraint functions
            ReportSettings.PageLayout.OutputWidth = 3 + recordCount
            rowsInSection = 0
            objectiveTotal = 0.0#
            ReportSection.FirstSectionTitle = 1

            ReportPrinter.SetRulerSixTabStops(StyleSlots(3), 7, 0.5, 2.5,
            4.0, 5.5,
            6.0, 6.5, 7.0, 0, 1, 1, 1, 1, 0, 0)

            Dim functionValue As Double

            For i As Integer = 1 To recordCount
                ' The objective row (code 0) is skipped.
                If functionRows(i).FunctionCode > 0 Then
                    If rowsInSection = 0 Then

                        NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                        ReportSection.TitleRuler = StyleSlots(3)
                        ReportPrinter.WriteTitleBlock(ReportSection)
                        ReportPrinter.ApplyTabStops(StyleSlots(3), ReportSection)
                        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)

                        Select Case objectiveType
                            Case 0
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(1116610), 0, ReportSection)
                            Case 1
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(1116733), 0, ReportSection)
                        End Select
                        ReportPrinter.WriteBlankLine(ReportSection)

                        ReportPrinter.WriteCells(StringTable.GetString(915714), 0, StringTable.GetString(198178), 0,
                   StringTable.GetString(1116856), 0, StringTable.GetString(1116873), 0, ReportSection)

                        ReportPrinter.WriteCells(StringTable.GetString(1116884), 0, StringTable.GetString(1116909), 0,
                    StringTable.GetString(837296), 0, StringTable.GetString(340963), 0, ReportSection)

                        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                    End If
                    rowsInSection = rowsInSection + 1

                    ReDim cellValues(5)
                    'value of the constraint function at the solution
                    functionValue = 0.0#
                    ' The function value is the sum of coefficient times solved value, skipping
                    ' -1.7E+308 markers from missing bound cells. Coefficients 1 and 2 with values
                    ' 4 and 3 give 10.
                    For j As Integer = 1 To numVars
                        If functionRows(i).Coefficients(j) <> -1.7E+308 Then functionValue += functionRows(i).Coefficients(j) * functionRows(solutionRow).Coefficients(j)
                    Next j

                    'Constraint Function
                    cellValues(1) = functionRows(i).ObsNum.ToString() & StringTable.GetString(191313) & functionRows(i).RowHeader

                    'Right-hand side
                    cellValues(2) = ValueFormatter.FormatValue(functionRows(i).FunctionRHS, Labels(1))

                    'Function value
                    cellValues(3) = ValueFormatter.FormatValue(functionValue, Labels(2))

                    'Shadow price
                    cellValues(4) = ValueFormatter.FormatValue(functionRows(i).ShadowPrice, Labels(2))

                    ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0,
                             cellValues(3), 0, cellValues(4), 0, ReportSection)

                    ' After PageLimit printed rows, with more records left, the counter resets so
                    ' the header is written again.
                    If rowsInSection = ReportSettings.PageLayout.PageLimit And i < recordCount Then
                        rowsInSection = 0
                        ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                    End If

                End If

            Next i

            ReportPrinter.WriteBlankLine(ReportSection)

        End Sub

        ''' <summary>
        ''' Builds a matrix whose rows are the constraint records (codes 1 to 3) and whose columns
        ''' are the decision coefficients followed by the right-hand side. It hands the matrix, with
        ''' row and column labels, to MatrixPrinter, leaving out objective and bound rows.
        ''' </summary>
        Private Sub PrintConstraintMatrix()

            'Function constraint matrix
            Dim matrix(,) As Double
            Dim printType As MatrixPrinter.MatPrintType
            MatrixPrinter.ResetPrintType(printType)

            printType.Page = ReportSection.Ptt
            ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.0,
                                3.0, 4.0, 5.0,
                                6.0, 6.75, 0, 1, 1, 1, 1, 1, 1)
            ' Registers this section in sectionList, which BuildReport later passes to
            ' ReserveSectionSlots.
            ReportPrinter.AddSectionEntry(4, 4, sectionCount, sectionList)
            printType.SectionTitle = StringTable.GetString(743794)
            printType.Dbl = lineSpacing
            printType.NumHeaders = 1
            printType.BoldHeaders = True
            printType.UnderlineHeaders = 0
            printType.CornerText1 = StringTable.GetString(1116884)
            printType.MaxRows = ReportSettings.PageLayout.PageLimit
            ' The printer shows at most 6 columns per block, and all six column formats use
            ' Labels(1).
            printType.MaxColumns = 6
            printType.LabelRuler = StyleSlots(4)
            printType.DataRuler = StyleSlots(4)
            ReportSettings.PageLayout.OutputWidth = 4 + recordCount
            For i As Integer = 1 To 6
                printType.ColFormat(i) = Labels(1)
            Next i

            printType.MatFormat = 1  'array
            printType.NumColumns = numVars + 1
            ' NumRows is first set to recordCount, then replaced below by the number of constraint
            ' rows actually labelled.
            printType.NumRows = recordCount

            'Row labels and column labels
            ReDim rowLabels(recordCount)
            ' Both label arrays are 1-based. rowLabels is sized for every record although only
            ' constraints fill it, and the last column label names the right-hand side.
            ReDim columnLabels(numVars + 1)

            Dim rowIndex As Integer = 0
            For i As Integer = 1 To recordCount
                Select Case functionRows(i).FunctionCode
                    Case 1, 2, 3
                    Case Else
                        Continue For
                End Select
                rowIndex += 1
                ' Each row label is the record label, a separator and the relation header.
                rowLabels(rowIndex) = functionRows(i).RowLabel & StringTable.GetString(191313) & functionRows(i).RowHeader
            Next i
            printType.NumRows = rowIndex

            'Column Labels
            columnLabels(numVars + 1) = StringTable.GetString(1116909)
            ' Decision columns are labelled with the trimmed variable names built in BuildReport.
            For i As Integer = 1 To numVars
                columnLabels(i) = varNames(i)
            Next i

            'Dimension the matrix
            ReDim matrix(rowIndex, numVars + 1)

            'Get the values of the matrix
            rowIndex = 0
            ' The second pass repeats the filter of the first, so matrix row k matches
            ' rowLabels(k); row 0 and column 0 stay unused.
            For i As Integer = 1 To recordCount
                With functionRows(i)
                    Select Case .FunctionCode
                        Case 1, 2, 3
                        Case Else
                            Continue For
                    End Select
                    rowIndex += 1
                    ' The right-hand side goes in the last column, numVars + 1.
                    matrix(rowIndex, numVars + 1) = .FunctionRHS
                    For j As Integer = 1 To numVars
                        matrix(rowIndex, j) = .Coefficients(j)
                    Next j
                End With
            Next i

            'print the matrix
            MatrixPrinter.PrintMatrix(0, printType, matrix, rowLabels, columnLabels, varNames, ReportSection)

            ReportPrinter.WriteBlankLine(ReportSection)
            ReportPrinter.WriteBlankLine(ReportSection)

            ' Zeroes the local matrix after it has been printed.
            Array.Clear(matrix, 0, matrix.Length)

        End Sub

    End Class
End Namespace
