' Turns report-spec cells into factor descriptors for the break variables and the Y variables of a
' report, and computes value ranges over the data rows. Each loader reads the value of the first
' paragraph in the spec cells `Cardpara` chosen by the caller's indices (an index of zero or less
' means "not given"). It fills the entries of `FactorList` from index 1 and writes the matching
' counts into `Breaks`. Each filled entry gets its format, name, label and the shared
' missing-value list through `CellWriter`. `ComputeVariableRanges` then scans every allowed row to
' store minimum and maximum for a run of those entries.
Namespace Reporting
    Friend Module BreakVariableLoader
        ''' <summary>
        ''' Collects up to eight break variables, one slot for the cluster cell and one for each of
        ''' `ncod1`..`ncod7`, into the front of `FactorList`. `FactorList` is not resized here, so
        ''' it must already reach index `Breaks.NumBreakVars`.
        ''' </summary>
        Public Sub LoadBreakVariables(ByRef ncluster As Integer, ByRef ncod1 As Integer, ByRef ncod2 As Integer, ByRef ncod3 As Integer, ByRef ncod4 As Integer, ByRef ncod5 As Integer, ByRef ncod6 As Integer, ByRef ncod7 As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            ' The local `lindep` array is dimensioned from this cap, so slots 1..8 exist and slot
            ' 0 is never used.
            Breaks.MaxBreaks = 8
            Dim lindep(Breaks.MaxBreaks) As Integer

            ' Slot order follows the argument order: cluster goes to slot 1, `ncod1` to slot 2,
            ' and so on up to `ncod7` in slot 8.
            If ncluster > 0 Then lindep(1) = SpecParser.ReadFirstValue(0, Cardpara(ncluster).ParagraphValues(0))
            If ncod1 > 0 Then lindep(2) = SpecParser.ReadFirstValue(0, Cardpara(ncod1).ParagraphValues(0))
            If ncod2 > 0 Then lindep(3) = SpecParser.ReadFirstValue(0, Cardpara(ncod2).ParagraphValues(0))
            If ncod3 > 0 Then lindep(4) = SpecParser.ReadFirstValue(0, Cardpara(ncod3).ParagraphValues(0))
            If ncod4 > 0 Then lindep(5) = SpecParser.ReadFirstValue(0, Cardpara(ncod4).ParagraphValues(0))
            If ncod5 > 0 Then lindep(6) = SpecParser.ReadFirstValue(0, Cardpara(ncod5).ParagraphValues(0))
            If ncod6 > 0 Then lindep(7) = SpecParser.ReadFirstValue(0, Cardpara(ncod6).ParagraphValues(0))
            If ncod7 > 0 Then lindep(8) = SpecParser.ReadFirstValue(0, Cardpara(ncod7).ParagraphValues(0))

            ' Unset slots keep the Integer default of 0, so a skipped spec cell leaves a zero
            ' there.
            Breaks.NumBreakVars = 0
            For j = 1 To Breaks.MaxBreaks
                ' Slots holding zero or a negative number are skipped, and the kept ones are
                ' packed. Example: if only cluster and `ncod3` are set, they land in
                ' `FactorList(1)` and `FactorList(2)`.
                If lindep(j) <= 0 Then Continue For

                Breaks.NumBreakVars = Breaks.NumBreakVars + 1
                ' `NumBreakVars` is bumped first and then used as the target index, which keeps
                ' the list dense and 1-based.
                With FactorList(Breaks.NumBreakVars)
                    .Var.VarNo = lindep(j)
                    .Var.Format = CellWriter.GetVfmt(lindep(j))
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text

                    ' Slots 1..`nmissing` are copied from `AllMiss`. When `nmissing` is zero or
                    ' less, the factor's existing missing list is left untouched.
                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim .Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If

                    ' Sorting the missing values comes before `PrepareFactor`, so the factor is
                    ' prepared with its final missing list.
                    CellWriter.SortMissing(FactorList(Breaks.NumBreakVars).Var)
                    CellWriter.PrepareFactor(FactorList(Breaks.NumBreakVars))
                    ' The name lookup passes `Breaks.VariableNames`, while the Y loaders pass 0 in
                    ' that position.
                    FactorList(Breaks.NumBreakVars).VarName = CellWriter.GetVariableName(Breaks.VariableNames, 0, 0, .Var.VarNo)
                    FactorList(Breaks.NumBreakVars).VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                End With
            Next

        End Sub

        ''' <summary>
        ''' Works like `LoadBreakVariables`, but the value in the cluster cell caps how many of
        ''' `ncod1`..`ncod8` are taken, and `ncodK` goes to slot K. Example: a cluster value of 3
        ''' keeps `ncod1`..`ncod3` and ignores `ncod4`..`ncod8`.
        ''' </summary>
        Public Sub LoadBreakVariablesLimited(ByRef ncluster As Integer, ByRef ncod1 As Integer, ByRef ncod2 As Integer, ByRef ncod3 As Integer, ByRef ncod4 As Integer, ByRef ncod5 As Integer, ByRef ncod6 As Integer, ByRef ncod7 As Integer, ByRef ncod8 As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            Breaks.MaxBreaks = 8
            Dim lindep(Breaks.MaxBreaks) As Integer
            ' `Cardpara(ncluster)` is read without a guard, so `ncluster` must be a valid index.
            ' Its paragraph value is converted to Integer.
            Dim oldcode As Integer = Cardpara(ncluster).ParagraphValues(0)

            ' Both conditions on each line must hold: the cell must be given, and its position
            ' must fall within the cluster value.
            If ncod1 > 0 And oldcode >= 1 Then lindep(1) = SpecParser.ReadFirstValue(0, Cardpara(ncod1).ParagraphValues(0))
            If ncod2 > 0 And oldcode >= 2 Then lindep(2) = SpecParser.ReadFirstValue(0, Cardpara(ncod2).ParagraphValues(0))
            If ncod3 > 0 And oldcode >= 3 Then lindep(3) = SpecParser.ReadFirstValue(0, Cardpara(ncod3).ParagraphValues(0))
            If ncod4 > 0 And oldcode >= 4 Then lindep(4) = SpecParser.ReadFirstValue(0, Cardpara(ncod4).ParagraphValues(0))
            If ncod5 > 0 And oldcode >= 5 Then lindep(5) = SpecParser.ReadFirstValue(0, Cardpara(ncod5).ParagraphValues(0))
            If ncod6 > 0 And oldcode >= 6 Then lindep(6) = SpecParser.ReadFirstValue(0, Cardpara(ncod6).ParagraphValues(0))
            If ncod7 > 0 And oldcode >= 7 Then lindep(7) = SpecParser.ReadFirstValue(0, Cardpara(ncod7).ParagraphValues(0))
            If ncod8 > 0 And oldcode >= 8 Then lindep(8) = SpecParser.ReadFirstValue(0, Cardpara(ncod8).ParagraphValues(0))

            Breaks.NumBreakVars = 0
            ' The loop stops at the cluster value, not at `MaxBreaks`. A cluster value of 0 or
            ' less runs no passes and leaves `NumBreakVars` at 0.
            For j = 1 To oldcode
                If lindep(j) <= 0 Then Continue For

                Breaks.NumBreakVars = Breaks.NumBreakVars + 1
                With FactorList(Breaks.NumBreakVars)
                    .Var.VarNo = lindep(j)
                    .Var.Format = CellWriter.GetVfmt(lindep(j))
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text

                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim .Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If

                    CellWriter.SortMissing(FactorList(Breaks.NumBreakVars).Var)
                    CellWriter.PrepareFactor(FactorList(Breaks.NumBreakVars))
                    FactorList(Breaks.NumBreakVars).VarName = CellWriter.GetVariableName(Breaks.VariableNames, 0, 0, .Var.VarNo)
                    FactorList(Breaks.NumBreakVars).VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                End With
            Next

        End Sub

        ''' <summary>
        ''' Builds break variables from a single spec cell that lists several variables at once,
        ''' instead of one cell per break.
        ''' </summary>
        Public Sub LoadBreakVariablesFromRow(ByVal loadpanel As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            Dim lindep() As Integer
            Dim L(0) As Factors.FactorType
            Dim n As Integer

            ' `ReadVariables` fills the count `n` and the factor array `L` from that cell's text.
            ' `L` starts with one element and is expected to come back large enough for indices
            ' 1..`n`.
            CellWriter.ReadVariables(Cardpara(loadpanel).ParagraphValues(0), 0, 0, n, L)
            ' Caps the breaks at eight. Example: a list of 11 variables gives `MaxBreaks` = 8, and
            ' a list of 3 gives 3.
            Breaks.MaxBreaks = MathHelper.Min(8, n)

            ReDim lindep(Breaks.MaxBreaks)
            For i = 1 To Breaks.MaxBreaks
                ' The variable number is turned into text and read back through `ReadFirstValue`,
                ' which puts it into the same form the cell-per-break loaders store in `lindep`.
                lindep(i) = SpecParser.ReadFirstValue(0, L(i).Var.VarNo.ToString)
            Next

            Breaks.NumBreakVars = 0
            For j = 1 To Breaks.MaxBreaks
                If lindep(j) <= 0 Then Continue For
                Breaks.NumBreakVars = Breaks.NumBreakVars + 1
                With FactorList(Breaks.NumBreakVars)
                    .Var.VarNo = lindep(j)
                    .Var.Format = CellWriter.GetVfmt(lindep(j))
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text
                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim .Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If
                    CellWriter.SortMissing(FactorList(Breaks.NumBreakVars).Var)
                    CellWriter.PrepareFactor(FactorList(Breaks.NumBreakVars))
                    FactorList(Breaks.NumBreakVars).VarName = CellWriter.GetVariableName(Breaks.VariableNames, 0, 0, .Var.VarNo)
                    FactorList(Breaks.NumBreakVars).VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                End With
            Next

        End Sub

        ''' <summary>
        ''' Builds the Y-variable list in three groups: categorical columns from `ncod5`, binned
        ''' columns from `ncod6`, and numeric interval columns from `ncod7`. Interval settings come
        ''' from `ncod2` (lower limit), `ncod3` (width) and `ncod4` (bin count). Upper limits come
        ''' from `ncod1`, and decimal places from `ncod8`.
        ''' </summary>
        Public Sub LoadYVariables(ByRef ncod1 As Integer, ByRef ncod2 As Integer, ByRef ncod3 As Integer, ByRef ncod4 As Integer, ByRef ncod5 As Integer, ByRef ncod6 As Integer, ByRef ncod7 As Integer, ByRef ncod8 As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef NYVARS As Integer, ByRef nymiss As Integer, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            Dim klass() As Integer
            Dim rd0 As Integer, rk As Integer, i As Integer
            Dim wid As Double, llim As Double
            Dim binklass() As Integer, numklass() As Integer
            Dim ncat As Integer, nbins As Integer, nybin As Integer
            Dim UpperLimits As String

            ' `UpperLimits` is kept as raw text and only given to binned entries.
            If ncod1 > 0 Then UpperLimits = Cardpara(ncod1).ParagraphValues(0)
            If ncod4 > 0 Then nbins = MathHelper.ReadDouble(Cardpara(ncod4).ParagraphValues(0))
            ' A missing or non-numeric lower limit becomes the sentinel -1.7E+308.
            If ncod2 > 0 Then
                If IsNumeric(Cardpara(ncod2).ParagraphValues(0)) Then
                    llim = MathHelper.ReadDouble(Cardpara(ncod2).ParagraphValues(0))
                Else
                    llim = -1.7E+308
                End If
            Else
                llim = -1.7E+308
            End If
            ' The width falls back to the same sentinel when the cell is absent, non-numeric, or
            ' when `ReadWidth` returns 0.
            If ncod3 > 0 Then
                If IsNumeric(Cardpara(ncod3).ParagraphValues(0)) Then
                    wid = MathHelper.ReadWidth(Cardpara(ncod3).ParagraphValues(0))
                    If wid = 0 Then wid = -1.7E+308
                Else
                    wid = -1.7E+308
                End If
            Else
                wid = -1.7E+308
            End If
            ' `rd0` is Integer, so the Double read from the cell is converted on assignment.
            If ncod8 > 0 Then rd0 = MathHelper.ReadDouble(Cardpara(ncod8).ParagraphValues(0))
            If ncod5 > 0 Then
                ' Each `ParseIndexList` call writes a count (`ncat`, `nybin`, `NYVARS`) and a
                ' column array bounded by the sheet's column count.
                SpecParser.ParseIndexList(0, Cardpara(ncod5).ParagraphValues(0), ReportSettings.SheetColumnCount, ncat, klass, False, "")
            End If
            If ncod6 > 0 Then
                SpecParser.ParseIndexList(0, Cardpara(ncod6).ParagraphValues(0), ReportSettings.SheetColumnCount, nybin, binklass, False, "")
            End If
            If ncod7 > 0 Then
                SpecParser.ParseIndexList(0, Cardpara(ncod7).ParagraphValues(0), ReportSettings.SheetColumnCount, NYVARS, numklass, False, "")
            End If
            ' `NYVARS` is ByRef. When `ncod7` is not given, the value passed in by the caller is
            ' what gets counted here.
            Breaks.NumYVars = ncat + nybin + NYVARS
            ' With no Y variables, the routine returns before `FactorList` is replaced, so earlier
            ' entries survive.
            If Breaks.NumYVars = 0 Then Exit Sub
            ' `ReDim` without `Preserve` discards the previous `FactorList` contents, including
            ' any break factors stored there.
            ReDim FactorList(Breaks.NumYVars)
            rk = 0
            For i = 1 To ncat
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = klass(i)
                    .Var.Format = CellWriter.GetVfmt(klass(i))
                    .inputtype = FENBEFEN.Enums._InputType.Categorical
                    .DecimalPlaces = rd0
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text
                    CellWriter.SortMissing(FactorList(rk).Var)
                    ' Only categorical entries get PrepareFactor.
                    CellWriter.PrepareFactor(FactorList(rk))
                End With
            Next

            ' Binned entries follow the categorical ones, because `rk` keeps counting from where
            ' the first loop stopped.
            For i = 1 To nybin
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = binklass(i)
                    .Var.Format = CellWriter.GetVfmt(binklass(i))
                    .inputtype = FENBEFEN.Enums._InputType.binned
                    .DecimalPlaces = rd0
                    .UpperLimits = UpperLimits
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Numeric
                    CellWriter.SortMissing(FactorList(rk).Var)
                End With
            Next

            ' `nymiss` counts the entries that come before the numeric group. Example: 2
            ' categorical and 1 binned give 3, and numeric entries start at index 4.
            nymiss = nybin + ncat
            ' Numeric entries carry the interval settings: bin count, width and lower limit, with
            ' the sentinels where those were absent.
            For i = 1 To NYVARS
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = numklass(i)
                    .Var.Format = CellWriter.GetVfmt(numklass(i))
                    .inputtype = FENBEFEN.Enums._InputType.Numeric
                    .DecimalPlaces = rd0
                    .NumIntervals = nbins
                    .IntervalWidth = wid
                    .IntervalMin = llim
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Numeric
                    CellWriter.SortMissing(FactorList(rk).Var)
                End With
            Next

            ' A final pass over every entry refreshes format, name and label from `VarNo`,
            ' whatever group the entry came from.
            For rk = 1 To Breaks.NumYVars
                With FactorList(rk)
                    .Var.Format = CellWriter.GetVfmt(.Var.VarNo)
                    .VarName = CellWriter.GetVariableName(0, 0, 0, .Var.VarNo)
                    .VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                    ' Each entry gets its own copy of slots 1..`nmissing` of `AllMiss`, replacing
                    ' any earlier missing list.
                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim FactorList(rk).Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If
                End With
                ' Sorting again after the copy puts the newly copied missing values in order as
                ' well.
                CellWriter.SortMissing(FactorList(rk).Var)
            Next
        End Sub

        ''' <summary>
        ''' Builds categorical Y variables only, from the column list in `ncod6`, with decimal
        ''' places taken from `ncod9`.
        ''' </summary>
        Public Sub BuildYVariablesBasic(ByRef ncluster As Integer, ByRef ncod1 As Integer, ByRef ncod2 As Integer, ByRef ncod3 As Integer, ByRef ncod4 As Integer, ByRef ncod5 As Integer, ByRef ncod6 As Integer, ByRef ncod7 As Integer, ByRef ncod8 As Integer, ByRef ncod9 As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef NYVARS As Integer, ByRef nymiss As Integer, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            Dim klass() As Integer
            Dim rk As Integer, i As Integer
            Dim nybin As Integer, round0 As Integer, ynum1 As Integer
            Dim toggle As Boolean

            ' The Double read from the cell is converted into the Integer `round0`.
            If ncod9 > 0 Then round0 = MathHelper.ReadDouble(Cardpara(ncod9).ParagraphValues(0))
            toggle = False
            toggle = True

            ' `toggle` ends up True, so only the presence of `ncod6` decides whether the list is
            ' parsed.
            If toggle And ncod6 > 0 Then
                SpecParser.ParseIndexList(0, Cardpara(ncod6).ParagraphValues(0), ReportSettings.SheetColumnCount, ynum1, klass, False, "")
            End If
            ' `nybin` is a local left at 0, while `NYVARS` adds whatever value the caller passed
            ' in.
            Breaks.NumYVars = ynum1 + nybin + NYVARS
            If Breaks.NumYVars = 0 Then Exit Sub
            ReDim FactorList(Breaks.NumYVars)
            rk = 0
            For i = 1 To ynum1
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = klass(i)
                    .Var.Format = CellWriter.GetVfmt(klass(i))
                    .inputtype = FENBEFEN.Enums._InputType.Categorical
                    .DecimalPlaces = round0
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text
                    CellWriter.SortMissing(FactorList(rk).Var)
                    CellWriter.PrepareFactor(FactorList(rk))
                End With
            Next

            ' `nymiss` equals the number of categorical entries here, because `nybin` is 0.
            nymiss = nybin + ynum1

            ' Same closing pass as in `LoadYVariables`: it refreshes format, name and label,
            ' copies the missing list, and sorts.
            For rk = 1 To Breaks.NumYVars
                With FactorList(rk)
                    .Var.Format = CellWriter.GetVfmt(.Var.VarNo)
                    .VarName = CellWriter.GetVariableName(0, 0, 0, .Var.VarNo)
                    .VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim FactorList(rk).Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If
                End With
                CellWriter.SortMissing(FactorList(rk).Var)
            Next
        End Sub

        ''' <summary>
        ''' Chooses which Y-variable groups to build from two mode cells. The cluster cell selects
        ''' the mode, and `ncod1` chooses the second group when cluster mode is 1.
        ''' </summary>
        Public Sub LoadYVariablesByMode(ByRef ncluster As Integer, ByRef ncod1 As Integer, ByRef ncod2 As Integer, ByRef ncod3 As Integer, ByRef ncod4 As Integer, ByRef ncod5 As Integer, ByRef ncod6 As Integer, ByRef ncod7 As Integer, ByRef ncod8 As Integer, ByRef ncod9 As Integer, ByRef Breaks As ReportTypes.BreakParmType, ByRef FactorList() As Factors.FactorType, ByRef NYVARS As Integer, ByRef nymiss As Integer, ByRef nmissing As Integer, ByRef AllMiss As Object(), ByRef Cardpara As ReportTypes.CellRecord())
            Dim klass2() As Integer, klass() As Integer
            Dim nybin As Integer, round0 As Integer, ynum1 As Integer, BINS As Integer
            Dim UpperLimits As String
            Dim tog2 As Boolean, tog1 As Boolean
            Dim rk As Integer, i As Integer
            Dim LLIN As Double, WIDTH As Double
            Dim toggle As Boolean

            ' -1 marks "mode cell not given", and no `Select` branch matches it.
            Dim clusterop As Integer = -1
            Dim ncod1op As Integer = -1

            ' Mode values are paragraph text converted to Integer on assignment.
            If ncluster > 0 Then clusterop = Cardpara(ncluster).ParagraphValues(0)
            If ncod1 > 0 Then ncod1op = Cardpara(ncod1).ParagraphValues(0)
            ' Lower limit (`ncod3`) and width (`ncod4`) fall back to -1.7E+308 just as in
            ' `LoadYVariables`, and a width of 0 does too.
            If ncod2 > 0 Then UpperLimits = Cardpara(ncod2).ParagraphValues(0)
            If ncod5 > 0 Then BINS = MathHelper.ReadDouble(Cardpara(ncod5).ParagraphValues(0))
            If ncod3 > 0 Then
                If IsNumeric(Cardpara(ncod3).ParagraphValues(0)) Then
                    LLIN = MathHelper.ReadDouble(Cardpara(ncod3).ParagraphValues(0))
                Else
                    LLIN = -1.7E+308
                End If
            Else
                LLIN = -1.7E+308
            End If
            If ncod4 > 0 Then
                If IsNumeric(Cardpara(ncod4).ParagraphValues(0)) Then
                    WIDTH = MathHelper.ReadWidth(Cardpara(ncod4).ParagraphValues(0))
                    If WIDTH = 0 Then WIDTH = -1.7E+308
                Else
                    WIDTH = -1.7E+308
                End If
            Else
                WIDTH = -1.7E+308
            End If
            If ncod9 > 0 Then round0 = MathHelper.ReadDouble(Cardpara(ncod9).ParagraphValues(0))

            toggle = False
            tog1 = False
            tog2 = False
            ' Mode 0 keeps categorical only. Mode 1 adds binned when `ncod1` is 1, or numeric when
            ' `ncod1` is 0. Any other cluster value sets no flag, so no list is parsed.
            Select Case clusterop
                Case 0
                    toggle = True
                Case 1
                    toggle = True
                    Select Case ncod1op
                        Case 0 : tog1 = True
                        Case 1 : tog2 = True
                        Case Else
                    End Select
            End Select

            ' Categorical columns always come from `ncod6`, but only when a mode set `toggle`.
            If toggle And ncod6 > 0 Then
                SpecParser.ParseIndexList(0, Cardpara(ncod6).ParagraphValues(0), ReportSettings.SheetColumnCount, ynum1, klass, False, "")
            End If
            ' `tog1` and `tog2` are never both set, so `klass2` serves either the binned list
            ' (`ncod7`) or the numeric list (`ncod8`) in a single call.
            If tog2 Then
                If ncod7 > 0 Then
                    SpecParser.ParseIndexList(0, Cardpara(ncod7).ParagraphValues(0), ReportSettings.SheetColumnCount, nybin, klass2, False, "")
                End If
            ElseIf tog1 AndAlso ncod8 > 0 Then
                SpecParser.ParseIndexList(0, Cardpara(ncod8).ParagraphValues(0), ReportSettings.SheetColumnCount, NYVARS, klass2, False, "")
            End If

            ' When a mode does not parse `ncod8`, `NYVARS` keeps the value the caller passed and
            ' is still added to the total.
            Breaks.NumYVars = ynum1 + nybin + NYVARS
            If Breaks.NumYVars = 0 Then Exit Sub
            ReDim FactorList(Breaks.NumYVars)
            rk = 0
            For i = 1 To ynum1
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = klass(i)
                    .Var.Format = CellWriter.GetVfmt(klass(i))
                    .inputtype = FENBEFEN.Enums._InputType.Categorical
                    .DecimalPlaces = round0
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Text
                    CellWriter.SortMissing(FactorList(rk).Var)
                    CellWriter.PrepareFactor(FactorList(rk))
                End With
            Next
            ' Binned entries read `klass2` and get the raw `UpperLimits` text.
            For i = 1 To nybin
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = klass2(i)
                    .Var.Format = CellWriter.GetVfmt(klass2(i))
                    .inputtype = FENBEFEN.Enums._InputType.binned
                    .DecimalPlaces = round0
                    .UpperLimits = UpperLimits
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Numeric
                    CellWriter.SortMissing(FactorList(rk).Var)
                End With
            Next

            ' `nymiss` counts the categorical and binned entries, which is where the numeric group
            ' begins.
            nymiss = nybin + ynum1
            ' Numeric entries read the same `klass2` array that the numeric branch filled from
            ' `ncod8`.
            For i = 1 To NYVARS
                rk = rk + 1
                With FactorList(rk)
                    .Var.VarNo = klass2(i)
                    .Var.Format = CellWriter.GetVfmt(klass2(i))
                    .inputtype = FENBEFEN.Enums._InputType.Numeric
                    .DecimalPlaces = round0
                    .NumIntervals = BINS
                    .IntervalWidth = WIDTH
                    .IntervalMin = LLIN
                    .Var.InternalType = FENBEFEN.Enums._InternalType.Numeric
                    CellWriter.SortMissing(FactorList(rk).Var)
                End With
            Next

            ' The closing pass matches the other Y loaders: format, name, label, a fresh copy of
            ' the missing list, then a sort.
            For rk = 1 To Breaks.NumYVars
                With FactorList(rk)
                    .Var.Format = CellWriter.GetVfmt(.Var.VarNo)
                    .VarName = CellWriter.GetVariableName(0, 0, 0, .Var.VarNo)
                    .VarLabel = CellWriter.GetVarLabel(.Var.VarNo)
                    If nmissing > 0 Then
                        .Var.NumMissing = nmissing
                        ReDim FactorList(rk).Var.Missing(nmissing)
                        For i = 1 To nmissing
                            .Var.Missing(i) = AllMiss(i)
                        Next
                    End If
                End With
                CellWriter.SortMissing(FactorList(rk).Var)
            Next
        End Sub

        ''' <summary>
        ''' Scans every row for the `subno` factors stored at
        ''' `realData(start+1)`..`realData(start+subno)` and records each factor's smallest and
        ''' largest non-missing value in `GVS`.
        ''' </summary>
        Public Sub ComputeVariableRanges(ByRef subno As Integer, ByRef start As Integer, ByRef realData() As Factors.FactorType, ByRef frm As FENBEFEN.PanelFrm)
            Dim j As Integer, max As Integer, i As Integer
            Dim gmin() As Double, gmax() As Double
            Dim xno() As Integer
            Dim F As DataTypes.ValueType
            Dim obs As Object

            'Find & saves max & min
            ReDim gmin(subno)
            ' Minimums start at +1.7E+308 (the absolute value of the negative literal) and
            ' maximums at -1.7E+308, so the first real value replaces both.
            ReDim gmax(subno)
            For j = 1 To subno
                gmin(j) = System.Math.Abs(-1.7E+308)
                gmax(j) = -1.7E+308
            Next

            ' `GetCount` gives the number of rows to scan.
            max = CellWriter.GetCount()
            ReDim xno(subno)
            For j = 1 To subno
                xno(j) = realData(start + j).Var.VarNo
            Next

            For i = 1 To max
                ' Every 1000th row (1000, 2000, …) lets the UI process events and appends a
                ' progress note.
                If i Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(frm.RichTextBox_Notes, "Working on Record #" & CStr(i))
                End If
                ' Rows rejected by the filter do not affect any range.
                If FilterEngine.IsRowAllowed(i) Then
                    F.Row = i
                    For j = 1 To subno
                        F.VarNo = xno(j)
                        obs = CellWriter.GetVal(F)
                        ' Only values not flagged missing on `F` after the fetch update the
                        ' bounds.
                        If Not (F.IsMissing) Then
                            If obs < gmin(j) Then
                                gmin(j) = obs
                            End If
                            If obs > gmax(j) Then
                                gmax(j) = obs
                            End If
                        End If
                    Next j
                End If
            Next i
            ' If no allowed row had a non-missing value, the minimum stays 1.7E+308 and the
            ' maximum -1.7E+308, so the minimum is larger than the maximum.
            For j = 1 To subno
                realData(start + j).Var.GVS.minimum = gmin(j)
                realData(start + j).Var.GVS.maximum = gmax(j)
            Next

        End Sub

        ''' <summary>
        ''' Returns `nbrkopt2` when `nbrkcod` is 0, and `nbrkopt` otherwise. Example: `SelectInt(0,
        ''' 5, 9)` returns 9, and `SelectInt(2, 5, 9)` returns 5.
        ''' </summary>
        Public Function SelectInt(ByVal nbrkcod As Integer, ByVal nbrkopt As Integer, ByVal nbrkopt2 As Integer) As Integer
            If nbrkcod = 0 Then
                SelectInt = nbrkopt2
            Else
                SelectInt = nbrkopt
            End If
        End Function

        ''' <summary>
        ''' Same choice as `SelectInt` for Doubles: a zero code picks the third argument.
        ''' </summary>
        Public Function SelectDouble(ByVal nbrkcod As Integer, ByVal nbrkopt As Double, ByVal nbrkopt2 As Double) As Double
            If nbrkcod = 0 Then
                SelectDouble = nbrkopt2
            Else
                SelectDouble = nbrkopt
            End If
        End Function
    End Module
End Namespace
