' Builds a FactorType array from a form's cell records for one of four setups chosen by ir, each
' fixing which cells supply on/off flags, index lists, an upper limit, interval settings and
' decimals. The flags decide which index lists are parsed. The parsed entries fill Formula in
' three back-to-back blocks: text entries, then numeric entries carrying UpperLimit, then numeric
' entries carrying interval settings. A last pass sets format, name, label and missing-value codes
' on every entry. WhatType.NumYVars receives the total count, while NumYVars receives only the
' first two blocks.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Module AnalysisHelpers

    ''' <summary>
    ''' All parameters are ByRef. Formula is re-dimensioned here and used from index 1. NumXVars is
    ''' read as the size of the third block and is overwritten only when that block's list is
    ''' parsed.
    ''' </summary>
    Public Sub BuildFactorVariables( _
            ByRef ir As Integer, _
            ByRef WhatType As ReportTypes.BreakParmType, _
            ByRef Formula() As Factors.FactorType, _
            ByRef NumXVars As Integer, _
            ByRef NumYVars As Integer, _
            ByRef mr As Integer, _
            ByRef mc As Object(), _
            ByRef t1 As ReportTypes.CellRecord())

        Dim vl() As Integer
        Dim dpv() As Integer
        Dim VarP, VarT, DecP, IntP As Integer
        Dim vp, vt As Integer
        Dim dv, dc, pvp, pvt As Integer
        Dim dp, ip, np, pup, tll, ttl As Integer
        Dim UpperLimit As String
        Dim MinValue, IntWidth As Double
        Dim Found, FoundBoth, FoundTOnly As Boolean
        Dim Ctr As Integer

        ' pvp and pvt start at -1 so that an ir outside 1 to 4 matches no flag case and parses no
        ' list, because every cell index then stays 0.
        pvp = -1 : pvt = -1
        ' Setups 1 and 2 read the same cells, as do 3 and 4. Setups 1 and 3 set np, vp and vt to
        ' 0, so their index lists are never parsed and dv and dc stay 0.
        Select Case ir
            Case Is = 1
                VarP = 90 : VarT = 91
                pup = 8
                tll = 122 : ttl = 123
                dp = 10
                np = 0 : vp = 0 : vt = 0
                ip = 42
            Case Is = 2
                VarP = 90 : VarT = 91
                pup = 8
                tll = 122 : ttl = 123
                dp = 10
                np = 6 : vp = 9 : vt = 9
                ip = 42
            Case Is = 3
                VarP = 92 : VarT = 93
                pup = 3
                tll = 120 : ttl = 121
                dp = 5
                np = 0 : vp = 0 : vt = 0
                ip = 43
            Case Is = 4
                VarP = 92 : VarT = 93
                pup = 3
                tll = 120 : ttl = 121
                dp = 5
                np = 1 : vp = 4 : vt = 4
                ip = 43
        End Select

        If VarP > 0 Then pvp = CInt(t1(VarP).ParagraphValues(0))
        If VarT > 0 Then pvt = CInt(t1(VarT).ParagraphValues(0))
        If pup > 0 Then UpperLimit = CStr(t1(pup).ParagraphValues(0))
        If dp > 0 Then IntP = CInt(MathHelper.ReadDouble(t1(dp).ParagraphValues(0)))
        ' MinValue and IntWidth fall back to -1.7E+308, close to the lowest Double, when their
        ' cell index is 0 or the cell is not numeric. A width of exactly 0 gets the same value.
        If tll > 0 Then
            If IsNumeric(t1(tll).ParagraphValues(0)) Then
                MinValue = MathHelper.ReadDouble(t1(tll).ParagraphValues(0))
            Else
                MinValue = -1.7E+308
            End If
        Else
            MinValue = -1.7E+308
        End If
        If ttl > 0 Then
            If IsNumeric(t1(ttl).ParagraphValues(0)) Then
                IntWidth = MathHelper.ParseDouble(t1(ttl).ParagraphValues(0))
                If IntWidth = 0 Then
                    IntWidth = -1.7E+308
                End If
            Else
                IntWidth = -1.7E+308
            End If
        Else
            IntWidth = -1.7E+308
        End If
        If ip > 0 Then DecP = CInt(MathHelper.ReadDouble(t1(ip).ParagraphValues(0)))

        Found = False : FoundTOnly = False : FoundBoth = False
        ' pvp 0 sets only Found, while pvp 1 also consults pvt: 0 sets FoundTOnly and 1 sets
        ' FoundBoth. Example: ir 2 with pvp 1 and pvt 0 parses cell 6 into vl and dv, then cell 9
        ' into dpv with its count going to NumXVars.
        Select Case pvp
            Case 0
                Found = True
            Case 1
                Found = True
                Select Case pvt
                    Case 0
                        FoundTOnly = True
                    Case 1
                        FoundBoth = True
                End Select
        End Select

        If Found And np > 0 Then
            Ctr = 0
            SpecParser.ParseIndexList(Ctr, t1(np).ParagraphValues(0), ReportSettings.SheetColumnCount, dv, vl, False, "")
        End If

        If FoundBoth Then
            If vp > 0 Then
                Ctr = 0
                SpecParser.ParseIndexList(Ctr, t1(vp).ParagraphValues(0), ReportSettings.SheetColumnCount, dc, dpv, False, "")
            End If
        ElseIf FoundTOnly Then
            If vt > 0 Then
                Ctr = 0
                SpecParser.ParseIndexList(Ctr, t1(vt).ParagraphValues(0), ReportSettings.SheetColumnCount, NumXVars, dpv, False, "")
            End If
        End If

        ' Example: dv 2, dc 3 and NumXVars 0 give 5 entries, Formula(1) to Formula(5). A total of
        ' 0 returns before Formula is touched.
        WhatType.NumYVars = dv + dc + NumXVars
        If WhatType.NumYVars = 0 Then Exit Sub

        ReDim Formula(WhatType.NumYVars)
        vp = 0
        For vt = 1 To dv 'Unknowns
            vp += 1
            With Formula(vp)
                .Var.VarNo = vl(vt)
                .Var.Format = CellWriter.GetFormat(vl(vt))
                .inputtype = 0
                .DecimalPlaces = DecP
                .Var.InternalType = _InternalType.Text
                CellWriter.PrepareVariable(Formula(vp).Var)
                CellWriter.PrepareFactor(Formula(vp))
            End With
        Next
        For vt = 1 To dc 'Ys
            vp += 1
            With Formula(vp)
                .Var.VarNo = dpv(vt)
                .Var.Format = CellWriter.GetFormat(dpv(vt))
                .inputtype = 1
                .DecimalPlaces = DecP
                .UpperLimits = UpperLimit
                .Var.InternalType = _InternalType.Numeric
                CellWriter.PrepareVariable(Formula(vp).Var)
            End With
        Next

        NumYVars = dc + dv
        For vt = 1 To NumXVars 'Xs
            vp += 1
            With Formula(vp)
                ' The third block reads dpv from index 1, the same list the second block reads.
                .Var.VarNo = dpv(vt)
                .Var.Format = CellWriter.GetFormat(dpv(vt))
                .inputtype = 2
                .DecimalPlaces = DecP
                .NumIntervals = IntP
                .IntervalWidth = IntWidth
                .IntervalMin = MinValue
                .Var.InternalType = _InternalType.Numeric
                CellWriter.PrepareVariable(Formula(vp).Var)
            End With
        Next
        ' When mr is positive, each entry gets its own Missing array holding mc(1) to mc(mr).
        ' PrepareVariable then runs again on the finished entry.
        For vt = 1 To WhatType.NumYVars
            With Formula(vt)
                .Var.Format = CellWriter.GetFormat(.Var.VarNo)
                .VarName = CellWriter.GetVariableName(0, 0, 0, .Var.VarNo)
                .VarLabel = CellWriter.GetLabel(.Var.VarNo)
                If mr > 0 Then
                    .Var.NumMissing = mr
                    ReDim Formula(vt).Var.Missing(mr)
                    For vp = 1 To mr
                        .Var.Missing(vp) = mc(vp)
                    Next
                End If
                CellWriter.PrepareVariable(Formula(vt).Var)
            End With
        Next

    End Sub

End Module
End Namespace
