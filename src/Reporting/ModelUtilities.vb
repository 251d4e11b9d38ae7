' Prepares a categorical model record for reporting. LoadModel reads its settings from an array of
' cell records and fills the variable list, calling ParseFactorSpec for the categorical variables
' and BuildInModelString for the fixed term orders, then hands the model string to
' ExpandModelString. ParseFactorSpec turns a text formula of column references into a 1-based
' factor array. BuildLabels reads the terms in df and the VLab labels that LoadModel fills, and
' builds the per-term and per-axis labels. Errors surface either as FormError text with an early
' exit or as error 33000.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Module ModelUtilities
    ''' <summary>
    ''' Fills each term's Label and a one-entry LSMean label, builds XLab with a two-line split into
    ''' XLab1/XLab2, then indexes the X variables flagged CatVarIdUsed. With Code 0, slot 0 takes
    ''' the fixed placeholder label and term 1 is left out: slots 1..NumXs-1 take df(2..NumXs). Any
    ''' other Code puts df(1..NumXs) in slots 1..NumXs and leaves slot 0 unset. The last slot always
    ''' holds the Y label. Example: with NumXs=3, Code 0 gives M=3 and Y in XLab(3); Code 1 gives
    ''' M=4 and Y in XLab(4).
    ''' </summary>
    Public Sub BuildLabels(ByRef Code As Integer,
                           ByRef YNo As Integer,
                           ByRef RefNo As Integer,
                           ByRef Mdl As CategoryModels.MdlModelType)
        Dim i, j, M, N As Integer
        Dim Temp As String
        Const Min As Integer = 1
        Dim TempL, Sep As String
        For i = Min To Mdl.NumXs
            j = i - 1
            Temp = ""
            ' A term with no variables gets the same fixed label used for VLab(0) and XLab(0), for
            ' both its full and LSMean label; otherwise BuildDesignLabel supplies both.
            If Mdl.df(i).NumVars = 0 Then
                Temp = StringTable.GetString(387269)
                TempL = Temp
            Else
                ModelBuilder2.BuildDesignLabel(i, RefNo, Mdl, Temp, TempL)
            End If
            Mdl.df(i).Label = Temp
            ' ReDim discards any earlier LSMean entries, leaving exactly one entry at index 0.
            ReDim Mdl.df(i).LSMean(0)
            Mdl.df(i).LSMean(0).Ls.Label = TempL
        Next i
        If Code = 0 Then
            M = Mdl.NumXs
            ReDim Mdl.XLab(M)
            ReDim Mdl.XLab1(M)
            ReDim Mdl.XLab2(M)
            ' With no terms, M is 0 and the single XLab slot is left unset.
            If Mdl.NumXs > 0 Then
                Mdl.XLab(0) = StringTable.GetString(387269)
                Mdl.XLab(M) = Mdl.VLab(YNo)
                For j = 1 To Mdl.NumXs - 1
                    Mdl.XLab(j) = Mdl.df(j + 1).Label
                Next j
            End If
        Else
            M = Mdl.NumXs + 1
            ReDim Mdl.XLab(M)
            ReDim Mdl.XLab1(M)
            ReDim Mdl.XLab2(M)
            Mdl.XLab(M) = Mdl.VLab(YNo)
            For j = 1 To Mdl.NumXs
                Mdl.XLab(j) = Mdl.df(j).Label
            Next j
        End If
        For j = 0 To M
            If InStr(Mdl.XLab(j), StringTable.GetString(193246)) Then
                Sep = StringTable.GetString(193246)
                ValueFormatter.SplitLabel(Sep, Mdl.XLab(j), Mdl.XLab1(j), Mdl.XLab2(j))
            ElseIf Len(Mdl.XLab(j)) <= 12 Then
                Mdl.XLab1(j) = Mdl.XLab(j)
                Mdl.XLab2(j) = ""
            ElseIf InStr(Mdl.XLab(j), StringTable.GetString(231553)) Then
                Sep = StringTable.GetString(231553)
                ValueFormatter.SplitLabel(Sep, Mdl.XLab(j), Mdl.XLab1(j), Mdl.XLab2(j))
            Else
                Sep = ""
                ValueFormatter.SplitLabel(Sep, Mdl.XLab(j), Mdl.XLab1(j), Mdl.XLab2(j))
            End If
        Next j
        For i = 1 To Mdl.NumXVars
            If Mdl.Vars(i).CatVarIdUsed = 1 Then Mdl.NumCatVarIdUsed = Mdl.NumCatVarIdUsed + 1
        Next i
        ' CatVarIdUsed lists the positions in Vars of the flagged variables, in order. For
        ' example, flags on variables 2 and 5 give CatVarIdUsed(1)=2 and CatVarIdUsed(2)=5.
        ReDim Mdl.CatVarIdUsed(Mdl.NumCatVarIdUsed)
        N = 0
        For i = 1 To Mdl.NumXVars
            If Mdl.Vars(i).CatVarIdUsed = 1 Then
                N = N + 1
                Mdl.CatVarIdUsed(N) = i
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Ok returns the number of columns found, and 0 for blank or empty input. XS is resized to
    ''' 1..Ok and filled only when ExErr is False. With ExErr True the call counts columns and
    ''' reports the first unreadable term in ErrStr, but never builds XS. InCol and MaxCol are
    ''' passed through to ParseTermSpec.
    ''' </summary>
    Public Sub ParseFactorSpec(ByRef XVARS As Object, ByRef InCol As Integer, ByRef MaxCol As Integer, ByRef Ok As Integer, ByRef XS() As Factors.FactorType, Optional ByVal ExErr As Boolean = False, Optional ByRef ErrStr As String = "")
        Dim TermType As Integer
        Dim xx, Max, i As Integer
        Dim RefStr As String
        Dim sXVars As String
        Dim tList() As String = New String(0) {}
        Dim tList1() As String = New String(0) {}
        Dim x() As Object = New Object(0) {}
        Dim TypeList() As Integer = New Integer(0) {}
        Dim Col, FirstCol, LastCol As Integer
        Dim C() As Integer = New Integer(0) {}
        sXVars = Trim(XVARS)
        If ButtonMetrics.IsBlank(sXVars) Then
            Ok = 0
            Return
        End If
        '*** normalize the separators in the formula ***
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(119935), StringTable.GetString(50054))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(49370), StringTable.GetString(37189))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(525174), StringTable.GetString(233986))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(476397), StringTable.GetString(233986))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(525179), StringTable.GetString(341362))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(525184), StringTable.GetString(341362))
        ' The plain substitutions above unify the delimiters first, because ReplaceBetween and
        ' ReplaceOutside act on text according to its position relative to delimiter strings. The
        ' last three ReplaceText calls then map the intermediate markers onto InteractionSymbol
        ' and TermSeparator.
        sXVars = StringSplitter.ReplaceBetween(sXVars, StringTable.GetString(50054), StringTable.GetString(37189), StringTable.GetString(36888))
        sXVars = StringSplitter.ReplaceOutside(sXVars, StringTable.GetString(37148), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
        sXVars = StringSplitter.ReplaceOutside(sXVars, StringTable.GetString(76846), StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
        sXVars = StringSplitter.ReplaceOutside(sXVars, DataTypes.TermSeparator, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
        sXVars = StringSplitter.ReplaceOutside(sXVars, DataTypes.InteractionSymbol, StringTable.GetString(525189), StringTable.GetString(37189), StringTable.GetString(36888))
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(37148), DataTypes.InteractionSymbol)
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(76846), DataTypes.InteractionSymbol)
        sXVars = ValueFormatter.ReplaceText(sXVars, StringTable.GetString(525189), DataTypes.TermSeparator)
        '*** if there is a length on the string, continue
        If Len(sXVars) < 1 Then
            Ok = 0
        Else
            ReDim tList(1)
            ReDim tList1(1)
            ' C, x and TypeList grow in blocks of 100 (see the Ok > Max check), so appending
            ' columns causes a resize only once per 100 entries; index 0 is unused.
            Max = 100
            ReDim C(Max)
            ReDim x(Max)
            ReDim TypeList(Max)
            RefStr = ""
            ' i receives the term count, and tList is read from 1 to i. Text containing
            ' InteractionSymbol is split on that symbol; otherwise SplitTerms splits it.
            If InStr(sXVars, DataTypes.InteractionSymbol) > 0 Then
                i = StringSplitter.SplitBy(sXVars, DataTypes.InteractionSymbol, tList)
            Else
                i = StringSplitter.SplitTerms(sXVars, tList)
            End If
            Ok = 0
            ' A zero SheetColumnCount would reject every column in the range check below, so 256 is used
            ' as the limit in that case.
            If ReportSettings.SheetColumnCount = 0 Then ReportSettings.SheetColumnCount = 256
            For xx = 1 To i
                ' ParseTermSpec returns the term's column range, its optional reference text and
                ' its TermType. A FirstCol of 0 or less marks the term as unreadable. A range adds
                ' one entry per column: range 3..5 appends columns 3, 4 and 5, all sharing the
                ' term's type and reference.
                ModelBuilder2.ParseTermSpec(tList(xx), FirstCol, LastCol, RefStr, TermType, InCol, MaxCol)
                If FirstCol > 0 Then
                    If FirstCol > LastCol Then MathHelper.Swap(FirstCol, LastCol)
                    ' Columns outside 1..SheetColumnCount are dropped without error. Because of the
                    ' default set above, the upper bound is never 0.
                    If 0 < FirstCol And LastCol <= ReportSettings.SheetColumnCount And FirstCol <= ReportSettings.SheetColumnCount And LastCol > 0 Then
                        For Col = FirstCol To LastCol
                            Ok = Ok + 1
                            If Ok > Max Then
                                Max = Max + 100
                                ReDim Preserve C(Max)
                                ReDim Preserve x(Max)
                                ReDim Preserve TypeList(Max)
                            End If
                            C(Ok) = Col
                            ' Type and reference are recorded only for terms with reference text.
                            ' Numeric text is stored as a Double, and other text as the string
                            ' itself.
                            If Len(RefStr) > 0 Then
                                TypeList(Ok) = TermType
                                If IsNumeric(RefStr) Then
                                    x(Ok) = MathHelper.ReadDouble(RefStr)
                                Else
                                    x(Ok) = RefStr
                                End If
                            End If
                        Next Col
                    End If
                Else
                    '***Error message if the term cannot be read
                    ErrStr = ValueFormatter.FormatTerm(tList(xx), False) & StringTable.GetString(1169587)
                    ' With ExErr, the sub returns here and Ok keeps the count reached so far.
                    ' Otherwise error 33000 is raised with ErrStr as its description.
                    If ExErr Then Return
                    Err.Description = ErrStr
                    Err.Raise(33000)
                End If
            Next xx
            ReDim tList(0)
            ReDim tList1(0)
            sXVars = ""
        End If
        '   *** no variables found ***
        If Ok <= 0 Or ExErr Then Return
        ' Each entry takes its column number, then the variable name and label looked up from that
        ' column, and the term type.
        ReDim XS(Ok)
        For xx = 1 To Ok
            XS(xx).Var.VarNo = C(xx)
            XS(xx).VarName = CellWriter.GetVariableName(0, 0, 0, XS(xx).Var.VarNo)
            XS(xx).VarLabel = CellWriter.GetVarLabel(XS(xx).Var.VarNo)
            XS(xx).C_Type = TypeList(xx)
            ' Len of an entry never assigned (Nothing) is 0, so columns without a reference get
            ' RefFlag 0 and an empty Ref.
            If Len(x(xx)) = 0 Then
                XS(xx).RefFlag = 0
                XS(xx).Ref = ""
            Else
                XS(xx).RefFlag = 1
                If IsNumeric(x(xx)) = 0 Then XS(xx).Ref = x(xx) Else XS(xx).Ref = MathHelper.ReadDouble(x(xx))
            End If
        Next xx
    End Sub

    ''' <summary>
    ''' Joins the variable names with a fixed separator into InModel. For orders 0 and 1 each name
    ''' appears once. For orders 2, 3 and 4, a variable with Fixed=1 has its name repeated that many
    ''' times. Example with MaxOrder 2, A (Fixed 1), B (Fixed 2) and separator s: "AsAsB". Other
    ''' orders leave InModel unchanged.
    ''' </summary>
    Public Sub BuildInModelString(ByRef Mdl As CategoryModels.MdlModelType)
        Dim i As Integer
        Select Case Mdl.MaxOrder
            Case 0
                ' Order 0 is also turned into 10000 here, so the caller sees MaxOrder 10000
                ' afterwards.
                If Mdl.MaxOrder = 0 Then Mdl.MaxOrder = 10000
                Mdl.InModel = ""
                For i = 1 To Mdl.NumXVars
                    Mdl.InModel = Mdl.InModel & Mdl.Vars(i).VarName
                    If i < Mdl.NumXVars Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995)
                Next i
            Case 1
                Mdl.InModel = ""
                For i = 1 To Mdl.NumXVars
                    Mdl.InModel = Mdl.InModel & Mdl.Vars(i).VarName
                    If i < Mdl.NumXVars Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995)
                Next i
            Case 2
                Mdl.InModel = ""
                For i = 1 To Mdl.NumXVars
                    Mdl.InModel = Mdl.InModel & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If i < Mdl.NumXVars Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995)
                Next i
            Case 3
                Mdl.InModel = ""
                For i = 1 To Mdl.NumXVars
                    Mdl.InModel = Mdl.InModel & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If i < Mdl.NumXVars Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995)
                Next i
            Case 4
                Mdl.InModel = ""
                For i = 1 To Mdl.NumXVars
                    Mdl.InModel = Mdl.InModel & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If Mdl.Vars(i).Fixed = 1 Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995) & Mdl.Vars(i).VarName
                    If i < Mdl.NumXVars Then Mdl.InModel = Mdl.InModel & StringTable.GetString(233995)
                Next i
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Type picks a table of twelve record indices into Epsi, and each setting is read from
    ''' Epsi(Num(n)).Values(0). Vars is laid out as plain X variables (Fixed 1), then categorical
    ''' ones (Fixed 2), then Y at YPos, then the optional frequency and T variables. Example: 2
    ''' plain, 1 categorical and a frequency variable give Y at 4, FPos 5, TPos 0 and NumVars 5.
    ''' </summary>
    Public Sub LoadModel(ByVal [Type] As Integer,
                         ByRef Mdl As CategoryModels.MdlModelType,
                         ByRef Epsi() As ReportTypes.CellRecord)
        Dim j, kv1, kv2, k As Integer
        Dim Num() As Integer
        Dim Code As Object
        Mdl.MyType = [Type]
        Select Case Mdl.MyType
            Case 0
                Num = New Integer() {14, 1, 3, 203, 204, 98, 4, 2, 110, 148, 128, 6}
            Case 1
                Num = New Integer() {14, 1, 70, 203, 204, 71, 4, 2, 161, 164, 162, 166}
        End Select
        ' Calls a Math method chosen by name at runtime on Values(0)-1 and converts the result to
        ' an integer. NoInt is then the opposite flag: Intercept 1 gives NoInt 0, and Intercept 0
        ' gives 1.
        Mdl.Intercept = CInt(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {Epsi(Num(11)).Values(0) - 1}, Nothing, Nothing, Nothing))
        Mdl.NoInt = Math.Abs(1 - Mdl.Intercept)
        Mdl.VariableNames = CInt(Epsi(Num(0)).Values(0))
        Call CellWriter.ReadVariables(Epsi(Num(1)).Values(0), 0, 0, Mdl.NumYVars, Mdl.YVars)
        ' Only the first Y variable is used. Without any Y, FormError is set and nothing further
        ' is built.
        If Mdl.NumYVars > 1 Then
            Mdl.NumYVars = 1
        ElseIf Mdl.NumYVars = 0 Then
            Mdl.FormError = StringTable.GetString(1071188)
            Exit Sub
        End If
        Call CellWriter.ReadVariables(Epsi(Num(2)).Values(0), 0, 0, Mdl.NumNXVars, Mdl.XVars)
        kv1 = CInt(Epsi(Num(3)).Values(0))
        kv2 = CInt(Epsi(Num(4)).Values(0))
        ' The count goes into NumCXVars and the factors into CVars. With ExErr False, an
        ' unreadable term raises error 33000 out of LoadModel.
        Call ParseFactorSpec(Epsi(Num(5)).Values(0), kv1, kv2, Mdl.NumCXVars, Mdl.CVars, False)
        Mdl.NumXVars = Mdl.NumNXVars + Mdl.NumCXVars
        Call CellWriter.ReadVariables(Epsi(Num(6)).Values(0), 0, 0, Mdl.NumFreqs, Mdl.FVars)
        If Mdl.NumFreqs > 1 Then Mdl.NumFreqs = 1
        Call CellWriter.ReadVariables(Epsi(Num(7)).Values(0), 0, 0, Mdl.NumTVars, Mdl.TVars)
        If Mdl.NumTVars > 1 Then Mdl.NumTVars = 1
        ' The extra slot is reserved directly after the X variables for Y.
        Mdl.NumVars = Mdl.NumXVars + 1          'Model has ONLY ONE Y variable
        Mdl.YPos = Mdl.NumVars               'Model has ONLY ONE Y variable
        Mdl.YVarNo = Mdl.YVars(1).Var.VarNo
        Mdl.YName = ColumnWriter.FormatFactor(Mdl.YVars(1), Mdl.VariableNames, 0)
        ReDim Mdl.Vars(Mdl.NumVars)
        k = 0
        For j = 1 To Mdl.NumNXVars
            k = k + 1
            Mdl.Vars(k) = Mdl.XVars(j).Clone
            Mdl.Vars(k).Fixed = 1
            ' An X variable on the same column as Y stops loading with FormError set, leaving Vars
            ' only partly filled.
            If Mdl.XVars(j).Var.VarNo = Mdl.YVarNo Then
                Mdl.FormError = StringTable.GetString(1071237)
                Exit Sub

            End If
        Next j
        For j = 1 To Mdl.NumCXVars
            k = k + 1
            Mdl.Vars(k) = Mdl.CVars(j).Clone
            Mdl.Vars(k).Fixed = 2
            Mdl.Vars(k).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            If Mdl.CVars(j).Var.VarNo = Mdl.YVarNo Then
                Mdl.FormError = StringTable.GetString(1071237)
                Exit Sub

            End If
        Next j
        k = k + 1
        Mdl.Vars(k) = Mdl.YVars(1).Clone
        Mdl.Vars(k).Fixed = 1
        ' The frequency and T variables each extend Vars by one slot with ReDim Preserve, and
        ' their positions are recorded. A position of 0 means the variable is absent.
        If Mdl.NumFreqs > 0 Then
            Mdl.NumVars = Mdl.NumVars + 1
            ReDim Preserve Mdl.Vars(Mdl.NumVars)
            Mdl.FPos = Mdl.NumVars
            Mdl.Vars(Mdl.FPos) = Mdl.FVars(1).Clone
            Mdl.FVarNo = Mdl.FVars(1).Var.VarNo
            Mdl.FName = ColumnWriter.FormatFactor(Mdl.FVars(1), Mdl.VariableNames, 0)
            Mdl.Vars(Mdl.FPos).Fixed = 4
        Else
            Mdl.FPos = 0
        End If
        If Mdl.NumTVars > 0 Then
            Mdl.NumVars = Mdl.NumVars + 1
            ReDim Preserve Mdl.Vars(Mdl.NumVars)
            Mdl.TPos = Mdl.NumVars
            Mdl.TName = ColumnWriter.FormatFactor(Mdl.TVars(1), Mdl.VariableNames, 0)
            Mdl.Vars(Mdl.NumVars) = Mdl.TVars(1).Clone
            Mdl.TVarNo = Mdl.TVars(1).Var.VarNo
            Mdl.Vars(Mdl.TPos).Fixed = 1
        Else
            Mdl.TPos = 0
        End If
        ' PrepareFactor runs only on Y and on the categorical X variables, which occupy slots
        ' NumNXVars+1 to NumNXVars+NumCXVars.
        Call CellWriter.PrepareFactor(Mdl.Vars(Mdl.YPos))
        For j = 1 To Mdl.NumCXVars
            Call CellWriter.PrepareFactor(Mdl.Vars(j + Mdl.NumNXVars))
        Next j
        ' VLab(0) gets the same fixed label BuildLabels uses for empty terms. MaxColumnUsed ends
        ' as the largest column number among all Vars.
        ReDim Mdl.VLab(Mdl.NumVars)
        Mdl.VLab(0) = StringTable.GetString(387269)
        ReDim Mdl.Vt(Mdl.NumVars)
        Mdl.MaxColumnUsed = 0
        For j = 1 To Mdl.NumVars
            Mdl.VLab(j) = ColumnWriter.FormatFactor(Mdl.Vars(j), Mdl.VariableNames, 0)
            Mdl.Vt(j) = Mdl.Vars(j).Var.Clone
            If Mdl.MaxColumnUsed < Mdl.Vars(j).Var.VarNo Then Mdl.MaxColumnUsed = Mdl.Vars(j).Var.VarNo
        Next j
        Code = Epsi(Num(8)).Values(0)
        ' Code maps 0→1, 1→2, 2→3, 3→4, 4→0 and 5→5. Any other value leaves MaxOrder as it was.
        If Code = 0 Then
            Mdl.MaxOrder = 1
        ElseIf Code = 1 Then
            Mdl.MaxOrder = 2
        ElseIf Code = 2 Then
            Mdl.MaxOrder = 3
        ElseIf Code = 3 Then
            Mdl.MaxOrder = 4
        ElseIf Code = 4 Then
            Mdl.MaxOrder = 0
        ElseIf Code = 5 Then
            Mdl.MaxOrder = 5
        End If
        ' Orders 0 to 4 build InModel from Vars. Any other order takes InModel text and a new
        ' MaxOrder from two further records; for example, Code 5 ends with MaxOrder read from
        ' Num(10).
        Select Case Mdl.MaxOrder
            Case 0
                Call BuildInModelString(Mdl)
            Case 1
                Call BuildInModelString(Mdl)
            Case 2
                Call BuildInModelString(Mdl)
            Case 3
                Call BuildInModelString(Mdl)
            Case 4
                Call BuildInModelString(Mdl)
            Case Else
                Mdl.InModel = CStr(Epsi(Num(9)).Values(0))
                Mdl.MaxOrder = CInt(MathHelper.ReadDouble(Epsi(Num(10)).Values(0)))
        End Select
        ' ExpandModelString receives the model string uppercased and with two text substitutions
        ' applied; it may set FormError.
        Mdl.InModel = UCase(Mdl.InModel)
        Mdl.InModel = ValueFormatter.ReplaceText(Mdl.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
        Mdl.InModel = ValueFormatter.ReplaceText(Mdl.InModel, StringTable.GetString(327846), StringTable.GetString(50054))
        Call LogLinearModelHelpers.ExpandModelString(Mdl)
        If Len(Mdl.FormError) > 0 Then
            Exit Sub
        End If
    End Sub
End Module
End Namespace
