' Builds chart inputs from a fitted repeated-measures analysis and hands them to the report and
' plot writers. BuildMeanPlots walks model terms made only of class variables and collects their
' LSMean values per covariate combination into one-factor mean plots and two-factor interaction
' plots, optionally after a first sweep that finds a y range shared by every plot.
' BuildScatterPlot and BuildTermScatterPlot turn per-subject observations into XY rows grouped by
' subject or by a term's levels. Their row arrays are sized to the largest possible count, then
' trimmed to the rows actually filled. The small helpers size fixed arrays and turn a percentage
' into a scale factor.
Imports System.IO
Imports FENBEFEN

Namespace Reporting
Module PlotDataBuilder

	''' <summary>
	''' Takes the absolute value and resets anything below 1 or above 1000 to 100, then returns
	''' pct/100. Because pct is ByRef, the caller's variable is also overwritten with the cleaned
	''' value. For example, -250 becomes 250 and returns 2.5, 0.5 becomes 100 and returns 1.0, and
	''' 5000 becomes 100 and returns 1.0.
	''' </summary>
	Public Function NormalizePercent(ByRef pct As Double) As Double

		pct = Math.Abs(pct)
		If (pct < 1) Then pct = 100
		If (pct > 1000) Then pct = 100
		Dim scale As Double
        scale = pct / 100

        Return scale

    End Function

    ''' <summary>
    ''' ReDim without Preserve gives Subject indexes 0 to 3 and drops whatever the pool held before.
    ''' </summary>
    Public Sub AllocateSubjects(ByRef pool As Analysis3.MxM_PoolType)

        ReDim pool.Subject(3)

    End Sub

    ''' <summary>
    ''' Sizes the subject arrays of both pools and gives MxM_tParm a fresh reader. BuildScatterPlot
    ''' rewinds and reads subject records through MxM_tParm, so that reader is set here.
    ''' </summary>
    Public Sub InitializeModel(ByRef analysis As Analysis3.AnalysisData)

        AllocateSubjects(analysis.Pool_Ei)
        AllocateSubjects(analysis.Pool_E)
		analysis.MxM_tParm = New FileListReader

    End Sub

    ''' <summary>
    ''' Parm gets indexes 0 to 3 and D becomes a 4 by 4 table (0 to 3 in each dimension); existing
    ''' contents are discarded.
    ''' </summary>
    Public Sub AllocateDetail(ByRef detail As EncodingTools.MxM_ViiDetailType)

        ReDim detail.Parm(3)
		ReDim detail.D(3, 3)

    End Sub

    ''' <summary>
    ''' Draws one plot per qualifying term and covariate combination. One-factor terms give mean
    ''' plots. Each two-factor term is drawn twice, with each of its variables taking a turn on the
    ''' x axis. Only terms with no continuous variables qualify.
    ''' </summary>
    Public Sub BuildMeanPlots(ByRef inputs() As ReportTypes.CellRecord, ByRef analysis As Analysis3.AnalysisData, ByRef panel As PanelFrm)

        Dim firstCombo As Integer
        Dim lastCombo As Integer
        Dim dfIndex As Integer
        Dim secondName As String
        Dim valueList As String = Nothing
        Dim rangePass As Integer
        Dim numClassVars As Integer
        Dim numLevels(2) As Integer
        Dim firstVar As Integer
        Dim secondVar As Integer
        Dim boxPlot As BoxPlotRendering.BoxPlotInStructure
        Dim termNo As Integer
		Dim plotPass As Integer
		Dim comboNo As Integer
        Dim dfNo As Integer
		Dim level1 As Integer
		Dim level2 As Integer
		Dim numDF As Integer
		Dim pctIndex As Integer
		Dim frameIndex As Integer
		Dim var1Id As Integer
		Dim var2Id As Integer
		Dim xName As String
		Dim yName As String
		Dim catNames() As String
		Dim means() As Double
		Dim catNo As Integer
		Dim meanNo As Integer
		Dim cat1Names() As String
		Dim cat2Names() As String
		Dim meanTable(,) As Double
		Dim cat1No As Integer
        Dim cat2No As Integer
        Dim cellNo As Integer

        ' inputs(128) is read before the early return. A nonzero value makes every plot share one
        ' y range.
        Dim commonScale As Integer = CInt(inputs(128).Values(0))
        ' Returns before the notes header is written, so nothing at all is produced when no means
        ' exist.
        If analysis.MeansAvailable = 0 Then Return

		With panel
			'  RTB header
			NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(896330))
		End With


		'**** get estimates

		If analysis.Fit.COV.NumCombos = 0 Then
            ' With no covariate combinations only LSMean index 0 is used. Otherwise combinations
            ' run from 1 to NumCombos and index 0 is skipped.
            firstCombo = 0
            lastCombo = 0
		Else
            firstCombo = 1
            lastCombo = analysis.Fit.COV.NumCombos
		End If
		If commonScale <> 0 Then
            ' boxPlot is reused for every plot below, so the range found here carries into each
            ' WriteMeanPlot and WriteInteractionPlot call. Min starts at the largest double and
            ' Max at the most negative one, so the first mean replaces both.
            With boxPlot.YMinMax
                .Init = 1
                .Min = 1.7E+308
				.Max = -1.7E+308
			End With
			' Visits the same term sets as the plotting passes. Pass 3 repeats pass 2's two-factor
			' terms with the roles swapped and reads the same means, so it cannot change the
			' range.
			For rangePass = 1 To 3
				Select Case rangePass
					Case 1
                        numClassVars = 1
                        firstVar = 1
					Case 2
                        numClassVars = 2
                        firstVar = 1
                        secondVar = 2
					Case Else
                        numClassVars = 2
                        firstVar = 2
                        secondVar = 1
				End Select
                For termNo = 1 To analysis.Fit.NumTerms
                    For comboNo = firstCombo To lastCombo
                        ' VB's And evaluates both sides. A term with any continuous variable is
                        ' skipped in every pass.
                        If analysis.Fit.Terms(termNo).V.NumContinuousVars = 0 And analysis.Fit.Terms(termNo).V.NumClassVars = numClassVars Then
                            numDF = analysis.Fit.Terms(termNo).NumDF
                            For dfNo = 1 To numDF
                                dfIndex = analysis.Fit.Terms(termNo).df(dfNo)
								With analysis.Fit.df(dfIndex)
									If .LSMean(comboNo).Ls.Mean < boxPlot.YMinMax.Min Then boxPlot.YMinMax.Min = .LSMean(comboNo).Ls.Mean
									If .LSMean(comboNo).Ls.Mean > boxPlot.YMinMax.Max Then boxPlot.YMinMax.Max = .LSMean(comboNo).Ls.Mean
								End With
							Next dfNo
						End If
					Next comboNo
				Next termNo
			Next rangePass
		End If
		'***=================================================================================================
		For plotPass = 1 To 3
			' firstVar picks the x-axis variable and secondVar the trace variable. Passes 2 and 3
			' swap them for the same two-factor terms.
			Select Case plotPass
				Case 1
                    numClassVars = 1
                    firstVar = 1
				Case 2
                    numClassVars = 2
                    firstVar = 1
                    secondVar = 2
				Case Else
                    numClassVars = 2
                    firstVar = 2
                    secondVar = 1
			End Select
            For termNo = 1 To analysis.Fit.NumTerms
                For comboNo = firstCombo To lastCombo
                    If analysis.Fit.Terms(termNo).V.NumContinuousVars = 0 And analysis.Fit.Terms(termNo).V.NumClassVars = numClassVars Then
                        If analysis.Fit.COV.NumCombos > 0 Then
							' The covariate row text is built only when combinations exist. Its
							' first 12 characters are dropped and the rest labels the plot. With
							' no combinations valueList stays Nothing.
							valueList = ModelDataLoader.FormatCovariateRow(comboNo, analysis)
                            valueList = Right(valueList, Len(valueList) - 12)
						End If

                        With analysis.Fit
                            If numClassVars = 1 Then
                                numDF = .Terms(termNo).NumDF
                                var1Id = .Terms(termNo).VarId(firstVar)
                                numLevels(firstVar) = .Vars(var1Id).NumLevels

                                ' The response variable sits right after the NumXVars predictor
                                ' entries in Vars.
                                yName = .Vars(.NumXVars + 1).VarName
                                xName = .Vars(.Terms(termNo).VarId(firstVar)).VarName
								secondName = ""

								' These select which inputs cells are passed to ShowPlotForm: 31
								' and 32 for mean plots, 64 and 65 for interaction plots.
								pctIndex = 31
								frameIndex = 32


								' Sized to the term's df count and filled from index 1, one mean
								' per df entry.
								ReDim means(numDF)


                                ReDim catNames(numLevels(1))
                                For catNo = 1 To numLevels(1)
                                    catNames(catNo) = .Vars(var1Id).MxM.Class_Item.Cat(catNo)
                                Next catNo

                                ' Means are stored in the order of the term's df list.
                                For meanNo = 1 To numDF
                                    dfIndex = .Terms(termNo).df(meanNo)   'df(x,y)
                                    With .df(dfIndex)
                                        level1 = .Lvl(firstVar)
                                        means(meanNo) = .LSMean(comboNo).Ls.Mean
                                    End With
								Next meanNo

								ReportWriter4.WriteMeanPlot(numDF, means, catNames, xName, yName, StringTable.GetString(892546) & yName, StringTable.GetString(1149581) & valueList, boxPlot)
                                ' The Z label is set after the writer returns, so the shown form
                                ' receives the covariate text.
                                boxPlot.SPL.Labels.Z = valueList

                                ReportWriter4.ShowPlotForm(49, 2, numDF, boxPlot, analysis.MeanPlotNo, analysis.MeanPlotNames, inputs(pctIndex).Values(0), CInt(inputs(frameIndex).Values(0)), panel, True)

							Else
                                numDF = .Terms(termNo).NumDF
                                var1Id = .Terms(termNo).VarId(firstVar)
                                var2Id = .Terms(termNo).VarId(secondVar)
                                numLevels(1) = .Vars(var1Id).NumLevels
                                numLevels(2) = .Vars(var2Id).NumLevels

                                yName = .Vars(.NumXVars + 1).VarName
                                xName = .Vars(.Terms(termNo).VarId(firstVar)).VarName
                                secondName = .Vars(.Terms(termNo).VarId(secondVar)).VarName
								pctIndex = 64
								frameIndex = 65
								' Each cell is indexed by (x-variable level, trace-variable
								' level). For example, 3 and 2 levels give a 3 by 2 table filled
								' by the term's 6 df entries, each placed by its Lvl values.
								ReDim meanTable(numLevels(1), numLevels(2))

                                ReDim cat1Names(numLevels(1))
                                ReDim cat2Names(numLevels(2))
                                For cat1No = 1 To numLevels(1)
                                    cat1Names(cat1No) = .Vars(var1Id).MxM.Class_Item.Cat(cat1No)
                                Next cat1No
                                For cat2No = 1 To numLevels(2)
                                    cat2Names(cat2No) = .Vars(var2Id).MxM.Class_Item.Cat(cat2No)
                                Next cat2No
                                For cellNo = 1 To numDF
                                    dfIndex = .Terms(termNo).df(cellNo)   'df(x,y)
                                    With .df(dfIndex)
                                        level1 = .Lvl(firstVar)
                                        ' When the trace variable has a single level, every mean
                                        ' goes into column 1 regardless of Lvl.
                                        If numLevels(2) > 1 Then
                                            level2 = .Lvl(secondVar)
                                        Else
                                            level2 = 1
                                        End If
                                        meanTable(level1, level2) = .LSMean(comboNo).Ls.Mean
                                    End With
                                Next cellNo

								' The title joins the response name, a separator string and the
								' trace variable's name.
								ReportWriter4.WriteInteractionPlot(numLevels(1), numLevels(2), meanTable, cat1Names, cat2Names, xName, yName, secondName, StringTable.GetString(892546) & yName & StringTable.GetString(560761) & secondName, StringTable.GetString(1149581) & valueList, boxPlot)
                                boxPlot.SPL.Labels.Z = valueList

                                '  Interaction Plot
                                ReportWriter4.ShowPlotForm(50, 2, numDF, boxPlot, analysis.InteractionPlotNo, analysis.InteractionPlotNames, inputs(pctIndex).Values(0), CInt(inputs(frameIndex).Values(0)), panel, True)

							End If
						End With
					End If
				Next comboNo
			Next termNo
		Next plotPass
	End Sub


    ''' <summary>
    ''' Plots each subject's observations as its own group, taking y values from records read one by
    ''' one from MxM_tParm. The i-th record read is used for the i-th subject, so the record order
    ''' must match analysis.Subjects.
    ''' </summary>
    Public Sub BuildScatterPlot(ByRef inputs() As ReportTypes.CellRecord, ByRef analysis As Analysis3.AnalysisData, ByRef panel As PanelFrm)

		Dim optIndex As Integer
        Dim plotIn As ScatterPlots.ScatterPlotInType
        ' A one-element buffer that each ReadRecord call refills for the current subject.
        Dim subjectData() As Analysis3.MxM_SDataType = New Analysis3.MxM_SDataType(0) {}
        Dim rowCount As Integer
		Dim xValue As Double
		Dim yValue As Double
		Dim groupNo As Integer
		Dim subjectNo As Integer
		Dim obsNo As Integer

		'** Initialization
		'**  Set up control parameter for Scatter Plot
		If analysis.DataLoaded = 0 Then Return

        ' inputs(94) supplies the plot options and the last WritePlot argument; inputs(95)
        ' supplies EditInteractive.
        optIndex = 94
        With plotIn.SPL
			.Formtype = Enums._FormType.ScatPlotFrm1
			' An upper bound on rows, NumRepeats per subject. The final count is set after missing
			' points are dropped.
			.NumRows = analysis.NumRepeats * analysis.NumSubjects
			.NumGroups = analysis.NumSubjects
			.NumGrp1s = .NumGroups
			.NumGrp2s = 1
			ReDim .GroupName(.NumGroups)
			ReDim .Grp1Name(.NumGroups)
            For groupNo = 1 To .NumGroups
                ' Group names come from the design's category list for GroupVar, one per subject
                ' index.
                .GroupName(groupNo) = analysis.Design.Mdl.Cat(analysis.GroupVar).C(groupNo)
                .Grp1Name(groupNo) = .GroupName(groupNo)
            Next groupNo
            .VariableLabels = 1
            .EditInteractive = inputs(95).Values(0)
            .Overlay = 0

            .PlotSubType = inputs(optIndex).PlotSubType
            .ShowRadiusPct = inputs(optIndex).ShowRadiusPct
            .ShowAlpha = inputs(optIndex).ShowAlpha
            .ShowNoInt = inputs(optIndex).ShowNoInt
			' With a time variable the x label and its data type come from it. Otherwise a fixed
			' label with numeric type is used.
			If analysis.TimeVar.Var.VarNo > 0 Then
                .Labels.X = analysis.TimeVar.VarName
                .Labels.XVarDataType = CellWriter.GetDataType(analysis.TimeVar.Var.VarNo)
			Else
                .Labels.X = StringTable.GetString(1149620)
                .Labels.XVarDataType = DataTypes.DataKind.Number
			End If
            .Labels.Y = analysis.Design.Mdl.Vars(analysis.Design.YPos).VarName
            .Labels.G = analysis.Design.CVars(analysis.GroupVar).VarName
            .Labels.T = .Labels.Y & StringTable.GetString(560752) & .Labels.X & StringTable.GetString(560761) & .Labels.G
            .Labels.T2 = ""
            .OutMsg = StringTable.GetString(1149651)
		End With
        ReDim plotIn.XYData(plotIn.SPL.NumRows)
        rowCount = 0
		'  Now build plot array
        analysis.MxM_tParm.Seek(0, SeekOrigin.Begin)
        For subjectNo = 1 To analysis.NumSubjects
            analysis.MxM_tParm.ReadRecord(subjectData(0))
            For obsNo = 1 To analysis.Subjects(subjectNo).NumObs
                ' x comes from the subject's X values when a time variable exists, otherwise from
                ' TimeValues.
                If analysis.TimeVar.Var.VarNo > 0 Then
                    xValue = analysis.Subjects(subjectNo).X(obsNo)
				Else
                    xValue = analysis.Subjects(subjectNo).TimeValues(obsNo)
				End If
				yValue = subjectData(0).Yi(obsNo)
				' -1.7E+308 marks a missing value, and a point is kept only when both coordinates
				' are present. For example, 10 subjects with 4 repeats give 40 slots; 3 missing
				' points leave 37 rows.
				If xValue <> -1.7E+308 And yValue <> -1.7E+308 Then
					rowCount = rowCount + 1
					With plotIn.XYData(rowCount)
                        .Grp1 = subjectNo
                        .Grp2 = 1
                        .Group = subjectNo
                        .Y = yValue
                        .X = xValue
                        .F = 1
                        .W = 1
					End With
				End If
			Next obsNo
		Next subjectNo
        ' Trims to the rows filled, keeping index 0 unused, and makes NumRows agree with it.
        ReDim Preserve plotIn.XYData(rowCount)
        plotIn.SPL.NumRows = rowCount
        PlotWriter2.WritePlot(plotIn.SPL, plotIn.XYData, analysis.ScatterPlotNo, analysis.ScatterPlotNames, inputs(optIndex).Values(0), panel)

	End Sub

    ''' <summary>
    ''' Groups the points by the levels of the term's first variable instead of by subject. The data
    ''' comes directly from analysis.Rows, not from the stored records.
    ''' </summary>
    Public Sub BuildTermScatterPlot(ByRef termNo As Integer, ByRef inputs() As ReportTypes.CellRecord, ByRef analysis As Analysis3.AnalysisData, ByRef panel As PanelFrm)

		Dim levelCol As Integer
		Dim varNo As Integer
		Dim optIndex As Integer
        Dim plotIn As ScatterPlots.ScatterPlotInType
        Dim subjectData() As Analysis3.MxM_SDataType = New Analysis3.MxM_SDataType(0) {}
        Dim rowCount As Integer
		Dim plotDims() As Integer
		Dim groupNo As Integer
		Dim rowNo As Integer
		Dim subjectNo As Integer
		Dim obsNo As Integer
		Dim levelVarId As Integer
		Dim designVarNo As Integer
		Dim levelVarNo As Integer

		If analysis.DataLoaded = 0 Then Return

		' Finds the column in Rows().Codes that holds this variable. Design Vars list the
		' NumNXVars numeric variables first, so the class variable at position varNo sits at varNo
		' + NumNXVars. levelCol stays 0 if no match is found.
		levelVarId = analysis.Fit.Terms(termNo).VarId(1)
        levelVarNo = analysis.Fit.Vars(levelVarId).Var.VarNo
        levelCol = 0
        For varNo = 1 To analysis.Design.NumCXVars
            designVarNo = varNo + analysis.Design.NumNXVars
            If analysis.Design.Mdl.Vars(designVarNo).Var.VarNo = levelVarNo Then
                levelCol = varNo
                Exit For
			End If
		Next varNo
        '** Initialization
        '**  Set up control parameter for Scatter Plot
        ReDim plotDims(2)
        plotDims(1) = analysis.NumRepeats
        plotDims(2) = analysis.Fit.Terms(termNo).NumDF
		optIndex = 94
        With plotIn.SPL
			.Formtype = Enums._FormType.ScatPlotFrm1
			.NumRows = analysis.NumRepeats * analysis.NumSubjects
			' One group per df of the term, named from the first variable's categories in df-index
			' order.
			.NumGroups = analysis.Fit.Terms(termNo).NumDF
			.NumGrp1s = .NumGroups
			.NumGrp2s = 1
			ReDim .GroupName(.NumGroups)
			ReDim .Grp1Name(.NumGroups)
            For groupNo = 1 To .NumGroups
                .GroupName(groupNo) = analysis.Fit.Vars(levelVarId).MxM.Class_Item.Cat(groupNo)
                .Grp1Name(groupNo) = .GroupName(groupNo)
            Next groupNo
            .VariableLabels = 1
            .EditInteractive = inputs(95).Values(0)
            .Overlay = 0

            .PlotSubType = inputs(optIndex).PlotSubType
            .ShowRadiusPct = inputs(optIndex).ShowRadiusPct
            .ShowAlpha = inputs(optIndex).ShowAlpha
            .ShowNoInt = inputs(optIndex).ShowNoInt
			If analysis.TimeVar.Var.VarNo > 0 Then
                .Labels.X = analysis.TimeVar.VarName
                .Labels.XVarDataType = CellWriter.GetDataType(analysis.TimeVar.Var.VarNo)
			Else
                .Labels.X = StringTable.GetString(1149620)
                .Labels.XVarDataType = DataTypes.DataKind.Number
			End If
            .Labels.Y = analysis.Design.Mdl.Vars(analysis.Design.YPos).VarName
            .Labels.G = analysis.Fit.Vars(levelVarId).VarName
            .Labels.T = .Labels.Y & StringTable.GetString(560752) & .Labels.X & StringTable.GetString(560761) & .Labels.G
            .Labels.T2 = ""
            .OutMsg = StringTable.GetString(1149686)
		End With
        ReDim plotIn.XYData(plotIn.SPL.NumRows)
        rowCount = 0
		'  Now build plot array
        For subjectNo = 1 To analysis.NumSubjects
            For obsNo = 1 To analysis.Subjects(subjectNo).NumObs
                ' RowIndex maps a subject's observation number to its row in analysis.Rows.
                rowNo = analysis.Subjects(subjectNo).RowIndex(obsNo)
                rowCount = rowCount + 1
                With plotIn.XYData(rowCount)
                    ' The group is the row's code for the term's variable, found in levelCol
                    ' above.
                    .Grp1 = analysis.Rows(rowNo).Codes(levelCol)
                    .Grp2 = 1
                    ' The first observation of each subject stores the subject number negated,
                    ' which sets it apart from that subject's later rows.
                    If obsNo = 1 Then
                        .Subject = -subjectNo
                    Else
                        .Subject = subjectNo
                    End If
                    .Group = .Grp1
                    .Y = analysis.Rows(rowNo).X(0)
                    .X = analysis.Rows(rowNo).Y
                    .F = 1
                    .W = 1
				End With
            Next obsNo
		Next subjectNo
        ' No missing-value filter is applied here, so rowCount equals the total observation count
        ' before the array is trimmed to it.
        ReDim Preserve plotIn.XYData(rowCount)
        plotIn.SPL.NumRows = rowCount
        PlotWriter2.WritePlot(plotIn.SPL, plotIn.XYData, analysis.ScatterPlotNo, analysis.ScatterPlotNames, inputs(optIndex).Values(0), panel)

    End Sub


End Module
End Namespace
