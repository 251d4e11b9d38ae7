' Reapplies a filter formula to the active grid, restyling each row as included or excluded and
' keeping running included and excluded counts in DocumentState. TryNavigateToRow is the entry
' point after cells change: it may recalculate the changed range, decides whether the change can
' reach the filter, and if so calls RefreshRowVisibility for a partial refresh.
' RefreshRowVisibility walks a row range and calls HighlightRow for each row. HighlightRow
' evaluates the filter and records the outcome in the row's Tag, where True means excluded.
' Counting depends on reading that Tag before and after HighlightRow, so each Tag must still hold
' the row's previous state when a refresh starts.
Namespace Reporting
Partial Module FilterEngine

    ''' <summary>
    ''' With resetCounts True, rows 1 through RowTotals are rescanned and both counts are rebuilt
    ''' from zero. With False, only a clamped fromRow..toRow window plus any newly added rows is
    ''' rescanned, and the counts are adjusted by how each row changed.
    ''' </summary>
    Public Sub RefreshRowVisibility(ByVal resetCounts As Boolean, Optional ByVal fromRow As Integer = 1, Optional ByVal toRow As Integer = 1)
        Dim defaultColor As Color
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim previousTotal As Integer
        Dim excludedNow As Boolean
        Dim excludedBefore As Boolean
        Dim row As Integer
        Dim clearRow As Integer
        Try
            With AppContext.ActiveDocument.GridWindow
                ' Every restyle below happens while layout is suspended; the Finish label and the
                ' Catch block both resume it.
                AppContext.ActiveDocument.GridWindow.SpreadControl.SuspendLayout()
                ' With no filter this falls straight to SetFilterEnabled; with a filter that is
                ' not active, WarnIfStatementSet runs first.
                If .DocumentState.HasFilter Then
                    If .DocumentState.Active Then
                        ' The old total is kept before RowTotals is replaced by the current count,
                        ' so the code can tell rows that already existed from rows that were added
                        ' or removed.
                        previousTotal = .DocumentState.EvalData(0).RowTotals
                        .DocumentState.EvalData(0).RowCount = CellWriter.GetCount()
                        .DocumentState.EvalData(0).RowTotals = .DocumentState.EvalData(0).RowCount
                        If resetCounts Then
                            firstRow = 1
                            lastRow = .DocumentState.EvalData(0).RowTotals
                            .DocumentState.IncludedCount = 0
                            .DocumentState.ExcludedCount = 0
                        Else
                            ' Starting no later than previousTotal + 1 pulls appended rows into
                            ' the scan; for example, previousTotal 50 and fromRow 60 give firstRow
                            ' 51.
                            firstRow = MathHelper.Min(fromRow, previousTotal + 1)
                            ' When rows were added, the scan runs to the new end; otherwise toRow
                            ' is clamped to the total. For example, previousTotal 50, RowTotals 55
                            ' and toRow 10 give lastRow 55.
                            If previousTotal < .DocumentState.EvalData(0).RowTotals Then
                                lastRow = .DocumentState.EvalData(0).RowTotals
                            Else
                                lastRow = MathHelper.Min(toRow, .DocumentState.EvalData(0).RowTotals)
                            End If
                        End If
                        For row = firstRow To lastRow
                            ' The status text gets the row number appended every 1000 rows.
                            If row Mod 1000 = 0 Then CellWriter.ShowStatus(StringTable.GetString(1344907) & row, False, False)
                            ' Grid rows are zero-based, hence row - 1; comparing this Tag with the
                            ' one read after HighlightRow shows whether the row flipped.
                            excludedBefore = AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(row - 1).Tag
                            HighlightRow(row)
                            excludedNow = AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(row - 1).Tag
                            ' A row counts as newly excluded when it flipped, or on any excluded
                            ' row during a rebuild; a row that already existed was counted as
                            ' included before, so that count drops by one.
                            If excludedNow And (Not excludedBefore Or resetCounts) Then
                                .DocumentState.ExcludedCount += 1
                                If Not resetCounts And row <= previousTotal Then
                                    .DocumentState.IncludedCount -= 1
                                End If
                            ElseIf (Not excludedNow) And (excludedBefore Or resetCounts) Then
                                .DocumentState.IncludedCount += 1
                                If Not resetCounts And row <= previousTotal Then
                                    .DocumentState.ExcludedCount -= 1
                                End If
                            ElseIf Not resetCounts And row > previousTotal Then
                                If excludedNow Then
                                    .DocumentState.ExcludedCount += 1
                                Else
                                    .DocumentState.IncludedCount += 1
                                End If
                            End If
                        Next row
                        ShowActiveRowIfHidden()
                        ' This loop runs only when the total shrank. For example, previousTotal 50
                        ' and RowTotals 47 clear rows 48 to 50. In incremental mode each cleared
                        ' row is taken out of the count its Tag placed it in.
                        For clearRow = .DocumentState.EvalData(0).RowTotals + 1 To previousTotal
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(clearRow - 1).ResetBackColor()
                            If Not resetCounts And AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(clearRow - 1).Tag = False Then
                                .DocumentState.IncludedCount -= 1
                            ElseIf Not resetCounts Then
                                .DocumentState.ExcludedCount -= 1
                            End If
                            ' The Tag is reset to False and the normal styling restored, so a row
                            ' that reappears later starts out as included.
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(clearRow - 1).Tag = False
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(clearRow - 1).Font = New Font(AppContext.ActiveDocument.GridWindow.SpreadControl.Font, FontStyle.Regular)
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(clearRow - 1).ForeColor = defaultColor
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(clearRow - 1).ForeColor = defaultColor
                            AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(clearRow - 1).Visible = True
                        Next clearRow
                        ' A successful refresh jumps past SetFilterEnabled, which is reached only
                        ' when there is no filter, the filter is inactive, or an exception
                        ' occurred.
                        GoTo Finish
                    End If
                    WarnIfStatementSet()
                End If
            End With
        Catch ex As Exception
            ' After the fatal error is shown, execution continues past End Try into
            ' SetFilterEnabled and the Finish block.
            AppContext.ActiveDocument.GridWindow.SpreadControl.ResumeLayout()
            StringSplitter.ShowFatalError()
        End Try
        SetFilterEnabled(False, False)
Finish:
        ' Only partial refreshes update the filter button; full rebuilds skip it.
        If Not resetCounts Then UpdateFilterButton()
        AppContext.ActiveDocument.GridWindow.SpreadControl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Evaluates the filter for one row and styles it. A nonzero result marks the row included (Tag
    ''' False, green bold header, visible). Zero marks it excluded (Tag True, grey), and the row is
    ''' hidden only when HideFlaggedRows is set. CurrentRow is stored in EvalData(0) first, and
    ''' every later row access goes through it.
    ''' </summary>
    Public Sub HighlightRow(ByVal row As Integer)
        Dim readCount As Integer
        ' The upper bound is SheetColumnCount, so the array holds SheetColumnCount + 1 slots,
        ' indexed by each variable's VarNo.
        Dim values(ReportSettings.SheetColumnCount) As Object
        Dim varIndex As Integer
        With AppContext.ActiveDocument.GridWindow
            .DocumentState.EvalData(0).CurrentRow = row
            ' When TNumUsedRows is zero, no record is read and the formula is evaluated with
            ' values left unfilled.
            If .DocumentState.EvalData(0).TNumUsedRows > 0 Then
                CellWriter.ReadRecord(.DocumentState.EvalData(0).CurrentRow, .DocumentState.EvalData(0).TNumUsedRows, .DocumentState.EvalData(0).VariableInfos, values, readCount)
                If readCount > 0 Then
                    For varIndex = 1 To .DocumentState.EvalData(0).TNumUsedRows
                        ' Variables flagged as missing are overwritten with -1.7E+308 before
                        ' evaluation; this happens only when the read returned data.
                        If .DocumentState.EvalData(0).VariableInfos(varIndex).IsMissing Then
                            values(.DocumentState.EvalData(0).VariableInfos(varIndex).VarNo) = -1.7E+308
                        End If
                    Next varIndex
                End If
            End If
            FormulaParser.EvaluatePostfix(.DocumentState.ParseStates(0), .DocumentState.EvalData(0), values)
            Dim defaultColor As Color
            ' The result is read as a double, and any nonzero value means the row passes.
            If MathHelper.ReadDouble(.DocumentState.ParseStates(0).Result) <> 0 Then
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).ResetBackColor()
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Tag = False
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).ForeColor = defaultColor
                AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(.DocumentState.EvalData(0).CurrentRow - 1).ForeColor = Color.Green
                AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Font = New Font(AppContext.ActiveDocument.GridWindow.SpreadControl.Font, FontStyle.Bold)
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Visible = True
            Else
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).BackColor = Color.WhiteSmoke
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).ForeColor = Color.Gray
                AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Tag = True
                AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Font = New Font(AppContext.ActiveDocument.GridWindow.SpreadControl.Font, FontStyle.Regular)
                AppContext.ActiveDocument.GridWindow.ActiveSheet.RowHeader.Rows(.DocumentState.EvalData(0).CurrentRow - 1).ForeColor = Color.Gray
                If .DocumentState.HideFlaggedRows Then
                    AppContext.ActiveDocument.GridWindow.ActiveSheet.Rows(.DocumentState.EvalData(0).CurrentRow - 1).Visible = False
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Handles a change to rows fromRow..toRow and columns firstColumn..lastColumn. It returns True
    ''' only when it ran a partial RefreshRowVisibility, and False otherwise.
    ''' </summary>
    Public Function TryNavigateToRow(ByVal fromRow As Integer, ByVal toRow As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer, ByVal skipRecalc As Boolean, ByVal showMessage As Boolean) As Boolean
        Dim changed As Boolean
        Dim rowsChanged As Boolean
        Dim rowsChangedAll As Boolean
        Dim anyChanged As Boolean
        Dim inFilter As Boolean
        Dim column As Integer
        Dim groupIndex As Integer
        Dim entry As Integer
        With AppContext.ActiveDocument.GridWindow
            ' Recalculation runs only when AutoRecalc is on and the caller did not pass
            ' skipRecalc. The silent branch passes False and records its result in changed. The
            ' other branch passes True, records its result in anyChanged, and refreshes results
            ' when something changed.
            If .SheetInfo.AutoRecalc Then
                If Not skipRecalc Then
                    If .SheetInfo.SilentRecalc Then
                        changed = FormulaParser2.RecalculateRange(fromRow, toRow, firstColumn, lastColumn, False)
                        rowsChanged = FormulaParser2.RecalculateRows(fromRow, toRow, False)
                        changed = changed Or rowsChanged
                    Else
                        anyChanged = FormulaParser2.RecalculateRange(fromRow, toRow, firstColumn, lastColumn, True)
                        rowsChangedAll = FormulaParser2.RecalculateRows(fromRow, toRow, True)
                        anyChanged = anyChanged Or rowsChangedAll
                        If anyChanged Then FormulaParser2.RefreshResults(True)
                    End If
                End If
            End If
        End With
        If AppContext.ActiveDocument.GridWindow.DocumentState.HasFilter Then
            With AppContext.ActiveDocument.GridWindow
                If .DocumentState.Active Then
                    ' When toRow reaches or passes the last counted row, the refresh happens
                    ' unconditionally in the Else branch; otherwise the changed columns must touch
                    ' the filter.
                    If toRow < .DocumentState.EvalData(0).RowTotals Then
                        inFilter = IsColumnInFilterRange(firstColumn, lastColumn)
                        ' The group scan runs only after a silent or non-silent recalculation
                        ' that reported a change.
                        If (changed Or anyChanged) And Not inFilter Then
                            ' Each changed column is matched against every group that lists it; if
                            ' that group's TargetColumn falls in the filter range, the change
                            ' reaches the filter indirectly. At the first match, GoTo Found leaves
                            ' all three loops.
                            For column = firstColumn To lastColumn
                                For groupIndex = 1 To AppContext.ActiveDocument.GridWindow.SheetInfo.GroupCount
                                    For entry = 1 To AppContext.ActiveDocument.GridWindow.SheetInfo.Groups(groupIndex).ColumnCount
                                        If (column = AppContext.ActiveDocument.GridWindow.SheetInfo.Groups(groupIndex).Columns(entry)) Then
                                            inFilter = IsColumnInFilterRange(AppContext.ActiveDocument.GridWindow.SheetInfo.Groups(groupIndex).TargetColumn, AppContext.ActiveDocument.GridWindow.SheetInfo.Groups(groupIndex).TargetColumn)
                                            If inFilter Then GoTo Found
                                        End If
                                    Next entry
                                Next groupIndex
                            Next column
                        End If
Found:
                        If inFilter Then
                            If showMessage Then CellWriter.ShowStatus(StringTable.GetString(1344954), False, False)
                            ' Refreshing with resetCounts False adjusts the counts incrementally
                            ' and also updates the filter button.
                            RefreshRowVisibility(False, fromRow, toRow)
                            AppContext.ActiveDocument.GridWindow.SetStatusPanel(1, CellWriter.GetRowSummary())
                            CellWriter.ShowStatus("", False, False)
                            Return True
                        End If
                    Else
                        RefreshRowVisibility(False, fromRow, toRow)
                        AppContext.ActiveDocument.GridWindow.SetStatusPanel(1, CellWriter.GetRowSummary())
                        CellWriter.ShowStatus("", False, False)
                        Return True
                    End If
                End If
            End With
        End If
        ' Reached when there is no filter, the filter is inactive, or the change does not touch
        ' any filter column.
        Return False
    End Function

End Module
End Namespace
