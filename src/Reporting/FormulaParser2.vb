Namespace Reporting
''' <summary>
''' The formulas and transforms of the data sheet: what the import of a worksheet file calls.
''' </summary>
Partial Module FormulaParser2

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
