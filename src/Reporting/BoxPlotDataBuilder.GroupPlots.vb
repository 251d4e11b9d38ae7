' Builds error-bar plot input from the per-level summary statistics in _sections2 and passes it to
' ShowPlotDialog, once for each qualifying column. BuildSingleGroupPlot crosses the levels of each
' single-factor column with the sections, so the sections become the second grouping.
' BuildMultiGroupPlots takes each two-factor column inside a section and plots it twice, once for
' each ordering of the two factors. Both methods rebuild the shared BoxPlotInput (XYData rows from
' index 1, name arrays and labels) before every ShowPlotDialog call. Parameters(25) selects the
' error-bar kind and Parameters(24) the interactive-edit flag.
Namespace Reporting
    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Plots every ct_y column of section 0 with its levels as the first grouping and the
        ''' sections as the second. It reads the same column index from every section, so all
        ''' sections are expected to share section 0's column layout.
        ''' </summary>
        Private Sub BuildSingleGroupPlot()
            Dim col, cnt As Integer
            Dim gtmp1, gtmp2 As Integer
            Dim emptyRow As ScatterPlots.PlotArrayType

            ' A lone section gives no second grouping, so nothing is plotted.
            If _lastSectionIndex = 0 Then
                Exit Sub
            End If

            _currentRow = 0
            BoxPlotInput.SPL.ProcDataInputType = 5
            ' YErrorInputType controls what each row carries: 0 no error values, 1 a symmetric
            ' delta taken from the standard error, 2 explicit upper and lower confidence limits.
            ' The same value later picks the matching YErr and T2 labels.
            BoxPlotInput.SPL.YErrorInputType = CInt(Parameters(25).Values(0))
            BoxPlotCount = 23

            BoxPlotInput.SPL.EditInteractive = CInt(Parameters(24).Values(0))
            BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm2
            BoxPlotInput.SPL.NumRows = 0

            For col = 1 To _sections2(0).NumWCols
                If _sections2(0).WCol(col).CType = CategoryModels.CellKind.ct_y Then
                    ' Grp1 counts come from section 0's level count for this column, and the whole
                    ' group grid is that count times the number of sections. For example, 3 levels
                    ' across 2 sections gives NumGroups 6.
                    BoxPlotInput.SPL.NumGrp1s = _sections2(0).WCol(col).OldNumLevels
                    BoxPlotInput.SPL.NumGrp2s = _lastSectionIndex + 1
                    BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s

                    ' ReDim yields indices 0..NumGroups and clears the array. Rows are stored from
                    ' index 1, so slot 0 stays unused.
                    ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)

                    BoxPlotInput.SPL.NumRows = 0

                    For gtmp2 = 0 To _lastSectionIndex
                        ' The inner bound is read from each section's own level count, while the
                        ' group numbering below uses section 0's NumGrp1s.
                        For gtmp1 = 1 To _sections2(gtmp2).WCol(col).OldNumLevels
                            BoxPlotInput.SPL.NumRows += 1
                            ' Each row starts from the default PlotArrayType value before its
                            ' fields are set.
                            BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = emptyRow

                            With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                                .Y = _sections2(gtmp2).WCol(col).Level(gtmp1).Stats.Mean

                                ' Numbers groups section by section in blocks of NumGrp1s. With
                                ' NumGrp1s 3, level 2 of the second section (gtmp2 1) gets Group 2
                                ' + 1*3 = 5, Grp1 2 and Grp2 2.
                                .Group = gtmp1 + (gtmp2 * BoxPlotInput.SPL.NumGrp1s)
                                .Grp1 = gtmp1
                                .Grp2 = gtmp2 + 1

                                ' Each row is flagged with F 1, and both error counts are zeroed,
                                ' so only the user-supplied values set below describe the error
                                ' bar.
                                .F = 1
                                .ErrX.N = 0
                                .ErrY.N = 0

                                Select Case BoxPlotInput.SPL.YErrorInputType
                                    Case 0
                                    Case 1
                                        .ErrY.UserDelta = _sections2(gtmp2).WCol(col).Level(gtmp1).Stats.SE
                                    Case 2
                                        .ErrY.UserUpperBound = _sections2(gtmp2).WCol(col).Level(gtmp1).Stats.UCL
                                        .ErrY.UserLowerBound = _sections2(gtmp2).WCol(col).Level(gtmp1).Stats.LCL
                                End Select
                            End With

                        Next gtmp1
                    Next gtmp2

                    If BoxPlotInput.SPL.NumRows > 0 Then
                        ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
                        ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
                        ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)

                        ' Combined groups are simply numbered "1".."NumGroups". The meaningful
                        ' names are carried by Grp1Name (level labels) and Grp2Name (section row
                        ' text).
                        For cnt = 1 To BoxPlotInput.SPL.NumGroups
                            BoxPlotInput.SPL.GroupName(cnt) = CStr(cnt)
                        Next cnt

                        For cnt = 1 To BoxPlotInput.SPL.NumGrp1s
                            ' Level labels are always read from section 0, which matches how
                            ' NumGrp1s was taken.
                            BoxPlotInput.SPL.Grp1Name(cnt) = _sections2(0).WCol(col).Level(cnt).Stats.Label
                        Next cnt
                        For cnt = 1 To BoxPlotInput.SPL.NumGrp2s
                            ' FormatRowText receives the zero-based section index, so Grp2Name(1)
                            ' describes section 0.
                            BoxPlotInput.SPL.Grp2Name(cnt) = FormatRowText(cnt - 1, 4)
                        Next cnt

                        BoxPlotInput.SPL.Labels.X = _sections2(0).WCol(col).ComputeVarName
                        BoxPlotInput.SPL.Labels.Y = _options.Mdl.VLab(_options.YPos)
                        BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
                        BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
                        BoxPlotInput.SPL.Labels.T = StringTable.GetString(892546) & _options.Mdl.VLab(_options.YPos) & StringTable.GetString(560761) & BoxPlotInput.SPL.Labels.X

                        BoxPlotInput.SPL.Labels.T1 = _sections2(0).WCol(col).ComputeVarName
                        ' Appends an extra string to the grouping label only when section 0 has
                        ' more than one P column.
                        BoxPlotInput.SPL.Labels.G = StringTable.GetString(906654) & If(_sections2(0).NumPCols > 1, StringTable.GetString(352839), "")

                        ' Clears any caption text left from an earlier plot, because this method
                        ' sets no C caption of its own.
                        BoxPlotInput.SPL.Labels.C = ""

                        Select Case BoxPlotInput.SPL.YErrorInputType
                            Case 0
                                BoxPlotInput.SPL.Labels.T2 = ""
                            Case 1
                                BoxPlotInput.SPL.Labels.YErr = StringTable.GetString(463142)

                                BoxPlotInput.SPL.Labels.T2 = StringTable.GetString(906511)
                            Case 2
                                BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr & StringTable.GetString(906544) & _options.ConfLevelStr & StringTable.GetString(811582)

                                BoxPlotInput.SPL.Labels.T2 = StringTable.GetString(906557) & _options.ConfLevelStr & StringTable.GetString(906574)
                        End Select

                        BoxPlotInput.SPL.OutMsg = StringTable.GetString(906619)

                    End If

                    ' The dialog is shown for every ct_y column, including when no rows were added
                    ' and the name and label arrays were not rebuilt.
                    ShowPlotDialog(0)

                End If
            Next col


        End Sub

        ''' <summary>
        ''' Plots every two-factor (ct_yx, MaxIndex 2) column of every section as two error-bar
        ''' plots. The first pass uses factor 1 on the X axis, grouped by factor 2, and the second
        ''' pass swaps the two factors.
        ''' </summary>
        Private Sub BuildMultiGroupPlots()
            Dim sec, row, col, cnt, nc, spt As Integer
            Dim grp1, grp2 As Integer
            Dim emptyRow As ScatterPlots.PlotArrayType


            _currentRow = 0
            BoxPlotInput.SPL.ProcDataInputType = 5
            BoxPlotInput.SPL.YErrorInputType = CInt(Parameters(25).Values(0))
            BoxPlotCount = 23

            BoxPlotInput.SPL.EditInteractive = CInt(Parameters(24).Values(0))
            BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm2
            BoxPlotInput.SPL.NumRows = 0

            For sec = 0 To _lastSectionIndex
                For col = 1 To _sections2(sec).NumWCols
                    spt = 0
                    If _sections2(sec).WCol(col).CType = CategoryModels.CellKind.ct_yx AndAlso _sections2(sec).WCol(col).MaxIndex = 2 Then
                        ' Loop While spt = 1 makes the body run exactly twice per qualifying
                        ' column. Take factors A (a1, a2) and B (b1, b2, b3): pass 1 has X = A and
                        ' groups by B, and pass 2 has X = B and groups by A.
                        Do
                            spt += 1

                            If spt = 1 Then
                                grp1 = 1
                                grp2 = 2
                            Else
                                grp1 = 2
                                grp2 = 1
                            End If

                            ' Holds the distinct labels of each factor in first-seen order,
                            ' starting at index 1. The arrays are sized to the level count,
                            ' because a factor can never have more distinct labels than there are
                            ' levels.
                            Dim gd1(_sections2(sec).WCol(col).OldNumLevels) As String
                            Dim gd2(_sections2(sec).WCol(col).OldNumLevels) As String

                            ' Each level of the interaction is its own group, so Group is simply
                            ' the level's position, and Grp1 and Grp2 come from the level's
                            ' per-factor sub-level indices.
                            BoxPlotInput.SPL.NumGroups = _sections2(sec).WCol(col).OldNumLevels

                            ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
                            BoxPlotInput.SPL.NumRows = 0
                            BoxPlotInput.SPL.NumGrp1s = 0
                            BoxPlotInput.SPL.NumGrp2s = 0
                            For row = 1 To _sections2(sec).WCol(col).OldNumLevels
                                BoxPlotInput.SPL.NumRows += 1
                                BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = emptyRow

                                With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                                    .Y = _sections2(sec).WCol(col).Level(row).Stats.Mean

                                    .Group = row

                                    ' A linear search over the whole array, including slot 0 and
                                    ' the still-empty slots, decides whether this factor label is
                                    ' new. Only new labels raise NumGrp1s, so NumGrp1s ends up as
                                    ' the count of distinct labels.
                                    If Not System.Linq.Enumerable.Contains(gd1, _sections2(sec).WCol(col).Level(row).arLp(grp1)) Then
                                        BoxPlotInput.SPL.NumGrp1s += 1
                                        gd1(BoxPlotInput.SPL.NumGrp1s) = _sections2(sec).WCol(col).Level(row).arLp(grp1)
                                    End If

                                    If Not System.Linq.Enumerable.Contains(gd2, _sections2(sec).WCol(col).Level(row).arLp(grp2)) Then
                                        BoxPlotInput.SPL.NumGrp2s += 1
                                        gd2(BoxPlotInput.SPL.NumGrp2s) = _sections2(sec).WCol(col).Level(row).arLp(grp2)
                                    End If

                                    ' Grp1 and Grp2 are the row's sub-level indices for the factor
                                    ' in X position and the grouping factor. Because grp1 and grp2
                                    ' swap on the second pass, these fields swap as well.
                                    .Grp1 = _sections2(sec).WCol(col).Level(row).sbLvl(grp1)
                                    .Grp2 = _sections2(sec).WCol(col).Level(row).sbLvl(grp2)

                                    .F = 1
                                    .ErrX.N = 0
                                    .ErrY.N = 0

                                    Select Case BoxPlotInput.SPL.YErrorInputType
                                        Case 0
                                        Case 1
                                            .ErrY.UserDelta = _sections2(sec).WCol(col).Level(row).Stats.SE
                                        Case 2
                                            .ErrY.UserUpperBound = _sections2(sec).WCol(col).Level(row).Stats.UCL
                                            .ErrY.UserLowerBound = _sections2(sec).WCol(col).Level(row).Stats.LCL
                                    End Select
                                End With

                            Next row

                            If BoxPlotInput.SPL.NumRows > 0 Then
                                ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
                                ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
                                ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)

                                For cnt = 1 To BoxPlotInput.SPL.NumGroups
                                    ' Group names are the full interaction level labels, and
                                    ' Grp1Name and Grp2Name get the distinct single-factor labels
                                    ' gathered above.
                                    BoxPlotInput.SPL.GroupName(cnt) = _sections2(sec).WCol(col).Level(cnt).Stats.Label
                                Next cnt

                                For cnt = 1 To BoxPlotInput.SPL.NumGrp1s
                                    BoxPlotInput.SPL.Grp1Name(cnt) = gd1(cnt)
                                Next cnt
                                For cnt = 1 To BoxPlotInput.SPL.NumGrp2s
                                    BoxPlotInput.SPL.Grp2Name(cnt) = gd2(cnt)
                                Next cnt

                                Dim gtlabels(0) As String
                                ' Splits the interaction's variable name into its factor names on
                                ' a separator string. Parts grp1 and grp2 then become the X and
                                ' grouping labels, so they swap between the two passes. The
                                ' returned count nc is not read afterwards.
                                nc = StringSplitter.SplitString(_sections2(sec).WCol(col).ComputeVarName, StringTable.GetString(193246), gtlabels)
                                BoxPlotInput.SPL.Labels.X = gtlabels(grp1)

                                BoxPlotInput.SPL.Labels.Y = _options.Mdl.VLab(_options.YPos)
                                BoxPlotInput.SPL.Labels.G = gtlabels(grp2)
                                BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
                                BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y

                                ' The title extends the single-group form with the name of the
                                ' grouping factor.
                                BoxPlotInput.SPL.Labels.T = StringTable.GetString(892546) & _options.Mdl.VLab(_options.YPos) & StringTable.GetString(560761) & BoxPlotInput.SPL.Labels.X & StringTable.GetString(489786) & BoxPlotInput.SPL.Labels.G


                                BoxPlotInput.SPL.Labels.T1 = _sections2(sec).WCol(col).ComputeVarName


                                Select Case BoxPlotInput.SPL.YErrorInputType
                                    Case 0
                                        BoxPlotInput.SPL.Labels.T2 = ""
                                    Case 1
                                        BoxPlotInput.SPL.Labels.YErr = StringTable.GetString(463142)

                                        BoxPlotInput.SPL.Labels.T2 = StringTable.GetString(906511)
                                    Case 2
                                        BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr & StringTable.GetString(906544) & _options.ConfLevelStr & StringTable.GetString(811582)

                                        BoxPlotInput.SPL.Labels.T2 = StringTable.GetString(906557) & _options.ConfLevelStr & StringTable.GetString(906574)
                                End Select

                                ' A caption describing the section is set only when NumNXVars is
                                ' positive; otherwise C keeps whatever value it already holds.
                                If _options.NumNXVars > 0 Then
                                    BoxPlotInput.SPL.Labels.C = FormatRowText(sec, 2)
                                End If

                                BoxPlotInput.SPL.OutMsg = StringTable.GetString(906619)

                            End If

                            ' This call runs once per pass, so each qualifying column opens two
                            ' plot dialogs in sequence, each built from the BoxPlotInput state
                            ' filled just before it.
                            ShowPlotDialog(0)

                        Loop While (spt = 1)
                    End If
                Next col
            Next sec

        End Sub

    End Class
End Namespace
