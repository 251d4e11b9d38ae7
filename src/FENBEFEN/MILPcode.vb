' Builds, solves and reports a mixed-integer linear program whose objective and constraints are
' read row by row from a data sheet. BuildReport reads column roles and settings from the option
' table and builds a column map in VarNo and VarFlag. It then calls gProb, which scans the sheet
' into ModelRows, loads an Extreme.Mathematics LinearProgram, solves it and appends the solution
' as one extra row. The three Write methods render the objective, the coefficient matrix and the
' constraint activity from that shared field state. They only run after gProb returns without
' setting ErrorMessage.
Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
Public NotInheritable Class MILPcode

    Dim BinaryVars() As Integer
    Dim VarName() As String
    Dim ColumnLabels() As String
    Dim LabelVars() As Integer
    Dim VarTypeName() As String
    Dim RowNumber() As Integer
    ''' <summary>
    ''' Set from option 12 inverted: an option value of 0 gives 2, anything else gives 0. It picks
    ''' the default number formats and is passed to the matrix printer as its Dbl setting.
    ''' </summary>
    Dim DblFlag As Integer
    ''' <summary>
    ''' Only indices 1 and 2 are filled. Index 1 formats coefficients and right-hand sides; index 2
    ''' formats solution values, the objective value and activities.
    ''' </summary>
    Dim Labels(4) As String
    Dim ErrorMessage As String

    Dim AnalysisPanel As PanelFrm

    Dim ReportSection As ReportTypes.HeType

    Dim IntegerVars() As Integer
    Dim rowsInSection As Integer
    ''' <summary>
    ''' Kept model rows occupy positions 1 to nRows. They are followed by one extra row at
    ''' SolutionRow, whose Coefficients hold the solved variable values.
    ''' </summary>
    Dim ModelRows() As PrintRecords.RowData
    Dim SignVars() As Integer

    Dim ObjType As Integer
    Dim nRows As Integer
    Dim NumVars As Integer
    Dim NumContinuous As Integer
    Dim NumBinary As Integer
    Dim NumInteger As Integer
    Dim NonEmptyCount As Integer

    Dim NumSignVars As Integer
    Dim SkipFlag As Integer
    Dim RowTotals As Integer
    Dim NumTypeVars As Integer
    Dim NumRhsVars As Integer
    Dim TotalVars As Integer
    ''' <summary>
    ''' Counters for row kinds 4 and 5. gProb rejects the model when either exceeds one.
    ''' </summary>
    Dim BinaryRowCount As Integer = 0
    Dim IntegerRowCount As Integer = 0
    Dim NumLabelVars As Integer = 0
    Dim SpareCount As Integer = 0

    Dim OptionTable() As ReportTypes.CellRecord
    Dim cellValues() As Object
    Dim ObjValue As Double
    ''' <summary>
    ''' Sheet column numbers per slot. Slots 1 to NumVars are decision variables in continuous,
    ''' integer, binary order. Then come the right-hand side, sign, type and label columns, with 0
    ''' for the label when no label column is given.
    ''' </summary>
    Dim VarNo() As Integer
    Dim RowLabels() As String
    ''' <summary>
    ''' Position in ModelRows of the single objective row, whose coefficients become the variable
    ''' costs.
    ''' </summary>
    Dim ObjRow As Integer
    ''' <summary>
    ''' Always nRows + 1, the slot that receives the solver's result.
    ''' </summary>
    Dim SolutionRow As Integer
    Dim NumDataRows As Integer
    Dim LabelTable() As String
    Dim CurrentRowType As Integer
    Dim StyleSlots(9) As ReportTypes.RulerType
    Dim RhsVars() As Integer
    Dim TypeVars() As Integer
    Dim BinaryRow As Integer
    Dim IntegerRow As Integer
    Dim SectionCount As Integer
    Dim SectionList(1) As ReportTypes.SectionListType
    Dim SolveStatus As Integer
    Dim IsComputed As Integer
    Dim StatusText As String
    ''' <summary>
    ''' Kind of each VarNo slot: 3 continuous, 4 integer, 5 binary. Slots NumVars+1 and NumVars+2
    ''' get 2 and 1; the last two slots stay 0.
    ''' </summary>
    Dim VarFlag() As Integer
    Dim SheetIndex As Integer
    Dim VarLabel() As String
    Dim VariableInfos() As DataTypes.ValueType
    ''' <summary>
    ''' Indexed by sheet column number and sized to the largest column used, so RawValues(VarNo(i))
    ''' is the current row's value for slot i.
    ''' </summary>
    Dim RawValues() As Object

    ''' <summary>
    ''' Runs the whole analysis: validates the column roles, builds the column map, has gProb build
    ''' and solve the model, then writes the sections the options request. Runtime errors jump to
    ''' L1, which shows a fatal-error message and still refreshes the page. Validation failures jump
    ''' to L2, which only shows ErrorMessage.
    ''' </summary>
    Friend Sub BuildReport(ByRef nTerms As Integer, ByRef FormP() As ReportTypes.CellRecord, ByRef g As PanelFrm)
        OptionTable = FormP
        AnalysisPanel = g

        ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        On Error GoTo L1

        ReDim LabelTable(23)

        '------------------------
        ' Get Number of variables
        Dim VarCount As Integer

        Dim nvarrows As Integer
        Dim i As Integer
        ' Each call fills a count and a 1-based array of column numbers from one option's column
        ' list. VarNo receives the continuous columns directly, so later loops only overwrite the
        ' integer and binary slots.
        SpecParser.ParseIndexList(1, OptionTable(21).ParagraphValues(0), ReportSettings.SheetColumnCount, NumTypeVars, TypeVars, False, "")
        SpecParser.ParseIndexList(0, OptionTable(1).ParagraphValues(0), ReportSettings.SheetColumnCount, NumContinuous, VarNo, False, "")
        SpecParser.ParseIndexList(0, OptionTable(4).ParagraphValues(0), ReportSettings.SheetColumnCount, NumInteger, IntegerVars, False, "")
        SpecParser.ParseIndexList(0, OptionTable(11).ParagraphValues(0), ReportSettings.SheetColumnCount, NumBinary, BinaryVars, False, "")
        SpecParser.ParseIndexList(1, OptionTable(2).ParagraphValues(0), ReportSettings.SheetColumnCount, NumSignVars, SignVars, False, "")
        SpecParser.ParseIndexList(1, OptionTable(3).ParagraphValues(0), ReportSettings.SheetColumnCount, NumRhsVars, RhsVars, False, "")
        SpecParser.ParseIndexList(0, OptionTable(22).ParagraphValues(0), ReportSettings.SheetColumnCount, NumLabelVars, LabelVars, False, "")

        ' 0 selects minimisation and 1 maximisation below. Any other value leaves the
        ' LinearProgram's default sense untouched.
        ObjType = CInt(OptionTable(9).ParagraphValues(0))
        DblFlag = CInt(OptionTable(12).ParagraphValues(0))
        If DblFlag = 0 Then
            DblFlag = 2
        Else
            DblFlag = 0
        End If
        ' Options 6 and 7 set Labels(1) and Labels(2). A value of 0 uses a default format chosen
        ' by DblFlag. A value n asks IndexHelper for format n-1, so option value 3 passes 2.
        For VarCount = 1 To 2
            nvarrows = CInt(OptionTable(VarCount + 5).ParagraphValues(0))
            Select Case nvarrows
                Case 0
                    If DblFlag = 2 Then
                        Labels(VarCount) = StringTable.GetString(180486)
                    Else
                        Labels(VarCount) = StringTable.GetString(2549)
                    End If
                Case Else
                    Labels(VarCount) = IndexHelper.GetFormatString(nvarrows - 1, 20, True)
            End Select
        Next VarCount

        ' Exactly one type, sign and right-hand-side column is required, because gProb reads only
        ' element 1 of each list. At least one decision variable of any kind is needed too.
        If NumTypeVars <> 1 Then
            ErrorMessage = StringTable.GetString(1115041)
            GoTo L2
        End If
        If NumSignVars <> 1 Then
            ErrorMessage = StringTable.GetString(1115118)
            GoTo L2
        End If
        If NumRhsVars <> 1 Then
            ErrorMessage = StringTable.GetString(1115189)
            GoTo L2
        End If
        NumVars = NumContinuous + NumBinary + NumInteger
        If NumVars < 1 Then
            ErrorMessage = StringTable.GetString(846089)
            GoTo L2
        End If
        ' Extra label columns are ignored; only LabelVars(1) is read.
        If NumLabelVars > 1 Then NumLabelVars = 1
        SheetIndex = CInt(OptionTable(5).ParagraphValues(0))

        Dim nVars As Integer
        TotalVars = NumVars + 4

        ' Preserve keeps the continuous column numbers already in VarNo(1..NumContinuous).
        ' Example: 2 continuous, 1 integer and 1 binary column give NumVars 4 and TotalVars 8.
        ' Slots 5 to 8 then hold the right-hand side, sign, type and label columns.
        ReDim Preserve VarNo(TotalVars)
        ReDim VarFlag(TotalVars)
        nVars = 0
        For i = 1 To NumContinuous
            nVars += 1
            VarFlag(nVars) = 3
        Next i
        For i = 1 To NumInteger
            nVars += 1
            VarFlag(nVars) = 4
            VarNo(nVars) = IntegerVars(i)
        Next i
        For i = 1 To NumBinary
            nVars += 1
            VarFlag(nVars) = 5
            VarNo(nVars) = BinaryVars(i)
        Next i

        ' These markers sit outside the 1..NumVars range that gProb and the writers read by kind.
        VarFlag(NumVars + 1) = 2
        VarFlag(NumVars + 2) = 1

        ReDim Preserve VarNo(TotalVars)
        VarNo(NumVars + 1) = RhsVars(1)
        VarNo(NumVars + 2) = SignVars(1)
        VarNo(NumVars + 3) = TypeVars(1)
        If NumLabelVars = 1 Then
            VarNo(NumVars + 4) = LabelVars(1)
        Else
            VarNo(NumVars + 4) = 0
        End If

        ReDim VarName(TotalVars)
        ReDim VariableInfos(TotalVars)

        Dim CheckFlag As Integer
        CheckFlag = 1
        ' Collects column names and tells ReadRecord which column each slot reads. CheckFlag ends
        ' as the largest column number, at least 1, so RawValues can be indexed directly by
        ' column.
        For i = 1 To TotalVars
            VarName(i) = Trim(CellWriter.GetVariableName(SheetIndex, 0, 0, VarNo(i)))
            VariableInfos(i).VarNo = VarNo(i)
            If VariableInfos(i).VarNo > CheckFlag Then CheckFlag = VariableInfos(i).VarNo
        Next
        ReDim RawValues(CheckFlag)
        ' Sign, type and label columns are read as text. The right-hand side and decision columns
        ' keep the default type.
        VariableInfos(NumVars + 2).InternalType = Enums._InternalType.Text
        VariableInfos(NumVars + 3).InternalType = Enums._InternalType.Text
        VariableInfos(NumVars + 4).InternalType = Enums._InternalType.Text

        ReportPrinter.ResetDocument(ReportSection)

        ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 1 / 2, 2.0#, 2.0# + 3 / 4, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)

        'Create the lp problem
        Dim lp As New Extreme.Mathematics.Optimization.LinearProgram

        'set sense
        Select Case ObjType
            Case 0
                lp.ExtremumType = Extreme.Mathematics.Optimization.ExtremumType.Minimum
            Case 1
                lp.ExtremumType = Extreme.Mathematics.Optimization.ExtremumType.Maximum
        End Select

        ' gProb reports problems by setting ErrorMessage and returning rather than raising, so the
        ' length check that follows decides whether any report is written.
        Call gProb(lp)

        '-------------------------------------------
        ' RETURN IF IT IS A MINOR ERROR
        If Len(ErrorMessage) > 0 Then GoTo L2

        ReportSection.Ptt.Title = StringTable.GetString(1130116)

        NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))

        ReportSettings.PageLayout.PageBreakFlag = 0

        ' Options 13, 14 and 10 switch on the objective, matrix and constraint sections, written
        ' in that order. The matrix section also registers a section entry used by
        ' ReserveSectionSlots.
        If OptionTable(13).ParagraphValues(0) <> 0 Then
            WriteObjectiveSection()
        End If
        If OptionTable(14).ParagraphValues(0) <> 0 Then
            WriteMatrixSection()
        End If
        If OptionTable(10).ParagraphValues(0) <> 0 Then
            WriteConstraintSection()
        End If
        ReportPrinter.ReserveSectionSlots(IsComputed, SectionCount, SectionList, LabelTable)

        AnalysisPanel.WriteProcSettingsReport(1, ReportSection)

L0:     'Show the page

        ReportPrinter.RefreshPageDisplay(True)

        Cursor.Current = Cursors.Default
        Exit Sub

' Resume L0 clears the error and still refreshes the page, so output written before the failure
' stays visible.
L1:     Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0

' Validation failures skip the page refresh and only show the collected message.
L2:
        Cursor.Current = Cursors.Default
        MsgBox(ErrorMessage)

    End Sub
    ''' <summary>
    ''' Reads every allowed sheet row into ModelRows and classifies it as objective, constraint,
    ''' kind 4 or kind 5. It then checks the model shape, adds variables and constraints to K,
    ''' solves, and stores the solution. Any failure sets ErrorMessage and returns early, leaving K
    ''' partly built.
    ''' </summary>
    Private Sub gProb(ByRef K As Extreme.Mathematics.Optimization.LinearProgram)

        NumDataRows = CellWriter.GetRowCount()
        ReDim ModelRows(NumDataRows)
        RowTotals = 0

        Dim r As Integer
        Dim i As Integer
        Dim j As Integer
        Dim THRESHOLD As Double

        Dim cnt As Integer = 0
        ObjRow = 0
        nRows = 0
        RowTotals = 0

        Dim yvar As Double
        BinaryRow = 0
        IntegerRow = 0

        Dim ConCount As Integer = 0
        ReDim RowNumber(NumDataRows)
        For r = 1 To NumDataRows

            ' Every 1000 rows the UI message queue is pumped and a progress note is written,
            ' keeping the window responsive on large sheets.
            If r Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(r))
            End If

            If Not FilterEngine.IsRowAllowed(r) Then GoTo gProb_Cont
            ' ReadRecord fills RawValues by column and the IsMissing flags in VariableInfos. A row
            ' is passed over when SkipFlag reaches TotalVars or when it has no type entry.
            CellWriter.ReadRecord(r, TotalVars, VariableInfos, RawValues, SkipFlag)

            If SkipFlag >= TotalVars Then GoTo gProb_Cont
            If VariableInfos(NumVars + 3).IsMissing = True Then GoTo gProb_Cont
            Dim EqSym As String, nsign As String, nOption As String
            EqSym = ""

            Dim ok As Integer
            ' Sign and type text come from a late-bound call on the Strings module, with the cell
            ' value as the only argument. The result is trimmed, so surrounding spaces do not
            ' affect matching.
            nsign = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {RawValues(SignVars(1))}, Nothing, Nothing, Nothing)))
            nOption = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {RawValues(TypeVars(1))}, Nothing, Nothing, Nothing)))

            '************
            ' CALCULATE ADDITIONAL INPUTS FOR CURRENT ROW
            Select Case nOption
                ' The type text decides the row kind. The objective type gives 0, and the
                ' constraint type takes 1, 2 or 3 from the sign text. Two further type groups give
                ' 4 and 5. Unrecognised text gives -1, and the row is dropped.
                Case StringTable.GetString(545349)
                    CurrentRowType = 0

                Case StringTable.GetString(2586)
                    Select Case nsign
                        ' Several sign spellings collapse to one canonical relation symbol. Kinds
                        ' 1, 2 and 3 later become less-or-equal, greater-or-equal and equal
                        ' constraints in K.
                        Case StringTable.GetString(1115331), StringTable.GetString(233989), StringTable.GetString(437567), StringTable.GetString(926748), StringTable.GetString(1115336), StringTable.GetString(352833), StringTable.GetString(432771)
                            EqSym = StringTable.GetString(432771)
                            CurrentRowType = 1
                        Case StringTable.GetString(1115341), StringTable.GetString(233992), StringTable.GetString(437572), StringTable.GetString(926753), StringTable.GetString(1115346), StringTable.GetString(419043), StringTable.GetString(432288)
                            CurrentRowType = 2
                            EqSym = StringTable.GetString(432288)
                        Case StringTable.GetString(1115351), StringTable.GetString(473779), StringTable.GetString(231553)
                            CurrentRowType = 3
                            EqSym = StringTable.GetString(231553)
                        Case Else
                            CurrentRowType = -1
                    End Select

                ' Kinds 4 and 5 reuse the relation symbols of kinds 2 and 1. They are counted and
                ' reported but never added to K.
                Case StringTable.GetString(352833), StringTable.GetString(1115356), StringTable.GetString(554418)
                    CurrentRowType = 4
                    EqSym = StringTable.GetString(432288)

                Case StringTable.GetString(42260), StringTable.GetString(1115361), StringTable.GetString(1115366)
                    CurrentRowType = 5
                    EqSym = StringTable.GetString(432771)

                Case Else
                    CurrentRowType = -1
            End Select

            If CurrentRowType <> -1 Then
                ok = 0
                Select Case CurrentRowType
                    Case 1, 2, 3
                        ' -1.7E+308 is a sentinel meaning no usable right-hand side. A missing or
                        ' non-numeric value aborts the whole build, not just this row.
                        yvar = -1.7E+308
                        If Not VariableInfos(NumVars + 1).IsMissing = True Then
                            If IsNumeric(RawValues(RhsVars(1))) = True Then
                                yvar = CDbl(RawValues(RhsVars(1)))
                                ok = 1
                            End If
                        End If
                        If yvar = -1.7E+308 Then
                            ErrorMessage = StringTable.GetString(1115371)
                            Exit Sub
                        End If
                    Case Else
                        ok = 1
                        yvar = 0
                End Select

                If ok = 1 Then

                    'COUNT NUMBER OF NON-EMPTY VARIABLES IN THIS ROW
                    NonEmptyCount = 0
                    ' Counts decision columns that are present and non-zero. A row with none is
                    ' dropped, for example a constraint whose coefficients are all blank or 0.
                    For i = 1 To NumVars
                        If Not VariableInfos(i).IsMissing = True Then
                            If RawValues(VariableInfos(i).VarNo) <> 0 Then
                                NonEmptyCount = NonEmptyCount + 1
                            End If
                        End If
                    Next

                    ' IF WE HAVE NON-EMPTY COLUMNS, ADD ROW
                    If NonEmptyCount > 0 Then

                        nRows = nRows + 1
                        With ModelRows(nRows)
                            ' Response and SourceRow both keep the sheet row number; SourceRow is
                            ' what the writers print.
                            .Response = r
                            .SourceRow = r
                            .RightHandSide = yvar
                            .RowType = CurrentRowType
                            .Relation = EqSym
                            '------------
                            If NumLabelVars = 1 Then
                                .RowLabel = CStr(RawValues(VariableInfos(NumVars + 4).VarNo))
                                If .RowLabel = "" Then
                                    .RowLabel = StringTable.GetString(553675) & r.ToString
                                End If
                            Else
                                .RowLabel = StringTable.GetString(553675) & r.ToString
                            End If
                            ' Missing coefficients become THRESHOLD: 0 for objective and
                            ' constraint rows, and the -1.7E+308 sentinel for kinds 4 and 5.
                            ' WriteConstraintSection skips that sentinel when summing.
                            Select Case CurrentRowType
                                Case 0
                                    ObjRow = nRows
                                    cnt += 1
                                    THRESHOLD = 0

                                Case 4
                                    BinaryRow = nRows
                                    BinaryRowCount = BinaryRowCount + 1
                                    THRESHOLD = -1.7E+308
                                Case 5
                                    IntegerRow = nRows
                                    IntegerRowCount = IntegerRowCount + 1
                                    THRESHOLD = -1.7E+308
                                Case Else
                                    ConCount = ConCount + 1
                                    ' RowNumber lists, in order, where each constraint landed in
                                    ' ModelRows.
                                    RowNumber(ConCount) = nRows
                                    THRESHOLD = 0
                            End Select

                            ReDim .Coefficients(NumVars)
                            For j = 1 To NumVars
                                If Not VariableInfos(j).IsMissing = True Then
                                    .Coefficients(j) = CDbl(RawValues(VariableInfos(j).VarNo))
                                Else
                                    .Coefficients(j) = THRESHOLD
                                End If
                            Next j

                        End With

                    End If

                End If
            End If
gProb_Cont:
        Next
        'check for no open model statements
        If nRows <= 0 Then
            ' No kept row at all, for example when every row was filtered out, had an unknown type
            ' or had only zero coefficients.
            ErrorMessage = StringTable.GetString(846253)
            Exit Sub
        End If

        ' The row after the last kept row is reserved for the solution; Preserve keeps rows
        ' 1..nRows intact.
        SolutionRow = nRows + 1
        ReDim Preserve ModelRows(SolutionRow)

        'CHECK FOR MULTIPLE OBJECTIVES
        If cnt = 0 Then
            ' Exactly one objective row is required, since every variable takes its cost from
            ' ModelRows(ObjRow). At most one kind 4 and one kind 5 row are accepted.
            ErrorMessage = StringTable.GetString(846294)
            Exit Sub
        End If
        If cnt > 1 Then
            ErrorMessage = StringTable.GetString(846359)
            Exit Sub
        End If

        'CHECK FOR MULTIPLE BINARY ROWS
        If BinaryRowCount > 1 Then
            ErrorMessage = StringTable.GetString(1115513)
            Exit Sub
        End If
        If IntegerRowCount > 1 Then
            ErrorMessage = StringTable.GetString(1115586)
            Exit Sub
        End If

        'SET UP VARIABLES
        For i = 1 To NumVars

            ' Variables are added in slot order, so the solver's result index i-1 matches slot i.
            ' The kind comes from VarFlag, meaning from the option list that named the column. The
            ' cost is the objective row's coefficient.
            Select Case VarFlag(i)

                Case 3
                    Dim x1 As Extreme.Mathematics.Optimization.LinearProgramVariable
                    x1 = K.AddVariable(StringTable.GetString(352848) & CStr(i), ModelRows(ObjRow).Coefficients(i))
                Case 4
                    Dim x1 As Extreme.Mathematics.Optimization.LinearProgramVariable
                    x1 = K.AddIntegerVariable(StringTable.GetString(352848) & CStr(i), ModelRows(ObjRow).Coefficients(i))
                Case 5
                    Dim x1 As Extreme.Mathematics.Optimization.LinearProgramVariable
                    x1 = K.AddBinaryVariable(StringTable.GetString(352848) & CStr(i), ModelRows(ObjRow).Coefficients(i))
                Case Else
            End Select
        Next i

        'SET UP CONSTRAINTS
        Dim tctr As Integer
        ' Dense 0-based coefficient vector for one constraint, sized to the number of decision
        ' variables.
        Dim ColData(NumVars - 1) As Double
        Dim ConName As String

        For r = 1 To nRows

            Select Case ModelRows(r).RowType

                Case 1, 2, 3
                    ' The row's 1-based coefficients are shifted into the 0-based vector, with
                    ' missing entries already 0. The constraint name uses the row's position in
                    ' ModelRows minus one.
                    ReDim ColData(NumVars - 1)
                    For tctr = 1 To NumVars
                        ColData(tctr - 1) = ModelRows(r).Coefficients(tctr)
                    Next tctr

                    ConName = StringTable.GetString(2586) & (r - 1).ToString
                    Dim eType As Extreme.Mathematics.Optimization.ConstraintType
                    Select Case ModelRows(r).RowType
                        Case 1
                            eType = Extreme.Mathematics.Optimization.ConstraintType.LessThanOrEqualTo
                        Case 2
                            eType = Extreme.Mathematics.Optimization.ConstraintType.GreaterThanOrEqualTo
                        Case 3
                            eType = Extreme.Mathematics.Optimization.ConstraintType.EqualTo
                    End Select
                    Dim x1 As Extreme.Mathematics.Optimization.LinearConstraint
                    x1 = K.AddLinearConstraint(ConName, Extreme.Mathematics.Vector.Create(ColData), eType, ModelRows(r).RightHandSide)
            End Select
        Next r

        'SOLVE THE PROBLEM
        Dim vector As Extreme.Mathematics.Vector
        ' Solve returns the variable values. Status is read as an integer and mapped to text for
        ' codes 1 to 5; any other code gets a generic message.
        vector = K.Solve
        'GET THE SOLUTION
        SolveStatus = CInt(K.Status)

        Select Case SolveStatus
            Case 1
                StatusText = StringTable.GetString(1115659)
            Case 2
                StatusText = StringTable.GetString(1115744)
            Case 3
                StatusText = StringTable.GetString(1115894)
            Case 4
                StatusText = StringTable.GetString(1115975)
            Case 5
                StatusText = StringTable.GetString(1116044)
            Case Else
                StatusText = StringTable.GetString(1116117)
        End Select
        Dim vals() As Double
        vals = vector.ToArray

        'ADD THE RESULT AS THE LAST OBSERVATION
        ReDim ModelRows(SolutionRow).Coefficients(NumVars + 1)
        ' Values are shifted from the 0-based result into Coefficients(1..NumVars) of the extra
        ' row, which the writers treat as the solution.
        For i = 1 To NumVars
            ModelRows(SolutionRow).Coefficients(i) = vals(i - 1)
        Next i

    End Sub
    ''' <summary>
    ''' Prints one line per decision variable with its name, kind, cost and solved value, then the
    ''' objective value and solver status. The heading block is printed again whenever rowsInSection
    ''' is 0, which happens at the start and after each page break.
    ''' </summary>
    Private Sub WriteObjectiveSection()

        '    Generates the Objective function
        ReportSettings.PageLayout.OutputWidth = 5 + NumVars

        rowsInSection = 0
        ObjValue = 0
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 1 / 2, 2.5, 4.0#, 5.5, 6.0#, 6.5, 7.0#, 0, 1, 1, 1, 1, 0, 0)

        For i = 1 To NumVars
            If rowsInSection = 0 Then
                NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                ReportSection.TitleRuler = StyleSlots(2)
                'Heading (Titles)
                ReportPrinter.WriteTitleBlock(ReportSection)
                ReportPrinter.ApplyTabStops(StyleSlots(2), ReportSection)

                ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
                ' Minimisation and maximisation use different section titles and differ only in
                ' the last header cell.
                Select Case ObjType
                    Case 0
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1116242), 0, ReportSection)
                        ReportPrinter.WriteBlankLine(ReportSection)  'THIS STARTS THE TEXT AT THE LEFT MARGIN
                        'OBJECTIVE FUNCTION

                        ReportPrinter.WriteCells(StringTable.GetString(913449), 0, StringTable.GetString(893770), 0, StringTable.GetString(1116329), 0, StringTable.GetString(1116352), 0, ReportSection)
                        ReportPrinter.WriteCells(StringTable.GetString(913449), 0, StringTable.GetString(893770), 0, StringTable.GetString(1116367), 0, StringTable.GetString(1116390), 0, ReportSection)
                        ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(487539), 0, StringTable.GetString(821983), 0, StringTable.GetString(81888), 0, ReportSection)
                    Case 1
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1116405), 0, ReportSection)
                        ReportPrinter.WriteBlankLine(ReportSection)  'THIS STARTS THE TEXT AT THE LEFT MARGIN
                        'OBJECTIVE FUNCTION

                        ReportPrinter.WriteCells(StringTable.GetString(913449), 0, StringTable.GetString(893770), 0, StringTable.GetString(1116329), 0, StringTable.GetString(1116352), 0, ReportSection)
                        ReportPrinter.WriteCells(StringTable.GetString(913449), 0, StringTable.GetString(893770), 0, StringTable.GetString(1116367), 0, StringTable.GetString(1116390), 0, ReportSection)
                        ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(487539), 0, StringTable.GetString(821983), 0, StringTable.GetString(81903), 0, ReportSection)
                End Select
                ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
            End If

            rowsInSection = rowsInSection + 1
            ReDim cellValues(5)
            cellValues(1) = VarName(i)
            Select Case VarFlag(i)
                Case 3
                    cellValues(2) = StringTable.GetString(362854)
                Case 4
                    cellValues(2) = StringTable.GetString(1130181)
                Case 5
                    cellValues(2) = StringTable.GetString(1077045)
            End Select

            ' Costs use Labels(1); solved values use Labels(2).
            cellValues(3) = ValueFormatter.FormatValue(ModelRows(ObjRow).Coefficients(i), Labels(1))
            ' The solved value is also multiplied by the cost into ObjValue. For example, costs 3
            ' and 2 with values 4 and 1 give 3*4 + 2*1 = 14.
            cellValues(4) = ValueFormatter.FormatValue(ModelRows(SolutionRow).Coefficients(i), Labels(2))

            'BUILD UP THE OBJECTIVE VALUE
            ObjValue = ObjValue + ModelRows(SolutionRow).Coefficients(i) * ModelRows(ObjRow).Coefficients(i)
            ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, cellValues(4), 0, ReportSection)

            ' A break is inserted only when the page is full and variables remain, so no empty
            ' heading block is left at the end.
            If rowsInSection >= ReportSettings.PageLayout.PageLimit And i < NumVars Then
                rowsInSection = 0
                ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
            End If

        Next i

        ReportPrinter.WriteBlankLine(ReportSection)

        Select Case ObjType
            Case 0
                ' The total line carries only a caption and the objective value, leaving the
                ' middle cells blank.
                ReportPrinter.WriteCells(StringTable.GetString(1116492), 0, "", 0, "", 0, ValueFormatter.FormatValue(ObjValue, Labels(2)), 0, ReportSection) 'END OF OBJECTIVE FUNCTION
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(1116551), 0, "", 0, "", 0, ValueFormatter.FormatValue(ObjValue, Labels(2)), 0, ReportSection) 'END OF OBJECTIVE FUNCTION
        End Select

        ReportPrinter.WriteBlankLine(ReportSection)
        ' StatusText was set by gProb from the solver status code.
        ReportPrinter.WriteCells(StringTable.GetString(910977) & StatusText, 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
    End Sub
    ''' <summary>
    ''' Lists every kept row of kind above 0, including kinds 4 and 5. Each line shows the source
    ''' row and relation, the right-hand side, and the row's activity at the solution.
    ''' </summary>
    Private Sub WriteConstraintSection()

        '    Generates the constraint section
        ReportSettings.PageLayout.OutputWidth = 3 + nRows
        rowsInSection = 0
        ObjValue = 0
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.SetRulerSixTabStops(StyleSlots(3), 7, 1 / 2, 2.5, 4.0#, 5.5, 6.0#, 6.5, 7.0#, 0, 1, 1, 1, 1, 0, 0)

        For r = 1 To nRows

            If ModelRows(r).RowType > 0 Then

                If rowsInSection = 0 Then
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                    ReportSection.TitleRuler = StyleSlots(3)
                    'Heading (Titles)
                    ReportPrinter.WriteTitleBlock(ReportSection)
                    ReportPrinter.ApplyTabStops(StyleSlots(3), ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 1, 1)

                    Select Case ObjType
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1130196), 0, ReportSection)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1130287), 0, ReportSection)
                    End Select
                    ReportPrinter.WriteBlankLine(ReportSection)  'THIS STARTS THE TEXT AT THE LEFT MARGIN

                    ReportPrinter.WriteCells(StringTable.GetString(915714), 0, StringTable.GetString(198178), 0, StringTable.GetString(1116856), 0, ReportSection)
                    ReportPrinter.WriteCells(StringTable.GetString(1130378), 0, StringTable.GetString(1116909), 0, StringTable.GetString(837296), 0, ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                End If

                rowsInSection = rowsInSection + 1
                ReDim cellValues(5)
                ' Activity is the sum of coefficient times solved value, skipping -1.7E+308
                ' sentinels. For example, coefficients 1 and 2 with values 4 and 1 give 6.
                Dim ObjCont As Double = 0
                For i = 1 To NumVars
                    'put coefficients into variable i
                    If ModelRows(r).Coefficients(i) <> -1.7E+308 Then ObjCont = ObjCont + ModelRows(r).Coefficients(i) * ModelRows(SolutionRow).Coefficients(i)
                Next i

                cellValues(1) = ModelRows(r).SourceRow.ToString & StringTable.GetString(191313) & ModelRows(r).Relation
                cellValues(2) = ValueFormatter.FormatValue(ModelRows(r).RightHandSide, Labels(1))
                cellValues(3) = ValueFormatter.FormatValue(ObjCont, Labels(2))

                ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, ReportSection)
                ' An equality test suffices because rowsInSection grows by one per printed row and
                ' resets to 0 at the limit.
                If rowsInSection = ReportSettings.PageLayout.PageLimit And r < nRows Then
                    rowsInSection = 0
                    ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                End If
            End If
        Next r

        ReportPrinter.WriteBlankLine(ReportSection)  'THIS STARTS THE TEXT AT THE LEFT MARGIN

    End Sub
    ''' <summary>
    ''' Prints the coefficient matrix of constraint rows of kinds 1 to 3 through MatrixPrinter, with
    ''' the right-hand side as the last column. Rows are paged by PageLimit and at most six columns
    ''' are printed per block.
    ''' </summary>
    Private Sub WriteMatrixSection()

        '    Generates the Matrix set
        Dim MatPrint1Type As MatrixPrinter.MatPrintType

        MatrixPrinter.ResetPrintType(MatPrint1Type)
        MatPrint1Type.Page = ReportSection.Ptt

        ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.0#, 3.0#, 4.0#, 5.0#, 6.0#, 13.5 / 2, 0, 1, 1, 1, 1, 1, 1)

        Dim nCol As Integer
        Dim cornercol As Integer

        ' Registers this section in SectionList, which BuildReport later passes to
        ' ReserveSectionSlots.
        ReportPrinter.AddSectionEntry(4, 4, SectionCount, SectionList)

        MatPrint1Type.SectionTitle = StringTable.GetString(743794)
        MatPrint1Type.Dbl = DblFlag
        MatPrint1Type.NumHeaders = 1
        MatPrint1Type.BoldHeaders = -1
        MatPrint1Type.UnderlineHeaders = 0
        MatPrint1Type.CornerText1 = StringTable.GetString(1130378)
        MatPrint1Type.MaxRows = ReportSettings.PageLayout.PageLimit
        MatPrint1Type.MaxColumns = 2 * 3
        MatPrint1Type.LabelRuler = StyleSlots(4)
        MatPrint1Type.DataRuler = StyleSlots(4)

        ReportSettings.PageLayout.OutputWidth = 4 + nRows

        ' All six printed columns use the coefficient format Labels(1).
        For i = 1 To 2 * 3
            MatPrint1Type.ColFormat(i) = Labels(1)
        Next i
        MatPrint1Type.MatFormat = 1
        MatPrint1Type.NumColumns = NumVars + 1
        MatPrint1Type.NumRows = nRows

        'BUILD UP LABELS
        ReDim RowLabels(nRows)
        ReDim ColumnLabels(NumVars + 1)
        nCol = 0
        ' The first pass counts constraint rows and builds their labels, so the matrix excludes
        ' the objective row and rows of kinds 4 and 5.
        For i = 1 To nRows
            Select Case ModelRows(i).RowType
                Case 1, 2, 3
                    nCol = nCol + 1
                    RowLabels(nCol) = CStr(ModelRows(i).SourceRow) & StringTable.GetString(191313) & ModelRows(i).Relation
            End Select
        Next
        MatPrint1Type.NumRows = nCol

        ColumnLabels(NumVars + 1) = StringTable.GetString(1116909)
        For i = 1 To NumVars
            ColumnLabels(i) = VarName(i)
        Next i

        'BUILD UP STORAGE VARIABLE
        Dim X(nCol, NumVars + 1) As Double

        ' CREATE X - THE STORAGE VARIABLE
        nCol = 0
        ' The second pass fills X in the same order, with column NumVars+1 holding the right-hand
        ' side. For example, 3 constraint rows and 2 variables fill X(1..3, 1..3), leaving row and
        ' column 0 unused.
        For h = 1 To nRows
            With ModelRows(h)
                Select Case ModelRows(h).RowType
                    Case 1, 2, 3
                        nCol = nCol + 1
                        X(nCol, NumVars + 1) = .RightHandSide
                        For k = 1 To NumVars
                            X(nCol, k) = .Coefficients(k)
                        Next
                End Select
            End With
        Next

        cornercol = 0
        MatrixPrinter.PrintMatrix(cornercol, MatPrint1Type, X, RowLabels, ColumnLabels, VarName, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ' Zeroes the whole matrix once it has been printed.
        Array.Clear(X, LBound(X), X.Length)
    End Sub
End Class
End Namespace
