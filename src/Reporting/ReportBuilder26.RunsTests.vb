' Computes runs-test figures for a report: runs of a category sequence, with two or several
' categories, and runs up and down. ComputeStatistic and InitializeCounts fill the shared
' _statistics object with minimum, maximum and expected run counts. They then let
' CountingHelpers.CountRuns count the actual runs and run lengths, and copy the results into the
' generic fields that the run details and run-length tables read. BuildSumTables turns the stored
' run-length counts into a table with row and column sums. FillNodeTables copies the results into
' each selected record of _variableRecords and runs the tests on it, so it needs the other two to
' have run first.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder26

    ''' <summary>
    ''' Does nothing when DirectionCount is zero or less, so the up-and-down and B fields then keep
    ''' whatever they held.
    ''' </summary>
    Private Sub InitializeCounts()

        'Runs up and down
        If _statistics.DirectionCount > 0 Then
            _statistics.UpDownMinimumRuns = 1
            ' The runs are counted over DirectionCount - 1 directions, so that is the most runs
            ' possible: DirectionCount 10 gives 9.
            _statistics.UpDownMaximumRuns = _statistics.DirectionCount - 1
            ' With DirectionCount 10 this gives 19 / 3, about 6.33; the / operator divides in
            ' floating point, so the fraction is kept.
            _statistics.UpDownExpectedRuns = (2 * _statistics.DirectionCount - 1) / 3
            ' The arguments after the Directions sequence receive the run count, longest run, its
            ' start and category, the longest run length and the per-length counts, which the next
            ' lines read.
            CountingHelpers.CountRuns(_statistics.DirectionCount - 1, _statistics.CategoryCount, _statistics.Directions, _statistics.UpDownRunCount, _statistics.UpDownLongestRun, _statistics.UpDownLongestRunStart, _statistics.UpDownLongestRunCategory, _statistics.UpDownMaxRunLength, _statistics.UpDownRunLengthCounts, _statistics.UpDownRunLengthTotal)
            ' The up-and-down column of the run details and the rows of its run-length table.
            _statistics.FirstValueB = _statistics.UpDownMinimumRuns : _statistics.SecondValueB = _statistics.UpDownMaximumRuns : _statistics.ThirdValueB = _statistics.UpDownExpectedRuns : _statistics.TestStatisticB = _statistics.UpDownRunCount
            _statistics.TotalCountB = _statistics.DirectionCount - 1 : _statistics.SecondaryRowCount = _statistics.UpDownMaxRunLength
            ' RunLengthRows also refills GroupStatisticsB with each column's run count and
            ' GroupCountsB with the values those runs hold.
            _statistics.SecondaryRowNames = RunLengthRows(_statistics.UpDownRunLengthCounts, _statistics.GroupStatisticsB, _statistics.GroupCountsB)
        End If

    End Sub

    ''' <summary>
    ''' Sets the run bounds and expected runs for the mode, then counts the actual runs; nothing
    ''' happens when TotalCount is zero.
    ''' </summary>
    Private Sub ComputeStatistic()

        If _statistics.TotalCount > 0 Then

            Select Case _statistics.Mode

                Case CountingHelpers.ReportKind.Full, CountingHelpers.ReportKind.Body
                    'Two categories
                    _statistics.MinimumRuns = 2
                    ' Equal counts allow full alternation, one run per value: 5 and 5 give 10.
                    ' Otherwise the larger group can only wrap the smaller: 3 and 7 give 2*3+1 =
                    ' 7.
                    If _statistics.GroupCounts(1) = _statistics.GroupCounts(2) Then
                        _statistics.MaximumRuns = _statistics.TotalCount
                    Else
                        _statistics.MaximumRuns = 2 * Math.Min(_statistics.GroupCounts(1), _statistics.GroupCounts(2)) + 1
                    End If
                    ' Counts 3 and 7 give 2*21/10 + 1 = 5.2.
                    _statistics.ExpectedRuns = 2 * _statistics.GroupCounts(1) * _statistics.GroupCounts(2) / _statistics.TotalCount + 1

                Case CountingHelpers.ReportKind.Appendix
                    'Several categories
                    _statistics.MinimumRuns = _statistics.CategoryCount
                    Dim smallest As Double
                    ' Slots 1 to CategoryCount hold the counts and slot 0 is unused; the lines
                    ' below read the last two slots as the two largest, so the sort must leave
                    ' them ascending.
                    Dim sortedCounts(_statistics.CategoryCount) As Double
                    Dim sumOfSquares As Double
                    Dim spareGaps As Double
                    Dim i, j, m, n As Integer

                    For i = 1 To _statistics.CategoryCount
                        sortedCounts(i) = _statistics.GroupCounts(i)
                    Next

                    ArraySorter.Sort(_statistics.CategoryCount, sortedCounts)
                    ' One more than the number of values outside the two largest categories:
                    ' counts 1, 2, 4 give 7 - 4 - 2 + 1 = 2.
                    spareGaps = _statistics.TotalCount - sortedCounts(_statistics.CategoryCount) - sortedCounts(_statistics.CategoryCount - 1) + 1

                    ' Each pass takes the smallest remaining count, adds that many rounds through
                    ' the categories still left, then lowers every count by it. For 1, 2, 4: pass
                    ' 1 adds 3*1 and leaves 0, 1, 3; pass 2 adds 2*1 and leaves 0, 0, 2, adding 5
                    ' in all.
                    For j = 1 To _statistics.CategoryCount - 1
                        smallest = sortedCounts(j)
                        _statistics.MaximumRuns = _statistics.MaximumRuns + (_statistics.CategoryCount - j + 1) * smallest
                        For m = 1 To _statistics.CategoryCount
                            sortedCounts(m) = sortedCounts(m) - smallest
                        Next
                    Next

                    ' What is left in the top slot is the largest count minus the second largest;
                    ' if it is positive, it adds one run for each of those values, up to one more
                    ' than the sum of all counts except the two largest, so 1,2,4 end at 7.
                    If sortedCounts(_statistics.CategoryCount) > 0 Then
                        _statistics.MaximumRuns = _statistics.MaximumRuns + Math.Min(sortedCounts(_statistics.CategoryCount), spareGaps)
                    End If

                    sumOfSquares = 0
                    For n = 1 To _statistics.CategoryCount
                        sumOfSquares += _statistics.GroupCounts(n) ^ 2
                    Next

                    ' Counts 1, 2, 4 give (7*8 - 21) / 7 = 5. With two categories this reduces to
                    ' the two-category formula above.
                    _statistics.ExpectedRuns = (_statistics.TotalCount * (_statistics.TotalCount + 1) - sumOfSquares) / _statistics.TotalCount

            End Select

            ' The actual runs are counted over the Signs sequence of TotalCount values, whichever
            ' branch set the bounds.
            CountingHelpers.CountRuns(_statistics.TotalCount, _statistics.CategoryCount, _statistics.Signs, _statistics.RunCount, _statistics.LongestRun, _statistics.LongestRunStart, _statistics.LongestRunCategory, _statistics.MaxRunLength, _statistics.RunLengthCounts, _statistics.RunLengthTotal)
            ' The run details and the run-length tables (rows 1 to the longest run, columns the
            ' categories) read the runs under these names.
            _statistics.FirstValue = _statistics.MinimumRuns : _statistics.SecondValue = _statistics.MaximumRuns : _statistics.ThirdValue = _statistics.ExpectedRuns : _statistics.TestStatistic = _statistics.RunCount
            _statistics.RowCount = _statistics.MaxRunLength : _statistics.ColumnCount = _statistics.CategoryCount : _statistics.ColumnNames = _statistics.GroupNames
            ' Nothing is passed for the values array, so only GroupStatistics keeps the
            ' per-category totals.
            _statistics.RowNames = RunLengthRows(_statistics.RunLengthCounts, _statistics.GroupStatistics, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' The row names 1 to the longest run of a run-length table, with each category's runs and the
    ''' values in them.
    ''' </summary>
    Private Shared Function RunLengthRows(ByVal counts(,) As Integer, ByRef runs() As Double, ByRef values() As Integer) As String()
        ' ReDim gives both outputs fresh zeroed arrays sized to the column count, so earlier
        ' totals do not carry over; slot 0 stays zero.
        ReDim runs(counts.GetUpperBound(1)) : ReDim values(counts.GetUpperBound(1))
        For m As Integer = 1 To counts.GetUpperBound(0)
            For c As Integer = 1 To counts.GetUpperBound(1)
                ' Each run of length m adds one run and m values to its column: counts(1,c) = 2
                ' and counts(3,c) = 1 give 3 runs and 5 values.
                runs(c) += counts(m, c) : values(c) += m * counts(m, c)
            Next
        Next
        ' The names start at "0", so a name's index equals the run length it labels; an upper
        ' bound of 3 yields "0" to "3".
        Return Enumerable.Range(0, counts.GetUpperBound(0) + 1).Select(Function(m) CStr(m)).ToArray()
    End Function

    ''' <summary>
    ''' tableKind 0 builds run lengths by category, and any other value builds the two-column
    ''' up-and-down table; row and column 0 stay unused.
    ''' </summary>
    Private Sub BuildSumTables(ByVal tableKind As Integer, ByRef table(,) As Object, ByRef total As Object, ByRef rowSums() As Object, ByRef columnSums() As Object)

        Dim m, n, o, r As Integer

        If tableKind = 0 Then
            'Run lengths by category
            total = 0
            ReDim table(_statistics.MaxRunLength, _statistics.CategoryCount)
            ReDim rowSums(_statistics.MaxRunLength)
            ReDim columnSums(_statistics.CategoryCount)

            For m = 1 To _statistics.MaxRunLength
                For n = 1 To _statistics.CategoryCount
                    table(m, n) = _statistics.RunLengthCounts(m, n)
                    ' These are late-bound Object additions under Option Strict Off; the fresh
                    ' cells start as Nothing, which the addition treats as zero.
                    rowSums(m) = rowSums(m) + table(m, n)
                    columnSums(n) = columnSums(n) + table(m, n)
                Next
                ' The total adds the row sums, so it equals the sum of the column sums, the number
                ' of runs in the table.
                total = total + rowSums(m)
            Next
        Else
            'Run lengths up and down
            total = 0
            ' Always two columns, whatever CategoryCount is.
            ReDim table(_statistics.UpDownMaxRunLength, 2)
            ReDim rowSums(_statistics.UpDownMaxRunLength)
            ReDim columnSums(2)

            For o = 1 To _statistics.UpDownMaxRunLength
                For r = 1 To 2
                    table(o, r) = _statistics.UpDownRunLengthCounts(o, r)
                    rowSums(o) = rowSums(o) + table(o, r)
                    columnSums(r) = columnSums(r) + table(o, r)
                Next
                total = total + rowSums(o)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads only what ComputeStatistic and InitializeCounts stored, so it must run after them;
    ''' unselected records are left unchanged.
    ''' </summary>
    Private Sub FillNodeTables()

        For item As CountingHelpers.ColumnIndex = CountingHelpers.ColumnIndex.Title To CountingHelpers.ColumnIndex.Subtotal
            With _variableRecords(item)
                If .Selected <> 0 Then
                    .Count = _statistics.TotalCount
                    ' The clone gives each record its own array, so later changes to
                    ' _statistics.GroupCounts do not reach it.
                    .CategoryCounts = DirectCast(_statistics.GroupCounts.Clone(), Integer())
                    .RunCount = _statistics.RunCount
                    .ExpectedRuns = _statistics.ExpectedRuns
                    .MinimumRuns = _statistics.MinimumRuns
                    .MaximumRuns = _statistics.MaximumRuns
                    .CategoryCount = _statistics.CategoryCount

                    Select Case _statistics.Mode
                        Case CountingHelpers.ReportKind.Full, CountingHelpers.ReportKind.Body
                            Select Case item
                                Case CountingHelpers.ColumnIndex.Title
                                    ' The exact test runs only up to _exactTestLimit values; above
                                    ' that, only the normal tests fill their rows.
                                    If .Count <= _exactTestLimit Then
                                        CountingHelpers.ExactTwoCategoryTest(_variableRecords(1))
                                    End If
                                Case CountingHelpers.ColumnIndex.Detail
                                    ' Detail and Subtotal run the same normal test and differ only
                                    ' in the flag passed.
                                    CountingHelpers.NormalTwoCategoryTest(_variableRecords(2), False)
                                Case CountingHelpers.ColumnIndex.Subtotal
                                    CountingHelpers.NormalTwoCategoryTest(_variableRecords(3), True)
                            End Select
                        ' Several categories have no exact test here, so the Title record gets the
                        ' copied figures but no test result.
                        Case CountingHelpers.ReportKind.Appendix
                            Select Case item
                                Case CountingHelpers.ColumnIndex.Detail
                                    CountingHelpers.NormalMultiCategoryTest(_variableRecords(2), False)
                                Case CountingHelpers.ColumnIndex.Subtotal
                                    CountingHelpers.NormalMultiCategoryTest(_variableRecords(3), True)
                            End Select
                    End Select
                End If
            End With
        Next

        ' These records take the up-and-down figures; CategoryCounts and CategoryCount are not set
        ' for them.
        For upDownItem As CountingHelpers.ColumnIndex = CountingHelpers.ColumnIndex.Summary2 To CountingHelpers.ColumnIndex.Footer
            With _variableRecords(upDownItem)
                If .Selected <> 0 Then
                    .Count = _statistics.DirectionCount
                    .ExpectedRuns = _statistics.UpDownExpectedRuns
                    .MinimumRuns = _statistics.UpDownMinimumRuns
                    .MaximumRuns = _statistics.UpDownMaximumRuns
                    .RunCount = _statistics.UpDownRunCount

                    Select Case upDownItem
                        Case CountingHelpers.ColumnIndex.Summary2
                            ' The same _exactTestLimit decides whether the exact up-and-down test
                            ' runs.
                            If .Count <= _exactTestLimit Then
                                CountingHelpers.ExactUpDownTest(_variableRecords(4))
                            End If
                        Case CountingHelpers.ColumnIndex.Note
                            CountingHelpers.NormalUpDownTest(_variableRecords(5), False)
                        Case CountingHelpers.ColumnIndex.Footer
                            CountingHelpers.NormalUpDownTest(_variableRecords(6), True)
                    End Select
                End If
            End With
        Next

    End Sub

End Class
End Namespace
