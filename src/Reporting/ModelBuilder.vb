' Builds a model record from a table of dialog cell values, then derives the labels that describe
' its terms. LoadModelFromData reads the response, numeric and categorical variable lists, an
' optional frequency variable and an optional extra variable. It packs them into model.Vars in a
' fixed order and marks each with a Fixed code. It then builds the model term string, normalizes
' it and passes it to LogLinearModelHelpers.ExpandModelString. ParseVariableList turns free text
' into factor records for the categorical list. SetupAxisLabels reads the terms in model.df, so it
' can only run once they are filled. Input problems show up as model.FormError or as error 33000.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.CompilerServices
Imports FENBEFEN.Enums

Namespace Reporting
Module ModelBuilder
    ''' <summary>
    ''' Fills each term's long label and its one-entry LSMean short label, then builds the XLab axis
    ''' labels and splits each of them into two display lines in XLab1/XLab2. Last, it lists the
    ''' variables whose CatVarIdUsed flag is 1. A term with no variables gets the same fixed string
    ''' that LoadModelFromData puts in VLab(0).
    ''' </summary>
    Public Sub SetupAxisLabels(ByRef labelMode As Integer, ByRef responseIndex As Integer, ByRef labelStyle As Integer, ByRef model As CategoryModels.MdlModelType)
        Dim termIndex, labelIndex, lastLabel, varIndex As Integer
        Dim label As String
        Dim shortLabel As String
        For termIndex = 1 To model.NumXs
            label = ""
            If (model.df(termIndex).NumVars = 0) Then
                label = StringTable.GetString(387269)
                shortLabel = label
            Else
                ModelBuilder2.BuildDesignLabel(termIndex, labelStyle, model, label, shortLabel)
            End If

            model.df(termIndex).Label = label
            ' Replaces any earlier LSMean array with a new one-element array, so earlier
            ' least-squares entries for the term are dropped.
            model.df(termIndex).LSMean = New CategoryModels.LinTestType(0) {}
            model.df(termIndex).LSMean(0).Ls.Label = shortLabel
        Next termIndex

        ' In mode 0, XLab(1..NumXs-1) take the labels of df(2..NumXs), so df(1)'s label is never
        ' copied. For example, with NumXs=3: XLab(0)=fixed text, XLab(1)=df(2), XLab(2)=df(3),
        ' XLab(3)=response label. If NumXs is 0, XLab(0) is left unset.
        If (labelMode = 0) Then
            lastLabel = model.NumXs
            ReDim model.XLab(lastLabel)
            ReDim model.XLab1(lastLabel)
            ReDim model.XLab2(lastLabel)
            If (model.NumXs > 0) Then
                model.XLab(0) = StringTable.GetString(387269)
                model.XLab(lastLabel) = model.VLab(responseIndex)
                For labelIndex = 1 To model.NumXs - 1
                    model.XLab(labelIndex) = model.df(labelIndex + 1).Label
                Next labelIndex
            End If
        Else
            ' In the other mode every term keeps its own index, and the response label goes one
            ' slot past the last term. XLab(0) is never assigned here, so it reaches the split
            ' loop unset and takes the short-label branch.
            lastLabel = model.NumXs + 1
            ReDim model.XLab(lastLabel)
            ReDim model.XLab1(lastLabel)
            ReDim model.XLab2(lastLabel)
            model.XLab(lastLabel) = model.VLab(responseIndex)
            For labelIndex = 1 To model.NumXs
                model.XLab(labelIndex) = model.df(labelIndex).Label
            Next labelIndex
        End If

        Dim separator As String
        For labelIndex = 0 To lastLabel
            If (InStr(model.XLab(labelIndex), StringTable.GetString(193246)) <> 0) Then
                separator = StringTable.GetString(193246)
                ValueFormatter.SplitLabel(separator, model.XLab(labelIndex), model.XLab1(labelIndex), model.XLab2(labelIndex))
            ElseIf (Len(model.XLab(labelIndex)) <= 12) Then
                model.XLab1(labelIndex) = model.XLab(labelIndex)
                model.XLab2(labelIndex) = ""
            ElseIf (InStr(model.XLab(labelIndex), StringTable.GetString(231553)) <> 0) Then
                separator = StringTable.GetString(231553)
                ValueFormatter.SplitLabel(separator, model.XLab(labelIndex), model.XLab1(labelIndex), model.XLab2(labelIndex))
            Else
                separator = ""
                ValueFormatter.SplitLabel(separator, model.XLab(labelIndex), model.XLab1(labelIndex), model.XLab2(labelIndex))
            End If
        Next labelIndex

        ' The count adds to the value already in NumCatVarIdUsed rather than starting from zero.
        ' It equals the number of flagged variables only when the field is zero on entry.
        For varIndex = 1 To model.NumXVars
            If (model.Vars(varIndex).CatVarIdUsed = 1) Then
                model.NumCatVarIdUsed = model.NumCatVarIdUsed + 1
            End If
        Next varIndex

        ' The list is 1-based and slot 0 is unused. For example, if variables 2 and 5 are flagged,
        ' CatVarIdUsed(1)=2 and CatVarIdUsed(2)=5.
        ReDim model.CatVarIdUsed(model.NumCatVarIdUsed)
        labelIndex = 0
        For varIndex = 1 To model.NumXVars
            If (model.Vars(varIndex).CatVarIdUsed = 1) Then
                labelIndex = labelIndex + 1
                model.CatVarIdUsed(labelIndex) = varIndex
            End If
        Next varIndex

    End Sub

    ''' <summary>
    ''' Returns in count the number of sheet columns named by the text, and fills factors(1..count)
    ''' with each column's name, label, type and reference. In checkOnly mode it only validates: the
    ''' first bad term sets errorText and returns, and factors is never touched. Outside checkOnly
    ''' mode, a bad term raises error 33000.
    ''' </summary>
    Public Sub ParseVariableList(ByRef variableText As Object, ByRef typeOption As Integer, ByRef refOption As Integer, ByRef count As Integer, ByRef factors() As Factors.FactorType, Optional ByVal checkOnly As Boolean = False, Optional ByRef errorText As String = "")
        Dim termType As Integer
        Dim termTypes() As Integer
        Dim termIndex, capacity, termCount As Integer
        Dim refText As String
        Dim refValues() As Object
        Dim text As String
        Dim terms(0) As String
        ReDim refValues(0)
        ReDim termTypes(0)
        Dim column, firstColumn, lastColumn As Integer
        Dim columns(0) As Integer
        text = Trim(variableText)
        ' For blank input, count is 0 and factors is left as the caller passed it.
        If (ButtonMetrics.IsBlank(text)) Then
            count = 0
            Return
        End If

        ' These substitutions run in order, and later steps consume what earlier ones produce.
        ' Step one writes the 50054 text, which ReplaceBetween then looks for. Step two writes the
        ' 37189 text, which the ReplaceAround calls then search for. Reordering the steps changes
        ' what the splitter sees.
        Dim findText As String = StringTable.GetString(119935)
        Dim replaceText As String = StringTable.GetString(50054)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(49370)
        replaceText = StringTable.GetString(37189)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(525174)
        replaceText = StringTable.GetString(233986)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(476397)
        replaceText = StringTable.GetString(233986)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(525179)
        replaceText = StringTable.GetString(341362)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(525184)
        replaceText = StringTable.GetString(341362)
        text = ValueFormatter.ReplaceText(text, findText, replaceText)
        findText = StringTable.GetString(50054)
        replaceText = StringTable.GetString(37189)
        Dim extraText As String = StringTable.GetString(36888)
        text = StringSplitter.ReplaceBetween(text, findText, replaceText, extraText)
        extraText = StringTable.GetString(37148)
        findText = StringTable.GetString(37189)
        replaceText = StringTable.GetString(36888)
        text = StringSplitter.ReplaceAround(text, extraText, StringTable.GetString(525189), findText, replaceText)
        extraText = StringTable.GetString(76846)
        findText = StringTable.GetString(37189)
        replaceText = StringTable.GetString(36888)
        text = StringSplitter.ReplaceAround(text, extraText, StringTable.GetString(525189), findText, replaceText)
        extraText = StringTable.GetString(37189)
        findText = StringTable.GetString(36888)
        ' The same substitution is applied next to the canonical TermSeparator and
        ' InteractionSymbol, so both sit in a uniform context before the last replacements.
        text = StringSplitter.ReplaceAround(text, DataTypes.TermSeparator, StringTable.GetString(525189), extraText, findText)
        extraText = StringTable.GetString(37189)
        findText = StringTable.GetString(36888)
        text = StringSplitter.ReplaceAround(text, DataTypes.InteractionSymbol, StringTable.GetString(525189), extraText, findText)
        ' The last steps turn the remaining alternate tokens into InteractionSymbol and 525189
        ' into TermSeparator. After this, the splitter only has to recognize the two canonical
        ' symbols.
        extraText = StringTable.GetString(37148)
        text = ValueFormatter.ReplaceText(text, extraText, DataTypes.InteractionSymbol)
        extraText = StringTable.GetString(76846)
        text = ValueFormatter.ReplaceText(text, extraText, DataTypes.InteractionSymbol)
        extraText = StringTable.GetString(525189)
        text = ValueFormatter.ReplaceText(text, extraText, DataTypes.TermSeparator)

        ' Normalization can leave nothing behind, and in that case the list yields zero columns.
        If (Len(text) < 1) Then
            count = 0
        Else
            ReDim terms(1)
            ' The per-column buffers start at 100 slots, with index 0 unused. They grow by 100 at
            ' a time, keeping their contents, whenever count passes capacity.
            capacity = 100
            ReDim columns(capacity)
            ReDim refValues(capacity)
            ReDim termTypes(capacity)
            refText = ""
            ' If any interaction symbol is present, the whole text is split on that symbol alone.
            ' Otherwise SplitTerms applies its own term rules. Either way, the terms are read from
            ' index 1.
            If (InStr(text, DataTypes.InteractionSymbol) > 0) Then
                termCount = StringSplitter.SplitBy(text, DataTypes.InteractionSymbol, terms)
            Else
                termCount = StringSplitter.SplitTerms(text, terms)
            End If

            count = 0
            ' This writes a shared setting: when no sheet width is set, 256 becomes the width for
            ' every later reader of ReportSettings.
            If (ReportSettings.SheetColumnCount = 0) Then
                ReportSettings.SheetColumnCount = 256
            End If

            For termIndex = 1 To termCount
                ' ParseTermSpec reports an unusable term with a firstColumn of 0 or less, which
                ' leads to the error branch. Reversed ranges are swapped, so 5..2 becomes 2..5 and
                ' adds columns 2, 3, 4 and 5.
                ModelBuilder2.ParseTermSpec(terms(termIndex), firstColumn, lastColumn, refText, termType, typeOption, refOption)
                If (firstColumn > 0) Then
                    If (firstColumn > lastColumn) Then
                        MathHelper.Swap(firstColumn, lastColumn)
                    End If

                    ' Ranges outside 1..SheetColumnCount are dropped without an error.
                    If (0 < firstColumn And lastColumn <= ReportSettings.SheetColumnCount And firstColumn <= ReportSettings.SheetColumnCount And lastColumn > 0) Then
                        For column = firstColumn To lastColumn
                            count = count + 1
                            If (count > capacity) Then
                                capacity = capacity + 100
                                ReDim Preserve columns(capacity)
                                ReDim Preserve refValues(capacity)
                                ReDim Preserve termTypes(capacity)
                            End If

                            columns(count) = column
                            ' The term type is stored only when a reference is given; otherwise
                            ' the slot keeps the 0 set by ReDim. A numeric reference such as "3"
                            ' is stored as the Double 3, and any other reference is kept as text.
                            If (Len(refText) > 0) Then
                                termTypes(count) = termType
                                If (IsNumeric(refText)) Then
                                    refValues(count) = MathHelper.ReadDouble(refText)
                                Else
                                    refValues(count) = refText
                                End If
                            End If

                        Next column
                    End If
                Else
                    ' The message is the quoted term followed by fixed text. It goes back through
                    ' errorText in both modes.
                    errorText = ValueFormatter.Quote(terms(termIndex), False) & StringTable.GetString(1169587)
                    If (checkOnly = True) Then
                        Return
                    End If

                    Err.Description = errorText
                    Err.Raise(33000)
                End If

            Next termIndex

            ReDim terms(0)
            text = ""
        End If

        ' With zero columns, or in check-only mode, the method returns before factors is resized,
        ' so the caller's array keeps its old contents.
        If (count <= 0 Or checkOnly = True) Then
            Return
        End If

        ' factors has count+1 slots and is used from 1. Each name and label is looked up by column
        ' number through CellWriter.
        ReDim factors(count)
        For termIndex = 1 To count
            factors(termIndex).Var.VarNo = columns(termIndex)
            factors(termIndex).VarName = CellWriter.GetVariableName(0, 0.0#, 0, factors(termIndex).Var.VarNo)
            factors(termIndex).VarLabel = CellWriter.GetVarLabel(factors(termIndex).Var.VarNo)

            factors(termIndex).C_Type = termTypes(termIndex)
            ' An empty or unset reference gives RefFlag 0 and an empty Ref. A numeric reference is
            ' read again as a Double, and any other reference is kept as text.
            If (Len(refValues(termIndex)) = 0) Then
                factors(termIndex).RefFlag = 0
                factors(termIndex).Ref = ""
            Else
                factors(termIndex).RefFlag = 1
                If (IsNumeric(refValues(termIndex)) = 0) Then
                    factors(termIndex).Ref = refValues(termIndex)
                Else
                    factors(termIndex).Ref = MathHelper.ReadDouble(refValues(termIndex))
                End If
            End If

        Next termIndex

    End Sub

    ''' <summary>
    ''' Builds InModel by joining the variable names with the 233995 separator. For MaxOrder 2, 3 or
    ''' 4, each variable with Fixed=1 also has its name repeated MaxOrder-1 more times. For example,
    ''' with MaxOrder 3, A (Fixed 1) and B (Fixed 2) give A,A,A,B. Case 0 first sets MaxOrder to
    ''' 10000 and then builds the same list as case 1. Any other MaxOrder leaves InModel unchanged.
    ''' </summary>
    Public Sub BuildInModelString(ByRef model As CategoryModels.MdlModelType)
        Dim varIndex As Integer
        Select Case model.MaxOrder
            Case 0
                If (model.MaxOrder = 0) Then
                    model.MaxOrder = 10000
                End If
                model.InModel = ""
                For varIndex = 1 To model.NumXVars
                    model.InModel = model.InModel & model.Vars(varIndex).VarName
                    If (varIndex < model.NumXVars) Then
                        model.InModel = model.InModel & StringTable.GetString(233995)
                    End If
                Next varIndex
            Case 1
                model.InModel = ""
                For varIndex = 1 To model.NumXVars
                    model.InModel = model.InModel & model.Vars(varIndex).VarName
                    If (varIndex < model.NumXVars) Then
                        model.InModel = model.InModel & StringTable.GetString(233995)
                    End If
                Next varIndex
            Case 2
                model.InModel = ""
                For varIndex = 1 To model.NumXVars
                    model.InModel = model.InModel & model.Vars(varIndex).VarName
                    If (model.Vars(varIndex).Fixed = 1) Then
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                    End If
                    If (varIndex < model.NumXVars) Then
                        model.InModel = model.InModel & StringTable.GetString(233995)
                    End If
                Next varIndex
            Case 3
                model.InModel = ""
                For varIndex = 1 To model.NumXVars
                    model.InModel = model.InModel & model.Vars(varIndex).VarName
                    If (model.Vars(varIndex).Fixed = 1) Then
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                    End If
                    If (varIndex < model.NumXVars) Then
                        model.InModel = model.InModel & StringTable.GetString(233995)
                    End If
                Next varIndex
            Case 4
                model.InModel = ""
                For varIndex = 1 To model.NumXVars
                    model.InModel = model.InModel & model.Vars(varIndex).VarName
                    If (model.Vars(varIndex).Fixed = 1) Then
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                        model.InModel = model.InModel & StringTable.GetString(233995) & model.Vars(varIndex).VarName
                    End If
                    If (varIndex < model.NumXVars) Then
                        model.InModel = model.InModel & StringTable.GetString(233995)
                    End If
                Next varIndex
        End Select
    End Sub

    ''' <summary>
    ''' Only MyType 0 and 1 have a field table. Its twelve entries are positions in cells, read
    ''' through fieldIds(0..11): names, response, numeric list, type option, reference option,
    ''' categorical text, frequency, extra variable, order choice, custom model text, custom order
    ''' and intercept.
    ''' </summary>
    Public Sub LoadModelFromData(ByVal modelType As Integer, ByRef model As CategoryModels.MdlModelType, ByRef cells() As ReportTypes.CellRecord)
        model.MyType = modelType
        Dim fieldIds() As Integer
        Dim refOption, typeOption, position, xIndex, cIndex, catIndex, varIndex As Integer
        Dim findText As String
        Dim replaceText As String
        Dim orderChoice As Object
        Select Case model.MyType
            Case 0
                fieldIds = {14, 1, 3, 203, 204, 98, 4, 2, 110, 148, 128, 6}
            Case 1
                fieldIds = {14, 1, 70, 203, 204, 71, 4, 2, 161, 164, 162, 166}
        End Select

        ' A System.Math method is called by name through late binding, with its name taken from
        ' the string table and its argument the cell value minus 1. NoInt is then |1 − Intercept|,
        ' so an Intercept of 1 gives 0 and an Intercept of 0 gives 1.
        model.Intercept = CInt(NewLateBinding.LateGet(Nothing, GetType(System.Math), StringTable.GetString(180515), New Object() {cells(fieldIds(11)).Values(0) - 1}, Nothing, Nothing, Nothing))
        model.NoInt = System.Math.Abs(1 - model.Intercept)
        model.VariableNames = cells(fieldIds(0)).Values(0)
        CellWriter.ReadVariables(cells(fieldIds(1)).Values(0), 0, 0, model.NumYVars, model.YVars)
        ' Only the first response variable is kept. With no response, FormError is set and nothing
        ' further is built.
        If (model.NumYVars > 1) Then
            model.NumYVars = 1
        ElseIf (model.NumYVars = 0) Then
            model.FormError = StringTable.GetString(1071188)
            Return
        End If

        CellWriter.ReadVariables(cells(fieldIds(2)).Values(0), 0, 0, model.NumNXVars, model.XVars)
        typeOption = cells(fieldIds(3)).Values(0)
        refOption = cells(fieldIds(4)).Values(0)
        ' checkOnly is not set here, so malformed categorical text raises error 33000 out of this
        ' method.
        ParseVariableList(cells(fieldIds(5)).Values(0), typeOption, refOption, model.NumCXVars, model.CVars)
        model.NumXVars = model.NumNXVars + model.NumCXVars
        CellWriter.ReadVariables(cells(fieldIds(6)).Values(0), 0, 0, model.NumFreqs, model.FVars)
        If (model.NumFreqs > 1) Then
            model.NumFreqs = 1
        End If

        CellWriter.ReadVariables(cells(fieldIds(7)).Values(0), 0, 0, model.NumTVars, model.TVars)
        If (model.NumTVars > 1) Then
            model.NumTVars = 1
        End If

        ' With NumVars set to the count of X variables plus 1, the response sits directly after
        ' every X variable. For example, with 2 numeric and 1 categorical variable: Vars(1..2) are
        ' numeric (Fixed 1), Vars(3) is categorical (Fixed 2), Vars(4) is the response, then the
        ' frequency variable (Fixed 4) and the extra variable (Fixed 1) if present.
        model.NumVars = model.NumXVars + 1
        model.YPos = model.NumVars
        model.YVarNo = model.YVars(1).Var.VarNo
        model.YName = ColumnWriter.FormatFactor(model.YVars(1), model.VariableNames, 0)
        ReDim model.Vars(model.NumVars)
        position = 0
        For xIndex = 1 To model.NumNXVars
            position = position + 1
            model.Vars(position) = model.XVars(xIndex).Clone()
            model.Vars(position).Fixed = 1
            ' If the response column also appears as an X variable, FormError is set and the
            ' method returns with Vars only partly filled.
            If (model.XVars(xIndex).Var.VarNo = model.YVarNo) Then
                model.FormError = StringTable.GetString(1071237)
                Return
            End If

        Next xIndex

        For cIndex = 1 To model.NumCXVars
            position = position + 1
            model.Vars(position) = model.CVars(cIndex).Clone()
            model.Vars(position).Fixed = 2
            ' Categorical variables are forced to the TextOrNumeric internal type, whatever their
            ' column type.
            model.Vars(position).Var.InternalType = _InternalType.TextOrNumeric
            If (model.CVars(cIndex).Var.VarNo = model.YVarNo) Then
                model.FormError = StringTable.GetString(1071237)
                Return
            End If

        Next cIndex

        position = position + 1
        model.Vars(position) = model.YVars(1).Clone()
        model.Vars(position).Fixed = 1
        If (model.NumFreqs > 0) Then
            model.NumVars = model.NumVars + 1
            ReDim Preserve model.Vars(model.NumVars)
            model.FPos = model.NumVars
            model.Vars(model.FPos) = model.FVars(1).Clone()
            model.FVarNo = model.FVars(1).Var.VarNo
            model.FName = ColumnWriter.FormatFactor(model.FVars(1), model.VariableNames, 0)
            model.Vars(model.FPos).Fixed = 4
        Else
            model.FPos = 0
        End If

        If (model.NumTVars > 0) Then
            model.NumVars = model.NumVars + 1
            ReDim Preserve model.Vars(model.NumVars)
            model.TPos = model.NumVars
            model.TName = ColumnWriter.FormatFactor(model.TVars(1), model.VariableNames, 0)
            model.Vars(model.NumVars) = model.TVars(1).Clone()
            model.TVarNo = model.TVars(1).Var.VarNo
            model.Vars(model.TPos).Fixed = 1
        Else
            model.TPos = 0
        End If

        ' Indices NumNXVars+1 up to NumNXVars+NumCXVars are exactly the slots filled by the
        ' categorical loop, so PrepareFactor reaches every categorical variable and the response.
        CellWriter.PrepareFactor(model.Vars(model.YPos))
        For catIndex = 1 To model.NumCXVars
            CellWriter.PrepareFactor(model.Vars(catIndex + model.NumNXVars))
        Next catIndex

        ' VLab and Vt are filled for slots 1..NumVars, with VLab(0) holding the fixed text.
        ' MaxColumnUsed ends as the highest column number referenced, including the frequency and
        ' extra variables.
        ReDim model.VLab(model.NumVars)
        model.VLab(0) = StringTable.GetString(387269)
        ReDim model.Vt(model.NumVars)
        model.MaxColumnUsed = 0
        For varIndex = 1 To model.NumVars
            model.VLab(varIndex) = ColumnWriter.FormatFactor(model.Vars(varIndex), model.VariableNames, 0)
            model.Vt(varIndex) = model.Vars(varIndex).Var.Clone()
            If (model.MaxColumnUsed < model.Vars(varIndex).Var.VarNo) Then
                model.MaxColumnUsed = model.Vars(varIndex).Var.VarNo
            End If
        Next varIndex

        ' Choices 0–3 map to MaxOrder 1–4, choice 4 maps to 0, and choice 5 to 5. Any other value
        ' leaves the previous MaxOrder in place.
        orderChoice = cells(fieldIds(8)).Values(0)
        If (orderChoice = 0) Then
            model.MaxOrder = 1
        ElseIf (orderChoice = 1) Then
            model.MaxOrder = 2
        ElseIf (orderChoice = 2) Then
            model.MaxOrder = 3
        ElseIf (orderChoice = 3) Then
            model.MaxOrder = 4
        ElseIf (orderChoice = 4) Then
            model.MaxOrder = 0
        ElseIf (orderChoice = 5) Then
            model.MaxOrder = 5
        End If

        ' Orders 0–4 are generated by BuildInModelString, and order 0 becomes 10000 there. Order 5
        ' means custom: the term text and the real maximum order are both read from cells, and the
        ' cell order then replaces 5.
        Select Case model.MaxOrder
            Case 0, 1, 2, 3, 4
                BuildInModelString(model)
            Case Else
                model.InModel = cells(fieldIds(9)).Values(0)
                model.MaxOrder = CInt(MathHelper.ReadDouble(cells(fieldIds(10)).Values(0)))
        End Select

        ' The term string is upper-cased, and the 339021 and 327846 texts are both mapped through
        ' the 50054 text before expansion. ExpandModelString may set FormError, which callers must
        ' check.
        model.InModel = UCase(model.InModel)
        findText = StringTable.GetString(339021)
        replaceText = StringTable.GetString(50054)
        model.InModel = ValueFormatter.ReplaceText(model.InModel, findText, replaceText)
        replaceText = StringTable.GetString(327846)
        findText = StringTable.GetString(50054)
        model.InModel = ValueFormatter.ReplaceText(model.InModel, replaceText, findText)
        Call LogLinearModelHelpers.ExpandModelString(model)
        If (Len(model.FormError) > 0) Then
            Return
        End If

    End Sub
End Module
End Namespace
