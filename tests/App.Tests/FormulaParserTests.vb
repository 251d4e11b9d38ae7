Imports Reporting

''' <summary>The filter's expressions, parsed and evaluated as FilterEngine does for each row.</summary>
Public Class FormulaParserTests

    ''' <summary>
    ''' Parses the statement and evaluates it only when parsing left PointerPos at 0; otherwise the
    ''' returned state carries the error position and message.
    ''' </summary>
    Private Shared Function Run(ByVal statement As String, Optional ByVal values() As Object = Nothing) As ImportModels.FormulaStateType
        Dim state As New ImportModels.FormulaStateType With {.Statement = FormulaParser.FunctionCallRemove_OpenPos(statement), .ErrorMessage = ""}
        Dim data As New ImportModels.FormulaDataType
        FormulaParser.ParseFormula(state, data)
        If state.PointerPos = 0 Then FormulaParser.EvaluatePostfix(state, data, values)
        Return state
    End Function

    <Fact>
    Public Sub OperatorsTakeTheirPrecedence()
        ' (1 + 2) * 3 - 10 / 4 = 9 - 2.5 = 6.5, and -2 ^ 2 = -4 shows the power binds tighter than
        ' unary minus.
        Assert.Equal(6.5, CDbl(Run("(1 + 2) * 3 - 10 / 4").Result))
        Assert.Equal(-4.0, CDbl(Run("-2 ^ 2").Result))
        ' Comparisons yield 1 or 0: 14 = 14 gives 1 and NOT (1 > 2) gives 1, so the OR is 1;
        ' string equality ignores case.
        Assert.Equal(1.0, CDbl(Run("2 + 3 * 4 = 14 AND NOT (1 > 2) OR 0").Result))
        Assert.Equal(1.0, CDbl(Run("'abc' = 'ABC' AND 2 <> 3").Result))
        Assert.Equal(1.0, CDbl(Run("3" & StringTable.GetString(567839) & "2").Result))
        ' A square root of a negative number makes the whole result -1.7E+308.
        Assert.Equal(-1.7E+308, CDbl(Run("SQRT (-1) + 1").Result))
    End Sub

    <Fact>
    Public Sub VariablesReadTheRowsValues()
        ' The lookup is swapped for a stub and restored in Finally so later tests keep their own;
        ' values are indexed by variable number, so age reads 41 from slot 2.
        Dim saved As Func(Of String, Integer) = FormulaParser.VariableNumber
        FormulaParser.VariableNumber = Function(name) If(UCase(name) = "AGE", 2, If(name = "Blood group", 3, 0))
        Try
            Dim state As ImportModels.FormulaStateType = Run("age >= 30 AND ""Blood group"" = 'AB'", New Object() {Nothing, Nothing, 41.0, "ab"})
            Assert.Equal(1.0, CDbl(state.Result))
            Assert.Equal(New Integer() {0, 2, 3}, state.VN)
            Assert.Equal(0.0, CDbl(Run("Age >= 30", New Object() {Nothing, Nothing, 29.0}).Result))
        Finally
            FormulaParser.VariableNumber = saved
        End Try
    End Sub

    <Fact>
    Public Sub ErrorsPointAtWhereTheStatementStopsParsing()
        ' PointerPos counts from 1: the stray * sits at 5 and the message holds the text from
        ' there, while an unclosed bracket points one past the end, at 7.
        Dim state As ImportModels.FormulaStateType = Run("1 + * 2")
        Assert.Equal(5, state.PointerPos)
        Assert.Equal("* 2", state.ErrorMessage)
        Assert.Equal(7, Run("(1 + 2").PointerPos)
        Assert.Equal(5, Run("1 < Height").PointerPos)
        Assert.Equal(3, Run("1 $ 2").PointerPos)
    End Sub

End Class
