' Validates a report's filter before it is applied. Each condition's text and the combined
' statement are rebuilt, the statement is run through the formula parser, and the variables it
' references are recorded in a single evaluation slot. If the combined statement fails, each
' condition is reparsed on its own so the failing ones can be flagged, their grid cells turned
' red, and a message assembled from string-table text. ColorConditionCells serves both paths:
' first it clears every error color, then it sets each condition's color. RunValidation calls the
' validator and enables the filter or prompts to save, depending on the result and the document
' state.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module FilterEngine

#Region "  Validate the filter conditions."

  ''' <summary>
  '''   Parses the filter statement and its conditions, marks the conditions that are in error and reports them.
  ''' </summary>
  ''' <param name="TestOnlyFlag">When True the filter statement is not parsed.</param>
  ''' <param name="ShowPromptFlag">When True an error message is shown.</param>
  ''' <returns>True when the filter statement parsed without error.</returns>
  Public Function ValidateConditions(Optional ByVal TestOnlyFlag As Boolean = False,
                                     Optional ByVal ShowPromptFlag As Boolean = True) As Boolean

    ' Set only by the Catch block; it makes ParseError skip reparsing each condition and report
    ' the exception message instead.
    Dim ExceptionFlag As Boolean
    Dim DuplicateFlag As Boolean
    Dim ErrorMessage As String
    Dim ErrorPointerFlag As Boolean
    Dim ErrorCount As Integer
    Dim InitArraySize As Integer
    Dim VNum() As Integer
    Dim Msg As String


    '  Set the initial array size limit for the new rows.  This is
    '  designed to save time by avoiding numerous array increases.
    ' ---------------------------------------------------------------
    InitArraySize = 100

    ' The ParseError and ExitPoint labels sit inside this With block, so their leading dots still
    ' refer to the same grid form after a GoTo.
    With AppContext.ActiveDocument.GetGridForm()

      Try

        If ReportSettings.ParserLoadCount = 0 Then
          FormulaParser2.Initialize()
        End If

        '   Set the cursor to an hour glass
        ' ------------------------------------
        Cursor.Current = Cursors.WaitCursor

        ReportSettings.RulerCounter = 0

        ' The filter strings are rebuilt when they have not been built yet, and on every call
        ' while a script runs.
        If Not .DocumentState.FilterBuilt _
          Or AppContext.ActiveDocument.GetGridForm().ScriptRunning Then
          BuildFilterStrings(.DocumentState.Filter)
        End If

        '   Reset all error colors before we begin.
        ' ------------------------------------------------------
        ColorConditionCells(-1, False)

        ' This is cleared before parsing and set back to True only at the end of ParseError.
        .DocumentState.Filter.HasError = False

        ' With no conditions, or in test-only mode, nothing is parsed and the Else branch leaves
        ' IStart at 0, so the function returns False without a prompt.
        If .DocumentState.Filter.NumConditions > 0 _
          And Not TestOnlyFlag Then

          ' One parse state and one eval slot are used throughout, and VariableInfos starts with
          ' InitArraySize+1 entries (indices 0 to 100).
          ReDim .DocumentState.ParseStates(0)

          ReDim .DocumentState.EvalData(0)

          ReDim .DocumentState.EvalData(0).VariableInfos(InitArraySize)

          .DocumentState.EvalData(0).ChunkSize = 500
          .DocumentState.EvalData(0).IStart = 0

          .DocumentState.EvalData(0).RowCount = CellWriter.GetCount()
          .DocumentState.EvalData(0).RowTotals = .DocumentState.EvalData(0).RowCount
          .DocumentState.ParseStates(0).ErrorMessage = ""
          .DocumentState.ParseStates(0).PointerPos = 0

          If .DocumentState.Filter.NumConditions > 0 Then
            ' Each condition's string is regenerated in standard format before BuildStatement
            ' runs, so the strings reparsed at ParseError match the current conditions.
            For i As Integer = 1 To .DocumentState.Filter.NumConditions
              .DocumentState.Filter.Conditions(i).ConditionString = ConditionToString(.DocumentState.Filter.Conditions(i), ImportModels.ConditionFormat.Standard)
            Next i
            BuildStatement(.DocumentState.Filter)
          End If

          .DocumentState.ParseStates(0).Statement = FormulaParser.FunctionCallRemove_OpenPos(.DocumentState.Filter.Statement)


          ' An empty statement skips parsing and sets IStart to 0, which fails validation without
          ' any message.
          If .DocumentState.ParseStates(0).Statement <> "" Then
            '         Make sure the incoming expression parses correctly.
            ' -------------------------------------------------------------------------------------------
            FormulaParser.ParseFormula(.DocumentState.ParseStates(0), .DocumentState.EvalData(0))

            ' A parse counts as failed if it leaves an error message or a nonzero pointer
            ' position; the pointer case later selects a different hint in the prompt.
            If Len(.DocumentState.ParseStates(0).ErrorMessage) > 0 _
              Or .DocumentState.ParseStates(0).PointerPos <> 0 Then
              GoTo ParseError
            End If

            ' Growth is sized to the actual need plus slack: with 90 used rows and 20 variables,
            ' 110 exceeds 100, so the array becomes 100+90+20+50 = 260.
            If (.DocumentState.EvalData(0).TNumUsedRows + .DocumentState.ParseStates(0).NumVarNamesInMath) > InitArraySize Then
              InitArraySize = InitArraySize + .DocumentState.EvalData(0).TNumUsedRows + .DocumentState.ParseStates(0).NumVarNamesInMath + 50

              ReDim Preserve .DocumentState.EvalData(0).VariableInfos(InitArraySize)

            End If

            ' Each variable the statement references is appended after the rows already in use, in
            ' 1-based slots, and typed as text-or-numeric.
            For j As Integer = 1 To .DocumentState.ParseStates(0).NumVarNamesInMath

              .DocumentState.EvalData(0).TNumUsedRows = .DocumentState.EvalData(0).TNumUsedRows + 1

              .DocumentState.EvalData(0).VariableInfos(.DocumentState.EvalData(0).TNumUsedRows).VarNo = .DocumentState.ParseStates(0).VN(j)

              .DocumentState.EvalData(0).VariableInfos(.DocumentState.EvalData(0).TNumUsedRows).InternalType = _InternalType.TextOrNumeric
            Next j

            ' This trims the array to exactly TNumUsedRows+1 entries; when no rows are used, the
            ' initial buffer is kept.
            If .DocumentState.EvalData(0).TNumUsedRows > 0 _
              Then
              ReDim Preserve .DocumentState.EvalData(0).VariableInfos(.DocumentState.EvalData(0).TNumUsedRows)
            End If

            If .DocumentState.EvalData(0).RowTotals <= 0 _
              Then
              .DocumentState.EvalData(0).RowTotals = .DocumentState.EvalData(0).RowCount
            End If

            ' IStart of 1 marks success, and ExitPoint turns it into the return value.
            .DocumentState.EvalData(0).IStart = 1
          Else
            .DocumentState.EvalData(0).IStart = 0
          End If


        Else
          .DocumentState.EvalData(0).TNumUsedRows = 0
          .DocumentState.EvalData(0).IStart = 0
        End If

        Cursor.Current = Cursors.Default

      Catch ex As Exception
        Cursor.Current = Cursors.Default
        ExceptionFlag = True
        ' Any exception is handled as a failed parse, with its message carried into the prompt.
        .DocumentState.ParseStates(0).ErrorMessage = ex.Message
        .DocumentState.EvalData(0).IStart = 0
        GoTo ParseError
      End Try

ExitPoint:
      ' Success and failure both end here; failure arrives through the GoTo at the end of
      ' ParseError.
      .DocumentState.IsValid = .DocumentState.EvalData(0).IStart > 0
      Return .DocumentState.IsValid

ParseError:
      ' VNum(i) holds condition i's variable index (1-based) so that conditions on the same
      ' variable can be matched.
      ReDim VNum(.DocumentState.Filter.NumConditions)

      If Not ExceptionFlag Then
        For CondIdx As Integer = 1 To .DocumentState.Filter.NumConditions

          ' All advanced conditions share index 0, which ColorConditionCells maps to the single
          ' cell at row 9, column 0.
          If .DocumentState.Filter.Conditions(CondIdx).ConditionType = ImportModels.ConditionKind.Advanced Then
            VNum(CondIdx) = 0
          Else
            VNum(CondIdx) = FindVariableIndex(.DocumentState.Filter.Conditions(CondIdx).VarName)
          End If

          .DocumentState.Filter.Conditions(CondIdx).HasError = False
          .DocumentState.ParseStates(0).ErrorMessage = ""
          .DocumentState.ParseStates(0).PointerPos = 0
          ' Each condition is parsed alone, reusing the same parse state and eval slot, to find
          ' which ones fail.
          .DocumentState.ParseStates(0).Statement = FormulaParser.FunctionCallRemove_OpenPos(.DocumentState.Filter.Conditions(CondIdx).ConditionString)

          If .DocumentState.ParseStates(0).Statement <> "" Then
            FormulaParser.ParseFormula(.DocumentState.ParseStates(0), .DocumentState.EvalData(0))

            If Len(.DocumentState.ParseStates(0).ErrorMessage) > 0 _
              Or .DocumentState.ParseStates(0).PointerPos <> 0 Then

              .DocumentState.Filter.Conditions(CondIdx).HasError = True
              ErrorCount = ErrorCount + 1

              If ErrorMessage = "" Then
                ' Failures are numbered in order, for example "1" + separator + message, and later
                ' ones are appended after a second string-table separator.
                ErrorMessage = CStr(ErrorCount) + StringTable.GetString(475019) + .DocumentState.ParseStates(0).ErrorMessage
              Else
                ErrorMessage = ErrorMessage + StringTable.GetString(196649) + CStr(ErrorCount) + StringTable.GetString(475019) + .DocumentState.ParseStates(0).ErrorMessage
              End If

              If .DocumentState.ParseStates(0).PointerPos <> 0 Then
                ErrorPointerFlag = True
              End If
            End If
          End If

          '     Keep the error color of an earlier condition on the same variable.
          ' ---------------------------------------------------------------------------
          DuplicateFlag = False
          ' If conditions 1 and 3 use the same variable and condition 1 failed, condition 3 does
          ' not repaint it, so a later passing condition cannot clear the earlier red.
          For PrevIdx As Integer = 1 To CondIdx - 1
            If VNum(CondIdx) = VNum(PrevIdx) AndAlso .DocumentState.Filter.Conditions(PrevIdx).HasError Then
              DuplicateFlag = True
              Exit For
            End If
          Next PrevIdx

          If Not DuplicateFlag Then
            ColorConditionCells(VNum(CondIdx), .DocumentState.Filter.Conditions(CondIdx).HasError)
          End If
        Next CondIdx
      Else
        ErrorMessage = .DocumentState.ParseStates(0).ErrorMessage
      End If

      Cursor.Current = Cursors.Default

      ' The prompt is skipped while a script runs or when ShowPromptFlag is False; its opening
      ' text differs while a file is loading.
      If Not AppContext.ActiveDocument.GetGridForm().ScriptRunning And ShowPromptFlag Then
        If Not AppContext.ActiveDocument.GetGridForm().FileLoading Then
          Msg = StringTable.GetString(1343093)
        Else
          Msg = StringTable.GetString(1343194)
        End If
        Msg = Msg + StringTable.GetString(1343324) + .DocumentState.Filter.Statement + StringTable.GetString(196811)
        Msg += StringTable.GetString(1343345)
        ' A pointer error adds a fixed hint instead of the collected messages; with neither, a
        ' default line is used.
        If ErrorPointerFlag Then
          Msg += StringTable.GetString(1343366)
        ElseIf ErrorMessage <> "" Then
          Msg = Msg + ErrorMessage + StringTable.GetString(196811)
        Else
          Msg += StringTable.GetString(1343455)
        End If
        Msg += StringTable.GetString(1343580)
        Msg += StringTable.GetString(1343683)
        Msg += StringTable.GetString(1343772)
        Msg += StringTable.GetString(1343871)
        MessageBox.Show(Msg, StringTable.GetString(1343910), MessageBoxButtons.OK, MessageBoxIcon.Hand)
        ' The variable info panel is opened after the message if it is not already showing.
        If Not AppContext.ActiveDocument.GetGridForm().VarInfoShowingFlag Then
          AppContext.ActiveDocument.GetGridForm().ShowVarInfo()
        End If
      End If

      ' This forces a False result through ExitPoint and marks the whole filter as in error.
      .DocumentState.EvalData(0).IStart = 0
      .DocumentState.Filter.HasError = True

      GoTo ExitPoint
    End With

  End Function

  ''' <summary>
  ''' A negative idx clears every error color, 0 colors the advanced-condition cell, and a positive
  ''' idx colors that variable's column in row 8.
  ''' </summary>
  Public Sub ColorConditionCells(idx As Integer, ErrorFlag As Boolean)

    '     Prevent a loop, clear this flag while the colors change.
    ' -----------------------------------------------------------------------------------
    Dim Saveit As Boolean = AppContext.ActiveDocument.GetGridForm().GrdFrmLoadedFlag
    AppContext.ActiveDocument.GetGridForm().GrdFrmLoadedFlag = False

    ' DefaultColor is never assigned, so it holds the default Color value, and that value is what
    ' a reset writes.
    Dim xSetColor As Color, DefaultColor As Color

    '     Index less than 0 means reset all error colors to default.
    ' ------------------------------------------------------------------
    If idx < 0 Then

      ' The transposed sheet swaps indices, so output cell (9,0) corresponds to transposed cell
      ' (0,9).
      AppContext.ActiveDocument.GetGridForm().GetOutputSheet().Cells(9, 0).ForeColor = DefaultColor
      AppContext.ActiveDocument.GetGridForm().GetTransposedSheet().Cells(0, 9).ForeColor = DefaultColor

      ' Row 8 is cleared across columns 0 to SheetColumnCount-1 on both sheets.
      AppContext.ActiveDocument.GetGridForm().GetOutputSheet().Cells(8, 0, 8, ReportSettings.SheetColumnCount - 1).ForeColor = DefaultColor
      AppContext.ActiveDocument.GetGridForm().GetTransposedSheet().Cells(0, 8, ReportSettings.SheetColumnCount - 1, 8).ForeColor = DefaultColor

    Else

      '        We are given a column reference that tells us
      '        whether or not to change the conditions' error status.
      ' --------------------------------------------------------------------------------
      If ErrorFlag Then
        xSetColor = Color.Red
      Else
        xSetColor = DefaultColor
      End If

      If idx > 0 Then
        ' Variable indexes are 1-based while columns start at 0: idx 3 colors output cell (8,2)
        ' and transposed cell (2,8).
        AppContext.ActiveDocument.GetGridForm().GetOutputSheet().Cells(8, idx - 1).ForeColor = xSetColor
        AppContext.ActiveDocument.GetGridForm().GetTransposedSheet().Cells(idx - 1, 8).ForeColor = xSetColor

      Else

        AppContext.ActiveDocument.GetGridForm().GetOutputSheet().Cells(9, 0).ForeColor = xSetColor
        AppContext.ActiveDocument.GetGridForm().GetTransposedSheet().Cells(0, 9).ForeColor = xSetColor

      End If

    End If

    '     Restore the flag.
    ' ------------------------------------------------------------------------------
    AppContext.ActiveDocument.GetGridForm().GrdFrmLoadedFlag = Saveit

  End Sub

  ''' <summary>
  ''' Validates with the prompt enabled. On success the filter is enabled directly when the document
  ''' is active, the filter is unchanged, or the mode is 1; otherwise the user is asked to save, and
  ''' the command is recorded in either case. On failure the filter's enabled state follows
  ''' DocumentState.Active.
  ''' </summary>
  Public Sub RunValidation()

    If ValidateConditions(False, True) Then
      If AppContext.ActiveDocument.GetGridForm().DocumentState.Active _
        Or Not AppContext.ActiveDocument.GetGridForm().DocumentState.FilterChanged _
        Or ReportSettings.DocumentInfo.Mode = 1 Then
        SetFilterEnabled(True, False)
      Else
        PromptSaveChanges()
      End If
      CommandDispatcher.RecordCommand(5020)
    Else
      SetFilterEnabled(AppContext.ActiveDocument.GetGridForm().DocumentState.Active, False)
    End If

  End Sub


#End Region


End Module
End Namespace
