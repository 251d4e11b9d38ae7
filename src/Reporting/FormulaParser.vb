Namespace Reporting
''' <summary>
''' The expressions of the data filter and of the transformations. A statement holds numbers,
''' text in single quotes ('' for a quote), variables by name (in double quotes when the name holds
''' other characters), the operators ^, * /, + -, the comparisons = &lt;&gt; &lt; &gt; &lt;= &gt;=
''' (also ==, !=, ~, =&lt;, =&gt;), NOT, AND, OR (weakest), brackets and the functions ABS, EXP, INT, LN,
''' LOG, LOG10 and SQRT. The comparison texts the filter writes (FilterEngine.ConditionToString)
''' read as the comparisons they stand for. A comparison gives 1 or 0, comparing numbers as numbers
''' and other values as text without regard to case; arithmetic on the missing value -1.7E+308
''' gives -1.7E+308.
''' </summary>
Module FormulaParser

    ''' <summary>
    ''' Any arithmetic or function that gets this missing value gives it back. Blank text and
    ''' unknown variables also read as it.
    ''' </summary>
    Private Const Missing As Double = -1.7E+308

    ''' <summary>The variable number of a name, 0 when no variable has it (set by FormulaParser2.Initialize).</summary>
    Friend VariableNumber As Func(Of String, Integer)

    ''' <summary>
    ''' Number and Text tokens push their Value. Variable tokens push the row's value for VarNo.
    ''' Operation and FunctionCall tokens work on the values already pushed.
    ''' </summary>
    Friend Enum TokenKind
        Number
        Text
        Variable
        Operation
        FunctionCall
    End Enum

    ''' <summary>A step of a parsed statement: a value to push or an operation on the values pushed (Count of them for a function).</summary>
    Friend Structure Token
        Dim Kind As TokenKind
        Dim Name As String
        Dim Value As Object
        Dim VarNo As Integer
        ''' <summary>
        ''' Count is set only on function calls: the number of arguments parsed.
        ''' </summary>
        Dim Count As Integer
        ''' <summary>
        ''' Position is the 1-based position where the token starts. It becomes errorPos when the
        ''' parse fails at this token.
        ''' </summary>
        Dim Position As Integer
    End Structure

    ''' <summary>
    ''' Names are matched in upper case. Scan treats a name as a function only when "(" follows it.
    ''' </summary>
    Private ReadOnly Functions() As String = {"ABS", "EXP", "INT", "LN", "LOG", "LOG10", "SQRT"}
    ''' <summary>
    ''' Parsed programs are keyed by the exact statement text, so each distinct text is parsed once.
    ''' Texts that differ only in blanks are parsed and stored separately.
    ''' </summary>
    Private ReadOnly Programs As New Dictionary(Of String, List(Of Token))

    ''' <summary>The filter's comparison texts (by their StringTable numbers) and the comparison each stands for.</summary>
    Private Function FilterOperators() As List(Of KeyValuePair(Of String, String))
        Dim table As New List(Of KeyValuePair(Of String, String))
        For Each entry As KeyValuePair(Of Integer, String) In {
                New KeyValuePair(Of Integer, String)(352346, "="), New KeyValuePair(Of Integer, String)(1344647, "="),
                New KeyValuePair(Of Integer, String)(1344825, "<>"), New KeyValuePair(Of Integer, String)(1344663, "<>"), New KeyValuePair(Of Integer, String)(1344668, "<>"),
                New KeyValuePair(Of Integer, String)(1189207, "<"), New KeyValuePair(Of Integer, String)(1344673, "<"), New KeyValuePair(Of Integer, String)(1344678, "<"),
                New KeyValuePair(Of Integer, String)(966081, ">"), New KeyValuePair(Of Integer, String)(339476, ">"),
                New KeyValuePair(Of Integer, String)(1344816, "<="),
                New KeyValuePair(Of Integer, String)(567839, ">="), New KeyValuePair(Of Integer, String)(1344653, ">="), New KeyValuePair(Of Integer, String)(1344658, ">=")}
            ' Empty texts are skipped because an empty key would match at every position with
            ' length zero, and Scan would never move forward.
            Dim text As String = Trim(StringTable.GetString(entry.Key))
            If text <> "" Then table.Add(New KeyValuePair(Of String, String)(text, entry.Value))
        Next
        ' Texts are sorted longest first, so a text that begins with a shorter one is tried before
        ' the shorter one and wins.
        table.Sort(Function(a, b) b.Key.Length.CompareTo(a.Key.Length))
        Return table
    End Function

    ''' <summary>The statement as the parser reads it: trimmed, with no blank between a function's name and its opening bracket.</summary>
    Function FunctionCallRemove_OpenPos(ByVal statement As String) As String
        ' A Nothing statement is treated as empty.
        Dim text As String = Trim(If(statement, ""))
        For Each name As String In Functions
            ' Blanks between a function name and its bracket are removed, in any case. For
            ' example, "sqrt  (x)" becomes "SQRT(x)". The name is written as it appears in
            ' Functions.
            text = System.Text.RegularExpressions.Regex.Replace(text, "\b" & name & "\s+\(", name & "(", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Next
        Return text
    End Function

    ''' <summary>
    ''' Splits a statement into tokens (operations by their plain symbol). False with errorPos
    ''' (1-based) at the first character that is no token, or at a name no variable has.
    ''' </summary>
    Friend Function Scan(ByVal statement As String, ByRef tokens As List(Of Token), ByRef errorPos As Integer) As Boolean
        tokens = New List(Of Token)
        ' The filter's texts are tried first at each position, so they win over a number, name or
        ' symbol that starts at the same place.
        Dim aliases As List(Of KeyValuePair(Of String, String)) = FilterOperators()
        ' Two-character symbols come before one-character ones. FirstOrDefault takes the first
        ' match, so "<=" is never split into "<" and "=".
        Dim symbols() As String = {"<=", ">=", "<>", "!=", "==", "=<", "=>", "<", ">", "=", "~", "+", "-", "*", "/", "^", "(", ")", ","}
        Dim p As Integer = 0
        Dim n As Integer = statement.Length
        While p < n
            Dim ch As Char = statement(p)
            If Char.IsWhiteSpace(ch) Then
                p += 1
                Continue While
            End If
            Dim t As New Token With {.Position = p + 1}
            Dim matched As String = Nothing
            For Each entry As KeyValuePair(Of String, String) In aliases
                If String.CompareOrdinal(statement, p, entry.Key, 0, entry.Key.Length) = 0 Then
                    matched = entry.Key
                    t.Name = entry.Value
                    Exit For
                End If
            Next
            If matched IsNot Nothing Then
                t.Kind = TokenKind.Operation
                p += matched.Length
            ElseIf Char.IsDigit(ch) OrElse (ch = "."c AndAlso p + 1 < n AndAlso Char.IsDigit(statement(p + 1))) Then
                ' The longest number form is taken, with an optional exponent, and parsed with a
                ' point as the decimal separator. For example, "2.5e-3*x" reads 0.0025 and
                ' scanning goes on at "*". "1.2.3" reads 1.2 and then .3.
                Dim m = System.Text.RegularExpressions.Regex.Match(statement.Substring(p), "^(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?")
                t.Kind = TokenKind.Number
                t.Value = Double.Parse(m.Value, Globalization.CultureInfo.InvariantCulture)
                p += m.Length
            ElseIf ch = "'"c OrElse ch = """"c Then
                Dim text As New System.Text.StringBuilder
                Dim q As Integer = p + 1
                Do
                    If q >= n Then
                        ' A quote that is never closed is reported at the opening quote.
                        errorPos = p + 1
                        Return False
                    End If
                    If statement(q) = ch Then
                        If q + 1 < n AndAlso statement(q + 1) = ch Then
                            text.Append(ch)
                            q += 2
                            Continue Do
                        End If
                        Exit Do
                    End If
                    text.Append(statement(q))
                    q += 1
                Loop
                t.Kind = If(ch = "'"c, TokenKind.Text, TokenKind.Variable)
                t.Value = text.ToString()
                t.Name = text.ToString()
                p = q + 1
            ElseIf Char.IsLetter(ch) OrElse ch = "_"c Then
                Dim q As Integer = p
                ' After its first letter or underscore, a name may also hold digits, underscores
                ' and points.
                While q < n AndAlso (Char.IsLetterOrDigit(statement(q)) OrElse statement(q) = "_"c OrElse statement(q) = "."c)
                    q += 1
                End While
                Dim word As String = statement.Substring(p, q - p)
                Dim upper As String = word.ToUpperInvariant()
                p = q
                ' Blanks after a word are skipped here so a following "(" can be seen. The next
                ' token then starts past them.
                While p < n AndAlso Char.IsWhiteSpace(statement(p))
                    p += 1
                End While
                ' AND, OR and NOT are recognised in any case.
                If upper = "AND" OrElse upper = "OR" OrElse upper = "NOT" Then
                    t.Kind = TokenKind.Operation
                    t.Name = upper
                ElseIf Array.IndexOf(Functions, upper) >= 0 AndAlso p < n AndAlso statement(p) = "("c Then
                    t.Kind = TokenKind.FunctionCall
                    t.Name = upper
                Else
                    t.Kind = TokenKind.Variable
                    t.Name = word
                End If
            Else
                Dim symbol As String = symbols.FirstOrDefault(Function(s) String.CompareOrdinal(statement, p, s, 0, s.Length) = 0)
                If symbol Is Nothing Then
                    errorPos = p + 1
                    Return False
                End If
                t.Kind = TokenKind.Operation
                ' Synonyms are reduced to one form each: != and ~ to <>, == to =, =< to <= and =>
                ' to >=. The parser and Combine then see only those forms.
                t.Name = If(symbol = "!=" OrElse symbol = "~", "<>", If(symbol = "==", "=", If(symbol = "=<", "<=", If(symbol = "=>", ">=", symbol))))
                p += symbol.Length
            End If
            ' Every variable is resolved to its number here. A name with no variable, or no
            ' VariableNumber at all, fails at the name's position.
            If t.Kind = TokenKind.Variable Then
                t.VarNo = If(VariableNumber Is Nothing, 0, VariableNumber(t.Name))
                If t.VarNo <= 0 Then
                    errorPos = t.Position
                    Return False
                End If
            End If
            tokens.Add(t)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Parses a statement into its steps in postfix order. False with errorPos (1-based) where
    ''' the statement stops making sense.
    ''' </summary>
    Friend Function Compile(ByVal statement As String, ByRef program As List(Of Token), ByRef errorPos As Integer) As Boolean
        Dim tokens As List(Of Token) = Nothing
        program = New List(Of Token)
        If Not Scan(statement, tokens, errorPos) Then Return False
        Dim at As Integer = 0
        ' Level 0 is OR, the weakest operation, so this call parses a whole expression.
        Dim ok As Boolean = ParseLevel(0, tokens, at, program, errorPos)
        ' Tokens left over mean the expression stopped early. For example, "x y" is reported at y.
        If ok AndAlso at < tokens.Count Then
            errorPos = tokens(at).Position
            ok = False
        End If
        ' A failure with no position means the tokens ran out. The position is then set just past
        ' the end: for "x +" that is 4.
        If Not ok AndAlso errorPos = 0 Then errorPos = statement.Length + 1
        Return ok
    End Function

    ''' <summary>The binary operations of each level, weakest first; level 3 is NOT, the last level the operands.</summary>
    Private ReadOnly Levels()() As String = {New String() {"OR"}, New String() {"AND"}, New String() {}, New String() {"=", "<>", "<", ">", "<=", ">="}, New String() {"+", "-"}, New String() {"*", "/"}}

    Private Function IsOperation(ByVal tokens As List(Of Token), ByVal at As Integer, ByVal ParamArray names() As String) As Boolean
        ' This is false past the last token, so every loop and optional operator stops at the end.
        Return at < tokens.Count AndAlso tokens(at).Kind = TokenKind.Operation AndAlso Array.IndexOf(names, tokens(at).Name) >= 0
    End Function

    Private Function ParseLevel(ByVal level As Integer, ByVal tokens As List(Of Token), ByRef at As Integer, ByVal program As List(Of Token), ByRef errorPos As Integer) As Boolean
        ' Level 2 is NOT, a prefix that may repeat. It binds more weakly than comparisons, so "NOT
        ' x = 1" means NOT (x = 1).
        If level = 2 Then
            If IsOperation(tokens, at, "NOT") Then
                Dim t As Token = tokens(at)
                at += 1
                If Not ParseLevel(2, tokens, at, program, errorPos) Then Return False
                program.Add(t)
                Return True
            End If
            Return ParseLevel(3, tokens, at, program, errorPos)
        End If
        ' Past the last binary level come the unary signs, "^" and the operands.
        If level = Levels.Length Then Return ParseUnary(tokens, at, program, errorPos)
        If Not ParseLevel(level + 1, tokens, at, program, errorPos) Then Return False
        ' Operators of a level chain from the left, and each is emitted after its right operand.
        ' For example, "a - b - c" becomes a b - c -.
        While IsOperation(tokens, at, Levels(level))
            Dim t As Token = tokens(at)
            at += 1
            If Not ParseLevel(level + 1, tokens, at, program, errorPos) Then Return False
            program.Add(t)
            ' Only one comparison is taken. In "a < b < c", the second "<" is left over and
            ' Compile reports it.
            If level = 3 Then Exit While
        End While
        Return True
    End Function

    Private Function ParseUnary(ByVal tokens As List(Of Token), ByRef at As Integer, ByVal program As List(Of Token), ByRef errorPos As Integer) As Boolean
        ' A leading "+" is dropped and a leading "-" becomes NEG. Signs take in the power after
        ' them, so "-2^2" compiles to 2 2 ^ NEG, which is -4.
        If IsOperation(tokens, at, "-", "+") Then
            Dim t As Token = tokens(at)
            at += 1
            If Not ParseUnary(tokens, at, program, errorPos) Then Return False
            If t.Name = "-" Then
                t.Name = "NEG"
                program.Add(t)
            End If
            Return True
        End If
        If Not ParsePrimary(tokens, at, program, errorPos) Then Return False
        If IsOperation(tokens, at, "^") Then
            Dim t As Token = tokens(at)
            at += 1
            ' The exponent is parsed by ParseUnary, so powers group from the right: 2^3^2 is 2^9.
            If Not ParseUnary(tokens, at, program, errorPos) Then Return False
            program.Add(t)
        End If
        Return True
    End Function

    Private Function ParsePrimary(ByVal tokens As List(Of Token), ByRef at As Integer, ByVal program As List(Of Token), ByRef errorPos As Integer) As Boolean
        ' Running out of tokens fails without a position. Compile then points just past the end.
        If at >= tokens.Count Then Return False
        Dim t As Token = tokens(at)
        Select Case t.Kind
            Case TokenKind.Number, TokenKind.Text, TokenKind.Variable
                program.Add(t)
                at += 1
                Return True
            Case TokenKind.FunctionCall
                ' This skips the function name and the "(" that Scan made sure follows it.
                at += 2
                t.Count = 0
                Do
                    If Not ParseLevel(0, tokens, at, program, errorPos) Then Return False
                    t.Count += 1
                    If Not IsOperation(tokens, at, ",") Then Exit Do
                    at += 1
                Loop
                If Not IsOperation(tokens, at, ")") Then
                    If at < tokens.Count Then errorPos = tokens(at).Position
                    Return False
                End If
                at += 1
                ' Only exactly one argument is accepted. SQRT(1, 2) is reported at SQRT.
                If t.Count <> 1 Then
                    errorPos = t.Position
                    Return False
                End If
                program.Add(t)
                Return True
            Case Else
                ' Any other operator where an operand is expected is reported at that operator.
                If t.Name <> "(" Then
                    errorPos = t.Position
                    Return False
                End If
                at += 1
                ' Brackets emit no step of their own. The postfix order already carries the
                ' grouping.
                If Not ParseLevel(0, tokens, at, program, errorPos) Then Return False
                If Not IsOperation(tokens, at, ")") Then
                    If at < tokens.Count Then errorPos = tokens(at).Position
                    Return False
                End If
                at += 1
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Parses state.Statement. The variables it names go to VN(1 To NumVarNamesInMath); a
    ''' statement that does not parse gets PointerPos (1-based) where it stops making sense and,
    ''' as ErrorMessage, the text from there on.
    ''' </summary>
    Sub ParseFormula(ByRef state As ImportModels.FormulaStateType, ByRef data As ImportModels.FormulaDataType)
        Dim statement As String = If(state.Statement, "")
        Dim program As List(Of Token) = Nothing
        Dim errorPos As Integer = 0
        ' These are reset first, so a statement that does not parse leaves no variables.
        state.NumVarNamesInMath = 0
        state.VN = New Integer(0) {}
        If Not Compile(statement, program, errorPos) Then
            state.PointerPos = errorPos
            ' ErrorMessage holds the statement from the error onward. When the error lies past the
            ' end, the whole statement is used.
            state.ErrorMessage = If(errorPos <= statement.Length, statement.Substring(errorPos - 1), statement)
            Return
        End If
        ' The program is stored so EvaluatePostfix does not parse it again.
        Programs(statement) = program
        ' Variable numbers are listed once each, in postfix order. For example, "b + a * b" runs b
        ' a b * + and gives b's number, then a's. VN(0) stays unused.
        Dim numbers As List(Of Integer) = program.Where(Function(t) t.Kind = TokenKind.Variable).Select(Function(t) t.VarNo).Distinct().ToList()
        state.NumVarNamesInMath = numbers.Count
        ReDim state.VN(numbers.Count)
        For k As Integer = 1 To numbers.Count
            state.VN(k) = numbers(k - 1)
        Next
    End Sub

    ''' <summary>
    ''' Evaluates state.Statement on a row whose variables are values(variable number) and puts
    ''' its value in state.Result (0 when the statement does not parse).
    ''' </summary>
    Sub EvaluatePostfix(ByRef state As ImportModels.FormulaStateType, ByRef data As ImportModels.FormulaDataType, ByRef values() As Object)
        Dim statement As String = If(state.Statement, "")
        Dim program As List(Of Token) = Nothing
        If Not Programs.TryGetValue(statement, program) Then
            ' A statement not stored yet is parsed here. If it does not parse, the result is 0 and
            ' no position is kept.
            If Not Compile(statement, program, 0) Then
                state.Result = 0.0#
                Return
            End If
            Programs(statement) = program
        End If
        state.Result = Evaluate(program, values)
    End Sub

    ''' <summary>The value of a parsed statement on a row whose variables are values(variable number).</summary>
    Friend Function Evaluate(ByVal program As List(Of Token), ByVal values() As Object) As Object
        Dim stack As New Stack(Of Object)
        For Each t As Token In program
            Select Case t.Kind
                Case TokenKind.Number, TokenKind.Text
                    stack.Push(t.Value)
                Case TokenKind.Variable
                    ' A variable whose number lies beyond the row, or a row that is Nothing, reads
                    ' as missing.
                    stack.Push(If(values IsNot Nothing AndAlso t.VarNo <= values.GetUpperBound(0), values(t.VarNo), Missing))
                Case TokenKind.FunctionCall
                    ' A function pops exactly one value, because Compile accepts only one
                    ' argument.
                    stack.Push(Apply(t.Name, Number(stack.Pop())))
                Case Else
                    If t.Name = "NEG" OrElse t.Name = "NOT" Then
                        Dim x As Double = Number(stack.Pop())
                        ' NOT gives 1 only for 0, so NOT of the missing value is 0. NEG keeps the
                        ' missing value as it is.
                        stack.Push(If(t.Name = "NOT", If(x = 0, 1.0#, 0.0#), If(x = Missing, Missing, -x)))
                    Else
                        ' The right operand is popped first because it was pushed last.
                        Dim right As Object = stack.Pop(), left As Object = stack.Pop()
                        stack.Push(Combine(t.Name, left, right))
                    End If
            End Select
        Next
        ' A complete program leaves exactly one value. Any other count gives 0.
        Return If(stack.Count = 1, stack.Pop(), 0.0#)
    End Function

    Private Function Number(ByVal value As Object) As Double
        ' Nothing and blank text read as missing. Numbers and numeric text convert. Any other text
        ' counts as 0.
        If value Is Nothing Then Return Missing
        If TypeOf value Is Double Then Return CDbl(value)
        If IsNumeric(value) Then Return CDbl(value)
        If TypeOf value Is String AndAlso Trim(CStr(value)) = "" Then Return Missing
        Return 0.0#
    End Function

    Private Function Apply(ByVal name As String, ByVal x As Double) As Double
        ' Missing input gives missing output. LN and LOG are both the natural log. Values outside
        ' a function's domain give missing. INT rounds down, so INT(-2.5) is -3. The last case is
        ' SQRT.
        If x = Missing Then Return Missing
        Select Case name
            Case "ABS" : Return Math.Abs(x)
            Case "EXP" : Return Math.Exp(x)
            Case "INT" : Return Math.Floor(x)
            Case "LN", "LOG" : Return If(x > 0, Math.Log(x), Missing)
            Case "LOG10" : Return If(x > 0, Math.Log10(x), Missing)
            Case Else : Return If(x >= 0, Math.Sqrt(x), Missing)
        End Select
    End Function

    Private Function Combine(ByVal name As String, ByVal left As Object, ByVal right As Object) As Object
        Select Case name
            Case "AND"
                ' AND and OR treat any nonzero value as true, and that includes the missing value.
                Return If(Number(left) <> 0 AndAlso Number(right) <> 0, 1.0#, 0.0#)
            Case "OR"
                Return If(Number(left) <> 0 OrElse Number(right) <> 0, 1.0#, 0.0#)
            Case "=", "<>", "<", ">", "<=", ">="
                Dim order As Integer
                ' Two numeric values compare as numbers, so "10" > "9" is 1. Otherwise both are
                ' compared as trimmed text ignoring case, so 'Abc' = 'abc ' is 1. A number against
                ' text compares as text.
                If IsNumeric(left) AndAlso IsNumeric(right) Then
                    order = CDbl(left).CompareTo(CDbl(right))
                Else
                    order = String.Compare(Trim(CStr(If(left, ""))), Trim(CStr(If(right, ""))), StringComparison.OrdinalIgnoreCase)
                End If
                Dim truth As Boolean
                Select Case name
                    Case "=" : truth = order = 0
                    Case "<>" : truth = order <> 0
                    Case "<" : truth = order < 0
                    Case ">" : truth = order > 0
                    Case "<=" : truth = order <= 0
                    Case Else : truth = order >= 0
                End Select
                Return If(truth, 1.0#, 0.0#)
        End Select
        Dim a As Double = Number(left), b As Double = Number(right)
        ' Arithmetic with a missing operand gives missing.
        If a = Missing OrElse b = Missing Then Return Missing
        Select Case name
            Case "+" : Return a + b
            Case "-" : Return a - b
            Case "*" : Return a * b
            ' Division by zero gives the missing value. "^" uses Math.Pow.
            Case "/" : Return If(b = 0, Missing, a / b)
            Case Else : Return Math.Pow(a, b)
        End Select
    End Function

End Module
End Namespace
