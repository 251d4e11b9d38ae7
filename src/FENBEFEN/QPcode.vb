' Solves a quadratic program built from worksheet rows and writes the solution and input matrices
' into the report section. SolveAndReport reads variable choices and flags from the option table
' and lays out the per-row variable list. It then calls BuildModel, which reads the quadratic
' matrix from the first rows and classifies every data row as objective, constraint or bound row.
' BuildModel feeds these rows to a minimizing solver and stores the solution in an extra MAT
' record. The Print routines run afterwards in a fixed order chosen by option flags and only read
' fields that BuildModel filled. BuildModel reports rejected input through ErrorMsg instead of
' raising, so the caller checks it before printing.
Imports Extreme.Mathematics
Imports Extreme.Mathematics.Optimization
Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Instance fields carry state from SolveAndReport through BuildModel into the print routines, so
''' the methods only make sense in that order.
''' </summary>
Public NotInheritable Class QPcode

    ''' <summary>
    ''' Indices into MAT of the constraint records (Ways 1 to 3), filled as 1..NumSoln in row order;
    ''' only these are added to the solver as constraints.
    ''' </summary>
    Private vSoln() As Integer
    ''' <summary>
    ''' Variable numbers per row read: slots 1..iNumVmin are the decision columns, followed by the
    ''' bound, type, row-type and label columns, with label set to 0 when none is chosen.
    ''' </summary>
    Private iVarSoln() As Integer
    Private StrRow() As String
    Private RowLabelsN() As String
    Private LabelVarNum() As Integer
    ''' <summary>
    ''' Flag derived from option 12: 2 when that option is 0, otherwise 0. It picks the stock number
    ''' format and is handed to the matrix printer.
    ''' </summary>
    Private Dbl As Integer
    ''' <summary>
    ''' Format strings: slot 1 formats input coefficients and bounds, slot 2 formats solution
    ''' values, activities and the objective value.
    ''' </summary>
    Private Labels(4) As String
    Private ErrorMsg As String
    Private AnalysisPanel As PanelFrm
    Private ReportSection As ReportTypes.HeType
    ''' <summary>
    ''' Variable numbers of the quadratic-matrix columns, taken from option 4 or option 11 depending
    ''' on MType.
    ''' </summary>
    Private IntVar() As Integer
    Private QuadVarNames() As String
    ''' <summary>
    ''' Indexed by variable number rather than column position, so it is sized to the largest number
    ''' in IntVar.
    ''' </summary>
    Private ValAssign() As Object
    Private FormatAssign() As DataTypes.ValueType
    ''' <summary>
    ''' Quadratic coefficient matrix, 1-based: row i comes from data row i, column j from the j-th
    ''' quadratic column.
    ''' </summary>
    Private QyMod(,) As Double
    Private rowsInSection As Integer
    ''' <summary>
    ''' Accepted row records in 1..NumRcds, plus one trailing record at SolnRcd whose bVar holds the
    ''' solution.
    ''' </summary>
    Private MAT() As PrintRecords.RowData
    Private TypeVarNum() As Integer
    ''' <summary>
    ''' 0 keeps signs as entered; 1 negates the linear and quadratic terms so the minimizing solver
    ''' maximizes, and the printed objective is negated back.
    ''' </summary>
    Private Setup As Integer
    Private NumSoln As Integer
    Private iNumVmin As Integer
    Private iNumMaxM As Integer
    Private NumOpt As Integer
    Private NumTypeVars As Integer
    ''' <summary>
    ''' Filled by CellWriter.ReadRecord for each row; a row is used only while this stays below
    ''' nvarV.
    ''' </summary>
    Private SkipFlag As Integer
    Private NumRcds As Integer
    Private NumLabelVars As Integer
    Private NumBoundVars As Integer
    Private NumRowTypeVars As Integer
    Private nvarV As Integer
    ''' <summary>
    ''' Counts of objective, lower-bound and upper-bound rows; BuildModel accepts exactly one
    ''' objective and at most one of each bound row.
    ''' </summary>
    Private ObjNum As Integer = 0
    Private MinNum As Integer = 0
    Private MaxNum As Integer = 0
    Private OptionTable() As ReportTypes.CellRecord
    Private cellValues() As Object
    Private MaxVal As Double
    ''' <summary>
    ''' Option 9: selects which option lists the quadratic columns and how matrix entries are scaled
    ''' before solving and printing.
    ''' </summary>
    Private MType As Integer
    Private ColLabelsN() As String
    Private RowTypeVarNum() As Integer
    ''' <summary>
    ''' MAT indices of the objective and bound rows; 0 when no such row was found.
    ''' </summary>
    Private ObjRcd As Integer
    Private MinRcd As Integer
    Private MaxRcd As Integer
    Private SolnRcd As Integer
    Private LabelTable() As String
    ''' <summary>
    ''' Row kind of the record being built: 0 objective, 1 less-or-equal, 2 greater-or-equal, 3
    ''' equality, 4 lower-bound row, 5 upper-bound row, -1 ignored.
    ''' </summary>
    Private Way As Integer
    ''' <summary>
    ''' Rulers by role: slot 1 is the document default, 2 the solution table, 3 the constraint table
    ''' and 4 the three matrix printouts.
    ''' </summary>
    Private StyleSlots(9) As ReportTypes.RulerType
    Private BoundVarNum() As Integer
    Private SectionNumber As Integer
    Private SectionPrintType(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' Solver status after Solve; codes 1, 2, 4 and 5 get their own text in OptStatusTyp, and every
    ''' other code shares one fallback text.
    ''' </summary>
    Private OptStatus As Integer
    Private IsComputed As Integer
    Private OptStatusTyp As String
    Private ObjOutTyp As Integer
    Private VariableInfos() As DataTypes.ValueType
    ''' <summary>
    ''' Row values indexed by variable number and sized to the largest number in iVarSoln.
    ''' </summary>
    Private RawValues() As Object

    ''' <summary>
    ''' Reads settings, solves, and prints the sections that are switched on. Input problems end at
    ''' ErrorLine with a message box. Runtime errors jump to L1, which reports them and resumes at
    ''' L0 to refresh the page and restore the cursor. The ErrorLine path resets the cursor but
    ''' skips the page refresh.
    ''' </summary>
    Friend Sub SolveAndReport(ByRef N As Integer, ByRef OptionValues() As ReportTypes.CellRecord, ByRef Panel As PanelFrm)
        Dim CodeNum As Integer = 363
        OptionTable = OptionValues
        AnalysisPanel = Panel

        ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        On Error GoTo L1
        ReDim LabelTable(23)

        Dim k As Integer
        Dim ColTyp As Integer
        Dim i As Integer
        Dim iVar As Integer
        Dim iLoop As Integer

        ' Option sources: 15 the row-type column, 1 the decision columns, 2 the type column, 3 the
        ' bound column, 24 the label column. Each count comes back through the ByRef argument. The
        ' label list is parsed with 0 as the first argument where the others use 1.
        SpecParser.ParseIndexList(1, OptionTable(15).ParagraphValues(0), ReportSettings.SheetColumnCount, NumRowTypeVars, RowTypeVarNum, False, "")
        SpecParser.ParseIndexList(1, OptionTable(1).ParagraphValues(0), ReportSettings.SheetColumnCount, iNumVmin, iVarSoln, False, "")
        SpecParser.ParseIndexList(1, OptionTable(2).ParagraphValues(0), ReportSettings.SheetColumnCount, NumTypeVars, TypeVarNum, False, "")
        SpecParser.ParseIndexList(1, OptionTable(3).ParagraphValues(0), ReportSettings.SheetColumnCount, NumBoundVars, BoundVarNum, False, "")
        SpecParser.ParseIndexList(0, OptionTable(24).ParagraphValues(0), ReportSettings.SheetColumnCount, NumLabelVars, LabelVarNum, False, "")

        ' MType 0 takes the quadratic columns from option 4, MType 1 from option 11; any other
        ' value parses no list and leaves iNumMaxM unchanged.
        MType = CInt(OptionTable(9).ParagraphValues(0))
        Select Case MType
            Case 0
                SpecParser.ParseIndexList(1, OptionTable(4).ParagraphValues(0), ReportSettings.SheetColumnCount, iNumMaxM, IntVar, False, "")
            Case 1
                SpecParser.ParseIndexList(1, OptionTable(11).ParagraphValues(0), ReportSettings.SheetColumnCount, iNumMaxM, IntVar, False, "")
        End Select

        Setup = CInt(OptionTable(23).ParagraphValues(0))

        ' Inverts option 12 into a 2/0 flag: an option value of 0 gives Dbl = 2, and any nonzero
        ' value gives 0.
        Dbl = CInt(OptionTable(12).ParagraphValues(0))
        If Dbl = 0 Then Dbl = 2 Else Dbl = 0

        ' Options 6 and 7 set Labels(1) and Labels(2). A value of 0 takes a stock format chosen by
        ' Dbl; a value n above 0 passes n - 1 to IndexHelper.GetDecimalFormat, so an option value
        ' of 3 requests format 2.
        For i = 1 To 2
            ColTyp = CInt(OptionTable(i + 5).ParagraphValues(0))
            Select Case ColTyp
                Case 0
                    If Dbl = 2 Then
                        Labels(i) = StringTable.GetString(180486)
                    Else : Labels(i) = StringTable.GetString(2549)
                    End If
                Case Else : Labels(i) = IndexHelper.GetDecimalFormat(ColTyp - 1, 20, True)
            End Select
        Next
        ' Requires exactly one row-type, type and bound column and at least one decision column.
        ' The quadratic column count must equal the decision count because QyMod positions line up
        ' with decision positions.
        If NumRowTypeVars <> 1 Then ErrorMsg = StringTable.GetString(1115041) : GoTo ErrorLine
        If NumTypeVars <> 1 Then ErrorMsg = StringTable.GetString(1115118) : GoTo ErrorLine
        If NumBoundVars <> 1 Then ErrorMsg = StringTable.GetString(1115189) : GoTo ErrorLine
        If iNumVmin < 1 Then ErrorMsg = StringTable.GetString(846089) : GoTo ErrorLine
        If iNumMaxM <> iNumVmin Then ErrorMsg = StringTable.GetString(1237419) : GoTo ErrorLine

        ObjOutTyp = CInt(OptionTable(5).ParagraphValues(0))
        ' Only the first label column is used.
        If NumLabelVars > 1 Then NumLabelVars = 1

        ' Four extra slots follow the decision columns, so one ReadRecord call fetches everything
        ' a row needs. Example: 3 decision columns give nvarV = 7, with the bound at slot 4, type
        ' at 5, row-type at 6 and label at 7.
        nvarV = iNumVmin + 4
        ReDim Preserve iVarSoln(nvarV)
        iVarSoln(iNumVmin + 1) = BoundVarNum(1)
        iVarSoln(iNumVmin + 2) = TypeVarNum(1)
        iVarSoln(iNumVmin + 3) = RowTypeVarNum(1)
        If NumLabelVars = 1 Then iVarSoln(iNumVmin + 4) = LabelVarNum(1) Else iVarSoln(iNumVmin + 4) = 0

        ReDim StrRow(nvarV)
        ReDim VariableInfos(nvarV)

        k = 1
        ' k ends as the largest variable number among the slots, but never below 1, so RawValues
        ' can be indexed directly by variable number.
        For iVar = 1 To nvarV
            StrRow(iVar) = Trim(CellWriter.GetVariableName(ObjOutTyp, 0, 0, iVarSoln(iVar)))
            VariableInfos(iVar).VarNo = iVarSoln(iVar)
            If VariableInfos(iVar).VarNo > k Then k = VariableInfos(iVar).VarNo
        Next

        ReDim RawValues(k)
        ' Type, row-type and label values are matched as text, so those slots are read with the
        ' text internal type.
        VariableInfos(iNumVmin + 2).InternalType = Enums._InternalType.Text
        VariableInfos(iNumVmin + 3).InternalType = Enums._InternalType.Text
        VariableInfos(iNumVmin + 4).InternalType = Enums._InternalType.Text

        ReDim QuadVarNames(iNumMaxM)
        ReDim FormatAssign(iNumMaxM)

        ' Same sizing for the quadratic columns: ValAssign is indexed by variable number, so it
        ' needs the largest number in IntVar.
        k = 1
        For iLoop = 1 To iNumMaxM
            QuadVarNames(iLoop) = Trim(CellWriter.GetVariableName(ObjOutTyp, 0, 0, IntVar(iLoop)))
            FormatAssign(iLoop).VarNo = IntVar(iLoop)
            If FormatAssign(iLoop).VarNo > k Then k = FormatAssign(iLoop).VarNo
        Next

        ReDim ValAssign(k)

        ReportPrinter.ResetDocument(ReportSection)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 2.0, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)

        ' The solver always minimizes; maximizing works by negating the terms when Setup = 1.
        Dim Op As New QuadraticProgram()
        Op.ExtremumType = ExtremumType.Minimum

        ''''''''''''''''''''''''''''''''''
        BuildModel(Op)
        ''''''''''''''''''''''''''''''''''

        If Len(ErrorMsg) > 0 Then GoTo ErrorLine

        ReportSection.Ptt.Title = StringTable.GetString(1237565)
        NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))

        ReportSettings.PageLayout.PageBreakFlag = 0
        ' Sections print in a fixed order: solution, constraint matrix, constraint activities,
        ' full Q matrix, triangular Q matrix. PrintSolution receives the solver's optimal value
        ' for its objective line.
        If OptionTable(13).ParagraphValues(0) <> 0 Then PrintSolution(Op.OptimalValue)
        If OptionTable(14).ParagraphValues(0) <> 0 Then PrintConstraintMatrix()
        If OptionTable(10).ParagraphValues(0) <> 0 Then PrintConstraints()
        If OptionTable(17).ParagraphValues(0) <> 0 Then PrintQMatrix()
        If OptionTable(21).ParagraphValues(0) <> 0 Then PrintQMatrixTriangle()

        ' Section entries that the matrix printers added via AddSectionEntry are reserved only
        ' after every section has been written.
        ReportPrinter.ReserveSectionSlots(IsComputed, SectionNumber, SectionPrintType, LabelTable)
        AnalysisPanel.WriteProcSettingsReport(1, ReportSection)

L0:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

' Runtime error path: Resume L0 clears the error state and continues into the shared exit.
L1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume L0

ErrorLine:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(ErrorMsg, MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' Builds and solves the program in QP. First it reads the quadratic matrix, then classifies
    ''' rows into MAT and validates the counts. Next it adds variables with linear costs and bounds,
    ''' adds constraints, symmetrizes and adds the quadratic terms, solves, and copies the solution
    ''' into MAT(SolnRcd). Any rejected input sets ErrorMsg and returns before Solve. A runtime
    ''' error here, such as CDbl on text, falls to the caller's L1 handler.
    ''' </summary>
    Private Sub BuildModel(ByRef QP As QuadraticProgram)
        Dim Prog As ConstraintType
        Dim iFirst As Integer
        Dim ColNum As Integer
        Dim iLoop As Integer
        Dim iRow As Integer
        Dim iVar As Integer
        Dim iColumn As Integer
        Dim NumRows As Integer
        Dim sVal As String
        Dim L2 As String
        Dim Label As String
        Dim LoBound As Double
        Dim FillValue As Double
        Dim OK As Integer
        Dim LowBound As Double
        Dim UpBound As Double
        Dim kMin As Integer
        Dim kSoln As Integer
        Dim ConstraintName As String
        Dim ActNum() As Double
        Dim StoreQy As Double
        Dim Value As Double
        Dim T2Sq() As Double

        ReDim QyMod(iNumMaxM, iNumMaxM)

        ' Row i of QyMod is read from data row i, one entry per quadratic column. Rows excluded by
        ' the filter stay all zero, as do missing or non-numeric cells. Only the first iNumMaxM
        ' data rows feed the matrix, and they are scanned again below as ordinary rows.
        For iFirst = 1 To iNumMaxM
            ColNum = 0
            If FilterEngine.IsRowAllowed(iFirst) Then
                CellWriter.ReadRecord(iFirst, iNumMaxM, FormatAssign, ValAssign, ColNum)
                For iLoop = 1 To iNumMaxM
                    If Not FormatAssign(iLoop).IsMissing Then
                        If IsNumeric(ValAssign(FormatAssign(iLoop).VarNo)) Then
                            QyMod(iFirst, iLoop) = CDbl(ValAssign(FormatAssign(iLoop).VarNo))
                        Else : QyMod(iFirst, iLoop) = 0
                        End If
                    Else
                        QyMod(iFirst, iLoop) = 0
                    End If
                Next
            End If
        Next
        ' Each data row adds at most one record, so NumRows bounds MAT and vSoln.
        NumRows = CellWriter.GetRowCount()

        ReDim MAT(NumRows)

        NumRcds = 0
        ObjRcd = 0
        MinRcd = 0
        MaxRcd = 0
        NumSoln = 0

        ReDim vSoln(NumRows)

        For iRow = 1 To NumRows
            ' Every 1000 rows the UI is pumped and a progress note with the row number is
            ' appended.
            If iRow Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(570922) & iRow)
            End If
            If FilterEngine.IsRowAllowed(iRow) Then
                CellWriter.ReadRecord(iRow, nvarV, VariableInfos, RawValues, SkipFlag)

                ' A row is skipped when SkipFlag from ReadRecord reaches nvarV or when its
                ' row-type cell is missing.
                If SkipFlag < nvarV AndAlso Not VariableInfos(iNumVmin + 3).IsMissing Then

                    ' Type and row-type values are converted through a late-bound call into the
                    ' Strings module, whose member name comes from the string table, and then
                    ' trimmed before matching.
                    sVal = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {RawValues(TypeVarNum(1))}, Nothing, Nothing, Nothing)))
                    L2 = Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), New Object() {RawValues(RowTypeVarNum(1))}, Nothing, Nothing, Nothing)))
                    Label = ""
                    'Find out which equ/ ineq to enter into QP
                    Select Case L2
                        Case StringTable.GetString(545349) 'Objective
                            Way = 0
                        Case StringTable.GetString(2586) 'Constraint
                            Select Case sVal
                                ' Each constraint kind accepts several spellings; Label gets one
                                ' canonical text, which the constraint printouts show after the
                                ' row name.
                                Case StringTable.GetString(1115331), StringTable.GetString(233989), StringTable.GetString(437567), StringTable.GetString(926748), StringTable.GetString(1115336), StringTable.GetString(352833), StringTable.GetString(432771) : Label = StringTable.GetString(432771) : Way = 1
                                Case StringTable.GetString(1115341), StringTable.GetString(233992), StringTable.GetString(437572), StringTable.GetString(926753), StringTable.GetString(1115346), StringTable.GetString(419043), StringTable.GetString(432288) : Way = 2 : Label = StringTable.GetString(432288)
                                Case StringTable.GetString(1115351), StringTable.GetString(473779), StringTable.GetString(231553) : Way = 3 : Label = StringTable.GetString(231553)
                                Case Else : Way = -1
                            End Select
                        ' Bound rows are chosen by the row-type value alone: Way 4 supplies lower
                        ' bounds and reuses the greater-or-equal label, and Way 5 supplies upper
                        ' bounds with the less-or-equal label.
                        Case StringTable.GetString(352833), StringTable.GetString(1115356), StringTable.GetString(554418)
                            Way = 4 : Label = StringTable.GetString(432288)
                        Case StringTable.GetString(42260), StringTable.GetString(1115361), StringTable.GetString(1115366)
                            Way = 5 : Label = StringTable.GetString(432771)
                        Case Else : Way = -1
                    End Select
                    Select Case Way
                        Case -1
                        Case Else
                            OK = 0
                            Select Case Way
                                ' Constraint rows need a numeric right-hand side in the bound
                                ' column. The sentinel -1.7E+308 marks that none was found; if it
                                ' survives, the whole build stops with ErrorMsg instead of
                                ' skipping the row.
                                Case 1, 2, 3
                                    LoBound = -1.7E+308
                                    If Not VariableInfos(iNumVmin + 1).IsMissing Then
                                        If IsNumeric(RawValues(BoundVarNum(1))) Then LoBound = CDbl(RawValues(BoundVarNum(1))) : OK = 1
                                    End If
                                    If LoBound = -1.7E+308 Then ErrorMsg = StringTable.GetString(1115371) : Exit Sub
                                ' Objective and bound rows carry no right-hand side, so their
                                ' stored Value is 0.
                                Case Else : OK = 1 : LoBound = 0
                            End Select
                            If OK = 1 Then
                                ' Rows whose present coefficients are all zero add no record. For
                                ' example, an all-zero objective row leaves ObjNum at 0, and the
                                ' objective check below then fails.
                                NumOpt = 0
                                For iVar = 1 To iNumVmin
                                    If Not VariableInfos(iVar).IsMissing Then If RawValues(VariableInfos(iVar).VarNo) <> 0 Then NumOpt += 1
                                Next
                                If NumOpt > 0 Then
                                    NumRcds += 1
                                    With MAT(NumRcds)
                                        .Row = iRow
                                        .OrigRow = iRow
                                        .Value = LoBound
                                        .Constraint = Way
                                        .Label = Label
                                        If NumLabelVars = 1 Then
                                            .sVar = CStr(RawValues(VariableInfos(iNumVmin + 4).VarNo))
                                            ' With no label column, or with an empty label cell,
                                            ' the name is a fixed prefix plus the row number.
                                            If .sVar = "" Then .sVar = StringTable.GetString(553675) & iRow.ToString()
                                        Else
                                            .sVar = StringTable.GetString(553675) & iRow.ToString()
                                        End If
                                        ' FillValue stands in for missing coefficients: 0 for the
                                        ' objective and constraints, and the sentinel for bound
                                        ' rows so the bound loops below can turn it into 0.
                                        Select Case Way
                                            Case 0 'Objective
                                                ObjRcd = NumRcds
                                                ObjNum += 1
                                                FillValue = 0
                                            Case 4
                                                MinRcd = NumRcds
                                                MinNum += 1
                                                FillValue = -1.7E+308
                                            Case 5
                                                MaxRcd = NumRcds
                                                MaxNum += 1
                                                FillValue = -1.7E+308
                                            Case Else 'Constraints
                                                NumSoln += 1
                                                vSoln(NumSoln) = NumRcds
                                                FillValue = 0
                                        End Select
                                        ' bVar is 1-based over the decision columns; index 0 is
                                        ' left unused.
                                        ReDim .bVar(iNumVmin)
                                        For iColumn = 1 To iNumVmin
                                            If Not VariableInfos(iColumn).IsMissing Then
                                                .bVar(iColumn) = CDbl(RawValues(VariableInfos(iColumn).VarNo))
                                            Else : .bVar(iColumn) = FillValue
                                            End If
                                        Next
                                    End With
                                End If
                            End If
                    End Select
                End If
            End If
        Next

        ' At least one constraint and at least one record are required before anything is added to
        ' the solver.
        If NumSoln <= 0 Then ErrorMsg = StringTable.GetString(1115470) : Exit Sub
        If NumRcds <= 0 Then ErrorMsg = StringTable.GetString(846253) : Exit Sub
        ' One more MAT slot after the last row record holds the solution vector.
        SolnRcd = NumRcds + 1
        ReDim Preserve MAT(SolnRcd)

        If ObjNum = 0 Then
            ErrorMsg = StringTable.GetString(1237622)
            Exit Sub
        ElseIf ObjNum > 1 Then
            ErrorMsg = StringTable.GetString(1237695)
            Exit Sub
        ElseIf MinNum > 1 Then
            ErrorMsg = StringTable.GetString(1115513)
            Exit Sub
        ElseIf MaxNum > 1 Then
            ErrorMsg = StringTable.GetString(1115586)
            Exit Sub
        End If

        ' Four cases by which bound rows exist. With none, variables get only linear costs. An
        ' upper-bound row alone pairs with lower bound 0, and a lower-bound row alone pairs with
        ' upper bound Double.MaxValue. A bound cell missing in its row becomes 0. Names are a
        ' fixed prefix plus the column index, and SetQuadraticCoefficient must use the same names.
        If MinNum = 0 Then
            If MaxNum = 0 Then
                For iColumn = 1 To iNumVmin
                    If Setup = 0 Then
                        Dim x As LinearProgramVariable
                        x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), MAT(ObjRcd).bVar(iColumn))
                    Else
                        Dim x As LinearProgramVariable
                        x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), -MAT(ObjRcd).bVar(iColumn))
                    End If
                Next
            Else
                LowBound = 0
                For iColumn = 1 To iNumVmin
                    UpBound = MAT(MaxRcd).bVar(iColumn)
                    If UpBound = -1.7E+308 Then UpBound = 0
                    If Setup = 0 Then
                        Dim x As LinearProgramVariable
                        x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                    Else
                        Dim x As LinearProgramVariable
                        x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), -MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                    End If
                Next
            End If
        ElseIf MaxNum = 0 Then
            UpBound = Double.MaxValue
            For iColumn = 1 To iNumVmin
                LowBound = MAT(MinRcd).bVar(iColumn)
                If LowBound = -1.7E+308 Then LowBound = 0
                If Setup = 0 Then
                    Dim x As LinearProgramVariable
                    x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                Else
                    Dim x As LinearProgramVariable
                    x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), -MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                End If
            Next
        Else
            For iColumn = 1 To iNumVmin
                LowBound = MAT(MinRcd).bVar(iColumn)
                If LowBound = -1.7E+308 Then LowBound = 0
                UpBound = MAT(MaxRcd).bVar(iColumn)
                If UpBound = -1.7E+308 Then UpBound = 0
                If Setup = 0 Then
                    Dim x As LinearProgramVariable
                    x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                Else
                    Dim x As LinearProgramVariable
                    x = QP.AddVariable(StringTable.GetString(352848) & iColumn.ToString(), -MAT(ObjRcd).bVar(iColumn), LowBound, UpBound)
                End If
            Next
        End If

        For iLoop = 1 To NumSoln
            kMin = vSoln(iLoop)
            Select Case MAT(kMin).Constraint
                Case 1
                Case 2
                Case 3
                Case Else : GoTo LabelContinue1
            End Select
            ' Coefficients are copied into a zero-based array for Vector.Create, so bVar(1) lands
            ' in ActNum(0).
            ReDim ActNum(iNumVmin - 1)
            For kSoln = 1 To iNumVmin
                ActNum(kSoln - 1) = MAT(kMin).bVar(kSoln)
            Next
            ' Constraint names number the constraints 1..NumSoln in row order; the right-hand side
            ' is the bound-column value kept in MAT.Value.
            ConstraintName = StringTable.GetString(2586) & iLoop.ToString()
            Select Case MAT(kMin).Constraint
                Case 1
                    Prog = ConstraintType.LessThanOrEqual
                Case 2
                    Prog = ConstraintType.GreaterThanOrEqual
                Case 3
                    Prog = ConstraintType.Equal
            End Select
            Dim LCon As LinearConstraint
            LCon = QP.AddLinearConstraint(ConstraintName, Vector.Create(ActNum), Prog, MAT(kMin).Value)
LabelContinue1:
        Next

        ' Fills a zero off-diagonal entry from its mirror: Q(1,2) = 3 with Q(2,1) = 0 becomes 3 in
        ' both. When both entries are nonzero they stay as entered, and only the upper entry is
        ' sent to the solver below.
        For iColumn = 1 To iNumMaxM
            For iRow = iColumn To iNumMaxM
                If iColumn <> iRow Then
                    StoreQy = QyMod(iColumn, iRow)
                    If QyMod(iColumn, iRow) <> 0 And QyMod(iRow, iColumn) = 0 Then
                        QyMod(iRow, iColumn) = QyMod(iColumn, iRow)
                    End If
                    If QyMod(iRow, iColumn) <> 0 And QyMod(iColumn, iRow) = 0 Then
                        QyMod(iColumn, iRow) = QyMod(iRow, iColumn)
                    End If
                End If
            Next
        Next

        ' Each pair (i, j) with i ≤ j is set once from QyMod(i, j). MType 0 doubles off-diagonal
        ' entries only, and MType 1 doubles every entry. Example: QyMod(1,2) = 3 gives 6 under
        ' both; QyMod(1,1) = 4 gives 4 under MType 0 and 8 under MType 1. Setup 1 then flips the
        ' sign.
        For iColumn = 1 To iNumMaxM
            For iRow = iColumn To iNumMaxM
                Value = QyMod(iColumn, iRow)
                Select Case MType
                    Case 0
                        If iColumn <> iRow Then Value = 2 * Value
                    Case 1
                        Value = 2 * Value
                    Case Else
                End Select
                If Setup = 1 Then Value = -Value
                QP.SetQuadraticCoefficient(StringTable.GetString(352848) & iColumn.ToString(), StringTable.GetString(352848) & iRow.ToString(), Value)
            Next
        Next

        Dim SolnArray As Vector
        SolnArray = QP.Solve()

        OptStatus = QP.Status

        ' Maps the solver status to report text; status codes 1, 2, 4 and 5 have their own
        ' strings.
        Select Case OptStatus
            Case 1
                OptStatusTyp = StringTable.GetString(1115659)
            Case 2
                OptStatusTyp = StringTable.GetString(1115744)
            Case 4
                OptStatusTyp = StringTable.GetString(1115975)
            Case 5
                OptStatusTyp = StringTable.GetString(1116044)
            Case Else
                OptStatusTyp = StringTable.GetString(1116117)
        End Select

        ' The solver's zero-based result is shifted into 1-based bVar, so the first decision value
        ' is T2Sq(0).
        T2Sq = SolnArray.ToArray()

        ReDim MAT(SolnRcd).bVar(iNumVmin + 1)
        For iVar = 1 To iNumVmin
            MAT(SolnRcd).bVar(iVar) = T2Sq(iVar - 1)
        Next

    End Sub

    ''' <summary>
    ''' Writes one table row per decision variable: name, objective coefficient, solution value and,
    ''' when present, lower and upper bound values. It ends with the objective value and the solver
    ''' status; vd is the solver's optimal value.
    ''' </summary>
    Private Sub PrintSolution(ByVal vd As Double)
        Dim iRow As Integer
        Dim k As Integer

        ReportSettings.PageLayout.OutputWidth = iNumVmin + 5
        rowsInSection = 0
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 2.5, 4.0, 5.5, 7.0, 7.5, 8.0, 0, 1, 1, 1, 1, 0, 0)
        ' The header block is written before the first row and again after each page break, when
        ' rowsInSection has been reset to 0.
        For iRow = 1 To iNumVmin
            If rowsInSection = 0 Then
                NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                ReportSection.TitleRuler = StyleSlots(2)
                ReportPrinter.WriteTitleBlock(ReportSection)
                ReportPrinter.ApplyTabStops(StyleSlots(2), ReportSection)
                ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
                ' RowHeaders fills the last two header columns over three header lines. Row 0
                ' stays empty, and bound headings are packed left, so a run with only an
                ' upper-bound row shows it in column 4.
                Dim RowHeaders(2, 2) As String
                k = 0
                If MinNum = 1 Then
                    k += 1
                    RowHeaders(1, k) = StringTable.GetString(84070)
                    RowHeaders(2, k) = StringTable.GetString(907413)
                End If
                If MaxNum = 1 Then
                    k += 1
                    RowHeaders(1, k) = StringTable.GetString(84133)
                    RowHeaders(2, k) = StringTable.GetString(907413)
                End If

                ' Setup picks the title and the wording of the third header line; other values
                ' write no title or headers.
                Select Case Setup
                    Case 0
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1116242), 0, ReportSection)
                        ReportPrinter.WriteBlankLine(ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116329), 0, StringTable.GetString(1116352), 0, RowHeaders(0, 1), 0, RowHeaders(0, 2), 0, ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116367), 0, StringTable.GetString(1116390), 0, RowHeaders(1, 1), 0, RowHeaders(1, 2), 0, ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(81888), 0, RowHeaders(2, 1), 0, RowHeaders(2, 2), 0, ReportSection)
                    Case 1
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1116405), 0, ReportSection)
                        ReportPrinter.WriteBlankLine(ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116329), 0, StringTable.GetString(1116352), 0, RowHeaders(0, 1), 0, RowHeaders(0, 2), 0, ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(1116367), 0, StringTable.GetString(1116390), 0, RowHeaders(1, 1), 0, RowHeaders(1, 2), 0, ReportSection)
                        ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(821983), 0, StringTable.GetString(81903), 0, RowHeaders(2, 1), 0, RowHeaders(2, 2), 0, ReportSection)
                End Select
                ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

            End If

            rowsInSection = rowsInSection + 1
            ReDim cellValues(5)
            cellValues(1) = StrRow(iRow)

            cellValues(2) = ValueFormatter.FormatValue(MAT(ObjRcd).bVar(iRow), Labels(1))

            cellValues(3) = ValueFormatter.FormatValue(MAT(SolnRcd).bVar(iRow), Labels(2))

            cellValues(4) = ""
            cellValues(5) = ""
            ' k starts at 3, so the first bound present goes to column 4 and the second to column
            ' 5; absent bounds leave blank cells.
            k = 3
            If MinNum = 1 Then
                k = k + 1
                cellValues(k) = ValueFormatter.FormatValue(MAT(MinRcd).bVar(iRow), Labels(1))
            End If

            If MaxNum = 1 Then
                k = k + 1
                cellValues(k) = ValueFormatter.FormatValue(MAT(MaxRcd).bVar(iRow), Labels(1))
            End If
            ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, cellValues(4), 0, cellValues(5), 0, ReportSection)

            ' Starts a new page after PageLimit rows, but only when more variables follow.
            If rowsInSection >= ReportSettings.PageLayout.PageLimit And iRow < iNumVmin Then
                rowsInSection = 0
                ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
            End If
        Next
        ReportPrinter.WriteBlankLine(ReportSection)

        ' With Setup 1 the solver minimized the negated objective, so its value is negated back;
        ' any other Setup writes no objective line.
        Select Case Setup
            Case 0
                ReportPrinter.WriteCells(StringTable.GetString(1116492), 0, "", 0, ValueFormatter.FormatValue(vd, Labels(2)), 0, ReportSection)
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(1116551), 0, "", 0, ValueFormatter.FormatValue(-vd, Labels(2)), 0, ReportSection)
        End Select

        ReportPrinter.WriteBlankLine(ReportSection)

        ReportPrinter.WriteCells(StringTable.GetString(910977) & OptStatusTyp, 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

    End Sub

    ''' <summary>
    ''' Lists each constraint with its right-hand side and its activity at the solution, which is
    ''' the dot product of its coefficients with MAT(SolnRcd).bVar. Example: coefficients (1, 2) and
    ''' solution (3, 4) give 1·3 + 2·4 = 11.
    ''' </summary>
    Private Sub PrintConstraints()
        Dim iRow As Integer
        Dim iLoop As Integer
        Dim SumVal As Double

        ReportSettings.PageLayout.OutputWidth = 3 + NumRcds
        rowsInSection = 0
        MaxVal = 0.0
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.SetRulerSixTabStops(StyleSlots(3), 7, 0.5, 2.5, 4.0, 5.5, 6.0, 6.5, 7.0, 0, 1, 1, 1, 1, 0, 0)
        For iRow = 1 To NumRcds
            ' Objective and bound records are skipped; only Ways 1 to 3 are listed.
            If MAT(iRow).Constraint = 1 Or MAT(iRow).Constraint = 2 Or MAT(iRow).Constraint = 3 Then
                If rowsInSection = 0 Then
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                    ReportSection.TitleRuler = StyleSlots(3)
                    ReportPrinter.WriteTitleBlock(ReportSection)
                    ReportPrinter.ApplyTabStops(StyleSlots(3), ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
                    Select Case Setup
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1130196), 0, ReportSection)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1130287), 0, ReportSection)
                    End Select
                    ReportPrinter.WriteBlankLine(ReportSection)
                    ReportPrinter.WriteCells(StringTable.GetString(915714), 0, StringTable.GetString(198178), 0, StringTable.GetString(1116856), 0, ReportSection)
                    ReportPrinter.WriteCells(StringTable.GetString(1116884), 0, StringTable.GetString(1116909), 0, StringTable.GetString(837296), 0, ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                End If
                rowsInSection = rowsInSection + 1
                ReDim cellValues(5)
                SumVal = 0.0
                For iLoop = 1 To iNumVmin
                    SumVal = SumVal + MAT(iRow).bVar(iLoop) * MAT(SolnRcd).bVar(iLoop)
                Next

                ' Row name, a separator text, then the constraint kind text set in BuildModel.
                cellValues(1) = MAT(iRow).sVar & StringTable.GetString(191313) & MAT(iRow).Label

                cellValues(2) = ValueFormatter.FormatValue(MAT(iRow).Value, Labels(1))
                cellValues(3) = ValueFormatter.FormatValue(SumVal, Labels(2))
                ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, ReportSection)

                ' Inserts a page break after PageLimit listed rows when further records follow.
                If rowsInSection = ReportSettings.PageLayout.PageLimit And iRow < NumRcds Then
                    rowsInSection = 0
                    ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                End If
            End If
        Next
        ReportPrinter.WriteBlankLine(ReportSection)
    End Sub

    ''' <summary>
    ''' Prints the full quadratic matrix with decision names on both axes. Because it runs after
    ''' BuildModel, it shows QyMod after mirror-filling. MType 1 doubles the diagonal; MType 0
    ''' prints entries as stored.
    ''' </summary>
    Private Sub PrintQMatrix()
        Dim Mymat(,) As Double
        Dim iNumInarray As Integer
        Dim iRow As Integer
        Dim iColumn As Integer

        Dim MatT As New MatrixPrinter.MatPrintType
        MatrixPrinter.ResetPrintType(MatT)
        MatT.Page = ReportSection.Ptt
        ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.0, 3.0, 4.0, 5.0, 6.0, 6.75, 0, 1, 1, 1, 1, 1, 1)
        ' Registers this section so SolveAndReport can reserve it through ReserveSectionSlots
        ' afterwards.
        ReportPrinter.AddSectionEntry(4, 4, SectionNumber, SectionPrintType)

        MatT.SectionTitle = StringTable.GetString(692423)

        MatT.Dbl = Dbl
        MatT.NumHeaders = 1
        MatT.BoldHeaders = -1
        MatT.UnderlineHeaders = 0
        MatT.CornerText1 = StringTable.GetString(143841)
        ' The printer is limited to PageLimit rows and six columns per block, and each of the six
        ' columns uses the Labels(1) format.
        MatT.MaxRows = ReportSettings.PageLayout.PageLimit
        MatT.MaxColumns = 6
        MatT.LabelRuler = StyleSlots(4)
        MatT.DataRuler = StyleSlots(4)
        ReportSettings.PageLayout.OutputWidth = 4 + NumRcds
        For iColumn = 1 To 6
            MatT.ColFormat(iColumn) = Labels(1)
        Next
        MatT.MatFormat = 1
        MatT.NumColumns = iNumMaxM
        MatT.NumRows = iNumMaxM
        ReDim ColLabelsN(iNumMaxM)
        ReDim RowLabelsN(iNumMaxM)

        iNumInarray = 0

        ' StrRow positions 1..iNumMaxM are the decision names, because iNumMaxM equals iNumVmin.
        For iRow = 1 To iNumMaxM
            RowLabelsN(iRow) = StrRow(iRow)
            ColLabelsN(iRow) = StrRow(iRow)
        Next

        ' Mymat spans 0..iNumMaxM in each dimension; row and column 0 stay zero, and entries start
        ' at index 1.
        ReDim Mymat(iNumMaxM, iNumMaxM)

        Select Case MType
            Case 0
                For iRow = 1 To iNumMaxM
                    For iColumn = 1 To iNumMaxM
                        Mymat(iRow, iColumn) = QyMod(iRow, iColumn)
                    Next
                Next
            Case 1
                For iColumn = 1 To iNumMaxM
                    For iRow = 1 To iNumMaxM
                        If iColumn = iRow Then
                            Mymat(iColumn, iRow) = 2 * QyMod(iColumn, iRow)
                        Else
                            Mymat(iColumn, iRow) = QyMod(iColumn, iRow)
                        End If
                    Next
                Next
        End Select

        'Mymat must be dimensioned from 0 to array size.
        MatrixPrinter.PrintMatrix(0, MatT, Mymat, ColLabelsN, RowLabelsN, StrRow, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ReportPrinter.WriteBlankLine(ReportSection)

        Array.Clear(Mymat, 0, Mymat.Length)
    End Sub

    ''' <summary>
    ''' Prints one triangle of the quadratic matrix, with the sentinel -1.7E+308 in the other half.
    ''' MType 0 halves the diagonal and MType 1 keeps it as stored, so the diagonal is always half
    ''' of what PrintQMatrix shows. Example: QyMod(1,1) = 4 prints 2 here and 4 there under MType 0,
    ''' or 4 here and 8 there under MType 1.
    ''' </summary>
    Private Sub PrintQMatrixTriangle()
        Dim Mymat(,) As Double
        Dim iNumInarray As Integer
        Dim iRow As Integer
        Dim iColumn As Integer

        Dim MatT As New MatrixPrinter.MatPrintType
        MatrixPrinter.ResetPrintType(MatT)
        MatT.Page = ReportSection.Ptt
        ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.0, 3.0, 4.0, 5.0, 6.0, 6.75, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.AddSectionEntry(4, 4, SectionNumber, SectionPrintType)

        MatT.SectionTitle = StringTable.GetString(744543)

        MatT.Dbl = Dbl
        MatT.NumHeaders = 1
        MatT.BoldHeaders = -1
        MatT.UnderlineHeaders = 0
        MatT.CornerText1 = StringTable.GetString(143841)
        MatT.MaxRows = ReportSettings.PageLayout.PageLimit
        MatT.MaxColumns = 6
        MatT.LabelRuler = StyleSlots(4)
        MatT.DataRuler = StyleSlots(4)
        ReportSettings.PageLayout.OutputWidth = 4 + NumRcds
        For iColumn = 1 To 6
            MatT.ColFormat(iColumn) = Labels(1)
        Next
        MatT.MatFormat = 1
        MatT.NumColumns = iNumMaxM
        MatT.NumRows = iNumMaxM
        ReDim ColLabelsN(iNumMaxM)
        ReDim RowLabelsN(iNumMaxM)

        iNumInarray = 0

        For iRow = 1 To iNumMaxM
            RowLabelsN(iRow) = StrRow(iRow)
            ColLabelsN(iRow) = StrRow(iRow)
        Next

        ReDim Mymat(iNumMaxM, iNumMaxM)

        Select Case MType
            Case 0
                ' Cells with row index below column index take QyMod(col, row); after
                ' mirror-filling this matches QyMod(row, col) unless both entries were entered
                ' with different values.
                For iRow = 1 To iNumMaxM
                    For iColumn = 1 To iNumMaxM
                        If iRow = iColumn Then
                            Mymat(iRow, iColumn) = QyMod(iRow, iColumn) / 2
                        ElseIf iRow < iColumn Then
                            Mymat(iRow, iColumn) = QyMod(iColumn, iRow)
                        Else
                            Mymat(iRow, iColumn) = -1.7E+308
                        End If
                    Next
                Next
            Case 1
                For iColumn = 1 To iNumMaxM
                    For iRow = 1 To iNumMaxM
                        If iColumn = iRow Then
                            Mymat(iColumn, iRow) = QyMod(iColumn, iRow)
                        ElseIf iColumn < iRow Then
                            Mymat(iColumn, iRow) = QyMod(iRow, iColumn)
                        Else
                            Mymat(iColumn, iRow) = -1.7E+308  'Missing values below main diagonal
                        End If
                    Next
                Next
        End Select

        'Mymat must be dimensioned from 0 to array size.
        MatrixPrinter.PrintMatrix(0, MatT, Mymat, ColLabelsN, RowLabelsN, StrRow, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ReportPrinter.WriteBlankLine(ReportSection)
        Array.Clear(Mymat, 0, Mymat.Length)
    End Sub

    ''' <summary>
    ''' Prints the constraint coefficients, with the right-hand sides as an extra last column. Two
    ''' passes over MAT: the first counts constraint records and builds their labels, and the second
    ''' fills Mymat with a counter restarted from 0, so labels and rows line up.
    ''' </summary>
    Private Sub PrintConstraintMatrix()
        Dim Mymat(,) As Double
        Dim iNumInarray As Integer
        Dim iRow As Integer
        Dim iColumn As Integer

        Dim MatT As New MatrixPrinter.MatPrintType
        MatrixPrinter.ResetPrintType(MatT)
        MatT.Page = ReportSection.Ptt
        ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.0, 3.0, 4.0, 5.0, 6.0, 6.75, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.AddSectionEntry(4, 4, SectionNumber, SectionPrintType)

        MatT.SectionTitle = StringTable.GetString(743794)

        MatT.Dbl = Dbl
        MatT.NumHeaders = 1
        MatT.BoldHeaders = -1
        MatT.UnderlineHeaders = 0
        MatT.CornerText1 = StringTable.GetString(1116884)
        MatT.MaxRows = ReportSettings.PageLayout.PageLimit
        MatT.MaxColumns = 6
        MatT.LabelRuler = StyleSlots(4)
        MatT.DataRuler = StyleSlots(4)
        ReportSettings.PageLayout.OutputWidth = 4 + NumRcds
        For iColumn = 1 To 6
            MatT.ColFormat(iColumn) = Labels(1)
        Next

        MatT.MatFormat = 1
        MatT.NumColumns = iNumVmin + 1
        MatT.NumRows = NumRcds
        ' ColLabelsN gets one label per constraint record and RowLabelsN gets the decision names
        ' followed by the right-hand-side heading. ColLabelsN is sized to NumRcds before the
        ' constraint count is known.
        ReDim ColLabelsN(NumRcds)
        ReDim RowLabelsN(iNumVmin + 1)
        iNumInarray = 0
        For iRow = 1 To NumRcds
            Select Case MAT(iRow).Constraint
                Case 1, 2, 3
                Case Else : Continue For
            End Select
            iNumInarray = iNumInarray + 1
            ColLabelsN(iNumInarray) = MAT(iRow).sVar & StringTable.GetString(191313) & MAT(iRow).Label
        Next
        ' NumRows is replaced by the actual number of constraint records.
        MatT.NumRows = iNumInarray
        RowLabelsN(iNumVmin + 1) = StringTable.GetString(1116909)
        For iColumn = 1 To iNumVmin
            RowLabelsN(iColumn) = StrRow(iColumn)
        Next
        ReDim Mymat(iNumInarray, iNumVmin + 1)
        iNumInarray = 0
        For iRow = 1 To NumRcds
            With MAT(iRow)
                Select Case .Constraint
                    Case 1, 2, 3
                    Case Else : Continue For
                End Select
                iNumInarray = iNumInarray + 1
                ' Column iNumVmin + 1 holds the right-hand side; with two decision columns,
                ' coefficients fill columns 1 and 2 and the value goes in column 3.
                Mymat(iNumInarray, iNumVmin + 1) = .Value
                For iColumn = 1 To iNumVmin
                    Mymat(iNumInarray, iColumn) = .bVar(iColumn)
                Next
            End With
        Next

        'Mymat must be dimensioned from 0 to array size.
        MatrixPrinter.PrintMatrix(0, MatT, Mymat, ColLabelsN, RowLabelsN, StrRow, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ReportPrinter.WriteBlankLine(ReportSection)
        ' Zeroes the local matrix once printing is finished.
        Array.Clear(Mymat, 0, Mymat.Length)
    End Sub

End Class
End Namespace
