' Gathers numeric helpers for reports (a weighted quadratic form, a Manhattan distance, pooled
' tied ranks, a streaming covariance, a title-block writer) and an integer minimum-cost flow
' solver. The solver keeps all its state in a StudyData.ModelSettings passed by reference: a
' caller sets Level and Rows, calls SizeNetwork, fills arc ends, costs, capacities and Counts,
' then calls SolveNetwork. SolveNetwork links the arcs into per-node lists and runs
' SolveNetworkFlow, which tightens capacities, builds a starting flow and rebalances nodes,
' calling the AugmentPath routines to move a group's prices together. RunOptimalPartition and
' SolveMinimumCostFlow build such networks and read back Pattern and Groups.
Namespace Reporting
Module SolverMath

    ''' <summary>
    ''' Returns d'Wd for d = first - second over indices 1 to count, with index 0 ignored. Every (j,
    ''' k) pair is summed, so both triangles of an unsymmetric weights matrix take part. With count
    ''' 2, d = (1, 2) and weights ((2, 0), (0, 1)) the result is 1*1*2 + 2*2*1 = 6. With the inverse
    ''' of a covariance matrix as weights this is a squared Mahalanobis distance. A count of 0
    ''' returns 0.
    ''' </summary>
    Public Function QuadraticFormOfDifference(ByRef first() As Double, ByRef second() As Double, ByRef weights(,) As Double, ByRef count As Integer) As Double
        Dim total As Double = 0.0#
        ' diff is sized 0 to count so the 1-based loops fit; element 0 stays unused. first, second
        ' and weights must all reach index count.
        Dim diff(count) As Double
        Dim i, j, k As Integer

        For i = 1 To count
            diff(i) = first(i) - second(i)
        Next i
        ' The double loop costs count squared multiplications; no symmetry shortcut is taken, so
        ' the weights are used exactly as given.
        For j = 1 To count
            For k = 1 To count
                total += diff(j) * diff(k) * weights(j, k)
            Next k
        Next j
        Return total
    End Function

    ''' <summary>
    ''' Sums the absolute differences over indices 1 to count, skipping index 0; a count of 0 gives
    ''' 0. For (1, 5) against (4, 3) the result is 3 + 2 = 5.
    ''' </summary>
    Public Function ManhattanDistance(ByRef first() As Double, ByRef second() As Double, ByRef count As Integer) As Double
        Dim diff As Double
        Dim total As Double = 0.0#
        Dim i As Integer

        For i = 1 To count
            diff = Math.Abs(first(i) - second(i))
            total += diff
        Next i
        Return total
    End Function

    ''' <summary>
    ''' For each of the varCount variables, pools the first group's values (positions 1 to
    ''' firstCount) ahead of the second group's (firstCount + 1 to total), ranks the pooled values
    ''' with ties sharing the mean of their positions, and writes the ranks back split by group.
    ''' Records are read and written through Values(v), so firstRanks and secondRanks must already
    ''' hold records whose Values reach varCount; the input groups are only read.
    ''' </summary>
    Public Sub FillTiedRankMatrices(ByRef firstGroup() As StudyData.DataSetRecord, ByRef secondGroup() As StudyData.DataSetRecord, ByRef firstRanks() As StudyData.DataSetRecord, ByRef secondRanks() As StudyData.DataSetRecord, ByRef firstCount As Integer, ByRef secondCount As Integer, ByRef varCount As Integer)
        Dim tieCount, start, k As Integer
        Dim total As Integer = firstCount + secondCount
        Dim order() As Integer
        ' rankValues and pooled are indexed by pooled position, 1 to total. order holds positions,
        ' so rankValues(order(q)) puts each rank back beside the value it belongs to.
        Dim rankValues(total) As Double
        Dim rankSum As Integer
        Dim pooled(total) As Double
        Dim v, a, b, p, q As Integer

        ReDim order(total)
        For v = 1 To varCount
            For a = 1 To firstCount
                pooled(a) = firstGroup(a).Values(v)
            Next a
            For b = 1 To secondCount
                pooled(firstCount + b) = secondGroup(b).Values(v)
            Next b
            ' The tie scan below needs order to list positions 1 to total with equal pooled values
            ' next to each other, because it gives the value at order(k) the rank k.
            ArraySorter.RankIndices(total, pooled, order)
            ' start is the first sorted slot not yet ranked. p runs from 1 to total, but only the
            ' pass where p equals start does any work: when p lags behind start its value differs
            ' from the one at start, so the inner loop exits at once with tieCount 0 and the
            ' assignment loop runs zero times, and no division by zero can happen.
            start = 1
            For p = 1 To total
                tieCount = 0
                rankSum = 0
                ' Counts the run of equal values from start onward and sums their slot numbers.
                ' Sorted values 4, 7, 7, 9 give the runs {1}, {2, 3}, {4}, so both 7s get (2 + 3)
                ' / 2 = 2.5. After the loop k is the first slot of the next run, or total + 1.
                For k = start To total
                    If pooled(order(k)) <> pooled(order(p)) Then Exit For
                    tieCount += 1
                    rankSum += k
                Next k
                For q = start To k - 1
                    ' rankSum and tieCount are Integers, but / is floating-point division in
                    ' Visual Basic, so half ranks such as 2.5 are kept.
                    rankValues(order(q)) = rankSum / tieCount
                Next q
                start = k
            Next p
            ' Pooled positions 1 to firstCount are the first group and the rest the second,
            ' mirroring how pooled was filled, so each record gets the rank of its own value.
            For a = 1 To firstCount
                firstRanks(a).Values(v) = rankValues(a)
            Next a
            For b = 1 To secondCount
                secondRanks(b).Values(v) = rankValues(firstCount + b)
            Next b
        Next v
    End Sub

    ''' <summary>
    ''' Writes a report's title block and its first section title, then leaves the tail ruler in
    ''' force. The header's TitleRuler is set from titleRuler.Clone() rather than from the caller's
    ''' object, and the remaining calls all act on that header.
    ''' </summary>
    Public Sub ApplyTitleRuler(ByRef header As ReportTypes.HeType, ByRef bodyRuler As ReportTypes.RulerType, ByRef tailRuler As ReportTypes.RulerType, ByRef titleRuler As ReportTypes.RulerType)
        With header
            .TitleRuler = CType(titleRuler.Clone(), ReportTypes.RulerType)
        End With
        ProgressReporter.DoEvents()
        ReportPrinter.WriteTitleBlock(header)
        ' bodyRuler's tab stops and formatting (1, 1) are applied after the title block, so they
        ' govern the section title and the blank line written next, not the title block itself.
        ReportPrinter.ApplyTabStops(bodyRuler, header)
        ReportPrinter.ApplyFormatting(header, 1, 1)
        header.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(626900), 0, header)
        ReportPrinter.WriteBlankLine(header)
        ' tailRuler's tab stops and formatting (0, 0) are still in force when the routine returns,
        ' so any output written afterwards uses them.
        ReportPrinter.ApplyTabStops(tailRuler, header)
        ReportPrinter.ApplyFormatting(header, 0, 0)
    End Sub

    ''' <summary>
    ''' Matches rows to columns at least total cost by solving a network flow. Each row node sends
    ''' units over capacity-1 arcs to column nodes, with costs taken from distances, and the columns
    ''' pass their units on to a collecting node. matchMode 0 makes every row take exactly ratio
    ''' distinct columns; any other mode takes every column exactly once and every row at least
    ''' once. Flows land in model.Pattern. failed is True only when an exception was thrown, while
    ''' an infeasible network shows as model.Groups = 0.
    ''' </summary>
    Public Sub RunOptimalPartition(ByRef distances(,) As Double, ByRef rowCount As Integer, ByRef colCount As Integer, ByRef ratio As Integer, ByRef maxDistance As Double, ByRef matchMode As Integer, ByRef stepMode As Integer, ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm, ByRef failed As Boolean)
        Dim arcIndex As Integer
        Dim matchedFraction As Double
        Dim k, col, row, maxInt, minSupply, supplyCap, demandCap, cellCount, nodeCount As Integer
        Dim unmatchedFraction, scale, tolerance, scaledTolerance As Double
        Dim arcCount As Integer

        Try
            model.Comment = StringTable.GetString(996431)
            NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996518))
            ProgressReporter.DoEvents()
            ' Node numbering: rows are 1 to rowCount and columns rowCount + 1 to rowCount +
            ' colCount. Then come two extra nodes: rowCount + colCount + 1 takes the units rows do
            ' not send to columns, and rowCount + colCount + 2 takes the units that columns pass
            ' on.
            cellCount = rowCount * colCount
            tolerance = 0.001
            nodeCount = colCount + rowCount
            scaledTolerance = tolerance * nodeCount
            maxInt = Integer.MaxValue
            ' The first bound keeps every scaled cost under Integer.MaxValue / 64, far below both
            ' Integer.MaxValue and the solver's Columns limit. With maxDistance 10 the scale is
            ' about (33554432 - 2) / 10, roughly 3355443. maxDistance must be the largest finite
            ' distance for this bound to hold.
            If maxDistance > 0.0# Then
                scale = (maxInt / 64.0# - 2.0#) / maxDistance
            Else
                ' Math.Abs(-1.7E+308) is simply 1.7E+308, a value the other bound never reaches,
                ' so when no positive distance exists the bound on the next line decides.
                scale = Math.Abs(-1.7E+308)
            End If
            ' Caps scale at (N - 2) / (0.001 * N) for N nodes, which stays just under 1000. With N
            ' = 100 the cap is 98 / 0.1 = 980, so distances are resolved to about 1/980 of a unit.
            ' With one row and one column, N = 2 makes the cap 0, and every arc then costs exactly
            ' 1.
            scale = MathHelper.MinDouble(scale, (colCount + rowCount - 2) / scaledTolerance)
            ' Arc slots: one per row-column cell, one from every row and column to the first extra
            ' node, and one from each column to the second extra node. Slots left over by
            ' forbidden cells sit after these fixed arcs.
            arcCount = cellCount + rowCount + 2 * colCount
            ' Mode 0: each row has supply ratio, and its arc to the first extra node gets capacity
            ' ratio - ratio = 0, so it must send all ratio units to distinct columns. With 3 rows,
            ' 10 columns and ratio 2, unmatchedFraction is (10 - 6) / 10 = 0.4, so 6 units reach
            ' the second extra node and 0 reach the first.
            If matchMode = 0 Then
                supplyCap = ratio
                minSupply = ratio
                demandCap = 1
                unmatchedFraction = (colCount - ratio * rowCount) / colCount
            Else
                supplyCap = colCount
                minSupply = 1
                demandCap = 1
                unmatchedFraction = 0.0#
            End If
            matchedFraction = 1.0# - unmatchedFraction

            ' Level, Rows and Steps must be set before SizeNetwork, which sizes every array from
            ' Level and Rows. SolveNetworkFlow reads Steps to choose how it builds its starting
            ' flow.
            model.Level = colCount + rowCount + 2
            model.Rows = cellCount + rowCount + 2 * colCount
            model.Steps = stepMode
            SizeNetwork(model)

            arcIndex = 0
            For col = 1 To colCount
                For row = 1 To rowCount
                    ' -1.7E+308 marks a forbidden pair: no arc is made for it, so that row and
                    ' column can never be matched.
                    If distances(row, col) <> -1.7E+308 Then
                        arcIndex += 1
                        ' Int floors the scaled distance and + 1 makes every row-column arc cost
                        ' at least 1. A distance of 0.5 at scale 980 gives Int(490) + 1 = 491.
                        model.Matrix(arcIndex) = CInt(Int(distances(row, col) * scale) + 1.0#)
                        ' ArmSizes holds an arc's tail, GroupIndexes its head and Thresholds its
                        ' capacity. The capacity is 1 here, so a pair is used at most once. Arcs
                        ' are numbered column by column, rows inside.
                        model.ArmSizes(arcIndex) = row
                        model.GroupIndexes(arcIndex) = rowCount + col
                        model.Thresholds(arcIndex) = 1
                    End If
                Next row
            Next col
            ' Zero cost for every remaining slot, including the fixed arcs filled in below; only
            ' row-column arcs carry a cost.
            For k = arcIndex + 1 To arcCount
                model.Matrix(k) = 0
            Next k
            ' Fixed arcs arcIndex + 1 to arcIndex + rowCount + colCount run from every row and
            ' column node, in node order, to node rowCount + colCount + 1.
            For k = 1 To rowCount + colCount
                model.ArmSizes(arcIndex + k) = k
                model.GroupIndexes(arcIndex + k) = rowCount + colCount + 1
            Next k
            ' For column k, arc arcIndex + rowCount + colCount + k goes to node rowCount +
            ' colCount + 2 with capacity 1. The column's arc to the first extra node, arcIndex +
            ' rowCount + k, gets capacity demandCap - 1 = 0, so a column's unit can only reach the
            ' second extra node.
            For k = 1 To colCount
                model.ArmSizes(arcIndex + rowCount + colCount + k) = rowCount + k
                model.GroupIndexes(arcIndex + rowCount + colCount + k) = rowCount + colCount + 2
                model.Thresholds(arcIndex + rowCount + colCount + k) = 1
                model.Thresholds(arcIndex + rowCount + k) = demandCap - 1
            Next k
            ' Counts holds each node's need, negative for a supply: rows offer supplyCap each. A
            ' row's arc to the first extra node has capacity supplyCap - minSupply, the most the
            ' row may leave unsent to columns.
            For k = 1 To rowCount
                model.Counts(k) = -supplyCap
                model.Thresholds(arcIndex + k) = supplyCap - minSupply
            Next k
            For k = rowCount + 1 To rowCount + colCount
                model.Counts(k) = 0
            Next k
            ' Together the two extra nodes need supplyCap * rowCount, the whole supply, so Counts
            ' sums to zero. RoundNearest turns matchedFraction * colCount into whole units; in
            ' mode 0 that product is ratio * rowCount.
            model.Counts(rowCount + colCount + 1) = supplyCap * rowCount - MathHelper.RoundNearest(matchedFraction * colCount)
            model.Counts(rowCount + colCount + 2) = MathHelper.RoundNearest(matchedFraction * colCount)

            NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996561))
            ProgressReporter.DoEvents()
            ' SolveNetwork overwrites the working costs and capacities and sets the flows; the
            ' matching is read from model.Pattern afterwards.
            SolveNetwork(model, panel)
            failed = False
        Catch ex As Exception
            failed = True
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the solver's arrays for model.Level nodes and model.Rows arcs and sets its limits:
    ''' Columns, Integer.MaxValue / 4, stands for no limit, so costs and capacities stay below it.
    ''' </summary>
    Public Sub SizeNetwork(ByRef model As StudyData.ModelSettings)
        Dim maxInt As Integer = Integer.MaxValue
        ' Integer.MaxValue / 4 floors to 536870911. Adding two values below this limit cannot
        ' overflow an Integer.
        model.Columns = CInt(Int(maxInt / 4.0#))
        ' Groups starts at 1 and is set to 0 by SolveNetworkFlow or RefineBalancedFlow when the
        ' needs cannot be met, so each SizeNetwork call clears an earlier failure.
        model.Groups = 1
        model.Order = 10000
        model.Degree = 10000000
        ' Each size below is either Rows, for arrays indexed by arc, or Level, for arrays indexed
        ' by node. ArmSizes, GroupIndexes, Matrix, Thresholds, Pattern, Indexes, Margins, Scores,
        ' Corrections, Ranks, SequenceOrders and Ends are per arc; the other seventeen arrays are
        ' per node.
        model.TrialCount = model.Rows
        model.Hits = model.Rows
        model.Cutoff = model.Rows
        model.Reserve = model.Rows
        model.Quota = model.Level
        model.Major = model.Rows
        model.Span = model.Level
        model.Width = model.Rows
        model.Height = model.Level
        model.Depth = model.Rows
        model.Gain = model.Level
        model.Scale = model.Level
        model.Limit = model.Rows
        model.Version = model.Rows
        model.Misses = model.Level
        model.Passes = model.Rows
        model.Failures = model.Level
        model.Retries = model.Rows
        model.Margin = model.Level
        model.Spread = model.Level
        model.Radius = model.Level
        model.Gap = model.Rows
        model.Phase = model.Level
        model.Slope = model.Level
        model.Bias = model.Level
        model.Rate = model.Level
        model.Epoch = model.Level
        model.Revision = model.Level
        model.Build = model.Level

        ' ReDim gives bounds 0 to n, so 1-based arc and node numbers fit and slot 0 stays spare.
        ' Earlier contents are discarded and every element starts at 0, so each call fully resets
        ' the network.
        ReDim model.ArmSizes(model.TrialCount)
        ReDim model.GroupIndexes(model.Hits)
        ReDim model.Matrix(model.Cutoff)
        ReDim model.Thresholds(model.Reserve)
        ReDim model.Counts(model.Quota)
        ReDim model.Pattern(model.Major)
        ReDim model.Bounds(model.Span)
        ReDim model.Indexes(model.Width)
        ReDim model.Totals(model.Height)
        ReDim model.Margins(model.Depth)
        ReDim model.Flags(model.Gain)
        ReDim model.Masks(model.Scale)
        ReDim model.Scores(model.Limit)
        ReDim model.Corrections(model.Version)
        ReDim model.Weights(model.Misses)
        ReDim model.Ranks(model.Passes)
        ReDim model.Orders(model.Failures)
        ReDim model.SequenceOrders(model.Retries)
        ReDim model.Lengths(model.Margin)
        ReDim model.Starts(model.Spread)
        ReDim model.Sums(model.Radius)
        ReDim model.Ends(model.Gap)
        ReDim model.Variances(model.Phase)
        ReDim model.Sizes(model.Slope)
        ReDim model.Codes(model.Bias)
        ReDim model.Ranges(model.Rate)
        ReDim model.Signs(model.Epoch)
        ReDim model.Quotas(model.Revision)
        ReDim model.Shifts(model.Build)
    End Sub

    ''' <summary>
    ''' Solves the network the model holds: arcs 1 to Rows from ArmSizes to GroupIndexes with costs
    ''' Matrix and capacities Thresholds, nodes 1 to Level needing Counts (minus a node's supply).
    ''' Pattern(arc) is then its flow; model.Groups 0 tells that no flow meets the needs.
    ''' </summary>
    Public Sub SolveNetwork(ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm)
        Dim k As Integer
        ' This must run first, because every later step walks arcs through the per-node lists it
        ' builds.
        BuildAdjacencyLists(model)
        ' Scores is the working reduced cost: it starts from the given costs and changes as node
        ' prices move, while Matrix keeps the original costs.
        For k = 1 To model.Rows
            model.Scores(k) = model.Matrix(k)
        Next k
        ' Cycles 0 makes SolveNetworkFlow run its full setup: capacity tightening, a starting flow
        ' and the balanced-arc lists.
        model.Cycles = 0
        ' Corrections keeps the original capacities, because Thresholds becomes each arc's
        ' remaining capacity once flow is placed.
        For k = 1 To model.Rows
            model.Corrections(k) = model.Thresholds(k)
        Next k
        SolveNetworkFlow(model, panel)
    End Sub

    ''' <summary>
    ''' The minimum-cost flow of a network of nodeCount nodes: arcs 1 to arcCount from tails to
    ''' heads with costs and capacities (below 0 for no limit), supplies(node) sent from a node
    ''' (below 0 taken in), solved by SolveNetwork in whole units. The costs go to the solver as
    ''' they are where all are whole numbers, else scaled so the largest is a million. flows(arc)
    ''' gets each arc's flow; False where no flow meets the supplies.
    ''' </summary>
    Public Function SolveMinimumCostFlow(ByVal nodeCount As Integer, ByVal arcCount As Integer, ByVal tails() As Integer, ByVal heads() As Integer, ByVal costs() As Double, ByVal capacities() As Double, ByVal supplies() As Double, ByRef flows() As Double, ByVal panel As FENBEFEN.PanelFrm) As Boolean
        Dim model As StudyData.ModelSettings
        Dim k As Integer
        ' unlimited starts at 1 and grows by every finite capacity and every supply's size, and it
        ' becomes the capacity of any arc with no limit. Capacities 3 and 5 with supplies 4 and -4
        ' give 1 + 8 + 8 = 17.
        Dim largest As Double = 0, unlimited As Double = 1
        For k = 1 To arcCount
            largest = Math.Max(largest, Math.Abs(costs(k)))
            If capacities(k) > 0 Then unlimited += capacities(k)
        Next k
        For k = 1 To nodeCount
            unlimited += Math.Abs(supplies(k))
        Next k
        Dim scale As Double = 1
        ' A fractional cost, or one above a million, switches to scaling. Costs 0.5 and 2 give
        ' largest 2, scale 500000 and integer costs 250000 and 1000000. When every cost is 0 the
        ' Any test is False, so largest is never used as a divisor.
        If largest > 1000000.0# OrElse Enumerable.Range(1, arcCount).Any(Function(a) costs(a) <> Math.Round(costs(a))) Then scale = 1000000.0# / largest
        ' Level and Rows must be set before SizeNetwork sizes the arrays from them.
        model.Level = nodeCount
        model.Rows = arcCount
        SizeNetwork(model)
        ' Caps unlimited at a quarter of Columns, about 134 million, so that sums of such
        ' capacities stay below Columns for up to four arcs.
        unlimited = Math.Min(unlimited, model.Columns / 4)
        For k = 1 To arcCount
            model.ArmSizes(k) = tails(k)
            model.GroupIndexes(k) = heads(k)
            ' Costs are rounded after scaling, so cost differences below one scaled unit are lost.
            model.Matrix(k) = CInt(Math.Round(costs(k) * scale))
            ' A negative capacity means no limit and takes unlimited; every other capacity is
            ' rounded to whole units.
            model.Thresholds(k) = CInt(If(capacities(k) < 0, unlimited, Math.Round(capacities(k))))
        Next k
        For k = 1 To nodeCount
            ' Counts holds the need, so a supply of 4 is stored as -4.
            model.Counts(k) = -CInt(Math.Round(supplies(k)))
        Next k
        SolveNetwork(model, panel)
        ' flows is reallocated here with bounds 0 to arcCount, whatever the caller passed in.
        ReDim flows(arcCount)
        For k = 1 To arcCount
            flows(k) = model.Pattern(k)
        Next k
        ' Groups is 1 from SizeNetwork and becomes 0 only when the solver finds the needs cannot
        ' be met.
        Return model.Groups <> 0
    End Function

    ''' <summary>
    ''' Links arcs into singly linked lists per node, in increasing arc number. Weights(node) is the
    ''' node's first outgoing arc and Ranks(arc) the next arc with the same tail; Orders(node) is
    ''' its first incoming arc and SequenceOrders(arc) the next arc with the same head; 0 ends a
    ''' list. Shifts and Quotas hold the current last outgoing and incoming arc, so each append is
    ''' one step. Arcs 2 and 5 leaving node 3 give Weights(3) = 2, Ranks(2) = 5, Ranks(5) = 0.
    ''' </summary>
    Public Sub BuildAdjacencyLists(ByRef model As StudyData.ModelSettings)
        Dim k, tailNode, headNode As Integer

        ' Clearing the list heads matters, because 0 is the test for an empty list below.
        For k = 1 To model.Level
            model.Orders(k) = 0
            model.Weights(k) = 0
            model.Quotas(k) = 0
            model.Shifts(k) = 0
        Next k
        For k = 1 To model.Rows
            ' An arc's next links are cleared when the arc is reached. A later arc with the same
            ' tail or head then overwrites them, so every list ends in 0.
            model.SequenceOrders(k) = 0
            model.Ranks(k) = 0
            tailNode = model.ArmSizes(k)
            headNode = model.GroupIndexes(k)
            If model.Weights(tailNode) <> 0 Then
                model.Ranks(model.Shifts(tailNode)) = k
            Else
                model.Weights(tailNode) = k
            End If
            model.Shifts(tailNode) = k
            If model.Orders(headNode) <> 0 Then
                model.SequenceOrders(model.Quotas(headNode)) = k
            Else
                model.Orders(headNode) = k
            End If
            model.Quotas(headNode) = k
        Next k
    End Sub

    ''' <summary>
    ''' Solves the network by moving node prices and flows until every node's need in Counts is
    ''' zero. Reduced costs live in Scores, remaining capacities in Thresholds and flows in Pattern;
    ''' an arc is balanced when its reduced cost is 0, and flow only moves on balanced arcs. Setup
    ''' tightens capacities, builds a starting flow and lists the balanced arcs. The main loop then
    ''' visits nodes with nonzero needs in a ring, first clearing a node alone and, when that
    ''' stalls, growing a labeled set from it.
    ''' </summary>
    Public Sub SolveNetworkFlow(ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm)
        model.Comment = StringTable.GetString(996612)
        Dim arc, targetNode, outBound, inBound, surplus, delta, flowSum, pathSurplus, stepSize, amount As Integer
        Dim feasible, scanNode, walkNode, initialSurplus, k, passEnd, arcIdx, candidateCount, balancedCount, labelCount As Integer
        Dim node, otherNode, supply, scanIndex, passCount, passNodes, nodesThisPass, sweepCount, nextArc, nextDelta As Integer
        Dim nextNode, sweep, switched, positive, lastQueued, prevArc, quitFlag, reducedCost, capIn, capOut As Integer
        Dim augFlag, arcFlow, tailNode, headNode, adjNode, flowValue, capValue, removedArc, minPassNodes, arcCost, scanThreshold As Integer

        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment)
        ProgressReporter.DoEvents()
        If model.Cycles = 0 Then
            For node = 1 To model.Level
                If node Mod 100 = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996721) & node)
                    ProgressReporter.DoEvents()
                End If
                ' Counts > 0 means the node still lacks that much inflow, and Counts < 0 means it
                ' still has that much to send out. Ranges starts at the need and Signs at its
                ' negative; the starting-flow step below adds arc capacities to both.
                supply = model.Counts(node)
                model.Ranges(node) = supply
                model.Signs(node) = -supply
                ' capOut sums the node's outgoing capacities. The test before each addition keeps
                ' the sum from passing Columns; if it would, the node is skipped and keeps its
                ' capacities as they are.
                capOut = 0
                arc = model.Weights(node)
                Do While arc > 0
                    If capOut > model.Columns - model.Thresholds(arc) Then GoTo SkipNode
                    capOut += model.Thresholds(arc)
                    arc = model.Ranks(arc)
                Loop
                ' A node with need d can take in at most capOut + d and still pass it on, so each
                ' incoming capacity is cut to inBound. A need of -5 (5 to send) with outgoing
                ' capacity 3 gives inBound -2: the supply cannot leave, so the network is
                ' infeasible.
                If capOut <= model.Columns - supply Then
                    inBound = capOut + supply
                    If inBound < 0 Then GoTo Infeasible
                    capIn = 0
                    arc = model.Orders(node)
                    Do While arc > 0
                        model.Thresholds(arc) = CInt(MathHelper.MinValue(model.Thresholds(arc), inBound))
                        If capIn > model.Columns - model.Thresholds(arc) Then GoTo SkipNode
                        capIn += model.Thresholds(arc)
                        arc = model.SequenceOrders(arc)
                    Loop
                    ' Mirror step: capIn is the already cut incoming capacity, so at most capIn -
                    ' d can leave and each outgoing capacity is cut to that. A need of 4 with
                    ' incoming capacity 3 gives outBound -1, which cannot be met.
                    If capIn <= model.Columns + supply Then
                        outBound = capIn - supply
                        If outBound < 0 Then GoTo Infeasible
                        arc = model.Weights(node)
                        Do While arc > 0
                            model.Thresholds(arc) = CInt(MathHelper.MinValue(model.Thresholds(arc), outBound))
                            arc = model.Ranks(arc)
                        Loop
                    End If
                End If
SkipNode:
            Next node

            ' Steps = 1 builds the starting flow with RefineBalancedFlow; any other value uses the
            ' price sweeps below. Bins counts that routine's list scans and starts at 0.
            If model.Steps = 1 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996758))
                ProgressReporter.DoEvents()
                model.Bins = 0
                RefineBalancedFlow(model, panel)
            Else
                ' Sweep start: every arc with a negative reduced cost is filled to capacity and
                ' every other arc left empty. Ranges(node) becomes its need, plus the capacity of
                ' outgoing arcs with reduced cost <= 0, minus the capacity of incoming arcs with
                ' reduced cost < 0. Signs(node) becomes minus the need, plus the incoming <= 0
                ' capacity, minus the outgoing < 0 capacity. A need of 2 with one outgoing arc at
                ' reduced cost 0 and capacity 3 gives Ranges 5 and Signs -2.
                For arc = 1 To model.Rows
                    If arc Mod 10000 = 0 Then
                        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996811) & arc)
                        ProgressReporter.DoEvents()
                    End If
                    model.Pattern(arc) = 0
                    If model.Scores(arc) <= 0 Then
                        arcFlow = model.Thresholds(arc)
                        tailNode = model.ArmSizes(arc)
                        headNode = model.GroupIndexes(arc)
                        model.Ranges(tailNode) += arcFlow
                        model.Signs(headNode) += arcFlow
                        If model.Scores(arc) < 0 Then
                            model.Pattern(arc) = arcFlow
                            model.Thresholds(arc) = 0
                            model.Counts(tailNode) += arcFlow
                            model.Counts(headNode) -= arcFlow
                            model.Signs(tailNode) -= arcFlow
                            model.Ranges(headNode) -= arcFlow
                        End If
                    End If
                Next arc
                ' Networks with more than ten arcs per node get two sweeps, and the rest get
                ' three; for example, 100 nodes and 1500 arcs give 2.
                If model.Rows > model.Level * 10 Then
                    sweepCount = 2
                Else
                    sweepCount = 3
                End If
                For sweep = 1 To sweepCount
                    For node = 1 To model.Level
                        If node Mod 100 = 0 Then
                            NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996846) & sweep & StringTable.GetString(996857) & node)
                            ProgressReporter.DoEvents()
                        End If
                        ' Only nodes with an unmet need move. While Ranges(node) is <= 0, the
                        ' node's price shifts one breakpoint at a time so that its outgoing
                        ' reduced costs fall and its incoming ones rise.
                        If model.Counts(node) <> 0 Then
                            If model.Ranges(node) <= 0 Then
                                ' delta is the gap to the nearest breakpoint: the smallest
                                ' positive outgoing reduced cost, or the smallest magnitude among
                                ' negative incoming ones. Outgoing costs 4 and 7 with an incoming
                                ' -2 give delta 2.
                                delta = model.Columns
                                arc = model.Weights(node)
                                Do While arc > 0
                                    arcCost = model.Scores(arc)
                                    If arcCost > 0 And arcCost < delta Then delta = arcCost
                                    arc = model.Ranks(arc)
                                Loop
                                arc = model.Orders(node)
                                Do While arc > 0
                                    arcCost = model.Scores(arc)
                                    If arcCost < 0 And arcCost > -delta Then delta = -arcCost
                                    arc = model.SequenceOrders(arc)
                                Loop
                                ' With no breakpoint, no arc can change state, so a nonzero Ranges
                                ' cannot be fixed and the network is infeasible.
                                If delta >= model.Columns Then
                                    If model.Ranges(node) <> 0 Then GoTo Infeasible
                                Else
                                    Do
                                        nextDelta = model.Columns
                                        arc = model.Weights(node)
                                        Do While arc > 0
                                            arcCost = model.Scores(arc)
                                            ' An outgoing arc at 0 is about to turn negative, so
                                            ' it is filled: its remaining capacity moves into
                                            ' Pattern and both needs change. Its flow then leaves
                                            ' Signs(node) and Ranges of its head, which keeps both
                                            ' sums true to their definitions.
                                            If arcCost = 0 Then
                                                adjNode = model.GroupIndexes(arc)
                                                arcFlow = model.Thresholds(arc)
                                                If arcFlow > 0 Then
                                                    model.Counts(node) += arcFlow
                                                    model.Counts(adjNode) -= arcFlow
                                                    model.Pattern(arc) = arcFlow
                                                    model.Thresholds(arc) = 0
                                                Else
                                                    arcFlow = model.Pattern(arc)
                                                End If
                                                model.Signs(node) -= arcFlow
                                                model.Ranges(adjNode) -= arcFlow
                                            End If
                                            ' An arc reaching 0 from above becomes balanced, so
                                            ' its remaining capacity joins Ranges(node) and Signs
                                            ' of its head. nextDelta tracks the next breakpoint
                                            ' for another round.
                                            arcCost -= delta
                                            If arcCost > 0 And arcCost < nextDelta Then
                                                nextDelta = arcCost
                                            ElseIf arcCost = 0 Then
                                                model.Ranges(node) += model.Thresholds(arc)
                                                model.Signs(model.GroupIndexes(arc)) += model.Thresholds(arc)
                                            End If
                                            model.Scores(arc) = arcCost
                                            arc = model.Ranks(arc)
                                        Loop
                                        ' Incoming arcs move the other way. One at 0 turns
                                        ' positive and is emptied, its flow going back to
                                        ' Thresholds and leaving Ranges of its tail and
                                        ' Signs(node). One rising to 0 from below adds its flow to
                                        ' Ranges(node) and to Signs of its tail.
                                        arc = model.Orders(node)
                                        Do While arc > 0
                                            arcCost = model.Scores(arc)
                                            If arcCost = 0 Then
                                                adjNode = model.ArmSizes(arc)
                                                arcFlow = model.Pattern(arc)
                                                If arcFlow > 0 Then
                                                    model.Counts(node) += arcFlow
                                                    model.Counts(adjNode) -= arcFlow
                                                    model.Thresholds(arc) = arcFlow
                                                    model.Pattern(arc) = 0
                                                Else
                                                    arcFlow = model.Thresholds(arc)
                                                End If
                                                model.Ranges(adjNode) -= arcFlow
                                                model.Signs(node) -= arcFlow
                                            End If
                                            arcCost += delta
                                            If arcCost < 0 And arcCost > -nextDelta Then
                                                nextDelta = -arcCost
                                            ElseIf arcCost = 0 Then
                                                model.Signs(model.ArmSizes(arc)) += model.Pattern(arc)
                                                model.Ranges(node) += model.Pattern(arc)
                                            End If
                                            model.Scores(arc) = arcCost
                                            arc = model.SequenceOrders(arc)
                                        Loop
                                        ' Stops once Ranges(node) turns positive or no breakpoint
                                        ' is left; otherwise the node shifts again by the next
                                        ' gap.
                                        If Not (model.Ranges(node) <= 0 And nextDelta < model.Columns) Then Exit Do
                                        delta = nextDelta
                                    Loop
                                End If
                            ElseIf model.Signs(node) <= 0 Then
                                ' Mirror case for Signs(node) <= 0: the price moves the other way.
                                ' Outgoing reduced costs rise and incoming ones fall, so outgoing
                                ' arcs leaving 0 upward are emptied and incoming arcs leaving 0
                                ' downward are filled.
                                delta = model.Columns
                                arc = model.Weights(node)
                                Do While arc > 0
                                    arcCost = model.Scores(arc)
                                    If arcCost < 0 And arcCost > -delta Then delta = -arcCost
                                    arc = model.Ranks(arc)
                                Loop
                                arc = model.Orders(node)
                                Do While arc > 0
                                    arcCost = model.Scores(arc)
                                    If arcCost > 0 And arcCost < delta Then delta = arcCost
                                    arc = model.SequenceOrders(arc)
                                Loop
                                ' With no breakpoint, a nonzero Signs cannot be fixed and the
                                ' network is infeasible.
                                If delta = model.Columns Then
                                    If model.Signs(node) <> 0 Then GoTo Infeasible
                                Else
                                    Do
                                        nextDelta = model.Columns
                                        arc = model.Weights(node)
                                        Do While arc > 0
                                            arcCost = model.Scores(arc)
                                            If arcCost = 0 Then
                                                adjNode = model.GroupIndexes(arc)
                                                arcFlow = model.Pattern(arc)
                                                If arcFlow > 0 Then
                                                    model.Counts(node) -= arcFlow
                                                    model.Counts(adjNode) += arcFlow
                                                    model.Thresholds(arc) = arcFlow
                                                    model.Pattern(arc) = 0
                                                Else
                                                    arcFlow = model.Thresholds(arc)
                                                End If
                                                model.Ranges(node) -= arcFlow
                                                model.Signs(adjNode) -= arcFlow
                                            End If
                                            arcCost += delta
                                            If arcCost < 0 And arcCost > -nextDelta Then
                                                nextDelta = -arcCost
                                            ElseIf arcCost = 0 Then
                                                model.Signs(node) += model.Pattern(arc)
                                                model.Ranges(model.GroupIndexes(arc)) += model.Pattern(arc)
                                            End If
                                            model.Scores(arc) = arcCost
                                            arc = model.Ranks(arc)
                                        Loop
                                        arc = model.Orders(node)
                                        Do While arc > 0
                                            arcCost = model.Scores(arc)
                                            If arcCost = 0 Then
                                                adjNode = model.ArmSizes(arc)
                                                arcFlow = model.Thresholds(arc)
                                                If arcFlow > 0 Then
                                                    model.Counts(node) -= arcFlow
                                                    model.Counts(adjNode) += arcFlow
                                                    model.Pattern(arc) = arcFlow
                                                    model.Thresholds(arc) = 0
                                                Else
                                                    arcFlow = model.Pattern(arc)
                                                End If
                                                model.Signs(adjNode) -= arcFlow
                                                model.Ranges(node) -= arcFlow
                                            End If
                                            arcCost -= delta
                                            If arcCost > 0 And arcCost < nextDelta Then
                                                nextDelta = arcCost
                                            ElseIf arcCost = 0 Then
                                                model.Ranges(model.ArmSizes(arc)) += model.Thresholds(arc)
                                                model.Signs(node) += model.Thresholds(arc)
                                            End If
                                            model.Scores(arc) = arcCost
                                            arc = model.SequenceOrders(arc)
                                        Loop
                                        If Not (model.Signs(node) <= 0 And nextDelta < model.Columns) Then Exit Do
                                        delta = nextDelta
                                    Loop
                                End If
                            End If
                        End If
                    Next node
                Next sweep
            End If

            ' Balanced-arc lists for the main loop. Bounds(node) heads the arcs at reduced cost 0
            ' leaving the node, linked through Indexes; Totals(node) heads those entering it,
            ' linked through Margins. 0 ends a list, and -1 marks an arc absent from that list, so
            ' each insertion can test membership in one step. Arcs whose reduced cost later leaves
            ' 0 may stay listed until a scan drops them.
            For k = 1 To model.Level
                If k Mod 100 = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996894) & k)
                    ProgressReporter.DoEvents()
                End If
                model.Bounds(k) = 0
                model.Totals(k) = 0
            Next k
            For k = 1 To model.Rows
                If k Mod 10000 = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(996949) & k)
                    ProgressReporter.DoEvents()
                End If
                model.Margins(k) = -1
                model.Indexes(k) = -1
                If model.Scores(k) = 0 Then
                    ' Each arc is pushed at the front, so every list runs from the highest arc
                    ' number down.
                    model.Indexes(k) = model.Bounds(model.ArmSizes(k))
                    model.Bounds(model.ArmSizes(k)) = k
                    model.Margins(k) = model.Totals(model.GroupIndexes(k))
                    model.Totals(model.GroupIndexes(k)) = k
                End If
            Next k
        End If

        ' Main-loop state: feasible stays -1 until a group price move finds no breakpoint.
        ' BatchSize counts node visits, Restarts group searches, Pivot group price moves and
        ' ChunkSize path pushes. Masks marks labeled nodes and Flags scanned ones; both are
        ' cleared between searches through the Lengths list of labeled nodes.
        feasible = -1
        model.BatchSize = 0
        model.Restarts = 0
        model.ChunkSize = 0
        model.Pivot = 0
        passCount = 0
        passNodes = model.Level
        nodesThisPass = 0
        augFlag = 0
        For k = 1 To model.Level
            model.Masks(k) = 0
            model.Flags(k) = 0
        Next k
        labelCount = 0
        ' These decide when a group search pushes flow instead of moving prices: when the last
        ' pass touched fewer than 10 nodes, or when the search has scanned more than Level / 15
        ' nodes while the last pass touched fewer. With 300 nodes, scanThreshold is 20.
        minPassNodes = 10
        scanThreshold = CInt(Int(model.Level / 15.0#))
        ' Sums links the nodes still to visit into a ring, where Sums(node) is the next node and 0
        ' means outside the ring. All nodes start in it, 1, 2, ..., Level and back to 1, and node
        ' starts at Level so that the first visit is node 1.
        For node = 1 To model.Level - 1
            model.Sums(node) = node + 1
        Next node
        model.Sums(model.Level) = 1
        node = model.Level
        ' passEnd is the node whose visit closes a pass over the ring; passNodes then keeps how
        ' many nodes needed work in that pass.
        passEnd = model.Level
        model.Comment = StringTable.GetString(997002)
        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment)
        ProgressReporter.DoEvents()

MainLoop:
        Do
            ' lastQueued is the node visited just before this one. A node inserted after
            ' lastQueued therefore lands just ahead of the current node and is reached at the end
            ' of the round.
            lastQueued = node
            node = model.Sums(node)
            surplus = model.Counts(node)
            If node = passEnd Then
                passNodes = nodesThisPass
                nodesThisPass = 0
                passEnd = lastQueued
                passCount += 1
            End If
            ' A node with no unmet need leaves the ring. When it is the last node in the ring,
            ' every need is met and the solve ends.
            If surplus = 0 Then
                nextNode = model.Sums(node)
                If node = nextNode Then Return
                model.Sums(lastQueued) = nextNode
                model.Sums(node) = 0
                node = nextNode
            Else
                If surplus > 0 Then
                    positive = -1
                Else
                    positive = 0
                End If
                model.BatchSize += 1
                ' Hard stop once BatchSize passes the iteration limit, model.Degree (10000000, set
                ' by RunOptimalPartition and SizeNetwork). It returns without marking the network
                ' infeasible.
                If model.BatchSize > model.Degree Then Return
                ' Progress is noted every 100 visits at first and every 10 visits once BatchSize
                ' reaches 10000.
                If model.BatchSize < 10000 Then
                    If model.BatchSize Mod 100 = 0 Then
                        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(997107) & model.BatchSize)
                        ProgressReporter.DoEvents()
                    End If
                ElseIf model.BatchSize Mod 10 = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(997107) & model.BatchSize)
                    ProgressReporter.DoEvents()
                End If
                nodesThisPass += 1

                ' This node lacks inflow. flowSum gathers what balanced arcs could bring in right
                ' away: the flow on balanced outgoing arcs, which can be pulled back, and the free
                ' capacity of balanced incoming arcs. Ends lists those arcs, positive for outgoing
                ' and negative for incoming.
                If positive <> 0 Then
                    switched = 0
                    initialSurplus = surplus
                    flowSum = 0
                    balancedCount = 0
                    arc = model.Bounds(node)
                    Do While arc > 0
                        If model.Scores(arc) = 0 And model.Pattern(arc) > 0 Then
                            flowSum += model.Pattern(arc)
                            balancedCount += 1
                            model.Ends(balancedCount) = arc
                        End If
                        arc = model.Indexes(arc)
                    Loop
                    arc = model.Totals(node)
                    Do While arc > 0
                        If model.Scores(arc) = 0 And model.Thresholds(arc) > 0 Then
                            flowSum += model.Thresholds(arc)
                            balancedCount += 1
                            model.Ends(balancedCount) = -arc
                        End If
                        arc = model.Margins(arc)
                    Loop
                    Do
                        ' More can flow in than is needed, so the price stays. quitFlag records
                        ' whether this visit has already reduced the need.
                        If flowSum > surplus Then
                            If surplus < initialSurplus Then
                                quitFlag = -1
                            Else
                                quitFlag = 0
                            End If
                            Exit Do
                        Else
                            ' Otherwise the node's price must move. delta is the gap to the
                            ' nearest breakpoint that would balance another arc: the smallest
                            ' magnitude of a negative outgoing reduced cost, or the smallest
                            ' positive incoming one.
                            delta = model.Columns
                            arc = model.Weights(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc)
                                If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                                arc = model.Ranks(arc)
                            Loop
                            arc = model.Orders(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc)
                                If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                                arc = model.SequenceOrders(arc)
                            Loop
                            ' Even all the balanced flow falls short and no breakpoint exists, so
                            ' no price can cover the need.
                            If flowSum < surplus And delta = model.Columns Then GoTo Infeasible
                            ' Before the price moves, all flow on balanced arcs is shifted toward
                            ' the node: outgoing flow is pulled back and incoming capacity filled.
                            ' Each other end is queued in the ring, since its need changed. This
                            ' has to come first, because these arcs stop being balanced once the
                            ' price moves.
                            If flowSum <> 0 Then
                                For k = 1 To balancedCount
                                    arc = model.Ends(k)
                                    If arc > 0 Then
                                        otherNode = model.GroupIndexes(arc)
                                        flowValue = model.Pattern(arc)
                                        model.Counts(otherNode) += flowValue
                                        If model.Sums(otherNode) = 0 Then
                                            model.Sums(lastQueued) = otherNode
                                            model.Sums(otherNode) = node
                                            lastQueued = otherNode
                                        End If
                                        model.Thresholds(arc) += flowValue
                                        model.Pattern(arc) = 0
                                    Else
                                        arcIdx = -arc
                                        otherNode = model.ArmSizes(arcIdx)
                                        flowValue = model.Thresholds(arcIdx)
                                        model.Counts(otherNode) += flowValue
                                        If model.Sums(otherNode) = 0 Then
                                            model.Sums(lastQueued) = otherNode
                                            model.Sums(otherNode) = node
                                            lastQueued = otherNode
                                        End If
                                        model.Pattern(arcIdx) += flowValue
                                        model.Thresholds(arcIdx) = 0
                                    End If
                                Next k
                                surplus -= flowSum
                            End If
                            ' With no breakpoint left but the need covered, quitFlag becomes -1
                            ' and the neighbour pushes below are skipped.
                            If delta = model.Columns Then
                                quitFlag = -1
                                GoTo PositiveDone
                            End If
                            ' The price moves by stepSize: outgoing reduced costs rise and
                            ' incoming ones fall. Arcs landing exactly on 0 form the new Ends
                            ' list, and their movable amounts, outgoing flow or incoming free
                            ' capacity, form the new flowSum. delta is recomputed as the next gap.
                            balancedCount = 0
                            switched = -1
                            stepSize = delta
                            delta = model.Columns
                            flowSum = 0
                            arc = model.Weights(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc) + stepSize
                                model.Scores(arc) = reducedCost
                                If reducedCost = 0 Then
                                    balancedCount += 1
                                    model.Ends(balancedCount) = arc
                                    flowSum += model.Pattern(arc)
                                End If
                                If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                                arc = model.Ranks(arc)
                            Loop
                            arc = model.Orders(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc) - stepSize
                                model.Scores(arc) = reducedCost
                                If reducedCost = 0 Then
                                    balancedCount += 1
                                    model.Ends(balancedCount) = -arc
                                    flowSum += model.Thresholds(arc)
                                End If
                                If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                                arc = model.SequenceOrders(arc)
                            Loop
                        End If
                    Loop
                    ' Settles the remaining need against balanced neighbours that have flow to
                    ' send. Each push is the least of the need, the neighbour's excess and what
                    ' the arc can move: a need of 5, a neighbour at -3 and an arc flow of 4 give a
                    ' push of 3.
                    For k = 1 To balancedCount
                        arc = model.Ends(k)
                        If arc > 0 Then
                            otherNode = model.GroupIndexes(arc)
                            flowValue = model.Counts(otherNode)
                            If flowValue < 0 Then
                                quitFlag = -1
                                capValue = model.Pattern(arc)
                                amount = CInt(MathHelper.MinValue(surplus, -flowValue))
                                amount = CInt(MathHelper.MinValue(amount, capValue))
                                surplus -= amount
                                model.Counts(otherNode) = flowValue + amount
                                If model.Sums(otherNode) = 0 Then
                                    model.Sums(lastQueued) = otherNode
                                    model.Sums(otherNode) = node
                                    lastQueued = otherNode
                                End If
                                model.Pattern(arc) = capValue - amount
                                model.Thresholds(arc) += amount
                                If surplus = 0 Then Exit For
                            End If
                        Else
                            arcIdx = -arc
                            otherNode = model.ArmSizes(arcIdx)
                            flowValue = model.Counts(otherNode)
                            If flowValue < 0 Then
                                quitFlag = -1
                                capValue = model.Thresholds(arcIdx)
                                amount = CInt(MathHelper.MinValue(surplus, -flowValue))
                                amount = CInt(MathHelper.MinValue(amount, capValue))
                                surplus -= amount
                                model.Counts(otherNode) = flowValue + amount
                                If model.Sums(otherNode) = 0 Then
                                    model.Sums(lastQueued) = otherNode
                                    model.Sums(otherNode) = node
                                    lastQueued = otherNode
                                End If
                                model.Pattern(arcIdx) += amount
                                model.Thresholds(arcIdx) = capValue - amount
                                If surplus = 0 Then Exit For
                            End If
                        End If
                    Next k
' The leftover need is stored. After a price move the node's own balanced lists are stale, so they
' are emptied, every arc marked -1, and rebuilt from the arcs now at 0. Each of those arcs also
' joins its other end's list unless it is already there.
PositiveDone:
                    model.Counts(node) = surplus
                    If switched <> 0 Then
                        arc = model.Bounds(node)
                        model.Bounds(node) = 0
                        Do While arc > 0
                            nextArc = model.Indexes(arc)
                            model.Indexes(arc) = -1
                            arc = nextArc
                        Loop
                        arc = model.Totals(node)
                        model.Totals(node) = 0
                        Do While arc > 0
                            nextArc = model.Margins(arc)
                            model.Margins(arc) = -1
                            arc = nextArc
                        Loop
                        For k = 1 To balancedCount
                            arc = model.Ends(k)
                            If arc <= 0 Then arc = -arc
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(model.ArmSizes(arc))
                                model.Bounds(model.ArmSizes(arc)) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(model.GroupIndexes(arc))
                                model.Totals(model.GroupIndexes(arc)) = arc
                            End If
                        Next k
                    End If
                Else
                    ' This node has flow to send: surplus is made positive, and each step mirrors
                    ' the branch above with the roles of incoming and outgoing arcs swapped.
                    switched = 0
                    surplus = -surplus
                    initialSurplus = surplus
                    flowSum = 0
                    balancedCount = 0
                    arc = model.Totals(node)
                    Do While arc > 0
                        If model.Scores(arc) = 0 And model.Pattern(arc) > 0 Then
                            flowSum += model.Pattern(arc)
                            balancedCount += 1
                            model.Ends(balancedCount) = arc
                        End If
                        arc = model.Margins(arc)
                    Loop
                    arc = model.Bounds(node)
                    Do While arc > 0
                        If model.Scores(arc) = 0 And model.Thresholds(arc) > 0 Then
                            flowSum += model.Thresholds(arc)
                            balancedCount += 1
                            model.Ends(balancedCount) = -arc
                        End If
                        arc = model.Indexes(arc)
                    Loop
                    Do
                        ' CInt(True) is -1 in Visual Basic, so quitFlag takes the same -1 and 0
                        ' values as in the branch above.
                        If flowSum >= surplus Then
                            quitFlag = CInt(surplus < initialSurplus)
                            Exit Do
                        Else
                            delta = model.Columns
                            arc = model.Orders(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc)
                                If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                                arc = model.SequenceOrders(arc)
                            Loop
                            arc = model.Weights(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc)
                                If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                                arc = model.Ranks(arc)
                            Loop
                            If flowSum < surplus And delta = model.Columns Then GoTo Infeasible
                            If flowSum <> 0 Then
                                For k = 1 To balancedCount
                                    arc = model.Ends(k)
                                    If arc > 0 Then
                                        otherNode = model.ArmSizes(arc)
                                        flowValue = model.Pattern(arc)
                                        model.Counts(otherNode) -= flowValue
                                        If model.Sums(otherNode) = 0 Then
                                            model.Sums(lastQueued) = otherNode
                                            model.Sums(otherNode) = node
                                            lastQueued = otherNode
                                        End If
                                        model.Thresholds(arc) += flowValue
                                        model.Pattern(arc) = 0
                                    Else
                                        arcIdx = -arc
                                        otherNode = model.GroupIndexes(arcIdx)
                                        flowValue = model.Thresholds(arcIdx)
                                        model.Counts(otherNode) -= flowValue
                                        If model.Sums(otherNode) = 0 Then
                                            model.Sums(lastQueued) = otherNode
                                            model.Sums(otherNode) = node
                                            lastQueued = otherNode
                                        End If
                                        model.Pattern(arcIdx) += flowValue
                                        model.Thresholds(arcIdx) = 0
                                    End If
                                Next k
                                surplus -= flowSum
                            End If
                            If delta = model.Columns Then
                                quitFlag = -1
                                GoTo NegativeDone
                            End If
                            balancedCount = 0
                            switched = -1
                            stepSize = delta
                            delta = model.Columns
                            flowSum = 0
                            arc = model.Orders(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc) + stepSize
                                model.Scores(arc) = reducedCost
                                If reducedCost = 0 Then
                                    balancedCount += 1
                                    model.Ends(balancedCount) = arc
                                    flowSum += model.Pattern(arc)
                                End If
                                If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                                arc = model.SequenceOrders(arc)
                            Loop
                            arc = model.Weights(node)
                            Do While arc > 0
                                reducedCost = model.Scores(arc) - stepSize
                                model.Scores(arc) = reducedCost
                                If reducedCost = 0 Then
                                    balancedCount += 1
                                    model.Ends(balancedCount) = -arc
                                    flowSum += model.Thresholds(arc)
                                End If
                                If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                                arc = model.Ranks(arc)
                            Loop
                        End If
                    Loop
                    ' Settles the excess against balanced neighbours still lacking inflow. Each
                    ' push is capped by the excess, the neighbour's need and the arc's movable
                    ' amount.
                    For k = 1 To balancedCount
                        arc = model.Ends(k)
                        If arc > 0 Then
                            otherNode = model.ArmSizes(arc)
                            flowValue = model.Counts(otherNode)
                            If flowValue > 0 Then
                                quitFlag = -1
                                capValue = model.Pattern(arc)
                                amount = CInt(MathHelper.MinValue(surplus, flowValue))
                                amount = CInt(MathHelper.MinValue(amount, capValue))
                                surplus -= amount
                                model.Counts(otherNode) = flowValue - amount
                                If model.Sums(otherNode) = 0 Then
                                    model.Sums(lastQueued) = otherNode
                                    model.Sums(otherNode) = node
                                    lastQueued = otherNode
                                End If
                                model.Pattern(arc) = capValue - amount
                                model.Thresholds(arc) += amount
                                If surplus = 0 Then Exit For
                            End If
                        Else
                            arcIdx = -arc
                            otherNode = model.GroupIndexes(arcIdx)
                            flowValue = model.Counts(otherNode)
                            If flowValue > 0 Then
                                quitFlag = -1
                                capValue = model.Thresholds(arcIdx)
                                amount = CInt(MathHelper.MinValue(surplus, flowValue))
                                amount = CInt(MathHelper.MinValue(amount, capValue))
                                surplus -= amount
                                model.Counts(otherNode) = flowValue - amount
                                If model.Sums(otherNode) = 0 Then
                                    model.Sums(lastQueued) = otherNode
                                    model.Sums(otherNode) = node
                                    lastQueued = otherNode
                                End If
                                model.Pattern(arcIdx) += amount
                                model.Thresholds(arcIdx) = capValue - amount
                                If surplus = 0 Then Exit For
                            End If
                        End If
                    Next k
' The remaining excess is stored back as a negative need, and the list rebuild matches the one at
' PositiveDone.
NegativeDone:
                    model.Counts(node) = -surplus
                    If switched <> 0 Then
                        arc = model.Bounds(node)
                        model.Bounds(node) = 0
                        Do While arc > 0
                            nextArc = model.Indexes(arc)
                            model.Indexes(arc) = -1
                            arc = nextArc
                        Loop
                        arc = model.Totals(node)
                        model.Totals(node) = 0
                        Do While arc > 0
                            nextArc = model.Margins(arc)
                            model.Margins(arc) = -1
                            arc = nextArc
                        Loop
                        For k = 1 To balancedCount
                            arc = model.Ends(k)
                            If arc <= 0 Then arc = -arc
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(model.ArmSizes(arc))
                                model.Bounds(model.ArmSizes(arc)) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(model.GroupIndexes(arc))
                                model.Totals(model.GroupIndexes(arc)) = arc
                            End If
                        Next k
                    End If
                End If

                ' quitFlag stays 0 only when the visit reduced none of the need, still had a
                ' breakpoint and found no balanced neighbour with the opposite need. Only then,
                ' and after more than three passes, does a group search start.
                If quitFlag <> 0 Or passCount <= 3 Then Continue Do

                ' The group search grows a labeled set from the current node. Labels from the
                ' previous search are cleared through Lengths, the node is labeled and scanned,
                ' Starts(node) = 0 ends every path, and pathSurplus starts at its need.
                model.Restarts += 1
                If passNodes < minPassNodes Then
                    augFlag = -1
                Else
                    augFlag = 0
                End If
                For k = 1 To labelCount
                    otherNode = model.Lengths(k)
                    model.Masks(otherNode) = 0
                    model.Flags(otherNode) = 0
                Next k
                labelCount = 1
                model.Lengths(1) = node
                model.Masks(node) = -1
                model.Starts(node) = 0
                model.Flags(node) = -1
                scanIndex = 1
                pathSurplus = model.Counts(node)
                flowSum = 0
                ' The balanced arcs from the single-node attempt seed the labels. Each unlabeled
                ' neighbour records in Starts the arc that reached it, positive when that arc's
                ' flow would move and negative when its free capacity would, and flowSum adds that
                ' amount.
                For k = 1 To balancedCount
                    arc = model.Ends(k)
                    If arc > 0 Then
                        If positive <> 0 Then
                            otherNode = model.GroupIndexes(arc)
                        Else
                            otherNode = model.ArmSizes(arc)
                        End If
                        If model.Masks(otherNode) = 0 Then
                            labelCount += 1
                            model.Lengths(labelCount) = otherNode
                            model.Starts(otherNode) = arc
                            model.Masks(otherNode) = -1
                            flowSum += model.Pattern(arc)
                        End If
                    Else
                        arcIdx = -arc
                        If positive <> 0 Then
                            otherNode = model.ArmSizes(arcIdx)
                        Else
                            otherNode = model.GroupIndexes(arcIdx)
                        End If
                        If model.Masks(otherNode) = 0 Then
                            labelCount += 1
                            model.Lengths(labelCount) = otherNode
                            model.Starts(otherNode) = arc
                            model.Masks(otherNode) = -1
                            flowSum += model.Thresholds(arcIdx)
                        End If
                    End If
                Next k

                ' Scans labeled nodes in label order. Each scan labels unlabeled neighbours over
                ' balanced arcs that can move flow toward the start node, marks those with the
                ' opposite need as candidates, and drops arcs whose reduced cost has left 0 from
                ' the lists in passing.
                Do
                    scanIndex += 1
                    ' Once augFlag is -1 it stays so; otherwise it turns on when the search has
                    ' outgrown scanThreshold while the last pass was small.
                    If augFlag <> -1 Then
                        If scanIndex > scanThreshold And passNodes < scanThreshold Then
                            augFlag = -1
                        Else
                            augFlag = 0
                        End If
                    End If
                    scanNode = model.Lengths(scanIndex)
                    model.Flags(scanNode) = -1
                    candidateCount = 0
                    If positive <> 0 Then
                        ' prevArc trails arc so that a stale arc can be unlinked, either from the
                        ' list head when prevArc is 0 or from its predecessor; the unlinked arc is
                        ' marked -1.
                        prevArc = 0
                        arc = model.Bounds(scanNode)
                        Do While arc > 0
                            If model.Scores(arc) = 0 Then
                                If model.Pattern(arc) > 0 Then
                                    otherNode = model.GroupIndexes(arc)
                                    If model.Masks(otherNode) = 0 Then
                                        model.Starts(otherNode) = arc
                                        If model.Counts(otherNode) < 0 Then
                                            candidateCount += 1
                                            model.Ends(candidateCount) = otherNode
                                        End If
                                        labelCount += 1
                                        model.Lengths(labelCount) = otherNode
                                        model.Masks(otherNode) = -1
                                        flowSum += model.Pattern(arc)
                                    End If
                                End If
                                prevArc = arc
                                arc = model.Indexes(arc)
                            Else
                                removedArc = arc
                                arc = model.Indexes(arc)
                                model.Indexes(removedArc) = -1
                                If prevArc = 0 Then
                                    model.Bounds(scanNode) = arc
                                Else
                                    model.Indexes(prevArc) = arc
                                End If
                            End If
                        Loop
                        prevArc = 0
                        arc = model.Totals(scanNode)
                        Do While arc > 0
                            If model.Scores(arc) = 0 Then
                                If model.Thresholds(arc) > 0 Then
                                    otherNode = model.ArmSizes(arc)
                                    If model.Masks(otherNode) = 0 Then
                                        model.Starts(otherNode) = -arc
                                        If model.Counts(otherNode) < 0 Then
                                            candidateCount += 1
                                            model.Ends(candidateCount) = otherNode
                                        End If
                                        labelCount += 1
                                        model.Lengths(labelCount) = otherNode
                                        model.Masks(otherNode) = -1
                                        flowSum += model.Thresholds(arc)
                                    End If
                                End If
                                prevArc = arc
                                arc = model.Margins(arc)
                            Else
                                removedArc = arc
                                arc = model.Margins(arc)
                                model.Margins(removedArc) = -1
                                If prevArc = 0 Then
                                    model.Totals(scanNode) = arc
                                Else
                                    model.Margins(prevArc) = arc
                                End If
                            End If
                        Loop
                        ' The arc that labeled scanNode now lies inside the scanned set, so its
                        ' amount no longer crosses the set's boundary and is taken out of flowSum.
                        arc = model.Starts(scanNode)
                        If arc > 0 Then
                            flowSum -= model.Pattern(arc)
                        Else
                            flowSum -= model.Thresholds(-arc)
                        End If
                    Else
                        prevArc = 0
                        arc = model.Totals(scanNode)
                        Do While arc > 0
                            If model.Scores(arc) = 0 Then
                                If model.Pattern(arc) > 0 Then
                                    otherNode = model.ArmSizes(arc)
                                    If model.Masks(otherNode) = 0 Then
                                        model.Starts(otherNode) = arc
                                        If model.Counts(otherNode) > 0 Then
                                            candidateCount += 1
                                            model.Ends(candidateCount) = otherNode
                                        End If
                                        labelCount += 1
                                        model.Lengths(labelCount) = otherNode
                                        model.Masks(otherNode) = -1
                                        flowSum += model.Pattern(arc)
                                    End If
                                End If
                                prevArc = arc
                                arc = model.Margins(arc)
                            Else
                                removedArc = arc
                                arc = model.Margins(arc)
                                model.Margins(removedArc) = -1
                                If prevArc = 0 Then
                                    model.Totals(scanNode) = arc
                                Else
                                    model.Margins(prevArc) = arc
                                End If
                            End If
                        Loop
                        prevArc = 0
                        arc = model.Bounds(scanNode)
                        Do While arc > 0
                            If model.Scores(arc) = 0 Then
                                If model.Thresholds(arc) > 0 Then
                                    otherNode = model.GroupIndexes(arc)
                                    If model.Masks(otherNode) = 0 Then
                                        model.Starts(otherNode) = -arc
                                        If model.Counts(otherNode) > 0 Then
                                            candidateCount += 1
                                            model.Ends(candidateCount) = otherNode
                                        End If
                                        labelCount += 1
                                        model.Lengths(labelCount) = otherNode
                                        model.Masks(otherNode) = -1
                                        flowSum += model.Thresholds(arc)
                                    End If
                                End If
                                prevArc = arc
                                arc = model.Indexes(arc)
                            Else
                                removedArc = arc
                                arc = model.Indexes(arc)
                                model.Indexes(removedArc) = -1
                                If prevArc = 0 Then
                                    model.Bounds(scanNode) = arc
                                Else
                                    model.Indexes(prevArc) = arc
                                End If
                            End If
                        Loop
                        arc = model.Starts(scanNode)
                        If arc > 0 Then
                            flowSum -= model.Pattern(arc)
                        Else
                            flowSum -= model.Thresholds(-arc)
                        End If
                    End If
                    ' pathSurplus becomes the summed need of all scanned nodes.
                    pathSurplus += model.Counts(scanNode)
                    ' While labeled nodes remain unscanned, the search tries pushes to candidates
                    ' when it is already in push mode or when the boundary can carry the set's
                    ' whole imbalance (flowSum at least the absolute value of pathSurplus).
                    ' Otherwise the scanned set's prices move together.
                    If scanIndex < labelCount Then
                        If augFlag <> 0 Then GoTo CheckCandidates
                        If flowSum >= pathSurplus And flowSum >= -pathSurplus Then GoTo CheckCandidates
                    End If
                    ' Both routines move the prices of the scanned nodes (Flags -1) toward the
                    ' nearest boundary breakpoint, or switch the search to push mode. The first
                    ' handles a set lacking inflow, and the second a set with flow to send.
                    If positive <> 0 Then
                        AugmentPathNonNegative(pathSurplus, flowSum, labelCount, feasible, augFlag, scanIndex, node, lastQueued, model, panel)
                        model.Pivot += 1
                    Else
                        AugmentPathSigned(pathSurplus, flowSum, labelCount, feasible, augFlag, scanIndex, node, lastQueued, model, panel)
                        model.Pivot += 1
                    End If
                    ' feasible 0 means the set had no breakpoint left, so the network is
                    ' infeasible.
                    If feasible = 0 Then Exit Do
                    ' augFlag 0 after the call means the set's prices and boundary flows moved, so
                    ' the labels are stale and the ring resumes. Otherwise the set may have grown,
                    ' and candidates are collected among the newly labeled nodes.
                    If augFlag = 0 Then GoTo MainLoop
                    candidateCount = 0
                    For k = scanIndex + 1 To labelCount
                        otherNode = model.Lengths(k)
                        If positive <> 0 And model.Counts(otherNode) < 0 Then
                            candidateCount += 1
                            model.Ends(candidateCount) = otherNode
                        ElseIf positive = 0 And model.Counts(otherNode) > 0 Then
                            candidateCount += 1
                            model.Ends(candidateCount) = otherNode
                        End If
                    Next k
' For each candidate, walks Starts back from the target to the start node to find the bottleneck,
' capped by both nodes' needs, then shifts that amount along the same walk. A target excess of 2,
' path amounts 3 and 1 and a start need of 4 push 1. With no candidates, scanning goes on with the
' next labeled node.
CheckCandidates:
                    If candidateCount <> 0 Then
                        For k = 1 To candidateCount
                            model.ChunkSize += 1
                            targetNode = model.Ends(k)
                            If positive <> 0 Then
                                amount = -model.Counts(targetNode)
                                walkNode = targetNode
                                Do While walkNode <> node
                                    arc = model.Starts(walkNode)
                                    If arc > 0 Then
                                        amount = CInt(MathHelper.MinValue(amount, model.Pattern(arc)))
                                        walkNode = model.ArmSizes(arc)
                                    Else
                                        amount = CInt(MathHelper.MinValue(amount, model.Thresholds(-arc)))
                                        walkNode = model.GroupIndexes(-arc)
                                    End If
                                Loop
                                amount = CInt(MathHelper.MinValue(amount, model.Counts(node)))
                                If amount > 0 Then
                                    If model.Sums(targetNode) = 0 Then
                                        model.Sums(lastQueued) = targetNode
                                        model.Sums(targetNode) = node
                                        lastQueued = targetNode
                                    End If
                                    model.Counts(targetNode) += amount
                                    model.Counts(node) -= amount
                                    walkNode = targetNode
                                    Do While walkNode <> node
                                        arc = model.Starts(walkNode)
                                        If arc > 0 Then
                                            model.Pattern(arc) -= amount
                                            model.Thresholds(arc) += amount
                                            walkNode = model.ArmSizes(arc)
                                        Else
                                            arcIdx = -arc
                                            model.Pattern(arcIdx) += amount
                                            model.Thresholds(arcIdx) -= amount
                                            walkNode = model.GroupIndexes(arcIdx)
                                        End If
                                    Loop
                                End If
                            Else
                                amount = model.Counts(targetNode)
                                walkNode = targetNode
                                Do While walkNode <> node
                                    arc = model.Starts(walkNode)
                                    If arc > 0 Then
                                        amount = CInt(MathHelper.MinValue(amount, model.Pattern(arc)))
                                        walkNode = model.GroupIndexes(arc)
                                    Else
                                        amount = CInt(MathHelper.MinValue(amount, model.Thresholds(-arc)))
                                        walkNode = model.ArmSizes(-arc)
                                    End If
                                Loop
                                amount = CInt(MathHelper.MinValue(amount, -model.Counts(node)))
                                If amount > 0 Then
                                    If model.Sums(targetNode) = 0 Then
                                        model.Sums(lastQueued) = targetNode
                                        model.Sums(targetNode) = node
                                        lastQueued = targetNode
                                    End If
                                    model.Counts(targetNode) -= amount
                                    model.Counts(node) += amount
                                    walkNode = targetNode
                                    Do While walkNode <> node
                                        arc = model.Starts(walkNode)
                                        If arc > 0 Then
                                            model.Pattern(arc) -= amount
                                            model.Thresholds(arc) += amount
                                            walkNode = model.GroupIndexes(arc)
                                        Else
                                            arcIdx = -arc
                                            model.Pattern(arcIdx) += amount
                                            model.Thresholds(arcIdx) -= amount
                                            walkNode = model.ArmSizes(arcIdx)
                                        End If
                                    Loop
                                End If
                            End If
                            ' Once the start node is cleared, the search returns to the ring. A
                            ' target left with an unmet need means a path bottleneck was hit, so
                            ' push mode is dropped.
                            If model.Counts(node) = 0 Then GoTo MainLoop
                            If model.Counts(targetNode) <> 0 Then augFlag = 0
                        Next k
                        ' Scanning goes on only in push mode and while path pushes stay below one
                        ' eighth of all node visits.
                        If Not (augFlag <> 0 And model.BatchSize > 8 * model.ChunkSize) Then GoTo MainLoop
                    End If
                Loop
                ' Reached only when a group price move found no breakpoint; control falls through
                ' to Infeasible.
                Exit Do
            End If
        Loop
Infeasible:
        ' Callers read Groups 0 as "no flow meets the needs".
        model.Groups = 0
    End Sub

    ''' <summary>
    ''' Builds a starting flow with epsilon-scaled node labels in Lengths. An arc is usable when its
    ''' end labels and cost agree within epsilon. Nodes with flow to send push it along paths of
    ''' usable arcs, and nodes are relabeled when no usable arc is left. Bounds/Indexes list each
    ''' node's outgoing arcs with free capacity and Totals/Margins its incoming arcs carrying flow;
    ''' Variances, Sizes and Codes cache each node's best arc and its second-best value and arc. At
    ''' the end, labels are folded into the reduced costs in Scores and arcs are filled or emptied
    ''' to match.
    ''' </summary>
    Public Sub RefineBalancedFlow(ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm)
        Dim bestArc As Integer = 0, lastArc As Integer = 0, secondArc As Integer = 0
        Dim arc, bestValue, epsilon, factor, headNode, pushFlow, k, pushAmount, maxCost, minCost As Integer
        Dim value, node, activeCount, firstPass, nextNode As Integer
        Dim phase As Integer = 0
        Dim headLabel, predNode, predArc, prevArc, predLabel, lastNode, tailLabel, currentLabel, cost, newCost, arcCap, root, secondValue, tailNode, current As Integer
        Dim threshold As Integer = 0

        ' factor is the divisor applied to epsilon after each phase.
        factor = 3
        firstPass = 1
        model.Comment = model.Comment & StringTable.GetString(997130)
        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment)
        ProgressReporter.DoEvents()
        maxCost = -model.Columns
        minCost = model.Columns
        ' Every negative-cost arc starts full and every other arc empty, and the needs are
        ' adjusted to match. maxCost and minCost give the spread of costs.
        For arc = 1 To model.Rows
            If arc Mod 10000 = 0 Then
                NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(997179) & arc)
                ProgressReporter.DoEvents()
            End If
            tailNode = model.ArmSizes(arc)
            headNode = model.GroupIndexes(arc)
            cost = model.Scores(arc)
            If maxCost < cost Then maxCost = cost
            If minCost > cost Then minCost = cost
            If cost < 0 Then
                model.Counts(tailNode) += model.Thresholds(arc)
                model.Counts(headNode) -= model.Thresholds(arc)
                model.Pattern(arc) = model.Thresholds(arc)
                model.Thresholds(arc) = 0
            Else
                model.Pattern(arc) = 0
            End If
        Next arc
        ' epsilon starts at one eighth of the cost spread, and at least 1: costs from -20 to 100
        ' give Int(120 / 8) = 15.
        If maxCost - minCost >= 8 Then
            epsilon = CInt(Int((maxCost - minCost) / 8.0#))
        Else
            epsilon = 1
        End If
        ' All labels start at 0.
        For node = 1 To model.Level
            model.Lengths(node) = 0
        Next node

        Do
            phase += 1
            ' Steps is cleared in the first phase and once epsilon reaches 1. The phase loop ends
            ' after any phase that leaves Steps other than 1.
            If phase = firstPass Or epsilon = 1 Then model.Steps = 0
            activeCount = 0
            ' Each phase resets path marks, cached best arcs and second-best values, and puts all
            ' nodes into a ring through Sums, as the main loop does. Nodes still lacking inflow
            ' are collected in Ends.
            For node = 1 To model.Level
                model.Starts(node) = 0
                model.Masks(node) = 0
                model.Variances(node) = 0
                model.Sizes(node) = -model.Columns
                model.Sums(node) = node + 1
                If model.Counts(node) > 0 Then
                    activeCount += 1
                    model.Ends(activeCount) = node
                End If
            Next node
            model.Sums(model.Level) = 1
            root = 1
            lastNode = model.Level
            For k = 1 To activeCount
                If k Mod 100 = 0 Then
                    NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(997188) & k)
                    ProgressReporter.DoEvents()
                End If
                ' For each node lacking inflow, this builds its two arc lists and picks the arc
                ' with the largest neighbour value: head label + cost for outgoing arcs with flow,
                ' or tail label - cost for incoming arcs with free capacity. The node's label is
                ' set epsilon below that value.
                node = model.Ends(k)
                model.Bins += 1
                bestValue = -model.Columns
                model.Bounds(node) = 0
                arc = model.Weights(node)
                Do While arc > 0
                    If model.Thresholds(arc) > 0 Then
                        ' Appends in arc order with lastArc as the list's tail; Indexes(arc) = 0
                        ' ends the list.
                        If model.Bounds(node) = 0 Then
                            model.Bounds(node) = arc
                            model.Indexes(arc) = 0
                            lastArc = arc
                        Else
                            model.Indexes(lastArc) = arc
                            model.Indexes(arc) = 0
                            lastArc = arc
                        End If
                    End If
                    If model.Pattern(arc) > 0 Then
                        value = model.Lengths(model.GroupIndexes(arc)) + model.Scores(arc)
                        If value > bestValue Then
                            bestValue = value
                            bestArc = arc
                        End If
                    End If
                    arc = model.Ranks(arc)
                Loop
                model.Totals(node) = 0
                arc = model.Orders(node)
                Do While arc > 0
                    If model.Pattern(arc) > 0 Then
                        If model.Totals(node) = 0 Then
                            model.Totals(node) = arc
                            model.Margins(arc) = 0
                            lastArc = arc
                        Else
                            model.Margins(lastArc) = arc
                            model.Margins(arc) = 0
                            lastArc = arc
                        End If
                    End If
                    If model.Thresholds(arc) > 0 Then
                        value = model.Lengths(model.ArmSizes(arc)) - model.Scores(arc)
                        If value > bestValue Then
                            bestValue = value
                            bestArc = -arc
                        End If
                    End If
                    arc = model.SequenceOrders(arc)
                Loop
                model.Variances(node) = bestArc
                model.Lengths(node) = bestValue - epsilon
            Next k

            Do
                ' threshold is 0 in the first phase, so only nodes with flow to send start a path;
                ' other nodes drop out of the ring below.
                If model.Counts(root) < threshold Then
                    current = root
                    model.Masks(root) = -1
' ScanLoop extends a path from root through each node's cached best arc. Masks -1 marks nodes on
' the path, and Starts records the arc that reached each one.
ScanLoop:
                    model.Offset += 1
                    If model.Offset Mod 100 = 0 Then
                        NoteWriter.AppendText(panel.RichTextBox_Notes, model.Comment & StringTable.GetString(997199) & model.Offset)
                        ProgressReporter.DoEvents()
                    End If
                    currentLabel = model.Lengths(current)
                    bestArc = model.Variances(current)
                    ' With no cached arc, the node's lists are rebuilt from scratch, and the best
                    ' two arcs are found at Rescan.
                    If bestArc = 0 Then
                        model.Bounds(current) = 0
                        arc = model.Weights(current)
                        Do While arc > 0
                            If model.Thresholds(arc) > 0 Then
                                If model.Bounds(current) = 0 Then
                                    model.Bounds(current) = arc
                                    model.Indexes(arc) = 0
                                    lastArc = arc
                                Else
                                    model.Indexes(lastArc) = arc
                                    model.Indexes(arc) = 0
                                    lastArc = arc
                                End If
                            End If
                            arc = model.Ranks(arc)
                        Loop
                        model.Totals(current) = 0
                        arc = model.Orders(current)
                        Do While arc > 0
                            If model.Pattern(arc) > 0 Then
                                If model.Totals(current) = 0 Then
                                    model.Totals(current) = arc
                                    model.Margins(arc) = 0
                                    lastArc = arc
                                Else
                                    model.Margins(lastArc) = arc
                                    model.Margins(arc) = 0
                                    lastArc = arc
                                End If
                            End If
                            arc = model.SequenceOrders(arc)
                        Loop
                        GoTo Rescan
                    End If
                    ' A cached outgoing arc is still usable when it has free capacity and
                    ' current's label is at least its head label + cost. The path then moves to
                    ' the head, and a head lacking inflow ends the path there for a push. A head
                    ' already on the path would close a loop, so the search goes to Backtrack.
                    If bestArc > 0 Then
                        If model.Thresholds(bestArc) = 0 Then
                            secondValue = model.Sizes(current)
                            GoTo UseSecond
                        End If
                        headNode = model.GroupIndexes(bestArc)
                        bestValue = model.Lengths(headNode) + model.Scores(bestArc)
                        If currentLabel < bestValue Then GoTo CheckSecond
                        If model.Masks(headNode) <> 0 Then GoTo Backtrack
                        current = headNode
                        model.Starts(current) = bestArc
                        model.Masks(current) = -1
                        If model.Counts(current) <= 0 Then GoTo ScanLoop
                        GoTo Augment
                    End If
                    ' A negative cache entry is an incoming arc used backwards. It is usable when
                    ' it carries flow and current's label is at least its tail label - cost.
                    bestArc = -bestArc
                    If model.Pattern(bestArc) = 0 Then
                        secondValue = model.Sizes(current)
                        GoTo UseSecond
                    End If
                    tailNode = model.ArmSizes(bestArc)
                    bestValue = model.Lengths(tailNode) - model.Scores(bestArc)
                    If currentLabel >= bestValue Then
                        If model.Masks(tailNode) <> 0 Then GoTo Backtrack
                        current = tailNode
                        model.Starts(current) = -bestArc
                        model.Masks(current) = -1
                        If model.Counts(current) <= 0 Then GoTo ScanLoop
                        GoTo Augment
                    End If
' The cached arc failed. If its value is still no more than the cached second-best value it stays
' the best choice; otherwise the second arc is tried.
CheckSecond:
                    secondValue = model.Sizes(current)
                    If bestValue <= secondValue Then GoTo Advance
' The cached second arc is promoted when it is still usable and its value still equals the cached
' one, and its cache slot is then cleared to -Columns. Otherwise the search falls to Rescan.
UseSecond:
                    If secondValue > -model.Columns Then
                        bestArc = model.Codes(current)
                        If bestArc > 0 Then
                            If model.Thresholds(bestArc) = 0 Then GoTo Rescan
                            bestValue = model.Lengths(model.GroupIndexes(bestArc)) + model.Scores(bestArc)
                        Else
                            If model.Pattern(-bestArc) = 0 Then GoTo Rescan
                            bestValue = model.Lengths(model.ArmSizes(-bestArc)) - model.Scores(-bestArc)
                        End If
                        If bestValue = secondValue Then
                            model.Sizes(current) = -model.Columns
                            model.Variances(current) = bestArc
                            GoTo Advance
                        End If
                    End If
' Rescan finds the smallest and second smallest values over current's free outgoing arcs (head
' label + cost) and flow-carrying incoming arcs (tail label - cost), caching both arcs and the
' second value. Values 3, 1 and 4 give a best of 1 and a second of 3.
Rescan:
                    model.Bins += 1
                    bestValue = model.Columns
                    secondValue = model.Columns
                    arc = model.Bounds(current)
                    Do While arc > 0
                        value = model.Lengths(model.GroupIndexes(arc)) + model.Scores(arc)
                        If value < secondValue Then
                            If value < bestValue Then
                                secondValue = bestValue
                                bestValue = value
                                secondArc = bestArc
                                bestArc = arc
                            Else
                                secondValue = value
                                secondArc = arc
                            End If
                        End If
                        arc = model.Indexes(arc)
                    Loop
                    arc = model.Totals(current)
                    Do While arc > 0
                        value = model.Lengths(model.ArmSizes(arc)) - model.Scores(arc)
                        If value < secondValue Then
                            If value < bestValue Then
                                secondValue = bestValue
                                bestValue = value
                                secondArc = bestArc
                                bestArc = -arc
                            Else
                                secondValue = value
                                secondArc = -arc
                            End If
                        End If
                        arc = model.Margins(arc)
                    Loop
                    model.Sizes(current) = secondValue
                    model.Codes(current) = secondArc
                    model.Variances(current) = bestArc
' At the root, the label becomes the best value + epsilon and the ring moves on. An old label that
' had reached Columns means no usable arc could be found, so Groups is set to 0.
Advance:
                    If current = root Then
                        model.Lengths(current) = bestValue + epsilon
                        If currentLabel >= model.Columns Then model.Groups = 0
                        model.Masks(root) = 0
                        lastNode = root
                        root = model.Sums(root)
                        Continue Do
                    End If
                    ' predLabel is the label current needs for the arc that reached it to stay
                    ' usable. If predLabel exceeds the best value, current is relabeled to at most
                    ' best + epsilon, never above predLabel, and the path extends along the best
                    ' arc. Best 10, epsilon 3 and predLabel 12 give a label of 12; a predLabel of
                    ' 20 gives 13.
                    predArc = model.Starts(current)
                    If predArc > 0 Then
                        predNode = model.ArmSizes(predArc)
                        predLabel = model.Lengths(predNode) - model.Scores(predArc)
                    Else
                        predNode = model.GroupIndexes(-predArc)
                        predLabel = model.Lengths(predNode) + model.Scores(-predArc)
                    End If
                    If predLabel > bestValue Then
                        If predLabel >= bestValue + epsilon Then
                            model.Lengths(current) = bestValue + epsilon
                        Else
                            model.Lengths(current) = predLabel
                        End If
                        If bestArc > 0 Then
                            headNode = model.GroupIndexes(bestArc)
                            If model.Masks(headNode) <> 0 Then GoTo Backtrack
                            current = headNode
                        Else
                            tailNode = model.ArmSizes(-bestArc)
                            If model.Masks(tailNode) <> 0 Then GoTo Backtrack
                            current = tailNode
                        End If
                        model.Starts(current) = bestArc
                        model.Masks(current) = -1
                        If model.Counts(current) > 0 Then GoTo Augment
                        ProgressReporter.DoEvents()
                        GoTo ScanLoop
                    End If
                    ' Otherwise current is relabeled to best + epsilon, taken off the path, and
                    ' the path retreats to its predecessor. The retreat arc's value is then
                    ' checked against the predecessor's cached second-best at CheckSecond.
                    model.Lengths(current) = bestValue + epsilon
                    model.Masks(current) = 0
                    current = predNode
                    ' Unless the predecessor is the root, a best value within epsilon of current's
                    ' old label sends the search straight to Augment.
                    If predNode <> root AndAlso bestValue <= currentLabel + epsilon Then GoTo Augment
                    currentLabel = model.Lengths(current)
                    bestArc = predArc
                    If predArc > 0 Then
                        bestValue = bestValue + epsilon + model.Scores(predArc)
                        GoTo CheckSecond
                    End If
                    bestValue = bestValue + epsilon - model.Scores(-predArc)
                    GoTo CheckSecond
' Backtrack clears path marks from current back toward the root while each step still fits its
' predecessor's label exactly (predecessor label = node label plus or minus cost, plus epsilon).
' Reaching the root leads to Augment. At the first misfit predecessor, its best two arcs are
' recomputed, its label is set to best + epsilon, and the path is cut back to that predecessor's
' own predecessor; if that is the root, the ring moves on.
Backtrack:
                    node = current
                    Do
                        If node = root Then GoTo Augment
                        model.Masks(node) = 0
                        predArc = model.Starts(node)
                        If predArc > 0 Then
                            predNode = model.ArmSizes(predArc)
                            If model.Lengths(predNode) <> model.Lengths(node) + model.Scores(predArc) + epsilon Then Exit Do
                            node = predNode
                        Else
                            predNode = model.GroupIndexes(-predArc)
                            If model.Lengths(predNode) <> model.Lengths(node) - model.Scores(-predArc) + epsilon Then Exit Do
                            node = predNode
                        End If
                    Loop
                    model.Bins += 1
                    bestValue = model.Columns
                    secondValue = model.Columns
                    arc = model.Bounds(predNode)
                    Do While arc > 0
                        value = model.Lengths(model.GroupIndexes(arc)) + model.Scores(arc)
                        If value < secondValue Then
                            If value < bestValue Then
                                secondValue = bestValue
                                bestValue = value
                                secondArc = bestArc
                                bestArc = arc
                            Else
                                secondValue = value
                                secondArc = arc
                            End If
                        End If
                        arc = model.Indexes(arc)
                    Loop
                    arc = model.Totals(predNode)
                    Do While arc > 0
                        value = model.Lengths(model.ArmSizes(arc)) - model.Scores(arc)
                        If value < secondValue Then
                            If value < bestValue Then
                                secondValue = bestValue
                                bestValue = value
                                secondArc = bestArc
                                bestArc = -arc
                            Else
                                secondValue = value
                                secondArc = -arc
                            End If
                        End If
                        arc = model.Margins(arc)
                    Loop
                    model.Sizes(predNode) = secondValue
                    model.Codes(predNode) = secondArc
                    model.Variances(predNode) = bestArc
                    model.Lengths(predNode) = bestValue + epsilon
                    If predNode = root Then
                        lastNode = root
                        model.Masks(root) = 0
                        root = model.Sums(root)
                        Continue Do
                    End If
                    model.Masks(predNode) = 0
                    predArc = model.Starts(predNode)
                    If predArc > 0 Then
                        current = model.ArmSizes(predArc)
                    Else
                        current = model.GroupIndexes(-predArc)
                    End If
                    If current = root Then
                        lastNode = root
                        model.Masks(root) = 0
                        root = model.Sums(root)
                        Continue Do
                    End If
' Augment pushes from root along the cached best arcs in Variances as far as current. The amount
' is the root's excess, cut by each arc's free capacity or flow, and by current's need when
' current lacks inflow: excess 5, arc amounts 4 and 2 and a need of 3 push 2.
Augment:
                    pushAmount = -model.Counts(root)
                    node = root
                    Do
                        bestArc = model.Variances(node)
                        model.Masks(node) = 0
                        If bestArc > 0 Then
                            node = model.GroupIndexes(bestArc)
                            If pushAmount > model.Thresholds(bestArc) Then pushAmount = model.Thresholds(bestArc)
                        Else
                            node = model.ArmSizes(-bestArc)
                            If pushAmount > model.Pattern(-bestArc) Then pushAmount = model.Pattern(-bestArc)
                        End If
                    Loop While node <> current
                    model.Masks(current) = 0
                    If model.Counts(current) > 0 AndAlso pushAmount > model.Counts(current) Then pushAmount = model.Counts(current)
                    ' The second walk applies the push. An arc gaining flow for the first time
                    ' joins its head's incoming list and may become the head's second best. An arc
                    ' losing all its free capacity is unlinked from its tail's outgoing list by a
                    ' linear search. Reverse arcs are handled as the mirror image.
                    node = root
                    Do
                        bestArc = model.Variances(node)
                        If bestArc > 0 Then
                            headNode = model.GroupIndexes(bestArc)
                            If model.Pattern(bestArc) = 0 Then
                                model.Margins(bestArc) = model.Totals(headNode)
                                model.Totals(headNode) = bestArc
                                value = model.Lengths(node) - model.Scores(bestArc)
                                If model.Sizes(headNode) > value Then
                                    model.Sizes(headNode) = value
                                    model.Codes(headNode) = -bestArc
                                End If
                            End If
                            model.Pattern(bestArc) += pushAmount
                            model.Thresholds(bestArc) -= pushAmount
                            If model.Thresholds(bestArc) = 0 Then
                                arc = model.Bounds(node)
                                If arc = bestArc Then
                                    model.Bounds(node) = model.Indexes(arc)
                                Else
                                    prevArc = arc
                                    arc = model.Indexes(arc)
                                    Do While arc > 0
                                        If arc = bestArc Then
                                            model.Indexes(prevArc) = model.Indexes(arc)
                                            Exit Do
                                        End If
                                        prevArc = arc
                                        arc = model.Indexes(arc)
                                    Loop
                                End If
                            End If
                            node = headNode
                        Else
                            bestArc = -bestArc
                            tailNode = model.ArmSizes(bestArc)
                            If model.Thresholds(bestArc) = 0 Then
                                model.Indexes(bestArc) = model.Bounds(tailNode)
                                model.Bounds(tailNode) = bestArc
                                value = model.Lengths(node) + model.Scores(bestArc)
                                If model.Sizes(tailNode) > value Then
                                    model.Sizes(tailNode) = value
                                    model.Codes(tailNode) = bestArc
                                End If
                            End If
                            model.Thresholds(bestArc) += pushAmount
                            model.Pattern(bestArc) -= pushAmount
                            If model.Pattern(bestArc) = 0 Then
                                arc = model.Totals(node)
                                If arc = bestArc Then
                                    model.Totals(node) = model.Margins(arc)
                                Else
                                    prevArc = arc
                                    arc = model.Margins(arc)
                                    Do While arc > 0
                                        If arc = bestArc Then
                                            model.Margins(prevArc) = model.Margins(arc)
                                            Exit Do
                                        End If
                                        prevArc = arc
                                        arc = model.Margins(arc)
                                    Loop
                                End If
                            End If
                            node = tailNode
                        End If
                    Loop While node <> current
                    ' If current now has flow to send and is outside the ring, it is inserted:
                    ' right after root when its label is at least the next node's label, otherwise
                    ' at the end of the round, just before root.
                    model.Counts(current) -= pushAmount
                    model.Counts(root) += pushAmount
                    If model.Counts(current) < threshold AndAlso model.Sums(current) = 0 Then
                        nextNode = model.Sums(root)
                        If model.Lengths(current) >= model.Lengths(nextNode) And Not (root = nextNode) Then
                            model.Sums(root) = current
                            model.Sums(current) = nextNode
                        Else
                            model.Sums(lastNode) = current
                            model.Sums(current) = root
                            lastNode = current
                        End If
                    End If
                    ' A root still holding excess stays in the ring and the search moves on to the
                    ' next node; any other root falls through and is removed.
                    If model.Counts(root) < threshold Then
                        lastNode = root
                        root = model.Sums(root)
                        Continue Do
                    End If
                End If
                ' Removes root from the ring. When it was the only node left, the phase ends.
                nextNode = model.Sums(root)
                If root = nextNode Then Exit Do
                model.Sums(root) = 0
                model.Sums(lastNode) = nextNode
                root = nextNode
            Loop

            ' epsilon is divided by 3 and floored, never below 1, so 15 becomes 5 and then 1.
            ' threshold follows it, and is 0 once epsilon is 1.
            epsilon = CInt(Int(epsilon / factor))
            If epsilon < 1 Then epsilon = 1
            threshold = CInt(Int(threshold / factor))
            If epsilon = 1 Then threshold = 0
            ' A further phase starts only while Steps is still 1. Before it, each arc breaking the
            ' epsilon rule is either filled (tail label above head label + cost + epsilon) or
            ' emptied (tail label below head label + cost - epsilon).
            If model.Steps <> 1 Then Exit Do
            For arc = 1 To model.Rows
                tailNode = model.ArmSizes(arc)
                headNode = model.GroupIndexes(arc)
                tailLabel = model.Lengths(tailNode)
                headLabel = model.Lengths(headNode)
                If tailLabel > headLabel + epsilon + model.Scores(arc) Then
                    arcCap = model.Thresholds(arc)
                    If arcCap > 0 Then
                        model.Counts(tailNode) += arcCap
                        model.Counts(headNode) -= arcCap
                        model.Pattern(arc) += arcCap
                        model.Thresholds(arc) = 0
                    End If
                ElseIf tailLabel < headLabel - epsilon + model.Scores(arc) Then
                    pushFlow = model.Pattern(arc)
                    If pushFlow > 0 Then
                        model.Counts(tailNode) -= pushFlow
                        model.Counts(headNode) += pushFlow
                        model.Pattern(arc) = 0
                        model.Thresholds(arc) += pushFlow
                    End If
                End If
            Next arc
        Loop

        ' Each arc's reduced cost becomes cost + head label - tail label, and the arc is filled
        ' when that is negative and emptied when it is positive, so the flows agree with the new
        ' Scores used by SolveNetworkFlow. Cost 5 with head label 3 and tail label 10 gives -2, so
        ' that arc is filled.
        model.Steps = 1
        For arc = 1 To model.Rows
            tailNode = model.ArmSizes(arc)
            headNode = model.GroupIndexes(arc)
            newCost = model.Scores(arc) + model.Lengths(headNode) - model.Lengths(tailNode)
            If newCost < 0 Then
                arcCap = model.Thresholds(arc)
                If arcCap > 0 Then
                    model.Counts(tailNode) += arcCap
                    model.Counts(headNode) -= arcCap
                    model.Pattern(arc) += arcCap
                    model.Thresholds(arc) = 0
                End If
            ElseIf newCost > 0 Then
                pushFlow = model.Pattern(arc)
                If pushFlow > 0 Then
                    model.Counts(tailNode) -= pushFlow
                    model.Counts(headNode) += pushFlow
                    model.Pattern(arc) = 0
                    model.Thresholds(arc) += pushFlow
                End If
            End If
            model.Scores(arc) = newCost
        Next arc
    End Sub

    ''' <summary>
    ''' Moves the prices of the scanned set (Flags nonzero) grown from a start node lacking inflow,
    ''' or tells the caller to push instead. It gathers the arcs crossing the set's boundary, sums
    ''' in extra the movable amount of balanced crossing arcs not yet counted in flowSum, and finds
    ''' delta, the gap to the nearest boundary breakpoint. If augFlag is 0 and the set can already
    ''' be fed it sets augFlag -1 and returns; with no breakpoint it sets feasible 0. The caller's
    ''' labeling state is read and changed through the ByRef arguments.
    ''' </summary>
    Public Sub AugmentPathNonNegative(ByRef pathSurplus As Integer, ByRef flowSum As Integer, ByRef labelCount As Integer, ByRef feasible As Integer, ByRef augFlag As Integer, ByRef scanIndex As Integer, ByRef node As Integer, ByRef lastQueued As Integer, ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm)
        Dim arc As Integer
        Dim delta As Integer = model.Columns
        Dim extra As Integer = 0
        Dim k, walkNode, zeroCount, scanNode, endNode As Integer
        Dim listCount As Integer = 0
        Dim reducedCost As Integer
        Dim oldCost, arcFlow, endpoint As Integer

        ' Boundary arcs are found from whichever side is cheaper: from the scanned nodes when they
        ' are at most half the graph, otherwise from the unscanned ones. Either way, Ends stores
        ' arcs leaving the set as positive and arcs entering it as negative.
        If scanIndex <= model.Level / 2.0# Then
            For k = 1 To scanIndex
                scanNode = model.Lengths(k)
                arc = model.Weights(scanNode)
                Do While arc > 0
                    endNode = model.GroupIndexes(arc)
                    If model.Flags(endNode) = 0 Then
                        listCount += 1
                        model.Ends(listCount) = arc
                        reducedCost = model.Scores(arc)
                        ' A balanced arc that is not the tree arc of its outer end adds its
                        ' movable amount to extra; the tree arc's amount was already counted while
                        ' labeling.
                        If reducedCost = 0 And Not (model.Starts(endNode) = arc) Then extra += model.Pattern(arc)
                        If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                    End If
                    arc = model.Ranks(arc)
                Loop
                arc = model.Orders(scanNode)
                Do While arc > 0
                    endNode = model.ArmSizes(arc)
                    If model.Flags(endNode) = 0 Then
                        listCount += 1
                        model.Ends(listCount) = -arc
                        reducedCost = model.Scores(arc)
                        If reducedCost = 0 And Not (model.Starts(endNode) = -arc) Then extra += model.Thresholds(arc)
                        If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                    End If
                    arc = model.SequenceOrders(arc)
                Loop
            Next k
        Else
            For scanNode = 1 To model.Level
                If model.Flags(scanNode) = 0 Then
                    arc = model.Orders(scanNode)
                    Do While arc > 0
                        endNode = model.ArmSizes(arc)
                        If model.Flags(endNode) <> 0 Then
                            listCount += 1
                            model.Ends(listCount) = arc
                            reducedCost = model.Scores(arc)
                            If reducedCost = 0 And Not (model.Starts(scanNode) = arc) Then extra += model.Pattern(arc)
                            If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                        End If
                        arc = model.SequenceOrders(arc)
                    Loop
                    arc = model.Weights(scanNode)
                    Do While arc > 0
                        endNode = model.GroupIndexes(arc)
                        If model.Flags(endNode) <> 0 Then
                            listCount += 1
                            model.Ends(listCount) = -arc
                            reducedCost = model.Scores(arc)
                            If reducedCost = 0 And Not (model.Starts(scanNode) = -arc) Then extra += model.Thresholds(arc)
                            If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                        End If
                        arc = model.Ranks(arc)
                    Loop
                End If
            Next scanNode
        End If

        If augFlag = 0 And flowSum + extra >= pathSurplus Then
            augFlag = -1
            Return
        End If
        flowSum += extra
        Do
            If delta = model.Columns Then
                feasible = 0
                Return
            End If
            ' Push mode makes a single shift by delta: outgoing boundary reduced costs rise and
            ' incoming ones fall. Arcs reaching 0 join the balanced lists if missing, and their
            ' outer ends are labeled so the caller can look for candidates among them; flows stay
            ' unchanged.
            If augFlag <> 0 Then
                For k = 1 To listCount
                    arc = model.Ends(k)
                    If arc > 0 Then
                        model.Scores(arc) += delta
                        If model.Scores(arc) = 0 Then
                            endNode = model.GroupIndexes(arc)
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(model.ArmSizes(arc))
                                model.Bounds(model.ArmSizes(arc)) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(endNode)
                                model.Totals(endNode) = arc
                            End If
                            If model.Masks(endNode) = 0 Then
                                model.Starts(endNode) = arc
                                labelCount += 1
                                model.Lengths(labelCount) = endNode
                                model.Masks(endNode) = -1
                            End If
                        End If
                    Else
                        arc = -arc
                        model.Scores(arc) -= delta
                        If model.Scores(arc) = 0 Then
                            endNode = model.ArmSizes(arc)
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(endNode)
                                model.Bounds(endNode) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(model.GroupIndexes(arc))
                                model.Totals(model.GroupIndexes(arc)) = arc
                            End If
                            If model.Masks(endNode) = 0 Then
                                model.Starts(endNode) = -arc
                                labelCount += 1
                                model.Lengths(labelCount) = endNode
                                model.Masks(endNode) = -1
                            End If
                        End If
                    End If
                Next k
                Return
            End If
            ' Price mode: arcs at 0 before the shift leave balance, so their flow moves to the
            ' other bound, and both ends' needs are updated and queued. Arcs landing on 0 add to
            ' flowSum and are collected in Starts as scratch space. That reuse holds because the
            ' caller returns to the ring after augFlag 0 and relabels from scratch.
            zeroCount = 0
            For k = 1 To listCount
                arc = model.Ends(k)
                If arc > 0 Then
                    oldCost = model.Scores(arc)
                    If oldCost = 0 Then
                        arcFlow = model.Pattern(arc)
                        endpoint = model.ArmSizes(arc)
                        model.Counts(endpoint) -= arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        endpoint = model.GroupIndexes(arc)
                        model.Counts(endpoint) += arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        model.Thresholds(arc) += arcFlow
                        model.Pattern(arc) = 0
                    End If
                    model.Scores(arc) = oldCost + delta
                    If model.Scores(arc) = 0 Then
                        flowSum += model.Pattern(arc)
                        zeroCount += 1
                        model.Starts(zeroCount) = arc
                    End If
                Else
                    arc = -arc
                    oldCost = model.Scores(arc)
                    If oldCost = 0 Then
                        arcFlow = model.Thresholds(arc)
                        endpoint = model.ArmSizes(arc)
                        model.Counts(endpoint) += arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        endpoint = model.GroupIndexes(arc)
                        model.Counts(endpoint) -= arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        model.Pattern(arc) += arcFlow
                        model.Thresholds(arc) = 0
                    End If
                    model.Scores(arc) = oldCost - delta
                    If model.Scores(arc) = 0 Then
                        flowSum += model.Thresholds(arc)
                        zeroCount += 1
                        model.Starts(zeroCount) = arc
                    End If
                End If
            Next k
            ' Shifting goes on while the boundary still falls short and another breakpoint exists.
            ' With no breakpoint and a shortfall left, the next round reports infeasible.
            If flowSum <= pathSurplus Then
                delta = model.Columns
                For k = 1 To listCount
                    arc = model.Ends(k)
                    If arc > 0 Then
                        reducedCost = model.Scores(arc)
                        If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                    Else
                        arc = -arc
                        reducedCost = model.Scores(arc)
                        If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                    End If
                Next k
                If delta <> model.Columns Or flowSum < pathSurplus Then Continue Do
            End If
            Exit Do
        Loop
        ' Newly balanced arcs join both ends' balanced lists unless already present; the marker -1
        ' means absent.
        For k = 1 To zeroCount
            arc = model.Starts(k)
            If model.Margins(arc) = -1 Then
                walkNode = model.GroupIndexes(arc)
                model.Margins(arc) = model.Totals(walkNode)
                model.Totals(walkNode) = arc
            End If
            If model.Indexes(arc) = -1 Then
                walkNode = model.ArmSizes(arc)
                model.Indexes(arc) = model.Bounds(walkNode)
                model.Bounds(walkNode) = arc
            End If
        Next k
    End Sub

    ''' <summary>
    ''' Mirror of AugmentPathNonNegative for a set grown from a node with flow to send. pathSurplus
    ''' is negative, so each test compares against -pathSurplus, and Ends stores boundary arcs
    ''' entering the set as positive and those leaving it as negative. It returns through augFlag
    ''' and feasible in the same way.
    ''' </summary>
    Public Sub AugmentPathSigned(ByRef pathSurplus As Integer, ByRef flowSum As Integer, ByRef labelCount As Integer, ByRef feasible As Integer, ByRef augFlag As Integer, ByRef scanIndex As Integer, ByRef node As Integer, ByRef lastQueued As Integer, ByRef model As StudyData.ModelSettings, ByRef panel As FENBEFEN.PanelFrm)
        Dim arc As Integer
        Dim delta As Integer = model.Columns
        Dim extra As Integer = 0
        Dim k, walkNode, zeroCount, scanNode, endNode As Integer
        Dim listCount As Integer = 0
        Dim reducedCost As Integer
        Dim oldCost, arcFlow, endpoint As Integer

        If scanIndex <= model.Level / 2.0# Then
            For k = 1 To scanIndex
                scanNode = model.Lengths(k)
                arc = model.Orders(scanNode)
                Do While arc > 0
                    endNode = model.ArmSizes(arc)
                    If model.Flags(endNode) = 0 Then
                        listCount += 1
                        model.Ends(listCount) = arc
                        reducedCost = model.Scores(arc)
                        If reducedCost = 0 And Not (model.Starts(endNode) = arc) Then extra += model.Pattern(arc)
                        If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                    End If
                    arc = model.SequenceOrders(arc)
                Loop
                arc = model.Weights(scanNode)
                Do While arc > 0
                    endNode = model.GroupIndexes(arc)
                    If model.Flags(endNode) = 0 Then
                        listCount += 1
                        model.Ends(listCount) = -arc
                        reducedCost = model.Scores(arc)
                        If reducedCost = 0 And Not (model.Starts(endNode) = -arc) Then extra += model.Thresholds(arc)
                        If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                    End If
                    arc = model.Ranks(arc)
                Loop
            Next k
        Else
            For scanNode = 1 To model.Level
                ' Flags is -1 for scanned nodes, so this selects the unscanned side and its arcs
                ' into the scanned set.
                If model.Flags(scanNode) <> -1 Then
                    arc = model.Weights(scanNode)
                    Do While arc > 0
                        endNode = model.GroupIndexes(arc)
                        If model.Flags(endNode) = -1 Then
                            listCount += 1
                            model.Ends(listCount) = arc
                            reducedCost = model.Scores(arc)
                            If reducedCost = 0 And Not (model.Starts(scanNode) = arc) Then extra += model.Pattern(arc)
                            If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                        End If
                        arc = model.Ranks(arc)
                    Loop
                    arc = model.Orders(scanNode)
                    Do While arc > 0
                        endNode = model.ArmSizes(arc)
                        If model.Flags(endNode) = -1 Then
                            listCount += 1
                            model.Ends(listCount) = -arc
                            reducedCost = model.Scores(arc)
                            If reducedCost = 0 And Not (model.Starts(scanNode) = -arc) Then extra += model.Thresholds(arc)
                            If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                        End If
                        arc = model.SequenceOrders(arc)
                    Loop
                End If
            Next scanNode
        End If

        If augFlag = 0 And flowSum + extra >= -pathSurplus Then
            augFlag = -1
            Return
        End If
        flowSum += extra
        Do
            If delta = model.Columns Then
                feasible = 0
                Return
            End If
            ' Push mode here tests for -1, the only nonzero value the caller ever gives augFlag.
            If augFlag = -1 Then
                For k = 1 To listCount
                    arc = model.Ends(k)
                    If arc > 0 Then
                        model.Scores(arc) += delta
                        If model.Scores(arc) = 0 Then
                            endNode = model.ArmSizes(arc)
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(endNode)
                                model.Bounds(endNode) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(model.GroupIndexes(arc))
                                model.Totals(model.GroupIndexes(arc)) = arc
                            End If
                            If model.Masks(endNode) = 0 Then
                                model.Starts(endNode) = arc
                                labelCount += 1
                                model.Lengths(labelCount) = endNode
                                model.Masks(endNode) = -1
                            End If
                        End If
                    Else
                        arc = -arc
                        model.Scores(arc) -= delta
                        If model.Scores(arc) = 0 Then
                            endNode = model.GroupIndexes(arc)
                            If model.Indexes(arc) < 0 Then
                                model.Indexes(arc) = model.Bounds(model.ArmSizes(arc))
                                model.Bounds(model.ArmSizes(arc)) = arc
                            End If
                            If model.Margins(arc) < 0 Then
                                model.Margins(arc) = model.Totals(endNode)
                                model.Totals(endNode) = arc
                            End If
                            If model.Masks(endNode) = 0 Then
                                model.Starts(endNode) = -arc
                                labelCount += 1
                                model.Lengths(labelCount) = endNode
                                model.Masks(endNode) = -1
                            End If
                        End If
                    End If
                Next k
                Return
            End If
            zeroCount = 0
            For k = 1 To listCount
                arc = model.Ends(k)
                If arc > 0 Then
                    oldCost = model.Scores(arc)
                    If oldCost = 0 Then
                        arcFlow = model.Pattern(arc)
                        endpoint = model.ArmSizes(arc)
                        model.Counts(endpoint) -= arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        endpoint = model.GroupIndexes(arc)
                        model.Counts(endpoint) += arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        model.Thresholds(arc) += arcFlow
                        model.Pattern(arc) = 0
                    End If
                    model.Scores(arc) = oldCost + delta
                    If model.Scores(arc) = 0 Then
                        flowSum += model.Pattern(arc)
                        zeroCount += 1
                        model.Starts(zeroCount) = arc
                    End If
                Else
                    arc = -arc
                    oldCost = model.Scores(arc)
                    If oldCost = 0 Then
                        arcFlow = model.Thresholds(arc)
                        endpoint = model.ArmSizes(arc)
                        model.Counts(endpoint) += arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        endpoint = model.GroupIndexes(arc)
                        model.Counts(endpoint) -= arcFlow
                        If model.Sums(endpoint) = 0 Then
                            model.Sums(lastQueued) = endpoint
                            model.Sums(endpoint) = node
                            lastQueued = endpoint
                        End If
                        model.Pattern(arc) += arcFlow
                        model.Thresholds(arc) = 0
                    End If
                    model.Scores(arc) = oldCost - delta
                    If model.Scores(arc) = 0 Then
                        flowSum += model.Thresholds(arc)
                        zeroCount += 1
                        model.Starts(zeroCount) = arc
                    End If
                End If
            Next k
            ' Same continuation rule as in the other routine, measured against the excess
            ' -pathSurplus.
            If flowSum <= -pathSurplus Then
                delta = model.Columns
                For k = 1 To listCount
                    arc = model.Ends(k)
                    If arc > 0 Then
                        reducedCost = model.Scores(arc)
                        If reducedCost < 0 And reducedCost > -delta Then delta = -reducedCost
                    Else
                        arc = -arc
                        reducedCost = model.Scores(arc)
                        If reducedCost > 0 And reducedCost < delta Then delta = reducedCost
                    End If
                Next k
                If delta <> model.Columns Or flowSum < -pathSurplus Then Continue Do
            End If
            Exit Do
        Loop
        For k = 1 To zeroCount
            arc = model.Starts(k)
            If model.Margins(arc) = -1 Then
                walkNode = model.GroupIndexes(arc)
                model.Margins(arc) = model.Totals(walkNode)
                model.Totals(walkNode) = arc
            End If
            If model.Indexes(arc) = -1 Then
                walkNode = model.ArmSizes(arc)
                model.Indexes(arc) = model.Bounds(walkNode)
                model.Bounds(walkNode) = arc
            End If
        Next k
    End Sub

    ''' <summary>
    ''' Computes per-variable means and sums of cross-products of deviations in one pass over data,
    ''' which is variables by observations, both 1-based. Cells equal to -1.7E+308 are skipped. Each
    ''' update uses the means from before the current observation, and nothing here divides by a
    ''' count. counts is not resized and must already reach varCount, while means and covariance are
    ''' reallocated. Only the upper triangle is accumulated; it is then copied below the diagonal.
    ''' </summary>
    Public Sub ComputeRunningCovariance(ByRef data(,) As Double, ByRef obsCount As Integer, ByRef varCount As Integer, ByRef covariance(,) As Double, ByRef means() As Double, ByRef counts() As Integer, ByRef panel As FENBEFEN.PanelFrm)
        ReDim means(varCount)
        ReDim covariance(varCount, varCount)
        Dim dev As Double
        Dim v, w, obs As Integer

        ' The first observation seeds the means. A missing first value starts that variable at
        ' mean 0 and count 0, so its first present value later replaces the mean outright: count 1
        ' gives that value weight 1 and adds nothing to the sums.
        For v = 1 To varCount
            If data(v, 1) <> -1.7E+308 Then
                means(v) = data(v, 1)
                counts(v) = 1
            Else
                means(v) = 0.0#
                counts(v) = 0
            End If
        Next v
        For obs = 2 To obsCount
            For v = 1 To varCount
                If data(v, obs) <> -1.7E+308 Then
                    counts(v) += 1
                    ' dev uses v's mean from before this observation. For w >= v, w's mean is also
                    ' still the old one, because w is updated later in this loop. Values 2 then 4
                    ' give, at the second step, count 2, dev 2, an increase of (2 - 1) * 2 * 2 / 2
                    ' = 2 and mean 3: the sum of squared deviations of 2 and 4.
                    dev = data(v, obs) - means(v)
                    If dev <> 0.0# Then
                        For w = v To varCount
                            If data(w, obs) <> -1.7E+308 Then
                                ' The weight (counts(v) - 1) / counts(v) uses v's count for every
                                ' pair, including pairs where w was missing in other observations.
                                covariance(v, w) = covariance(v, w) + (counts(v) - 1.0#) * (data(w, obs) - means(w)) * dev / counts(v)
                            End If
                        Next w
                    End If
                    means(v) = means(v) + (data(v, obs) - means(v)) / counts(v)
                End If
            Next v
        Next obs
        ' Copies the upper triangle down, so covariance(w, v) equals covariance(v, w) for every
        ' pair.
        For v = 1 To varCount
            For w = v To varCount
                covariance(w, v) = covariance(v, w)
            Next w
        Next v
    End Sub

End Module
End Namespace
