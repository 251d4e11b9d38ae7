Namespace Reporting
Module KMedoidsClustering

    'Routines to compute the silhouette widths, performs the pam algorithm, and does interchanges

    Sub ComputeSilhouette(ByRef model As ClusterModel.ClusterType, ByRef distances(,) As Double, ByRef rows() As ClusterModel.SolverOptions, ByRef distRow(,) As Integer, ByRef distCol(,) As Integer)

        'Finds, for each entity, the average distance to its own cluster and to the nearest other cluster,
        'and from these the silhouette width.

        'for each entity:
        '   MaxIterations = the cluster of the nearest medoid
        '   MinIterations = the nearest other cluster
        '   Tolerance = the average distance from the entity to all other
        '       entities in the entity's cluster
        '   Damping = the lowest average distance from the entity to all
        '       entities not in the entity's cluster (i.e., the best distance to any other cluster)
        '   Epsilon = the computed silhouette width for the entity

        Dim otherDistance, bestDistance, withinDistance As Double
        Dim rowIdx, colIdx, clusterId As Integer
        ' Bounds are inclusive, and index 0 is unused because clusters and rows are numbered from
        ' 1.
        Dim clusterDistance(model.NumClusters, model.NumRows) As Double
        Dim clusterCount = New Integer(model.NumClusters, model.NumRows) {}

        'Sum the distances from each entity to the entities of each cluster,
        '       and count the entities of each cluster
        For entity = 1 To model.NumRows
            For other = 1 To model.NumRows
                ' Skipping the entity itself keeps it out of its own count, so a count of 0 marks
                ' a singleton.
                If entity <> other Then
                    ' MaxIterations must already hold a cluster in 1..NumClusters, as set by
                    ' PartitionAroundMedoids, or the array index fails.
                    clusterId = rows(other).MaxIterations
                    rowIdx = distRow(entity, other)
                    colIdx = distCol(entity, other)
                    clusterDistance(clusterId, entity) = clusterDistance(clusterId, entity) + distances(rowIdx, colIdx)
                    clusterCount(clusterId, entity) = clusterCount(clusterId, entity) + 1
                End If
            Next
        Next

        '  Clear sum of distances etc
        model.SumDistance = 0
        model.Sumsilhouette = 0

        '  Compute silhouette width
        For entity = 1 To model.NumRows
            clusterId = rows(entity).MaxIterations
            ' This must run before the division below, while clusterDistance still holds the sum
            ' rather than the average.
            model.SumDistance = model.SumDistance + clusterDistance(clusterId, entity)

            ' With a single cluster nothing else is compared, so Damping stays 1.0E+300 and
            ' Epsilon comes out at about 1.
            bestDistance = 1.0E+300

            For cluster = 1 To model.NumClusters
                If clusterCount(cluster, entity) > 0 Then
                    clusterDistance(cluster, entity) = clusterDistance(cluster, entity) / clusterCount(cluster, entity)
                End If

                If cluster <> clusterId Then
                    If clusterDistance(cluster, entity) < bestDistance Then
                        bestDistance = clusterDistance(cluster, entity)
                        rows(entity).MinIterations = cluster
                    End If
                End If
            Next

            '  Set silhouette width to zero for singletons.
            If clusterCount(clusterId, entity) = 0 Then
                rows(entity).Epsilon = 0
                rows(entity).Tolerance = 0
                rows(entity).Damping = bestDistance

            Else
                withinDistance = clusterDistance(clusterId, entity)
                rows(entity).Tolerance = withinDistance
                otherDistance = bestDistance
                rows(entity).Damping = otherDistance

                ' This is (b - a) / max(a, b), which stays in -1..1. Example: within 2 and other 4
                ' gives 0.5; within 4 and other 2 gives -0.5. The equal case also avoids 0/0 when
                ' both are zero.
                If withinDistance < otherDistance Then
                    rows(entity).Epsilon = 1 - (withinDistance / otherDistance)

                ElseIf withinDistance > otherDistance Then
                    rows(entity).Epsilon = (otherDistance / withinDistance) - 1

                Else
                    rows(entity).Epsilon = 0
                End If
            End If
            model.Sumsilhouette = model.Sumsilhouette + rows(entity).Epsilon
        Next
        ' With NumRows 0 this Double division yields NaN rather than raising an error.
        model.Sumsilhouette = (model.Sumsilhouette / model.NumRows)
        ' Every within-cluster pair was added once from each end, so halving gives the total of
        ' pairwise distances inside clusters, not the distance to the medoids.
        model.SumDistance = CType(model.SumDistance / 2.0, Double)
    End Sub

    Sub PartitionAroundMedoids(ByRef model As ClusterModel.ClusterType, ByRef distances(,) As Double, ByRef rows() As ClusterModel.SolverOptions, ByRef distRow(,) As Integer, ByRef distCol(,) As Integer)

        'Partitioning Around Medoids algorithm for clustering by selecting representative entities that get
        'assigned other entities

        'This routine implements the partitioning around medoids (PAM method)
        '  originally described by L. Kaufman and P.J. Rousseeuw, Finding Groups in Data, Wiley 1990.

        Dim maxGain As Double
        Dim averageDissimilarity As Double
        Dim gain() As Double
        Dim colIdx, candidateColIdx As Integer
        Dim medoidList() As Integer
        Dim difference As Double
        Dim nearest() As Double
        Dim distance As Double
        Dim secondNearest() As Double
        Dim swapChange As Double
        Dim bestChange As Double
        Dim noImprovement, medoidCount, entity, medoid, candidate, bestCandidate As Integer
        Dim bestDistance As Double
        Dim bestMedoid, newMedoid, numSelected, rowIdx, candidateRowIdx As Integer
        Dim isMedoid() As Integer
        Dim altDistance As Double
        Dim totalDissimilarity As Double

        ReDim isMedoid(model.NumRows)
        ReDim nearest(model.NumRows)
        ReDim secondNearest(model.NumRows)
        ReDim gain(model.NumRows)
        ReDim medoidList(model.NumClusters)

        'Initialize
        For entity = 1 To model.NumRows
            isMedoid(entity) = 0
            ' Any start above every distance works, provided no distance exceeds MaxDistance. With
            ' MaxDistance 10 it is 12, so the first medoid gains from every entity.
            nearest(entity) = (1.1 * model.MaxDistance) + 1.0
        Next
        numSelected = 0

        'Build phase starts here:  numSelected is the number of medoids selected so far
        '  Main loop to select one medoid for each cluster
        Do
            'Entities not yet chosen as medoids
            'Compute the gain in choosing each of them as the next medoid
            For medoid = 1 To model.NumRows
                If (medoid Mod 4 = 0) Then ProgressReporter.DoEvents()
                If isMedoid(medoid) = 0 Then
                    'Calculate the gain in choosing this entity where it is not a medoid
                    gain(medoid) = 0
                    For entity = 1 To model.NumRows  'Considering the candidate as an alternative medoid to the
                        'previous ones, we calculate its distance
                        'from each entity.  Only if
                        'it is smaller than the current distance to
                        'nearest medoid will we gain by choosing it.
                        rowIdx = distRow(medoid, entity)
                        colIdx = distCol(medoid, entity)

                        difference = nearest(entity) - distances(rowIdx, colIdx)
                        If (difference > 0) Then
                            gain(medoid) = gain(medoid) + difference
                        End If
                    Next
                End If
            Next

            '  Choose maximal gain, call it maxGain, and note that index
            maxGain = 0
            For medoid = 1 To model.NumRows
                If isMedoid(medoid) = 0 Then
                    ' With maxGain starting at 0 and >=, a non-medoid is always picked, and ties
                    ' go to the highest row. If every row is already a medoid, newMedoid keeps its
                    ' last value and is counted again, so NumClusters must not exceed NumRows.
                    If gain(medoid) >= maxGain Then
                        maxGain = gain(medoid)
                        newMedoid = medoid
                    End If
                End If
            Next

            '  Medoid found;  add this to medoid list
            isMedoid(newMedoid) = 1
            numSelected = numSelected + 1

            For entity = 1 To model.NumRows  'Update the distance of each entity from its nearest medoid if
                'the new medoid is closer than any previous medoid.
                rowIdx = distRow(newMedoid, entity)
                colIdx = distCol(newMedoid, entity)
                If (distances(rowIdx, colIdx) < nearest(entity)) Then
                    nearest(entity) = distances(rowIdx, colIdx)
                End If
            Next
        Loop Until (numSelected >= model.NumClusters)

        'At this point medoids are defined
        'Find the initial sum of dissimilarities based on the selected medoids
        totalDissimilarity = 0     'Current sum of dissimilarities (initially 0)
        For entity = 1 To model.NumRows
            totalDissimilarity = totalDissimilarity + nearest(entity)
        Next

        averageDissimilarity = totalDissimilarity / model.NumRows
        ' With one cluster no swap can help, and medoidList is never filled, so every row goes
        ' straight to cluster 1.
        If (model.NumClusters = 1) Then
            For entity = 1 To model.NumRows
                rows(entity).MaxIterations = 1
            Next
            Exit Sub
        End If

        Do  'Continue to reduce the objective function (totalDissimilarity) until no reduction is possible

            'Find, for each entity, the distance to the nearest and the second nearest medoid
            For entity = 1 To model.NumRows
                ' These are reset every pass because the swap below changed the medoid set.
                nearest(entity) = (1.1 * model.MaxDistance) + 1.0
                secondNearest(entity) = (1.1 * model.MaxDistance) + 1.0

                If (entity Mod 10 = 0) Then ProgressReporter.DoEvents()
                For medoid = 1 To model.NumRows
                    If isMedoid(medoid) = 1 Then

                        rowIdx = distRow(medoid, entity)
                        colIdx = distCol(medoid, entity)
                        'If the entity is closer to this medoid than to the best medoid so far,
                        '    the best becomes the 2nd best
                        If (distances(rowIdx, colIdx) < nearest(entity)) Then
                            ' The comparisons are strict, so a distance equal to nearest falls
                            ' through and can become secondNearest.
                            secondNearest(entity) = nearest(entity)
                            nearest(entity) = distances(rowIdx, colIdx)

                        ElseIf (distances(rowIdx, colIdx) < secondNearest(entity)) Then
                            secondNearest(entity) = distances(rowIdx, colIdx)
                        End If
                    End If
                Next
            Next

            '  Use stored information to find the best swap
            'Compute the change in the objective function from making each non-medoid an alternative
            'medoid in place of each current medoid, and keep the largest reduction
            bestChange = 1.0
            For candidate = 1 To model.NumRows
                If (candidate Mod 2 = 0) Then
                    ProgressReporter.DoEvents()
                End If
                If (isMedoid(candidate) = 0) Then
                    For medoid = 1 To model.NumRows
                        'The index of the current medoids must be determined.
                        If (isMedoid(medoid) = 1) Then
                            swapChange = 0  'Change in objective function from swapping medoid and candidate
                            For entity = 1 To model.NumRows
                                rowIdx = distRow(medoid, entity)
                                colIdx = distCol(medoid, entity)
                                candidateRowIdx = distRow(candidate, entity)
                                candidateColIdx = distCol(candidate, entity)

                                'If the entity is currently nearest to the medoid, it moves either to
                                '  the candidate or to its 2nd closest medoid, whichever is closer.
                                If (distances(rowIdx, colIdx) = nearest(entity)) Then
                                    altDistance = secondNearest(entity)
                                    If (distances(candidateRowIdx, candidateColIdx) < altDistance) Then
                                        altDistance = distances(candidateRowIdx, candidateColIdx)
                                    End If
                                    ' Example: nearest 3, second nearest 5, candidate 4 gives a
                                    ' change of +1.
                                    swapChange = swapChange - nearest(entity) + altDistance

                                    'Otherwise it moves only if the candidate is closer than its nearest medoid
                                ElseIf (distances(candidateRowIdx, candidateColIdx) < nearest(entity)) Then
                                    ' Example: nearest 3, candidate 2 gives a change of -1.
                                    swapChange = swapChange - nearest(entity) + distances(candidateRowIdx, candidateColIdx)
                                End If
                            Next
                            If (swapChange < bestChange) Then
                                bestChange = swapChange
                                bestCandidate = candidate
                                bestMedoid = medoid
                            End If
                        End If
                    Next
                End If
            Next

            '  Do the best swap for this pass  (the largest gain)
            If (bestChange >= 0) Then
                noImprovement = 1
            Else
                noImprovement = 0
                isMedoid(bestCandidate) = 1
                isMedoid(bestMedoid) = 0
                ' nearest is not updated here; the next pass recomputes it from the new medoid
                ' set.
                totalDissimilarity = totalDissimilarity + bestChange
            End If
        Loop While (noImprovement = 0)

        '  Form clusters
        medoidCount = 0
        ' Cluster numbers follow medoid row order, not the order in which the medoids were picked.
        For entity = 1 To model.NumRows
            If (isMedoid(entity) = 1) Then
                medoidCount = medoidCount + 1
                medoidList(medoidCount) = entity
            End If
        Next

        'Assign entities to clusters
        For entity = 1 To model.NumRows
            If (entity Mod 10 = 0) Then ProgressReporter.DoEvents()
            ' The strict comparison below gives ties to the lowest cluster number.
            bestDistance = model.MaxDistance + 1
            For candidate = 1 To model.NumClusters
                rowIdx = distRow(entity, medoidList(candidate))
                colIdx = distCol(entity, medoidList(candidate))
                distance = distances(rowIdx, colIdx)
                If (distance < bestDistance) Then
                    rows(entity).MaxIterations = candidate
                    bestDistance = distance
                End If
            Next
        Next
    End Sub

End Module
End Namespace
