' Loads one analysis setup from a numbered array of report cells into an AnalysisData record. It
' copies scalar settings and tolerances and decodes the estimation type. It then builds the model
' variable list in a fixed order: covariates, classification factors plus one subject factor, then
' the single response. After checking that list, it builds the model text and the
' repeated-measures pattern, and applies the factors to the main and covariance models. Every
' setting is read from Values(0) of a cell at a fixed index, and any failure sets data.ErrMsg and
' returns early, so data may be only partly filled.
Imports FENBEFEN.Enums

Namespace Reporting
    Partial Module ModelDataLoader
        ''' <summary>
        ''' The highest cell index read is 254, so cells needs at least 255 entries. timeVar comes
        ''' back as the name of the flagged repeated (time) classification variable, or an empty
        ''' string when none is flagged.
        ''' </summary>
        Public Sub LoadSettings(ByRef data As Analysis3.AnalysisData, ByRef timeVar As String, ByRef cells() As ReportTypes.CellRecord)
            Dim classItems() As Factors.FactorType
            Dim j As Integer
            Dim groupVarIds() As Integer
            Dim n As Integer
            Dim x As Integer
            Dim modelText As String
            Dim numFound As Integer
            Dim repeatedVar As Integer
            Dim it As Integer
            Dim covText As String
            Dim found() As Factors.FactorType
            Dim mm As Integer
            Dim listStart As Integer
            Dim listKind As Integer
            Dim numExtra As Integer
            Dim numClass As Integer
            Dim row As Integer
            Dim x1 As Integer
            Dim eu As Integer
            Dim k As Integer
            Dim iq As Integer
            Dim gr As Integer
            Dim patternNo As Integer
            Dim fgx As Integer
            Dim ww As Integer
            Dim iw As Integer
            Dim ib1 As Integer
            Dim timeName As String
            With data
                .MaxInt = cells(248).Values(0)
                .MaxReal = 0
                .NumColsX = cells(77).Values(0)
                .NumRowsX = cells(78).Values(0)
                .NumCovStructures = cells(251).Values(0)
                .idVarID = cells(23).Values(0)
                .idSubjID = cells(24).Values(0)
                .Time1ID = cells(25).Values(0)
                .VarCol = cells(135).Values(0)
                .CorCol = cells(136).Values(0)
                .AR1FitID = cells(18).Values(0)
                .BandFitID = cells(21).Values(0)
                .NumSpatialCovModels = cells(75).Values(0)
                .NumNonSpatialCovModels = 0
                .MaxColUsed = cells(252).Values(0)
                ' NumNonSpatialCovModels was just set to 0, so this flag is set only when cell 75
                ' is positive; otherwise the field keeps whatever value data already held.
                If (.NumSpatialCovModels > 0 Or .NumNonSpatialCovModels > 0) Then .NumNonMSpatialCovModels = 1
                .Time2ID = cells(26).Values(0)
                .NumTime2Rows = cells(88).Values(0)
                If (.NumTime2Rows > 0 Or .Time2ID > 0 Or .NumSpatialCovModels > 0) Then .NumSpatialModels2d = 1
                .SubjColsID = cells(128).Values(0)
                .ICprecCol = cells(86).Values(0)
                .ZeroVarCol = cells(57).Values(0)
                If (.ZeroVarCol > 0 Or .ICprecCol > 0) Then .NumNonZeroCovModels = 1
                .NonZeroVar = MathHelper.ReadDouble(cells(73).Values(0))
                .CovStructCutoffAbs = cells(74).Values(0)
                ' A cell value of 1 maps to 0 and any other value maps to 2; the result is the
                ' second argument GetFormat uses for every row value below.
                If (.CovStructCutoffAbs = 1) Then
                    .CovStructCutoffAbs = 0
                Else
                    .CovStructCutoffAbs = 2
                End If
                .NumRowValues = 11
                ' New Integer(11) has 12 elements, 0 to 11. Slot 0 holds -1 and is not formatted,
                ' because the loop starts at 1. Slots 9 and 10 take cells 90 and 89 respectively,
                ' not in cell order.
                .intRowValues = New Integer(.NumRowValues) {}
                .intRowValues(0) = -1
                .intRowValues(1) = cells(80).Values(0)
                .intRowValues(2) = cells(81).Values(0)
                .intRowValues(3) = cells(82).Values(0)
                .intRowValues(4) = cells(83).Values(0)
                .intRowValues(5) = cells(84).Values(0)
                .intRowValues(6) = cells(85).Values(0)
                .intRowValues(7) = cells(87).Values(0)
                .intRowValues(8) = cells(72).Values(0)
                .intRowValues(10) = cells(89).Values(0)
                .intRowValues(9) = cells(90).Values(0)
                .intRowValues(11) = cells(91).Values(0)
                .snglRowValues = New String(.NumRowValues) {}
                For mm = 1 To .NumRowValues
                    .snglRowValues(mm) = ValueFormatter.GetFormat(.intRowValues(mm), .CovStructCutoffAbs)
                Next
                .EstType = cells(13).Values(0)
                ' Codes 0 to 3 are reversed (for example cell value 1 becomes EstType 2), and 4
                ' stays 4. Any other value keeps the raw value assigned on the line above.
                Select Case cells(13).Values(0)
                    Case 0
                        .EstType = 3
                    Case 1
                        .EstType = 2
                    Case 2
                        .EstType = 1
                    Case 3
                        .EstType = 0
                    Case 4
                        .EstType = 4
                End Select
                ' The tolerance is parsed with MathHelper.ReadDouble, like the calls around it.
                Dim TolStr As String = CStr(cells(201).Values(0))
                ' This one tolerance is shared with AModel and NonmissingCriterion below.
                .Tolerance = MathHelper.ReadDouble(cells(201).Values(0))
                .PJ.MaxIts = CInt(MathHelper.ReadDouble(cells(49).Values(0)))
                .AModel.MaxIter = CInt(MathHelper.ReadDouble(cells(200).Values(0)))
                .AModel.TolStr = MathHelper.ReadDouble(cells(198).Values(0))
                .AModel.Tolerance = .Tolerance
                .SearchTol = MathHelper.ReadDouble(cells(253).Values(0))
                .SameParamTestTolerance = MathHelper.ReadDouble(cells(254).Values(0))
                ' Inside this nested With, the outer record must be named as data, as with
                ' data.Tolerance and data.EstType.
                With .NonmissingCriterion
                    .Value = 0.0
                    .MinCount = 1
                    .Iter = CInt(MathHelper.ReadDouble(cells(46).Values(0)))
                    .MaxIter = 100
                    .Tolerance = data.Tolerance
                    .TolStr = MathHelper.ReadDouble(cells(198).Values(0))
                    .HarmIter = CInt(MathHelper.ReadDouble(cells(45).Values(0)))
                    .HalvingLimit = MathHelper.ReadDouble(cells(47).Values(0))
                    .ExpandLimit = MathHelper.ReadDouble(cells(48).Values(0))
                    ' This tests the mapped EstType, so 0 here means cell 13 held 3.
                    If (data.EstType = 0) Then
                        .REMLHarmTol = MathHelper.ReadDouble(cells(53).Values(0))
                    Else
                        .REMLHarmTol = MathHelper.ReadDouble(cells(228).Values(0))
                    End If
                End With
                .ErrorStatus = CInt(MathHelper.ReadDouble(cells(199).Values(0)))
                .SReq.Prec = 0.000006
                .UseND = 0
                .REMLHarmTol = CDbl(cells(21).Values(0))
                .ClassVars = New Integer(2) {}
                .ClassLevels = New Integer(2) {}
                ' XColN and XColL are parallel: for covariate row r, XColN(r) is the cell holding
                ' its variable and XColL(r) the cell holding its covariate text. Index 0 is
                ' unused, and cell 28 gives the row count; a count above 6 runs past these arrays.
                Dim XColN() As Integer = {0, 148, 203, 205, 211, 216, 220}
                Dim XColL() As Integer = {0, 180, 204, 206, 212, 217, 221}
                Dim FVars As String = ""
                For row = 1 To cells(28).Values(0)
                    FVars = FVars & cells(XColN(row)).Values(0) & StringTable.GetString(50054)
                Next
                ' The joined list, with rows separated by string 50054, is parsed into a count and
                ' a 1-based array of covariate factors.
                Call CellWriter.ReadVariables(FVars, 0, 0, .MxM.NumNXVars, .MxM.XVars)
                If (.MxM.NumNXVars > 0) Then
                    For x1 = 1 To .MxM.NumNXVars
                        covText = ""
                        ' Finds the first of the six rows whose first value matches this
                        ' covariate's variable number and uses that row's text. With no match, the
                        ' covariate text stays empty.
                        For x = 1 To 6
                            j = SpecParser.ReadFirstValue(0, cells(XColN(x)).Values(0))
                            If (j = .MxM.XVars(x1).Var.VarNo) Then
                                covText = cells(XColL(x)).Values(0)
                                Exit For
                            End If
                        Next
                        ModelHelpers.SetCovariateText(covText, .MxM.XVars(x1).MxM.COV)
                    Next
                End If
                ' Cells 6, 5 and 1 fill X2, X1 and Y; only the first parsed factor of each is
                ' kept.
                Call CellWriter.ReadVariables(cells(6).Values(0), 0, 0, numFound, found)
                If (numFound > 0) Then .X2 = CType(found(1).Clone(), Factors.FactorType)
                Call CellWriter.ReadVariables(cells(5).Values(0), 0, 0, numFound, found)
                If (numFound > 0) Then .X1 = CType(found(1).Clone(), Factors.FactorType)
                Call CellWriter.ReadVariables(cells(1).Values(0), 0, 0, numFound, found)
                ' More than one response is rejected here. Zero passes for now but is rejected at
                ' the second parse of cell 1 further down.
                Select Case numFound
                    Case 1
                        .Y = CType(found(1).Clone(), Factors.FactorType)
                    Case 0
                    Case Else
                        .ErrMsg = StringTable.GetString(1131802)
                        Exit Sub
                End Select
                numFound = 0
                .MxM.NumVars = .MxM.NumNXVars
                ' Mdl.Vars is 1-based; slot 0 stays unused here and in every array sized from
                ' NumVars below.
                ReDim .MxM.Mdl.Vars(.MxM.NumVars)
                For eu = 1 To .MxM.NumNXVars
                    ' Fixed = 1 marks covariates and Fixed = 2 marks classification factors. The
                    ' repeated-group lookup further down accepts only Fixed = 2 slots.
                    .MxM.XVars(eu).Fixed = 1
                    .MxM.Mdl.Vars(eu) = CType(.MxM.XVars(eu).Clone(), Factors.FactorType)
                Next
                ' Parallel arrays indexed by classification row 1 to 6: XColA holds the variable,
                ' XColV the type, XColT the base, XColC and XColR the two custom lists, and XColF
                ' the repeated flag.
                Dim XColA() As Integer = {0, 130, 60, 149, 150, 151, 152}
                Dim XColV() As Integer = {0, 4, 7, 10, 16, 19, 22}
                Dim XColT() As Integer = {0, 144, 36, 40, 44, 52, 56}
                Dim XColC() As Integer = {0, 34, 38, 42, 50, 54, 58}
                Dim XColR() As Integer = {0, 35, 39, 43, 51, 55, 59}
                Dim XColF() As Integer = {0, 161, 162, 163, 164, 165, 166}
                timeVar = ""
                Dim FVarsC As String = ""
                For row = 1 To cells(27).Values(0)
                    FVarsC = FVarsC & cells(XColA(row)).Values(0) & StringTable.GetString(50054)
                    ' When several rows are flagged, the last flagged row with a non-blank name
                    ' wins. For example, with rows 2 and 4 flagged, timeVar is row 4's name and
                    ' RepTimeVariable is 4.
                    If (cells(XColF(row)).Values(0) <> 0) Then
                        timeName = Trim(cells(XColA(row)).Values(0))
                        If (Len(timeName) > 0) Then
                            timeVar = timeName
                            .RepTimeVariable = row
                        End If
                    End If
                Next
                listStart = -1
                listKind = 5
                Call SpecParser.BuildFactors(FVarsC, listStart, listKind, numClass, classItems)
                If (numClass > 0) Then
                    For k = 1 To numClass
                        ' Cells 145 and 14 give each class's default type and base; a matching row
                        ' below overrides the type, and overrides the base only when that row's
                        ' base text is non-blank.
                        classItems(k).MxM.Class_Item.C_Type = cells(145).Values(0)
                        classItems(k).MxM.Class_Item.Base = Trim(cells(14).Values(0))
                        For x = 1 To 6
                            j = SpecParser.ReadFirstValue(0, cells(XColA(x)).Values(0))
                            If (j = classItems(k).Var.VarNo) Then
                                classItems(k).MxM.Class_Item.C_Type = cells(XColV(x)).Values(0)
                                Dim Base As String = Trim(cells(XColT(x)).Values(0))
                                If (Len(Base) > 0) Then classItems(k).MxM.Class_Item.Base = Base
                                ' For type 7, when both custom lists are present they fill Cust1
                                ' and Cust2. When only one is present, it always goes into Cust1,
                                ' even if it came from the second cell.
                                If (classItems(k).MxM.Class_Item.C_Type = 7) Then
                                    Dim Cust1 As String = Trim(cells(XColC(x)).Values(0))
                                    Dim Cust2 As String = Trim(cells(XColR(x)).Values(0))
                                    If (Len(Cust1) > 0 And Len(Cust2) > 0) Then
                                        classItems(k).MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust1, classItems(k).MxM.Class_Item.Cust1)
                                        classItems(k).MxM.Class_Item.NCust2 = StringSplitter.ParseCustom(0, Cust2, classItems(k).MxM.Class_Item.Cust2)
                                    ElseIf (Len(Cust1) > 0) Then
                                        classItems(k).MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust1, classItems(k).MxM.Class_Item.Cust1)
                                    ElseIf (Len(Cust2) > 0) Then
                                        classItems(k).MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust2, classItems(k).MxM.Class_Item.Cust1)
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' One extra classification factor with variable number 0 and subject type 1 always
                ' goes in the last CVars slot, and BIndex indexes it. With 3 classes, CVars(1..3)
                ' are the classes and CVars(4) is this factor, so BIndex = 4. It is the subject:
                ' each row its own.
                Dim CurFac(1) As Factors.FactorType
                CurFac(1).Var.VarNo = 0
                numExtra = 0
                ' numExtra is 0, so the count is the parsed classes plus the one subject factor.
                .MxM.NumCXVars = numClass + numExtra + 1
                .MxM.CVars = New Factors.FactorType(.MxM.NumCXVars) {}
                If (numClass > 0) Then
                    For n = 1 To numClass
                        .MxM.CVars(n) = CType(classItems(n).Clone(), Factors.FactorType)
                    Next
                End If
                .BIndex = .MxM.NumCXVars
                .ClassLevels(0) = 0
                CurFac(1).SubjectType = 1
                .MxM.CVars(.BIndex) = CType(CurFac(1).Clone(), Factors.FactorType)
                .SubjectVar = CurFac(1)
                .MxM.NumVars = .MxM.NumVars + .MxM.NumCXVars
                ' For example, 2 covariates and 3 classes give Vars(1..2) for the covariates,
                ' Vars(3..5) for the classes and Vars(6) for the subject. The response is appended
                ' later at slot 7.
                ReDim Preserve .MxM.Mdl.Vars(.MxM.NumVars)
                For n = 1 To .MxM.NumCXVars
                    ' Each classification and subject factor is prepared, marked Fixed = 2 and
                    ' typed TextOrNumeric before it is copied after the covariates.
                    CellWriter.PrepareFactor(.MxM.CVars(n))
                    .MxM.CVars(n).Fixed = 2
                    .MxM.CVars(n).Var.InternalType = _InternalType.TextOrNumeric
                    .MxM.Mdl.Vars(n + .MxM.NumNXVars) = CType(.MxM.CVars(n).Clone(), Factors.FactorType)
                Next
                .MxM.Mdl.NumXVars = .MxM.NumVars
                If (.MxM.NumVars <= 0) Then
                    .ErrMsg = StringTable.GetString(1131891)
                    Exit Sub
                End If
                ' Cell 1 is parsed again for the model's Y list. Only the first factor is kept,
                ' and it becomes the last model variable, recorded in YPos.
                Call CellWriter.ReadVariables(cells(1).Values(0), 0, 0, .MxM.NumYVars, .MxM.YVars)
                If (.MxM.NumYVars > 0) Then
                    .MxM.NumYVars = 1
                    .MxM.NumVars = .MxM.NumVars + 1
                    ReDim Preserve .MxM.Mdl.Vars(.MxM.NumVars)
                    .MxM.Mdl.Vars(.MxM.NumVars) = CType(.MxM.YVars(1).Clone(), Factors.FactorType)
                    .MxM.YPos = .MxM.NumVars
                Else
                    .ErrMsg = StringTable.GetString(1132010)
                    Exit Sub
                End If
                ' Vt and VLab are sized to the final variable count, including the response;
                ' VLab(0) holds a fixed header text.
                ReDim .MxM.Vt(.MxM.NumVars)
                ReDim .MxM.Mdl.VLab(.MxM.NumVars)
                .MxM.Mdl.VLab(0) = StringTable.GetString(387269)
                .MxM.MaxColUsed = 0
                ' MxM.MaxColUsed ends as the highest variable number among all model variables.
                For iq = 1 To .MxM.NumVars
                    .MxM.Mdl.VLab(iq) = ColumnWriter.FormatFactor(.MxM.Mdl.Vars(iq), .MaxReal, 0)
                    .MxM.Vt(iq) = CType(.MxM.Mdl.Vars(iq).Var.Clone(), DataTypes.ValueType)
                    If (.MxM.MaxColUsed < .MxM.Vt(iq).VarNo) Then .MxM.MaxColUsed = .MxM.Vt(iq).VarNo
                Next
                ' x is always the response slot, so this compares the response's variable number
                ' with every covariate, classification and subject slot, and fails naming the
                ' response on the first clash.
                For n = 1 To .MxM.NumVars - 1
                    x = .MxM.NumVars
                    If (.MxM.Vt(x).VarNo = .MxM.Vt(n).VarNo) Then
                        .ErrMsg = StringTable.GetString(1132099) & .MxM.Mdl.Vars(x).VarName & StringTable.GetString(1132144)
                        Exit Sub
                    End If
                Next
                .MxM.Precision = Math.Abs(cells(17).Values(0))
                modelText = ""
                ' Both arrays are rebuilt with the row-count cell in front: 27 before the
                ' classification variable cells and 28 before the covariate variable cells, in the
                ' form SetupModelFromLists reads them.
                XColA = {27, 130, 60, 149, 150, 151, 152}
                XColF = {28, 148, 203, 205, 211, 216, 220}
                ' Any exception while building the model text is reduced to one fixed message.
                ' ProtectTokens is applied before the text is stored.
                Try
                    Call ModelBuilder2.SetupModelFromLists(cells, 1, 1, XColA, XColF, 167, 8, 169, 100, modelText, .SigRegModel.MaxOrder)
                    modelText = SpecParser.ProtectTokens(modelText)
                    .MxM.ModelText = modelText
                Catch ex As Exception
                    .ErrMsg = StringTable.GetString(1132251)
                    Exit Sub
                End Try
                modelText = ""
                x = 0
                ' SBlock is 0, so DPred and CovModel are resized to the single index 0, and the
                ' covariance-model loop further down runs from 1 to 0.
                .SBlock = x
                ReDim Preserve .DPred(x)
                ReDim Preserve .CovModel(x)
                ' AC gets slots 0 to 5 here and is trimmed to x slots after the pattern loop.
                ReDim .AC(5)
                x = 0
                ' The loop body runs once, so one repeated pattern is built in AC(1).
                For gr = 1 To 1
                    x = x + 1
                    ' timeVar is parsed into a count and a 1-based list of variable ids; only the
                    ' first id is used.
                    Call SpecParser.ParseIndexList(0, timeVar, ReportSettings.SheetColumnCount, repeatedVar, groupVarIds, False, "")
                    With .AC(x)
                        patternNo = 1
                        .PatternName = StringTable.GetString(863924)
                        .Heterogeneous = 0
                        .Pattern = patternNo
                        ' The id is matched against model slots by variable number, and only a
                        ' classification slot (Fixed = 2) is accepted. A covariate with the same
                        ' number does not count. If no match is found, the error message names
                        ' timeVar.
                        If (repeatedVar >= 1) Then
                            .GroupVar.Id = groupVarIds(1)
                            fgx = 0
                            For n = 1 To data.MxM.NumVars
                                If (.GroupVar.Id = data.MxM.Mdl.Vars(n).Var.VarNo) Then
                                    If (data.MxM.Mdl.Vars(n).Fixed = 2) Then
                                        ' From here GroupVar.Id holds the model slot index, not
                                        ' the variable number it was matched on.
                                        .GroupVar.Id = n
                                        .GroupVar.Var = data.MxM.Mdl.Vars(n)
                                        fgx = 1
                                        Exit For
                                    End If
                                End If
                            Next
                            If (fgx = 0) Then
                                data.ErrMsg = StringTable.GetString(558355) & timeVar
                                Exit Sub
                            End If
                        Else
                            .GroupVar.Id = 0
                        End If
                    End With
                Next
                If (x = 0) Then
                    .ErrMsg = StringTable.GetString(1132290)
                    Exit Sub
                End If
                .NumRepeated = x
                ReDim Preserve .AC(x)
                ' The main model's factors are applied over the full variable list, and any text
                ' ApplyFactor leaves in MxM.Err becomes data.ErrMsg.
                Call ModelHelpers.ApplyFactor(.MxM, .MxM.NumVars, .MxM.Mdl.Vars)
                If (Len(.MxM.Err) > 0) Then
                    .ErrMsg = .MxM.Err
                    Exit Sub
                End If
                ' For each covariance model, every custom list must contain a class whose CustNum
                ' equals the model's MaxCust. Otherwise the error names the list number and that
                ' model's text.
                For it = 1 To .SBlock
                    Call ModelHelpers.ApplyFactor(.CovModel(it), .MxM.NumVars, .MxM.Mdl.Vars)
                    For iw = 1 To .CovModel(it).NumCustoms
                        ww = 0
                        For ib1 = 1 To .CovModel(it).CustList(iw).NumClasses
                            If (.CovModel(it).CustList(iw).Classes(ib1).CustNum = .CovModel(it).MaxCust) Then
                                ww = iw
                                Exit For
                            End If
                        Next
                        If (ww = 0) Then
                            .ErrMsg = StringTable.GetString(892678) & iw & StringTable.GetString(1132389) & .CovModel(it).ModelText & StringTable.GetString(1132434)
                            Exit Sub
                        End If
                    Next
                    If (Len(.CovModel(it).Err) > 0) Then
                        .ErrMsg = .CovModel(it).Err
                        Exit Sub
                    End If
                Next
                ' Cell 12 chooses between two fixed model-form texts: 0 selects one, and any other
                ' value selects the other.
                .MLiteral = cells(12).Values(0)
                If (.MLiteral = 0) Then
                    .LLModelForm = StringTable.GetString(737141)
                Else
                    .LLModelForm = StringTable.GetString(1132515)
                End If
            End With
        End Sub
    End Module
End Namespace
