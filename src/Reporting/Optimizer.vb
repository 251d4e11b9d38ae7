' Three random-search optimisers share a random source and a two-variable test function. RunSearch
' tunes one bounded value held in a GridParameters record by pulling each point toward the current
' best and scoring it through HypothesisCalculator.EvaluateTableTail. RunBlendedSearch applies the
' same pull-toward-best move to a population of points. RunRankedSearch breeds a rank-weighted
' population, choosing parents with SelectIndex. Each search keeps its best fitness in
' caller-visible state and stops after a fixed number of rounds or earlier on a stop test.
Namespace Reporting
Module Optimizer

    ''' <summary>
    ''' Maximises the fitness EvaluateTableTail returns over [LowerBound, UpperBound], and leaves
    ''' BestFitness, BestPoint and BestIndex in parameters; the third argument of each
    ''' EvaluateTableTail call is where the fitness is read back from.
    ''' </summary>
    Public Sub RunSearch(ByRef parameters As CategoryModels.GridParameters, ByRef spec As ReportTypes.ModelSpec)
        Dim improvedCount As Integer
        Dim tailValue As Double
        Dim candidateFitness As Double
        Dim pointIndex As Integer
        Dim iteration As Integer

        ' The arrays are used from index 1 to PointCount, so slot 0 stays unused.
        ReDim parameters.Fitness(parameters.PointCount)
        ReDim parameters.Points(parameters.PointCount)
        Dim history(parameters.MaxIterations) As Double


        ' The seed point is the midpoint of the range, and every random point is drawn around it.
        parameters.BestIndex = 1
        parameters.Points(1) = _
            (parameters.LowerBound + parameters.UpperBound) / 2.0
        HypothesisCalculator.EvaluateTableTail(parameters.Points(1), spec, parameters.Fitness(1), tailValue)
        parameters.BestFitness = parameters.Fitness(1)
        parameters.BestPoint = parameters.Points(1)
        history(0) = parameters.BestFitness

        ProgressReporter.DoEvents()
        ' Pick random points and test them
        For pointIndex = 2 To parameters.PointCount
            Dim newPoint As Double
            ' Each draw lies within ±SearchSpread × range of the midpoint and is redrawn until it
            ' is in bounds; with range 0..10 and SearchSpread 0.5, draws span 0..10.
            Do
                newPoint = parameters.Points(1) + _
                    (2.0 * RandomSource.NextRandom() - 1.0) * _
                    parameters.SearchSpread * (parameters.UpperBound - parameters.LowerBound)
            Loop While newPoint < parameters.LowerBound Or newPoint > parameters.UpperBound

            parameters.Points(pointIndex) = newPoint
            HypothesisCalculator.EvaluateTableTail(parameters.Points(pointIndex), spec, parameters.Fitness(pointIndex), tailValue)
            ' Only a strictly larger fitness changes the best, so on ties the earlier point stays
            ' best.
            If parameters.Fitness(pointIndex) > parameters.BestFitness Then
                parameters.BestFitness = parameters.Fitness(pointIndex)
                parameters.BestIndex = pointIndex
                parameters.BestPoint = parameters.Points(pointIndex)
            End If

        Next pointIndex
        history(1) = parameters.BestFitness

        ' Next successive points
        For iteration = 1 To parameters.MaxIterations
            parameters.Iteration = iteration
            ProgressReporter.DoEvents()
            improvedCount = 0
            ' In each pass every point proposes one candidate and keeps it only if it scores
            ' higher (greedy replacement).
            For pointIndex = 1 To parameters.PointCount
                Dim candidate As Double

                ' Check constraints and find objective function
                Do
                    ' This blends the point toward the current best. With point 2.0, best 4.0 and
                    ' BlendFactor 0.85, the result is 2.0×0.15 + 4.0×0.85 = 3.7. The best point
                    ' blended with itself stays where it is.
                    candidate = (parameters.Points(pointIndex) * (1.0 - parameters.BlendFactor)) + (parameters.Points(parameters.BestIndex) * parameters.BlendFactor)

                    ' A differential step is added when the draw exceeds MutationThreshold, so the
                    ' step happens with probability of about 1 − MutationThreshold.
                    If RandomSource.NextRandom() > parameters.MutationThreshold Then
                        Dim firstIndex As Integer
                        Dim secondIndex As Integer
                        ' CInt rounds, so r × PointCount + 1 can reach PointCount + 1 and is
                        ' clamped. With PointCount 10, r = 0.97 gives CInt(9.7) + 1 = 11, which
                        ' becomes 10.
                        firstIndex = CInt(RandomSource.NextRandom() * parameters.PointCount) + 1
                        If firstIndex > parameters.PointCount Then firstIndex = parameters.PointCount
                        secondIndex = CInt(RandomSource.NextRandom() * parameters.PointCount) + 1
                        If secondIndex > parameters.PointCount Then secondIndex = parameters.PointCount

                        candidate += parameters.BlendFactor * (parameters.Points(firstIndex) - parameters.Points(secondIndex))
                    End If
                Loop While candidate < parameters.LowerBound Or candidate > parameters.UpperBound

                If candidate >= parameters.LowerBound And candidate <= parameters.UpperBound Then
                    HypothesisCalculator.EvaluateTableTail(candidate, spec, candidateFitness, tailValue)
                End If
                ' candidateFitness keeps its value from the last evaluation, and a candidate is
                ' stored only if it beats its own point's fitness.
                If candidateFitness > parameters.Fitness(pointIndex) Then
                    ' New point is better, store it in vertex
                    improvedCount += 1
                    parameters.Points(pointIndex) = candidate
                    parameters.Fitness(pointIndex) = candidateFitness
                    If parameters.Fitness(pointIndex) > parameters.BestFitness Then
                        parameters.BestFitness = parameters.Fitness(pointIndex)
                        parameters.BestIndex = pointIndex
                        parameters.BestPoint = parameters.Points(pointIndex)
                    End If
                End If
            Next pointIndex
            history(iteration) = parameters.BestFitness
            ' The search stops early once a whole pass improves no point; otherwise it runs
            ' MaxIterations passes.
            If improvedCount = 0 Then Exit For ' No new successful points, done
        Next iteration

    End Sub

    ''' <summary>
    ''' Computes x·sin(4x) + 1.1·y·sin(2y). Mode 0 returns it as is and any other mode negates it,
    ''' so a maximiser given mode 1 seeks the function's minimum. For example, x = π/8 and y = 0
    ''' give about 0.393.
    ''' </summary>
    Public Function EvaluateFunction(ByRef mode As Integer, ByRef x As Double, ByRef y As Double) As Double
        Dim value As Double
        value = x * Math.Sin(4.0 * x) + 1.1 * y * Math.Sin(y + y)
        If mode = 0 Then Return value
        Return -value
    End Function

    ''' <summary>
    ''' Pull-toward-best population search in which row 0 of pool holds each member's fitness and
    ''' rows 1..dimensions hold its coordinates. EvaluateFunction reads coordinates 1 and 2, so
    ''' dimensions must be at least 2. On return, best holds the top fitness, and generation is
    ''' either the round that met the stop test or maxGenerations + 1.
    ''' </summary>
    Public Sub RunBlendedSearch(ByRef dimensions As Integer, ByRef lowerBounds As Double(), ByRef upperBounds As Double(), ByRef result As Double(), ByRef best As Double, ByRef generation As Integer)
        Dim blended As Double
        Dim bestIndex As Integer
        Dim blendFactor As Double
        Dim coordinate, member, firstIndex, secondIndex As Integer
        Dim maxGenerations As Integer = 20
        Dim mutationRate As Double = 0.3
        blendFactor = 0.85
        Dim improvedCount As Integer
        Dim populationSize As Integer = 20
        Dim excess As Double
        ' All 40 pool members are scored at the start, but the generations update only the first
        ' 20. A member from 21 to 40 can still be bestIndex and then supply the pull target.
        Dim poolSize As Integer = populationSize * 2
        Dim pool(dimensions, poolSize) As Double
        Dim trial(dimensions) As Double

        ' Starting near the lowest Double means any finite first score becomes best.
        best = -1.7E+308
        bestIndex = 1

        For member = 1 To poolSize
            For coordinate = 1 To dimensions
                pool(coordinate, member) = (upperBounds(coordinate) - lowerBounds(coordinate)) * RandomSource.NextUniform() + lowerBounds(coordinate)
            Next coordinate
            ' Mode 1 negates the function, so maximising this fitness minimises x·sin(4x) +
            ' 1.1·y·sin(2y).
            pool(0, member) = EvaluateFunction(1, pool(1, member), pool(2, member))
            If pool(0, member) > best Then
                best = pool(0, member)
                bestIndex = member
            End If
        Next member

        For generation = 1 To maxGenerations
            improvedCount = 0
            For member = 1 To populationSize
                For coordinate = 1 To dimensions
                    ' Replace point with worst to centroid of the rest
                    blended = pool(coordinate, member) * (1.0 - blendFactor) + pool(coordinate, bestIndex) * blendFactor
                    ' Each coordinate gets a differential step with probability mutationRate
                    ' (0.3), using two indices from 1 to 20 that are rounded and clamped as in
                    ' RunSearch.
                    If RandomSource.NextRandom() < mutationRate Then
                        firstIndex = CInt(RandomSource.NextRandom() * populationSize) + 1
                        If firstIndex > populationSize Then firstIndex = populationSize
                        secondIndex = CInt(RandomSource.NextRandom() * populationSize) + 1
                        If secondIndex > populationSize Then secondIndex = populationSize
                        blended += blendFactor * (pool(coordinate, firstIndex) - pool(coordinate, secondIndex))
                    End If

                    ' Make sure constraints are satisfied
                    Do While blended < lowerBounds(coordinate)
                        ' An out-of-range value is moved to halve its distance from the member's
                        ' current coordinate until it fits. With current 1.0, lower bound 0 and
                        ' blended −3, the steps are −3 → −1 → 0. This ends because the current
                        ' coordinate is already in bounds.
                        excess = pool(coordinate, member) - blended
                        blended = pool(coordinate, member) - excess / 2.0
                    Loop

                    Do While blended > upperBounds(coordinate)
                        excess = blended - pool(coordinate, member)
                        blended = pool(coordinate, member) + excess / 2.0
                    Loop

                    trial(coordinate) = blended
                Next coordinate
                trial(0) = EvaluateFunction(1, trial(1), trial(2))

                ' Coordinates 0 through dimensions are copied, so the stored fitness in row 0
                ' moves together with the point.
                If trial(0) > pool(0, member) Then
                    improvedCount += 1
                    For coordinate = 0 To dimensions
                        pool(coordinate, member) = trial(coordinate)
                    Next coordinate
                    If trial(0) > best Then
                        best = trial(0)
                        bestIndex = member
                    End If
                End If
            Next member
            ' The run ends early once best is within 0.0005 of 18.5547.
            If Math.Abs(best - 18.5547) < 0.0005 Then Exit For
        Next generation
    End Sub


    ''' <summary>
    ''' Rank-based breeding search that returns its 40-member population, the absolute value of the
    ''' top fitness in best, and the generation count. The parents come from the top 20 ranks, and
    ''' their children overwrite the bottom 20 ranks.
    ''' </summary>
    Public Sub RunRankedSearch(ByRef dimensions As Integer, ByRef lowerBounds As Double(), ByRef upperBounds As Double(), ByRef population As Double(,), ByRef best As Double, ByRef generation As Integer)

        ' COMMENTS: Standard genetic algorithm (Holland, 1975).
        ' REFERENCES: Holland, J.H., Adaptation in Natural and
        '             Artificial Systems, University of Michigan Press,
        '             1975. (2nd Edition MIT Press, 1992)

        Dim crossoverPoint As Integer
        Dim weight As Double
        Dim firstChild, secondChild, father As Integer
        Dim fitness(), initialFitness() As Double
        Dim secondWeight As Double
        Dim order() As Integer
        Dim firstWeight As Double
        Dim label As String
        Dim rank, source, coordinate, member As Integer
        Dim maxGenerations As Integer = 20
        Dim mother As Integer
        Dim mutationRate As Double = 0.2
        Dim rankWeightBase As Double
        Dim parentCount, initialSize As Integer
        Dim pairCount As Integer = 10
        ' The sizes follow from pairCount 10: there are 20 parents, a population of 40, and an
        ' initial sample of 160.
        parentCount = pairCount * 2
        Dim populationSize As Integer = parentCount * 2
        initialSize = populationSize * 4
        Dim cumulativeSplit() As Double
        Dim initialPopulation(,) As Double
        Dim trial(), cumulative() As Double
        Dim crossoverType As Integer = 3
        Dim weightTotal, draw, firstDraw As Double
        label = StringTable.GetString(562005)


        ' Arrays are sized to their upper index and used from index 1.
        ReDim initialPopulation(dimensions, initialSize)
        ReDim population(dimensions, populationSize)
        ReDim initialFitness(initialSize)
        ReDim fitness(populationSize)
        ReDim order(initialSize)
        ReDim trial(dimensions)

        best = -1.7E+308

        ' Evaluate the initial population
        For member = 1 To initialSize
            ' order starts as the identity mapping, and ArraySorter.RankIndices then rearranges
            ' it. The code treats order(1) as the best-ranked member.
            order(member) = member

            For coordinate = 1 To dimensions
                initialPopulation(coordinate, member) = (upperBounds(coordinate) - lowerBounds(coordinate)) * RandomSource.NextUniform() + lowerBounds(coordinate)
            Next coordinate
            initialFitness(member) = EvaluateFunction(0, initialPopulation(1, member), initialPopulation(2, member))
        Next member

        ' Sort the initial population
        ArraySorter.RankIndices(initialSize, initialFitness, order)
        ' Rearange according to the sort information
        For rank = 1 To populationSize
            ' The 40 best-ranked of the 160 samples are copied into population in rank order, so
            ' order can be reset to the identity here.
            source = order(rank)
            fitness(rank) = initialFitness(source)
            For coordinate = 1 To dimensions
                population(coordinate, rank) = initialPopulation(coordinate, source)
            Next coordinate
            order(rank) = rank
        Next rank

        ' Generate cumulative probabilities for selection
        ReDim cumulative(parentCount)
        ' The rank weights are linear. With 20 parents the total is 20/2 × 21 = 210, rank r gets
        ' (21 − r)/210, rank 1 gets about 0.095, and cumulative(20) ends at 1.
        weightTotal = parentCount
        weightTotal = (weightTotal / 2.0) * (weightTotal + 1.0)
        rankWeightBase = parentCount + 1.0
        For rank = 1 To parentCount
            cumulative(rank) = cumulative(rank - 1) + (rankWeightBase - rank) / weightTotal
        Next rank
        ReDim cumulativeSplit(dimensions)
        For rank = 1 To dimensions
            cumulativeSplit(rank) = rank / dimensions
        Next rank

        For generation = 1 To maxGenerations
            ' Perform selection
            For rank = 1 To pairCount
                ' Choose two parents
                firstDraw = RandomSource.NextUniform()
                ' SelectIndex maps a uniform draw onto the cumulative table, so higher ranks are
                ' picked more often.
                father = SelectIndex(firstDraw, parentCount, cumulative)
                draw = RandomSource.NextUniform()
                mother = SelectIndex(draw, parentCount, cumulative)
                ' Make sure the parents are not the same, try up to 10 times
                If father = mother Then
                    For coordinate = 1 To 10
                        draw = RandomSource.NextUniform()
                        mother = SelectIndex(draw, parentCount, cumulative)
                        If mother <> father Then Exit For
                    Next coordinate
                End If
                ' Parents are looked up through order in ranks 1–20, and children in ranks 21–40.
                ' Because these never overlap, no parent is overwritten during the generation.
                father = order(father)
                mother = order(mother)

                ' Pair k writes its children into ranks 20 + k and 30 + k. Over 10 pairs this
                ' refills ranks 21 to 40.
                firstChild = order(rank + parentCount)
                secondChild = order(rank + parentCount + pairCount)

                Select Case crossoverType
                    Case 0
                        draw = RandomSource.NextUniform()
                        crossoverPoint = SelectIndex(draw, dimensions, cumulativeSplit)
                        For coordinate = 1 To dimensions
                            If coordinate < crossoverPoint Then
                                population(coordinate, firstChild) = population(coordinate, father)
                                population(coordinate, secondChild) = population(coordinate, mother)
                            ElseIf coordinate > crossoverPoint Then
                                population(coordinate, firstChild) = population(coordinate, mother)
                                population(coordinate, secondChild) = population(coordinate, father)
                            Else
                                weight = RandomSource.NextUniform()
                                population(coordinate, firstChild) = population(coordinate, mother) - weight * (population(coordinate, mother) - population(coordinate, father))
                                population(coordinate, secondChild) = population(coordinate, father) - weight * (population(coordinate, father) - population(coordinate, mother))
                            End If
                        Next coordinate
                    Case 1
                        For coordinate = 1 To dimensions
                            weight = RandomSource.NextUniform()
                            population(coordinate, firstChild) = population(coordinate, mother) - weight * (population(coordinate, mother) - population(coordinate, father))
                            population(coordinate, secondChild) = population(coordinate, father) - weight * (population(coordinate, father) - population(coordinate, mother))
                        Next coordinate
                    Case 2
                        weight = RandomSource.NextUniform()
                        For coordinate = 1 To dimensions
                            population(coordinate, firstChild) = population(coordinate, mother) - weight * (population(coordinate, mother) - population(coordinate, father))
                            population(coordinate, secondChild) = population(coordinate, father) - weight * (population(coordinate, father) - population(coordinate, mother))
                        Next coordinate
                    Case 3
                        ' crossoverType is fixed at 3, so this branch always runs. The child lies
                        ' between its parents, weighted by their absolute fitness.
                        firstWeight = Math.Abs(fitness(father))
                        secondWeight = Math.Abs(fitness(mother))
                        ' For example, with |father| = 6 and |mother| = 2 the weight is 0.75. With
                        ' father coordinate 4 and mother coordinate 0, the first child gets 3 and
                        ' the second gets 1.
                        weight = firstWeight / (firstWeight + secondWeight)
                        For coordinate = 1 To dimensions
                            population(coordinate, firstChild) = population(coordinate, mother) - weight * (population(coordinate, mother) - population(coordinate, father))
                            population(coordinate, secondChild) = population(coordinate, father) - weight * (population(coordinate, father) - population(coordinate, mother))
                        Next coordinate
                End Select

                ' Each child coordinate is independently replaced by a fresh uniform value in
                ' bounds with probability 0.2.
                For coordinate = 1 To dimensions
                    draw = RandomSource.NextUniform()
                    If draw < mutationRate Then
                        population(coordinate, firstChild) = (upperBounds(coordinate) - lowerBounds(coordinate)) * RandomSource.NextUniform() + lowerBounds(coordinate)
                    End If
                    draw = RandomSource.NextUniform()
                    If draw < mutationRate Then
                        population(coordinate, secondChild) = (upperBounds(coordinate) - lowerBounds(coordinate)) * RandomSource.NextUniform() + lowerBounds(coordinate)
                    End If
                Next coordinate

                fitness(firstChild) = EvaluateFunction(0, population(1, firstChild), population(2, firstChild))
                fitness(secondChild) = EvaluateFunction(0, population(1, secondChild), population(2, secondChild))
            Next rank

            ' Only the population is re-ranked here, and the new order decides the next
            ' generation's parents and which slots get overwritten.
            ArraySorter.RankIndices(populationSize, fitness, order)
            ' Mode 0 is used for scoring, and best reports the absolute value of the top-ranked
            ' fitness.
            best = Math.Abs(fitness(order(1)))
            If Math.Abs(best - 18.5547) < 0.0005 Then Exit For
        Next generation
    End Sub

    ''' <summary>
    ''' Returns the first index whose cumulative value exceeds draw, or count if none does. With
    ''' cumulative(1) ≈ 0.095 and cumulative(2) ≈ 0.186, a draw of 0.1 returns 2.
    ''' </summary>
    Public Function SelectIndex(ByRef draw As Double, ByRef count As Integer, ByRef cumulative As Double()) As Integer
        Dim selected As Integer = count
        Dim index As Integer
        For index = 1 To count
            ' The comparison is strict, so a draw exactly on a boundary selects the next index.
            If draw < cumulative(index) Then
                selected = index
                Exit For
            End If
        Next index
        Return selected
    End Function


End Module
End Namespace
