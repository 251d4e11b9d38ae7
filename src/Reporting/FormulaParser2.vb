Namespace Reporting
''' <summary>
''' The formulas and transforms of the data sheet: what the import of a worksheet file calls,
''' and the data window's side of the expressions (FormulaParser): the variables a statement may
''' name, checks of a statement's brackets and words, and the recalculation of the transformed
''' variables (a variable whose Transform is an expression of other variables) when the data
''' change.
''' </summary>
Partial Module FormulaParser2

    ''' <summary>Readies the parser: statements name the data sheet's variables (CellWriter.GetVariableNumber).</summary>
    Sub Initialize()
        FormulaParser.VariableNumber = AddressOf CellWriter.GetVariableNumber
        ReportSettings.ParserLoadCount += 1
        ReportSettings.ParserState = 1
    End Sub

    ''' <summary>
    ''' True when every opening bracket of text closes later and no closing bracket comes first;
    ''' with skipQuoted, brackets in quoted text do not count.
    ''' </summary>
    Function HasBalancedBrackets(ByVal text As String, ByVal skipQuoted As Boolean) As Boolean
        Dim depth As Integer = 0
        Dim quote As Char = Nothing
        For Each ch As Char In If(text, "")
            If quote <> Nothing Then
                If ch = quote Then quote = Nothing
            ElseIf skipQuoted AndAlso (ch = "'"c OrElse ch = """"c) Then
                quote = ch
            ElseIf ch = "("c Then
                depth += 1
            ElseIf ch = ")"c Then
                depth -= 1
                If depth < 0 Then Return False
            End If
        Next
        Return depth = 0
    End Function

    ''' <summary>
    ''' Reads a statement into its tokens (tokenCount) and the names of the variables it uses
    ''' (varNames(1 To varCount)); errorText is the statement from where it stops parsing, or empty.
    ''' </summary>
    Sub Tokenize(ByRef work As String, ByRef varCount As Integer, ByRef varNames() As String, ByRef tokenCount As Integer, ByRef errorText As String)
        If FormulaParser.VariableNumber Is Nothing Then Initialize()
        Dim statement As String = FormulaParser.FunctionCallRemove_OpenPos(work)
        Dim tokens As List(Of FormulaParser.Token) = Nothing
        Dim program As List(Of FormulaParser.Token) = Nothing
        Dim errorPos As Integer = 0
        errorText = ""
        If Not FormulaParser.Scan(statement, tokens, errorPos) OrElse Not FormulaParser.Compile(statement, program, errorPos) Then
            errorText = If(errorPos <= statement.Length, statement.Substring(errorPos - 1), statement)
        End If
        tokenCount = If(tokens Is Nothing, 0, tokens.Count)
        Dim names As List(Of String) = If(tokens, New List(Of FormulaParser.Token)).Where(Function(t) t.Kind = FormulaParser.TokenKind.Variable).Select(Function(t) t.Name).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        varCount = names.Count
        ReDim varNames(varCount)
        For k As Integer = 1 To varCount
            varNames(k) = names(k - 1)
        Next
    End Sub

    ''' <summary>
    ''' Recalculates rows fromRow To toRow of the transformed variables whose expressions use a
    ''' column from firstColumn To lastColumn (every transformed variable when firstColumn is 0).
    ''' True when a value changed; unless silent, the status bar shows the rows done.
    ''' </summary>
    Function RecalculateRange(ByVal fromRow As Integer, ByVal toRow As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer, ByVal silent As Boolean) As Boolean
        If FormulaParser.VariableNumber Is Nothing Then Initialize()
        Dim changed As Boolean = False
        Dim lastRow As Integer = Math.Min(toRow, CellWriter.GetCount())
        For target As Integer = 1 To ReportSettings.SheetColumnCount
            Dim info As ImportModels.VarInfoType
            CellWriter.ReadVarInfo(ImportModels.ChartColumnCodes.Type2, target, info)
            If Trim(info.Transform) = "" Then Continue For
            Dim statement As String = FormulaParser.FunctionCallRemove_OpenPos(info.Transform)
            If statement.StartsWith("=") Then statement = statement.Substring(1)
            Dim program As List(Of FormulaParser.Token) = Nothing
            If Not FormulaParser.Compile(statement, program, 0) Then Continue For
            Dim inputs() As Integer = program.Where(Function(t) t.Kind = FormulaParser.TokenKind.Variable).Select(Function(t) t.VarNo).Distinct().ToArray()
            If inputs.Contains(target) Then Continue For
            If firstColumn > 0 AndAlso Not inputs.Any(Function(v) v >= firstColumn AndAlso v <= lastColumn) Then Continue For
            Dim values(ReportSettings.SheetColumnCount) As Object
            For row As Integer = Math.Max(1, fromRow) To lastRow
                If Not silent AndAlso row Mod 1000 = 0 Then CellWriter.ShowStatus(CStr(row), False, False)
                For Each v As Integer In inputs
                    Dim cell As New DataTypes.ValueType With {.VarNo = v, .Row = row, .InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric}
                    values(v) = CellWriter.GetValue(cell)
                    If cell.IsMissing Then values(v) = -1.7E+308
                Next
                Dim result As Object = FormulaParser.Evaluate(program, values)
                Dim current As New DataTypes.ValueType With {.VarNo = target, .Row = row, .InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric}
                Dim old As Object = If(CellWriter.GetValue(current) Is Nothing OrElse current.IsMissing, -1.7E+308, current.Value)
                If Not Object.Equals(old, result) Then
                    CellWriter.SetValue(result, row, target)
                    changed = True
                End If
            Next
        Next
        Return changed
    End Function

    ''' <summary>Recalculates rows fromRow To toRow of every transformed variable.</summary>
    Function RecalculateRows(ByVal fromRow As Integer, ByVal toRow As Integer, ByVal silent As Boolean) As Boolean
        Return RecalculateRange(fromRow, toRow, 0, 0, silent)
    End Function

    ''' <summary>Shows the recalculated values on the data sheet.</summary>
    Sub RefreshResults(ByVal redraw As Boolean)
        If redraw Then AppContext.ActiveDocument.GridWindow.SpreadControl.Refresh()
    End Sub

    ''' <summary>Shows (or hides) the grid of the data sheet.</summary>
    Sub ShowSpread(ByVal show As Boolean)
        AppContext.ActiveDocument.GetGridForm().GetSpread().Visible = show
    End Sub

    ''' <summary>
    ''' Reads text as variable names separated by commas: tokens(1 to count) get their variable
    ''' numbers (VarNo). A name that is no variable among the first maxVars is put in errorText.
    ''' </summary>
    Sub ParseTokens(ByVal text As String, ByRef count As Integer, ByRef tokens() As DataTypes.ValueType, ByVal maxVars As Integer, ByRef errorText As String)
        Dim names() As String = Nothing
        count = StringSplitter.SplitText(text, ",", names)
        ReDim tokens(count)
        For i As Integer = 1 To count
            tokens(i).VarNo = CellWriter.GetVariableNumber(names(i))
            If tokens(i).VarNo = 0 OrElse tokens(i).VarNo > maxVars Then errorText = names(i)
        Next
    End Sub

End Module
End Namespace
