' Turns worksheet cell values into per-parameter thresholds and factor data held in a LayoutCell,
' then runs the statistics for the parameters that apply to a row. PopulateWorksheet fills TStat:
' it scales each parameter's row threshold by the repeat count, stores each factor's row count and
' three coefficient names, and tallies ItemCnt. AppendThresholdNotes reads those thresholds and
' row counts. For each slot that applies, it writes a note, calls ApplyHeader, sets Param and runs
' ComputeStatistics, all on the same TStat. PrepareSampleValues converts TStat's observation
' strings to doubles for BuildOrthogonalPolynomials and picks the conversion by TwoTail, which
' AppendThresholdNotes may set.
Namespace Reporting
Partial Module EigenSolver
    ''' <summary>
    ''' Each block compares a slot's stored threshold with RowPos, so a slot left at zero is skipped
    ''' for any positive RowPos. Matching slots are handled in the written order, not numeric order,
    ''' so notes are appended in that order. Param ends up holding the last slot that matched, or
    ''' the factor value set below. Each note is a string-table text, then RowPos, a separator text,
    ''' then ColPos.
    ''' </summary>
    Public Sub AppendThresholdNotes(ByRef RowPos As Integer, ByRef ColPos As Integer, ByRef Size As Integer, ByRef Index As Integer, ByRef Mode1 As String, ByRef Variable As String, ByRef Variable2 As String, ByRef Factors() As Factors.FactorType, ByRef TStat As LayoutModel.LayoutCell, ByRef HeType As ReportTypes.HeType, ByRef PnlResults As FENBEFEN.PanelFrm)

        With TStat

            ' Param is assigned right before ComputeStatistics so each call sees the slot just
            ' matched; everything else in the shared TStat carries over from the previous block.
            If (.ParamPos(7) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160309) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 7
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(6) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160346) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 6
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(21) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160397) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 21
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(20) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160436) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 20
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(22) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160487) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 22
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(23) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160538) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 23
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(24) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160575) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 24
                ComputeStatistics(TStat, HeType)
            End If

            ' Slots 8 to 19 are not checked here, so a slot 19 threshold set by PopulateWorksheet
            ' produces no note in this method.
            If (.ParamPos(1) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160604) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 1
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(3) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160625) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 3
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(2) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160646) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 2
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(5) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160675) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 5
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(4) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160698) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 4
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(25) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160717) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 25
                ComputeStatistics(TStat, HeType)
            End If
            If (.ParamPos(26) >= RowPos) Then
                NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160764) & RowPos & StringTable.GetString(50054) & ColPos)
                ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)
                TStat.Param = 26
                ComputeStatistics(TStat, HeType)
            End If


            ' The factor block runs only on the first row. FN2 maps the first letter of Variable
            ' to a 1-based factor number: "A" gives 1, and "C" gives 67 - 65 + 1 = 3.
            If (RowPos = 1) Then
                Dim FN2 As Integer = Asc(Variable) - Asc("A") + 1
                ' A factor with no recorded rows is skipped, which leaves PMainPos, ValueVars and
                ' TwoTail untouched.
                If (.RowCnt(FN2) > 0) Then
                    NoteWriter.AppendText(PnlResults.RichTextBox_Notes, StringTable.GetString(1160827) & RowPos & StringTable.GetString(50054) & ColPos)
                    .PMainPos = 10
                    ' The factor's three coefficient names are copied into ValueVars before
                    ' ApplyHeader runs.
                    .ValueVars(1) = .CoefNames(FN2, 1)
                    .ValueVars(2) = .CoefNames(FN2, 2)
                    .ValueVars(3) = .CoefNames(FN2, 3)

                    ApplyHeader(Size, Index, Mode1, Variable, Variable2, TStat)

                    ' A text-typed factor sets TwoTail to 1, which makes PrepareSampleValues read
                    ' observations with ReadDouble; otherwise TwoTail keeps its earlier value.
                    If (Factors(FN2).Var.DataType = DataTypes.DataKind.Text) Then
                        .TwoTail = 1
                    End If

                    ' Param comes from the factor's row count: RowCnt 3 gives 8 + 3 - 1 = 10, and
                    ' RowCnt 1 gives 8.
                    .Param = 8 + .RowCnt(FN2) - 1
                    ComputeStatistics(TStat, HeType)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds an array of observation doubles indexed from 1 and passes it to
    ''' BuildOrthogonalPolynomials together with TStat's polynomial degree, powers and matrix.
    ''' </summary>
    Public Sub PrepareSampleValues(ByRef TStat As LayoutModel.LayoutCell)
        Dim AllNum As Integer = SpecParser.AllNumeric(TStat.ObsCnt, TStat.ObsValues)
        Dim j As Integer
        ' ObsCnt is the upper bound, so the array has ObsCnt + 1 elements; element 0 is never
        ' filled and stays 0.
        Dim MyObs(TStat.ObsCnt) As Double

        For j = 1 To TStat.ObsCnt
            ' With TwoTail 0, values are parsed only when AllNumeric returned 1; otherwise each
            ' observation is replaced by its position, so three labels become 1, 2 and 3. Any
            ' nonzero TwoTail reads every value with ReadDouble instead.
            If (TStat.TwoTail = 0) Then
                If (AllNum = 1) Then
                    MyObs(j) = MathHelper.ParseDouble(TStat.ObsValues(j))
                Else
                    MyObs(j) = j
                End If
            Else
                MyObs(j) = MathHelper.ReadDouble(TStat.ObsValues(j))
            End If
        Next

        ModelUtilities2.BuildOrthogonalPolynomials(TStat.ObsCnt, TStat.PolyDegree, TStat.PolyPowers, MyObs, TStat.PolyMatrix)
    End Sub

    ''' <summary>
    ''' Loads TStat from the cell array. Parameters, level, format and repeat count come from row
    ''' indices supplied by the caller, while factor data come from fixed cell positions chosen by
    ''' FactorCnt.
    ''' </summary>
    Public Sub PopulateWorksheet(ByRef Param25Row As Integer, ByRef Param24Row As Integer, ByRef FormatRow As Integer, ByRef Decimals As Integer, ByRef LevelRow As Integer, ByRef FactorCnt As Integer, ByRef RepeatRow As Integer, ByRef Param7Row As Integer, ByRef Param6Row As Integer, ByRef Param1Row As Integer, ByRef Param21Row As Integer, ByRef Param20Row As Integer, ByRef Param22Row As Integer, ByRef Param23Row As Integer, ByRef Param3Row As Integer, ByRef Param2Row As Integer, ByRef Param5Row As Integer, ByRef Param4Row As Integer, ByRef Param19Row As Integer, ByRef Param26Row As Integer, ByRef Cells() As ReportTypes.CellRecord, ByRef TStat As LayoutModel.LayoutCell)
        Dim Idx, SubIdx, FactorNo, ValCnt As Integer

        TStat.Level = MathHelper.ReadDouble(Cells(LevelRow).ParagraphValues(0))
        TStat.ColCnt = 17
        TStat.ParamCnt = 26
        ' ReDim without Preserve resets ParamPos to zeros for indices 0 to 26. Slots not assigned
        ' below (8 to 18, and 19 or 26 when their rows are absent) therefore stay zero.
        ReDim TStat.ParamPos(TStat.ParamCnt)

        ' RepeatCnt is the stored value plus one, so 2 gives 3; a RepeatRow of zero or less means
        ' a single repetition.
        If (RepeatRow > 0) Then
            TStat.RepeatCnt = CInt(Cells(RepeatRow).ParagraphValues(0) + 1)
        Else
            TStat.RepeatCnt = 1
        End If

        ' Each threshold is the cell value times RepeatCnt, rounded by CInt; a value of 4 with
        ' RepeatCnt 3 gives 12.
        TStat.ParamPos(7) = CInt(Cells(Param7Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(6) = CInt(Cells(Param6Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(1) = CInt(Cells(Param1Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(21) = CInt(Cells(Param21Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(20) = CInt(Cells(Param20Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(22) = CInt(Cells(Param22Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(23) = CInt(Cells(Param23Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(24) = CInt(Cells(Param24Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(25) = CInt(Cells(Param25Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(3) = CInt(Cells(Param3Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(2) = CInt(Cells(Param2Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(5) = CInt(Cells(Param5Row).ParagraphValues(0) * TStat.RepeatCnt)
        TStat.ParamPos(4) = CInt(Cells(Param4Row).ParagraphValues(0) * TStat.RepeatCnt)

        ' Slots 19 and 26 are optional and, unlike the others, are not multiplied by RepeatCnt.
        If (Param19Row > 0) Then
            TStat.ParamPos(19) = CInt(Cells(Param19Row).ParagraphValues(0))
        End If
        If (Param26Row > 0) Then
            TStat.ParamPos(26) = CInt(Cells(Param26Row).ParagraphValues(0))
        End If

        ' ItemCnt starts as the number of nonzero slots from 1 to 26; the factor code then adds
        ' one for each factor with a nonzero row count.
        TStat.ItemCnt = 0
        For Idx = 1 To TStat.ParamCnt
            If (TStat.ParamPos(Idx) <> 0) Then
                TStat.ItemCnt = TStat.ItemCnt + 1
            End If
        Next

        TStat.Decimals = Decimals
        TStat.LevelText = ValueFormatter.GetFormat(Cells(FormatRow).ParagraphValues(0), Decimals)

        ' Only FactorCnt values 1, 7 and 10 read factor data; any other value leaves RowCnt,
        ' CoefNames and the factor part of ItemCnt unchanged.
        Select Case FactorCnt
            Case 1
                ' A single factor reads its row count from cell 4 and its coefficient names from
                ' cells 5 to 7, without changing ItemCnt here.
                TStat.RowCnt(1) = CInt(Cells(4).ParagraphValues(0))
                TStat.CoefNames(1, 1) = CStr(Cells(5).ParagraphValues(0))
                TStat.CoefNames(1, 2) = CStr(Cells(6).ParagraphValues(0))
                TStat.CoefNames(1, 3) = CStr(Cells(7).ParagraphValues(0))
            Case 7
                ' FactorNo counts only candidates whose value cell, at (Idx - 1) * 3 + 2, yields a
                ' positive count, so stored factors are packed without gaps. Candidate 4 takes a
                ' number, but its row count and names are not read, so that slot keeps its earlier
                ' contents.
                FactorNo = 0
                For Idx = 1 To 7
                    ValCnt = SpecParser.ReadFirstValue(0, Cells((Idx - 1) * 3 + 2).ParagraphValues(0))
                    If (ValCnt > 0) Then
                        FactorNo = FactorNo + 1
                        If (Idx <> 4) Then
                            ' Candidate 2, for example, reads its row count from cell 7 and its
                            ' names from cells 38, 39 and 40.
                            TStat.RowCnt(FactorNo) = CInt(Cells(Idx * 3 + 1).ParagraphValues(0))
                            If (TStat.RowCnt(FactorNo) <> 0) Then
                                TStat.ItemCnt = TStat.ItemCnt + 1
                            End If
                            For SubIdx = 1 To 3
                                TStat.CoefNames(FactorNo, SubIdx) = CStr(Cells(Idx * 4 + 29 + SubIdx).ParagraphValues(0))
                            Next
                        End If
                    End If
                Next
            ' All ten factors are read without any check, using the same cell layout; factor 10
            ' uses cell 31 for its row count and cells 70 to 72 for its names.
            Case 10
                For Idx = 1 To FactorCnt
                    TStat.RowCnt(Idx) = CInt(Cells(Idx * 3 + 1).ParagraphValues(0))
                    If (TStat.RowCnt(Idx) <> 0) Then
                        TStat.ItemCnt = TStat.ItemCnt + 1
                    End If
                    For SubIdx = 1 To 3
                        TStat.CoefNames(Idx, SubIdx) = CStr(Cells(Idx * 4 + 29 + SubIdx).ParagraphValues(0))
                    Next
                Next
        End Select

        ' This counts the single factor of case 1 when its row count is nonzero, which the branch
        ' above did not count. Cases 7 and 10 already counted their factors.
        For Idx = 1 To FactorCnt
            If (FactorCnt = 1 AndAlso TStat.RowCnt(Idx) <> 0) Then
                TStat.ItemCnt = TStat.ItemCnt + 1
            End If
        Next
    End Sub

End Module
End Namespace
