' Prepares grouped time-to-event records and computes step curves and group-comparison tests from
' them. BuildRowData reads and checks the filtered records into rows that hold a time, a censor
' code, a subject count and a group value, then sorts them by time. ComputeGroupStats then merges
' rows that share time, group and code, and builds per-group totals and per-time summaries with
' at-risk counts. FillLinePlot turns those summaries into plot points. RunWeightedTest,
' RunHazardRatioTest and ComputeLogRankTest recode the censor values relative to one chosen level
' and return a chi-square, degrees of freedom and p-value in a SurvivalTestResult. The steps must
' run in that order: ComputeGroupStats needs the time-sorted rows and group values from
' BuildRowData, and the tests need the merged rows and summaries that ComputeGroupStats leaves.
Namespace Reporting
Module SurvivalStatistics
    ''' <summary>
    ''' Fills rows(1..data.RowCount) with one entry per accepted record and collects the distinct
    ''' group values in groupValues(1..data.NumGroups). A record is dropped when its time is
    ''' missing, or is not positive after zero substitution; when its censor text matches no level
    ''' or event name; or when its frequency is below 1. With fewer than three accepted rows it sets
    ''' errorMessage and leaves groupLabels untouched. Otherwise it sorts and labels the group
    ''' values and sorts the rows by time.
    ''' </summary>
    Public Sub BuildRowData(ByRef data As PoissonModels.AnalysisData, ByRef factorList() As Factors.FactorType, ByRef values() As DataTypes.ValueType, ByRef groupLabels() As String, ByRef groupValues() As Object, ByRef rows() As PoissonModels.WeibullRowType, ByRef record() As Object, ByRef errorMessage As String, ByRef panel As FENBEFEN.PanelFrm)
        data.NumGroups = 0
        errorMessage = ""
        Dim frequency As Double
        Dim censorText As String
        Dim labelExtra As Object
        Dim found As Integer
        Dim capacity As Integer
        Dim badValue As Integer
        Dim numRows As Integer
        Dim otherTime As Double
        Dim eventTime As Double
        Dim censor As Integer
        Dim row As Integer
        Dim level As Integer
        Dim nameIndex As Integer
        Dim groupIndex As Integer
        Dim labelIndex As Integer
        NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(799803)) 'Reading data.  Please wait.
        numRows = CellWriter.GetCount()
        WeibullEstimator.AllocateWeibullRows(numRows, rows)
        ' groupValues grows in steps of 10 slots and index 0 is never filled, so ten groups fit
        ' before the first ReDim Preserve.
        capacity = 10
        ReDim groupValues(0 To capacity)
        ' MaxTime and RowCount start at zero and only grow as accepted rows are appended.
        data.MaxTime = 0.0#
        data.RowCount = 0
        For row = 1 To numRows
            ' Every 50th record posts a progress note with the record number and lets pending UI
            ' events run, so long reads stay responsive.
            If row Mod 50 = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(920181) & CStr(row))
                ProgressReporter.DoEvents()
            End If
            If FilterEngine.IsRowAllowed(row) Then
                Call CellWriter.ReadRecord(row, data.Variables, values, record, badValue)
                ' The flag is cleared after the read, so only the checks below decide whether the
                ' record is kept.
                badValue = 0
                If values(1).IsMissing = False Then            'Read the value of the time
                    eventTime = record(values(1).VarNo)
                    ' A time of exactly zero is replaced by data.ZeroTime. The next check still
                    ' rejects the record if that substitute is zero or negative.
                    If eventTime = 0.0# Then
                        eventTime = data.ZeroTime
                    End If
                    If eventTime <= 0.0# Then
                        badValue = 1
                        'Value is out of bounds
                    End If
                Else
                    badValue = 1
                    'Value is missing
                End If
                'Read the value of Censor
                censorText = Trim(record(data.CensorColumn))
                ' Censor starts at -1, meaning not recognised. A match against CensorValues gives
                ' the level number 1..NumCensorLevels. Only if that fails does a match against
                ' EventNames give code 0. For example, with CensorValues ("A", "B") the text "B"
                ' gives 2.
                censor = -1
                If data.NumCensorLevels > 0 Then
                    For level = 1 To data.NumCensorLevels
                        If censorText = data.CensorValues(level) Then
                            censor = level
                            Exit For
                        End If
                    Next level
                End If
                If data.NumEventNames > 0 And censor = -1 Then
                    For nameIndex = 1 To data.NumEventNames
                        If censorText = data.EventNames(nameIndex) Then
                            censor = 0                         'The value of censor is a test name
                            Exit For
                        End If                      'Set censor value to  0  for event
                    Next nameIndex
                End If
                ' Text that matches neither list leaves -1 and rejects the record, so every stored
                ' row has a code of 0 or above.
                If censor = -1 Then
                    badValue = 1
                    'The value of censor is out of bounds
                End If
                ' Without a frequency column each record counts as one subject. Otherwise the
                ' column value is the subject count and must be at least 1, so 0.5 rejects the
                ' record while 2.5 is kept as a non-integer count.
                If data.FreqColumn = 0 Then                       'Read the frequency
                    frequency = 1.0#
                Else
                    frequency = record(data.FreqColumn)
                    If frequency < 1.0# Then
                        badValue = 1
                    End If
                End If             'The value is missing or out of bounds
                ' Accepted records are appended densely at rows(1..RowCount). .Row keeps the
                ' source record number, which ComputeGroupStats carries into its per-time
                ' summaries.
                If badValue = 0 Then                'Rearrange the data and put the data in the temp array
                    data.RowCount = data.RowCount + 1
                    With rows(data.RowCount)
                        .Row = row
                        .Censor = censor
                        .Count = frequency                          'Count = the number of subjects
                        .Time = eventTime
                    End With
                    If data.MaxTime < eventTime Then
                        data.MaxTime = eventTime
                    End If
                    If data.MaxTime < otherTime Then
                        data.MaxTime = otherTime
                    End If
                    ' With a grouping factor, the raw value is stored on the row and searched
                    ' linearly among the values seen so far, using the comparison for the factor's
                    ' data type. A new value is appended, so groupValues lists groups in order of
                    ' first appearance until the sort after the loop.
                    If data.GroupFactor > 0 Then
                        With rows(data.RowCount)
                            .Group = record(values(data.GroupFactor).VarNo)
                        End With                                                   'Check if group is contained in the group array
                        found = 0
                        For groupIndex = 1 To data.NumGroups
                            If DataTypeComparer.AreEqual(factorList(data.GroupFactor).Var.DataType, record(values(data.GroupFactor).VarNo), groupValues(groupIndex)) Then
                                found = -1
                                Exit For
                            End If
                        Next groupIndex
                        If found = 0 Then
                            data.NumGroups = data.NumGroups + 1
                            ' When group 11 arrives, capacity goes from 10 to 20 and the existing
                            ' values are kept.
                            If data.NumGroups > capacity Then
                                capacity = capacity + 10
                                ReDim Preserve groupValues(0 To capacity)
                            End If
                            groupValues(data.NumGroups) = rows(data.RowCount).Group
                        End If
                    Else
                        ' Without a grouping factor every row belongs to group 1, and NumGroups is
                        ' set to 1 again on each accepted row.
                        rows(data.RowCount).Group = 1
                        data.NumGroups = 1
                        groupValues(1) = 1
                    End If
                End If
            End If
        Next row
        ProgressReporter.DoEvents()
        ' At least three accepted rows are required. With fewer, only the message from the string
        ' table is set; nothing is sorted or labelled.
        If data.RowCount < 3 Then
            errorMessage = StringTable.GetString(843432)
            Exit Sub
        Else
            If data.GroupFactor > 0 Then
                ' Labels are built after the sort, so groupLabels(i) describes the same value as
                ' groupValues(i). ComputeGroupStats later maps each row to its index in this
                ' array.
                Call ColumnWriter.SortGroupValues(factorList(data.GroupFactor).Var.VarNo, data.NumGroups, groupValues)
                ReDim groupLabels(0 To data.NumGroups)
                For labelIndex = 1 To data.NumGroups
                    groupLabels(labelIndex) = CellWriter.ComputeLabel(groupValues(labelIndex), factorList(data.GroupFactor), data.LabelFormat, 0, "", labelExtra)
                Next labelIndex
            Else
                ' Without a grouping factor the label array only gets slots 0 and 1, and neither
                ' is assigned.
                ReDim groupLabels(0 To 1)
            End If
            ' Sorting by time is needed before ComputeGroupStats, whose merge step expects rows
            ' with equal times to sit next to each other.
            WeibullEstimators.SortRowsByTime(data.RowCount, rows)
            'data is sorted on group and time
        End If
    End Sub

    ''' <summary>
    ''' Turns the accepted rows into per-group totals and per-time summaries. It gives each row its
    ''' group index and records time ranges and counts per group and code. It then merges rows that
    ''' share time, group and code into one row with the counts summed, and builds groupRows with
    ''' one entry per distinct time in each group. On success, data.RowCount and rows are replaced
    ''' by the merged rows, sorted by time again. If nothing remains, errorMessage is set.
    ''' </summary>
    Public Sub ComputeGroupStats(ByRef data As PoissonModels.AnalysisData, ByRef factorList() As Factors.FactorType, ByRef groupValues() As Object, ByRef groupRows() As PoissonModels.GroupData, ByRef rows() As PoissonModels.WeibullRowType, ByRef errorMessage As String)
        errorMessage = ""
        ' Trims the array to the filled rows, so loops that run to its upper bound see no spare
        ' slots.
        ReDim Preserve rows(0 To data.RowCount)
        data.NumObs = 0
        ProgressReporter.DoEvents()
        ReDim data.Groups(0 To data.NumGroups)
        ' Slot 0 is initialised once and cloned into each group, so every group starts from the
        ' same Weibull parameter settings.
        WeibullEstimator.InitializeWeibullParms(data.Groups(0).wPP)
        WeibullEstimator.InitializeWeibullParms(data.Groups(0).wMLE)
        Dim censor As Integer
        Dim frequency As Double
        Dim runningTotal As Double
        Dim groupNum As Integer
        Dim numUnique As Integer
        Dim scan As Integer
        Dim lastTime As Double
        Dim matched As Integer
        Dim merged() As PoissonModels.WeibullRowType
        Dim rowTime As Double
        Dim sameTime As Integer
        Dim k As Integer
        Dim grp As Integer
        Dim level As Integer
        For grp = 1 To data.NumGroups
            data.Groups(grp) = data.Groups(0).Clone()
        Next grp
        For grp = 1 To data.NumGroups
            With data.Groups(grp)
                ' Per-code arrays run from 0 to NumCensorLevels: code 0 for event-name rows and
                ' 1..NumCensorLevels for censor values, matching the codes BuildRowData assigns.
                ReDim .NumRows(0 To data.NumCensorLevels)
                ReDim .SumCount(0 To data.NumCensorLevels)
                ReDim .TMn(0 To data.NumCensorLevels)
                ReDim .TMx(0 To data.NumCensorLevels)
                For level = 0 To data.NumCensorLevels
                    ' Minimum and maximum start at opposite extremes, so the first row in a group
                    ' sets both. A slot that was never touched keeps its starting value and is
                    ' recognised by it later.
                    .TMn(level) = 1.7E+308
                    .TMx(level) = -1.7E+308
                Next level
                .TMin = 1.7E+308
                .TMax = -1.7E+308
            End With
        Next grp
        For k = 1 To data.RowCount
            With rows(k)
                ' A row's group index is the position of its raw group value in groupValues, found
                ' with the comparison for the factor's data type. Without a grouping factor the
                ' index is 1.
                If data.GroupFactor > 0 Then
                    For grp = 1 To data.NumGroups
                        If DataTypeComparer.AreEqual(factorList(data.GroupFactor).Var.DataType, .Group, groupValues(grp)) Then
                            groupNum = grp
                            Exit For
                        End If                           'Get the group number
                    Next grp
                Else
                    groupNum = 1
                End If
                ' GroupNum is written back on the row, so the merge and summary steps below
                ' compare group indices instead of raw values.
                .GroupNum = groupNum
                censor = .Censor
                frequency = .Count
                rowTime = rows(k).Time
                data.NumObs = data.NumObs + 1
                With data.Groups(groupNum)
                    If .TMax < rowTime Then
                        .TMax = rowTime
                    End If
                    If .TMin > rowTime Then
                        .TMin = rowTime
                    End If
                    ' Only non-negative codes add to NumRows, SumCount and TCount. TCount is the
                    ' group's total subject count and becomes the starting at-risk count below.
                    ' The recoded copies that ComputeLogRankTest passes through here carry codes
                    ' 0, 1 or 2.
                    If censor >= 0 Then
                        .NumRows(censor) = .NumRows(censor) + 1
                        .SumCount(censor) = .SumCount(censor) + frequency
                        .TCount = .TCount + frequency
                        If .TMx(censor) < rowTime Then
                            .TMx(censor) = rowTime
                        End If
                        If .TMn(censor) > rowTime Then
                            .TMn(censor) = rowTime
                        End If
                    End If
                End With
            End With
        Next k
        For grp = 1 To data.NumGroups
            With data.Groups(grp)
                For level = 0 To data.NumCensorLevels
                    ' A code that never occurred still holds the huge starting minimum, which is
                    ' changed to -1.7E+308. Both TMn and TMx of an unused code then read
                    ' -1.7E+308, which ComputeLogRankTest treats as no value.
                    If .TMn(level) = 1.7E+308 Then
                        .TMn(level) = -1.7E+308
                    End If
                Next level
                If .TMin = 1.7E+308 Then
                    .TMin = -1.7E+308
                End If
            End With
        Next grp
        ' Rows with the same time, group and code are merged. Because the rows are time-sorted, a
        ' new row is compared only backwards over merged rows with its own time, stopping at the
        ' first different time. Example: (t 5, group 1, code 0, Count 2) then (5, 1, 0, Count 1)
        ' give one row with Count 3. A following (5, 1, code 1) stays separate, because the scan
        ' passes that row and reaches index 0.
        WeibullEstimator.AllocateWeibullRows(data.RowCount, merged)
        For k = 1 To data.RowCount
            If k = 1 Then
                numUnique = k
                merged(numUnique) = rows(k)
            Else
                matched = 0
                scan = numUnique
                rowTime = rows(k).Time
                Do
                    ' CInt of True is -1 in Visual Basic, so any nonzero value means the times
                    ' match.
                    sameTime = CInt(merged(scan).Time = rowTime)
                    If sameTime <> 0 Then
                        groupNum = rows(k).GroupNum
                        If groupNum = merged(scan).GroupNum Then
                            censor = rows(k).Censor
                            If censor = merged(scan).Censor Then
                                matched = 1
                            End If
                        End If
                    End If
                    If matched <> 1 Then
                        scan = scan - 1
                    End If
                Loop Until scan = 0 Or sameTime = 0 Or matched = 1
                ' On a match, scan is left pointing at the matched row, so the merge below adds
                ' into that row.
                If matched = 0 Then
                    numUnique = numUnique + 1
                    merged(numUnique) = rows(k)
                Else
                    ' The absorbed row's Count is added, and NumRows for its group and code drops
                    ' by one because NumRows counted rows before merging. SumCount and TCount
                    ' already include this count and stay as they are.
                    merged(scan).Count = merged(scan).Count + (rows(k).Count)
                    data.Groups(groupNum).NumRows(censor) = data.Groups(groupNum).NumRows(censor) - 1
                End If
            End If
        Next k
        ' NumValues is the number of merged rows. It sizes groupRows, which needs at most one
        ' entry per merged row.
        data.NumValues = numUnique                'numvalues
        ReDim groupRows(0 To data.NumValues)
        numUnique = 0
        ' groupRows is filled group by group in time order, and a new entry starts whenever the
        ' time changes within the group. lastTime is reset to -1 for each group, a value no
        ' accepted time can have because times are positive.
        For grp = 1 To data.NumGroups
            lastTime = -1.0#
            runningTotal = 0.0#
            For k = 1 To data.NumValues
                If merged(k).GroupNum = grp Then
                    If merged(k).Time <> lastTime Then
                        numUnique = numUnique + 1
                        lastTime = merged(k).Time
                        groupRows(numUnique).Time = lastTime
                        groupRows(numUnique).GroupNum = grp
                        groupRows(numUnique).Row = merged(k).Row
                        ' AtRisk is the group's total count minus all counts at earlier times in
                        ' the group. Example: TCount 10, with 3 at time 2 and 2 at time 4, gives
                        ' AtRisk 10 at time 2 and 7 at time 4.
                        groupRows(numUnique).AtRisk = data.Groups(grp).TCount - runningTotal
                        ReDim groupRows(numUnique).CensorCounts(0 To data.NumCensorLevels)
                    End If
                    censor = merged(k).Censor
                    If censor >= 0 Then
                        frequency = merged(k).Count              'Sum of counts
                        groupRows(numUnique).CensorCounts(censor) = groupRows(numUnique).CensorCounts(censor) + frequency
                        groupRows(numUnique).Total = groupRows(numUnique).Total + frequency
                        runningTotal = runningTotal + frequency
                        ' Events counts only codes above zero. CensorCounts keeps every code,
                        ' including 0, and Total sums all of them.
                        If censor > 0 Then
                            groupRows(numUnique).Events = groupRows(numUnique).Events + frequency
                        End If
                    End If
                End If
            Next k
        Next grp
        ' With no merged rows the message is set, and rows and data.RowCount stay as they were
        ' after trimming.
        If data.NumValues < 1 Then
            errorMessage = StringTable.GetString(843432)
            Exit Sub
        End If
        ' From here RowCount counts merged rows, not records. FillLinePlot and the tests loop up
        ' to this reduced count.
        data.RowCount = data.NumValues
        ProgressReporter.DoEvents()
        ReDim rows(0 To data.RowCount)
        For k = 1 To data.RowCount
            ' Rows are copied back with Clone and sorted by time again, so the caller receives one
            ' row per time, group and code.
            rows(k) = merged(k).Clone()
        Next k
        merged = Nothing
        WeibullEstimators.SortRowsByTime(data.RowCount, rows)
    End Sub

    ''' <summary>
    ''' Builds the step-line points for one group and one code from the per-time summaries, with
    ''' limits on each point and separate markers at times that have code-0 counts. Direct plots the
    ''' stored Survival value and starts from 0. Complement plots one minus that value and starts
    ''' from 1. Nothing is added when data.RowCount is below 1.
    ''' </summary>
    Public Sub FillLinePlot(ByVal kind As PlotWriter.ChartState, ByVal censorLevel As Integer, ByVal groupNum As Integer, ByRef data As PoissonModels.AnalysisData, ByRef groupRows() As PoissonModels.GroupData, ByRef plot As ScatterPlots.LinePlotDataType)
        If data.RowCount < 1 Then
            Exit Sub
        End If
        plot.XMinMax.Min = data.XMin
        plot.XMinMax.Max = data.XMax
        ' The point list is cut back to slot 0 before the first point and trimmed to NumDataPoints
        ' at the end.
        ReDim Preserve plot.XYData(0 To 0)
        Dim lower As Double
        Dim upper As Double
        Dim startTime As Double
        Dim yValue As Double
        Select Case kind
            Case PlotWriter.ChartState.Complement
                yValue = 1.0#
                upper = 1.0#
                lower = 1.0#
            Case PlotWriter.ChartState.Direct
                yValue = 0.0#
                upper = 0.0#
                lower = 0.0#
        End Select
        startTime = 0.0#
        ' Every curve starts at time 0 with both limits equal to the starting value.
        PlotWriter.AddPoint(startTime, yValue, lower, upper, 0, plot)
        Dim lastTime As Double = startTime
        Dim lastValue As Double = yValue
        Dim lastCensorTime As Double = 0.0#
        Dim lastEventTime As Double = 0.0#
        Dim k As Integer
        For k = 1 To data.RowCount
            With groupRows(k)
                If .GroupNum = groupNum Then
                    ' At a time with counts at the plotted code, the line gets two points at that
                    ' time. One sits at the previous level and limits, closing the flat step; the
                    ' other sits at the new level, forming the vertical jump. Example: in Direct
                    ' mode, level 0 before and Survival 0.2 at time 3 give (3, 0) then (3, 0.2).
                    If .CensorCounts(censorLevel) > 0.0# Then
                        ' lastValue keeps the level just before the step at lastTime, so a marker
                        ' at the same time can be placed on it.
                        If lastTime <> .Time Then
                            lastTime = .Time
                            lastValue = yValue
                        End If
                        PlotWriter.AddPoint(.Time, yValue, lower, upper, 0, plot)
                        Select Case kind
                            Case PlotWriter.ChartState.Direct
                                yValue = .Survival(censorLevel)
                                upper = .UpperLimit(censorLevel)
                                lower = .LowerLimit(censorLevel)
                            Case PlotWriter.ChartState.Complement
                                yValue = 1.0# - .Survival(censorLevel)
                                upper = 1.0# - .UpperLimit(censorLevel)
                                lower = 1.0# - .LowerLimit(censorLevel)
                        End Select
                        PlotWriter.AddPoint(.Time, yValue, lower, upper, 0, plot)
                        If .Time > lastEventTime Then
                            lastEventTime = .Time
                        End If
                    End If
                    ' Code-0 counts add a marker point with zero limits and a last argument of 1.
                    ' When it shares its time with the latest step it sits at the level before
                    ' that step, otherwise at the current level.
                    If .CensorCounts(0) > 0.0# Then
                        If .Time = lastTime Then
                            PlotWriter.AddPoint(.Time, lastValue, 0.0#, 0.0#, 1, plot)
                        Else
                            PlotWriter.AddPoint(.Time, yValue, 0.0#, 0.0#, 1, plot)
                        End If
                        If .Time > lastCensorTime Then
                            lastCensorTime = .Time
                        End If
                    End If
                End If
            End With
        Next k
        ' If the last marker lies after the last step and the list holds more than the start
        ' point, a final flat point at the current level extends the line to the last marker time.
        If lastEventTime < lastCensorTime AndAlso plot.NumDataPoints > 1 Then
            PlotWriter.AddPoint(lastCensorTime, yValue, lower, upper, 0, plot)
        End If
        ReDim Preserve plot.XYData(0 To plot.NumDataPoints)
    End Sub

    ''' <summary>
    ''' Runs a weighted comparison of all groups for one chosen code. Each row is expanded into
    ''' Count single subjects. A subject is coded 1 when its code equals censorLevel, 0 when its
    ''' code is 0, and 2 for any other code, and all subjects go into one stratum. The results stay
    ''' at -1.7E+308 with fewer than two groups, and any exception sets HasError.
    ''' </summary>
    Public Sub RunWeightedTest(ByVal censorLevel As Integer, ByRef result As SurvivalTestResult, ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType, ByVal weightPower As Double)
        ' -1.7E+308 marks a result value as not computed. All three test routines in this module
        ' set this marker first.
        result.DegreesOfFreedom = -1.7E+308
        result.ChiSquare = -1.7E+308
        result.PValue = -1.7E+308
        If data.NumGroups <= 1 Then
            Exit Sub
        End If
        Dim censors() As Integer
        Dim groups() As Integer
        Dim capacity As Integer
        Dim numStrata As Integer
        Dim numValues As Integer
        Dim strataIds() As Integer
        Dim times() As Double
        Dim row As Integer
        Dim k As Integer
        Dim ex As System.Exception
        Try
            numValues = 0
            capacity = data.RowCount
            ReDim times(0 To capacity)
            ReDim censors(0 To capacity)
            ReDim groups(0 To capacity)
            ReDim strataIds(0 To capacity)
            numStrata = 1
            For row = 1 To rows.GetUpperBound(0)
                With rows(row)
                    ' CInt rounds the count to the nearest integer, with ties going to even. A
                    ' Count of 2.5 gives 2 subjects and 2.6 gives 3.
                    For k = 1 To CInt(.Count)
                        numValues = numValues + 1
                        ' The arrays grow in steps of 100 once the expanded subjects exceed the
                        ' row count, and they are trimmed to numValues after the loop.
                        If numValues > capacity Then
                            capacity = capacity + 100
                            ReDim Preserve times(0 To capacity)
                            ReDim Preserve censors(0 To capacity)
                            ReDim Preserve groups(0 To capacity)
                            ReDim Preserve strataIds(0 To capacity)
                        End If
                        times(numValues) = .Time
                        If .Censor = censorLevel Then
                            censors(numValues) = 1
                        ElseIf .Censor = 0 Then
                            censors(numValues) = 0
                        Else
                            censors(numValues) = 2
                        End If
                        groups(numValues) = .GroupNum
                        ' Every subject gets stratum 1, matching numStrata = 1.
                        strataIds(numValues) = 1
                    Next k
                End With
            Next row
            ReDim Preserve times(0 To numValues)
            ReDim Preserve censors(0 To numValues)
            ReDim Preserve groups(0 To numValues)
            ReDim Preserve strataIds(0 To numValues)
            ComputeWeightedStatistic(times, censors, groups, strataIds, numValues, weightPower, numStrata, data.NumGroups, result)
        Catch ex
            result.HasError = True
        End Try
    End Sub

    ''' <summary>
    ''' Adds up the scores and packed covariances of all strata, then forms the chi-square with df =
    ''' numGroups - 1. The covariance is stored as a lower triangle in one vector, row by row, so
    ''' entry (a, b) with b &lt;= a sits at a(a-1)/2 + b. Example: 3 groups give df 2 and numCov 3,
    ''' holding (1,1), (2,1) and (2,2) at positions 1, 2 and 3.
    ''' </summary>
    Private Sub ComputeWeightedStatistic(ByRef times() As Double, ByRef censors() As Integer, ByRef groups() As Integer, ByRef strataIds() As Integer, ByRef count As Integer, ByRef weightPower As Double, ByRef numStrata As Integer, ByRef numGroups As Integer, ByRef result As SurvivalTestResult)
        If numGroups <= 1 Then
            Exit Sub
        End If
        Dim stratumGroups() As Integer
        Dim index As Integer
        Dim stratumCensors() As Integer
        Dim stratumCount As Integer
        Dim df As Integer = numGroups - 1
        Dim numCov As Integer = CInt(numGroups * df / 2)
        Dim scores() As Double
        Dim stratumScores() As Double
        Dim covariance() As Double
        Dim matrix(,) As Double
        Dim stratumCovariance() As Double
        Dim stratumTimes() As Double = New Double(0 To count) {}
        ReDim stratumCensors(0 To count)
        ReDim stratumGroups(0 To count)
        ReDim scores(0 To df)
        ReDim covariance(0 To numCov)
        ReDim stratumScores(0 To df)
        ReDim stratumCovariance(0 To numCov)
        ReDim matrix(0 To df, 0 To df)
        Dim a As Integer
        Dim b As Integer
        Dim stratum As Integer
        Dim k As Integer
        index = 0
        For a = 1 To df
            scores(a) = 0.0#
            For b = 1 To a
                index = index + 1
                covariance(index) = 0.0#
            Next b
        Next a
        ' Each stratum's subjects are copied in input order, so the time order of the input
        ' reaches AccumulateStratum, which needs ascending times.
        For stratum = 1 To numStrata
            stratumCount = 0
            For k = 1 To count
                If strataIds(k) = stratum Then
                    stratumCount = stratumCount + 1
                    stratumTimes(stratumCount) = times(k)
                    stratumCensors(stratumCount) = censors(k)
                    stratumGroups(stratumCount) = groups(k)
                End If
            Next k
            AccumulateStratum(stratumTimes, stratumCensors, stratumGroups, stratumCount, numGroups, weightPower, stratumScores, stratumCovariance, df, numCov)
            index = 0
            For a = 1 To df
                scores(a) = scores(a) + stratumScores(a)
                For b = 1 To a
                    index = index + 1
                    covariance(index) = covariance(index) + stratumCovariance(index)
                Next b
            Next a
        Next stratum
        ' The packed triangle is unfolded into a full symmetric df-by-df matrix for the quadratic
        ' form.
        index = 0
        For a = 1 To df
            For b = 1 To a
                index = index + 1
                matrix(a, b) = covariance(index)
                matrix(b, a) = matrix(a, b)
            Next b
        Next a
        ' The chi-square comes from the scores and the matrix through
        ' MatrixInversion.QuadraticForm. The p-value is the upper tail of the chi-square
        ' distribution with df degrees of freedom.
        MatrixInversion.QuadraticForm(df, scores, matrix, result.ChiSquare)
        result.DegreesOfFreedom = df
        result.PValue = 1.0# - NormalDistribution.ChiSquareCdf(result.ChiSquare, result.DegreesOfFreedom)
    End Sub

    ''' <summary>
    ''' Computes, for one stratum, the score vector for groups 1..df and its packed covariance.
    ''' Subjects must be sorted by time. It walks blocks of tied times, and at each block with
    ''' code-1 or code-2 subjects it updates, per group, a product-limit value and a running sum of
    ''' that value times the code-1 fraction. It also updates a pooled estimate, cumHazard, and the
    ''' weight (1 - previous cumHazard)^weightPower. Code-0 subjects only leave the risk sets after
    ''' their block.
    ''' </summary>
    Private Sub AccumulateStratum(ByRef times() As Double, ByRef censors() As Integer, ByRef groups() As Integer, ByRef count As Integer, ByRef numGroups As Integer, ByRef weightPower As Double, ByRef scores() As Double, ByRef covariance() As Double, ByRef df As Integer, ByRef numCov As Integer)
        ReDim Preserve times(0 To count)
        Dim variance(,) As Double
        Dim weights(,) As Double
        Dim tally(,) As Integer
        Dim isLast As Boolean
        Dim cumHazard As Double
        Dim newSurv() As Double
        Dim oldSurv() As Double = New Double(0 To numGroups) {}
        ReDim newSurv(0 To numGroups)
        Dim weight As Double
        Dim prevHazard As Double
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim index As Integer
        Dim first As Integer
        Dim last As Integer
        Dim deaths As Integer
        Dim censored As Integer
        Dim atRisk() As Integer
        Dim newKm() As Double
        Dim oldKm() As Double = New Double(0 To numGroups) {}
        ReDim newKm(0 To numGroups)
        ReDim weights(0 To numGroups, 0 To numGroups)
        ReDim variance(0 To numGroups, 0 To numGroups)
        Dim ratio As Double
        Dim term As Double
        Dim scaled As Double
        Dim factor As Double
        Dim correction As Double
        Dim removed As Double
        Dim sumOther As Double
        Dim sumRisk As Double
        Dim crossTerms(,) As Object = New Object(0 To df, 0 To numGroups) {}
        Dim censorVar() As Double = New Double(0 To numGroups) {}
        ReDim atRisk(0 To numGroups)
        ReDim tally(0 To 2, 0 To numGroups)
        ' atRisk starts as the number of subjects per group in this stratum. After each block it
        ' drops by that block's subjects.
        For a = 1 To numGroups
            atRisk(a) = 0
        Next a
        For a = 1 To count
            b = groups(a)
            atRisk(b) = atRisk(b) + 1
        Next a
        index = 0
        For a = 1 To df
            scores(a) = 0.0#
            For b = 1 To a
                index = index + 1
                covariance(index) = 0.0#
            Next b
        Next a
        ' Product-limit values start at 1 and running sums at 0 for every group. weights,
        ' censorVar and crossTerms collect per-group amounts that are combined into the covariance
        ' after the last block.
        For a = 1 To numGroups
            oldSurv(a) = 0.0#
            newSurv(a) = 0.0#
            oldKm(a) = 1.0#
            newKm(a) = 1.0#
            censorVar(a) = 0.0#
            For b = 1 To df
                crossTerms(b, a) = 0
            Next b
            For b = 1 To numGroups
                weights(a, b) = 0.0#
            Next b
        Next a
        prevHazard = 0.0#
        cumHazard = 0.0#
        first = 1
        last = first
        ' A block is the run first..last of equal times, found by moving last forward until the
        ' time grows or the end is passed. Example: times 1, 1, 2 give blocks 1..2 and 3..3, and
        ' the loop exits after the last block.
        Do
            last = last + 1
            If last > count Then
                isLast = True
            ElseIf times(last) > times(first) Then
                isLast = True
            Else
                isLast = False
            End If
            If isLast Then
                last = last - 1
                deaths = 0
                censored = 0
                For a = 1 To numGroups
                    tally(0, a) = 0
                    tally(1, a) = 0
                    tally(2, a) = 0
                Next a
                ' tally(code, group) counts the block's subjects by code 0, 1 or 2. deaths and
                ' censored hold the totals of codes 1 and 2 over all groups.
                For a = first To last
                    b = groups(a)
                    c = censors(a)
                    tally(c, b) = tally(c, b) + 1
                Next a
                For a = 1 To numGroups
                    deaths = deaths + tally(1, a)
                    censored = censored + tally(2, a)
                Next a
                ' A block holding only code-0 subjects skips every update and just shrinks the
                ' risk sets.
                If deaths > 0 Or censored > 0 Then
                    sumRisk = 0.0#
                    sumOther = 0.0#
                    For a = 1 To numGroups
                        If atRisk(a) > 0 Then
                            removed = tally(1, a) + tally(2, a)
                            ' newKm drops by the fraction of the group's risk set leaving with
                            ' code 1 or 2. newSurv adds the previous product-limit value times the
                            ' code-1 fraction. Example: oldKm 0.9, 10 at risk, one code-1 and one
                            ' code-2 subject give newKm 0.72 and add 0.09 to newSurv.
                            newKm(a) = oldKm(a) * (atRisk(a) - removed) / atRisk(a)
                            newSurv(a) = oldSurv(a) + oldKm(a) * tally(1, a) / atRisk(a)
                            ' sumRisk adds risk-set size divided by the product-limit value, and
                            ' sumOther adds the same scaled by 1 - oldSurv. They are the
                            ' denominators of the pooled increment and of the expected counts
                            ' below.
                            sumRisk = sumRisk + atRisk(a) / oldKm(a)
                            sumOther = sumOther + atRisk(a) * (1.0# - oldSurv(a)) / oldKm(a)
                        End If
                    Next a
                    ' cumHazard grows by the block's code-1 total divided by sumRisk. The weight
                    ' uses the value from before this block: prevHazard 0.2 with weightPower 1
                    ' gives 0.8, and weightPower 0 gives 1 for every block.
                    cumHazard = prevHazard + deaths / sumRisk
                    weight = (1.0# - prevHazard) ^ weightPower
                    ' variance holds this block's weighted terms per group pair, with ratio =
                    ' atRisk/oldKm. The diagonal is weight*ratio*(1 - ratio/sumRisk) and the
                    ' off-diagonal is -weight*ratio_a*ratio_b/sumRisk. weights accumulates each
                    ' term times deaths/(sumRisk*(1 - prevHazard)). Only the upper triangle is
                    ' computed here; it is mirrored below.
                    For a = 1 To numGroups
                        For b = a To numGroups
                            variance(a, b) = 0.0#
                        Next b
                        If atRisk(a) > 0 Then
                            ratio = atRisk(a) / oldKm(a)
                            variance(a, a) = weight * ratio * (1.0# - ratio / sumRisk)
                            weights(a, a) = weights(a, a) + variance(a, a) * deaths / (sumRisk * (1.0# - prevHazard))
                            c = a + 1
                            If c <= numGroups Then
                                For b = c To numGroups
                                    If atRisk(b) > 0 Then
                                        variance(a, b) = -weight * ratio * atRisk(b) / (oldKm(b) * sumRisk)
                                        weights(a, b) = weights(a, b) + variance(a, b) * deaths / (sumRisk * (1.0# - prevHazard))
                                    End If
                                Next b
                            End If
                        End If
                    Next a
                    For a = 2 To numGroups
                        c = a - 1
                        For b = 1 To c
                            variance(a, b) = variance(b, a)
                            weights(a, b) = weights(b, a)
                        Next b
                    Next a
                    ' Scores exist only for groups 1..df. Each is the weight times (observed
                    ' code-1 count minus deaths times the group's share atRisk*(1 - oldSurv)/oldKm
                    ' of sumOther). The shares add up to 1 over all groups, so the scores of all
                    ' groups would sum to zero; that is why the last group is left out.
                    For a = 1 To df
                        If atRisk(a) > 0 Then
                            scores(a) = scores(a) + weight * (tally(1, a) - deaths * atRisk(a) * (1.0# - oldSurv(a)) / (oldKm(a) * sumOther))
                        End If
                    Next a
                    ' In a block with code-1 subjects, each group c adds to censorVar, crossTerms
                    ' and the packed covariance. factor compares 1 - cumHazard with newKm(c) and
                    ' stays 1 once newKm(c) is zero. With tied code-1 subjects, the term is scaled
                    ' down by 1 - (deaths - 1)/(sumRisk*oldKm(c) - 1).
                    If deaths > 0 Then
                        For c = 1 To numGroups
                            If atRisk(c) > 0 Then
                                factor = 1.0#
                                If newKm(c) > 0.0# Then
                                    factor = 1.0# - (1.0# - cumHazard) / newKm(c)
                                End If
                                correction = 1.0#
                                If deaths > 1 Then
                                    correction = 1.0# - (deaths - 1) / (sumRisk * oldKm(c) - 1.0#)
                                End If
                                scaled = correction * oldKm(c) * deaths / (sumRisk * atRisk(c))
                                censorVar(c) = censorVar(c) + factor * factor * scaled
                                For a = 1 To df
                                    ratio = variance(a, c) - factor * weights(a, c)
                                    crossTerms(a, c) = crossTerms(a, c) + ratio * factor * scaled
                                    For b = 1 To a
                                        index = CInt(a * (a - 1) / 2 + b)
                                        term = variance(b, c) - factor * weights(b, c)
                                        covariance(index) = covariance(index) + ratio * term * scaled
                                    Next b
                                Next a
                            End If
                        Next c
                    End If
                    ' Code-2 subjects in group c add a second set of terms using factor = (1 -
                    ' cumHazard)/newKm(c). With m tied code-2 subjects in the group, the term is
                    ' scaled by 1 - (m - 1)/(atRisk - 1). Groups whose newKm has reached zero add
                    ' nothing.
                    If censored > 0 Then
                        For c = 1 To numGroups
                            If newKm(c) > 0.0# And tally(2, c) > 0 Then
                                factor = (1.0# - cumHazard) / newKm(c)
                                correction = 1.0#
                                If tally(2, c) > 1 Then
                                    correction = 1.0# - (tally(2, c) - 1.0#) / (atRisk(c) - 1.0#)
                                End If
                                scaled = correction * (oldKm(c) ^ 2 * tally(2, c)) / atRisk(c) ^ 2
                                censorVar(c) = censorVar(c) + factor * factor * scaled
                                For a = 1 To df
                                    ratio = factor * weights(a, c)
                                    crossTerms(a, c) = crossTerms(a, c) - ratio * factor * scaled
                                    For b = 1 To a
                                        index = CInt(a * (a - 1) / 2 + b)
                                        term = factor * weights(b, c)
                                        covariance(index) = covariance(index) + ratio * term * scaled
                                    Next b
                                Next a
                            End If
                        Next c
                    End If
                End If
                ' The exit check comes before the risk sets shrink, so the final block's subjects
                ' are never removed.
                If last >= count Then
                    Exit Do
                End If
                ' Every subject in the block leaves its group's risk set whatever its code. The
                ' new values then become the previous ones for the next block.
                For a = first To last
                    b = groups(a)
                    atRisk(b) = atRisk(b) - 1
                Next a
                prevHazard = cumHazard
                For a = 1 To numGroups
                    oldSurv(a) = newSurv(a)
                    oldKm(a) = newKm(a)
                Next a
                first = last + 1
                last = first
            End If
        Loop
        ' After all blocks, the weights, censorVar and crossTerms of every group are folded into
        ' the packed covariance for each pair a, b of the first df groups.
        index = 0
        For a = 1 To df
            For b = 1 To a
                index = index + 1
                For c = 1 To numGroups
                    covariance(index) = covariance(index) + weights(a, c) * weights(b, c) * censorVar(c)
                    covariance(index) = covariance(index) + weights(a, c) * crossTerms(b, c)
                    covariance(index) = covariance(index) + weights(b, c) * crossTerms(a, c)
                Next c
            Next b
        Next a
    End Sub

    ''' <summary>
    ''' Makes a copy of the rows in which code censorLevel becomes 1 and every other code becomes 0,
    ''' then computes the multi-group statistic on that copy. The results stay at -1.7E+308 with
    ''' fewer than two groups, and any exception sets HasError.
    ''' </summary>
    Public Sub RunHazardRatioTest(ByVal censorLevel As Integer, ByRef result As SurvivalTestResult, ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType)
        result.DegreesOfFreedom = -1.7E+308
        result.ChiSquare = -1.7E+308
        result.PValue = -1.7E+308          'Initialize p-value to missing.
        If data.NumGroups <= 1 Then
            Exit Sub
        End If
        Dim upper As Integer
        Dim deathRows() As PoissonModels.WeibullRowType
        Dim k As Integer
        Dim ex As System.Exception
        Try
            upper = rows.GetUpperBound(0)
            ReDim deathRows(0 To rows.GetUpperBound(0))
            For k = 1 To rows.GetUpperBound(0)
                deathRows(k) = rows(k).Clone()
                With deathRows(k)
                    If .Censor = censorLevel Then
                        .Censor = 1
                    Else
                        .Censor = 0
                    End If
                End With
            Next k
            ComputeHazardRatioStatistic(data, deathRows, result)
        Catch ex
            'May have division by zero
            result.HasError = True
        End Try
    End Sub

    ''' <summary>
    ''' For each distinct time that has a code-1 row, it counts per group the subjects at risk and
    ''' the code-1 subjects at that time, weighting each row by Count. It stores the
    ''' observed-minus-expected values and their covariance under the index of the first row with
    ''' that time. These are then summed over all such times and turned into a chi-square with
    ''' numGroups - 1 degrees of freedom.
    ''' </summary>
    Private Sub ComputeHazardRatioStatistic(ByRef data As PoissonModels.AnalysisData, ByRef rows() As PoissonModels.WeibullRowType, ByRef result As SurvivalTestResult)
        If data.NumGroups <= 1 Then
            Exit Sub
        End If
        Dim found As Integer
        Dim indicator As Double
        Dim deaths() As Double = New Double(0 To 0) {}
        Dim rowDeaths() As Double
        Dim expectedA As Double
        Dim expectedB As Double
        Dim hyperVar As Double
        Dim share As Double
        Dim diff As Double
        Dim covTerm As Double
        Dim grp As Integer
        Dim ratios(,) As ChartTypes.HazRatType
        Dim riskA As Double
        Dim numRows As Integer
        Dim riskB As Double
        Dim numGroups As Integer
        Dim df As Integer
        Dim numTimes As Integer
        Dim pairDeaths As Double
        Dim atRisk() As Double = New Double(0 To 0) {}
        numRows = data.RowCount
        numGroups = data.NumGroups
        df = numGroups - 1
        Dim rowAtRisk() As Double
        Dim timeRows() As Integer
        Dim pairSurvivors As Double
        Dim times() As Double = New Double(0 To numRows) {}    'time
        ReDim timeRows(0 To numRows)    'row
        Dim pairTotal As Double
        Dim deathTime As Double
        Dim pairVar As Double
        Dim scoreSum() As Double
        Dim scores(,) As Double = New Double(0 To numRows, 0 To numGroups) {}  'observed - expected
        Dim covSum(,) As Double
        Dim cov(,,) As Double = New Double(0 To numRows, 0 To numGroups, 0 To numGroups) {}
        ReDim scoreSum(0 To numGroups)
        ReDim covSum(0 To numGroups, 0 To numGroups)
        ReDim ratios(0 To numGroups, 0 To numGroups)
        ReDim rowDeaths(0 To numRows)
        ReDim rowAtRisk(0 To numRows)
        ReDim timeRows(0 To numRows)
        numTimes = 0
        Dim k As Integer
        Dim k2 As Integer
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim order() As Integer
        Dim row As Integer
        For k = 1 To numRows
            With rows(k)
                ' Only the first row with a given code-1 time triggers the computation. Later rows
                ' with the same time are found in times and skipped.
                If .Censor = 1 Then
                    'this is a death
                    deathTime = .Time
                    found = 0
                    For a = 1 To numTimes
                        If deathTime = times(a) Then
                            found = 1                        'already processed
                            Exit For
                        End If
                    Next a
                    If found = 0 Then
                        numTimes = numTimes + 1
                        times(numTimes) = deathTime
                        timeRows(numTimes) = k
                        ReDim deaths(0 To numGroups)
                        ReDim atRisk(0 To numGroups)
                        For k2 = 1 To numRows
                            With rows(k2)
                                ' A row counts as at risk when the time is after its Time0 and at
                                ' or before its Time.
                                If deathTime <= .Time Then
                                    If deathTime > .Time0 Then
                                        grp = .GroupNum
                                        atRisk(grp) = atRisk(grp) + .Count
                                        If .Censor = 1 And deathTime = .Time Then
                                            deaths(grp) = deaths(grp) + .Count                            'deaths at time t in group i
                                        End If
                                    End If
                                End If
                            End With
                        Next k2
                        For a = 1 To numGroups
                            atRisk(0) = atRisk(0) + atRisk(a)                                           'calculate total number at risk (over groups)
                            deaths(0) = deaths(0) + deaths(a)                                           'total number of deaths (over groups)
                        Next a
                        rowAtRisk(k) = atRisk(0)
                        rowDeaths(k) = deaths(0)
                        ' hyperVar is the hypergeometric factor D(N - D)/(N - 1) for N subjects at
                        ' risk and D code-1 subjects, or D when N is 1. Example: N 10 and D 2 give
                        ' 2*8/9 ≈ 1.78.
                        If atRisk(0) > 0.0# Then
                            If atRisk(0) > 1.0# Then
                                hyperVar = ((atRisk(0) - deaths(0)) / (atRisk(0) - 1.0#)) * deaths(0)                           'hypergeometric variance
                            Else
                                hyperVar = deaths(0)
                            End If
                            For a = 1 To numGroups
                                For b = 1 To numGroups
                                    If a <> b Then
                                        pairDeaths = (deaths(a) + deaths(b))
                                        pairSurvivors = atRisk(a) - deaths(a) + atRisk(b) - deaths(b)
                                        riskA = atRisk(a)
                                        riskB = atRisk(b)
                                        pairTotal = pairDeaths + pairSurvivors
                                        If pairTotal > 0.0# Then
                                            expectedA = (pairDeaths * riskA) / pairTotal
                                            expectedB = (pairDeaths * riskB) / pairTotal
                                            With ratios(a, b)
                                                .Oa = .Oa + deaths(a)
                                                .Ob = .Ob + deaths(b)
                                                .Ea = .Ea + expectedA
                                                .EB = .EB + expectedB
                                                If pairTotal > 1.0# Then
                                                    pairVar = riskA * riskB / pairTotal / pairTotal * pairDeaths * pairSurvivors / (pairTotal - 1.0#)
                                                    .V = .V + pairVar
                                                End If
                                            End With
                                        End If
                                    End If
                                Next b
                            Next a
                            ' The score per group is d_a - n_a*D/N. Example: N 10, D 2, and a
                            ' group with 4 at risk and 2 code-1 subjects give 2 - 0.8 = 1.2. The
                            ' covariance term is hyperVar*(n_a/N)*(indicator - n_b/N), where
                            ' indicator is 1 on the diagonal. Groups with nobody at risk keep
                            ' zeros.
                            For a = 1 To numGroups
                                If atRisk(a) > 0.0# Then
                                    share = atRisk(a) * ((deaths(a) / atRisk(a)) - (deaths(0) / atRisk(0)))                       'observed - expected
                                    scores(k, a) = share
                                    share = atRisk(a) / atRisk(0)
                                    For b = 1 To numGroups
                                        If a = b Then
                                            indicator = 1.0#
                                        Else
                                            indicator = 0.0#
                                        End If
                                        If atRisk(b) > 0.0# Then
                                            diff = indicator - (atRisk(b) / atRisk(0))
                                            covTerm = hyperVar * share * diff
                                            cov(k, a, b) = covTerm
                                        End If
                                    Next b
                                End If
                            Next a
                        End If                  'at risk > 0
                    End If
                End If
            End With
        Next k
        ' Distinct times are visited in ascending order through the rank indices, and each time's
        ' stored row index picks its scores and covariance terms for the sums. With no code-1 rows
        ' the sums stay zero.
        If numTimes > 0 Then
            ReDim order(0 To 0)          'to get sort order
            ArraySorter.RankIndices(numTimes, times, order)
            For a = 1 To numTimes
                row = timeRows(order(a))               'point to row for this time
                For b = 1 To numGroups
                    scoreSum(b) = scoreSum(b) + scores(row, b)
                    For c = 1 To numGroups
                        covSum(b, c) = covSum(b, c) + cov(row, b, c)
                    Next c
                Next b
            Next a
        End If
        ' df is passed together with arrays sized for all groups. The p-value is the upper
        ' chi-square tail with df degrees of freedom.
        MatrixInversion.QuadraticForm(df, scoreSum, covSum, result.ChiSquare)
        result.DegreesOfFreedom = df
        result.PValue = 1.0# - NormalDistribution.ChiSquareCdf(result.ChiSquare, result.DegreesOfFreedom)
    End Sub

    ''' <summary>
    ''' Compares exactly two groups for one chosen code. The statistic is a weighted sum of the
    ''' difference between the groups' stored Survival values over their common follow-up, and its
    ''' variance comes from two recoded copies of the rows. The first copy (chosen code 0, others 1)
    ''' supplies the KMSurvival values used in the weights. The second copy (chosen code 1, other
    ''' nonzero codes 2) supplies Survival(2) for the variance. Any other number of groups leaves
    ''' the -1.7E+308 markers; a message from ComputeGroupStats or an exception sets HasError.
    ''' </summary>
    Public Sub ComputeLogRankTest(ByVal censorLevel As Integer, ByRef result As SurvivalTestResult, ByRef data As PoissonModels.AnalysisData, ByRef factorList() As Factors.FactorType, ByRef groupValues() As Object, ByRef groupRows() As PoissonModels.GroupData, ByRef rows() As PoissonModels.WeibullRowType)
        Dim numCommon As Integer
        Dim numTimes As Integer
        Dim numUnique As Integer
        Dim censorGroups() As PoissonModels.GroupData
        Dim deathGroups() As PoissonModels.GroupData
        result.DegreesOfFreedom = -1.7E+308
        result.ChiSquare = -1.7E+308
        result.PValue = -1.7E+308          'Initialize p-value to missing.
        If data.NumGroups <> 2 Then                                              'check number of levels in group
            Exit Sub
        End If
        Dim kmSurvival(,) As Double
        Dim eventsAt(,) As Double
        Dim widths() As Double
        Dim censoredAt(,) As Double
        Dim levelSurvival(,) As Double
        Dim deathSurvival(,) As Double
        Dim message As String
        Dim maxTime As Double
        Dim commonMax As Double
        Dim minTime As Double
        Dim riskAt(,) As Double
        Dim atRisk As Double
        Dim statistic As Double
        Dim censorRows() As PoissonModels.WeibullRowType
        Dim deathRows() As PoissonModels.WeibullRowType
        Dim uniqueTimes() As Double
        Dim allTimes() As Double
        Dim sumFailure(,) As Double
        Dim sumWeight(,) As Double
        Dim sumSurvival(,) As Double
        Dim part1 As Double
        Dim part2 As Double
        Dim denominator As Double
        Dim term As Double
        Dim sigma() As Double
        Dim variance As Double
        Dim weights() As Double
        Dim censorData As PoissonModels.AnalysisData
        Dim deathData As PoissonModels.AnalysisData
        Dim censorCounts() As Integer
        Dim censorByGroup(,) As PoissonModels.GroupData
        Dim levelCounts() As Integer
        Dim deathCounts() As Integer
        Dim deathByGroup(,) As PoissonModels.GroupData
        Dim levelByGroup(,) As PoissonModels.GroupData
        Dim grp As Integer
        Dim level As Integer
        Dim k As Integer
        Dim t As Integer
        Dim n As Integer
        Dim ex As System.Exception
        Try
            ReDim allTimes(0 To data.RowCount)  'overall times
            minTime = 1.7E+308
            maxTime = -1.7E+308
            message = ""

            'Determine min and max of time
            For grp = 1 To data.NumGroups
                ' The overall time range skips codes that ComputeGroupStats marked with -1.7E+308,
                ' so only codes that occurred count.
                With data.Groups(grp)                              'for each group
                    For level = 0 To data.NumCensorLevels                'for each censor level
                        If .TMn(level) <> -1.7E+308 Then
                            If .TMn(level) < minTime Then    'min
                                minTime = .TMn(level)
                            End If
                        End If
                        If .TMx(level) <> -1.7E+308 Then
                            If .TMx(level) > maxTime Then    'max
                                maxTime = .TMx(level)
                            End If
                        End If
                    Next level
                End With
            Next grp
            'Get list of common times across groups
            For k = 1 To data.RowCount    'for each time in overall times
                ' Every time in groupRows inside the range is collected, repeats included, and
                ' then sorted so that duplicates sit next to each other.
                If groupRows(k).Time >= minTime And groupRows(k).Time <= maxTime Then    'within min and max times
                    numTimes = numTimes + 1                          'number of times across groups
                    allTimes(numTimes) = groupRows(k).Time                                          'load common times
                End If
            Next k
            Call ArraySorter.SortValues(numTimes, allTimes)        'load ordered
            ReDim uniqueTimes(0 To data.RowCount)  'create new time array with no duplicates
            'Get lessermost maximum
            commonMax = System.Math.Min(data.Groups(1).TMax, data.Groups(2).TMax)    'time of common follow-up

            'Now that we only will be using times up to the minimum maximum for each group, we create a unique times vector
            For k = 1 To numTimes 'for each value of time T
                ' uniqueTimes(0) is 0, so the first sorted time, which is positive, is always
                ' taken. numCommon counts the unique times up to the smaller of the two groups'
                ' largest times and is then reduced by one. Example: unique times 2, 5, 9 with
                ' commonMax 5 give numUnique 3 and numCommon 1.
                If allTimes(k) <> uniqueTimes(numUnique) Then  'if the value isn't a duplicate
                    numUnique = numUnique + 1           'increment the counter for unique values
                    If allTimes(k) <= commonMax Then
                        numCommon = numCommon + 1           'if the value is less than or equal to the minimum maximum, increment rows
                    End If
                    uniqueTimes(numUnique) = allTimes(k)       'place the value into the unique time array
                End If
            Next k
            numCommon = numCommon - 1                   'This will be the value we use as our upper bound in all matrices and vectors

            ' widths(k) is the gap to the next unique time: 3 and 4 for times 2, 5, 9. The last
            ' unique time gets no width.
            ReDim widths(0 To numUnique)  'number of unique times across groups
            For k = 1 To numUnique - 1
                widths(k) = uniqueTimes(k + 1) - uniqueTimes(k)    'time width
            Next k
            ReDim Preserve uniqueTimes(0 To numUnique)
            ' First copy: the chosen code becomes 0 and every other code becomes 1.
            ' ComputeGroupStats merges it, and ComputeRankHazards runs for each group in turn,
            ' selected through CurrentGroup.
            censorData = data.Clone()
            censorData.RowCount = rows.GetUpperBound(0)
            ReDim censorRows(0 To censorData.RowCount)
            For k = 1 To censorData.RowCount
                censorRows(k) = rows(k).Clone()
                With censorRows(k)
                    If .Censor = censorLevel Then
                        .Censor = 0
                    Else
                        .Censor = 1
                    End If
                End With
            Next k
            Call ComputeGroupStats(censorData, factorList, groupValues, censorGroups, censorRows, message)     'get group information
            ' A message from ComputeGroupStats ends the test at the err label, which sets
            ' HasError.
            If Len(message) > 0 Then
                GoTo err
            End If
            For grp = 1 To censorData.NumGroups
                censorData.CurrentGroup = grp
                WeibullEstimator.ComputeRankHazards(censorData, censorGroups)
                ProgressReporter.DoEvents()
            Next grp

            ' Second copy: the chosen code becomes 1, other nonzero codes become 2, and code 0
            ' stays 0.
            deathData = data.Clone()                                   'now repeat it from the death perspective
            deathData.RowCount = rows.GetUpperBound(0)
            ReDim deathRows(0 To deathData.RowCount)
            For k = 1 To deathData.RowCount
                deathRows(k) = rows(k).Clone()
                With deathRows(k)
                    If .Censor = censorLevel Then
                        .Censor = 1
                    ElseIf .Censor <> 0 Then
                        .Censor = 2
                    End If
                End With
            Next k
            Call ComputeGroupStats(deathData, factorList, groupValues, deathGroups, deathRows, message)     'get group information
            If Len(message) > 0 Then
                GoTo err
            End If
            For grp = 1 To deathData.NumGroups
                deathData.CurrentGroup = grp
                WeibullEstimator.ComputeRankHazards(deathData, deathGroups)
                ProgressReporter.DoEvents()
            Next grp
            ReDim kmSurvival(0 To 2, 0 To censorData.RowCount)
            ReDim censorByGroup(0 To 2, 0 To censorData.RowCount)   'dimension by columns
            ReDim censorCounts(0 To 2)
            ' The summaries of the first copy are split by group into censorByGroup(group,
            ' 1..count), keeping their stored order.
            For grp = 1 To 2
                censorCounts(grp) = 0
                For k = 1 To censorData.RowCount
                    If censorGroups(k).GroupNum = grp Then
                        censorCounts(grp) = censorCounts(grp) + 1
                        censorByGroup(grp, censorCounts(grp)) = censorGroups(k).Clone()
                    End If
                Next k
            Next grp
            kmSurvival(1, 0) = 1.0#
            kmSurvival(2, 0) = 1.0#
            ' Each group's value is read as a step function at every unique time. The entry n with
            ' time(n-1) <= t < time(n) gives the value of entry n-1, or 1 before the first entry.
            ' A time at or after the group's last entry matches no interval and keeps the array
            ' default of 0.
            For grp = 1 To 2
                For t = 1 To numUnique
                    For n = 1 To censorCounts(grp)
                        If uniqueTimes(t) < censorByGroup(grp, n).Time And uniqueTimes(t) >= censorByGroup(grp, n - 1).Time Then    'Find displayed time in group
                            If n - 1 > 0 Then
                                kmSurvival(grp, t) = censorByGroup(grp, n - 1).KMSurvival                          'This is k-m
                            Else
                                kmSurvival(grp, t) = 1.0#
                            End If
                            Exit For
                        End If
                    Next n
                Next t
            Next grp
            ReDim weights(0 To censorData.RowCount)
            ' Weights cover only the common times and use the values at the previous time: (n1 +
            ' n2)*S1*S2/(n1*S1 + n2*S2), where n1 and n2 are the groups' total counts. Example: n1
            ' = n2 = 10, S1 0.8 and S2 0.5 give 8/13 ≈ 0.62. A time where either current value is
            ' 0 gets weight 0.
            For t = 1 To numCommon
                If kmSurvival(1, t) > 0.0# And kmSurvival(2, t) > 0.0# Then
                    weights(t) = (data.Groups(1).TCount + data.Groups(2).TCount) * kmSurvival(1, t - 1) * kmSurvival(2, t - 1) / (data.Groups(1).TCount * kmSurvival(1, t - 1) + data.Groups(2).TCount * kmSurvival(2, t - 1))
                    'sum(e1,e0)*s1*s0/[sum(e1)*s1 + sum(e0)*s0]
                Else
                    weights(t) = 0.0#
                End If
            Next t
            ReDim levelSurvival(0 To 2, 0 To data.RowCount)   'redimension survival probs
            ReDim levelByGroup(0 To 2, 0 To data.RowCount)
            ReDim levelCounts(0 To 2)
            ReDim riskAt(0 To 2, 0 To data.RowCount)
            ReDim eventsAt(0 To 2, 0 To data.RowCount)
            ReDim censoredAt(0 To 2, 0 To data.RowCount)
            For grp = 1 To 2
                levelCounts(grp) = 0
                For k = 1 To data.RowCount
                    If groupRows(k).GroupNum = grp Then
                        levelCounts(grp) = levelCounts(grp) + 1
                        levelByGroup(grp, levelCounts(grp)) = groupRows(k).Clone()
                    End If
                Next k
            Next grp
            ' riskAt starts at the group's total count. Each time an interval is found, it becomes
            ' that earlier entry's AtRisk minus its Total, and the value stored for time t is the
            ' one from before this update. levelSurvival takes Survival(censorLevel) of the
            ' earlier entry, or 0 before the first entry. eventsAt and censoredAt take Events and
            ' CensorCounts(censorLevel) from an entry whose time equals t, and 0 otherwise.
            For grp = 1 To 2
                atRisk = data.Groups(grp).TCount
                For t = 1 To numUnique
                    For n = 1 To levelCounts(grp)
                        riskAt(grp, t) = atRisk
                        If uniqueTimes(t) < levelByGroup(grp, n).Time And uniqueTimes(t) >= levelByGroup(grp, n - 1).Time Then    'Find displayed time in group
                            If n - 1 > 0 Then
                                levelSurvival(grp, t) = levelByGroup(grp, n - 1).Survival(censorLevel)
                                atRisk = levelByGroup(grp, n - 1).AtRisk - levelByGroup(grp, n - 1).Total
                            Else
                                levelSurvival(grp, t) = 0.0#                                            'Temporary fix to zero survival when not present
                            End If
                            Exit For
                        ElseIf uniqueTimes(t) = levelByGroup(grp, n).Time Then
                            eventsAt(grp, t) = levelByGroup(grp, n).Events       'fill the at risk
                            censoredAt(grp, t) = levelByGroup(grp, n).CensorCounts(censorLevel)            'This is the number censored
                        Else
                            eventsAt(grp, t) = 0.0#
                            censoredAt(grp, t) = 0.0#
                        End If
                    Next n
                Next t
            Next grp
            ReDim deathSurvival(0 To 2, 0 To deathData.RowCount)
            ReDim deathByGroup(0 To 2, 0 To deathData.RowCount)
            ReDim deathCounts(0 To 2)
            For grp = 1 To 2
                deathCounts(grp) = 0
                For k = 1 To deathData.RowCount
                    If deathGroups(k).GroupNum = grp Then
                        deathCounts(grp) = deathCounts(grp) + 1
                        deathByGroup(grp, deathCounts(grp)) = deathGroups(k).Clone()
                    End If
                Next k
            Next grp
            ' Survival(2) of the second copy, the value stored for the recoded other-code level,
            ' is read with the same step lookup and is 0 before the first entry.
            For grp = 1 To 2
                For t = 1 To numUnique
                    For n = 1 To deathCounts(grp)
                        If uniqueTimes(t) < deathByGroup(grp, n).Time And uniqueTimes(t) >= deathByGroup(grp, n - 1).Time Then    'Find displayed time in group
                            If n - 1 > 0 Then
                                deathSurvival(grp, t) = deathByGroup(grp, n - 1).Survival(2)
                            Else
                                deathSurvival(grp, t) = 0.0#                                            'Temporary fix to zero survival when not present
                            End If
                            Exit For
                        End If
                    Next n
                Next t
            Next grp
            'estimated hazard ratio.
            statistic = 0.0#
            ' The statistic sums weight*(Survival difference)*width over the common times and then
            ' scales by sqrt(n1*n2/(n1 + n2)). Example: n1 = n2 = 10 give a factor of sqrt(5) ≈
            ' 2.24.
            For t = 1 To numCommon
                statistic = statistic + (weights(t) * (levelSurvival(1, t) - levelSurvival(2, t)) * widths(t))
            Next t
            statistic = statistic * Math.Sqrt(data.Groups(1).TCount * data.Groups(2).TCount / (data.Groups(1).TCount + data.Groups(2).TCount))               'new value for log hazard ratio
            ReDim sigma(0 To 2)                                 'sigmak
            ReDim sumFailure(0 To 2, 0 To numCommon)
            ReDim sumWeight(0 To 2, 0 To numCommon)
            ReDim sumSurvival(0 To 2, 0 To numCommon)
            ' For each group and common time, tail sums from t to the last common time feed two
            ' parts. One is censoredAt times the square of (sumFailure - deathSurvival*sumWeight);
            ' the other is sumSurvival squared times (eventsAt - censoredAt). Their sum divided by
            ' riskAt*(riskAt - 1) is added to sigma, and the term is skipped when that product is
            ' not positive, as with one or no subject at risk.
            For grp = 1 To 2
                For t = 1 To numCommon
                    For n = t To numCommon
                        sumFailure(grp, t) = sumFailure(grp, t) + (weights(n) * (widths(n)) * (1.0# - levelSurvival(grp, n)))      'Sum(NdK)
                        sumWeight(grp, t) = sumWeight(grp, t) + (weights(n) * (widths(n)))                            'Sum(Nd)
                        sumSurvival(grp, t) = sumSurvival(grp, t) + (weights(n) * (widths(n)) * levelSurvival(grp, n))               'Sum(NdK)
                    Next n
                    part1 = censoredAt(grp, t) * ((sumFailure(grp, t) - (deathSurvival(grp, t) * sumWeight(grp, t))) ^ 2)
                    part2 = (sumSurvival(grp, t) ^ 2) * (eventsAt(grp, t) - censoredAt(grp, t))
                    denominator = riskAt(grp, t) * (riskAt(grp, t) - 1.0#)                                       'squared sigmak
                    If denominator > 0.0# Then
                        term = ((part1 + part2) / denominator) 'Variance/Squared Standard error (Psi squared)
                        sigma(grp) = sigma(grp) + term
                    End If
                Next t
            Next grp
            ' The combined variance scales sigma(1) + sigma(2) by n1*n2/(n1 + n2). The chi-square
            ' is the squared statistic divided by it, with one degree of freedom.
            variance = data.Groups(1).TCount * data.Groups(2).TCount * (sigma(1) + sigma(2)) / (data.Groups(1).TCount + data.Groups(2).TCount)              'DF = 1 here
            result.DegreesOfFreedom = 1.0#
            result.ChiSquare = (statistic ^ 2) / variance
            result.PValue = 1.0# - NormalDistribution.ChiSquareCdf(result.ChiSquare, result.DegreesOfFreedom)
        Catch ex
            ' An exception jumps to the same err label used for ComputeGroupStats messages.
            GoTo err
        End Try
        ' The normal path leaves before the label, so HasError is not touched on success.
        Exit Sub
err:
        result.HasError = True
    End Sub

    ''' <summary>
    ''' Result of one group comparison. The test routines first set the three numbers to -1.7E+308
    ''' and fill them only when the test runs; HasError is set when the computation fails.
    ''' </summary>
    Public Structure SurvivalTestResult
        Public DegreesOfFreedom As Double
        Public ChiSquare As Double
        Public PValue As Double
        Public HasError As Boolean
    End Structure

    Public Enum BlockMode
        None = 0
        Logrank = 1
        Wilcoxon = 2
    End Enum
End Module
End Namespace
