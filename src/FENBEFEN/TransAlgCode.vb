' Solves a transportation problem as an integer linear program and prints its cost and shipment
' matrices. SolveLinearProgram reads its settings from the option table. It then scans the allowed
' records: one record type supplies the row of column totals, and the other adds a cost row with
' its own row total. Unequal grand totals are balanced with a zero-cost slack row or column. Then
' one integer variable per cell and an equality constraint for every row and column go to the
' solver. The two writer methods read the matrices, names and solution left in the class fields,
' so they only give meaningful output after a solve.
Imports Extreme.Mathematics
Imports Extreme.Mathematics.Optimization
Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
Public NotInheritable Class TransAlgCode
    Dim CT6_VarNames() As String
    Dim sc() As String
    ''' <summary>
    ''' Row 0 holds the column totals and column 0 the row totals; rows 1 to NumIDs by columns 1 to
    ''' ConstrNum hold the per-cell costs, which are also the objective coefficients.
    ''' </summary>
    Dim mvarM(,) As Double
    ''' <summary>
    ''' Serves first as a toggle that picks the default label texts, then is reloaded from option 12
    ''' and handed to both matrix printers.
    ''' </summary>
    Dim Dbl As Integer
    Dim Labels(4) As String
    Dim mvarCost() As Double
    Dim ConstrVarList() As Integer
    Dim mvarErrMsg As String
    Dim AnalysisPanel As PanelFrm
    Dim ReportSection As ReportTypes.HeType
    Dim LabelVarNum As Integer = 0
    Dim TypeVarNum As Integer = 0
    Dim TotalVarNum As Integer = 0
    Dim LabelNum As Integer = 0
    Dim TypeNum As Integer = 0
    Dim TotalNum As Integer = 0
    Dim ObjectiveType As Integer
    Dim NumIDs As Integer = 0
    Dim ConstrNum As Integer = 0
    Dim DataStart As Integer
    Dim NumTotalVars As Integer
    Dim SkipFlag As Integer
    Dim RowTotals As Integer
    Dim NumTypeVars As Integer
    Dim NumCols As Integer
    Dim NumLabelVars As Integer = 0
    Dim OptionTable() As ReportTypes.CellRecord
    Dim cellValues() As Object
    Dim MinCost As Double
    Dim RowLabels() As String
    Dim NumRecords As Integer
    Dim LabelTable() As String
    Dim RowKind As Integer
    Dim StyleSlots(9) As ReportTypes.RulerType
    Dim TypeVarList() As Integer
    Dim Pages As Integer
    Dim SectionList(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' Solver values per cell, indexed from 1 like the cost part of mvarM.
    ''' </summary>
    Dim Sol(,) As Double
    Dim LabelVarList() As Integer
    Dim RowNames() As String
    Dim RecordNo() As Integer
    Dim OptStatus As Integer
    Dim IsComputed As Integer
    Dim MoreInfo As String
    Dim TotalVarList() As Integer
    Dim ColTotals() As Double
    Dim CT6_VarType() As Integer
    Dim DefaultDec As Integer
    ''' <summary>
    ''' Slots 1 to ConstrNum describe the cost columns, followed by the total, type and label slots
    ''' whose positions are kept in TotalNum, TypeNum and LabelNum.
    ''' </summary>
    Dim VariableInfos() As DataTypes.ValueType
    ''' <summary>
    ''' Indexed by sheet variable number rather than by slot, so it is sized to the largest variable
    ''' number in use.
    ''' </summary>
    Dim RawValues() As Object

    ''' <summary>
    ''' Stores ctt as the shared option table and trform as the panel for notes and the settings
    ''' report. Input problems end at ErrMsgx with a message box, and runtime errors end at
    ''' errorhandler.
    ''' </summary>
    Friend Sub SolveLinearProgram(ByRef numlines As Integer, ByRef ctt() As ReportTypes.CellRecord, ByRef trform As PanelFrm)

        Dim ConType As ConstraintType
        Dim lp As LinearProgram
        Dim Solution As Vector
        Dim NN As Integer
        Dim nv As Integer
        Dim X2 As Double()
        Dim SumSrcs As Double
        Dim SumDsts As Double
        Dim MoreData As Integer
        Dim NumVars As Integer
        Dim TypeText As String
        Dim ConstrName As String
        Dim i As Integer
        Dim iv As Integer
        Dim jv As Integer

        OptionTable = ctt
        AnalysisPanel = trform
        Call ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        On Error GoTo errorhandler

        DefaultDec = CInt(OptionTable(5).ParagraphValues(0))
        ' Flips the stored value between 0 and 2 on each call. Only this state decides which
        ' default label text is chosen below, because option 12 overwrites it before any output.
        If Dbl = 0 Then
            Dbl = 2
        Else
            Dbl = 0
        End If

        'Row and column labels
        For iv = 1 To 2
            ' Options 6 and 7 set the number formats of the cost and shipment matrices; 0 picks a
            ' default text, and any other value n picks decimal format n - 1.
            MoreData = CInt(OptionTable(iv + 5).ParagraphValues(0))
            Select Case MoreData
                Case Is = 0
                    If Dbl = 2 Then
                        Labels(iv) = StringTable.GetString(180486)
                    Else
                        Labels(iv) = StringTable.GetString(2549)
                    End If
                Case Else
                    Labels(iv) = IndexHelper.GetDecimalFormat(MoreData - 1, 20, True)
            End Select
        Next

        ReDim LabelTable(23)

        'Read variable lists
        SpecParser.ParseIndexList(1, OptionTable(21).ParagraphValues(0), ReportSettings.SheetColumnCount, NumTypeVars, TypeVarList, False, "")
        ' Together with the type list from option 21, these read the cost columns from option 1,
        ' the total column from option 4 and the label column from option 22.
        SpecParser.ParseIndexList(1, OptionTable(1).ParagraphValues(0), ReportSettings.SheetColumnCount, ConstrNum, ConstrVarList, False, "")
        SpecParser.ParseIndexList(1, OptionTable(4).ParagraphValues(0), ReportSettings.SheetColumnCount, NumTotalVars, TotalVarList, False, "")
        SpecParser.ParseIndexList(0, OptionTable(22).ParagraphValues(0), ReportSettings.SheetColumnCount, NumLabelVars, LabelVarList, False, "")

        'Constants
        ObjectiveType = CInt(OptionTable(9).ParagraphValues(0))
        Dbl = CInt(OptionTable(12).ParagraphValues(0))
        ' Requires at least two cost columns and exactly one total and one type column; the label
        ' column is optional and only its first entry is used.
        If ConstrNum < 2 Then
            mvarErrMsg = StringTable.GetString(1311607)
            GoTo ErrMsgx
        ElseIf NumTotalVars <> 1 Then
            mvarErrMsg = StringTable.GetString(1311712)
            GoTo ErrMsgx
        ElseIf NumTypeVars <> 1 Then
            mvarErrMsg = StringTable.GetString(1311801)
            GoTo ErrMsgx
        End If

        TypeVarNum = TypeVarList(1)
        TotalVarNum = TotalVarList(1)
        If NumLabelVars >= 1 Then LabelVarNum = LabelVarList(1)

        ' Slot layout: cost columns, then total, type and label. For example, 4 cost columns give
        ' total slot 5, type slot 6, label slot 7 and NumCols 7.
        NumCols = ConstrNum + 3

        ReDim CT6_VarNames(NumCols)
        ReDim VariableInfos(NumCols)
        ReDim CT6_VarType(NumCols)

        i = 0
        ' NumVars tracks the highest sheet variable number so that RawValues can be indexed
        ' directly by it.
        NumVars = 1
        For iv = 1 To ConstrNum
            i += 1
            CT6_VarType(i) = 13
            With VariableInfos(i)
                .VarNo = ConstrVarList(iv)
                If .VarNo > NumVars Then NumVars = .VarNo
                CT6_VarNames(i) = Trim(CellWriter.GetVariableName(DefaultDec, 0, 0, ConstrVarList(iv)))
            End With
        Next
        i += 1
        CT6_VarType(i) = 9
        With VariableInfos(i)
            .VarNo = TotalVarNum
            TotalNum = i
            If .VarNo > NumVars Then NumVars = .VarNo
            CT6_VarNames(i) = Trim(CellWriter.GetVariableName(DefaultDec, 0, 0, TotalVarNum))
        End With
        i += 1
        CT6_VarType(i) = 10
        With VariableInfos(i)
            .VarNo = TypeVarNum
            TypeNum = i
            If .VarNo > NumVars Then NumVars = .VarNo
            CT6_VarNames(i) = Trim(CellWriter.GetVariableName(DefaultDec, 0, 0, TypeVarNum))
            .InternalType = Enums._InternalType.Text
        End With
        ' The label slot is counted in NumCols even when no label column was chosen.
        i += 1
        CT6_VarType(i) = 11
        If LabelVarNum > 0 Then
            With VariableInfos(i)
                .VarNo = LabelVarNum
                LabelNum = i
                If .VarNo > NumVars Then NumVars = .VarNo
                CT6_VarNames(i) = Trim(CellWriter.GetVariableName(DefaultDec, 0, 0, .VarNo))
                .InternalType = Enums._InternalType.Text
            End With
        End If

        ReDim RawValues(NumVars)
        lp = New LinearProgram

        'Put min. or max. in objective
        Select Case ObjectiveType
            Case Is = 0
                lp.ExtremumType = ExtremumType.Minimum
            Case Is = 1
                lp.ExtremumType = ExtremumType.Maximum
        End Select

        NumRecords = CellWriter.GetRecordCount()
        ReDim RecordNo(NumRecords)
        ' One spare row and column let a slack row or column be added later without resizing;
        ' ReDim zeroes every cell, so slack costs start at 0.
        ReDim mvarM(NumRecords + 1, ConstrNum + 1)
        ReDim mvarCost(ConstrNum + 1)
        ReDim RowNames(NumRecords + 1)

        NumIDs = 0
        SumDsts = 0
        SumSrcs = 0

        'Get Data
        For iv = 1 To NumRecords
            ' Every 1000 records the UI is pumped and a progress note is written.
            If iv Mod 1000 = 0 Then
                Call ProgressReporter.DoEvents()
                NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(iv))
            End If
            If FilterEngine.IsRowAllowed(iv) Then
                CellWriter.ReadRecord(iv, NumCols, VariableInfos, RawValues, SkipFlag)
                ' A record is used only when ReadRecord reports a SkipFlag below NumCols and the
                ' type value is present.
                If SkipFlag < NumCols Then
                    If Not VariableInfos(TypeNum).IsMissing Then
                        Dim Args() As Object = {RawValues(TypeVarNum)}
                        Dim CopyBack() As Boolean = {True}
                        ' The type value passes through a Strings member named by the string
                        ' table; CopyBack lets a changed argument be written back into RawValues.
                        Dim Result As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), Args, Nothing, Nothing, CopyBack)
                        If CopyBack(0) Then RawValues(TypeVarNum) = Args(0)
                        TypeText = Trim(CStr(Result))

                        ' Records whose type text matches neither table string get RowKind -1 and
                        ' contribute nothing.
                        Select Case TypeText
                            Case StringTable.GetString(2549)
                                RowKind = 6
                            Case StringTable.GetString(180486)
                                RowKind = 7
                            Case Else
                                RowKind = -1
                        End Select

                        Select Case RowKind
                            ' This record kind fills row 0, the column totals, and adds them to
                            ' SumSrcs; missing values count as 0.
                            Case 6
                                For jv = 1 To ConstrNum
                                    If Not VariableInfos(jv).IsMissing Then
                                        mvarM(0, jv) = CDbl(RawValues(VariableInfos(jv).VarNo))
                                        SumSrcs += mvarM(0, jv)
                                    Else
                                        mvarM(0, jv) = 0
                                    End If
                                Next
                            Case 7
                                ' Each record of this kind appends one cost row, with its row
                                ' total in column 0 added to SumDsts.
                                NumIDs += 1
                                For jv = 1 To ConstrNum
                                    If Not VariableInfos(jv).IsMissing Then
                                        mvarM(NumIDs, jv) = CDbl(RawValues(VariableInfos(jv).VarNo))
                                    Else
                                        mvarM(NumIDs, jv) = 0
                                    End If
                                Next

                                If VariableInfos(TotalNum).IsMissing = 0 Then
                                    mvarM(NumIDs, 0) = CDbl(RawValues(TotalVarNum))
                                    SumDsts += mvarM(NumIDs, 0)
                                Else
                                    mvarM(NumIDs, 0) = 0
                                End If

                                If LabelVarNum > 0 Then
                                    If VariableInfos(LabelNum).IsMissing = 0 Then
                                        RowNames(NumIDs) = CStr(RawValues(LabelVarNum))
                                    Else
                                        ' Unlabelled rows get a prefix plus the record number, so
                                        ' the numbers follow record positions, not row positions.
                                        RowNames(NumIDs) = StringTable.GetString(148305) & iv.ToString
                                    End If
                                Else
                                    RowNames(NumIDs) = StringTable.GetString(148305) & iv.ToString
                                End If
                        End Select
                    End If
                End If
            End If
        Next iv

        'Check for data
        If NumIDs <= 0 Then
            mvarErrMsg = StringTable.GetString(846253)
            GoTo ErrMsgx
        End If

        'Balance the totals with a slack row or column
        If SumSrcs > SumDsts Then
            NumIDs += 1
            ReDim Preserve RowNames(NumIDs)
            RowNames(NumIDs) = StringTable.GetString(1311878)
            mvarM(NumIDs, 0) = SumSrcs - SumDsts
            For jv = 1 To ConstrNum
                mvarM(NumIDs, jv) = 0
            Next jv
        ElseIf SumSrcs < SumDsts Then
            ' A slack column carrying the shortfall goes into the spare column; its costs are
            ' already 0 from ReDim. The Preserve shortens CT6_VarNames to ConstrNum entries.
            ConstrNum += 1
            ReDim Preserve CT6_VarNames(ConstrNum)
            CT6_VarNames(ConstrNum) = StringTable.GetString(1311878)
            mvarM(0, ConstrNum) = SumDsts - SumSrcs
        End If

        ' Variables are added row by row, so cell (iv, jv) becomes vector index (iv - 1) *
        ' ConstrNum + (jv - 1). With 2 columns, cell (2, 1) is index 2.
        NN = 0
        For iv = 1 To NumIDs
            For jv = 1 To ConstrNum
                NN += 1
                lp.AddIntegerVariable(StringTable.GetString(352848) & NN.ToString, mvarM(iv, jv))
            Next
        Next

        ' Equality constraints force every row and column total to be met exactly, which only
        ' works once the totals are balanced above.
        ConType = ConstraintType.Equal
        nv = NumIDs * ConstrNum
        NN = 0

        ' One constraint per row sums that row's cells. With 4 rows and 2 columns, row 2 sets
        ' indices 2 and 3 to 1 and equals mvarM(2, 0).
        For iv = 1 To NumIDs
            Dim Value As Double()
            ReDim Value(nv - 1)
            For jv = 1 To ConstrNum
                Value((iv - 1) * ConstrNum + (jv - 1)) = 1
            Next jv
            NN += 1
            ConstrName = StringTable.GetString(910327) & NN.ToString
            lp.AddLinearConstraint(ConstrName, Vector.Create(Value), ConType, mvarM(iv, 0))
        Next iv

        ' One constraint per column sums that column's cells and equals the column total in row 0.
        ' NN keeps counting, so constraint names follow on from the row constraints.
        For jv = 1 To ConstrNum
            Dim Value As Double()
            ReDim Value(nv - 1)
            For iv = 1 To NumIDs
                Value((iv - 1) * ConstrNum + (jv - 1)) = 1
            Next iv
            NN += 1
            ConstrName = StringTable.GetString(910327) & NN.ToString
            lp.AddLinearConstraint(ConstrName, Vector.Create(Value), ConType, mvarM(0, jv))
        Next jv

        Solution = lp.Solve()
        MinCost = lp.OptimalValue
        ' The numeric solver status picks the status text shown under the shipment matrix;
        ' statuses 1 and 3 share the same text.
        OptStatus = CInt(lp.Status)

        Select Case OptStatus
            Case 1
                MoreInfo = StringTable.GetString(910334)
            Case 2
                MoreInfo = StringTable.GetString(910379)
            Case 3
                MoreInfo = StringTable.GetString(910334)
            Case 4
                MoreInfo = StringTable.GetString(910502)
            Case 5
                MoreInfo = StringTable.GetString(910545)
            Case Else
                MoreInfo = StringTable.GetString(910592)
        End Select

        'Display solution
        X2 = Solution.ToArray()
        ReDim Sol(NumIDs, ConstrNum)
        ' NN starts at -1 so that the first cell reads X2(0), undoing the index layout used when
        ' the variables were added.
        NN = -1
        For iv = 1 To NumIDs
            For jv = 1 To ConstrNum
                NN += 1
                Sol(iv, jv) = X2(NN)
            Next jv
        Next iv

        Call ReportPrinter.ResetDocument(ReportSection)
        Call ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 2, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
        ReportSection.Ptt.Title = StringTable.GetString(1311889)

        NoteWriter.AppendText(AnalysisPanel.RichTextBox_Notes, StringTable.GetString(798108))

        ReportSettings.PageLayout.PageBreakFlag = 0
        ' Option 14 enables the cost matrix and option 13 the shipment matrix; the cost matrix is
        ' printed first when both are on.
        If OptionTable(14).ParagraphValues(0) <> 0 Then WriteCostMatrix()
        If OptionTable(13).ParagraphValues(0) <> 0 Then WriteShipmentMatrix()
        Call ReportPrinter.ReserveSectionSlots(IsComputed, Pages, SectionList, LabelTable)
        AnalysisPanel.WriteProcSettingsReport(1, ReportSection)
' Shared exit for success and for errors resumed from errorhandler; it refreshes the page display
' before restoring the cursor.
endx0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
errorhandler:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume endx0
' Input errors only restore the cursor and show mvarErrMsg, without refreshing the page display.
ErrMsgx:
        Cursor.Current = Cursors.Default
        MsgBox(mvarErrMsg)

    End Sub

    ''' <summary>
    ''' Prints the cost cells of mvarM with RowNames as row labels and the column names as headers,
    ''' using the cost format Labels(1) for all six format slots.
    ''' </summary>
    Private Sub WriteCostMatrix()

        Dim p1 As MatrixPrinter.MatPrintType
        Dim iv As Integer
        Dim jv As Integer
        Call MatrixPrinter.ResetPrintType(p1)
        p1.Page = ReportSection.Ptt
        Call ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.2, 3.2, 4.2, 5.2, 6.2, 6.95, 0, 1, 1, 1, 1, 1, 1)

        Dim MatLimit1, MatLimit2 As Integer
        MatLimit1 = 4
        MatLimit2 = 4
        Call ReportPrinter.AddSectionEntry(MatLimit1, MatLimit2, Pages, SectionList)
        p1.SectionTitle = StringTable.GetString(1311932)
        p1.Dbl = Dbl
        p1.NumHeaders = 2
        p1.BoldHeaders = True
        p1.UnderlineHeaders = 0
        p1.CornerText1 = ""
        p1.CornerText2 = StringTable.GetString(799228)
        p1.MaxRows = ReportSettings.PageLayout.PageLimit
        p1.MaxColumns = 6
        p1.LabelRuler = StyleSlots(4)
        p1.DataRuler = StyleSlots(4)
        ' The output width grows with the number of rows, for example 4 + 3 = 7 for three cost
        ' rows.
        ReportSettings.PageLayout.OutputWidth = 4 + NumIDs
        For iv = 1 To 6
            p1.ColFormat(iv) = Labels(1)
        Next
        p1.MatFormat = 1
        p1.NumColumns = ConstrNum
        p1.NumRows = NumIDs
        ReDim RowLabels(NumIDs)
        For iv = 1 To NumIDs
            RowLabels(iv) = RowNames(iv)
        Next
        ReDim sc(ConstrNum)
        Dim sc2(ConstrNum) As String
        For jv = 1 To ConstrNum
            sc(jv) = CT6_VarNames(jv)
            sc2(jv) = ""
        Next
        ' Only the first entry of the upper header row carries text; the rest stay blank.
        sc2(1) = StringTable.GetString(1131184)

        iv = 0
        Call MatrixPrinter.PrintMatrix(iv, p1, mvarM, RowLabels, sc2, sc, ReportSection)
        Call ReportPrinter.WriteBlankLine(ReportSection)

    End Sub

    ''' <summary>
    ''' Prints the solver's shipments with an extra margin row and column of totals, followed by the
    ''' optimal objective value and the status text.
    ''' </summary>
    Private Sub WriteShipmentMatrix()

        Dim p2 As MatrixPrinter.MatPrintType
        Dim iv As Integer
        Dim jv As Integer
        Call MatrixPrinter.ResetPrintType(p2)
        p2.Page = ReportSection.Ptt
        Call ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 2.2, 3.2, 4.2, 5.2, 6.2, 6.95, 0, 1, 1, 1, 1, 1, 1)

        Dim MatLimit1, MatLimit2 As Integer
        MatLimit1 = 4
        MatLimit2 = 4
        Call ReportPrinter.AddSectionEntry(MatLimit1, MatLimit2, Pages, SectionList)
        p2.SectionTitle = StringTable.GetString(1311997)
        p2.Dbl = Dbl
        p2.NumHeaders = 2
        p2.BoldHeaders = True
        p2.UnderlineHeaders = 0
        p2.CornerText1 = ""
        p2.CornerText2 = StringTable.GetString(799228)
        p2.MaxRows = ReportSettings.PageLayout.PageLimit
        p2.MaxColumns = 6
        p2.LabelRuler = StyleSlots(4)
        p2.DataRuler = StyleSlots(4)
        ReportSettings.PageLayout.OutputWidth = 4 + NumIDs
        For iv = 1 To 6
            p2.ColFormat(iv) = Labels(2)
        Next
        p2.MatFormat = 1
        p2.NumColumns = ConstrNum + 1
        p2.NumRows = NumIDs + 1
        ReDim RowLabels(NumIDs + 1)
        Dim ii As Integer
        For ii = 1 To NumIDs
            RowLabels(ii) = RowNames(ii)
        Next ii
        RowLabels(NumIDs + 1) = StringTable.GetString(553682)
        ReDim sc(ConstrNum + 1)
        Dim sc2(ConstrNum + 1) As String
        For ii = 1 To ConstrNum
            sc(ii) = CT6_VarNames(ii)
            sc2(ii) = ""
        Next
        sc(ConstrNum + 1) = StringTable.GetString(553682)
        ' Sol3 copies Sol and adds the row totals in the last column, the column totals in the
        ' last row and the sum of all shipments in the corner. For example, shipments 10, 0, 5, 15
        ' have corner sum 30.
        Dim Sol3(NumIDs + 1, ConstrNum + 1) As Double
        Dim SumSol As Double
        SumSol = 0
        For iv = 1 To NumIDs
            For jv = 1 To ConstrNum
                Sol3(iv, jv) = Sol(iv, jv)
                SumSol += Sol(iv, jv)
            Next
        Next
        For iv = 1 To NumIDs
            Sol3(iv, ConstrNum + 1) = mvarM(iv, 0)
        Next
        For jv = 1 To ConstrNum
            Sol3(NumIDs + 1, jv) = mvarM(0, jv)
        Next
        Sol3(NumIDs + 1, ConstrNum + 1) = SumSol
        sc2(1) = StringTable.GetString(1131184)
        iv = 0

        Call MatrixPrinter.PrintMatrix(iv, p2, Sol3, RowLabels, sc2, sc, ReportSection)
        Call ReportPrinter.WriteBlankLine(ReportSection)

        ' MinCost is formatted with the cost-matrix format Labels(1), not the shipment format.
        Call ReportPrinter.WriteCells(StringTable.GetString(1312056), 0, ValueFormatter.FormatValue(MinCost, Labels(1)), 0, ReportSection)
        Call ReportPrinter.WriteBlankLine(ReportSection)
        Call ReportPrinter.WriteCells(StringTable.GetString(1312077) & MoreInfo, 0, ReportSection)
        Call ReportPrinter.WriteBlankLine(ReportSection)

    End Sub

End Class
End Namespace
