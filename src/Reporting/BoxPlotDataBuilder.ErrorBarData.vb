' Turns per-section summary statistics into error-bar plot input: each row is a mean, with its UCL
' and LCL as the bar bounds, and one plot is made for each non-blank dataset. The two builders
' fill the shared BoxPlotInput settings and XYData rows for a dataset and then call
' ShowPlotDialog. ShowPlotDialog records an output file name, writes a note line and, for the
' first drawn plot only, may open a modal form for editing the settings. It then hands off to
' StartBoxPlotWorker for drawing. Each builder resets _currentRow, and ShowPlotDialog counts it up
' for each drawn plot; Parameters(BoxPlotCount) carries the settings string from one plot to the
' next.
Namespace Reporting
    Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Lays rows out two ways: Grp1 is entry J within a section and Grp2 is section K + 1, so
        ''' each section adds one cluster of bars for the dataset.
        ''' </summary>
        Private Sub BuildErrorBarGroupedData()
            Dim I, J, K As Integer
            Dim XYDataplot As ScatterPlots.PlotArrayType

            ' No plot is built when section 0 is the only section; the method returns before any
            ' shared state is changed, so earlier plot settings stay as they were.
            If _lastSectionIndex = 0 Then Exit Sub

            ' Restarting the counter lets ShowPlotDialog treat the first drawn plot of this run as
            ' the one that may open the interactive form.
            _currentRow = 0
            BoxPlotInput.SPL.ProcDataInputType = 6
            BoxPlotInput.SPL.YErrorInputType = 2
            ' ShowPlotDialog reads and writes the settings string at Parameters(BoxPlotCount), so
            ' this value picks that entry.
            BoxPlotCount = 38

            BoxPlotInput.SPL.EditInteractive = CInt(Parameters(39).Values(0))
            BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm2
            BoxPlotInput.SPL.NumRows = 0

            ' Datasets are counted from section 0, and every other section is indexed with the
            ' same I, so each section must hold at least that many datasets.
            For I = 1 To _sections2(0).NumArrayDataset
                If _sections2(0).Comp(I).ArrayType <> CategoryModels.CellKind.Blank Then
                    ' The entry count of section 0's dataset sets the width of the group grid.
                    BoxPlotInput.SPL.NumGrp1s = _sections2(0).Comp(I).NumStrucLists

                    BoxPlotInput.SPL.NumGrp2s = _lastSectionIndex + 1  ' + 1 to Include Composite Grp
                    BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
                    ' ReDim drops the previous dataset's rows; rows are stored from index 1, so
                    ' slot 0 is not filled.
                    ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
                    BoxPlotInput.SPL.NumRows = 0
                    For K = 0 To _lastSectionIndex
                        For J = 1 To _sections2(K).Comp(I).NumStrucLists
                            BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
                            ' Overwrites the slot with the untouched local XYDataplot, so fields
                            ' from an earlier dataset's row do not carry over before the new
                            ' values are set.
                            BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = XYDataplot
                            With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                                .Y = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.Mean ' Means
                                ' Groups are numbered section by section: with 3 entries per
                                ' section, entry J = 2 of section K = 1 gets Group 2 + 1 * 3 = 5,
                                ' Grp1 2 and Grp2 2.
                                .Group = J + K * _sections2(K).Comp(I).NumStrucLists
                                .Grp1 = J
                                .Grp2 = K + 1
                                .F = 1
                                .ErrX.N = 0 ' X-HighLows Disabled
                                .ErrY.N = 0 'Don't Use .ErrY.N But Use ErrY.UserUpper&Lower
                                .ErrY.UserUpperBound = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.UCL ' UpperHigh
                                .ErrY.UserLowerBound = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.LCL ' LowerLow
                            End With
                        Next
                    Next
                    ' Names and labels are set only when rows exist, and ShowPlotDialog also does
                    ' nothing when NumRows is 0, so an empty dataset yields no plot.
                    If BoxPlotInput.SPL.NumRows > 0 Then
                        ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
                        ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
                        ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)

                        ' Groups are named by their number as text, from 1 to NumGroups.
                        For J = 1 To BoxPlotInput.SPL.NumGroups
                            BoxPlotInput.SPL.GroupName(J) = CStr(J)
                        Next

                        For J = 1 To BoxPlotInput.SPL.NumGrp1s
                            ' Entry names come from section 0 only, so all sections share section
                            ' 0's labels.
                            BoxPlotInput.SPL.Grp1Name(J) = _sections2(0).Comp(I).Strucaa(J).CompStrucbb.Label
                        Next

                        For J = 1 To BoxPlotInput.SPL.NumGrp2s

                            ' J - 1 turns the 1-based Grp2 index back into the 0-based section
                            ' index that FormatRowText receives.
                            BoxPlotInput.SPL.Grp2Name(J) = FormatRowText(J - 1, 4)
                        Next

                        BoxPlotInput.SPL.Labels.X = (StringTable.GetString(690126)) ' Group
                        BoxPlotInput.SPL.Labels.Y = (StringTable.GetString(808044)) 'Response
                        BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
                        BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y

                        ' Title wording depends on _reportKind; the other branch also puts
                        ' OutputFileName into the title.
                        If _reportKind = 430 Then
                            BoxPlotInput.SPL.Labels.T = (StringTable.GetString(906856)) + _sections2(0).Comp(I).CompName
                        Else
                            BoxPlotInput.SPL.Labels.T = (StringTable.GetString(897899)) & OutputFileName & (StringTable.GetString(906909)) + _sections2(0).Comp(I).CompName
                        End If
                        ' The group label gets an extra suffix only when section 0 has more than
                        ' one grouping key.
                        BoxPlotInput.SPL.Labels.G = (StringTable.GetString(906654)) & If(_sections2(0).NumStructGrp_Keys > 1, (StringTable.GetString(352839)), "")
                        BoxPlotInput.SPL.Labels.C = ""
                        BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr + StringTable.GetString(906544) + _options.ConfLevelStr + StringTable.GetString(811582)
                        BoxPlotInput.SPL.Labels.T2 = (StringTable.GetString(906738)) + _sections2(0).Grp1Name + (StringTable.GetString(906749)) + _options.ConfLevelStr + (StringTable.GetString(906770))

                        BoxPlotInput.SPL.OutMsg = (StringTable.GetString(906993)) + OutputFileName + (StringTable.GetString(907050))
                    End If
                    ' Called for every non-blank dataset even when no rows were added, because
                    ' ShowPlotDialog checks NumRows itself; mode 2 files the plot name under
                    ' FormulaNames.
                    ShowPlotDialog(2)

                End If
            Next I
        End Sub
        ''' <summary>
        ''' Lays rows out one way: every row of section K goes to Grp1 = K + 1 with a single Grp2,
        ''' so the sections become the categories.
        ''' </summary>
        Private Sub BuildErrorBarSimpleData()
            Dim I, J, K As Integer
            Dim XYDataplot As ScatterPlots.PlotArrayType

            If _lastSectionIndex = 0 Then Exit Sub

            _currentRow = 0

            BoxPlotInput.SPL.ProcDataInputType = 6
            BoxPlotInput.SPL.YErrorInputType = 2
            BoxPlotCount = 38

            BoxPlotInput.SPL.EditInteractive = CInt(Parameters(39).Values(0))
            BoxPlotInput.SPL.Formtype = FENBEFEN.Enums._FormType.ErrorBarFrm1
            BoxPlotInput.SPL.NumRows = 0


            For I = 1 To _sections2(0).NumArrayDataset
                If _sections2(0).Comp(I).ArrayType <> CategoryModels.CellKind.Blank Then
                    ' One Grp1 per section and a single Grp2, so _lastSectionIndex = 2 gives
                    ' NumGroups 3, which also sizes XYData.
                    BoxPlotInput.SPL.NumGrp1s = _lastSectionIndex + 1
                    BoxPlotInput.SPL.NumGrp2s = 1
                    BoxPlotInput.SPL.NumGroups = BoxPlotInput.SPL.NumGrp1s * BoxPlotInput.SPL.NumGrp2s
                    ReDim BoxPlotInput.XYData(BoxPlotInput.SPL.NumGroups)
                    BoxPlotInput.SPL.NumRows = 0

                    For K = 0 To _lastSectionIndex

                        For J = 1 To _sections2(K).Comp(I).NumStrucLists
                            BoxPlotInput.SPL.NumRows = BoxPlotInput.SPL.NumRows + 1
                            BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows) = XYDataplot
                            With BoxPlotInput.XYData(BoxPlotInput.SPL.NumRows)
                                .Y = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.Mean ' Means
                                ' Same numbering as the grouped layout: Group = J + K * entries of
                                ' section K.
                                .Group = J + K * _sections2(K).Comp(I).NumStrucLists
                                .Grp1 = K + 1
                                .Grp2 = 1

                                .F = 1
                                .ErrX.N = 0 ' X-HighLows Disabled
                                .ErrY.N = 0 'Don't Use .ErrY.N But Use ErrY.UserUpper&Lower
                                .ErrY.UserUpperBound = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.UCL ' UpperHigh
                                .ErrY.UserLowerBound = _sections2(K).Comp(I).Strucaa(J).CompStrucbb.LCL ' LowerLow
                            End With
                        Next
                    Next
                    If BoxPlotInput.SPL.NumRows > 0 Then
                        ReDim BoxPlotInput.SPL.GroupName(BoxPlotInput.SPL.NumGroups)
                        ReDim BoxPlotInput.SPL.Grp1Name(BoxPlotInput.SPL.NumGrp1s)
                        ReDim BoxPlotInput.SPL.Grp2Name(BoxPlotInput.SPL.NumGrp2s)

                        For J = 1 To BoxPlotInput.SPL.NumGroups
                            BoxPlotInput.SPL.GroupName(J) = CStr(J)
                        Next

                        For J = 1 To BoxPlotInput.SPL.NumGrp1s
                            ' Each Grp1 name is the section text from FormatRowText, using the
                            ' 0-based section index.
                            BoxPlotInput.SPL.Grp1Name(J) = FormatRowText(J - 1, 4)
                        Next
                        BoxPlotInput.SPL.Grp2Name(1) = StringTable.GetString(907091) ' All Columns
                        BoxPlotInput.SPL.Labels.X = (StringTable.GetString(906654)) ' Group
                        BoxPlotInput.SPL.Labels.Y = (StringTable.GetString(808044)) 'Response
                        BoxPlotInput.SPL.Labels.XVar = BoxPlotInput.SPL.Labels.X
                        BoxPlotInput.SPL.Labels.YVar = BoxPlotInput.SPL.Labels.Y
                        BoxPlotInput.SPL.Labels.T = (StringTable.GetString(906856)) + _sections2(0).Comp(I).CompName
                        BoxPlotInput.SPL.Labels.G = ""
                        ' The caption uses the label of the first entry of section 0's dataset.
                        BoxPlotInput.SPL.Labels.C = StringTable.GetString(907100) + _sections2(0).Comp(I).Strucaa(1).CompStrucbb.Label
                        BoxPlotInput.SPL.Labels.YErr = _options.ConfLevelStr + StringTable.GetString(906544) + _options.ConfLevelStr + StringTable.GetString(811582)
                        BoxPlotInput.SPL.Labels.T2 = (StringTable.GetString(906557)) + _options.ConfLevelStr + (StringTable.GetString(907125))

                        BoxPlotInput.SPL.OutMsg = (StringTable.GetString(906944))
                    End If
                    ShowPlotDialog(2)

                End If
            Next I
        End Sub

        ''' <summary>
        ''' d picks which name list and counter receive the new plot file name: 0 uses BottomLabels
        ''' and FirstNoteCount, 1 uses ExtraLabels and RightCount, and 2 uses FormulaNames and
        ''' IntervalCount; both builders pass 2.
        ''' </summary>
        Private Sub ShowPlotDialog(ByVal d As Integer)

            Dim CSelect As String
            Dim GName As String
            Dim TempID As String
            Dim MetaFileName As String
            Dim PanelFrm1 As FENBEFEN.PanelFrm
            Dim DialogResult1 As DialogResult
            Dim BoxPlotFrm1 As FENBEFEN.BoxPlotFrm


            ' Skips everything without rows, so _currentRow counts only plots that are actually
            ' drawn.
            If BoxPlotInput.SPL.NumRows > 0 Then
                _currentRow = _currentRow + 1
                Select Case d
                    Case 0
                        GName = StringTable.GetString(580759)
                        FirstNoteCount = FirstNoteCount + 1
                        ' ReDim Preserve grows the list by one and keeps earlier names; the new
                        ' name goes into the last slot.
                        ReDim Preserve BottomLabels(FirstNoteCount)

                        ' GName, with one table string removed, is joined with TempID by
                        ' FileHelper.BuildFileName to form the file name.
                        MetaFileName = Replace(GName, StringTable.GetString(50054), "") ' for File Name
                        TempID = StringTable.GetString(566434)
                        BottomLabels(FirstNoteCount) = FileHelper.BuildFileName(MetaFileName, TempID)

                        CSelect = BottomLabels(FirstNoteCount)

                    Case 1
                        GName = StringTable.GetString(907138)
                        RightCount = RightCount + 1
                        ReDim Preserve ExtraLabels(RightCount)
                        MetaFileName = Replace(GName, StringTable.GetString(50054), "") ' for File Name
                        TempID = StringTable.GetString(566434)
                        ExtraLabels(RightCount) = FileHelper.BuildFileName(MetaFileName, TempID)
                        CSelect = ExtraLabels(RightCount)

                    Case 2
                        GName = StringTable.GetString(907191)
                        IntervalCount = IntervalCount + 1
                        ReDim Preserve FormulaNames(IntervalCount)
                        MetaFileName = Replace(GName, StringTable.GetString(50054), "") ' for File Name
                        TempID = StringTable.GetString(566434)
                        FormulaNames(IntervalCount) = FileHelper.BuildFileName(MetaFileName, TempID)
                        CSelect = FormulaNames(IntervalCount)

                End Select


                PanelFrm1 = _panel
                ' The note line shows the plot name and its running number _currentRow within this
                ' builder run.
                NoteWriter.AppendText(PanelFrm1.RichTextBox_Notes, (StringTable.GetString(569705)) + GName + StringTable.GetString(50054) + CStr(_currentRow))

                BoxPlotInput.SPL.MetaFileName = CSelect

                BoxPlotInput.SPL.GraphicsInitType = 2

                ' Editing is offered only for the first drawn plot of a run, when EditInteractive
                ' is non-zero and batch mode is off; later plots reuse whatever string that dialog
                ' saved.
                If _currentRow = 1 AndAlso (BoxPlotInput.SPL.EditInteractive <> 0 And Not ReportSettings.IsBatchMode) Then
                    BoxPlotFrm1 = AppContext.ActiveDocument.BoxPlotFrm()
                    AppContext.ActiveDocument.BoxPlotFrm().ProcDataInputType = BoxPlotInput.SPL.ProcDataInputType
                    AppContext.ActiveDocument.BoxPlotFrm().Formtype = BoxPlotInput.SPL.Formtype
                    ' The form gets clones of SPL and XYData, together with the current settings
                    ' string.
                    BoxPlotFrm1.BoxPlot.SPL = CType(BoxPlotInput.SPL.Clone, ScatterPlots.SpInParmsType)
                    BoxPlotFrm1.BoxPlot.InString = CStr(Parameters(BoxPlotCount).Values(0))
                    BoxPlotFrm1.BoxPlot.XYData = CType(BoxPlotInput.XYData.Clone, ScatterPlots.PlotArrayType())

                    DialogResult1 = AppContext.ActiveDocument.BoxPlotFrm().ShowDialog()
                    ' Only a dialog that was not cancelled writes its edited string back to
                    ' Parameters(BoxPlotCount); the form is disposed in either case.
                    If AppContext.ActiveDocument.BoxPlotFrm().Canceled = False Then Parameters(BoxPlotCount).Values(0) = BoxPlotFrm1.BoxPlot.InString
                    AppContext.ActiveDocument.BoxPlotFrm().Dispose()
                End If
                ' Every plot, whether interactive or not, draws with the string now stored in
                ' Parameters(BoxPlotCount).
                BoxPlotInput.InString = CStr(Parameters(BoxPlotCount).Values(0))

                StartBoxPlotWorker()

            End If

        End Sub

        ''' <summary>
        ''' Builds the rendering structure from the form type, input type and settings string, then
        ''' passes it with BoxPlotInput and a new BackgroundWorker to BoxPlotRendering.DrawBoxPlot.
        ''' </summary>
        Private Sub StartBoxPlotWorker()

            Dim PlotStructure As BoxPlotRendering.BoxPlotStructure
            Dim results As New System.ComponentModel.BackgroundWorker
            PlotStructure.initInStructure(BoxPlotInput.SPL.Formtype, BoxPlotInput.SPL.ProcDataInputType, BoxPlotInput.InString)

            BoxPlotRendering.DrawBoxPlot(BoxPlotInput, PlotStructure, results)

        End Sub

    End Class
End Namespace
