' Solves a balanced assignment problem from worksheet data and writes the result into a report.
' SolveAndReport reads the option table and loads each accepted case as a row of costs over the
' chosen variables into A. It then builds a binary linear program with one variable per
' case-variable pair, adds equality constraints so each case and each variable is used once,
' solves it, and copies the 0/1 solution into X. The optional report sections then read the shared
' fields A, X, S1, CaseLabels, OptimalValue and EndMsg, so they can only run after the solve has
' filled them.
#Region "Imports"
Imports Reporting
Imports Extreme.Mathematics
Imports Extreme.Mathematics.Optimization
#End Region

Namespace FENBEFEN
    Public NotInheritable Class AssignmentCode

#Region "Class Level Declarations"
        ''' <summary>
        ''' Display names of the chosen variables, indexed from 1 in listing order; slot NumVar+1
        ''' holds the row-label variable name when one is given.
        ''' </summary>
        Private S1() As String
        Private Headers() As String
        ''' <summary>
        ''' Cost table sized (cases+1, NumVar+1): rows 1..ThisRow hold each case's values, row 0
        ''' holds the right-hand side of each variable's column constraint, and column 0 that of
        ''' each case's row constraint.
        ''' </summary>
        Private A As Double(,)
        Private NumLevels As Integer
        ''' <summary>
        ''' Only slots 1 and 2 are filled; slot 1 is the number format used for every printed cost
        ''' and objective value.
        ''' </summary>
        Private Labels() As String = New String(4) {}
        Private B() As Double
        Private Vars() As Integer
        Private ErrorMsg As String
        Private AnalysisPanel As PanelFrm
        Private ReportSection As ReportTypes.HeType
        ''' <summary>
        ''' Worksheet column of the optional row-label variable; 0 means cases are labelled by their
        ''' worksheet row number.
        ''' </summary>
        Private RowEffectNo As Integer = 0
        Private RowVarNo As Integer = 0
        Private ColVarNo As Integer = 0
        Private Col1EffectNo As Integer = 0
        Private Response As Integer
        Private ThisRow As Integer = 0
        Private NumVar As Integer = 0
        Private PiecewiseCoefNo As Integer
        Private LogisticCoefNo As Integer
        Private SkipFlag As Integer
        Private RowTotals As Integer
        Private CoxCoefNo As Integer
        ''' <summary>
        ''' Count of record slots read per row: the NumVar variables plus the row-label slot.
        ''' </summary>
        Private CVarNo As Integer
        Private NumEffects As Integer = 0
        Private OptionTable() As ReportTypes.CellRecord
        Private cellValues() As Object
        Private OptimalValue As Double
        Private RowLabels() As String
        Private RowNum As Integer
        Private LabelTable() As String
        Private ColFit As Integer
        Private StyleSlots() As ReportTypes.RulerType = New ReportTypes.RulerType(9) {}
        Private DataCoefTitleVarNo() As Integer
        Private SpaceNum As Integer
        Private ColTitleLoc() As ReportTypes.SectionListType = New ReportTypes.SectionListType(1) {}
        ''' <summary>
        ''' Solver result reshaped to (case, variable); a cell equal to 1.0 marks that case as
        ''' assigned to that variable.
        ''' </summary>
        Private X As Double(,)
        Private EV() As Integer
        ''' <summary>
        ''' Label for each accepted case, indexed by ThisRow rather than by worksheet row.
        ''' </summary>
        Private CaseLabels() As String
        Private EC() As Integer
        Private Status As Integer
        Private IsComputed As Integer
        Private EndMsg As String
        Private FormatCodes() As Integer
        Private Weights() As Double
        Private VT() As Integer
        Private LabelType As Integer
        Private VariableInfos() As DataTypes.ValueType
        ''' <summary>
        ''' Values of the current record, indexed by worksheet variable number and sized to the
        ''' highest number in use.
        ''' </summary>
        Private RawValues() As Object

#End Region

#Region "SolveAndReport"
        ''' <summary>
        ''' Reads options from CA, builds and solves the assignment program, then writes the chosen
        ''' report sections onto PanelForm. Input errors show a message box and stop the run before
        ''' any report is written. Runtime errors go through ErrorHandler, which reports them and
        ''' still refreshes the page display.
        ''' </summary>
        Friend Sub SolveAndReport(ByRef VariabType As Integer, ByRef CA() As ReportTypes.CellRecord, ByRef PanelForm As PanelFrm)

            Dim Constraint As ConstraintType
            Dim HiEff As Integer
            Dim CASCntr1 As Integer
            Dim Program As LinearProgram
            Dim VariabCntr1 As Integer
            Dim NumCells As Integer
            Dim Z() As Double
            Dim SumB As Double
            Dim SumS As Double
            Dim LabelOpt As Integer
            Dim I As Integer
            Dim VariabCntr As Integer
            Dim Row As Integer
            Dim YLabel As String
            Dim Col As Integer
            Dim Count As Integer
            Dim Str As String
            Dim C() As Double

            Me.OptionTable = CA
            Me.AnalysisPanel = PanelForm
            ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
            Cursor.Current = Cursors.WaitCursor

            ReportSettings.RulerCounter = 0
            On Error GoTo ErrorHandler

            LabelType = CInt(Me.OptionTable(5).ParagraphValues(0))
            ' NumLevels is flipped here only to choose the label text below; it is overwritten
            ' from option 12 before WriteCostMatrix uses it.
            If NumLevels = 0 Then
                NumLevels = 2
            Else
                NumLevels = 0
            End If
            For I = 1 To 2
                ' Option 6 chooses the number format. The value 0 picks one of two fixed strings
                ' depending on NumLevels, and any other value n asks IndexHelper for a format
                ' built from n-1.
                LabelOpt = CInt(Me.OptionTable(6).ParagraphValues(0))
                Select Case LabelOpt
                    Case 0
                        If NumLevels = 2 Then
                            Labels(I) = StringTable.GetString(180486)
                        Else
                            Labels(I) = StringTable.GetString(2549)
                        End If
                    Case Else
                        Labels(I) = IndexHelper.GetDecimalFormat(LabelOpt - 1, 20, True)
                End Select
            Next
            'Set titles
            ReDim LabelTable(23)

            ' Parses the analysis variable list (option 1) into NumVar and Vars, and the label
            ' variable list (option 22) into NumEffects and EV; both arrays are read from index 1.
            SpecParser.ParseIndexList(1, Me.OptionTable(1).ParagraphValues(0), ReportSettings.SheetColumnCount, NumVar, Vars, False, "")
            SpecParser.ParseIndexList(0, Me.OptionTable(22).ParagraphValues(0), ReportSettings.SheetColumnCount, NumEffects, EV, False, "")

            '-----------------------------------
            'Collect variable numbers
            Response = CInt(Me.OptionTable(9).ParagraphValues(0))
            NumLevels = CInt(Me.OptionTable(12).ParagraphValues(0))

            'Check that there are at least two variables
            If NumVar < 2 Then
                ErrorMsg = StringTable.GetString(910133)

                GoTo ShowError
            End If

            ' Only the first listed label variable is used.
            If NumEffects >= 1 Then
                RowEffectNo = EV(1)
            End If

            ' One extra slot past the variables is reserved for the row label, so the record
            ' reader is given NumVar+1 slots.
            CVarNo = NumVar + 1
            ReDim S1(CVarNo)
            ReDim VariableInfos(CVarNo)
            ReDim VT(CVarNo)

            CASCntr1 = 0
            VariabCntr1 = 1

            ' VariabCntr1 tracks the highest worksheet variable number so that RawValues can be
            ' indexed directly by variable number.
            For VariabCntr = 1 To NumVar
                CASCntr1 = CASCntr1 + 1
                VT(CASCntr1) = 13
                With VariableInfos(CASCntr1)
                    .VarNo = Vars(VariabCntr)
                    If .VarNo > VariabCntr1 Then
                        VariabCntr1 = .VarNo
                    End If
                    S1(CASCntr1) = Trim(CellWriter.GetVariableName(LabelType, 0, 0, Vars(VariabCntr)))
                End With
            Next

            'Collect row label variable
            CASCntr1 = CASCntr1 + 1
            VT(CASCntr1) = 11
            ' The row-label slot is typed as text; without a label variable it keeps only its type
            ' code.
            If RowEffectNo > 0 Then
                With VariableInfos(CASCntr1)
                    .VarNo = RowEffectNo
                    RowVarNo = CASCntr1
                    If .VarNo > VariabCntr1 Then
                        VariabCntr1 = .VarNo
                    End If
                    S1(CASCntr1) = Trim(CellWriter.GetVariableName(LabelType, 0, 0, .VarNo))
                    .InternalType = Enums._InternalType.Text
                End With
            End If

            ReDim RawValues(VariabCntr1)

            'Optimization routine is called here 
            Program = New LinearProgram()

            ' Response 0 minimises the total cost of the assignment and 1 maximises it; any other
            ' value leaves ExtremumType unset here.
            Select Case Response
                Case 0
                    Program.ExtremumType = ExtremumType.Minimum
                Case 1
                    Program.ExtremumType = ExtremumType.Maximum
            End Select

            'Enter cases
            RowNum = CellWriter.GetRowNum()
            ' Index 0 of A gives a spare row and column for constraint right-hand sides.
            ReDim EC(RowNum)
            ReDim A(RowNum + 1, NumVar + 1)
            ReDim B(NumVar + 1)
            ReDim CaseLabels(RowNum + 1)

            HiEff = 0
            ThisRow = 0
            SumS = 0.0
            SumB = 0.0

            ' Each filtered row with usable data becomes one case. Every 1000 rows the UI is
            ' pumped and the row count is noted in the panel.
            For Row = 1 To RowNum
                If Row Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(570922) & Row)
                End If
                If FilterEngine.IsRowAllowed(Row) Then
                    CellWriter.ReadRecord(Row, CVarNo, VariableInfos, RawValues, SkipFlag)
                    ' Rows whose skip count reaches CVarNo are left out.
                    If SkipFlag < CVarNo Then
                        If Not VariableInfos(ColVarNo).IsMissing Then
                            ' YLabel is set to the same string that the second case below matches,
                            ' so ColFit becomes 7 for each row that gets here.
                            YLabel = StringTable.GetString(180486)

                            Select Case YLabel
                                Case StringTable.GetString(2549)
                                    ColFit = 6
                                Case StringTable.GetString(180486)
                                    ColFit = 7
                                Case Else
                                    ColFit = -1
                            End Select

                            Select Case ColFit
                                Case 6
                                    HiEff = 1
                                    For I = 1 To NumVar
                                        If Not VariableInfos(I).IsMissing Then
                                            A(0, I) = RawValues(VariableInfos(I).VarNo)
                                            SumB = SumB + A(0, I)
                                        Else
                                            A(0, I) = 0.0
                                        End If
                                    Next
                                Case 7
                                    ' On the first accepted case, row 0 of A is set to 1 for each
                                    ' variable. This gives every column constraint a right-hand
                                    ' side of 1 and adds NumVar to SumB once.
                                    If HiEff = 0 Then
                                        HiEff = 1
                                        For I = 1 To NumVar
                                            A(0, I) = 1.0
                                            SumB = SumB + 1
                                        Next
                                    End If
                                    ' Missing values enter the cost table as 0. Column 0 of the
                                    ' case row is 1, so its row constraint demands one assignment.
                                    ThisRow = ThisRow + 1
                                    For I = 1 To NumVar
                                        If Not VariableInfos(I).IsMissing Then
                                            A(ThisRow, I) = RawValues(VariableInfos(I).VarNo)
                                        Else
                                            A(ThisRow, I) = 0.0
                                        End If
                                    Next
                                    A(ThisRow, 0) = 1.0
                                    SumS = SumS + 1

                                    ' A case is labelled by the label variable's value. When that
                                    ' value is missing, or no label variable was chosen, it gets a
                                    ' fixed prefix plus the worksheet row number.
                                    If RowEffectNo > 0 Then
                                        If Not VariableInfos(RowVarNo).IsMissing Then
                                            CaseLabels(ThisRow) = CStr(RawValues(RowEffectNo))
                                        Else
                                            CaseLabels(ThisRow) = StringTable.GetString(148305) + Row.ToString
                                        End If
                                    Else
                                        CaseLabels(ThisRow) = StringTable.GetString(148305) + Row.ToString
                                    End If

                            End Select
                        End If
                    End If
                End If
            Next

            'Done entering cases

            If ThisRow <= 0 Then
                ErrorMsg = StringTable.GetString(846253)
                GoTo ShowError
            End If

            ' The problem must be balanced. With 4 variables SumB is 4, so exactly 4 cases must be
            ' accepted; 3 or 5 cases stop the run here.
            If SumB <> SumS Then
                ErrorMsg = StringTable.GetString(910222)
                GoTo ShowError
            End If

            Count = 0

            ' Adds one binary variable per (case, variable) cell in row-major order, using the
            ' cell's value as its objective coefficient; Count numbers them 1 to ThisRow*NumVar.
            For Row = 1 To ThisRow
                For Col = 1 To NumVar
                    Count = Count + 1

                    Program.AddBinaryVariable((StringTable.GetString(352848) + Count.ToString), A(Row, Col))

                Next Col
            Next Row

            Constraint = ConstraintType.EqualTo
            NumCells = ThisRow * NumVar
            Count = 0

            ' One equality per case: its NumVar cells sum to A(Row,0). The index
            ' (Row-1)*NumVar+Col-1 matches the variable order above; with NumVar 3, case 2's cells
            ' are indices 3 to 5.
            For Row = 1 To ThisRow
                ' ReDim clears C so each constraint starts from all zeros.
                ReDim C(NumCells - 1)
                For Col = 1 To NumVar
                    C((Row - 1) * NumVar + Col - 1) = 1.0
                Next Col
                Count = Count + 1
                Str = StringTable.GetString(910327) + Count.ToString
                Program.AddLinearConstraint(Str, Vector.Create(C), Constraint, A(Row, 0))
            Next Row

            ' One equality per variable: the cells of that column across all cases sum to
            ' A(0,Col). Count keeps running from the case constraints, so with 3 cases these are
            ' numbered from 4 and names stay unique.
            For Col = 1 To NumVar
                ReDim C(NumCells - 1)
                For Row = 1 To ThisRow
                    C((Row - 1) * NumVar + Col - 1) = 1.0
                Next Row

                Count = Count + 1
                Str = StringTable.GetString(910327) + Count.ToString
                Program.AddLinearConstraint(Str, Vector.Create(C), Constraint, A(0, Col))

            Next Col

            Dim Results As Vector = Program.Solve()
            OptimalValue = Program.OptimalValue
            Status = CInt(Program.Status)

            ' Maps the solver status code to the message printed at the end of each listing; codes
            ' 1 and 3 share one message.
            Select Case Status
                Case 1
                    EndMsg = StringTable.GetString(910334)
                Case 2
                    EndMsg = StringTable.GetString(910379)
                Case 3
                    EndMsg = StringTable.GetString(910334)
                Case 4
                    EndMsg = StringTable.GetString(910502)
                Case 5
                    EndMsg = StringTable.GetString(910545)
                Case Else
                    EndMsg = StringTable.GetString(910592)
            End Select

            ' Unpacks the flat solution into X(case, variable) in the same row-major order; Count
            ' starts at -1 because Z is zero-based.
            Z = Results.ToArray()
            ReDim X(ThisRow, NumVar)
            Count = -1
            For Row = 1 To ThisRow
                For Col = 1 To NumVar
                    Count = Count + 1
                    X(Row, Col) = Z(Count)
                Next
            Next

            ReportPrinter.ResetDocument(ReportSection)
            ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 2.0, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)

            ReportSection.Ptt.Title = StringTable.GetString(910691)
            NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))

            ReportSettings.PageLayout.PageBreakFlag = 0

            ' Option 14 turns on the cost matrix and option 13 the two assignment listings; both
            ' listings read X, A and CaseLabels.
            If Me.OptionTable(14).ParagraphValues(0) <> 0 Then WriteCostMatrix()
            If Me.OptionTable(13).ParagraphValues(0) <> 0 Then
                ModelDiagnostics()
                PredictedValues()
            End If

            ReportPrinter.ReserveSectionSlots(IsComputed, SpaceNum, ColTitleLoc, LabelTable)

            AnalysisPanel.WriteProcSettingsReport(1, ReportSection)

' Reached after a normal run and also via Resume from ErrorHandler, so in both cases the page is
' refreshed and the cursor restored.
AllDone:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub

ErrorHandler:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume AllDone

' Input errors end here after the message box, without refreshing the page display.
ShowError:
            Cursor.Current = Cursors.Default
            MsgBox(ErrorMsg)

        End Sub

        ''' <summary>
        ''' Lists, for each case in order, the variable the solution assigned to it and that cell's
        ''' cost, then the objective total and the solver status message. The header block is
        ''' rewritten whenever SectCntr is 0. That happens at the start and after each page break,
        ''' which is inserted once PageLimit lines are written, except after the last case.
        ''' </summary>
        Private Sub ModelDiagnostics()

            Dim SectCntr As Integer = 0
            Dim I As Integer
            Dim J As Integer

            ReportSettings.PageLayout.OutputWidth = 5 + ThisRow

            ReportSection.FirstSectionTitle = 1

            'Coefficent estimates------ no need for multiple rows 
            ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 1.8, 4.0, 5.5, 6.0, 6.5, 7.0, 0, 0, 1, 1, 1, 0, 0)

            For I = 1 To ThisRow
                If SectCntr = 0 Then
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                    ReportSection.TitleRuler = StyleSlots(2)
                    ReportPrinter.WriteTitleBlock(ReportSection)
                    ReportPrinter.ApplyTabStops(StyleSlots(2), ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
                    Select Case Response
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(910726), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(556896), 0, StringTable.GetString(910807), 0, StringTable.GetString(893770), 0, ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(910824), 0, StringTable.GetString(910837), 0, StringTable.GetString(846519), 0, ReportSection)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(910846), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(556896), 0, StringTable.GetString(910807), 0, StringTable.GetString(893770), 0, ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(910824), 0, StringTable.GetString(910837), 0, StringTable.GetString(846519), 0, ReportSection)
                    End Select
                    ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                End If
                SectCntr += 1
                ' cellValues is recreated for each case, so a case with no cell equal to 1.0
                ' prints blanks rather than the previous case's assignment.
                ReDim cellValues(5)
                cellValues(1) = CaseLabels(I)
                For J = 1 To NumVar
                    ' Solver values are compared exactly with 1.0; if several cells matched, the
                    ' last one found is printed.
                    If X(I, J) = 1.0 Then
                        cellValues(2) = S1(J)
                        cellValues(3) = ValueFormatter.FormatValue(A(I, J), Labels(1))
                    End If
                Next J

                ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, ReportSection)
                If SectCntr >= ReportSettings.PageLayout.PageLimit And I < ThisRow Then
                    SectCntr = 0
                    ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                End If
            Next I
            ReportPrinter.WriteBlankLine(ReportSection)
            ' Response picks the caption for a minimised or maximised total.
            Select Case Response
                Case 0
                    ReportPrinter.WriteCells(StringTable.GetString(910927), 0, "", 0, ValueFormatter.FormatValue(OptimalValue, Labels(1)), 0, ReportSection)
                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(910952), 0, "", 0, ValueFormatter.FormatValue(OptimalValue, Labels(1)), 0, ReportSection)
            End Select
            ReportPrinter.WriteBlankLine(ReportSection)

            ReportPrinter.WriteCells(StringTable.GetString(910977) + EndMsg, 0, ReportSection)
            ReportPrinter.WriteBlankLine(ReportSection)

        End Sub

        Private Sub PredictedValues()
            Dim SectCntr As Integer = 0
            Dim I As Integer
            Dim J As Integer

            ReportSettings.PageLayout.OutputWidth = 5 + ThisRow

            ReportSection.FirstSectionTitle = 1

            ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 1.8, 4.0, 5.5, 6.0, 6.5, 7.0, 0, 0, 1, 1, 1, 0, 0)
            For I = 1 To NumVar
                If SectCntr = 0 Then
                    NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))
                    ReportSection.TitleRuler = StyleSlots(2)
                    ReportPrinter.WriteTitleBlock(ReportSection)
                    ReportPrinter.ApplyTabStops(StyleSlots(2), ReportSection)
                    ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
                    Select Case Response
                        Case 0
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(911014), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(893770), 0, StringTable.GetString(910807), 0, StringTable.GetString(893770), 0, ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(910837), 0, StringTable.GetString(910824), 0, StringTable.GetString(846519), 0, ReportSection)
                        Case 1
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(911101), 0, ReportSection)
                            ReportPrinter.WriteBlankLine(ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(893770), 0, StringTable.GetString(910807), 0, StringTable.GetString(893770), 0, ReportSection)
                            ReportPrinter.WriteCells(StringTable.GetString(910837), 0, StringTable.GetString(910824), 0, StringTable.GetString(846519), 0, ReportSection)
                    End Select
                    ReportPrinter.ApplyFormatting(ReportSection, 0, 0)
                End If
                SectCntr += 1
                ReDim cellValues(5)
                cellValues(1) = S1(I)
                For J = 1 To ThisRow
                    If X(J, I) = 1.0 Then
                        cellValues(2) = CaseLabels(J)
                        cellValues(3) = ValueFormatter.FormatValue(A(J, I), Labels(1))
                    End If
                Next J

                ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), 0, cellValues(3), 0, ReportSection)
                ' The page-break rule matches ModelDiagnostics, counted over variables instead of
                ' cases.
                If SectCntr >= ReportSettings.PageLayout.PageLimit And I < NumVar Then
                    SectCntr = 0
                    ReportPrinter.InsertPageBreakIfNeeded(ReportSection)
                End If
            Next I
            ReportPrinter.WriteBlankLine(ReportSection)
            Select Case Response
                Case 0
                    ReportPrinter.WriteCells(StringTable.GetString(910927), 0, "", 0, ValueFormatter.FormatValue(OptimalValue, Labels(1)), 0, ReportSection)
                Case 1
                    ReportPrinter.WriteCells(StringTable.GetString(910952), 0, "", 0, ValueFormatter.FormatValue(OptimalValue, Labels(1)), 0, ReportSection)
            End Select
            ReportPrinter.WriteBlankLine(ReportSection)

            ReportPrinter.WriteCells(StringTable.GetString(910977) + EndMsg, 0, ReportSection)
            ReportPrinter.WriteBlankLine(ReportSection)
        End Sub

        ''' <summary>
        ''' Prints the case-by-variable cost table A through MatrixPrinter. Case labels become row
        ''' labels, variable names become column headers, MaxColumns is 6 and MaxRows is the page
        ''' limit.
        ''' </summary>
        Private Sub WriteCostMatrix()
            Dim F As MatrixPrinter.MatPrintType
            Dim ColTitles() As String
            Dim Col As Integer
            Dim I As Integer
            Dim Section As Integer

            Call MatrixPrinter.ResetPrintType(F)
            F.Page = ReportSection.Ptt

            'creates ruler for column title
            ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.2, 3.2, 4.2, 5.2, 6.2, 6.95, 0, 1, 1, 1, 1, 1, 1)

            ' Registers a section entry in ColTitleLoc and SpaceNum, which SolveAndReport later
            ' passes to ReserveSectionSlots.
            ReportPrinter.AddSectionEntry(4, 4, SpaceNum, ColTitleLoc)

            F.SectionTitle = StringTable.GetString(911188) ' matrix title
            ' NumLevels here holds option 12, read after the earlier toggle.
            F.Dbl = NumLevels
            F.NumHeaders = 2
            F.BoldHeaders = True
            F.UnderlineHeaders = 0
            F.CornerText1 = ""
            F.CornerText2 = StringTable.GetString(910824)
            F.MaxRows = ReportSettings.PageLayout.PageLimit
            F.MaxColumns = 6
            F.LabelRuler = StyleSlots(4)
            F.DataRuler = StyleSlots(4)

            ReportSettings.PageLayout.OutputWidth = 4 + ThisRow
            ' Each of the six printable columns uses the same number format as the listings.
            For Col = 1 To 6
                F.ColFormat(Col) = Labels(1)
            Next Col
            F.MatFormat = 1 ' print the original matrix

            F.NumColumns = NumVar
            F.NumRows = ThisRow
            ReDim RowLabels(ThisRow)
            For I = 1 To ThisRow
                RowLabels(I) = CaseLabels(I)
            Next

            ReDim Headers(NumVar)
            ReDim ColTitles(NumVar)

            For I = 1 To NumVar
                Headers(I) = S1(I)
                ColTitles(I) = ""
            Next

            ' Only the first column carries a title; the rest are empty strings.
            ColTitles(1) = StringTable.GetString(911257)

            Section = 0
            Call MatrixPrinter.PrintMatrix(Section, F, A, RowLabels, ColTitles, Headers, ReportSection)

            ReportPrinter.WriteBlankLine(ReportSection)
        End Sub
#End Region

    End Class

End Namespace
