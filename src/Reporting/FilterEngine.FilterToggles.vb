Namespace Reporting
Partial Module FilterEngine


    Public Sub ResetColumnRenderers()

        Dim _
            col,
            varIndex,
            filterIndex,
            filterCol As Integer

        'Kill the icon from non-locking cols
        For col = 1 To ReportSettings.SheetColumnCount
            ' Every header icon is cleared first, so icons for columns that are no longer
            ' transformed or filtered do not linger. The loop is 1-based and header cells are
            ' 0-based, hence col - 1.
            AppContext.ActiveDocument.GridForm.DataSheet.ColumnHeader.Cells(0, col - 1).Renderer = Nothing
        Next

        'First add the echr_trans column icon for transform columns
        With AppContext.ActiveDocument.GridForm
            If .SheetInfo.HasTransforms Then
                For varIndex = 1 To .SheetInfo.VariableCount
                    If .SheetInfo.Variables(varIndex).Kind = ImportModels.TransformKinds.Transformed Then
                        ' Transform icons go on before filter icons, so a transformed column that
                        ' is also filtered ends up with a filter icon. A locked one gets the
                        ' combined icon.
                        AppContext.ActiveDocument.GridForm.DataSheet.ColumnHeader.Cells(0, .SheetInfo.Variables(varIndex).ColumnNumber - 1).Renderer = AppContext.ActiveDocument.GridForm.ECHR_Trans
                    End If
                Next
            End If
        End With

        'now go through the calculated model to identify locked cols.
        'Now add echr_filter for already identified cols...we need to re-do this after delete col or reset.
        With AppContext.ActiveDocument.GridForm
            If .DocumentState.Active = True Then
                If .DocumentState.HasFilter Then
                    ' ColumnNumbers is read from index 1 to ColumnCount and holds 1-based column
                    ' numbers, hence filterCol - 1 below.
                    For filterIndex = 1 To .DocumentState.ParseStates(0).NumVarNamesInMath
                        filterCol = .DocumentState.ParseStates(0).VN(filterIndex)
                        If AppContext.ActiveDocument.GridForm.DataSheet.Columns(filterCol - 1).Locked Then
                            AppContext.ActiveDocument.GridForm.DataSheet.ColumnHeader.Cells(0, filterCol - 1).Renderer = AppContext.ActiveDocument.GridForm.ECHR_TransFilter
                        Else
                            AppContext.ActiveDocument.GridForm.DataSheet.ColumnHeader.Cells(0, filterCol - 1).Renderer = AppContext.ActiveDocument.GridForm.ECHR_Filter
                        End If
                    Next
                End If
            End If
        End With
    End Sub

    Public Function IsColumnInFilterRange(ByVal firstColumn As Integer,
                                          ByVal lastColumn As Integer) As Boolean

        Dim _
            filterCol,
            filterIndex As Integer

        'Checks all the active filter columns to see if any fall within the passed range
        With AppContext.ActiveDocument.GridForm
            ' This looks only at the condition count, not at FilterOn, so it can return True while
            ' the filter is switched off. With no conditions, or no match, the result is False.
            If .DocumentState.Filter.NumConditions > 0 Then
                For filterIndex = 1 To .DocumentState.ParseStates(0).NumVarNamesInMath
                    filterCol = .DocumentState.ParseStates(0).VN(filterIndex)
                    ' Both ends are inclusive: a filter on column 5 matches the range 3 to 5.
                    If filterCol >= firstColumn And filterCol <= lastColumn Then
                        Return True
                    End If
                Next
            End If
        End With
    End Function

    Public Sub SetFilterEnabled(ByVal turnOn As Boolean,
                                Optional ByVal quiet As Boolean = False)

        Dim wasLoaded As Boolean

        wasLoaded = AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag

        With AppContext.ActiveDocument.GridForm
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If turnOn = True Then 'FILTER ON

                ' FilterOn is set first because ResetColumnRenderers below reads it and adds
                ' filter icons only when it is True.
                .DocumentState.Active = True
                AppContext.ActiveDocument.GridForm.MenuFilterOnOff.Checked = True
                AppContext.ActiveDocument.GridForm.Toolbar_Filter.Checked = True

                If .DocumentState.HasFilter Then
                    If quiet = False Then
                        CellWriter.GlobalStatus(StringTable.GetString(1344954), True, True)
                    End If
                    AppContext.ActiveDocument.GridForm.TableLayoutPanel1.SuspendLayout()

                    ResetColumnRenderers()


                    RefreshRowVisibility(True, 1, 1)

                Else
                    If quiet = False Then
                        ClearRowHighlights() 'clear
                    End If
                End If

                AppContext.ActiveDocument.GridForm.Toolbar_NoFlags.Enabled = True
                AppContext.ActiveDocument.GridForm.MenuView_NoFlagCases.Enabled = True

            Else 'FILTER OFF
                ' FilterOn must be False before ClearRowHighlights runs, because that calls
                ' ResetColumnRenderers, which adds filter icons only while FilterOn is True; with
                ' this order the filter icons are dropped.
                .DocumentState.Active = False

                If quiet = False Then
                    ClearRowHighlights() 'clear
                End If

                AppContext.ActiveDocument.GridForm.MenuFilterOnOff.Checked = False
                AppContext.ActiveDocument.GridForm.Toolbar_Filter.Checked = False

                ' Hiding flagged cases is offered only while the filter is on. Turning the filter
                ' off does not unhide rows here.
                AppContext.ActiveDocument.GridForm.Toolbar_NoFlags.Enabled = False
                AppContext.ActiveDocument.GridForm.MenuView_NoFlagCases.Enabled = False

            End If

            UpdateFilterButton()

            ' Only a loaded form marks the document as changed, so switching during load does not
            ' make it dirty.
            If AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = True Then
                .DocumentState.IsDirty = True
            End If

            If quiet = False Then
                CellWriter.GlobalStatus("", True, True) 'Clear the current task.
            End If
            AppContext.ActiveDocument.GridForm.TableLayoutPanel1.ResumeLayout()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


            'Reset the codebook arrow if there is one
            AppContext.ActiveDocument.GridForm.ArrowLook(True) 'can't be busy.

        End With
    End Sub

    Public Sub UpdateFilterButton()

        ' Sets up the toolbar status for the flag values.
        With AppContext.ActiveDocument.GridForm
            If .DocumentState.Active = True Then
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.ForeColor = AppContext.ActiveDocument.GridForm.StatusLabel_Comments.ForeColor

                If .DocumentState.HasFilter Then

                    ' The statement is cut to 40 characters and followed by the included and total
                    ' case counts, such as 120 of 500.
                    AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Text = StringTable.GetString(1344985) & _
                    ProgressReporter.Abbreviate(.DocumentState.Filter.Statement, 40) & _
                    StringTable.GetString(1345016) & .DocumentState.IncludedCount & _
                    StringTable.GetString(1345045) & .DocumentState.EvalData(0).RowTotals & StringTable.GetString(327220)

                Else
                    AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Text = StringTable.GetString(1345070)

                End If

                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Visible = True

            Else
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Text = ""
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Visible = False
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.ForeColor = AppContext.ActiveDocument.GridForm.StatusLabel_Comments.ForeColor
            End If

            ' The error text replaces whatever text was set above. Visibility is left alone, so
            ' while the filter is off the label stays hidden.
            If .DocumentState.Filter.HasError Then
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.Text = StringTable.GetString(1345111) & ProgressReporter.Abbreviate(.DocumentState.Filter.Statement, 40) & StringTable.GetString(327220)
                AppContext.ActiveDocument.GridForm.Label_GrdFrmComments.ForeColor = AppContext.ActiveDocument.GridForm.StatusLabel_FilterApplied.ForeColor

            End If

        End With

    End Sub

    Public Sub ClearRowHighlights()
        'Clears the filter column and leaves the filter flag values.
        'Shows all cases.
        Dim rowIndex,
            caseCount,
            caseIndex As Integer

        Dim defaultColor As Drawing.Color

        CellWriter.GlobalStatus(StringTable.GetString(1345148), True, True)
        AppContext.ActiveDocument.GridForm.TableLayoutPanel1.SuspendLayout()

        'Show all rows
        For rowIndex = 1 To ReportSettings.SheetRowCount
            AppContext.ActiveDocument.GridForm.DataSheet.Rows(rowIndex - 1).Visible = True
        Next

        ResetColumnRenderers()

        'Reset colours and fonts for all cases
        caseCount = AppContext.ActiveDocument.GridForm.DocumentState.EvalData(0).RowTotals
        For caseIndex = 1 To caseCount
            ' Progress is reported every 1000 cases to limit status updates.
            If caseIndex Mod 1000 = 0 Then CellWriter.GlobalStatus(StringTable.GetString(1345195) & caseIndex, False, False)

            AppContext.ActiveDocument.GridForm.DataSheet.Rows(caseIndex - 1).ResetBackColor()
            ' A Tag of True marks a flagged row, and SetRowFilter hides exactly those rows.
            ' Clearing it here keeps a later hide from hiding these rows.
            AppContext.ActiveDocument.GridForm.DataSheet.Rows(caseIndex - 1).Tag = False

            'reset to grid font
            AppContext.ActiveDocument.GridForm.DataSheet.RowHeader.Rows(caseIndex - 1).Font = New Font(AppContext.ActiveDocument.GridForm.TableLayoutPanel1.Font, FontStyle.Regular)
            ' defaultColor is never assigned, so it holds Color.Empty.
            AppContext.ActiveDocument.GridForm.DataSheet.RowHeader.Rows(caseIndex - 1).ForeColor = defaultColor
            AppContext.ActiveDocument.GridForm.DataSheet.Rows(caseIndex - 1).ForeColor = defaultColor

        Next
    End Sub

    Public Sub SetRowFilter(ByVal hideRows As Boolean,
                            Optional ByVal quiet As Boolean = False)

        Dim wasLoaded As Boolean

        Dim rowIndex,
            visibleIndex As Integer

        wasLoaded = AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag

        With AppContext.ActiveDocument.GridForm

            If quiet = False Then
                ' Pending messages are processed only in non-quiet mode.
                ProgressReporter.DoEvents()
            End If

            AppContext.ActiveDocument.GridForm.TableLayoutPanel1.SuspendLayout()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If hideRows = True Then
                .DocumentState.HideFlaggedRows = True

                ' Only rows tagged as flagged are hidden. No row is shown here, so rows that are
                ' already hidden stay hidden.
                For rowIndex = 1 To .DocumentState.EvalData(0).RowCount
                    If AppContext.ActiveDocument.GridForm.DataSheet.Rows(rowIndex - 1).Tag = True Then
                        AppContext.ActiveDocument.GridForm.DataSheet.Rows(rowIndex - 1).Visible = False
                    End If
                Next

                ' This runs after HideFlaggedRows is set to True and the rows are hidden, because
                ' ShowActiveRowIfHidden does nothing unless both hold for the active row.
                ShowActiveRowIfHidden()

                AppContext.ActiveDocument.GridForm.MenuView_NoFlagCases.Checked = True
                AppContext.ActiveDocument.GridForm.Toolbar_NoFlags.Checked = True
                AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = False
                AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = wasLoaded
            Else
                .DocumentState.HideFlaggedRows = False

                For visibleIndex = 1 To ReportSettings.SheetRowCount
                    AppContext.ActiveDocument.GridForm.DataSheet.Rows(visibleIndex - 1).Visible = True
                Next

                AppContext.ActiveDocument.GridForm.MenuView_NoFlagCases.Checked = False
                AppContext.ActiveDocument.GridForm.Toolbar_NoFlags.Checked = False
                AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = False
                AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = wasLoaded

            End If

            ' Only a loaded form marks the document as changed, so hiding or showing rows during
            ' load does not make it dirty.
            If AppContext.ActiveDocument.GridForm.GrdFrmLoadedFlag = True Then
                .DocumentState.IsDirty = True
            End If

            AppContext.ActiveDocument.GridForm.TableLayoutPanel1.ResumeLayout()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        End With
    End Sub

    Public Sub ToggleFilter()
        'Intended to be called from the others column header or toolbar filter modes when cases need
        'to be locked
        'and possibly filtered or re-filtered.
        With AppContext.ActiveDocument.GridForm
            .DocumentState.FilterChanged = True
            ' FilterBusy stays True until the end of this sub, so it covers the whole of
            ' SetFilterEnabled.
            .DocumentState.FilterBusy = True

            If .DocumentState.Active Then
                'turn off the filter and do not change the hiddens
                .DocumentState.Active = False
                SetFilterEnabled(False)

            Else
                'turn on the filter, ignoring the hiddens flag status
                .DocumentState.Active = True
                SetFilterEnabled(True)

            End If

            'had to reset as the filter may have turned on or off... wouldn't have if filter locked by filtered anal
            ReportSettings.CaseGroupMode = 1
            ReportSettings.RedrawCaseGroup = True ' Flag to force redisplay of case group box.
            .DocumentState.FilterBusy = False

        End With
    End Sub

    Public Sub ToggleRowFilter()
        'Intended to be called from the others column header or toolbar filter modes when cases need
        'to be locked
        'and possibly filtered or re-filtered.
        With AppContext.ActiveDocument.GridForm

            If .DocumentState.HideFlaggedRows Then
                'show the flagged rows again
                SetRowFilter(False)

            Else
                'hide the flagged rows
                SetRowFilter(True)

            End If

            'had to reset as the filter may have turned on or off... wouldn't have if filter locked by filtered anal
            ReportSettings.CaseGroupMode = 1
            ReportSettings.RedrawCaseGroup = True ' Flag to force redisplay of case group box.
        End With
    End Sub

    Public Sub ShowActiveRowIfHidden()
        Dim rowIndex As Integer
        'Purpose of sub is to move the current cell off a
        'hidden row.

        With AppContext.ActiveDocument.GridForm.DataSheet

            If AppContext.ActiveDocument.GridForm.DocumentState.HideFlaggedRows = True And .Rows(.ActiveRowIndex).Visible = False Then
                ' The search goes only downward, from the active row to the last row (0-based,
                ' hence the - 1). If no later row is visible, the active cell stays on the hidden
                ' row. For example, with active row 10 hidden, row 11 hidden and row 12 visible,
                ' the cell moves to row 12 in the same column.
                For rowIndex = .ActiveRowIndex To ReportSettings.SheetRowCount - 1
                    If .Rows(rowIndex).Visible Then
                        'if the .row is visible

                        .SetActiveCell(rowIndex, .ActiveColumnIndex)
                        ' The cell state is refreshed once the active cell has moved.
                        AppContext.ActiveDocument.GridForm.RefreshCellState()

                        Exit For

                    End If

                Next

            End If

        End With
    End Sub

End Module
End Namespace
