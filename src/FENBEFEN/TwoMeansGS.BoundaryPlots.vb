' Builds two group sequential boundary charts for a two-means design and passes each to
' PlotDriver.PlotSpline. One chart plots z statistics against total sample size per look; the
' other plots them against information per look. Both routines choose template indices from the
' design code in _looks(0) and fill a single-group parameter block with labels and a cloned
' GSParms. They then fill one plot row per stage with the observed z and the efficacy and futility
' bounds taken from look i. Both call SetLineUpDown only after GSParms.Initialize and the
' LineUpDown ReDim, so the flags it writes land in a freshly sized array.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " GROUP SEQUENTIAL "

    ''' <summary>
    ''' i is the current look. Observed z values come from _looks(1) to _looks(i), while every
    ''' stage's bounds, sample sizes and information come from _looks(i) alone. The X axis is total
    ''' sample size. i is passed ByRef but is only read here.
    ''' </summary>
    Private Sub BuildFutilityPlot(ByRef i As Integer)
        Dim EX As Integer, PL, LookIndex As Integer
        Dim NumStages As Integer = _looks(0).NumStages
        ' A negative stage count ends the routine at once. Zero stages still build the parameter
        ' block, but the NumStages > 0 check at the end skips drawing.
        If NumStages < 0 Then Exit Sub
        Dim InParms As ScatterPlots.SpInParmsType
        Dim PlotArrayY() As ScatterPlots.PlotArrayType
        With InParms
            .CurveFitFlag = 3
            .Formtype = Enums._FormType.GrpSeqFrm
            .VariableLabels = ScratchIndex
            ' The design code picks two template indices: PL supplies plot style settings and the
            ' output paragraph, and LookIndex supplies only the interactive-edit flag. Codes
            ' outside 1 to 9 leave both at zero, so template 0 is read.
            Select Case _looks(0).GSDesign
                Case 1
                    PL = 164 : LookIndex = 165 'OBF Two Sided
                Case 2
                    PL = 260 : LookIndex = 261 'Pocock Two Sided
                Case 3
                    PL = 262 : LookIndex = 263 'Pocock One Sided Lower
                Case 4
                    PL = 264 : LookIndex = 265 'Pocock One Sided Upper
                Case 5
                    PL = 266 : LookIndex = 267 'OBF One Sided Lower
                Case 6
                    PL = 268 : LookIndex = 269 'OBF One Sided Upper
                Case 7
                    PL = 270 : LookIndex = 271 'Wang Tsiatis Two Sided
                Case 8
                    PL = 272 : LookIndex = 273 'Wang Tsiatis One Sided Lower
                Case 9
                    PL = 274 : LookIndex = 275 'Wang Tsiatis One Sided Upper
            End Select
            .NumGroups = 1
            ' GroupName is used from index 1, so ReDim to NumGroups = 1 gives slots 0 and 1 with
            ' only slot 1 filled.
            ReDim .GroupName(.NumGroups)
            .GroupName(1) = StringTable.GetString(120110)
            .EditInteractive = CInt(PlotTemplates(LookIndex).ParagraphValues(0))
            .Overlay = 0
            .Labels.XVar = StringTable.GetString(569265)
            .Labels.YVar = StringTable.GetString(569129)
            .Labels.T = StringTable.GetString(569144)
            .DataLabelVar = 0
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T1 = ""
            .OutMsg = .Labels.T
            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
            .PlotSubType = PlotTemplates(PL).PlotSubType
            .ShowRadiusPct = PlotTemplates(PL).ShowRadiusPct
            .ShowAlpha = PlotTemplates(PL).ShowAlpha
            .ShowNoInt = PlotTemplates(PL).ShowNoInt
            .NumRows = NumStages
            ' Rows are filled from index 1 to NumStages, so element 0 is allocated but never set.
            ReDim PlotArrayY(NumStages)
            .GSParms = GroupSequentialData.GSParms.Clone
            .GSParms.GSPlotType = 2 '1 for power by alpha, 2 for z bound by look, 3 for z bound by information
            .GSParms.CrossedEfficacy = 3
            .GSParms.CrossedFutility = 2
            .GSParms.GSDesign = _looks(0).GSDesign
            .GSParms.GSDirection = _looks(0).AlternativeHypo
            ' Both label arrays get indices 0 to 9, but only OrigLabel 1 to 7 receive text. The
            ' next two lines swap label 2 for designs 1 and 4 and label 4 for designs 7 and 4, so
            ' design 4 gets both replacements.
            ReDim .GSParms.OrigLabel(9)
            ReDim .GSParms.ActiveLabel(9)
            .GSParms.OrigLabel(1) = StringTable.GetString(188752)
            .GSParms.OrigLabel(2) = StringTable.GetString(188767)
            .GSParms.OrigLabel(3) = StringTable.GetString(188796)
            .GSParms.OrigLabel(4) = StringTable.GetString(188825)
            .GSParms.OrigLabel(5) = StringTable.GetString(188854)
            .GSParms.OrigLabel(6) = StringTable.GetString(569187)
            .GSParms.OrigLabel(7) = StringTable.GetString(569226)
            If _looks(0).GSDesign = 1 Or _looks(0).GSDesign = 4 Then .GSParms.OrigLabel(2) = StringTable.GetString(191622)
            If _looks(0).GSDesign = 7 Or _looks(0).GSDesign = 4 Then .GSParms.OrigLabel(4) = StringTable.GetString(191657)
            .GSParms.Initialize()
            ' ReDim without Preserve makes a new ten-element array of zeros. SetLineUpDown then
            ' sets only the flags it needs, so any index it skips stays 0.
            ReDim .GSParms.LineUpDown(9)
            SetLineUpDown(InParms)
            For EX = 1 To NumStages
                With PlotArrayY(EX)
                    ' The point label is the row of Subjects(EX), so Subjects must hold at least
                    ' NumStages + 1 entries.
                    .Text = Subjects(EX).Row.ToString
                    .W = 1 : .F = 1
                    ' Only looks already reached (EX up to i) get an observed z. With i = 2 and
                    ' four stages, rows 3 and 4 get the sentinel -1.7E+308 instead of a value.
                    If EX <= i Then
                        .Y = _looks(EX).Z
                    Else
                        .Y = -1.7E+308
                    End If
                    .Group = 1
                    ReDim .GS(0)
                    With .GS(0)
                        ' TestDirection 1 takes efficacy from BE's upper and BH's lower bound and
                        ' futility from BFE's lower and BFH's upper bound; 0 mirrors every side.
                        ' Any other value leaves the four bounds as ReDim left them.
                        Select Case _looks(i).BE.TestDirection
                            Case 1
                                .Eff1 = _looks(i).BE.HiBndZ(EX)
                                .Eff2 = _looks(i).BH.LoBndZ(EX)
                                .Fut1 = _looks(i).BFE.LoBndZ(EX)
                                .Fut2 = _looks(i).BFH.HiBndZ(EX)
                            Case 0
                                .Eff1 = _looks(i).BE.LoBndZ(EX)
                                .Eff2 = _looks(i).BH.HiBndZ(EX)
                                .Fut1 = _looks(i).BFE.HiBndZ(EX)
                                .Fut2 = _looks(i).BFH.LoBndZ(EX)
                        End Select
                        ' A bound of exactly +10 or -10 is replaced by the same -1.7E+308 sentinel
                        ' used for unreached looks. For example, Fut1 = -10 from BFE.LoBndZ
                        ' becomes -1.7E+308, while -2.5 is kept.
                        If .Fut1 = 10 Or .Fut1 = -10 Then .Fut1 = -1.7E+308
                        If .Fut2 = 10 Or .Fut2 = -10 Then .Fut2 = -1.7E+308
                        If .Eff1 = 10 Or .Eff1 = -10 Then .Eff1 = -1.7E+308
                        If .Eff2 = 10 Or .Eff2 = -10 Then .Eff2 = -1.7E+308
                        .Info = _looks(i).InfoVal(EX)
                        ' Total size adds the two group sizes planned at this stage under look i,
                        ' e.g. N1 = 40 and N2 = 45 give N = 85.
                        .N = _looks(i).N1(EX) + _looks(i).N2(EX)
                        .N1 = _looks(i).N1(EX)
                        .N2 = _looks(i).N2(EX)
                        .Look = EX
                        .ZType = ZTypes(EX)
                        ' Both branches produce _looks(i).N1(EX) + N2(EX), so X equals GS(0).N at
                        ' every stage, reached or not.
                        If EX > i Then
                            PlotArrayY(EX).X = _looks(i).N1(EX) + _looks(i).N2(EX)
                        Else
                            PlotArrayY(EX).X = PlotArrayY(EX).GS(0).N
                        End If
                    End With
                End With
            Next EX
            If NumStages > 0 Then
                InParms.NumRows = NumStages
                ' Mode 2 is passed here, while BuildPlot passes 0. The output paragraph comes from
                ' template PL, and NumRows is set again to the same stage count.
                PlotDriver.PlotSpline(2, InParms, PlotArrayY, GroupSequentialData.NumPlots1, GroupSequentialData.WmfName1, PlotTemplates(PL).ParagraphValues(0), _panel)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same steps as BuildFutilityPlot, but the X axis is information from _looks(i).InfoVal. It
    ''' uses its own template indices (167/168 and 280 to 295), the information label, GSPlotType 3
    ''' and spline mode 0.
    ''' </summary>
    Private Sub BuildPlot(ByRef i As Integer)
        Dim EX As Integer, PL, LookIndex As Integer
        Dim NumStages As Integer = _looks(0).NumStages
        ' A negative stage count exits early. Zero stages skip only the final drawing call.
        If NumStages < 0 Then Exit Sub
        Dim InParms As ScatterPlots.SpInParmsType
        Dim PlotArrayY() As ScatterPlots.PlotArrayType
        With InParms
            .CurveFitFlag = 3
            .Formtype = Enums._FormType.GrpSeqFrm
            .VariableLabels = ScratchIndex
            ' Design codes outside 1 to 9 leave PL and LookIndex at zero, so template 0 is read.
            Select Case _looks(0).GSDesign
                Case 1
                    PL = 167 : LookIndex = 168 'OBF Two Sided
                Case 2
                    PL = 280 : LookIndex = 281 'Pocock Two Sided
                Case 3
                    PL = 282 : LookIndex = 283 'Pocock One Sided Lower
                Case 4
                    PL = 284 : LookIndex = 285 'Pocock One Sided Upper
                Case 5
                    PL = 286 : LookIndex = 287 'OBF One Sided Lower
                Case 6
                    PL = 288 : LookIndex = 289 'OBF One Sided Upper
                Case 7
                    PL = 290 : LookIndex = 291 'Wang Tsiatis Two Sided
                Case 8
                    PL = 292 : LookIndex = 293 'Wang Tsiatis One Sided Lower
                Case 9
                    PL = 294 : LookIndex = 295 'Wang Tsiatis One Sided Upper
            End Select
            .NumGroups = 1
            ReDim .GroupName(.NumGroups)
            .GroupName(1) = StringTable.GetString(120110)
            .EditInteractive = CInt(PlotTemplates(LookIndex).ParagraphValues(0))
            .Overlay = 0
            .Labels.XVar = StringTable.GetString(191267)
            .Labels.YVar = StringTable.GetString(569129)
            .Labels.T = StringTable.GetString(569144)

            .DataLabelVar = 0
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T1 = ""
            .OutMsg = .Labels.T
            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number
            .PlotSubType = PlotTemplates(PL).PlotSubType
            .ShowRadiusPct = PlotTemplates(PL).ShowRadiusPct
            .ShowAlpha = PlotTemplates(PL).ShowAlpha
            .ShowNoInt = PlotTemplates(PL).ShowNoInt
            .NumRows = NumStages
            ReDim PlotArrayY(NumStages)

            .GSParms = GroupSequentialData.GSParms.Clone
            .GSParms.GSPlotType = 3 '1 for power by alpha, 2 for z bound by look, 3 for z bound by information
            .GSParms.CrossedEfficacy = 3
            .GSParms.CrossedFutility = 2
            .GSParms.GSDesign = _looks(0).GSDesign
            .GSParms.GSDirection = _looks(0).AlternativeHypo
            ReDim .GSParms.OrigLabel(9)
            ReDim .GSParms.ActiveLabel(9)
            .GSParms.OrigLabel(1) = StringTable.GetString(188752)
            .GSParms.OrigLabel(2) = StringTable.GetString(188767)
            .GSParms.OrigLabel(3) = StringTable.GetString(188796)
            .GSParms.OrigLabel(4) = StringTable.GetString(188825)
            .GSParms.OrigLabel(5) = StringTable.GetString(188854)
            .GSParms.OrigLabel(6) = StringTable.GetString(569187)
            .GSParms.OrigLabel(7) = StringTable.GetString(569226)
            If _looks(0).GSDesign = 1 Or _looks(0).GSDesign = 4 Then .GSParms.OrigLabel(2) = StringTable.GetString(191622)
            If _looks(0).GSDesign = 7 Or _looks(0).GSDesign = 4 Then .GSParms.OrigLabel(4) = StringTable.GetString(191657)
            .GSParms.Initialize()
            ReDim .GSParms.LineUpDown(9)
            SetLineUpDown(InParms)
            For EX = 1 To NumStages
                With PlotArrayY(EX)
                    .Text = Subjects(EX).Row.ToString
                    .W = 1 : .F = 1
                    ' Observed z appears only for looks up to i. Later stages carry the sentinel
                    ' so they hold a row without a real value.
                    If EX <= i Then
                        .Y = _looks(EX).Z
                    Else
                        .Y = -1.7E+308
                    End If
                    .Group = 1
                    ReDim .GS(0)
                    With .GS(0)
                        ' Bounds are chosen by TestDirection exactly as in BuildFutilityPlot, from
                        ' look i's four boundary sets.
                        Select Case _looks(i).BE.TestDirection
                            Case 1
                                .Eff1 = _looks(i).BE.HiBndZ(EX)
                                .Eff2 = _looks(i).BH.LoBndZ(EX)
                                .Fut1 = _looks(i).BFE.LoBndZ(EX)
                                .Fut2 = _looks(i).BFH.HiBndZ(EX)
                            Case 0
                                .Eff1 = _looks(i).BE.LoBndZ(EX)
                                .Eff2 = _looks(i).BH.HiBndZ(EX)
                                .Fut1 = _looks(i).BFE.HiBndZ(EX)
                                .Fut2 = _looks(i).BFH.LoBndZ(EX)
                        End Select
                        ' A ±10 bound is swapped for -1.7E+308 in the same way as in
                        ' BuildFutilityPlot.
                        If .Fut1 = 10 Or .Fut1 = -10 Then .Fut1 = -1.7E+308
                        If .Fut2 = 10 Or .Fut2 = -10 Then .Fut2 = -1.7E+308
                        If .Eff1 = 10 Or .Eff1 = -10 Then .Eff1 = -1.7E+308
                        If .Eff2 = 10 Or .Eff2 = -10 Then .Eff2 = -1.7E+308
                        .Info = _looks(i).InfoVal(EX)
                        .N = _looks(i).N1(EX) + _looks(i).N2(EX)
                        .N1 = _looks(i).N1(EX)
                        .N2 = _looks(i).N2(EX)
                        .Look = EX
                        .ZType = ZTypes(EX)
                        ' Both branches give _looks(i).InfoVal(EX), so X matches GS(0).Info at
                        ' each stage.
                        If EX > i Then
                            PlotArrayY(EX).X = _looks(i).InfoVal(EX)
                        Else
                            PlotArrayY(EX).X = PlotArrayY(EX).GS(0).Info
                        End If
                    End With
                End With
            Next EX
            If NumStages > 0 Then
                InParms.NumRows = NumStages
                ' Mode 0 with the shared plot counter and file name from GroupSequentialData.
                PlotDriver.PlotSpline(0, InParms, PlotArrayY, GroupSequentialData.NumPlots1, GroupSequentialData.WmfName1, PlotTemplates(PL).ParagraphValues(0), _panel)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets LineUpDown flags by design code and by AlternativeHypo read from _looks(0). Only
    ''' indices 2 to 5 are written; all others stay 0 from the ReDim done by the caller. The caller
    ''' must have re-dimensioned LineUpDown first, or these writes would fail or fall out of range.
    ''' </summary>
    Private Sub SetLineUpDown(ByRef InParms As ScatterPlots.SpInParmsType)
        '1 for z stat (for those that sometimes use test statistic) and two exact two stats. Otherwise zero.
        Dim tempDirection As Integer = _looks(0).AlternativeHypo
        ' Designs 2, 5 and 8 set flags regardless of direction. The other designs act only on
        ' AlternativeHypo 1 or 2, and any other value leaves every flag at 0. For example, design
        ' 6 with AlternativeHypo 2 gives flag 2 = 1, 3 = 0, 4 = 0 and 5 = 1.
        Select Case _looks(0).GSDesign
            Case 1
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(2) = 0
                    Case 2
                        InParms.GSParms.LineUpDown(2) = 1
                End Select
            ' Design 2 sets flag 2 to 1 without looking at the direction.
            Case 2
                InParms.GSParms.LineUpDown(2) = 1
                InParms.GSParms.LineUpDown(3) = 0
            Case 3
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(2) = 0
                        InParms.GSParms.LineUpDown(3) = 1
                    Case 2
                        InParms.GSParms.LineUpDown(2) = 1
                        InParms.GSParms.LineUpDown(3) = 0
                End Select
            Case 4
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(2) = 0
                        InParms.GSParms.LineUpDown(4) = 1
                    Case 2
                        InParms.GSParms.LineUpDown(2) = 1
                        InParms.GSParms.LineUpDown(4) = 0
                End Select
            ' Design 5 sets flags 2 and 5 to 1 and leaves 3 and 4 at 0, whatever the direction.
            Case 5
                InParms.GSParms.LineUpDown(2) = 1
                InParms.GSParms.LineUpDown(4) = 0
                InParms.GSParms.LineUpDown(3) = 0
                InParms.GSParms.LineUpDown(5) = 1

            Case 6
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(2) = 0
                        InParms.GSParms.LineUpDown(4) = 1
                        InParms.GSParms.LineUpDown(3) = 1
                        InParms.GSParms.LineUpDown(5) = 0
                    Case 2
                        InParms.GSParms.LineUpDown(2) = 1
                        InParms.GSParms.LineUpDown(4) = 0
                        InParms.GSParms.LineUpDown(3) = 0
                        InParms.GSParms.LineUpDown(5) = 1
                End Select
            ' Design 7 writes only flag 4, and sets it to 1 only for AlternativeHypo 1.
            Case 7
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(4) = 1
                    Case 2
                        InParms.GSParms.LineUpDown(4) = 0
                End Select
            ' Design 8 sets flag 5 to 1 for either direction.
            Case 8
                InParms.GSParms.LineUpDown(4) = 0
                InParms.GSParms.LineUpDown(5) = 1
            ' Design 9 switches flags 4 and 5 between 1 and 0 by direction, e.g. AlternativeHypo 1
            ' gives 4 = 1 and 5 = 0.
            Case 9
                Select Case tempDirection
                    Case 1
                        InParms.GSParms.LineUpDown(4) = 1
                        InParms.GSParms.LineUpDown(5) = 0
                    Case 2
                        InParms.GSParms.LineUpDown(4) = 0
                        InParms.GSParms.LineUpDown(5) = 1
                End Select
        End Select
    End Sub

#End Region


End Class
End Namespace
